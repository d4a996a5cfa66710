namespace ceTe.BelleTor.Printing
{
	/// <summary>
	/// Contains the paper sizes a printer supports.
	/// </summary>
	public class PaperSizeList : NamedItemList<PaperSize>
	{
		internal PaperSizeList(PaperSize[] paperSizes)
			: base(paperSizes, paperSize => paperSize.Name)
		{
		}

		/// <summary>
		/// Finds the size whose paper kind, width and length the device mode holds, or null.
		/// </summary>
		internal unsafe PaperSize FindByDevMode(DevMode* devMode)
		{
			foreach (PaperSize paperSize in this.items)
			{
				if (!paperSize.MatchesDeviceMode(devMode))
				{
					return paperSize;
				}
			}
			return null;
		}
	}
}
