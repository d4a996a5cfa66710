/*
 * Binds one PDF page to a print job and prints it on the job's DC. Each setting comes from the
 * per-page options once they exist, otherwise from the job's options, so a page without its own
 * options follows later changes to the job. PrintPage resolves paper size, source, media type and
 * scaling this way. It updates the job's shared device mode and DC when the resolved settings call
 * for it, then brackets the scaling's drawing with StartPage and EndPage.
 */
namespace ceTe.BelleTor.Printing
{
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	public class PrintJobPage
	{
		private PrintJob printJob;

		private InputPdfPage inputPdfPage;

		/// <summary>
		/// Stays null until PrintOptions is first read. That read alone switches every inherited
		/// getter, and PrintPage, from the job's options to this object.
		/// </summary>
		private PrintJobPagePrintOptions printOptions = null;

		public InputPdfPage InputPdfPage
		{
			get
			{
				return this.inputPdfPage;
			}
		}

		/// <summary>
		/// Creating the per-page options here ends inheritance from the job, so read this only when
		/// the page is meant to have its own settings.
		/// </summary>
		public PrintJobPagePrintOptions PrintOptions
		{
			get
			{
				if (this.printOptions == null)
				{
					this.printOptions = new PrintJobPagePrintOptions(this.printJob);
				}
				return this.printOptions;
			}
		}

		/// <summary>
		/// Every page of a job draws on the same DC, the job's PrinterHdc.
		/// </summary>
		internal unsafe DeviceContext* Hdc
		{
			get
			{
				return this.printJob.PrinterHdc;
			}
		}

		internal HorizontalAlign InheritedHorizontalAlign
		{
			get
			{
				PrintJobPagePrintOptions printJobPagePrintOption = this.printOptions;
				if (printJobPagePrintOption == null)
				{
					return this.printJob.PrintOptions.HorizontalAlign;
				}
				return printJobPagePrintOption.HorizontalAlign;
			}
		}

		internal bool InheritedPrintAnnotations
		{
			[return: MarshalAs(UnmanagedType.U1)]
			get
			{
				PrintJobPagePrintOptions printJobPagePrintOption = this.printOptions;
				if (printJobPagePrintOption == null)
				{
					return this.printJob.PrintOptions.PrintAnnotations;
				}
				return printJobPagePrintOption.PrintAnnotations;
			}
		}

		internal PageOrientation InheritedOrientation
		{
			get
			{
				PrintJobPagePrintOptions printJobPagePrintOption = this.printOptions;
				if (printJobPagePrintOption == null)
				{
					return this.printJob.PrintOptions.Orientation;
				}
				return printJobPagePrintOption.Orientation;
			}
		}

		internal PrintJob PrintJob
		{
			get
			{
				return this.printJob;
			}
		}

		internal VerticalAlign InheritedVerticalAlign
		{
			get
			{
				PrintJobPagePrintOptions printJobPagePrintOption = this.printOptions;
				if (printJobPagePrintOption == null)
				{
					return this.printJob.PrintOptions.VerticalAlign;
				}
				return printJobPagePrintOption.VerticalAlign;
			}
		}

		internal PrintJobPage(PrintJob printJob, InputPdfPage inputPdfPage)
		{
			this.printJob = printJob;
			this.inputPdfPage = inputPdfPage;
		}

		/// <summary>
		/// Each setting is taken from the per-page options when they exist and from the job's
		/// options otherwise.
		/// </summary>
		internal unsafe void PrintPage()
		{
			MediaType mediaType;
			PaperSource paperSource;
			PaperSize paperSize;
			PrintJobPagePrintOptions printJobPagePrintOption = this.printOptions;
			if (printJobPagePrintOption == null)
			{
				paperSize = this.printJob.PrintOptions.PaperSize;
			}
			else
			{
				paperSize = printJobPagePrintOption.PaperSize;
			}
			PrintJobPagePrintOptions printJobPagePrintOption1 = this.printOptions;
			if (printJobPagePrintOption1 == null)
			{
				paperSource = this.printJob.PrintOptions.PaperSource;
			}
			else
			{
				paperSource = printJobPagePrintOption1.PaperSource;
			}
			PrintJobPagePrintOptions printJobPagePrintOption2 = this.printOptions;
			if (printJobPagePrintOption2 == null)
			{
				mediaType = this.printJob.PrintOptions.MediaType;
			}
			else
			{
				mediaType = printJobPagePrintOption2.MediaType;
			}
			PrintJobPagePrintOptions printJobPagePrintOption3 = this.printOptions;
			PageScaling scaling;
			if (printJobPagePrintOption3 == null)
			{
				scaling = this.printJob.PrintOptions.Scaling;
			}
			else
			{
				scaling = printJobPagePrintOption3.Scaling;
			}
			// For PaperSize, MatchesDeviceMode returns true when the device mode holds different
			// paper. If any of the three calls returns true, all three settings are written into
			// the job's shared DevMode, which keeps them for the next page's comparison, and
			// ResetDC applies it. Example: with source and media type unchanged, pages alternating
			// between two paper sizes reset the DC before each page.
			if (paperSize.MatchesDeviceMode((DevMode*)this.printJob.PrintOptions.DevMode) || paperSource.MatchesDeviceMode((DevMode*)this.printJob.PrintOptions.DevMode) || mediaType.MatchesDeviceMode((DevMode*)this.printJob.PrintOptions.DevMode))
			{
				paperSize.ApplyToDeviceMode((DevMode*)this.printJob.PrintOptions.DevMode);
				paperSource.AddToDevMode((DevMode*)this.printJob.PrintOptions.DevMode);
				mediaType.AddToDevMode((DevMode*)this.printJob.PrintOptions.DevMode);
				// ResetDC runs before StartPage because GDI disables it between StartPage and
				// EndPage.
				Module1.ResetDC(this.printJob.PrinterHdc, (DevMode*)this.printJob.PrintOptions.DevMode);
			}
			// The scaling draws between StartPage and EndPage, giving one printer page for each
			// PrintJobPage.
			Module1.StartPage(this.printJob.PrinterHdc);
			scaling.Print(this);
			Module1.EndPage(this.printJob.PrinterHdc);
		}
	}
}
