/*
 * Holds the recipient, sender, note and subject text of a fax cover page as plain string
 * properties, with no validation. Subclasses can be defined only in this assembly, and they fill
 * in the cover page name of a native FaxCoverPageInfo through SetCoverPageName.
 * FreeNativeCoverPage is the release step for that structure: it frees the structure's string
 * pointers with Marshal.FreeHGlobal and nulls them. Those strings must therefore have been
 * allocated in a way FreeHGlobal can release.
 */
namespace ceTe.BelleTor.Printing
{
	using System;
	using System.Runtime.InteropServices;

	public abstract class FaxCoverPage
	{

		#region Private variables

		/// <summary>
		/// Recipient details. Each has a pointer field of the same name in FaxCoverPageInfo, which
		/// FreeNativeCoverPage releases.
		/// </summary>
		String recipientName;
		String recipientFaxNumber;
		String recipientCompany;
		String recipientStreetAddress;
		String recipientCity;
		String recipientState;
		String recipientZip;
		String recipientCountry;
		String recipientTitle;
		String recipientDepartment;
		String recipientOfficeLocation;
		String recipientHomePhone;
		String recipientOfficePhone;

		/// <summary>
		/// Sender details plus the note and subject. The sender has a single address field, whereas
		/// the recipient's address is split into street, city, state, zip and country.
		/// </summary>
		String senderName;
		String senderFaxNumber;
		String senderCompany;
		String senderAddress;
		String senderTitle;
		String senderDepartment;
		String senderOfficeLocation;
		String senderHomePhone;
		String senderOfficePhone;
		String note;
		String subject;

		#endregion
		#region Public Properties

		/// <summary>
		/// Like every property here, this stores and returns the value as given; null and empty
		/// strings are both accepted.
		/// </summary>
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


		public string RecipientFaxNumber
		{
			set
			{
				recipientFaxNumber = value;
			}
			get
			{
				return recipientFaxNumber;
			}
		}


		public string RecipientCompany
		{
			set
			{
				recipientCompany = value;
			}
			get
			{
				return recipientCompany;
			}
		}


		public string RecipientStreetAddress
		{
			set
			{
				recipientStreetAddress = value;
			}
			get
			{
				return recipientStreetAddress;
			}
		}


		public string RecipientCity
		{
			set
			{
				recipientCity = value;
			}
			get
			{
				return recipientCity;
			}
		}


		public string RecipientState
		{
			set
			{
				recipientState = value;
			}
			get
			{
				return recipientState;
			}
		}


		public string RecipientZip
		{
			set
			{
				recipientZip = value;
			}
			get
			{
				return recipientZip;
			}
		}


		public string RecipientCountry
		{
			set
			{
				recipientCountry = value;
			}
			get
			{
				return recipientCountry;
			}
		}


		public string RecipientTitle
		{
			set
			{
				recipientTitle = value;
			}
			get
			{
				return recipientTitle;
			}
		}


		public string RecipientDepartment
		{
			set
			{
				recipientDepartment = value;
			}
			get
			{
				return recipientDepartment;
			}
		}


		public string RecipientOfficeLocation
		{
			set
			{
				recipientOfficeLocation = value;
			}
			get
			{
				return recipientOfficeLocation;
			}
		}


		public string RecipientHomePhone
		{
			set
			{
				recipientHomePhone = value;
			}
			get
			{
				return recipientHomePhone;
			}
		}


		public string RecipientOfficePhone
		{
			set
			{
				recipientOfficePhone = value;
			}
			get
			{
				return recipientOfficePhone;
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


		public string SenderFaxNumber
		{
			set
			{
				senderFaxNumber = value;
			}
			get
			{
				return senderFaxNumber;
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


		public string SenderAddress
		{
			set
			{
				senderAddress = value;
			}
			get
			{
				return senderAddress;
			}
		}


		public string SenderTitle
		{
			set
			{
				senderTitle = value;
			}
			get
			{
				return senderTitle;
			}
		}


		public string SenderDepartment
		{
			set
			{
				senderDepartment = value;
			}
			get
			{
				return senderDepartment;
			}
		}


		public string SenderOfficeLocation
		{
			set
			{
				senderOfficeLocation = value;
			}
			get
			{
				return senderOfficeLocation;
			}
		}


		public string SenderHomePhone
		{
			set
			{
				senderHomePhone = value;
			}
			get
			{
				return senderHomePhone;
			}
		}


		public string SenderOfficePhone
		{
			set
			{
				senderOfficePhone = value;
			}
			get
			{
				return senderOfficePhone;
			}
		}


		public string Note
		{
			set
			{
				note = value;
			}
			get
			{
				return note;
			}
		}


		public string Subject
		{
			set
			{
				subject = value;
			}
			get
			{
				return subject;
			}
		}
		#endregion

		/// <summary>
		/// The constructor is internal, so only types in this assembly can derive from this
		/// abstract class.
		/// </summary>
		internal FaxCoverPage()
		{
		}


		/// <summary>
		/// Each subclass implements this to store a cover page name in the native structure.
		/// FreeNativeCoverPage later frees CoverPageName with FreeHGlobal without a null check, so
		/// an implementation is expected to leave an HGlobal allocation there.
		/// </summary>
		internal abstract unsafe void SetCoverPageName(FaxCoverPageInfo* faxCoverPageInfo);

		/// <summary>
		/// Releases the native strings of a FaxCoverPageInfo and resets their pointers to null. The
		/// structure itself is not freed here and stays with the caller. Call this only after
		/// nothing reads those strings any more, since their memory is gone afterwards.
		/// </summary>
		unsafe internal void FreeNativeCoverPage(FaxCoverPageInfo* faxCoverPageInfo)
		{
			// The cover page name is freed without a null check, unlike the optional fields below.
			Marshal.FreeHGlobal((IntPtr)(void*)faxCoverPageInfo->CoverPageName);
			// Nulling the pointer leaves no address of freed memory in the structure.
			faxCoverPageInfo->CoverPageName = null;

			// Each optional field is freed only when its pointer is non-null and is then nulled,
			// so a repeated call skips it.
			void* recipientName = (void*)faxCoverPageInfo->RecipientName;
			if(null != recipientName)
			{
				Marshal.FreeHGlobal((IntPtr)recipientName);
				faxCoverPageInfo->RecipientName = null;
			}

			void* recipientFaxNumber = (void*)faxCoverPageInfo->RecipientFaxNumber;
			if(null != recipientFaxNumber)
			{
				Marshal.FreeHGlobal((IntPtr)recipientFaxNumber);
				faxCoverPageInfo->RecipientFaxNumber = null;
			}

			void* recipientCompany = (void*)faxCoverPageInfo->RecipientCompany;
			if(null != recipientCompany)
			{
				Marshal.FreeHGlobal((IntPtr)recipientCompany);
				faxCoverPageInfo->RecipientCompany = null;
			}

			void* recipientStreetAddress = (void*)faxCoverPageInfo->RecipientStreetAddress;
			if(null != recipientStreetAddress)
			{
				Marshal.FreeHGlobal((IntPtr)recipientStreetAddress);
				faxCoverPageInfo->RecipientStreetAddress = null;
			}

			void* recipientCity = (void*)faxCoverPageInfo->RecipientCity;
			if(null != recipientCity)
			{
				Marshal.FreeHGlobal((IntPtr)recipientCity);
				faxCoverPageInfo->RecipientCity = null;
			}

			void* recipientState = (void*)faxCoverPageInfo->RecipientState;
			if(null != recipientState)
			{
				Marshal.FreeHGlobal((IntPtr)recipientState);
				faxCoverPageInfo->RecipientState = null;
			}

			void* recipientZip = (void*)faxCoverPageInfo->RecipientZip;
			if(null != recipientZip)
			{
				Marshal.FreeHGlobal((IntPtr)recipientZip);
				faxCoverPageInfo->RecipientZip = null;
			}

			void* recipientCountry = (void*)faxCoverPageInfo->RecipientCountry;
			if(null != recipientCountry)
			{
				Marshal.FreeHGlobal((IntPtr)recipientCountry);
				faxCoverPageInfo->RecipientCountry = null;
			}

			void* recipientTitle = (void*)faxCoverPageInfo->RecipientTitle;
			if(null != recipientTitle)
			{
				Marshal.FreeHGlobal((IntPtr)recipientTitle);
				faxCoverPageInfo->RecipientTitle = null;
			}

			void* recipientDepartment = (void*)faxCoverPageInfo->RecipientDepartment;
			if(null != recipientDepartment)
			{
				Marshal.FreeHGlobal((IntPtr)recipientDepartment);
				faxCoverPageInfo->RecipientDepartment = null;
			}

			void* recipientOfficeLocation = (void*)faxCoverPageInfo->RecipientOfficeLocation;
			if(null != recipientOfficeLocation)
			{
				Marshal.FreeHGlobal((IntPtr)recipientOfficeLocation);
				faxCoverPageInfo->RecipientOfficeLocation = null;
			}

			void* recipientHomePhone = (void*)faxCoverPageInfo->RecipientHomePhone;
			if(null != recipientHomePhone)
			{
				Marshal.FreeHGlobal((IntPtr)recipientHomePhone);
				faxCoverPageInfo->RecipientHomePhone = null;
			}

			void* recipientOfficePhone = (void*)faxCoverPageInfo->RecipientOfficePhone;
			if(null != recipientOfficePhone)
			{
				Marshal.FreeHGlobal((IntPtr)recipientOfficePhone);
				faxCoverPageInfo->RecipientOfficePhone = null;
			}

			// Sender fields follow the same free-then-null rule as the recipient fields.
			void* senderName = (void*)faxCoverPageInfo->SenderName;
			if(null != senderName)
			{
				Marshal.FreeHGlobal((IntPtr)senderName);
				faxCoverPageInfo->SenderName = null;
			}

			void* senderFaxNumber = (void*)faxCoverPageInfo->SenderFaxNumber;
			if(null != senderFaxNumber)
			{
				Marshal.FreeHGlobal((IntPtr)senderFaxNumber);
				faxCoverPageInfo->SenderFaxNumber = null;
			}

			void* senderCompany = (void*)faxCoverPageInfo->SenderCompany;
			if(null != senderCompany)
			{
				Marshal.FreeHGlobal((IntPtr)senderCompany);
				faxCoverPageInfo->SenderCompany = null;
			}

			void* senderAddress = (void*)faxCoverPageInfo->SenderAddress;
			if(null != senderAddress)
			{
				Marshal.FreeHGlobal((IntPtr)senderAddress);
				faxCoverPageInfo->SenderAddress = null;
			}

			void* senderTitle = (void*)faxCoverPageInfo->SenderTitle;
			if(null != senderTitle)
			{
				Marshal.FreeHGlobal((IntPtr)senderTitle);
				faxCoverPageInfo->SenderTitle = null;
			}

			void* senderDepartment = (void*)faxCoverPageInfo->SenderDepartment;
			if(null != senderDepartment)
			{
				Marshal.FreeHGlobal((IntPtr)senderDepartment);
				faxCoverPageInfo->SenderDepartment = null;
			}

			void* senderOfficeLocation = (void*)faxCoverPageInfo->SenderOfficeLocation;
			if(null != senderOfficeLocation)
			{
				Marshal.FreeHGlobal((IntPtr)senderOfficeLocation);
				faxCoverPageInfo->SenderOfficeLocation = null;
			}

			void* senderHomePhone = (void*)faxCoverPageInfo->SenderHomePhone;
			if(null != senderHomePhone)
			{
				Marshal.FreeHGlobal((IntPtr)senderHomePhone);
				faxCoverPageInfo->SenderHomePhone = null;
			}

			void* senderOfficePhone = (void*)faxCoverPageInfo->SenderOfficePhone;
			if(null != senderOfficePhone)
			{
				Marshal.FreeHGlobal((IntPtr)senderOfficePhone);
				faxCoverPageInfo->SenderOfficePhone = null;
			}

			// The note and subject are the last fields handled, by the same rule.
			void* note = (void*)faxCoverPageInfo->Note;
			if(null != note)
			{
				Marshal.FreeHGlobal((IntPtr)note);
				faxCoverPageInfo->Note = null;
			}

			void* subject = (void*)faxCoverPageInfo->Subject;
			if(null != subject)
			{
				Marshal.FreeHGlobal((IntPtr)subject);
				faxCoverPageInfo->Subject = null;
			}
		}
	}
}
