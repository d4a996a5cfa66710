/*
 * Holds one partner record as a mapped entity: a key Id, eight text fields, a collection of
 * NemzetkoziCimekEntity addresses and an in-memory Sorszam. Each text setter turns null or empty
 * input into the empty string, and the constructor runs all eight setters, so no text property
 * reads back null; PartnerKod is also upper-cased. The import item's AdjustPartner fills these
 * fields and resets Id to 0, and ToString gives a one-line summary.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Cimiratkitolto.Model.Nemzetkozi
{
    public class NemzetkoziPartnerEntity
    {
        
        /// <summary>
        /// Backing fields for the text properties; every setter stores the empty string in place of
        /// null, so these are null only until the constructor body runs.
        /// </summary>
        private string mEmail;
        private string mNev;
        private string mPartnerKod;
        private string mTelefonszam;
        private string mUgyfeladat1;
        private string mUgyfeladat2;
        private string mSzervezetNev;
        private string mFax;



        /// <summary>
        /// Assigns through the setters so all eight text fields start as the empty string; Id stays
        /// 0 and Cimek stays null.
        /// </summary>
        public NemzetkoziPartnerEntity()
        {
            Nev = "";
            Email = "";
            Telefonszam = "";
            Ugyfeladat1 = "";
            Ugyfeladat2 = "";
            PartnerKod = "";
            SzervezetNev = "";
            Fax = "";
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
                // Null and empty collapse to one stored value, so an unset Nev cannot be told from
                // a cleared one; the other text setters follow the same rule.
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

        public string PartnerKod {
            get
            {
                return mPartnerKod;
            }

            set
            {
                if (String.IsNullOrEmpty(value))
                {
                    mPartnerKod = "";
                }
                else
                {
                    // Non-empty codes are stored upper-cased with the current culture, so "hu01"
                    // reads back as "HU01".
                    mPartnerKod = value.ToUpper();
                }
            }
        }

        /// <summary>
        /// Not set by the constructor, so it is null until assigned; AdjustPartner leaves it
        /// untouched.
        /// </summary>
        public virtual ICollection<NemzetkoziCimekEntity> Cimek { get; set; }

        /// <summary>
        /// NotMapped keeps Sorszam out of the mapped columns, so it lives only in memory;
        /// AdjustPartner copies the import item's Sorszam here.
        /// </summary>
        [NotMapped]
        public int Sorszam { get; set; }

        public override string ToString()
        {
            // With all fields filled this gives e.g. "N, e@x, 12 (üa1:A, üa2:B, pk:K)";
            // SzervezetNev, Fax and Id are omitted, and empty fields leave nothing between
            // separators.
            return String.Format("{0}, {1}, {2} (üa1:{3}, üa2:{4}, pk:{5})", Nev, Email, Telefonszam, Ugyfeladat1, Ugyfeladat2, PartnerKod);
        }
    }
}
