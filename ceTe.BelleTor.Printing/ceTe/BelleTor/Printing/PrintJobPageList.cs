using System;
using System.Collections;
using System.Collections.Generic;

namespace ceTe.BelleTor.Printing
{
	/// <summary>
	/// Represents the page list for a <see cref="ceTe.BelleTor.Printing.PrintJob">PrintJob</see> object.
	/// </summary>
	public class PrintJobPageList : IEnumerable<PrintJobPage>
	{
		private List<PrintJobPage> _pages;
		private PrintJob _printJob;
		/// <summary>
		/// Gets the <see cref="ceTe.BelleTor.Printing.PrintJobPage">PrintJobPage</see> object at the given index.
		/// </summary>
		public PrintJobPage this[int index]
		{
			get
			{
				return this._pages[index];
			}
		}
		/// <summary>
		/// Gets the number of <see cref="ceTe.BelleTor.Printing.PrintJobPage">PrintJobPage</see> objects in 
		/// this <see cref="ceTe.BelleTor.Printing.PrintJobPageList">PrintJobPageList</see>.
		/// </summary>
		public int Count
		{
			get
			{
				return this._pages.Count;
			}
		}
		
		/// <summary>
		/// Adds a print job page for the specified range of pages in the PDF file to this 
		/// <see cref="ceTe.BelleTor.Printing.PrintJobPageList">PrintJobPageList</see>.
		/// </summary>
		/// <param name="pdfFilePath">The path of the PDF file.</param>
		/// <param name="startPage">The number of the first page to print.</param>
		/// <param name="pageCount">The number of pages to print.</param>
		public void Add(string pdfFilePath, int startPage, int pageCount)
		{
			// Example: startPage 3, pageCount 2 on a 10-page file adds indexes 2 and 3.
			int pageIndex,addedCount;
			InputPdf inputPdf = new InputPdf(pdfFilePath);
			// The opened file is registered with the job so it is disposed along with the job, not
			// by this list.
			this._printJob.InputputPdfToDispose.Add(inputPdf);
			pageIndex = startPage - 1;
			addedCount = 0;
			// A pageCount of zero or less adds nothing. A range that runs past the end stops at
			// the last page without error, so fewer than pageCount pages may be added.
			if (0 < pageCount)
			{
				while (pageIndex < inputPdf.Pages.Count)
				{
					InputPdfPage inputPdfPage = inputPdf.Pages[pageIndex];
					pageIndex = pageIndex + 1;
					this._pages.Add(new PrintJobPage(this._printJob, inputPdfPage));
					addedCount = addedCount + 1;
					if (addedCount >= pageCount)
					{
						break;
					}
				}
			}
		}
		/// <summary>
		/// Adds a print job page for one page the PDF file to this 
		/// <see cref="ceTe.BelleTor.Printing.PrintJobPageList">PrintJobPageList</see>.
		/// </summary>
		/// <param name="pdfFilePath">The path of the PDF file.</param>
		/// <param name="pageNumber">The page number.</param>
		/// <returns>The <see cref="ceTe.BelleTor.Printing.PrintJobPage">PrintJobPage</see> object that
		/// represents the added print job page.</returns>
		public PrintJobPage Add(string pdfFilePath, int pageNumber)
		{
			PrintJobPage printJobPage;
			InputPdf inputPdf = new InputPdf(pdfFilePath);
			this._printJob.InputputPdfToDispose.Add(inputPdf);
			// pageNumber is one-based; an out-of-range number throws from the page indexer, after
			// the file has already been registered for disposal.
			InputPdfPage inputPdfPage = inputPdf.Pages[pageNumber - 1];
			printJobPage = new PrintJobPage(this._printJob, inputPdfPage);
			this._pages.Add(printJobPage);
			return printJobPage;
		}
		/// <summary>
		/// Adds a print job page for each page in a PDF file to this 
		/// <see cref="ceTe.BelleTor.Printing.PrintJobPageList">PrintJobPageList</see>.
		/// </summary>
		/// <param name="pdfFilePath">The path of the PDF file</param>
		public void Add(string pdfFilePath)
		{
			int pageIndex;
			InputPdf inputPdf = new InputPdf(pdfFilePath);
			this._printJob.InputputPdfToDispose.Add(inputPdf);
			pageIndex = 0;
			if (0 < inputPdf.Pages.Count)
			{
				do
				{
					this._pages.Add(new PrintJobPage(this._printJob, inputPdf.Pages[pageIndex]));
					pageIndex = pageIndex + 1;
				}
				while (pageIndex < inputPdf.Pages.Count);
			}
		}
		/// <summary>
		/// Adds a <see cref="ceTe.BelleTor.Printing.PrintJobPage">PrintJobPage</see> object for the 
		/// specified <see cref="ceTe.BelleTor.InputPdfPage">InputPdfPage</see> object
		/// to this <see cref="ceTe.BelleTor.Printing.PrintJobPageList">PrintJobPageList</see>.
		/// </summary>
		/// <param name="page">An <see cref="ceTe.BelleTor.InputPdfPage">InputPdfPage</see> object
		/// that specifies the page to print.</param>
		/// <returns>The print job page.</returns>
		public PrintJobPage Add(InputPdfPage page)
		{
			PrintJobPage printJobPage = new PrintJobPage(this._printJob, page);
			this._pages.Add(printJobPage);
			return printJobPage;
		}
		/// <summary>
		/// Adds a print job page for a range in the specified <see cref="ceTe.BelleTor.InputPdf">InputPdf</see> 
		/// object to this <see cref="ceTe.BelleTor.Printing.PrintJobPageList">PrintJobPageList</see>.
		/// </summary>
		/// <param name="pdf">An <see cref="ceTe.BelleTor.InputPdf">InputPdf</see> object that represents the
		/// input PDF document.</param>
		/// <param name="startPage">The page number of the first page to print.</param>
		/// <param name="pageCount">The number of pages to print.</param>
		public void Add(InputPdf pdf, int startPage, int pageCount)
		{
			// Same range rules as the file overload, but the caller keeps ownership of pdf.
			int pageIndex = startPage - 1;
			int addedCount = 0;
			if (0 < pageCount)
			{
				while (pageIndex < pdf.Pages.Count)
				{
					InputPdfPage inputPdfPage = pdf.Pages[pageIndex];
					pageIndex = pageIndex + 1;
					this._pages.Add(new PrintJobPage(this._printJob, inputPdfPage));
					addedCount = addedCount + 1;
					if (addedCount >= pageCount)
					{
						break;
					}
				}
			}
		}
		/// <summary>
		/// Adds a print job page for each page in the specified <see cref="InputPdf">InputPdf</see> 
		/// object to this <see cref="ceTe.BelleTor.Printing.PrintJobPageList">PrintJobPageList</see>.
		/// </summary>
		/// <param name="pdf">An <see cref="ceTe.BelleTor.InputPdf">InputPdf</see> object that represents the
		/// input PDF document.</param>
		public void Add(InputPdf pdf)
		{
			int pageIndex = 0;
			if (0 < pdf.Pages.Count)
			{
				do
				{
					this._pages.Add(new PrintJobPage(this._printJob, pdf.Pages[pageIndex]));
					pageIndex = pageIndex + 1;
				}
				while (pageIndex < pdf.Pages.Count);
			}
		}
		internal PrintJobPageList(PrintJob parentPrintJob, int initialCount)
		{
			this._printJob = parentPrintJob;
			this._pages = new List<PrintJobPage>(initialCount);
		}
		
		internal void PrintAll()
		{
			int pageIndex = 0;
			if (0 < this._pages.Count)
			{
				// Abort is checked before each page, so pages already sent stay printed and the
				// remaining pages are skipped.
				while (!this._printJob.PrintJobAborted)
				{
					this._pages[pageIndex].PrintPage();
					// Each page's native data is released right after it prints, so a long job
					// does not hold every page at once.
					this._pages[pageIndex].InputPdfPage.ReleasePage();
					pageIndex = pageIndex + 1;
					if (pageIndex >= this._pages.Count)
					{
						break;
					}
				}
			}
		}
		IEnumerator IEnumerable.GetEnumerator()
		{
			return this._pages.GetEnumerator();
		}
		IEnumerator<PrintJobPage> IEnumerable<PrintJobPage>.GetEnumerator()
		{
			return this._pages.GetEnumerator();
		}
	}
}
