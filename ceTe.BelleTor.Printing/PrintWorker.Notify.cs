using System.Threading;

/// <summary>
/// The notification half of the print worker: a background thread waits on the printer's
/// spooler notifications and hands each buffer to the job tracker.
/// </summary>
internal partial class PrintWorker
{
    unsafe internal void Start(char* printerName)
    {
        unmanagedIPrinter = ip.OpenIPrinter(printerName);
        unmanagedEventHandler = ic.NotifyOpen(unmanagedIPrinter);
        notifyThread = new Thread(WaitForNotifications);
        notifyThread.IsBackground = true;
        notifyThread.Start();
    }

    /// <summary>
    /// Runs until the notification handle is closed or the thread is interrupted.
    /// </summary>
    unsafe private void WaitForNotifications()
    {
        try
        {
            void* notify = unmanagedEventHandler;
            PrintJobInfoBuffer* buffer;
            while (notify != null && (buffer = ic.NotifyWait(notify)) != null)
            {
                try
                {
                    lock (printJobResolver)
                    {
                        printJobResolver.ProcessJobs(buffer);
                    }
                }
                finally
                {
                    ic.NotifyFree(buffer);
                }
            }
        }
        catch (ThreadInterruptedException)
        {
        }
    }

    unsafe private void Destructor()
    {
        if (unmanagedEventHandler != null)
        {
            ic.NotifyClose(unmanagedEventHandler);
            unmanagedEventHandler = null;
        }
        if (unmanagedIPrinter != null)
        {
            ip.CloseIPrinter(unmanagedIPrinter);
            unmanagedIPrinter = null;
        }
    }
}
