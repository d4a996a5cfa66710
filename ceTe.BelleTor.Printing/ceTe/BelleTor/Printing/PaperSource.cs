using System.Runtime.InteropServices;

namespace ceTe.BelleTor.Printing
{
	/// <summary>
	/// A paper source (tray) of one printer, kept as the device-mode code the printer gave for it.
	/// </summary>
	public class PaperSource
	{
		private string name;
		private int id;
		private NativePrinter printer;

		internal PaperSource(NativePrinter printer, string name, int id)
		{
			this.printer = printer;
			this.name = name;
			this.id = id;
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

		internal unsafe void AddToDevMode(DevMode* devMode)
		{
			devMode->dmDefaultSource = (short)this.id;
		}

		/// <summary>
		/// Returns true when the device mode holds another paper source (tray), as PaperSize.MatchesDeviceMode does.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		internal unsafe bool MatchesDeviceMode(DevMode* devMode)
		{
			return devMode->dmDefaultSource != this.id;
		}
	}

	/// <summary>
	/// Contains the paper sources (trays) of a printer.
	/// </summary>
	public class PaperSourceList : NamedItemList<PaperSource>
	{
		internal PaperSourceList(PaperSource[] paperSources)
			: base(paperSources, item => item.Name)
		{
		}

		internal unsafe PaperSource FindByDevMode(DevMode* devMode)
		{
			foreach (PaperSource item in this.items)
			{
				if (!item.MatchesDeviceMode(devMode))
				{
					return item;
				}
			}
			return null;
		}
	}
}
