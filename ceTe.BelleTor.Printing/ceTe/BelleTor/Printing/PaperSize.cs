/*
 * Describes one paper size a printer offers; it can write itself into a device mode's paper fields
 * or compare itself with them.
 */
namespace ceTe.BelleTor.Printing
{
	using System.Runtime.InteropServices;

	public class PaperSize
	{
		private int height;

		private string name;

		private int paperKind;

		private NativePrinter printer;

		private int width;

		/// <summary>
		/// Width and height are in the device-mode units, tenths of a millimetre.
		/// </summary>
		internal PaperSize(NativePrinter printer, string name, int paperKind, int width, int height)
		{
			this.printer = printer;
			this.name = name;
			this.paperKind = paperKind;
			this.width = width;
			this.height = height;
		}

		public int DeviceContextPaper
		{
			get
			{
				return this.paperKind;
			}
		}

		public double Height
		{
			get
			{
				// Tenths of a millimetre to points: one point is 254 / 72 = 3.5277... tenths, so a
				// stored width of 2100 reads as about 595.3.
				return (double)this.height / 3.5277777777777777;
			}
		}

		public string Name
		{
			get
			{
				return this.name;
			}
		}

		internal NativePrinter Printer
		{
			get
			{
				return this.printer;
			}
		}

		public double Width
		{
			get
			{
				return (double)this.width / 3.5277777777777777;
			}
		}

		/// <summary>
		/// Writes the paper kind at byte 78, the height at 80 and the width at 82 as 16-bit values,
		/// at the same offsets MatchesDeviceMode reads.
		/// </summary>
		internal unsafe void ApplyToDeviceMode(DevMode* devMode)
		{
			*(short*)((long)devMode + (long)78) = (short)this.paperKind;
			*(short*)((long)devMode + (long)82) = (short)this.width;
			*(short*)((long)devMode + (long)80) = (short)this.height;
		}

		/// <summary>
		/// Returns false only when kind, width and height all equal the device mode's values, so
		/// true means the device mode holds different paper.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		internal unsafe bool MatchesDeviceMode(DevMode* devMode)
		{
			if (*(short*)((long)devMode + (long)78) == this.paperKind)
			{
				short paperWidth = *(short*)((long)devMode + (long)82);
				short paperLength = *(short*)((long)devMode + (long)80);
				if (paperWidth == this.width && paperLength == this.height)
				{
					return false;
				}
			}
			return true;
		}
	}
}
