namespace ceTe.BelleTor.Printing
{
    /// <summary>
    /// Provides information about a PrintJob event.
    /// </summary>
    public class PrintJobEventArgs
    {
        private PrintJob printJob;
        
        /// <summary>
        /// The PrintJob for the PrintJob event.
        /// </summary>
        public PrintJob PrintJob
        {
            get { return printJob; }
        }

        /// <summary>
        /// Wraps the job whose event is being raised.
        /// </summary>
        internal PrintJobEventArgs(PrintJob printJob)
        {
            this.printJob = printJob;
        }

    }
}
