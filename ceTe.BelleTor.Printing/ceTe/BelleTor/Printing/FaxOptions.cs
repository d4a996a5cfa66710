/*
 * Carries the settings of one fax job: recipient name and number, sender name, company,
 * department, billing code and a cover page. The recipient number is required: both the internal
 * constructor and the setter reject null or empty values with a PrintingException.
 * FreeNativeOptions releases the HGlobal strings held in a native FaxInfo.
 */
namespace ceTe.BelleTor.Printing
{
	using System;
	using System.Runtime.InteropServices;

	public class FaxOptions
	{

		#region Private Variables

		private string recipientName;
		private string recipientNumber;
		private string senderName;
		private string senderCompany;
		private string senderDept;
		private string senderBillingCode;
		private FaxCoverPage faxCoverPage;

		#endregion
		#region Public Properties

		public string RecipientName
		{
			set
			{
				recipientName = value;
			}
			get
			{
				return recipientName;
			}
		}


		public string RecipientNumber
		{
			set
			{
				// A string of length 1 or more is required; a string of spaces still passes.
				if (null != value && value.Length >= 1)
				{
					recipientNumber = value;
				}
				else
				{
					throw new PrintingException("The RecipientNumber property cannot be set to null or an empty string.");
				}
			}
			get
			{
				return recipientNumber;
			}
		}


		public string SenderBillingCode
		{
			set
			{
				senderBillingCode = value;
			}
			get
			{
				return senderBillingCode;
			}
		}


		public string SenderCompany
		{
			set
			{
				senderCompany = value;
			}
			get
			{
				return senderCompany;
			}
		}


		public string SenderDept
		{
			set
			{
				senderDept = value;
			}
			get
			{
				return senderDept;
			}
		}


		public string SenderName
		{
			set
			{
				senderName = value;
			}
			get
			{
				return senderName;
			}
		}


		/// <summary>
		/// Not checked, so null is accepted.
		/// </summary>
		public FaxCoverPage CoverPage
		{
			set
			{
				faxCoverPage = value;	
			}
			get
			{
				return faxCoverPage;
			}
		}
		#endregion
		#region Internal Methods

		/// <summary>
		/// The optional text fields start null. The recipient number is validated the same way as
		/// in its setter.
		/// </summary>
		internal FaxOptions(string recipientNumber)
		{
			recipientName = null;
			senderName = null;
			senderCompany = null;
			senderDept = null;
			senderBillingCode = null;
			if((null != recipientNumber) && (recipientNumber.Length >= 1))
			{
				this.recipientNumber = recipientNumber;
			}
			else
			{
				throw new PrintingException("The recipientNumber parameter cannot be null or an empty string.");
			}
		}


		/// <summary>
		/// Frees the native FaxInfo strings with FreeHGlobal and nulls each pointer.
		/// RecipientNumber and Tsid are freed without a null check, so both must hold HGlobal
		/// allocations. The other fields are freed only when non-null.
		/// </summary>
		unsafe internal void FreeNativeOptions(FaxInfo* faxJobParam)
		{
			Marshal.FreeHGlobal((IntPtr)(void*)faxJobParam->RecipientNumber);
			faxJobParam->RecipientNumber = null;

			Marshal.FreeHGlobal((IntPtr)(void*)faxJobParam->Tsid);
			faxJobParam->Tsid = null;

			void* recipientName = (void*)faxJobParam->RecipientName;
			if(null != recipientName)
			{
				Marshal.FreeHGlobal((IntPtr)recipientName);
				faxJobParam->RecipientName = null;
			}

			void* senderName = (void*)faxJobParam->SenderName;
			if(null != senderName)
			{
				Marshal.FreeHGlobal((IntPtr)senderName);
				faxJobParam->SenderName = null;
			}

			void* senderCompany = (void*)faxJobParam->SenderCompany;
			if(null != senderCompany)
			{
				Marshal.FreeHGlobal((IntPtr)senderCompany);
				faxJobParam->SenderCompany = null;
			}

			void* senderDept = (void*)faxJobParam->SenderDept;
			if(null != senderDept)
			{
				Marshal.FreeHGlobal((IntPtr)senderDept);
				faxJobParam->SenderDept = null;
			}

			void* senderBillingCode = (void*)faxJobParam->BillingCode;
			if(null != senderBillingCode)
			{
				Marshal.FreeHGlobal((IntPtr)senderBillingCode);
				faxJobParam->BillingCode = null;
			}
		}
		#endregion
	}
}
