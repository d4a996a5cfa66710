using System;
using System.Runtime.InteropServices;

namespace ceTe.BelleTor.Printing
{
	/// <summary>
	/// Specifies a local cover page for a fax print job.
	/// </summary>
	public class LocalCoverPage : FaxCoverPage
	{
		private string _filePath;
		/// <summary>
		/// Initializes a new instance of the 
		/// <see cref="ceTe.BelleTor.Printing.LocalCoverPage">
		/// LocalCoverPage</see> class.
		/// </summary>
		/// <param name="filePath">The path of the local cover page.</param>
		/// <exception cref="ceTe.BelleTor.Printing.PrintingException">
		/// The filePath parameter is null or an empty string.
		/// </exception>
		public LocalCoverPage(string filePath)
		{
			// The Length test rejects the empty string; whitespace-only paths are accepted.
			if (filePath != null && (int)filePath.Length >= 1)
			{
				this._filePath = filePath;
				return;
			}
			else
			{
				throw new PrintingException("The filePath parameter of LocalCoverPage cannot be null or an empty string.");
			}
		}
		/// <summary>
		/// Gets or sets the path of the local cover page.
		/// </summary>
		/// <exception cref="ceTe.BelleTor.Printing.PrintingException">
		/// The FilePath property is set to an empty string or a null value.
		/// </exception>
		public string FilePath
		{
			get
			{
				return this._filePath;
			}
			set
			{
				if (value != null && (int)value.Length >= 1)
				{
					this._filePath = value;
					return;
				}
				else
				{
					throw new PrintingException("The FilePath property of LocalCoverPage cannot be set to null or an empty string.");
				}
			}
		}
		internal override unsafe void SetCoverPageName(FaxCoverPageInfo* faxCoverPageInfo)
		{
			// The unmanaged string is allocated here and its pointer handed to the native struct;
			// nothing in this method frees it.
			IntPtr coverPageName = Marshal.StringToHGlobalUni(this._filePath);
			faxCoverPageInfo->CoverPageName = (char*)(coverPageName).ToPointer();
			// Zero marks the cover page as a local file rather than a server cover page.
			faxCoverPageInfo->UseServerCoverPage = 0;
		}
	}
}
