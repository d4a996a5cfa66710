/*
 * Exception that carries the failure that caused it as its inner exception.
 */
using System;

namespace Cimiratkitolto.Logic
{
    public class UnableToUpdateException : ApplicationException
    {
        public UnableToUpdateException( Exception innerEx) : base("", innerEx) { }
    }
}
