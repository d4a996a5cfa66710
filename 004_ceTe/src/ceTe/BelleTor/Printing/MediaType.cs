using System;
using System.Collections.Generic;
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
	/// Contains the media types of a printer, looked up by name without regard to case.
	/// </summary>
	public class MediaTypeList : IEnumerable<MediaType>
	{
		private MediaType[] mediaTypes;
		private Dictionary<string, MediaType> mediaTypesByName;

		internal MediaTypeList(MediaType[] mediaTypes)
		{
			this.mediaTypes = mediaTypes;
			this.mediaTypesByName = new Dictionary<string, MediaType>(StringComparer.CurrentCultureIgnoreCase);
			foreach (MediaType item in mediaTypes)
			{
				if (!this.mediaTypesByName.ContainsKey(item.Name))
				{
					this.mediaTypesByName.Add(item.Name, item);
				}
			}
		}

		/// <summary>
		/// Gets the media type with the given name, or null when the printer has none by that name.
		/// </summary>
		public MediaType this[string name]
		{
			get
			{
				MediaType item = null;
				if (name != null)
				{
					this.mediaTypesByName.TryGetValue(name, out item);
				}
				return item;
			}
		}

		public MediaType this[int index]
		{
			get
			{
				return this.mediaTypes[index];
			}
		}

		public int Count
		{
			get
			{
				return this.mediaTypes.Length;
			}
		}

		internal unsafe MediaType FindByDevMode(DevMode* devMode)
		{
			foreach (MediaType item in this.mediaTypes)
			{
				if (!item.MatchesDeviceMode(devMode))
				{
					return item;
				}
			}
			return null;
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return this.mediaTypes.GetEnumerator();
		}

		IEnumerator<MediaType> IEnumerable<MediaType>.GetEnumerator()
		{
			return (this.mediaTypes as IEnumerable<MediaType>).GetEnumerator();
		}
	}
}
