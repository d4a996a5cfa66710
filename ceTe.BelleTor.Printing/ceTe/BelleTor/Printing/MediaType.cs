using System.Runtime.InteropServices;

namespace ceTe.BelleTor.Printing
{
	/// <summary>
	/// A media type of one printer, kept as the device-mode code the printer gave for it.
	/// </summary>
	public class MediaType
	{
		private string name;
		private int id;
		private NativePrinter printer;

		internal MediaType(NativePrinter printer, string name, int id)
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
			devMode->dmMediaType = this.id;
		}

		/// <summary>
		/// Returns true when the device mode holds another media type, as PaperSize.MatchesDeviceMode does.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		internal unsafe bool MatchesDeviceMode(DevMode* devMode)
		{
			return devMode->dmMediaType != this.id;
		}
	}

	/// <summary>
	/// Contains the media types of a printer.
	/// </summary>
	public class MediaTypeList : NamedItemList<MediaType>
	{
		internal MediaTypeList(MediaType[] mediaTypes)
			: base(mediaTypes, item => item.Name)
		{
		}

		internal unsafe MediaType FindByDevMode(DevMode* devMode)
		{
			foreach (MediaType item in this.items)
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
