/*
 * Draws a PDF page on the printer at its own physical size rather than stretched to the sheet.
 * Print reads the sheet size in device pixels and, from the orientation setting and the shapes of
 * sheet and page, calls PrintUnrotated or PrintRotated with a rotation value of 1. Both helpers
 * convert the page's point size to device pixels and place it by the inherited horizontal and
 * vertical alignment. They then pass the box, rotation, annotation flag and the job's colour
 * option to InputPdf.PrintPage on the page's printer DC.
 */
namespace ceTe.BelleTor.Printing
{
	using System;
	using System.Runtime.CompilerServices;

	public class ActualSizePageScaling : PageScaling
	{
		internal ActualSizePageScaling()
		{
		}

		private unsafe void PrintUnrotated(PrintJobPage printJobPage, int paperWidth, int paperHeight)
		{
			int annotations;
			int y;
			int x;
			// GDI measures drawing from the corner of the printable area, which sits this many
			// pixels in from the sheet's edge; subtracting these offsets below positions the page
			// against the physical sheet.
			int offsetX = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALOFFSETX);
			int offsetY = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALOFFSETY);
			// Points to pixels: PDF units are 1/72 inch, so a 612-point-wide page at 600 dpi
			// becomes 612 * 600 / 72 = 5100 pixels; the cast drops any fraction.
			int width = (int)(printJobPage.InputPdfPage.Width * (double)msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.LOGPIXELSX) / (double)72);
			int height = (int)(printJobPage.InputPdfPage.Height * (double)msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.LOGPIXELSY) / (double)72);
			// Any value other than Left or Center falls to the default and aligns right. Example:
			// with a 5100 sheet, a 4800 page and offset 100, Center gives x = 150 - 100 = 50 and
			// the default gives x = 300 - 100 = 200.
			switch (printJobPage.InheritedHorizontalAlign)
			{
				case HorizontalAlign.Left:
				{
					x = -offsetX;
					break;
				}
				case HorizontalAlign.Center:
				{
					x = (paperWidth - width) / 2 - offsetX;
					break;
				}
				default:
				{
					x = paperWidth - width - offsetX;
					break;
				}
			}
			// Same scheme vertically; anything other than Top or Middle aligns to the bottom edge.
			switch (printJobPage.InheritedVerticalAlign)
			{
				case VerticalAlign.Top:
				{
					y = -offsetY;
					break;
				}
				case VerticalAlign.Middle:
				{
					y = (paperHeight - height) / 2 - offsetY;
					break;
				}
				default:
				{
					y = paperHeight - height - offsetY;
					break;
				}
			}
			// The native call takes the annotation choice as an int: 1 when annotations are to be
			// printed, otherwise 0.
			annotations = 0;
			if (printJobPage.InheritedPrintAnnotations)
			{
				annotations = 1;
			}
			// The Rotated flag switches the rotation value from 0 to 2, the same shift of two that
			// PrintRotated adds to its own value.
			if (printJobPage.InheritedOrientation.Rotated)
			{
				InputPdf.PrintPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, width, height, 2, annotations, printJobPage.PrintJob.PrintOptions.Color);
				return;
			}
			InputPdf.PrintPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, width, height, 0, annotations, printJobPage.PrintJob.PrintOptions.Color);
		}

		/// <summary>
		/// Used when the page must be turned relative to the sheet. The page's height becomes its
		/// pixel width and its width becomes its pixel height, while alignment still measures
		/// against the sheet as the device reports it.
		/// </summary>
		private unsafe void PrintRotated(int rotation, PrintJobPage printJobPage, int paperWidth, int paperHeight)
		{
			int annotations;
			int y;
			int x;
			int height;
			int width;
			int offsetX = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALOFFSETX);
			int offsetY = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALOFFSETY);
			width = (int)(printJobPage.InputPdfPage.Height * (double)msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.LOGPIXELSX) / (double)72);
			height = (int)(printJobPage.InputPdfPage.Width * (double)msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.LOGPIXELSY) / (double)72);
			switch (printJobPage.InheritedHorizontalAlign)
			{
				case HorizontalAlign.Left:
				{
					x = -offsetX;
					break;
				}
				case HorizontalAlign.Center:
				{
					x = (paperWidth - width) / 2 - offsetX;
					break;
				}
				default:
				{
					x = paperWidth - width - offsetX;
					break;
				}
			}
			switch (printJobPage.InheritedVerticalAlign)
			{
				case VerticalAlign.Top:
				{
					y = -offsetY;
					break;
				}
				case VerticalAlign.Middle:
				{
					y = (paperHeight - height) / 2 - offsetY;
					break;
				}
				default:
				{
					y = paperHeight - height - offsetY;
					break;
				}
			}
			annotations = 0;
			if (printJobPage.InheritedPrintAnnotations)
			{
				annotations = 1;
			}
			// Rotated adds two modulo 4, so the value 1 that Print always passes becomes 3.
			if (printJobPage.InheritedOrientation.Rotated)
			{
				rotation = (rotation + 2) % 4;
			}
			InputPdf.PrintPage(printJobPage.Hdc, printJobPage.InputPdfPage.FpdfPage, x, y, width, height, rotation, annotations, printJobPage.PrintJob.PrintOptions.Color);
		}

		internal override unsafe void Print(PrintJobPage printJobPage)
		{
			int paperHeight;
			// Physical sheet size in device pixels, including the unprintable margins.
			int paperWidth = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALWIDTH);
			paperHeight = msvcrt.GetDeviceCaps(printJobPage.Hdc, (int)msvcrt.DeviceCapabilityIndex.PHYSICALHEIGHT);
			// Orientation decides only whether the page is turned; the size stays actual either
			// way. Portrait rotates on a sheet no taller than it is wide, and Landscape rotates on
			// a sheet no wider than it is tall. A type not listed here is handled like Portrait.
			switch (printJobPage.InheritedOrientation.Type)
			{
				case OrientationType.Portrait:
				default:
				{
					if (paperHeight <= paperWidth)
					{
						this.PrintRotated(1, printJobPage, paperWidth, paperHeight);
						break;
					}
					else
					{
						this.PrintUnrotated(printJobPage, paperWidth, paperHeight);
						break;
					}
				}
				case OrientationType.Landscape:
				{
					if (paperWidth <= paperHeight)
					{
						this.PrintRotated(1, printJobPage, paperWidth, paperHeight);
						break;
					}
					else
					{
						this.PrintUnrotated(printJobPage, paperWidth, paperHeight);
						break;
					}
				}
				// Auto rotates only when the shapes disagree: a wide sheet with a tall page, or a
				// tall sheet with a wide page. A square sheet or square page prints unrotated.
				// Example: a 5100 x 6600 sheet with a 792 x 612 page passes the outer test, fails
				// the inner one and rotates.
				case OrientationType.Auto:
				{
					if (paperWidth <= paperHeight || printJobPage.InputPdfPage.Width >= printJobPage.InputPdfPage.Height)
					{
						if (paperWidth >= paperHeight || printJobPage.InputPdfPage.Width <= printJobPage.InputPdfPage.Height)
						{
							this.PrintUnrotated(printJobPage, paperWidth, paperHeight);
						}
						else
						{
							this.PrintRotated(1, printJobPage, paperWidth, paperHeight);
						}
					}
					else
					{
						this.PrintRotated(1, printJobPage, paperWidth, paperHeight);
					}
					break;
				}
			}
		}
	}
}
