using System;

namespace ceTe.BelleTor.Printing
{
	public partial class PrintJob
	{
		/// <summary>
		/// Sends the pages to the printer as one spooler job, with the job's device mode. The call
		/// returns once every page is spooled; Succeeded, Failed and Updated follow from the
		/// spooler's notifications.
		/// </summary>
		public unsafe void Print()
		{
			if (this.printing)
			{
				throw new PrintingException("The print job is already printing.");
			}
			this.printing = true;
			try
			{
				this.CheckAddCoverPage();
				DevMode* devMode = this.printOptions.DevMode;
				// A fixed orientation is also asked of the driver; Auto keeps the driver's own.
				if (this.printOptions.Orientation.Type != OrientationType.Auto)
				{
					devMode->dmOrientation = (short)(this.printOptions.Orientation.Type == OrientationType.Landscape ? 2 : 1);
				}
				if (this.starting != null)
				{
					this.starting(this, new PrintJobStartingEventArgs(this, devMode, devMode->dmSize, devMode->dmDriverExtra));
				}
				NativePrinter printer = this.printer.SharedPrinter;
				this.printerHdc = NativeMethods.CreatePrinterContext(null, printer.NamePointer, null, devMode);
				if (this.printerHdc == null)
				{
					throw new PrintFailedException(string.Concat("The printer, ", printer.Name, ", could not be openned."));
				}
				printer.EnsureWorker();
				this.jobId = NativeMethods.StartDocument(this.printerHdc, this.documentName, this.printToFileName);
				if (this.jobId <= 0)
				{
					throw new PrintFailedException("The print job could not be started.");
				}
				this.status = PrintJobStatus.Spooling;
				lock (printer.JobTracker)
				{
					printer.JobTracker.RegisterJob(this);
				}
				this.pages.PrintAll();
				if (this.aborted)
				{
					NativeMethods.AbortDocument(this.printerHdc);
				}
				else
				{
					NativeMethods.EndDocument(this.printerHdc);
				}
			}
			catch (PrintingException)
			{
				throw;
			}
			catch (Exception e)
			{
				throw new PrintFailedException("Print failed.", e);
			}
			finally
			{
				this.printing = false;
			}
		}

		/// <summary>
		/// The disposing path: the owned documents and the DC, then the device mode.
		/// </summary>
		private void DisposeManaged()
		{
			this.Cleanup();
			this.printOptions.Dispose();
		}

		/// <summary>
		/// Maps a spooler job-status record (field JOB_NOTIFY_FIELD_STATUS) to the job's status;
		/// other fields leave it as it is.
		/// </summary>
		internal PrintJobStatus GetJobStatus(NotifyJobStatusInfo info)
		{
			if (info.Field == 0x0A)
			{
				int s = info.Data;
				if ((s & 0x0002) != 0)
				{
					this.status = PrintJobStatus.Error;
				}
				else if ((s & 0x0104) != 0)
				{
					this.status = PrintJobStatus.Deleted;
				}
				else if ((s & 0x1000) != 0)
				{
					this.status = PrintJobStatus.Complete;
				}
				else if ((s & 0x0080) != 0)
				{
					this.status = PrintJobStatus.Printed;
				}
				else if ((s & 0x0010) != 0)
				{
					this.status = PrintJobStatus.Printing;
				}
				else if ((s & 0x0001) != 0)
				{
					this.status = PrintJobStatus.Paused;
				}
				else if ((s & 0x0008) != 0)
				{
					this.status = PrintJobStatus.Spooling;
				}
			}
			return this.status;
		}
	}
}
