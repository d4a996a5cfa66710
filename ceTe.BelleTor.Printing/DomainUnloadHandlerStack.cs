using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.Versioning;
using System.Security;
using System.Security.Permissions;
using System.Threading;

/// <summary>
/// A single instance holds the cleanup handlers. Stack enumeration runs them newest first, in
/// reverse of registration.
/// </summary>
internal class DomainUnloadHandlerStack : Stack
{

    /// <summary>A singleton Stack instance containing EventHandler delegates that run when the AppDomain unloads or the process exits.  A stack is used to ensure that the handlers are called in the reverse of the order in which they were registered.</summary>
    internal static DomainUnloadHandlerStack instance;
    /// <summary>An Object used for locking the singleton instance.</summary>
    private static object lockObject;

    [SecuritySafeCritical]
    internal void PushHandler(EventHandler eventHandler)
    {
        bool locked = false;
        // Prepares the constrained region so that the lock is released reliably even under
        // asynchronous exceptions.
        RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            Monitor.Enter(lockObject, ref locked);
            // Prepares the delegate now, so it can run later during unload without JIT work.
            RuntimeHelpers.PrepareDelegate(eventHandler);
            Push(eventHandler);
        }
        finally
        {
            if(locked)
                Monitor.Exit(lockObject);
        }
    }

    [SecuritySafeCritical]
    private DomainUnloadHandlerStack()
    {
        EventHandler eventHandler = new EventHandler(Cleanup);
        // Registers the handler for both events, so Cleanup can run on unload and again at process
        // exit.
        AppDomain.CurrentDomain.DomainUnload += eventHandler;
        AppDomain.CurrentDomain.ProcessExit += eventHandler;
    }

    [SecurityCritical]
    [PrePrepareMethod]
    private void Cleanup(object sender, EventArgs e)
    {
        bool locked = false;
        RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            Monitor.Enter(lockObject, ref locked);
            IEnumerator stackEnumerator = GetEnumerator();
            while(stackEnumerator.MoveNext())
            {
                EventHandler eventHandler = (EventHandler) stackEnumerator.Current;
                eventHandler(sender, e);
            }
        }
        finally
        {
            if(locked)
                Monitor.Exit(lockObject);
        }
    }

    [SecurityCritical]
    static DomainUnloadHandlerStack()
    {
        // The lock must exist before the instance, because PushHandler and Cleanup lock on it.
        lockObject = new Object();
        instance = new DomainUnloadHandlerStack();
    }

}
