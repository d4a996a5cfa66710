/*
 * Base for the ways a page is placed on the sheet. The internal constructor keeps subclasses
 * inside this assembly, and ActualSize returns a single lazily created instance.
 */
namespace ceTe.BelleTor.Printing
{
	using System.Runtime.CompilerServices;

	public abstract class PageScaling
	{
		private static ActualSizePageScaling actualSize;

		internal PageScaling()
		{
		}

		internal abstract void Print(PrintJobPage printJobPage);

		public static ActualSizePageScaling ActualSize
		{
			get
			{
				if (PageScaling.actualSize == null)
				{
					PageScaling.actualSize = new ActualSizePageScaling();
				}
				return PageScaling.actualSize;
			}
		}
	}
}
