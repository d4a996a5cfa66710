/*
 * Wraps a NativePrinter, either looked up by name in PrinterRegistry or taken from its default,
 * and exposes that printer's name, copy limit, capabilities and media lists by forwarding each
 * property to it.
 */
namespace ceTe.BelleTor.Printing
{
	public class Printer
	{
		/// <summary>
		/// Every public property reads through this object; Printer stores no capability data of
		/// its own.
		/// </summary>
		private NativePrinter _sharedPrinter;
		private static Printer _defaultPrinter;
		internal Printer(NativePrinter sharedPrinter)
		{
			this._sharedPrinter = sharedPrinter;
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="ceTe.BelleTor.Printing.Printer">Printer</see> class.
		/// </summary>
		/// <param name="printerName">The printer name.</param>
		public Printer(string printerName)
		{
			this._sharedPrinter = PrinterRegistry.GetPrinter(printerName);
		}
		/// <summary>
		/// Gets the default <see cref="ceTe.BelleTor.Printing.Printer">Printer</see> object.
		/// </summary>
		public static Printer Default
		{
			get
			{
				// Built only on first access; every later call returns the same cached Printer.
				if (Printer._defaultPrinter == null)
				{
					Printer._defaultPrinter = new Printer(PrinterRegistry.DefaultPrinter);
				}
				return _defaultPrinter;
			}
		}
		internal NativePrinter SharedPrinter
		{
			get
			{
				return this._sharedPrinter;
			}
		}
		public string Name
		{
			get
			{
				return this._sharedPrinter.Name;
			}
		}
		public int MaxCopies
		{
			get
			{
				return this._sharedPrinter.MaxCopies;
			}
		}
		public bool Collate
		{
			get
			{
				return this._sharedPrinter.SupportsCollate;
			}
		}
		public bool Color
		{
			get
			{
				return this._sharedPrinter.SupportsColor;
			}
		}
		public bool Duplex
		{
			get
			{
				return this._sharedPrinter.SupportsDuplex;
			}
		}
		/// <summary>
		/// FaxPrintJob constructors check this first and throw PrintingException when it is false,
		/// before creating FaxOptions.
		/// </summary>
		public bool Fax
		{
			get
			{
				return this._sharedPrinter.SupportsFax;
			}
		}
		public PaperSizeList PaperSizes
		{
			get
			{
				return this._sharedPrinter.PaperSizes;
			}
		}
		public PaperSourceList PaperSources
		{
			get
			{
				return this._sharedPrinter.PaperSources;
			}
		}
		public MediaTypeList MediaTypes
		{
			get
			{
				return this._sharedPrinter.MediaTypes;
			}
		}
		public ResolutionList Resolutions
		{
			get
			{
				return this._sharedPrinter.Resolutions;
			}
		}
	}
}
