/*
 * Keeps a table of live print jobs keyed by job id and turns native status buffers into events on
 * those jobs. RegisterJob adds a job, first retiring any job already held under the same id.
 * ProcessJobs looks up each buffer entry by id, removes jobs that reached a final status and
 * raises their Succeeded or Failed event, then raises Updated for every matched job. RemoveJob
 * drops a job without raising any event.
 */
using System;
using System.Collections.Generic;
using ceTe.BelleTor.Printing;

internal class PrintJobTracker
{
    
	private Dictionary<Int32,PrintJob> printJobs;
    private NativePrinter printer;


    internal PrintJobTracker(NativePrinter printer)
	{
		#region Initialization
		this.printer = printer;
		printJobs = new Dictionary<Int32, PrintJob>();
		#endregion

	}

    internal void RegisterJob(PrintJob printJob)
    {
        PrintJob value = null;
                

        // A reused id means the old job can no longer be tracked, so it is marked
        // status-unavailable and told through Updated before being dropped. Any exception from
        // that notification is swallowed so that the new job is still added.
        if(printJobs.ContainsKey(printJob.JobId))
        {
            value = null;
            try{
                if (printJobs.TryGetValue(printJob.JobId, out value))
                {
                    PrintJobEventArgs args = new PrintJobEventArgs(value);
                    args.PrintJob.MarkStatusUnavailable();
                    value.OnUpdated(args);
                }
            }
            catch(Exception){}
            
            // Removing the old entry first keeps the Add below from throwing on the duplicate key.
            printJobs.Remove(printJob.JobId);
        }

        printJobs.Add(printJob.JobId, printJob);
    }

    internal void RemoveJob(PrintJob printJob)
    {
        printJobs.Remove(printJob.JobId);
    }


    unsafe internal void ProcessJobs(PrintJobInfoBuffer* notifyStatusInfo)
    {
        PrintJob printJob = null;
        PrintJobStatus newStatus;
        Byte* jobStatusInfo;
        UInt32 i = 0;

        // The buffer is read as an Int32 count at byte offset 8, followed by entries that start at
        // offset 12 and are 20 bytes apart. The count is read again on every pass of the loop.
        if (i < (UInt32)(*(Int32*)((Byte*)notifyStatusInfo + 8)))
        {
            jobStatusInfo = (Byte*)notifyStatusInfo + 12;

            do
            {
                // An entry whose Int32 at offset 8 matches no registered job is skipped. A matched
                // entry is handed whole to GetJobStatus as a NotifyJobStatusInfo.
                if (printJobs.TryGetValue(*(Int32*)(jobStatusInfo + 8), out printJob))
                {
                    newStatus = printJob.GetJobStatus(*(NotifyJobStatusInfo*)jobStatusInfo);
                    switch (newStatus)
                    {
                        // Final statuses remove the job before raising its event, so later buffers
                        // no longer reach it. Deleted also goes through OnSucceeded, but with
                        // PrintJobAborted set.
                        case (PrintJobStatus.Printed):
                        case (PrintJobStatus.Complete):
                            {
                                printJobs.Remove(printJob.JobId);
                                printJob.MarkComplete();
                                PrintJobEventArgs completeArgs = new PrintJobEventArgs(printJob);
                                printJob.OnSucceeded(completeArgs);
                                break;
                            }
                        case (PrintJobStatus.Deleted):
                            {
                                printJobs.Remove(printJob.JobId);
                                printJob.PrintJobAborted = true;
                                PrintJobEventArgs deletedArgs = new PrintJobEventArgs(printJob);
                                printJob.OnSucceeded(deletedArgs);
                                break;
                            }
                        case (PrintJobStatus.Error):
                            {
                                printJobs.Remove(printJob.JobId);
                                printJob.PrintJobAborted = true;                                    
                                PrintFailedException ex = new PrintFailedException("Print failed.");
                                PrintJobFailedEventArgs args = new PrintJobFailedEventArgs(printJob, ex);
                                printJob.OnFailed(args);
                                break;
                            }
                    }

                    // Updated is raised for every matched entry, after any Succeeded or Failed
                    // event raised above.
                    PrintJobEventArgs args2 = new PrintJobEventArgs(printJob);
                    printJob.OnUpdated(args2);

                }

                i++;
                jobStatusInfo = jobStatusInfo + 20;

            } while (i < (UInt32)(*(Int32*)((Byte*)notifyStatusInfo + 8)));
        }
    }
}
