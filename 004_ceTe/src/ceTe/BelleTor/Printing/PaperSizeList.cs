using System;
using System.Collections.Generic;

namespace ceTe.BelleTor.Printing
{
	/// <summary>
	/// Contains the paper sizes a printer supports, looked up by name without regard to case.
	/// </summary>
	public class PaperSizeList : IEnumerable<PaperSize>
	{
		private PaperSize[] paperSizes;
		private Dictionary<string, PaperSize> paperSizesByName;

		internal PaperSizeList(PaperSize[] paperSizes)
		{
			this.paperSizes = paperSizes;
			this.paperSizesByName = new Dictionary<string, PaperSize>(StringComparer.CurrentCultureIgnoreCase);
			foreach (PaperSize paperSize in paperSizes)
			{
				// The first size listed under a name wins.
				if (!this.paperSizesByName.ContainsKey(paperSize.Name))
				{
					this.paperSizesByName.Add(paperSize.Name, paperSize);
				}
			}
		}

		/// <summary>
		/// Gets the paper size with the given name, or null when the printer has none by that name.
		/// </summary>
		public PaperSize this[string name]
		{
			get
			{
				PaperSize paperSize = null;
				if (name != null)
				{
					this.paperSizesByName.TryGetValue(name, out paperSize);
				}
				return paperSize;
			}
		}

		public PaperSize this[int index]
		{
			get
			{
				return this.paperSizes[index];
			}
		}

		public int Count
		{
			get
			{
				return this.paperSizes.Length;
			}
		}

		/// <summary>
		/// Finds the size whose paper kind, width and length the device mode holds, or null.
		/// </summary>
		internal unsafe PaperSize FindByDevMode(DevMode* devMode)
		{
			foreach (PaperSize paperSize in this.paperSizes)
			{
				if (!paperSize.MatchesDeviceMode(devMode))
				{
					return paperSize;
				}
			}
			return null;
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return this.paperSizes.GetEnumerator();
		}

		IEnumerator<PaperSize> IEnumerable<PaperSize>.GetEnumerator()
		{
			return (this.paperSizes as IEnumerable<PaperSize>).GetEnumerator();
		}
	}
}
