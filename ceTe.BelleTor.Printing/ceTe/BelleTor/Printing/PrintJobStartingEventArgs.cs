using System;

namespace ceTe.BelleTor.Printing
{
    /// <summary>
    /// Provides information about the PrintJob.Started event.
    /// </summary>
    public class PrintJobStartingEventArgs
    {
        private PrintJob printJob;
        /// <summary>
        /// Holds a raw pointer that the caller supplies. This class does not copy or free it, so it
        /// is only meaningful while the caller's buffer exists.
        /// </summary>
        private unsafe DevMode* devMode;
        private Int32 devModeSize;
        private Int32 devModeDriverExtra;
        
        /// <summary>
        /// The PrintJob for the PrintJob.Started event.
        /// </summary>
        public PrintJob PrintJob
        {
            get { return printJob; }
        }

        /// <summary>
        /// A pointer to a DevMode structure of the printer for the printing being requested.
        /// </summary>
        public unsafe IntPtr DevMode
        {
            get { return (IntPtr)devMode; }
        }

        /// <summary>
        /// The size of the DevMode structure.
        /// </summary>
        public Int32 DevModeSize
        {
            get { return devModeSize;}
        }

        /// <summary>
        /// Additional memory after the DevMode structure.
        /// </summary>
        public Int32 DevModeDriverExtra
        {
            get { return devModeDriverExtra;}
        }

        unsafe internal PrintJobStartingEventArgs(PrintJob printJob, DevMode* devMode, Int32 devModeSize, Int32 devModeDriverExtra)
        {
            this.printJob = printJob;
            this.devMode = devMode;
            this.devModeSize = devModeSize;
            this.devModeDriverExtra = devModeDriverExtra;
        }

    }
}
