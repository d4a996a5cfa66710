namespace ceTe.BelleTor.Printing
{
	using System;
	using System.Runtime.InteropServices;

	public partial class InputPdf
	{
		/// <summary>
		/// Opens a document held in memory. The bytes are copied to a native buffer that lives as
		/// long as the document.
		/// </summary>
		public unsafe InputPdf(byte[] data)
		{
			this.docInfo = (DocumentInfo*)0;
			this.document = null;
			this.isOpen = true;
			InputPdf.InitLibrary();
			this.dataBuffer = (byte*)Marshal.AllocHGlobal(data.Length);
			Marshal.Copy(data, 0, (IntPtr)this.dataBuffer, data.Length);
			void* loadedDocument = NativeMethods.LoadMemDocument(this.dataBuffer, data.Length, (sbyte*)0);
			this.document = loadedDocument;
			if (loadedDocument == null)
			{
				throw this.CreateLoadException((int)Module1.GetLastLoadError());
			}
			this.pages = new InputPdfPageList(this);
		}

		/// <summary>
		/// The document's title from its information dictionary, or an empty string.
		/// </summary>
		public unsafe string Title
		{
			get
			{
				if (this.infoText1 == null)
				{
					this.infoText1 = NativeMethods.GetMetaText(this.document, "Title") ?? string.Empty;
				}
				return this.infoText1;
			}
		}

		/// <summary>
		/// Initialises the native PDF library; repeated calls do nothing more.
		/// </summary>
		private static void InitLibrary()
		{
			NativeMethods.InitLibrary();
		}

		/// <summary>
		/// Releases the pages, the native document, the document block and the memory buffer. A second call finds nothing open and returns.
		/// </summary>
		private unsafe void ReleaseDocument()
		{
			if (!this.isOpen)
			{
				return;
			}
			this.isOpen = false;
			if (this.pages != null)
			{
				this.pages.Dispose();
			}
			if (this.document != null)
			{
				NativeMethods.CloseDocument(this.document);
				this.document = null;
			}
			// The file name the block points to, in its second pointer-sized slot, is freed with it.
			if (this.docInfo != null)
			{
				Marshal.FreeHGlobal(*(IntPtr*)((void*)((long)this.docInfo + (long)IntPtr.Size)));
				Marshal.FreeHGlobal((IntPtr)this.docInfo);
				this.docInfo = null;
			}
			if (this.dataBuffer != null)
			{
				Marshal.FreeHGlobal((IntPtr)this.dataBuffer);
				this.dataBuffer = null;
			}
		}

		/// <summary>
		/// Renders one page into the box (x, y, width, height) of the device, in device units,
		/// turned by rotation quarter turns; annotations and grayscale are renderer flags.
		/// </summary>
		internal static unsafe void PrintPage(DeviceContext* hdc, void* page, int x, int y, int width, int height, int rotation, int annotations, bool color)
		{
			int flags = annotations != 0 ? 0x01 : 0;
			if (!color)
			{
				flags |= 0x08;
			}
			NativeMethods.RenderPage(hdc, page, x, y, width, height, rotation, flags);
		}
	}
}
