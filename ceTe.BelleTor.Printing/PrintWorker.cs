/*
 * Holds two unmanaged pointers and a notification thread, and releases them along several paths.
 * FreeNativeHandles interrupts the thread and closes each pointer once. Kill, ReleaseResources and
 * Dispose interrupt the thread when one exists and then call Destructor.
 */
using System;
using System.Threading;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.ExceptionServices;
using System.Security;

internal partial class PrintWorker : IDisposable
{
	

    #region Unmanaged Data Members
        
    unsafe private void* unmanagedIPrinter;
    unsafe private void* unmanagedEventHandler;
    unsafe private PrinterHandle* ptrToTicketCallback;
    private PrintJobTracker printJobResolver;

    #endregion

    private Thread notifyThread;

    #region Destructor

    #region Unmanaged Code Section

    private void Kill()
    {
        Thread thread = notifyThread;
        if (thread != null)
        {
            thread.Interrupt();
        }
        Destructor();
    }

    unsafe internal PrintWorker(PrintJobTracker printJobProvider)
    {
        unmanagedIPrinter = null;
        unmanagedEventHandler = null;

        #region Initializaion

        this.printJobResolver = printJobProvider;

        #endregion
    }

    

    unsafe internal void FreeNativeHandles()
    {
        notifyThread.Interrupt();

        // Each pointer is set to null after its close call, so calling this method again skips
        // pointers that are already closed.
        void* pINotify = unmanagedEventHandler;
        if (pINotify != null)
        {
            ic.NotifyClose(pINotify);
            unmanagedEventHandler = null;
        }

        void* pIP = unmanagedIPrinter;
        if (pIP != null)
        {
            ip.CloseIPrinter(pIP);
            unmanagedIPrinter = null;
        }
    }

    #endregion

    [HandleProcessCorruptedStateExceptions]
    protected virtual void ReleaseResources([MarshalAs(UnmanagedType.U1)] Boolean disposing)
    {
        // Only the disposing path interrupts the notification thread; both paths end in
        // Destructor.
        if (disposing)
        {
            Thread thread = notifyThread;
            if (thread != null)
            {
                thread.Interrupt();
            }
            Destructor();
        }
        else
        {
            Destructor();
        }
    }


    public void Dispose()
    {
        this.ReleaseResources(true);
        // ReleaseResources(true) has already run the release, so the runtime is asked not to
        // finalize this object.
        GC.SuppressFinalize(this);
    }
    #endregion
}
