using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.IO;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// A company (customer) registered in the global database, one row per client file. The
    /// logged-in one is kept in the static AktualisFelhasznalo for the whole program.
    /// </summary>
    public class FelhasznaloEntity
    {
        /// <summary>
        /// Set at login and after a client file reload; static, so Entity Framework does not map it.
        /// </summary>
        public static FelhasznaloEntity AktualisFelhasznalo
        {
            get;
            set;
        }

        [Key]
        public long Id
        {
            get;
            set;
        }
        /// <summary>
        /// The customer (SAP) id from the client file.
        /// </summary>
        public string Azonosito
        {
            get;
            set;
        }
        public string Jelszo
        {
            get;
            set;
        }
        /// <summary>
        /// The company offered first on the login screen.
        /// </summary>
        public bool Alapertelmezett
        {
            get;
            set;
        }
        public string FelhasznaloNev
        {
            get;
            set;
        }
        /// <summary>
        /// File name of the company database under the adatbazisok folder, e.g. "Azonosito.dat".
        /// </summary>
        public string AdatFajl
        {
            get;
            set;
        }
        public bool KulfoldiAdoAlany
        {
            get;
            set;
        }
        public string UgyfelKod
        {
            get;
            set;
        }
        /// <summary>
        /// Positive while the client file still has to be imported at the next start.
        /// </summary>
        public int UgyfelfajlImportKell
        {
            get;
            set;
        }
        public string AktivaciosKod
        {
            get;
            set;
        }

        /// <summary>
        /// The company's own master-data folder (torzs\Azonosito under the install folder), where
        /// its client files are downloaded and looked for. Not stored.
        /// </summary>
        [NotMapped]
        public string TorzsKonyvtarPath
        {
            get { return String.Format("{0}\\torzs\\{1}", Infrastructure.ApplicationInstallPath, Azonosito); }
        }

        /// <summary>
        /// The folder of the generated electronic lists: the default EFJ folder (USER\EFJ) and in
        /// it one folder per user name, with the characters not allowed in file names removed. Not
        /// stored.
        /// </summary>
        [NotMapped]
        public string EfjKonyvtarPath
        {
            get
            {
                string nev = FelhasznaloNev;
                if (!string.IsNullOrEmpty(nev))
                {
                    foreach (char c in Path.GetInvalidFileNameChars())
                    {
                        nev = nev.Replace(c.ToString(), string.Empty);
                    }
                }
                return String.Format("{0}\\USER\\EFJ\\{1}", Infrastructure.ApplicationInstallPath, nev);
            }
        }
    }
}
