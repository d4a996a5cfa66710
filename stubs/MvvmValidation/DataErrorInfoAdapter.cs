// Stand-in for MvvmValidation.DataErrorInfoAdapter: IDataErrorInfo over the last results of a ValidationHelper's rules.
using System;
using System.ComponentModel;

namespace MvvmValidation
{
    public class DataErrorInfoAdapter : IDataErrorInfo
    {
        private readonly ValidationHelper _validator;

        public DataErrorInfoAdapter(ValidationHelper validator)
        {
            if (validator == null)
            {
                throw new ArgumentNullException("validator");
            }
            _validator = validator;
        }

        public string this[string columnName]
        {
            get { return _validator.GetResult(columnName).ToString(); }
        }

        public string Error
        {
            get { return _validator.GetResult(null).ToString(); }
        }
    }
}
