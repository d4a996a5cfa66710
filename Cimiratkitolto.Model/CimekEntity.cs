/*
 * An address record keyed by Id and tied to a partner through PartnerId and the Partner navigation
 * property. Every string setter turns null into an empty string, and the constructor seeds all
 * eight strings with empty text, so the getters never return null. KezbesitesiMod chooses the
 * layout used by CimadatDisplayText. EgyezoCimadat compares the address fields of two records, and
 * ToString joins the partner with the display text.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.Text;

namespace Cimiratkitolto.Model
{
    public class CimekEntity : INotifyPropertyChanged
    {
        // Declare the event 
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Copying the event to a local first means a handler removed between the null check and
        /// the call cannot cause a null reference.
        /// </summary>
        protected void OnPropertyChanged(string name)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        public CimekEntity()
        {
            Irsz = "";
            Telepules = "";
            KozteruletNev = "";
            Jelleg = "";
            Hazszam = "";
            KezbesitesiMod = "";
            Megjegyzes = "";
            Megnevezes = "";
        }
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
                // A null value is stored as an empty string, so the formatting and comparisons
                // below never meet null; each string setter in this class follows the same rule.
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

        /// <summary>
        /// Megjegyzes is not used by CimadatDisplayText or EgyezoCimadat, so two records that
        /// differ only here count as the same address.
        /// </summary>
        private string mMegjegyzes;
        public string Megjegyzes
        {
            get { return mMegjegyzes; }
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
            get { return mTelepules; }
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

        private string mKozteruletNev;
        public string KozteruletNev
        {
            get
            {
                return mKozteruletNev;
            }
            set
            {
                if (value == null)
                {
                    mKozteruletNev = "";
                }
                else
                {
                    mKozteruletNev = value;
                }
            }
        }

        private string mJelleg;
        /// <summary>
        /// utca, út, köz stb, nem kötelező kitölteni.
        /// </summary>
        public string Jelleg
        {
            get
            {
                return mJelleg;
            }
            set
            {
                if (value == null)
                {
                    mJelleg = "";
                }
                else
                {
                    mJelleg = value;
                }
            }
        }
        private string mHazszam;
        public string Hazszam
        {
            get
            {
                return mHazszam;
            }
            set
            {
                if (value == null)
                {
                    mHazszam = "";
                }
                else
                {
                    mHazszam = value;
                }
            }
        }
        
        // "HA" - házhoz kézbesítés
        // "RA"
        // "PM" - postán maradó - csak cimadat megadása
        // "CS" - csomagpont - csak cimadat megadása
        // "PP" - telvotia - csak cimadat megadása
        private string mKezbesitesiMod;
        /// <summary>
        /// lásd fenn
        /// </summary>
        public string KezbesitesiMod
        {
            // CimadatDisplayText matches the code exactly and case-sensitively, so a value such as
            // "ha" or one with padding spaces yields empty display text.
            get { return mKezbesitesiMod; }
            set 
            { 
            if (value == null)
            {
                mKezbesitesiMod = "";
            }
            else
            {
                mKezbesitesiMod=value;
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
        /// <summary>
        /// Lazy load miatt szükség van az Entitykeretrendszerben erre
        /// </summary>
        public virtual PartnerEntity Partner
        {
            get;
            set;
        }
        /// <summary>
        /// Returns a space-joined address whose shape depends on KezbesitesiMod. HA and RA give
        /// postcode, settlement, street name, kind and house number; PM, PP and CS give postcode,
        /// settlement and Megnevezes; any other code gives an empty string.
        /// </summary>
        public string CimadatDisplayText()
        {
            switch (KezbesitesiMod)
            {
                case "HA":
                    // Empty parts keep their separators: Irsz "1000", Telepules "Town",
                    // KozteruletNev "Main", Jelleg "" and Hazszam "5" yield "1000 Town Main  5",
                    // with two spaces.
                    return string.Format("{0} {1} {2} {3} {4}",
                    Irsz, Telepules, KozteruletNev, Jelleg, Hazszam);
                case "RA":
                    return string.Format("{0} {1} {2} {3} {4}",
                    Irsz, Telepules, KozteruletNev, Jelleg, Hazszam);
                case "PM":
                    // For example, Irsz "1000", Telepules "Town" and Megnevezes "Point" give "1000
                    // Town Point"; the street fields are ignored here even when filled.
                    return string.Format("{0} {1} {2}", Irsz, Telepules, Megnevezes);
                case "PP":
                    return string.Format("{0} {1} {2}", Irsz, Telepules, Megnevezes);
                case "CS":
                    return string.Format("{0} {1} {2}", Irsz, Telepules, Megnevezes);
                default:
                    return "";
            }

        }
        /// <summary>
        /// Returns false for null. Otherwise it returns true only when all seven address fields are
        /// equal by ordinal, case-sensitive string comparison; Id, PartnerId, Megjegyzes and
        /// Partner are not compared.
        /// </summary>
        public Boolean EgyezoCimadat(CimekEntity CimekEntity)
        {
            if (CimekEntity == null) return false;
            // Because the setters turn null into empty text, a field set to null and one left at
            // its constructor value compare equal here.
            if (Hazszam != CimekEntity.Hazszam) return false;
            if (Irsz != CimekEntity.Irsz) return false;
            if (Jelleg != CimekEntity.Jelleg) return false;
            if (KezbesitesiMod != CimekEntity.KezbesitesiMod) return false;
            if (KozteruletNev != CimekEntity.KozteruletNev) return false;
            if (Megnevezes != CimekEntity.Megnevezes) return false;
            if (Telepules != CimekEntity.Telepules) return false;
            return true;
        }
        public override string ToString()
        {
            StringBuilder SB = new StringBuilder();
            // Partner is appended through its own ToString only when it is not null. The
            // CimadatDisplayText result always follows with no separator between the two parts,
            // and that result is empty for an unknown KezbesitesiMod.
            if (Partner != null)
            {
                SB.AppendFormat("Partner: {0}", Partner);
            }
            SB.AppendFormat("Partner: {0}", CimadatDisplayText());
            return SB.ToString();
        }
    }
}
