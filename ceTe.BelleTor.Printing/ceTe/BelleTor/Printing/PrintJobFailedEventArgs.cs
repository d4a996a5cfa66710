using System;

namespace ceTe.BelleTor.Printing
{
    /// <summary>
    /// Provides information about the PrintJob.Failed event.
    /// </summary>
    public class PrintJobFailedEventArgs
    {
        private PrintJob printJob;
        private PrintFailedException exception;

        /// <summary>
        /// The PrintFailedException for the PrintJob.Failed event.
        /// </summary>
        public PrintFailedException Exception
        {
            get { return exception; }
        }
        
        /// <summary>
        /// The PrintJob for the PrintJob.Failed event.
        /// </summary>
        public PrintJob PrintJob
        {
            get { return printJob; }
        }

        /// <summary>
        /// Pairs the failed job with the exception describing the failure. The tracker passes a
        /// generic "Print failed." message.
        /// </summary>
        internal PrintJobFailedEventArgs(PrintJob printJob,PrintFailedException exception)
        {
            this.printJob = printJob;
            this.exception = exception;
        }
    }
}
