using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;

namespace ceTe.BelleTor.Printing
{
	/// <summary>
	/// Represents the page list for an <see cref="ceTe.BelleTor.InputPdf">InputPdf</see>
	/// object.
	/// </summary>
	public class InputPdfPageList : IEnumerable<InputPdfPage>, IDisposable
	{
		private InputPdfPage[] _pages;
		private InputPdf _document;
		/// <summary>
		/// For the given index, gets the specified 
		/// <see cref="ceTe.BelleTor.InputPdfPage">InputPdfPage</see>
		/// object.
		/// </summary>
		public InputPdfPage this[int index]
		{
			get
			{
				// The lock makes page creation lazy and once-only per index under concurrent
				// access. It is released in a finally block, so an out-of-range index does not leave
				// it held.
				Monitor.Enter(this);
				try
				{
					if (this._pages[index] == null)
					{
						this._pages[index] = new InputPdfPage(this, index);
					}
				}
				finally
				{
					Monitor.Exit(this);
				}
				// Read after the lock is released; this relies on a slot never being set back to
				// null except by ReleasePages.
				return this._pages[index];
			}
		}
		/// <summary>
		/// Gets the number of <see cref="ceTe.BelleTor.InputPdfPage">InputPdfPage</see>
		/// objects in this <see cref="ceTe.BelleTor.Printing.InputPdfPageList">InputPdfPageList</see>.
		/// </summary>
		public int Count
		{
			get
			{
				return this._pages.Length;
			}
		}
		private void DisposeManaged()
		{
			this.ReleasePages();
		}
		
		private void ReleasePages()
		{
			int pageIndex;
			InputPdfPage[] pages = this._pages;
			if (pages != null)
			{
				pageIndex = 0;
				if (0 < pages.Length)
				{
					do
					{
						// The field is read again on each pass because disposing a page may affect
						// the list.
						pages = this._pages;
						if (pages[pageIndex] != null)
						{
							IDisposable disposable = pages[pageIndex];
							if (disposable != null)
							{
								disposable.Dispose();
							}
							this._pages[pageIndex] = null;
						}
						pageIndex = pageIndex + 1;
					}
					while (pageIndex < this._pages.Length);
				}
			}
			// After release, Count and the indexer throw because the array is gone.
			this._pages = null;
			this._document = null;
		}
		
		internal unsafe InputPdfPageList(InputPdf parentInputPdf)
		{
			this._document = parentInputPdf;
			// The slot count is fixed from the native page count when the list is created; the
			// page objects themselves are created on first access.
			this._pages = new InputPdfPage[NativeMethods.GetPageCount(parentInputPdf.DocumentPtr)];
		}
		
		internal InputPdf Document
		{
			get
			{
				return this._document;
			}
		}
		IEnumerator IEnumerable.GetEnumerator()
		{
			return new InputPdfPageListEnumerator(this);
		}
		IEnumerator<InputPdfPage> IEnumerable<InputPdfPage>.GetEnumerator()
		{
			return new InputPdfPageListEnumerator(this);
		}
		[System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]bool disposing)
		{
			if (disposing)
			{
				this.DisposeManaged();
				return;
			}
			this.ReleasePages();
		}
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
		~InputPdfPageList()
		{
			this.Dispose(false);
		}
	}
}
