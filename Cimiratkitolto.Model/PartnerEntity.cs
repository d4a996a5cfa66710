/*
 * Partner record mapped by Entity Framework, holding contact data and a collection of addresses.
 * Every string setter turns null or empty input into an empty string, and the constructor runs
 * each of them so no string starts as null. PartnerKod is also stored upper-cased. Sorszam is not
 * persisted.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.ComponentModel;

namespace Cimiratkitolto.Model
{ 
    public class PartnerEntity : INotifyPropertyChanged
    {
        private string mEmail;
        private string mNev;
        private string mPartnerKod;
        private string mTelefonszam;
        private string mFax;
        private string mSzervezetNev;
        private string mUgyfeladat1;
        private string mUgyfeladat2;

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Copies the event delegate into a local before the null check, so a subscriber removed on
        /// another thread between the check and the call cannot cause a null invocation.
        /// </summary>
        protected void OnPropertyChanged(string name)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        /// <summary>
        /// Assigns through the setters, so each backing field becomes empty rather than staying
        /// null.
        /// </summary>
        public PartnerEntity()
        {
            Nev = "";
            Email = "";
            Telefonszam = "";
            Fax = "";
            SzervezetNev = "";
            Ugyfeladat1 = "";
            Ugyfeladat2 = "";
            PartnerKod = "";
        }

        [Key]
        public long Id { get; set; }

        public string Nev
        {
            get
            {
                return mNev;
            }
            set
            {
                // String.IsNullOrEmpty treats null and "" alike, while whitespace-only text is
                // stored unchanged. The other string setters use the same rule.
                if (String.IsNullOrEmpty(value))
                {
                    mNev = "";
                }
                else
                {
                    mNev = value;
                }
            }
        }

        public string Email
        {
            get
            {
                return mEmail;
            }
            set
            {
                if (String.IsNullOrEmpty(value))
                {
                    mEmail = "";
                }
                else
                {
                    mEmail = value;
                }
            }
        }

        public string Telefonszam
        {
            get
            {
                return mTelefonszam;
            }
            set
            {
                if (String.IsNullOrEmpty(value))
                {
                    mTelefonszam = "";
                }
                else
                {
                    mTelefonszam = value;
                }
            }
        }

        public string Fax
        {
            get
            {
                return mFax;
            }
            set
            {
                if (String.IsNullOrEmpty(value))
                {
                    mFax = "";
                }
                else
                {
                    mFax = value;
                }
            }
        }

        public string SzervezetNev
        {
            get
            {
                return mSzervezetNev;
            }
            set
            {
                if (String.IsNullOrEmpty(value))
                {
                    mSzervezetNev = "";
                }
                else
                {
                    mSzervezetNev = value;
                }
            }
        }

        public string Ugyfeladat1
        {
            get
            {
                return mUgyfeladat1;
            }
            set
            {
                if (String.IsNullOrEmpty(value))
                {
                    mUgyfeladat1 = "";
                }
                else
                {
                    mUgyfeladat1 = value;
                }
            }
        }

        public string Ugyfeladat2
        {
            get
            {
                return mUgyfeladat2;
            }
            set
            {
                if (String.IsNullOrEmpty(value))
                {
                    mUgyfeladat2 = "";
                }
                else
                {
                    mUgyfeladat2 = value;
                }
            }
        }

        public string PartnerKod
        {
            get
            {
                return mPartnerKod;
            }
            set
            {
                // Non-empty codes are upper-cased with the current culture, so "ab12" is stored as
                // "AB12". This also applies when PartnerImportItemPOCO.AdjustPartner copies a code
                // in.
                if (String.IsNullOrEmpty(value))
                {
                    mPartnerKod = "";
                }
                else
                {
                    mPartnerKod = value.ToUpper();
                }
            }
        }

        /// <summary>
        /// Addresses of this partner; it is virtual so Entity Framework can load it lazily. The
        /// constructor does not create it, so it is null on an instance built with new.
        /// </summary>
        public virtual ICollection<CimekEntity> Cimek { get; set; }

        /// <summary>
        /// NotMapped keeps this number out of the database; AdjustPartner copies the import row's
        /// Sorszam into it.
        /// </summary>
        [NotMapped]
        public int Sorszam { get; set; }
        
        /// <summary>
        /// Formats the name, email, phone, both Ugyfeladat fields and the partner code; Fax and
        /// SzervezetNev are left out.
        /// </summary>
        public override string ToString()
        {
            return String.Format("{0}, {1}, {2} (üa1:{3}, üa2:{4}, pk:{5})", Nev, Email, Telefonszam, Ugyfeladat1, Ugyfeladat2, PartnerKod);
        }
    }

}
