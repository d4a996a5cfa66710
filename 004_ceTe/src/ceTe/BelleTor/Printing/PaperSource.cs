using System;
using System.Collections.Generic;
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
	/// Contains the paper source (tray)s of a printer, looked up by name without regard to case.
	/// </summary>
	public class PaperSourceList : IEnumerable<PaperSource>
	{
		private PaperSource[] paperSources;
		private Dictionary<string, PaperSource> paperSourcesByName;

		internal PaperSourceList(PaperSource[] paperSources)
		{
			this.paperSources = paperSources;
			this.paperSourcesByName = new Dictionary<string, PaperSource>(StringComparer.CurrentCultureIgnoreCase);
			foreach (PaperSource item in paperSources)
			{
				if (!this.paperSourcesByName.ContainsKey(item.Name))
				{
					this.paperSourcesByName.Add(item.Name, item);
				}
			}
		}

		/// <summary>
		/// Gets the paper source (tray) with the given name, or null when the printer has none by that name.
		/// </summary>
		public PaperSource this[string name]
		{
			get
			{
				PaperSource item = null;
				if (name != null)
				{
					this.paperSourcesByName.TryGetValue(name, out item);
				}
				return item;
			}
		}

		public PaperSource this[int index]
		{
			get
			{
				return this.paperSources[index];
			}
		}

		public int Count
		{
			get
			{
				return this.paperSources.Length;
			}
		}

		internal unsafe PaperSource FindByDevMode(DevMode* devMode)
		{
			foreach (PaperSource item in this.paperSources)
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
			return this.paperSources.GetEnumerator();
		}

		IEnumerator<PaperSource> IEnumerable<PaperSource>.GetEnumerator()
		{
			return (this.paperSources as IEnumerable<PaperSource>).GetEnumerator();
		}
	}
}
