/*
 * Represents a stored address row tied by PartnerId to a partner, with string fields that are kept
 * non-null. The constructor fills every string with an empty string, and each setter turns null
 * into an empty string, so readers and comparisons never meet null. CimadatDisplayText joins the
 * location fields for display, EgyezoCimadat decides whether two rows hold the same address, and
 * ToString combines the partner with that display text.
 */
using System.Text; 
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Cimiratkitolto.Model.Nemzetkozi
{
    public class NemzetkoziCimekEntity
    {
        /// <summary>
        /// Assigns through the setters, so a fresh instance has no null strings and two fresh
        /// instances compare equal under EgyezoCimadat.
        /// </summary>
        public NemzetkoziCimekEntity()
        {
            Irsz = "";
            Telepules = "";
            Cim = "";
            KezbesitesiMod = "";
            Megjegyzes = "";
            Megnevezes = "";
            OrszagKod = "";
        }

        /// <summary>
        /// Key marks Id as the primary key for the Entity Framework mapping.
        /// </summary>
        [Key]
        public long Id { get; set; }

        public long PartnerId { get; set; }

        private string mIrsz;
        public string Irsz
        {
            get
            {
                    return mIrsz;
            }
            set
            {
                // Null is stored as an empty string, while whitespace such as " " is kept as
                // given, so null and "" end up the same but " " stays distinct. Every string
                // setter below follows this same rule.
                if (value == null)
                {
                    mIrsz = "";
                }
                else
                {
                    mIrsz = value;
                }
            }
        }

        private string mMegjegyzes;
        public string Megjegyzes
        {
            get
            {
                return mMegjegyzes;
            }
            set
            {
                if (value == null)
                {
                    mMegjegyzes = "";
                }
                else
                {
                    mMegjegyzes = value;
                }
            }
        }

        private string mTelepules;
        public string Telepules
        {
            get
            {
                return mTelepules;
            }
            set
            {
                if (value == null)
                {
                    mTelepules = "";
                }
                else
                {
                    mTelepules = value;
                }
            }
        }

        private string mCim;
        public string Cim
        {
            get
            {
                return mCim;
            }
            set
            {
                if (value == null)
                {
                    mCim = "";
                }
                else
                {
                    mCim = value;
                }
            }
        }

        private string mKezbesitesiMod;
        public string KezbesitesiMod
        {
            get
            {
                return mKezbesitesiMod;
            }
            set
            {
                if (value == null)
                {
                    mKezbesitesiMod = "";
                }
                else
                {
                    mKezbesitesiMod = value;
                }
            }
        }

        private string mMegnevezes;
        public string Megnevezes
        {
            get
            {
                return mMegnevezes;
            }
            set
            {
                if (value == null)
                {
                    mMegnevezes = "";
                }
                else
                {
                    mMegnevezes = value;
                }
            }
        }

        private string mOrszagKod;
        public string OrszagKod
        {
            get
            {
                return mOrszagKod;
            }
            set
            {
                if (value == null)
                {
                    mOrszagKod = "";
                }
                else
                {
                    mOrszagKod = value;
                }
            }
        }


        /// <summary>
        /// Navigation to the owning partner; it is virtual so Entity Framework can supply a lazily
        /// loading proxy. It can be null when not loaded, which ToString checks.
        /// </summary>
        public virtual NemzetkoziPartnerEntity Partner { get; set; }


        /// <summary>
        /// Joins country code, postal code, settlement and address with single spaces. For
        /// OrszagKod "AT", Irsz "1010", Telepules "Wien" and Cim "Ring 1" it gives "AT 1010 Wien
        /// Ring 1". An empty field still keeps its separator, so an empty Irsz yields "AT  Wien
        /// Ring 1".
        /// </summary>
        public string CimadatDisplayText()
        {
            return string.Format("{0} {1} {2} {3}", OrszagKod, Irsz, Telepules, Cim);
        }

        /// <summary>
        /// Returns true only when the other row is non-null and matches on Irsz, KezbesitesiMod,
        /// Megnevezes, Telepules, Cim and OrszagKod. Id, PartnerId, Partner and Megjegyzes are not
        /// compared, so rows of different partners or with different notes can still match. String
        /// != is ordinal and case-sensitive, so "Wien" and "WIEN" count as different.
        /// </summary>
        public bool EgyezoCimadat(NemzetkoziCimekEntity nemzetkoziCimekEntity)
        {
            if (nemzetkoziCimekEntity == null)
                return false;
            if (this.Irsz != nemzetkoziCimekEntity.Irsz)
                return false;
            if (this.KezbesitesiMod != nemzetkoziCimekEntity.KezbesitesiMod)
                return false;
            if (this.Megnevezes != nemzetkoziCimekEntity.Megnevezes)
                return false;
            if (this.Telepules != nemzetkoziCimekEntity.Telepules)
                return false;
            if (this.Cim != nemzetkoziCimekEntity.Cim)
                return false;
            if (this.OrszagKod != nemzetkoziCimekEntity.OrszagKod)
                return false;
            return true;
        }

        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            // The partner is written through its own ToString only when the navigation is set;
            // otherwise only the address text is appended.
            if (Partner != null)
            {
                sb.AppendFormat("Partner: {0}", Partner);
            }
            sb.AppendFormat("Partner: {0}", CimadatDisplayText());
            return sb.ToString();
        }
    }
}
