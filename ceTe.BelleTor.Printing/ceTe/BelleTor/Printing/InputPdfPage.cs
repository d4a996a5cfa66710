/*
 * Wraps one page of an open document. The native page handle is fetched on first use from the
 * owning list's document by index, and width and height are cached once read. ReleasePage closes
 * the handle but keeps the page usable, because the next FpdfPage access reloads it. Dispose also
 * clears the list reference, so a later FpdfPage call with no handle throws NullReferenceException
 * instead of reloading.
 */
namespace ceTe.BelleTor.Printing
{
	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.ExceptionServices;
	using System.Runtime.InteropServices;

	public class InputPdfPage : IDisposable
	{
		private unsafe void* page;

		private InputPdfPageList pageList;

		private int pageIndex;
		
		private double? height;

		private double? width;

		/// <summary>
		/// The first read of Height or Width loads the native page if it isn't loaded yet; later
		/// reads return the cached value without touching the handle.
		/// </summary>
		public unsafe double Height
		{
			get
			{
				double? nullable;
				if (!this.height.HasValue)
				{
					double? nullable1 = Module1.GetPageHeight(this.FpdfPage);
					this.height = nullable1;
					nullable = nullable1;
				}
				else
				{
					nullable = this.height;
				}
				return nullable.Value;
			}
		}

		public unsafe double Width
		{
			get
			{
				double? nullable;
				if (!this.width.HasValue)
				{
					double? nullable1 = Module1.GetPageWidth(this.FpdfPage);
					this.width = nullable1;
					nullable = nullable1;
				}
				else
				{
					nullable = this.width;
				}
				return nullable.Value;
			}
		}

		/// <summary>
		/// The handle is created on first request and kept until one of the release methods closes
		/// it.
		/// </summary>
		internal unsafe void* FpdfPage
		{
			get
			{
				if (this.page == null)
				{
					this.page = Module1.LoadPage(this.pageList.Document.DocumentPtr, this.pageIndex);
				}
				return this.page;
			}
		}

		internal unsafe InputPdfPage(InputPdfPageList pageList, int pageIndex)
		{
			this.pageList = pageList;
			this.pageIndex = pageIndex;
		}

		private unsafe void ReleaseOnFinalize()
		{
			void* fpdfPage = this.page;
			if (fpdfPage != null)
			{
				Module1.ClosePage(fpdfPage);
				this.page = null;
			}
			this.pageList = null;
		}

		private unsafe void ReleaseOnDispose()
		{
			void* fpdfPage = this.page;
			if (fpdfPage != null)
			{
				Module1.ClosePage(fpdfPage);
				this.page = null;
			}
			this.pageList = null;
		}

		/// <summary>
		/// Frees the native page while keeping the object and its cached size for later use.
		/// </summary>
		internal unsafe void ReleasePage()
		{
			void* fpdfPage = this.page;
			if (fpdfPage != null)
			{
				Module1.ClosePage(fpdfPage);
				this.page = null;
			}
		}

		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				this.ReleaseOnDispose();
				return;
			}
			else
			{
				this.ReleaseOnFinalize();
				return;
			}
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
