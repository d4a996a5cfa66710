/*
 * A settings bag for printing. It holds flags for which contact fields appear, a save path, PDF
 * and e-mail switches, left and right label types with free text, label placement and X/Y offsets,
 * automatic printing switches with copy counts, and pairs of a default-printer flag and a printer
 * name. Clone makes a shallow copy through MemberwiseClone: value-type and string properties can
 * be changed on the copy without touching the source, while any object held by a reference-type
 * property is shared.
 */
using System;
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    public class CimiratNyomtatasBeallitas : ICloneable
    {

        #region GLOBAL ENUMS
        /// <summary>
        /// Numbering starts at 1, so the default value 0 matches no named form type.
        /// </summary>
        public enum NyomtatvanyTipusok
        {
            CimiratA4 = 1,
            CimiratA5 = 2,
            Feladojegyzek = 3,
            Tertiveveny = 4
        }
        #endregion

        #region PROPERTIES

        public bool bEmail { get; set; }
        public bool bTelefon { get; set; }
        public bool bEmailCimzett { get; set; }
        public bool bTelefonCimzett { get; set; }
        public bool bUgyfeladat1 { get; set; }
        public bool bUgyfeladat2 { get; set; }
        public string sCimiratMentesiUtvonal { get; set; }
        public bool bPDFFajlKeszitese { get; set; }
        public bool bEmailKuldes { get; set; }

        public EtikettTipus sEtikettBeallitasokBal { get; set; }
        public string sEtikettBeallitasok_SzabadszovegBal { get; set; }
        public EtikettTipus sEtikettBeallitasokJobb { get; set; }
        public string sEtikettBeallitasok_SzabadszovegJobb { get; set; }
        public NyomtatvanyFormatuma sEtikettElhelyezkedese { get; set; }
        public int iNormalUzletiX { get; set; }
        public int iNormalUzletiY { get; set; }
        public int iNormalUzletiEltolas { get; set; }

        public bool bAutomatikusNyomtatas { get; set; }
        /// <summary>
        /// Ha Nyomtatas true akkor ezek a mezők szabályozzák, hogy melyik formanyomtatvány nyomtatásra kerül. 
        /// </summary>
        public bool bAutomatikusNyomtatasOsszesito { get; set; }

        public bool bAutomatikusNyomtatasFeladojegyzek { get; set; }



        public bool bAutomatikusNyomtatasRaklapos { get; set; }
        /// <summary>
        /// These are plain ints with no range check in this class, so zero or negative copy counts
        /// are stored as given.
        /// </summary>
        public int iFeladasOsszesitoPeldany { get; set; }
        public int iFeladojegyzekPeldany { get; set; }
        public int iRaklaposPeldany { get; set; }

        public bool bAutomatikusNyomtatasBCR { get; set; }

        /// <summary>
        /// Each of the four form types in NyomtatvanyTipusok has a flag and a printer-name pair;
        /// the flag and the name are independent properties.
        /// </summary>
        public bool bAlapertelmezettNyomtatoEngedelyezveCimiratA4 { get; set; }
        public string sAlapertelmezettNyomtatoCimiratA4 { get; set; }
        public bool bAlapertelmezettNyomtatoEngedelyezveCimiratA5 { get; set; }
        public string sAlapertelmezettNyomtatoCimiratA5 { get; set; }
        public bool bAlapertelmezettNyomtatoEngedelyezveFeladojegyzek { get; set; }
        public string sAlapertelmezettNyomtatoFeladojegyzek { get; set; }
        public bool bAlapertelmezettNyomtatoEngedelyezveTertiveveny { get; set; }
        public string sAlapertelmezettNyomtatoTertiveveny { get; set; }

        public string sInverzCimiratkep { get; set; }
        /// <summary>
        /// A second set of flag and name pairs, keyed only by paper size and separate from the
        /// per-form pairs above.
        /// </summary>
        public bool bAlapertelmezettNyomtatoEngedelyezveA4 { get; set; }
        public bool bAlapertelmezettNyomtatoEngedelyezveA5 { get; set; }
        public string sAlapertelmezettNyomtatoA4 { get; set; }
        public string sAlapertelmezettNyomtatoA5 { get; set; }

        #endregion

        #region PUBLIC

        /// <summary>
        /// The explicit interface member forwards to the typed Clone, so callers going through
        /// ICloneable get the same shallow copy and direct callers need no cast.
        /// </summary>
        object ICloneable.Clone()
        {
            return this.Clone();
        }

        public CimiratNyomtatasBeallitas Clone()
        {
            return (CimiratNyomtatasBeallitas)MemberwiseClone();
        }
        #endregion

    }
}
