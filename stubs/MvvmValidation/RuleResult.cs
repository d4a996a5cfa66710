// Stand-in for MvvmValidation.RuleResult: the outcome of one validation rule, valid unless an error was added.
using System.Collections.Generic;

namespace MvvmValidation
{
    public class RuleResult
    {
        private readonly List<string> _errors = new List<string>();

        public bool IsValid
        {
            get { return _errors.Count == 0; }
        }

        /// <summary>
        /// Internal here, unlike MvvmValidation, where Errors is public, so outside code cannot
        /// read them.
        /// </summary>
        internal IEnumerable<string> Errors
        {
            get { return _errors; }
        }

        public void AddError(string error)
        {
            _errors.Add(error);
        }

        public static RuleResult Valid()
        {
            return new RuleResult();
        }

        public static RuleResult Invalid(string error)
        {
            var result = new RuleResult();
            result.AddError(error);
            return result;
        }

        public static RuleResult Assert(bool condition, string errorMessage)
        {
            return condition ? Valid() : Invalid(errorMessage);
        }
    }
}
