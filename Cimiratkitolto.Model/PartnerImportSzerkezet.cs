/*
 * Maps letter codes to field names for a partner import that carries KezbesitesiMod,
 * KozteruletNev, KozteruletJelleg, Hazszam and KezbesitoHely instead of a country code. Each
 * property holds a code. GetPartnerMezonev returns the field name bound to one code, and
 * SorbarendezettMezok scans A through ZZ to place those names at the index of their code, with
 * empty strings filling the gaps.
 */
using System.Collections.Generic;

namespace Cimiratkitolto.Model
{
    public class PartnerImportSzerkezet
    {
        public string Sorszam { get; set; }
        public string Nev { get; set; }
        public string Telepules { get; set; }
        public string KezbesitesiMod { get; set; }
        public string Cim { get; set; }
        public string Irszam { get; set; }
        public string Telszam { get; set; }
        public string EMail { get; set; }
        public string Ugyfel1 { get; set; }
        public string Ugyfel2 { get; set; }
        public string Partnerkod { get; set; }
        public string KozteruletNev { get; set; }
        public string KozteruletJelleg { get; set; }
        public string Hazszam { get; set; }
        public string KezbesitoHely { get; set; }
        public string CimadatMegjegyzes { get; set; }

        /// <summary>
        /// Checks the properties in declaration order and returns the first match, so a duplicated
        /// code resolves to the earlier field and the later field is lost. The returned names do
        /// not always follow the property names: Hazszam yields "kozterulet_hsz" and Irszam yields
        /// "irsz". A code that no property holds yields an empty string.
        /// </summary>
        private string GetPartnerMezonev(string Karakter)
        {
            if (Sorszam == Karakter)
            {
                return "sorszam";
            }
            if (Nev == Karakter)
            {
                return "nev";
            }
            if (Telepules == Karakter)
            {
                return "telepules";
            }
            if (KezbesitesiMod == Karakter)
            {
                return "kezbesitesi_mod";
            }
            if (Cim == Karakter)
            {
                return "cim";
            }
            if (Irszam == Karakter)
            {
                return "irsz";
            }
            if (Telszam == Karakter)
            {
                return "telefonszam";
            }
            if (EMail == Karakter)
            {
                return "email";
            }
            if (Ugyfel1 == Karakter)
            {
                return "ugyfeladat_1";
            }
            if (Ugyfel2 == Karakter)
            {
                return "ugyfeladat_2";
            }
            if (Partnerkod == Karakter)
            {
                return "partnerkod";
            }
            if (KozteruletNev == Karakter)
            {
                return "kozterulet_nev";
            }
            if (KozteruletJelleg == Karakter)
            {
                return "kozterulet_jelleg";
            }
            if (Hazszam == Karakter)
            {
                return "kozterulet_hsz";
            }
            if (KezbesitoHely == Karakter)
            {
                return "kezbesito_hely";
            }
            if (CimadatMegjegyzes == Karakter)
            {
                return "megjegyzes";
            }
            return "";
        }

        /// <summary>
        /// The output index equals the code position: A→0, Z→25, AA→26, AZ→51, BA→52. Example:
        /// Sorszam "A", Nev "B", Hazszam "E" and nothing else set gives ["sorszam", "nev", "", "",
        /// "kozterulet_hsz"]. The blanks for C and D are flushed only once E matches, and codes
        /// after the last match add nothing, so the list length is the last used index plus one.
        /// </summary>
        public List<string> SorbarendezettMezok()
        {
            List<string> sorbarendezettMezok = new List<string>();
            List<string> ures = new List<string>();
            string mezoNev;
            for (char c = 'A'; c <= 'Z'; c++)
            {
                mezoNev = GetPartnerMezonev(c.ToString());
                // A field was found, so the pending blanks are appended first and the name lands
                // at its code's index.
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
            for (char c2 = 'A'; c2 <= 'Z'; c2++)
            {
                for (char c3 = 'A'; c3 <= 'Z'; c3++)
                {
                    // Two-letter codes continue the same index sequence after Z and share the
                    // pending blank list with the single-letter pass.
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
