using System;

namespace ceTe.BelleTor.Printing
{
    /// <summary>
    /// The exception that is thrown when there is a failure to print a PrintJob.
    /// </summary>
    public class PrintFailedException : PrintingException
    {
        /// <summary>
        /// Internal, so only the library raises this exception.
        /// </summary>
        internal PrintFailedException(String message, Exception innerException)
            : base(message, innerException)
        {

        }

        internal PrintFailedException(String message)
            : base(message)
        {

        }
       
    }
}
