/*
 * Represents one print run: a target printer, an ordered list of pages taken from one or more
 * PDFs, job-wide print options, a native printer DC, status fields and four events. Constructors
 * that take a file path open the InputPdf themselves and record it so Cleanup disposes it.
 * Constructors given an InputPdf leave its lifetime to the caller. The document name comes from
 * the PDF title, or "Untitled". Cleanup disposes the recorded documents first and then deletes the
 * DC.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ceTe.BelleTor.Printing
{
	public partial class PrintJob : IDisposable
	{
		private PrintJobStartingEventHandler starting;

		private PrintJobFailedEventHandler failed;

		private PrintJobEventHandler succeeded;

		private PrintJobEventHandler updated;

		/// <summary>
		/// Native DC shared by every page of the job. It starts null, and Cleanup deletes it only
		/// when it is neither null nor -1.
		/// </summary>
		private unsafe DeviceContext* printerHdc;

		private string documentName;

		private string printToFileName;

		private int jobId;

		private PrintJobPageList pages;

		private int pagesPrinted;

		private Printer printer;

		private PrintJobPrintOptions printOptions;

		/// <summary>
		/// While this is true, DocumentName and PrintToFileName reject changes.
		/// </summary>
		private bool printing;

		private PrintJobStatus status;

		private bool aborted;

		/// <summary>
		/// Documents this job opened itself and must dispose in Cleanup. The list stays null until
		/// a path-based constructor or InputputPdfToDispose creates it.
		/// </summary>
		private List<InputPdf> inputPdfsToDispose;

		public string DocumentName
		{
			get
			{
				return this.documentName;
			}
			// Changes are rejected while printing, and null or empty values are rejected too.
			// Every constructor also sets a non-empty name, so the name always has at least one
			// character.
			set
			{
				if (this.printing)
				{
					throw new PrintingException("The DocumentName property cannot be set while the print job is printing.");
				}
				if (value == null)
				{
					throw new PrintingException("The DocumentName property cannot be set to null.");
				}
				if (value.Length < 1)
				{
					throw new PrintingException("The DocumentName property must have a string value and length of at least 1.");
				}
				this.documentName = value;
			}
		}

		public int JobId
		{
			get
			{
				return this.jobId;
			}
		}

		public PrintJobPageList Pages
		{
			get
			{
				return this.pages;
			}
		}

		public int PagesPrinted
		{
			get
			{
				return this.pagesPrinted;
			}
		}

		public Printer Printer
		{
			get
			{
				return this.printer;
			}
		}

		public PrintJobPrintOptions PrintOptions
		{
			get
			{
				return this.printOptions;
			}
		}

		public string PrintToFileName
		{
			get
			{
				return this.printToFileName;
			}
			// Only the printing check applies here; null is accepted.
			set
			{
				if (this.printing)
				{
					throw new PrintingException("The PrintToFileName property cannot be set while the print job is printing.");
				}
				this.printToFileName = value;
			}
		}

		public PrintJobStatus Status
		{
			get
			{
				return this.status;
			}
		}

		internal unsafe DeviceContext* PrinterHdc
		{
			get
			{
				return this.printerHdc;
			}
			set
			{
				this.printerHdc = value;
			}
		}

		internal bool PrintJobAborted
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				return this.aborted;
			}
			[param: MarshalAs(UnmanagedType.U1)]
			set
			{
				this.aborted = value;
			}
		}

		/// <summary>
		/// Lets other code register more documents for Cleanup; the list is created on first
		/// access.
		/// </summary>
		internal List<InputPdf> InputputPdfToDispose
		{
			get
			{
				if (this.inputPdfsToDispose == null)
				{
					this.inputPdfsToDispose = new List<InputPdf>();
				}
				return this.inputPdfsToDispose;
			}
		}

		/// <summary>
		/// The Synchronized accessors lock on this instance, so concurrent subscribers can't lose
		/// each other's handlers during Combine or Remove.
		/// </summary>
		public event PrintJobStartingEventHandler Starting
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				this.starting = (PrintJobStartingEventHandler)Delegate.Combine(this.starting, value);
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				this.starting = (PrintJobStartingEventHandler)Delegate.Remove(this.starting, value);
			}
		}

		public event PrintJobFailedEventHandler Failed
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				this.failed = (PrintJobFailedEventHandler)Delegate.Combine(this.failed, value);
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				this.failed = (PrintJobFailedEventHandler)Delegate.Remove(this.failed, value);
			}
		}

		public event PrintJobEventHandler Succeeded
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				this.succeeded = (PrintJobEventHandler)Delegate.Combine(this.succeeded, value);
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				this.succeeded = (PrintJobEventHandler)Delegate.Remove(this.succeeded, value);
			}
		}

		public event PrintJobEventHandler Updated
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				this.updated = (PrintJobEventHandler)Delegate.Combine(this.updated, value);
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				this.updated = (PrintJobEventHandler)Delegate.Remove(this.updated, value);
			}
		}

		/// <summary>
		/// Opens the file itself, so the InputPdf is recorded for disposal. pageCount goes to the
		/// page list constructor as well as to Add, together with startPage.
		/// </summary>
		public unsafe PrintJob(string printerName, string pdfFileName, int startPage, int pageCount)
		{
			this.printerHdc = (DeviceContext*)0;
			this.jobId = 0;
			this.pagesPrinted = 0;
			this.printing = false;
			this.status = PrintJobStatus.NotStarted;
			this.printer = new Printer(PrinterRegistry.GetPrinter(printerName));
			InputPdf inputPdf = new InputPdf(pdfFileName);
			if (this.inputPdfsToDispose == null)
			{
				this.inputPdfsToDispose = new List<InputPdf>();
			}
			this.inputPdfsToDispose.Add(inputPdf);
			this.pages = new PrintJobPageList(this, pageCount);
			// A title of at least one character becomes the document name; an empty title falls
			// back to "Untitled".
			if (inputPdf.Title.Length >= 1)
			{
				this.documentName = inputPdf.Title;
			}
			else
			{
				this.documentName = "Untitled";
			}
			this.printOptions = new PrintJobPrintOptions(this);
			this.pages.Add(inputPdf, startPage, pageCount);
		}

		/// <summary>
		/// Whole-document form: the page list receives the document's page count, and Add takes
		/// every page.
		/// </summary>
		public unsafe PrintJob(string printerName, string pdfFileName)
		{
			this.printerHdc = (DeviceContext*)0;
			this.jobId = 0;
			this.pagesPrinted = 0;
			this.printing = false;
			this.status = PrintJobStatus.NotStarted;
			this.printer = new Printer(PrinterRegistry.GetPrinter(printerName));
			InputPdf inputPdf = new InputPdf(pdfFileName);
			if (this.inputPdfsToDispose == null)
			{
				this.inputPdfsToDispose = new List<InputPdf>();
			}
			this.inputPdfsToDispose.Add(inputPdf);
			this.pages = new PrintJobPageList(this, inputPdf.Pages.Count);
			if (inputPdf.Title.Length >= 1)
			{
				this.documentName = inputPdf.Title;
			}
			else
			{
				this.documentName = "Untitled";
			}
			this.printOptions = new PrintJobPrintOptions(this);
			this.pages.Add(inputPdf);
		}

		/// <summary>
		/// The document is supplied by the caller, so nothing is added to the disposal list and its
		/// disposal stays with the caller.
		/// </summary>
		public unsafe PrintJob(string printerName, InputPdf inputPdf, int startPage, int pageCount)
		{
			this.printerHdc = (DeviceContext*)0;
			this.jobId = 0;
			this.pagesPrinted = 0;
			this.printing = false;
			this.status = PrintJobStatus.NotStarted;
			this.printer = new Printer(PrinterRegistry.GetPrinter(printerName));
			this.pages = new PrintJobPageList(this, pageCount);
			if (inputPdf.Title.Length >= 1)
			{
				this.documentName = inputPdf.Title;
			}
			else
			{
				this.documentName = "Untitled";
			}
			this.printOptions = new PrintJobPrintOptions(this);
			this.pages.Add(inputPdf, startPage, pageCount);
		}

		public unsafe PrintJob(string printerName, InputPdf inputPdf)
		{
			this.printerHdc = (DeviceContext*)0;
			this.jobId = 0;
			this.pagesPrinted = 0;
			this.printing = false;
			this.status = PrintJobStatus.NotStarted;
			this.printer = new Printer(PrinterRegistry.GetPrinter(printerName));
			this.pages = new PrintJobPageList(this, inputPdf.Pages.Count);
			if (inputPdf.Title.Length >= 1)
			{
				this.documentName = inputPdf.Title;
			}
			else
			{
				this.documentName = "Untitled";
			}
			this.printOptions = new PrintJobPrintOptions(this);
			this.pages.Add(inputPdf);
		}

		/// <summary>
		/// Empty job with only the printer chosen; pages are added later through Pages, and the
		/// page list constructor receives 8.
		/// </summary>
		public unsafe PrintJob(string printerName)
		{
			this.printerHdc = (DeviceContext*)0;
			this.jobId = 0;
			this.pagesPrinted = 0;
			this.printing = false;
			this.status = PrintJobStatus.NotStarted;
			this.printer = new Printer(PrinterRegistry.GetPrinter(printerName));
			this.pages = new PrintJobPageList(this, 8);
			this.documentName = "Untitled";
			this.printOptions = new PrintJobPrintOptions(this);
		}

		/// <summary>
		/// Same forms as the name-based constructors, but the given Printer object is used as is
		/// instead of one looked up by name.
		/// </summary>
		public unsafe PrintJob(Printer printer, string pdfFileName, int startPage, int pageCount)
		{
			this.printerHdc = (DeviceContext*)0;
			this.jobId = 0;
			this.pagesPrinted = 0;
			this.printing = false;
			this.status = PrintJobStatus.NotStarted;
			this.printer = printer;
			InputPdf inputPdf = new InputPdf(pdfFileName);
			if (this.inputPdfsToDispose == null)
			{
				this.inputPdfsToDispose = new List<InputPdf>();
			}
			this.inputPdfsToDispose.Add(inputPdf);
			this.pages = new PrintJobPageList(this, pageCount);
			if (inputPdf.Title.Length >= 1)
			{
				this.documentName = inputPdf.Title;
			}
			else
			{
				this.documentName = "Untitled";
			}
			this.printOptions = new PrintJobPrintOptions(this);
			this.pages.Add(inputPdf, startPage, pageCount);
		}

		public unsafe PrintJob(Printer printer, string pdfFileName)
		{
			this.printerHdc = (DeviceContext*)0;
			this.jobId = 0;
			this.pagesPrinted = 0;
			this.printing = false;
			this.status = PrintJobStatus.NotStarted;
			this.printer = printer;
			InputPdf inputPdf = new InputPdf(pdfFileName);
			if (this.inputPdfsToDispose == null)
			{
				this.inputPdfsToDispose = new List<InputPdf>();
			}
			this.inputPdfsToDispose.Add(inputPdf);
			this.pages = new PrintJobPageList(this, inputPdf.Pages.Count);
			if (inputPdf.Title.Length >= 1)
			{
				this.documentName = inputPdf.Title;
			}
			else
			{
				this.documentName = "Untitled";
			}
			this.printOptions = new PrintJobPrintOptions(this);
			this.pages.Add(inputPdf);
		}

		public unsafe PrintJob(Printer printer, InputPdf inputPdf, int startPage, int pageCount)
		{
			this.printerHdc = (DeviceContext*)0;
			this.jobId = 0;
			this.pagesPrinted = 0;
			this.printing = false;
			this.status = PrintJobStatus.NotStarted;
			this.printer = printer;
			this.pages = new PrintJobPageList(this, pageCount);
			if (inputPdf.Title.Length >= 1)
			{
				this.documentName = inputPdf.Title;
			}
			else
			{
				this.documentName = "Untitled";
			}
			this.printOptions = new PrintJobPrintOptions(this);
			this.pages.Add(inputPdf, startPage, pageCount);
		}

		public unsafe PrintJob(Printer printer, InputPdf inputPdf)
		{
			this.printerHdc = (DeviceContext*)0;
			this.jobId = 0;
			this.pagesPrinted = 0;
			this.printing = false;
			this.status = PrintJobStatus.NotStarted;
			this.printer = printer;
			this.pages = new PrintJobPageList(this, inputPdf.Pages.Count);
			if (inputPdf.Title.Length >= 1)
			{
				this.documentName = inputPdf.Title;
			}
			else
			{
				this.documentName = "Untitled";
			}
			this.printOptions = new PrintJobPrintOptions(this);
			this.pages.Add(inputPdf);
		}

		public unsafe PrintJob(Printer printer)
		{
			this.printerHdc = (DeviceContext*)0;
			this.jobId = 0;
			this.pagesPrinted = 0;
			this.printing = false;
			this.status = PrintJobStatus.NotStarted;
			this.printer = printer;
			this.pages = new PrintJobPageList(this, 8);
			this.documentName = "Untitled";
			this.printOptions = new PrintJobPrintOptions(this);
		}

		/// <summary>
		/// Each On method checks for subscribers, so raising an event with no handlers attached
		/// does nothing.
		/// </summary>
		internal void OnFailed(PrintJobFailedEventArgs e)
		{
			if (this.failed != null)
			{
				this.failed(this, e);
			}
		}

		internal void OnSucceeded(PrintJobEventArgs e)
		{
			if (this.succeeded != null)
			{
				this.succeeded(this, e);
			}
		}

		internal void OnUpdated(PrintJobEventArgs e)
		{
			if (this.updated != null)
			{
				this.updated(this, e);
			}
		}

		/// <summary>
		/// Replaces the job options with a freshly constructed set, so earlier option changes are
		/// lost.
		/// </summary>
		private void ResetPrintOptions()
		{
			this.printOptions = new PrintJobPrintOptions(this);
		}

		/// <summary>
		/// Empty here; a subclass can override it.
		/// </summary>
		internal virtual void CheckAddCoverPage()
		{
		}

		/// <summary>
		/// Disposes every recorded InputPdf in list order and skips null entries. Count is re-read
		/// on each pass, so documents added during disposal are handled too. The list is then
		/// cleared so a second call disposes nothing twice.
		/// </summary>
		private unsafe void Cleanup()
		{
			if (this.inputPdfsToDispose != null && this.inputPdfsToDispose.Count > 0)
			{
				int index = 0;
				if (0 < this.inputPdfsToDispose.Count)
				{
					do
					{
						IDisposable item = this.inputPdfsToDispose[index];
						if (item != null)
						{
							item.Dispose();
						}
						index++;
					}
					while (index < this.inputPdfsToDispose.Count);
				}
				this.inputPdfsToDispose.Clear();
			}
			// The DC is deleted only when it holds neither null nor -1, and the field is then
			// nulled so a repeated Cleanup doesn't delete it again.
			DeviceContext* hdc = this.printerHdc;
			if (hdc != null && (IntPtr)hdc != new IntPtr(unchecked(-1)))
			{
				Module1.DeleteDC(this.printerHdc);
				this.printerHdc = (DeviceContext*)0;
			}
		}

		/// <summary>
		/// true goes through DisposeManaged; false goes straight to Cleanup.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				this.DisposeManaged();
				return;
			}
			else
			{
				this.Cleanup();
				return;
			}
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Forwards the key to LicenseValidator.d and returns its result unchanged.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public static bool AddLicense(string licenseKey)
		{
			return LicenseValidator.d(licenseKey);
		}

		internal void MarkStatusUnavailable()
		{
			this.status = PrintJobStatus.StatusUnAvailable;
		}

		/// <summary>
		/// PagesPrinted jumps to the full page count, for example 12 for a 12-page list, whatever
		/// value it held before.
		/// </summary>
		internal void MarkComplete()
		{
			this.status = PrintJobStatus.Complete;
			PrintJobPageList printJobPageList = this.pages;
			this.pagesPrinted = printJobPageList.Count;
		}
	}
}
