using System;
using System.Collections;
using System.Collections.Generic;

namespace ceTe.BelleTor.Printing
{
	/// <summary>
	/// Supports a simple iteration over an <see cref="ceTe.BelleTor.Printing.InputPdfPageList">InputPdfPageList</see>.
	/// </summary>
	public class InputPdfPageListEnumerator : IEnumerator<InputPdfPage>
	{
		private InputPdfPageList _pageList;
		private int _index;
		/// <summary>
		/// Initializes a new instance of the <see cref="ceTe.BelleTor.Printing.InputPdfPageListEnumerator">InputPdfPageListEnumerator</see>
		/// class.
		/// </summary>
		/// <param name="pageList">The <see cref="ceTe.BelleTor.Printing.InputPdfPageList">InputPdfPageList</see> 
		/// to enumerate.</param>
		public InputPdfPageListEnumerator(InputPdfPageList pageList)
		{
			this._pageList = pageList;
			// Starts before the first item; Current is valid only after MoveNext returns true.
			this._index = -1;
		}
		/// <summary>
		/// Sets the enumerator to the initial position, which is before the first item 
		/// in the collection of <see cref="ceTe.BelleTor.Printing.InputPdfPageList">InputPdfPageList</see>.
		/// </summary>
		public virtual void Reset()
		{
			this._index = -1;
		}
		/// <summary>
		/// Gets the next item in the collection of <see cref="ceTe.BelleTor.Printing.InputPdfPageList">InputPdfPageList</see>.
		/// </summary>
		/// <returns>true if the enumerator was successfully advanced to the 
		/// next item.</returns>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		public virtual bool MoveNext()
		{
			this._index = this._index + 1;
			// Count is read on every call, so the walk follows the list's current length.
			return this._index < this._pageList.Count ? true : false;
		}
		private void DisposeManaged()
		{
		}
		/// <summary>
		/// Gets the current <see cref="ceTe.BelleTor.Printing.InputPdfPage">InputPdfPage</see>.
		/// </summary>
		public virtual InputPdfPage Current
		{
			get
			{
				// Reading Current creates the page on demand through the list indexer.
				return this._pageList[this._index];
			}
		}
		object IEnumerator.Current
		{
			get
			{
				return this._pageList[this._index];
			}
		}
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]bool disposing)
		{
			if (disposing)
			{
				this.DisposeManaged();
			}
		}
		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
