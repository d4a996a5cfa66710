// Stand-in for MvvmValidation.ValidationResult and ValidationError: the errors that the rules of a validation run gave,
// each with the target (property name) it belongs to.
using System.Collections.Generic;
using System.Linq;

namespace MvvmValidation
{
    public class ValidationError
    {
        public ValidationError(string errorText, object target)
        {
            ErrorText = errorText;
            Target = target;
        }

        public string ErrorText { get; private set; }

        public object Target { get; private set; }

        public override string ToString()
        {
            return ErrorText;
        }

        public static explicit operator string(ValidationError error)
        {
            return error == null ? null : error.ErrorText;
        }
    }

    public class ValidationResult
    {
        private readonly List<ValidationError> _errorList = new List<ValidationError>();

        public bool IsValid
        {
            get { return _errorList.Count == 0; }
        }

        public IList<ValidationError> ErrorList
        {
            get { return _errorList; }
        }

        internal void AddError(object target, string error)
        {
            _errorList.Add(new ValidationError(error, target));
        }

        /// <summary>The error texts, one a line, e.g. for IDataErrorInfo.</summary>
        public override string ToString()
        {
            return string.Join("\n", _errorList.Select(e => e.ErrorText).Distinct());
        }
    }
}
