using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace ceTe.BelleTor.Printing
{
	/// <summary>
	/// Represents a fax print job.
	/// </summary>
	public class FaxPrintJob : PrintJob
	{
		/// <summary>
		/// Native document handle owned by this job; released through DeleteDocument and reset to
		/// null so a second dispose does nothing.
		/// </summary>
		private unsafe DocumentHandle* _documentHandle;
		private string _documentName;
		private FaxOptions _faxOptions;
		
		/// <summary>
		/// Initializes a new instance of the <see cref="ceTe.BelleTor.Printing.FaxPrintJob">FaxPrintJob</see>
		/// class for printing a range of pages in a file to the named fax printer.
		/// </summary>
		/// <param name="printerName">The printer name.</param>
		/// <param name="recipientNumber">The recipient's fax number.</param>
		/// <param name="pdfFileName">The path of the PDF file to print.</param>
		/// <param name="startPage">The page number of the first page to print.</param>
		/// <param name="pageCount">The number of consecutive pages to print.</param>
		/// <exception cref="ceTe.BelleTor.Printing.PrintingException">This printer does not support faxing.</exception>
		public FaxPrintJob(string printerName, string recipientNumber, string pdfFileName, int startPage, int pageCount):base(printerName, pdfFileName, startPage, pageCount)
		{
			// Set only once every check has passed; while it stays false the finally block
			// disposes the base job, so a printer without fax support does not leave the file or
			// document the base constructor opened still held.
			bool completed = false;
			try
			{
				// Fax support is checked after the base constructor has run, because the printer
				// is resolved there and read back through this.Printer.
				if (!this.Printer.Fax)//printer dosen't support fax
				{
					throw new PrintingException("This printer (" + this.Printer.Name + ") does not support faxing.");
				}
				this._faxOptions = new FaxOptions(recipientNumber);
				completed = true;
			}
			finally
			{
				if (!completed)
				{
					// Runs only on failure: the exception still propagates, and the half-built job
					// has already released its base resources.
					base.Dispose(true);
				}
			}
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="ceTe.BelleTor.Printing.FaxPrintJob">FaxPrintJob</see>
		/// class for printing the whole file to the named fax printer.
		/// </summary>
		/// <overloads>Initializes a new instance of the <see cref="ceTe.BelleTor.Printing.FaxPrintJob">FaxPrintJob</see> class.</overloads>
		/// <param name="printerName">The printer name.</param>
		/// <param name="recipientNumber">The recipient's fax number.</param>
		/// <param name="pdfFileName">The path of the PDF file to print.</param>
		/// <exception cref="ceTe.BelleTor.Printing.PrintingException">The printer does not support faxing.</exception>
		public FaxPrintJob(string printerName, string recipientNumber, string pdfFileName):base(printerName, pdfFileName)
		{
			// Same rule as the other overloads: the base job is disposed unless the fax check and
			// options setup both complete.
			bool completed = false;
			try
			{
				if (!this.Printer.Fax)//printer dosen't support fax
				{
					throw new PrintingException("This printer (" + this.Printer.Name + ") does not support faxing.");
				}
				this._faxOptions = new FaxOptions(recipientNumber);
				completed = true;
			}
			finally
			{
				if (!completed)
				{
					base.Dispose(true);
				}
			}
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="ceTe.BelleTor.Printing.FaxPrintJob">FaxPrintJob</see>
		/// class for printing a range of pages in an <see cref="ceTe.BelleTor.InputPdf">InputPdf</see> 
		/// object to the named fax printer.
		/// </summary>
		/// <param name="printerName">The printer name.</param>
		/// <param name="recipientNumber">The recipient's fax number.</param>
		/// <param name="inputPdf">The <see cref="ceTe.BelleTor.InputPdf">InputPdf</see> object to use.</param>
		/// <param name="startPage">The page number of the first page to print.</param>
		/// <param name="pageCount">The number of consecutive pages to print.</param>
		/// <exception cref="ceTe.BelleTor.Printing.PrintingException">The printer does not support faxing.</exception>
		public FaxPrintJob(string printerName, string recipientNumber, InputPdf inputPdf, int startPage, int pageCount):base(printerName, inputPdf, startPage, pageCount)
		{
			// Same rule as the other overloads: the base job is disposed unless the fax check and
			// options setup both complete.
			bool completed = false;
			try
			{
				if (!this.Printer.Fax)//printer dosen't support fax
				{
					throw new PrintingException("This printer (" + this.Printer.Name + ") does not support faxing.");
				}
				this._faxOptions = new FaxOptions(recipientNumber);
				completed = true;
			}
			finally
			{
				if (!completed)
				{
					base.Dispose(true);
				}
			}
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="ceTe.BelleTor.Printing.FaxPrintJob">FaxPrintJob</see>
		/// class for printing an <see cref="ceTe.BelleTor.InputPdf">InputPdf</see> object to the named fax printer.
		/// </summary>
		/// <param name="printerName">The printer name.</param>
		/// <param name="recipientNumber">The recipient's fax number.</param>
		/// <param name="inputPdf">The <see cref="ceTe.BelleTor.InputPdf">InputPdf</see> object to use.</param>
		/// <exception cref="ceTe.BelleTor.Printing.PrintingException">"The printer does not support faxing.</exception>
		public FaxPrintJob(string printerName, string recipientNumber, InputPdf inputPdf):base(printerName, inputPdf)
		{
			// Same rule as the other overloads: the base job is disposed unless the fax check and
			// options setup both complete.
			bool completed = false;
			try
			{
				if (!this.Printer.Fax)//printer dosen't support fax
				{
					throw new PrintingException("This printer (" + this.Printer.Name + ") does not support faxing.");
				}
				this._faxOptions = new FaxOptions(recipientNumber);
				completed = true;
			}
			finally
			{
				if (!completed)
				{
					base.Dispose(true);
				}
			}
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="ceTe.BelleTor.Printing.FaxPrintJob">FaxPrintJob</see> object
		/// for printing a PDF document on the named fax printer. Before starting the print 
		/// job, use the <see cref="ceTe.BelleTor.Printing.PrintJob.Pages">Pages</see> property
		/// to add pages to the print job.
		/// </summary>
		/// <param name="printerName">The printer name.</param>
		/// <param name="recipientNumber">The recipient's fax number.</param>
		/// <exception cref="ceTe.BelleTor.Printing.PrintingException">The printer does not support faxing.</exception>
		public FaxPrintJob(string printerName, string recipientNumber):base(printerName)
		{
			// With no pages given, only the printer is checked here; pages are added later through
			// Pages.
			bool completed = false;
			try
			{
				if (!this.Printer.Fax)//printer dosen't support fax
				{
					throw new PrintingException("This printer (" + this.Printer.Name + ") does not support faxing.");
				}
				this._faxOptions = new FaxOptions(recipientNumber);
				completed = true;
			}
			finally
			{
				if (!completed)
				{
					base.Dispose(true);
				}
			}
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="ceTe.BelleTor.Printing.FaxPrintJob">FaxPrintJob</see>
		/// class for printing a range of pages in a file to the named fax printer.
		/// </summary>
		/// <param name="printer">The printer.</param>
		/// <param name="recipientNumber">The recipient's fax number.</param>
		/// <param name="pdfFileName">The path of the PDF file to print.</param>
		/// <param name="startPage">The page number of the first page to print.</param>
		/// <param name="pageCount">The number of consecutive pages to print.</param>
		/// <exception cref="ceTe.BelleTor.Printing.PrintingException">This printer does not support faxing.</exception>
		public FaxPrintJob(Printer printer, string recipientNumber, string pdfFileName, int startPage, int pageCount):base(printer, pdfFileName, startPage, pageCount)
		{
			// Same rule as the other overloads: the base job is disposed unless the fax check and
			// options setup both complete.
			bool completed = false;
			try
			{
				if (!this.Printer.Fax)//printer dosen't support fax
				{
					throw new PrintingException("This printer (" + this.Printer.Name + ") does not support faxing.");
				}
				this._faxOptions = new FaxOptions(recipientNumber);
				completed = true;
			}
			finally
			{
				if (!completed)
				{
					base.Dispose(true);
				}
			}
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="ceTe.BelleTor.Printing.FaxPrintJob">FaxPrintJob</see>
		/// class for printing a range of pages in an <see cref="ceTe.BelleTor.InputPdf">InputPdf</see> 
		/// object to the named fax printer.
		/// </summary>
		/// <param name="printer">The printer.</param>
		/// <param name="recipientNumber">The recipient's fax number.</param>
		/// <param name="inputPdf">The <see cref="ceTe.BelleTor.InputPdf">InputPdf</see> object to use.</param>
		/// <param name="startPage">The page number of the first page to print.</param>
		/// <param name="pageCount">The number of consecutive pages to print.</param>
		/// <exception cref="ceTe.BelleTor.Printing.PrintingException">The printer does not support faxing.</exception>
		public FaxPrintJob(Printer printer, string recipientNumber, InputPdf inputPdf, int startPage, int pageCount):base(printer, inputPdf, startPage, pageCount)
		{
			// Same rule as the other overloads: the base job is disposed unless the fax check and
			// options setup both complete.
			bool completed = false;
			try
			{
				if (!this.Printer.Fax)//printer dosen't support fax
				{
					throw new PrintingException("This printer (" + this.Printer.Name + ") does not support faxing.");
				}
				this._faxOptions = new FaxOptions(recipientNumber);
				completed = true;
			}
			finally
			{
				if (!completed)
				{
					base.Dispose(true);
				}
			}
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="ceTe.BelleTor.Printing.FaxPrintJob">FaxPrintJob</see>
		/// class for printing the whole file to the named printer.
		/// </summary>
		/// <param name="printer">The printer.</param>
		/// <param name="recipientNumber">The recipient's fax number.</param>
		/// <param name="pdfFileName">The path of the PDF file to print.</param>
		/// <exception cref="ceTe.BelleTor.Printing.PrintingException">The printer does not support faxing.</exception>
		public FaxPrintJob(Printer printer, string recipientNumber, string pdfFileName):base(printer, pdfFileName)
		{
			// Same rule as the other overloads: the base job is disposed unless the fax check and
			// options setup both complete.
			bool completed = false;
			try
			{
				if (!this.Printer.Fax)//printer dosen't support fax
				{
					throw new PrintingException("This printer (" + this.Printer.Name + ") does not support faxing.");
				}
				this._faxOptions = new FaxOptions(recipientNumber);
				completed = true;
			}
			finally
			{
				if (!completed)
				{
					base.Dispose(true);
				}
			}
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="ceTe.BelleTor.Printing.FaxPrintJob">FaxPrintJob</see>
		/// class for printing an <see cref="ceTe.BelleTor.InputPdf">InputPdf</see> object to the named fax printer.
		/// </summary>
		/// <param name="printer">The printer.</param>
		/// <param name="recipientNumber">The recipient's fax number.</param>
		/// <param name="inputPdf">The <see cref="ceTe.BelleTor.InputPdf">InputPdf</see> object to use.</param>
		/// <exception cref="ceTe.BelleTor.Printing.PrintingException">"The printer does not support faxing.</exception>
		public FaxPrintJob(Printer printer, string recipientNumber, InputPdf inputPdf):base(printer, inputPdf)
		{
			// Same rule as the other overloads: the base job is disposed unless the fax check and
			// options setup both complete.
			bool completed = false;
			try
			{
				if (!this.Printer.Fax)//printer dosen't support fax
				{
					throw new PrintingException("This printer (" + this.Printer.Name + ") does not support faxing.");
				}
				this._faxOptions = new FaxOptions(recipientNumber);
				completed = true;
			}
			finally
			{
				if (!completed)
				{
					base.Dispose(true);
				}
			}
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="ceTe.BelleTor.Printing.FaxPrintJob">FaxPrintJob</see> object
		/// for printing a PDF document on the named fax printer. Before starting the print 
		/// job, use the <see cref="ceTe.BelleTor.Printing.PrintJob.Pages">Pages</see> property
		/// to add pages to the print job.
		/// </summary>
		/// <param name="printer">The printer.</param>
		/// <param name="recipientNumber">The recipient's fax number.</param>
		/// <exception cref="ceTe.BelleTor.Printing.PrintingException">The printer does not support faxing.</exception>
		public FaxPrintJob(Printer printer, string recipientNumber):base(printer)
		{
			// Same rule as the other overloads: the base job is disposed unless the fax check and
			// options setup both complete.
			bool completed = false;
			try
			{
				if (!this.Printer.Fax)//printer dosen't support fax
				{
					throw new PrintingException("This printer (" + this.Printer.Name + ") does not support faxing.");
				}
				this._faxOptions = new FaxOptions(recipientNumber);
				completed = true;
			}
			finally
			{
				if (!completed)
				{
					base.Dispose(true);
				}
			}
		}
		/// <summary>
		/// Called on the disposing path; does nothing when the handle is already null, so repeated
		/// calls are harmless.
		/// </summary>
		private unsafe void ReleaseDocumentHandle()
		{
			DocumentHandle* handle = this._documentHandle;
			if (handle != null)
			{
				NativeMethods.DeleteDocument((void*)handle);
				this._documentHandle = null;
			}
		}
		/// <summary>
		/// Called on the finalizer path; it has the same body as ReleaseDocumentHandle.
		/// </summary>
		private unsafe void FreeDocumentHandle()
		{
			DocumentHandle* handle = this._documentHandle;
			if (handle != null)
			{
				NativeMethods.DeleteDocument((void*)handle);
				this._documentHandle = null;
			}
		}
		/// <summary>
		/// Gets the <see cref="ceTe.BelleTor.Printing.FaxOptions">FaxOptions</see>
		/// object for specifying fax print job options (such as the recipient fax number).
		/// </summary>
		public FaxOptions FaxOptions
		{
			get
			{
				return ((FaxOptions)(this._faxOptions));
			}
		}
		/// <summary>
		/// Lets the finally blocks run even when native code raises a corrupted-state exception, so
		/// base disposal still happens.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				try
				{
					this.ReleaseDocumentHandle();
					// The return leaves the method only after the finally block has run
					// base.Dispose(true), so the finalizer branch below is never reached when
					// disposing.
					return;
				}
				finally
				{
					// Base disposal must run even if deleting the native document throws.
					base.Dispose(true);
				}
			}
			try
			{
				this.FreeDocumentHandle();
			}
			finally
			{
				base.Dispose(false);
			}
		}
	}
}
