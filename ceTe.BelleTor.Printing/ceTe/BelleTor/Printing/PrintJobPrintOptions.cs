/*
 * Holds the print settings of one print job, split between an unmanaged DEVMODE buffer and managed
 * fields. The constructor starts from the printer's default device mode and matches the printer's
 * paper size, source, media type and resolution objects to it. Collate, Color, Copies and
 * DuplexMode read and write the buffer directly. The printer-item setters check that the item
 * belongs to the same printer before writing it into the buffer, while alignment, orientation,
 * scaling and annotations stay managed. Dispose frees the buffer, after which the buffer-backed
 * properties must not be used.
 */
namespace ceTe.BelleTor.Printing
{
	using System;
	using System.Runtime.ExceptionServices;
	using System.Runtime.InteropServices;

	public class PrintJobPrintOptions : IDisposable
	{
		#region Private variables

		/// <summary>
		/// Win32 DEVMODE values for the dmCollate and dmColor fields.
		/// </summary>
		private const short DMCOLLATE_FALSE = 0;
		private const short DMCOLLATE_TRUE = 1;
		private const short DMCOLOR_MONOCHROME = 1;
		private const short DMCOLOR_COLOR = 2;

		/// <summary>
		/// Unmanaged DEVMODE buffer owned by this object and released with FreeHGlobal.
		/// </summary>
		private unsafe DevMode* devMode;
		private PrintJob printJob;
		private PageOrientation pageOrientation;
		private PageScaling pageScaling;
		private PaperSize paperSize;
		private PaperSource paperSource;
		private MediaType mediaType;
		private Resolution resolution;
		private bool printAnnotations;
		private VerticalAlign verticalAlign;
		private HorizontalAlign horizontalAlign;

		#endregion
		#region Methods

		/// <summary>
		/// Starts from the printer's default device mode; the paper size, source, media type and
		/// resolution are the printer's items that the device mode holds.
		/// </summary>
		unsafe internal PrintJobPrintOptions(PrintJob printJob)
		{
			this.printJob = printJob;
			NativePrinter printer = printJob.Printer.SharedPrinter;
			SetDevMode(NativeMethods.GetDefaultDevMode(printer.NamePointer));
			// Each collection's FindByDevMode picks its entry from the default device mode, so
			// these managed fields begin in step with the buffer.
			paperSize = printer.PaperSizes.FindByDevMode(devMode);
			paperSource = printer.PaperSources.FindByDevMode(devMode);
			mediaType = printer.MediaTypes.FindByDevMode(devMode);
			resolution = printer.Resolutions.FindByDevMode(devMode);
			pageOrientation = new PageOrientation();
			// Default scaling shrinks oversized pages to the printable area without enlarging
			// them, and pages are centered.
			pageScaling = new AutoPageScaling();
			horizontalAlign = HorizontalAlign.Center;
			verticalAlign = VerticalAlign.Middle;
		}

		unsafe private void ReleaseDevMode()
		{
			DevMode* dm = DevMode;
			// The null check and the reset to null make a second release do nothing.
			if (dm != null)
			{
				Marshal.FreeHGlobal((IntPtr)(void*)dm);
				devMode = null;
			}
		}
		
		unsafe private void FinalizeDevMode()
		{
			DevMode* dm = DevMode;
			if (dm != null)
			{
				Marshal.FreeHGlobal((IntPtr)(void*)dm);
				devMode = null;
			}
		}
		#endregion


		#region Properties

		public unsafe bool Collate
		{
			get
			{
				// Any value other than DMCOLLATE_TRUE reads as false.
				if ((*DevMode).dmCollate == DMCOLLATE_TRUE)
				{
					return true;
				}
				return false;
			}
			set
			{
				if (value == true)
				{
					// Turning collation on needs printer support; turning it off is always
					// allowed.
					if (printJob.Printer.Collate == false)
					{
						throw new PrintingException("Collating is not supported by this printer.");
					}
					(*DevMode).dmCollate = DMCOLLATE_TRUE;
				}
				else
				{
					(*DevMode).dmCollate = DMCOLLATE_FALSE;
				}
			}
		}


		public unsafe bool Color
		{
			get
			{
				// Any value other than DMCOLOR_COLOR, including monochrome, reads as false.
				if((*DevMode).dmColor == DMCOLOR_COLOR)
				{
					return true;
				}
				return false;
			}
			set
			{
				if(value == true)
				{
					(*DevMode).dmColor = DMCOLOR_COLOR;
				}
				else
				{
					(*DevMode).dmColor = DMCOLOR_MONOCHROME;
				}
			}
		}

		public unsafe int Copies
		{
			get
			{
				return (*DevMode).dmCopies;
			}
			set
			{
				// Only the printer's maximum is checked before the value is stored as a short.
				if(value > printJob.Printer.MaxCopies)
				{
					throw new PrintingException("Copies was set to a value that is larger than the maximum number of copies supported by this printer.");
				}
				(*DevMode).dmCopies = (short)value;
			}
		}


		public unsafe DuplexMode DuplexMode
		{
			get
			{
				return (DuplexMode)(*DevMode).dmDuplex;
			}
			set
			{
				// Simplex is always accepted; any other mode needs duplex support.
				if(DuplexMode.Simplex != value)
				{
					if(printJob.Printer.Duplex == false)
					{
						throw new PrintingException("Duplex printing is not supported by this printer.");
					}
				}
				(*DevMode).dmDuplex = (short)value;
			}
		}


		public HorizontalAlign HorizontalAlign
		{
			get
			{
				return horizontalAlign;
			}
			set
			{
				horizontalAlign = value;
			}
		}


		public PageOrientation Orientation
		{
			get
			{
				return pageOrientation;
			}
			set
			{
				if(null == value)
				{
					throw new PrintingException("The PageOrientation property cannot be set to null.");
				}
				pageOrientation = value;
			}
		}


		public unsafe PaperSize PaperSize
		{
			get
			{
				return paperSize;
			}
			set
			{
				if(null == value)
				{
					throw new PrintingException("The PaperSize property cannot be set to null.");
				}
				// A reference comparison with the job printer's shared printer rejects items taken
				// from another printer's collections.
				if(value.Printer != printJob.Printer.SharedPrinter)
				{
					throw new PrintingException("This paper size cannot be used by this printer. It is from a different printer.");
				}
				paperSize = value;
				// The managed field and the buffer are updated together, so the field mirrors what
				// the buffer holds.
				value.ApplyToDeviceMode(DevMode);
			}
		}


		public bool PrintAnnotations
		{
			get
			{
				return printAnnotations;
			}
			set
			{
				printAnnotations = value;
			}
		}


		public unsafe PaperSource PaperSource
		{
			get
			{
				return paperSource;
			}
			set
			{
				if(null == value)
				{
					throw new PrintingException("The PaperSource property cannot be set to null.");
				}
				if(value.Printer != printJob.Printer.SharedPrinter)
				{
					throw new PrintingException("This paper source cannot be used by this printer. It is from a different printer.");
				}
				paperSource = value;
				value.AddToDevMode(DevMode);
			}
		}

		public unsafe MediaType MediaType
		{
			get
			{
				return mediaType;
			}
			set
			{
				if(null == value)
				{
					throw new PrintingException("The MediaType property cannot be set to null.");
				}
				if(value.Printer != printJob.Printer.SharedPrinter)
				{
					throw new PrintingException("This media type cannot be used by this printer. It is from a different printer.");
				}
				mediaType = value;
				value.AddToDevMode(DevMode);
			}
		}


		public unsafe Resolution Resolution
		{
			get
			{
				return resolution;
			}
			set
			{
				if(null == value)
				{
					throw new PrintingException("The Resolution property cannot be set to null.");
				}
				if(value.Printer != printJob.Printer.SharedPrinter)
				{
					throw new PrintingException("This resolution cannot be used by this printer. It is from a different printer.");
				}
				resolution = value;
				value.WriteToDevMode(DevMode);
			}
		}


		public VerticalAlign VerticalAlign
		{
			get
			{
				return verticalAlign;
			}
			set
			{
				verticalAlign = value;
			}
		}


		public PageScaling Scaling
		{
			get
			{
				return pageScaling;
			}
			set
			{
				if(null == value)
				{
					throw new PrintingException("The PageScaling property cannot be set to null.");
				}
				pageScaling = value;
			}
		}

		#endregion


		#region Public Methods

		[return : MarshalAs(UnmanagedType.U1)]
		public bool SetPaperSizeByName(string name)
		{
			// Returns false and leaves the current size unchanged when the printer has no size of
			// that name. Otherwise it assigns through the PaperSize setter, which runs its checks.
			PaperSize ps = printJob.Printer.PaperSizes[name];
			if(null == ps)
			{
				return false;
			}
			PaperSize = ps;
			return true;
		}

		[return : MarshalAs(UnmanagedType.U1)]
		public bool SetPaperSourceByName(string name)
		{
			PaperSource ps = printJob.Printer.PaperSources[name];
			if(null == ps)
			{
				return false;
			}
			PaperSource = ps;
			return true;
		}

		[return : MarshalAs(UnmanagedType.U1)]
		public bool SetMediaTypeByName(string name)
		{
			MediaType mt = printJob.Printer.MediaTypes[name];
			if(null == mt)
			{
				return false;
			}
			MediaType = mt;
			return true;
		}


		[return : MarshalAs(UnmanagedType.U1)]
		public bool SetResolutionByDpi(int horizontalDpi, int verticalDpi)
		{
			// A lookup miss returns false and keeps the current resolution; a hit goes through the
			// Resolution setter.
			Resolution res = printJob.Printer.Resolutions[horizontalDpi, verticalDpi];
			if(null == res)
			{
				return false;
			}
			Resolution = res;
			return true;
		}


		[return : MarshalAs(UnmanagedType.U1)]
		public bool SetResolutionByDpi(int dpi)
		{
			// Looks for a resolution with equal horizontal and vertical dpi.
			Resolution res = printJob.Printer.Resolutions[dpi, dpi];
			if(null == res)
			{
				return false;
			}
			Resolution = res;
			return true;
		}
		#endregion


		#region Private Properties

		/// <summary>
		/// Raw buffer pointer, which is null after Dispose. Collate, Color, Copies and DuplexMode
		/// dereference it.
		/// </summary>
		unsafe internal DevMode* DevMode
		{
			get
			{
				return devMode;
			}
		}

		#endregion
		#region Private Methods

		/// <summary>
		/// Takes ownership of dm, which Dispose later frees with FreeHGlobal. Any buffer held
		/// before is not released here.
		/// </summary>
		unsafe internal void SetDevMode(DevMode* dm)
		{
			devMode = dm;
		}
		#endregion
		#region Dispose Methods

		[HandleProcessCorruptedStateExceptions()]
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)]bool disposing)
		{
			// Both branches free the buffer the same way; disposing only selects which helper
			// runs.
			if (disposing == true)
			{
				ReleaseDevMode();
			} 
			else
			{
				FinalizeDevMode();
			}
		}

		public void Dispose()
		{
			Dispose(true);
			// The buffer has already been freed, so finalization is not needed.
			GC.SuppressFinalize(this);
		}

		#endregion
	}
}
