/*
 * Places one PDF page on a printer device context, either at its own size or scaled to fit. Print
 * reads the physical sheet size. It then calls PrintScaled for upright placement or
 * PrintScaledRotated for rotated placement, choosing from the page's inherited orientation, or by
 * comparing shapes when the orientation is Auto. Those two convert the page from points to device
 * pixels and, using ScaleTo and the shrink and expand flags, pick one of four private placement
 * methods. Each placement method works out the drawn extent and an offset from the inherited
 * alignment, adjusts the orientation code for Rotated, and passes everything to
 * InputPdf.PrintPage.
 */
namespace ceTe.BelleTor.Printing
{
	using System;
	using System.Runtime.InteropServices;

	public class AutoPageScaling : PageScaling
	{

		#region Private variables
		/// <summary>
		/// When true, a page smaller than the target area in both width and height is enlarged to
		/// fit. A page that is smaller in only one dimension keeps its own size unless shrinking
		/// applies.
		/// </summary>
		private bool expandIfNeeded;
		/// <summary>
		/// When true, a page larger than the target area in either width or height is reduced until
		/// it fits in both.
		/// </summary>
		private bool shrinkIfNeeded;
		/// <summary>
		/// Selects the target area: the printable area (HORZRES by VERTRES) or the whole physical
		/// sheet.
		/// </summary>
		private ScaleTo scaleTo;

		#endregion
		#region Public Properties

		public bool AutoExpand
		{
			get
			{
				return expandIfNeeded;
			}
			set
			{
				expandIfNeeded = value;
			}
		}


		public bool AutoShrink
		{
			get
			{
				return shrinkIfNeeded;
			}
			set
			{
				shrinkIfNeeded = value;
			}
		}

		public ScaleTo ScaleTo
		{
			get
			{
				return scaleTo;
			}
			set
			{
				scaleTo = value;
			}
		}
		#endregion

		/// <summary>
		/// Constructs an AutoPageScaling object.
		/// </summary>

		/// <param name="scaleTo">Whether the page is fitted to the printer's printable area or to the
		/// printer's physical page extents.</param>
		/// <param name="shrinkIfNeeded">Shrink the page if it is larger than the area it is fitted to.</param>
		/// <param name="expandIfNeeded">Expand the page if it is smaller than the area it is fitted to.</param>

		public AutoPageScaling(ScaleTo scaleTo, [MarshalAs(UnmanagedType.U1)] bool shrinkIfNeeded, [MarshalAs(UnmanagedType.U1)] bool expandIfNeeded)
		{
			this.scaleTo = scaleTo;
			this.shrinkIfNeeded = shrinkIfNeeded;
			this.expandIfNeeded = expandIfNeeded;
		}


		/// <summary>
		/// Constructs an AutoPageScaling object.
		/// expandIfNeeded defaults to false.
		/// shrinkIfNeeded defaults to true.
		/// </summary>

		/// <param name="scaleTo">Whether the page is fitted to the printer's printable area or to the
		/// printer's physical page extents.</param>

		public AutoPageScaling(ScaleTo scaleTo)
		{
			this.expandIfNeeded = false;
			this.shrinkIfNeeded = true;
			this.scaleTo = scaleTo;
		}


		/// <summary>
		/// Constructs an AutoPageScaling object.
		/// shrinkIfNeeded defaults to true.
		/// Scale to defaults to PagePrintableArea.
		/// </summary>

		public AutoPageScaling()
		{
			this.expandIfNeeded = false;
			this.shrinkIfNeeded = true;
			this.scaleTo = ScaleTo.PagePrintableArea;
		}

		#region Internal Methods

		/// <summary>
		/// Decides whether the page must be turned on the sheet. PHYSICALWIDTH and PHYSICALHEIGHT
		/// give the whole sheet in device pixels, and these values are passed on as the target size
		/// used when ScaleTo selects the page extents.
		/// </summary>
		unsafe internal override void Print(PrintJobPage printJobPage)
		{
			int printWidth = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALWIDTH);
			int printHeight = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALHEIGHT);

			OrientationType inheritedOrientation = printJobPage.InheritedOrientation.Type;

			// An explicit orientation is met by rotating only when the sheet's shape does not
			// already match it. A square sheet fails both strict comparisons, so it is always
			// rotated here.
			if (inheritedOrientation != OrientationType.Auto)
			{
				if (inheritedOrientation == OrientationType.Landscape)
				{
					if (printWidth > printHeight)
					{
						PrintScaled(printJobPage,printWidth, printHeight, printJobPage.InputPdfPage.Width, printJobPage.InputPdfPage.Height);
					}
					else
					{
						// The value 1 is the orientation code for the rotated case; upright
						// placement uses 0. The code is passed on unchanged to InputPdf.PrintPage.
						PrintScaledRotated(1,printJobPage,printWidth, printHeight, printJobPage.InputPdfPage.Width, printJobPage.InputPdfPage.Height);
					}
				}
				else
				{
					if (printHeight > printWidth)
					{
						PrintScaled(printJobPage,printWidth, printHeight, printJobPage.InputPdfPage.Width, printJobPage.InputPdfPage.Height);
					}
					else
					{
						PrintScaledRotated(1,printJobPage,printWidth, printHeight, printJobPage.InputPdfPage.Width, printJobPage.InputPdfPage.Height);
					}
				}
			}
			else
			{
				// Auto rotates only when sheet and page have opposite shapes. For example, a
				// portrait sheet of 4960 by 7016 pixels with a page of 842 by 595 points matches
				// the second clause. A square sheet or square page satisfies neither clause and
				// prints upright.
				if (( (printWidth > printHeight) && (printJobPage.InputPdfPage.Width < printJobPage.InputPdfPage.Height)) ||
				   ( (printWidth < printHeight) && (printJobPage.InputPdfPage.Width > printJobPage.InputPdfPage.Height)))
				{
					PrintScaledRotated(1,printJobPage,printWidth, printHeight, printJobPage.InputPdfPage.Width, printJobPage.InputPdfPage.Height);
				}
				else
				{
					PrintScaled(printJobPage,printWidth, printHeight, printJobPage.InputPdfPage.Width, printJobPage.InputPdfPage.Height);
				}
			}
		}

		/// <summary>
		/// Upright placement: sizes the page in device pixels and chooses scaled or actual-size
		/// drawing against the chosen target area. The printableWidth and printableHeight arguments
		/// are used only for the page-extents target.
		/// </summary>
		unsafe internal void PrintScaled(PrintJobPage printJobPage, int printableWidth, int printableHeight, double inputPdfPageWidth, double inputPdfPageHeight)
		{
			// Page sizes are in points (72 per inch), so pixels = dpi * points / 72, truncated. A
			// 612-point width at 600 dpi gives 5100 pixels.
			int inputPdfPageWidthInDevice = (int)((msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.LOGPIXELSX)*inputPdfPageWidth)/72);
			int inputPdfPageHeightInDevice = (int)((msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.LOGPIXELSY)*inputPdfPageHeight)/72);

			if(ScaleTo.PagePrintableArea == scaleTo)
			{
				int printerWidth = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.HORZRES);
				int printerHeight = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.VERTRES);
			
				// Shrinking fires when either dimension is too large; expanding fires only when
				// both are smaller. Example: with an area of 4800 by 6600 and a page of 5100 by
				// 6600, the page is scaled if shrinking is on. If only expanding is on, it is
				// drawn at its own size.
				if( ( shrinkIfNeeded && ( (inputPdfPageWidthInDevice > printerWidth) || (inputPdfPageHeightInDevice > printerHeight))) ||
					( ( expandIfNeeded && ( (inputPdfPageWidthInDevice < printerWidth) && (inputPdfPageHeightInDevice < printerHeight) ) ) ) )
				{
					PrintScaledPageUsingPagePrintableArea(0, printJobPage, printerWidth, printerHeight, inputPdfPageWidthInDevice, inputPdfPageHeightInDevice);
				}
				else
				{
					// Neither flag applies, so the page keeps its device size and is only aligned.
					PrintLetterPageUsingPagePrintableArea(0, printJobPage, printerWidth, printerHeight, inputPdfPageWidthInDevice, inputPdfPageHeightInDevice);
				}
			}
			else
			{
				if ( (shrinkIfNeeded && ( (inputPdfPageWidthInDevice > printableWidth) || (inputPdfPageHeightInDevice > printableHeight))) ||
					  ( expandIfNeeded && ( (inputPdfPageWidthInDevice < printableWidth) && (inputPdfPageHeightInDevice < printableHeight) ) ) )
				{
					PrintScaledPageUsingPageExtents(0, printJobPage, printableWidth, printableHeight, inputPdfPageWidthInDevice, inputPdfPageHeightInDevice);
				}
				else
				{
					PrintLetterPageUsingPageExtents(0, printJobPage, printableWidth, printableHeight, inputPdfPageWidthInDevice, inputPdfPageHeightInDevice);
				}
			}
		}

		/// <summary>
		/// Rotated counterpart of PrintScaled. The page's height is compared with the target's
		/// width, and its width with the target's height, because a turned page swaps its
		/// dimensions. The placement methods then receive the page height as width and the page
		/// width as height. A page of 842 by 595 points at 300 dpi therefore arrives as 2479 wide
		/// and 3508 high.
		/// </summary>
		unsafe internal void PrintScaledRotated(int orientation, PrintJobPage printJobPage, int printableWidth, int printableHeight, double inputPdfPageWidth, double inputPdfPageHeight)
		{
			int logpixelsx = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.LOGPIXELSX);
			int inputPdfPageWidthInDevice = (int)((logpixelsx*inputPdfPageWidth)/72);
			int inputPdfPageHeightInDevice = (int)((msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.LOGPIXELSY)*inputPdfPageHeight)/72);
			
			if(ScaleTo.PagePrintableArea == scaleTo)
			{
				int printerWidth = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.HORZRES);
				int printerHeight = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.VERTRES);
				
				if( (shrinkIfNeeded && ( (inputPdfPageHeightInDevice > printerWidth) || (inputPdfPageWidthInDevice > printerHeight)) )||
					( expandIfNeeded && ( (inputPdfPageHeightInDevice < printerWidth) && (inputPdfPageWidthInDevice < printerHeight))))
				{
					PrintScaledPageUsingPagePrintableArea(orientation, printJobPage, printerWidth, printerHeight, inputPdfPageHeightInDevice, inputPdfPageWidthInDevice);
				}
				else
				{
					PrintLetterPageUsingPagePrintableArea(orientation, printJobPage, printerWidth, printerHeight, inputPdfPageHeightInDevice, inputPdfPageWidthInDevice);
				}

			}
			else
			{
				// Same shrink and expand test as the printable-area branch, measured against the
				// sheet size that Print passed in.
				if( (shrinkIfNeeded && ((inputPdfPageHeightInDevice > printableWidth) || (inputPdfPageWidthInDevice > printableHeight))) ||
					(expandIfNeeded && (inputPdfPageHeightInDevice < printableWidth) && (inputPdfPageWidthInDevice < printableHeight)))
				{
					PrintScaledPageUsingPageExtents(orientation, printJobPage, printableWidth, printableHeight, inputPdfPageHeightInDevice, inputPdfPageWidthInDevice);
				}
				else
				{
					PrintLetterPageUsingPageExtents(orientation, printJobPage, printableWidth, printableHeight, inputPdfPageHeightInDevice, inputPdfPageWidthInDevice);
				}
			}
		}

		/// <summary>
		/// Draws the page at its device size, aligned within the whole physical sheet rather than
		/// the printable area.
		/// </summary>
		unsafe private void PrintLetterPageUsingPageExtents(int orientation, PrintJobPage printJobPage, int printableWidth, int printableHeight, int inputPdfPageWidth, int inputPdfPageHeight)
		{
			int xEx = inputPdfPageWidth; // passed and computed in device coordinates
			int yEx = inputPdfPageHeight;

			// Device coordinates start at the printable area's corner, which lies PHYSICALOFFSETX
			// and PHYSICALOFFSETY pixels in from the sheet edge. Each offset below subtracts these
			// so that it is measured from the sheet edge.
			int xmargin = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALOFFSETX);
			int ymargin = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALOFFSETY);

			// Offsets stay 0 for any alignment value the switches do not list.
			int xOff = 0;
			int yOff = 0;
			HorizontalAlign horizontalAlign = printJobPage.InheritedHorizontalAlign;
			switch (horizontalAlign)
			{
				case HorizontalAlign.Left:
				{
					xOff = -xmargin;
					break;
				}
				case HorizontalAlign.Center:
				{
					// Example: a sheet 5100 wide, a page of 4800 and a margin of 75 give (5100 -
					// 4800) / 2 - 75 = 75. Right alignment would give 5100 - 75 - 4800 = 225.
					xOff = (printableWidth - xEx)/2 - xmargin;
					break;
				}
				case HorizontalAlign.Right:
				{
					xOff = printableWidth - xmargin - xEx;
					break;
				}
			}

			VerticalAlign verticalAlign = printJobPage.InheritedVerticalAlign;
			switch (verticalAlign)
			{
				case VerticalAlign.Top:
				{
					yOff = -ymargin;
					break;
				}
				case VerticalAlign.Middle:
				{
					yOff = (printableHeight - yEx)/2 - ymargin;
					break;
				}
				case VerticalAlign.Bottom:
				{
					yOff = printableHeight - ymargin - yEx;
					break;
				}
			}

			// The native call takes the annotation choice as 1 or 0.
			int printAnnots = 0;
			if (true == printJobPage.InheritedPrintAnnotations)
			{
				printAnnots = 1;
			}

			if(true == printJobPage.InheritedOrientation.Rotated)
			{
				// Rotated adds 2 within the range 0 to 3, so 0 becomes 2 and 1 becomes 3.
				orientation = (orientation+2)%4;
			}
			// Passes the device context, native page handle, position, extent in device pixels,
			// orientation code, annotation flag and the job's color setting to InputPdf.PrintPage.
			InputPdf.PrintPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, xOff, yOff, xEx, yEx, orientation, printAnnots, printJobPage.PrintJob.PrintOptions.Color);
		}

		/// <summary>
		/// Draws the page at its device size, aligned within the printable area. Device coordinates
		/// start there, so no margin is subtracted. A page larger than the area gets negative
		/// offsets: centering 5100 pixels in 4800 gives -150.
		/// </summary>
		unsafe private void PrintLetterPageUsingPagePrintableArea(int orientation, PrintJobPage printJobPage, int printableWidth, int printableHeight, int inputPdfPageWidth, int inputPdfPageHeight)
		{
			int xEx = (int)inputPdfPageWidth; // passed and computed in device coordinates
			int yEx = (int)inputPdfPageHeight;

			int xOff = 0;
			int yOff = 0;
			HorizontalAlign horizontalAlign = printJobPage.InheritedHorizontalAlign;
			switch (horizontalAlign)
			{
				case HorizontalAlign.Left:
				{
					xOff = 0;
					break;
				}
				case HorizontalAlign.Center:
				{
					xOff = (printableWidth - xEx)/2;
					break;
				}
				case HorizontalAlign.Right:
				{
					xOff = printableWidth - xEx;
					break;
				}
			}

			VerticalAlign verticalAlign = printJobPage.InheritedVerticalAlign;
			switch (verticalAlign)
			{
				case VerticalAlign.Top:
				{
					yOff = 0;
					break;
				}
				case VerticalAlign.Middle:
				{
					yOff = (printableHeight - yEx)/2;
					break;
				}
				case VerticalAlign.Bottom:
				{
					yOff = printableHeight - yEx;
					break;
				}
			}

			// Annotation flag and orientation adjustment work as in
			// PrintLetterPageUsingPageExtents.
			int printAnnots = 0;
			if (true == printJobPage.InheritedPrintAnnotations)
			{
				printAnnots = 1;
			}

			if(true == printJobPage.InheritedOrientation.Rotated)
			{
				orientation = (orientation+2)%4;
			}
			InputPdf.PrintPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, xOff, yOff, xEx, yEx, orientation, printAnnots, printJobPage.PrintJob.PrintOptions.Color);
		}


		/// <summary>
		/// Fits the page into the printable area with one factor for both axes, the smaller of the
		/// two ratios. This keeps the aspect ratio, and neither side exceeds the area.
		/// </summary>
		unsafe private void PrintScaledPageUsingPagePrintableArea(int orientation, PrintJobPage printJobPage, int printableWidth, int printableHeight, int inputPdfPageWidth, int inputPdfPageHeight)
		{

			int xEx;
			int yEx;
			float scale;


			float xScale = (float)((float)printableWidth)/inputPdfPageWidth;
			float yScale = (float)((float)printableHeight)/inputPdfPageHeight;
			scale = xScale;
			if (yScale < xScale)
			{
				scale = yScale;
			}

			// Example: with an area of 4800 by 6600 and a page of 5100 by 6600, xScale is about
			// 0.941 and yScale is 1.0, so the scale is about 0.941. The extent is about 4800 by
			// 6211 after truncation, and float rounding can lose a pixel. Middle alignment then
			// gives yOff = (6600 - 6211) / 2 = 194.
			xEx = (int)(inputPdfPageWidth*scale);
			yEx = (int)(inputPdfPageHeight*scale);

			int xOff = 0;
			int yOff = 0;

			HorizontalAlign horizontalAlign = printJobPage.InheritedHorizontalAlign;
			switch (horizontalAlign)
			{
				case HorizontalAlign.Left:
				{
					xOff = 0;
					break;
				}
				case HorizontalAlign.Center:
				{
					xOff = (printableWidth - xEx)/2;
					break;
				}
				case HorizontalAlign.Right:
				{
					xOff = printableWidth - xEx;
					break;
				}
			}

			VerticalAlign verticalAlign = printJobPage.InheritedVerticalAlign;
			switch (verticalAlign)
			{
				case VerticalAlign.Top:
				{
					yOff = 0;
					break;
				}
				case VerticalAlign.Middle:
				{
					yOff = (printableHeight - yEx)/2;
					break;
				}
				case VerticalAlign.Bottom:
				{
					yOff = printableHeight - yEx;
					break;
				}
			}

			int printAnnots = 0;
			if (true == printJobPage.InheritedPrintAnnotations)
			{
				printAnnots = 1;
			}

			if(true == printJobPage.InheritedOrientation.Rotated)
			{
				orientation = (orientation+2)%4;
			}
			InputPdf.PrintPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, xOff, yOff, xEx, yEx, orientation, printAnnots, printJobPage.PrintJob.PrintOptions.Color);		
		}

		/// <summary>
		/// Same fit as the printable-area version, but against the whole sheet size supplied by
		/// Print. The offsets then subtract the physical offset, as in
		/// PrintLetterPageUsingPageExtents, so the page is aligned to the sheet edges.
		/// </summary>
		unsafe private void PrintScaledPageUsingPageExtents(int orientation, PrintJobPage printJobPage, int printableWidth, int printableHeight, int inputPdfPageWidth, int inputPdfPageHeight)
		{

			int xEx;
			int yEx;
			float scale;

			float xScale = (float)((float)printableWidth)/inputPdfPageWidth;
			float yScale = (float)((float)printableHeight)/inputPdfPageHeight;
			scale = xScale;
			if (yScale < xScale)
			{
				scale = yScale;
			}

			xEx = (int)(inputPdfPageWidth*scale);
			yEx = (int)(inputPdfPageHeight*scale);

			// Read after scaling, because only the offsets depend on these values.
			int xmargin = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALOFFSETX);
			int ymargin = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALOFFSETY);

			int xOff = 0;
			int yOff = 0;

			HorizontalAlign horizontalAlign = printJobPage.InheritedHorizontalAlign;
			switch (horizontalAlign)
			{
				case HorizontalAlign.Left:
				{
					xOff = -xmargin;
					break;
				}
				case HorizontalAlign.Center:
				{
					xOff = (printableWidth - xEx)/2 - xmargin;
					break;
				}
				case HorizontalAlign.Right:
				{
					xOff = printableWidth - xmargin - xEx;
					break;
				}
			}

			VerticalAlign verticalAlign = printJobPage.InheritedVerticalAlign;
			switch (verticalAlign)
			{
				case VerticalAlign.Top:
				{
					yOff = -ymargin;
					break;
				}
				case VerticalAlign.Middle:
				{
					yOff = (printableHeight - yEx)/2 - ymargin;
					break;
				}
				case VerticalAlign.Bottom:
				{
					yOff = printableHeight - ymargin - yEx;
					break;
				}
			}

			int printAnnots = 0;
			if (true == printJobPage.InheritedPrintAnnotations)
			{
				printAnnots = 1;
			}

			if(true == printJobPage.InheritedOrientation.Rotated)
			{
				orientation = (orientation+2)%4;
			}
			InputPdf.PrintPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, xOff, yOff, xEx, yEx, orientation, printAnnots, printJobPage.PrintJob.PrintOptions.Color);		
		}
		#endregion

	}
}
