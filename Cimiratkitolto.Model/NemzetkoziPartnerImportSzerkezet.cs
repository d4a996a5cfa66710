/*
 * Maps letter codes to field names for an international partner import. Each string property holds
 * the code, such as "A" or "AB", at which that field sits. GetPartnerMezonev finds which field a
 * given code belongs to, and SorbarendezettMezok walks every code from A to ZZ to build a list of
 * field names indexed by code position.
 */
using System.Collections.Generic;

namespace Cimiratkitolto.Model
{
    public class NemzetkoziPartnerImportSzerkezet
    {
        public string Sorszam { get; set; }

        public string Nev { get; set; }

        public string SzervezetNev { get; set; }

        public string OrszagKod { get; set; }

        public string Telepules { get; set; }

        public string Cim { get; set; }

        public string Irszam { get; set; }

        public string Telszam { get; set; }

        public string Fax { get; set; }

        public string EMail { get; set; }

        public string Ugyfel1 { get; set; }

        public string Ugyfel2 { get; set; }

        public string Partnerkod { get; set; }

        public string CimadatMegjegyzes { get; set; }

        /// <summary>
        /// Checks the properties in the order written here and returns the field name of the first
        /// one equal to Karakter, or an empty string when none matches. If two properties hold the
        /// same code, only the earlier one is ever returned. The comparison is ordinal, so "a"
        /// never matches "A".
        /// </summary>
        private string GetPartnerMezonev(string Karakter)
        {
            if(Sorszam == Karakter)
            {
                return "sorszam";
            }
            if(Nev == Karakter)
            {
                return "nev";
            }
            if (SzervezetNev == Karakter)
            {
                return "szervezetnev";
            }
            if(OrszagKod == Karakter)
            {
                return "orszagkod";
            }
            if(Telepules == Karakter)
            {
                return "telepules";
            }
            if(Cim == Karakter)
            {
                return "cim";
            }
            if(Irszam == Karakter)
            {
                return "irsz";
            }
            if(Telszam == Karakter)
            {
                return "telefonszam";
            }
            if(Fax == Karakter)
            {
                return "fax";
            }
            if(EMail == Karakter)
            {
                return "email";
            }
            if(Ugyfel1 == Karakter)
            {
                return "ugyfeladat_1";
            }
            if(Ugyfel2 == Karakter)
            {
                return "ugyfeladat_2";
            }
            if(Partnerkod == Karakter)
            {
                return "partnerkod";
            }
            if(CimadatMegjegyzes == Karakter)
            {
                return "megjegyzes";
            }
            return "";
        }

        /// <summary>
        /// Builds a positional list in which index 0 stands for A, 25 for Z, 26 for AA and 701 for
        /// ZZ. Codes without a field are queued in ures as empty strings and are flushed only when
        /// a later code has a field, so gaps are kept but trailing empty entries are dropped.
        /// Example: Nev "A", Cim "C" and the rest null gives ["nev", "", "cim"]; with nothing set
        /// the result is empty.
        /// </summary>
        public List<string> SorbarendezettMezok()
        {
            List<string> sorbarendezettMezok = new List<string>();
            List<string> ures = new List<string>();
            string mezoNev;
            for (char c = 'A'; c <= 'Z'; c++)
            {
                mezoNev = GetPartnerMezonev(c.ToString());
                if (mezoNev != "")
                {
                    sorbarendezettMezok.AddRange(ures);
                    ures.Clear();
                    sorbarendezettMezok.Add(mezoNev);
                }
                else
                {
                    ures.Add(string.Empty);
                }
            }
            // Two-letter codes run AA, AB … AZ, BA … and share the pending gap list with the
            // single-letter pass, so a field at "AA" right after one at "Z" lands directly after
            // it with no gap.
            for (char c2 = 'A'; c2 <= 'Z'; c2++)
            {
                for (char c3 = 'A'; c3 <= 'Z'; c3++)
                {
                    mezoNev = GetPartnerMezonev(string.Format("{0}{1}", c2, c3));
                    if (mezoNev != "")
                    {
                        sorbarendezettMezok.AddRange(ures);
                        ures.Clear();
                        sorbarendezettMezok.Add(mezoNev);
                    }
                    else
                    {
                        ures.Add(string.Empty);
                    }
                }
            }
            return sorbarendezettMezok;
        }
    }
}
