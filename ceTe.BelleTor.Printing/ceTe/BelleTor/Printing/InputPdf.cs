/*
 * Opens a PDF through native calls and exposes its pages. Each constructor first initialises the
 * native library and builds a small native information block holding a Unicode copy of the bare
 * file name. It then makes ANSI copies of the path and optional password for the load call and
 * frees those copies whether or not the load succeeds. A failed load throws an exception chosen
 * from the native error code; a successful one creates the page list, which reaches the document
 * through DocumentPtr. Dispose calls ReleaseDocument for either value of disposing.
 */
namespace ceTe.BelleTor.Printing
{
	using System;
	using System.IO;
	using System.Runtime.ExceptionServices;
	using System.Runtime.InteropServices;

	public partial class InputPdf : IDisposable
	{
		/// <summary>
		/// Holds a block of five pointer-sized slots allocated natively, filled in by the
		/// constructors with raw offsets.
		/// </summary>
		private unsafe DocumentInfo* docInfo;

		private unsafe byte* dataBuffer;
		
		/// <summary>
		/// Native handle of the loaded document; it stays null until LoadDocument succeeds, and
		/// pages read it through DocumentPtr to load themselves.
		/// </summary>
		private unsafe void* document;

		private string infoText1;

		private string infoText2;

		private bool isOpen;

		private string infoText3;

		private InputPdfPageList pages;

		private string infoText4;

		private string infoText5;

		private string infoText6;

		/// <summary>
		/// Set by the static constructor, which the runtime runs once before the first instance or
		/// static member is used.
		/// </summary>
		private static bool staticInitialized;

		public InputPdfPageList Pages
		{
			get
			{
				return this.pages;
			}
		}

		internal unsafe DocumentInfo* DocInfo
		{
			get
			{
				return this.docInfo;
			}
		}

		internal unsafe void* DocumentPtr
		{
			get
			{
				return this.document;
			}
		}

		static InputPdf()
		{
			InputPdf.staticInitialized = true;
			InputPdf.InitLibrary();
		}

		/// <summary>
		/// Constructor for protected files. The password reaches the loader as ANSI, so characters
		/// that the system ANSI code page can't represent don't survive StringToHGlobalAnsi.
		/// </summary>
		public unsafe InputPdf(string filePath, string password)
		{
			IntPtr filePathAnsi = IntPtr.Zero;
			IntPtr passwordAnsi = IntPtr.Zero;
			this.docInfo = (DocumentInfo*)0;
			this.dataBuffer = null;
			this.document = null;
			this.isOpen = true;
			InputPdf.InitLibrary();
			// Only the file name without its directory goes into the information block, for
			// example "report.pdf" from a full path.
			IntPtr fileNameUni = Marshal.StringToHGlobalUni(Path.GetFileName(filePath));
			char* fileName = (char*)((void*)fileNameUni);
			// The block has five pointer-sized slots (20 bytes in a 32-bit process, 40 in a 64-bit
			// one), so the zeroed slots after the file name pointer leave all of its bytes intact.
			DocumentInfo* info = (DocumentInfo*)Module1.AllocNative((uint)(5 * IntPtr.Size));
			// The block is kept on the instance, then its byte size (20 or 40) is stamped at its
			// start and the file name pointer goes into the second slot.
			this.docInfo = info;
			*(int*)info = 5 * IntPtr.Size;
			IntPtr* fileNameSlot = (IntPtr*)((void*)((long)this.docInfo + (long)IntPtr.Size));
			*fileNameSlot = (IntPtr)fileName;
			*(IntPtr*)((void*)((long)this.docInfo + (long)(4 * IntPtr.Size))) = IntPtr.Zero;
			*(IntPtr*)((void*)((long)this.docInfo + (long)(3 * IntPtr.Size))) = IntPtr.Zero;
			*(IntPtr*)((void*)((long)this.docInfo + (long)(2 * IntPtr.Size))) = IntPtr.Zero;
			// LoadDocument takes ANSI copies; both copies are freed in each branch below, and on
			// failure that happens before the exception is thrown.
			filePathAnsi = Marshal.StringToHGlobalAnsi(filePath);
			passwordAnsi = Marshal.StringToHGlobalAnsi(password);
			void* loadedDocument = Module1.LoadDocument((sbyte*)((void*)filePathAnsi), (sbyte*)((void*)passwordAnsi));
			this.document = loadedDocument;
			if (loadedDocument == null)
			{
				int errorCode = (int)Module1.GetLastLoadError();
				Marshal.FreeHGlobal(filePathAnsi);
				Marshal.FreeHGlobal(passwordAnsi);
				throw this.CreateLoadException(errorCode);
			}
			else
			{
				Marshal.FreeHGlobal(filePathAnsi);
				Marshal.FreeHGlobal(passwordAnsi);
				this.pages = new InputPdfPageList(this);
				return;
			}
		}

		/// <summary>
		/// Same sequence as the password constructor, except that LoadDocument receives a null
		/// password pointer.
		/// </summary>
		public unsafe InputPdf(string filePath)
		{
			IntPtr filePathAnsi = IntPtr.Zero;
			this.docInfo = (DocumentInfo*)0;
			this.dataBuffer = null;
			this.document = null;
			this.isOpen = true;
			InputPdf.InitLibrary();
			IntPtr fileNameUni = Marshal.StringToHGlobalUni(Path.GetFileName(filePath));
			char* fileName = (char*)((void*)fileNameUni);
			// The block has five pointer-sized slots (20 bytes in a 32-bit process, 40 in a 64-bit
			// one), so the zeroed slots after the file name pointer leave all of its bytes intact.
			DocumentInfo* info = (DocumentInfo*)Module1.AllocNative((uint)(5 * IntPtr.Size));
			this.docInfo = info;
			*(int*)info = 5 * IntPtr.Size;
			IntPtr* fileNameSlot = (IntPtr*)((void*)((long)this.docInfo + (long)IntPtr.Size));
			*fileNameSlot = (IntPtr)fileName;
			*(IntPtr*)((void*)((long)this.docInfo + (long)(4 * IntPtr.Size))) = IntPtr.Zero;
			*(IntPtr*)((void*)((long)this.docInfo + (long)(3 * IntPtr.Size))) = IntPtr.Zero;
			*(IntPtr*)((void*)((long)this.docInfo + (long)(2 * IntPtr.Size))) = IntPtr.Zero;
			filePathAnsi = Marshal.StringToHGlobalAnsi(filePath);
			void* loadedDocument = Module1.LoadDocument((sbyte*)((void*)filePathAnsi), (sbyte*)0);
			this.document = loadedDocument;
			if (loadedDocument == null)
			{
				int errorCode = (int)Module1.GetLastLoadError();
				Marshal.FreeHGlobal(filePathAnsi);
				throw this.CreateLoadException(errorCode);
			}
			else
			{
				Marshal.FreeHGlobal(filePathAnsi);
				this.pages = new InputPdfPageList(this);
				return;
			}
		}

		/// <summary>
		/// Maps native load error codes to exceptions. Only code 4 becomes
		/// InvalidPasswordException; codes 1, 2, 3 and 5 get fixed DocumentLoadException messages.
		/// Any other code, say 9, gives "Document could not be loaded (9).".
		/// </summary>
		private Exception CreateLoadException(int errorCode)
		{
			switch (errorCode)
			{
				case 1:
				{
					return new DocumentLoadException("Document could not be loaded.");
				}
				case 2:
				{
					return new DocumentLoadException("File not found or could not be opened.");
				}
				case 3:
				{
					return new DocumentLoadException("File is not a valid PDF (it may be corrupted).");
				}
				case 4:
				{
					return new InvalidPasswordException("A valid password is required to load this document.");
				}
				case 5:
				{
					return new DocumentLoadException("File uses an unsupported security scheme.");
				}
			}
			object[] objArray = new object[] { "Document could not be loaded (", errorCode, ")." };
			return new DocumentLoadException(string.Concat(objArray));
		}

		private void DisposeManaged()
		{
			this.ReleaseDocument();
		}

		/// <summary>
		/// Both branches end in ReleaseDocument; the disposing path simply reaches it through
		/// DisposeManaged.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				this.DisposeManaged();
				return;
			}
			else
			{
				this.ReleaseDocument();
				return;
			}
		}

		/// <summary>
		/// SuppressFinalize follows the release so the GC skips finalization for an object that has
		/// already been released.
		/// </summary>
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
