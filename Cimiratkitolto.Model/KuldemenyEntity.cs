/*
 * Holds one domestic parcel as an Entity Framework entity: recipient and address, fees, service
 * options, print, email and receipt statuses, sizes, and links to its list and shipment. Almost
 * all members are plain auto-properties, and the logic sits in three places. The partner code is
 * uppercased on every write. The special-service set is parsed lazily from the comma-separated
 * Szolgaltatasok text and then kept in a field. Clone builds a new instance through the property
 * setters, so the uppercasing applies to the copy too.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// Domestic parcel, one row of the kuldemenyek table. isDummySorszam is working data in memory
    /// only (LocalDataContext ignores it); Clone copies it together with the stored ones.
    /// </summary>
    public class KuldemenyEntity : ICloneable
    {
        #region Fields

        /// <summary>
        /// Written only by the CimzettPartnerKod setter, so it holds either null or an uppercased
        /// string.
        /// </summary>
        private string _cimzettPartnerKod;
        /// <summary>
        /// Backing field of Id; the constructor sets it to 0.
        /// </summary>
        private long _id;
        /// <summary>
        /// Null means the set has not been built yet; the Kulonszolgaltatasok getter fills it on
        /// first read, and the setter can put it back to null.
        /// </summary>
        private HashSet<string> _kulonszolgaltatasok;

        #endregion

        #region Constructors

        /// <summary>
        /// Setting 0 matches the default value of a long, so a new parcel starts with Id 0 until
        /// another value is assigned.
        /// </summary>
        public KuldemenyEntity()
        {
            _id = 0;
        }

        #endregion

        #region Properties

        [Key]
        public long Id
        {
            get { return _id; }
            set { _id = value; }
        }

        /// <summary>
        /// Not nullable, unlike SzallitmanyId, so every parcel row must name a list.
        /// </summary>
        public long FeladojegyzekId
        {
            get;
            set;
        }

        /// <summary>
        /// Null when the parcel belongs to no shipment.
        /// </summary>
        public long? SzallitmanyId
        {
            get;
            set;
        }

        /// <summary>
        /// Example: assigning "ab-12" stores and returns "AB-12"; ToUpper without a culture
        /// argument follows the current culture's casing rules.
        /// </summary>
        public string CimzettPartnerKod
        {
            get
            {
                return _cimzettPartnerKod;
            }
            set
            {
                // Stored uppercase, so lookups by partner code ignore case. Null stays null.
                _cimzettPartnerKod = (value == null) ? null : value.ToUpper();
            }
        }

        public string CimzettNev
        {
            get;
            set;
        }

        public string Azonosito
        {
            get;
            set;
        }

        public string CimadatMegnevezes
        {
            get;
            set;
        }

        public string CimzettIrsz
        {
            get;
            set;
        }

        public string CimzettTelepules
        {
            get;
            set;
        }

        public string CimzettKozterulet
        {
            get;
            set;
        }

        public string CimzettKozteruletJelleg
        {
            get;
            set;
        }

        public string CimzettHazszam
        {
            get;
            set;
        }

        public string CimzettEmail
        {
            get;
            set;
        }

        public string CimzettTelefon
        {
            get;
            set;
        }

        public string Ugyfeladat1
        {
            get;
            set;
        }

        public string Ugyfeladat2
        {
            get;
            set;
        }

        public string Megjegyzes
        {
            get;
            set;
        }

        public decimal Suly
        {
            get;
            set;
        }

        public decimal AlapDij
        {
            get;
            set;
        }

        public decimal FizDij
        {
            get;
            set;
        }

        /// <summary>
        /// Fee of the special services alone; null in rows written before the column existed.
        /// </summary>
        public decimal? KulonDij
        {
            get;
            set;
        }

        /// <summary>
        /// Source text of Kulonszolgaltatasok, split on commas only and never trimmed: "A, B"
        /// yields the codes "A" and " B", not "B".
        /// </summary>
        public string Szolgaltatasok { get; set; }

        public decimal EnyOsszeg { get; set; }

        public decimal UvOsszeg { get; set; }

        public int Ragszam
        {
            get;
            set;
        }

        public int CimiratNyomtatasiStatusz
        {
            get;
            set;
        }

        public int CimiratEmailStatusz
        {
            get;
            set;
        }

        public int TertivevenyStatusz
        {
            get;
            set;
        }

        public string Tipus { get; set; }

        public string DijTipus { get; set; }

        public string OrzIdo { get; set; }

        public string KezbHely { get; set; }

        public string KezbIdo { get; set; }

        public string IdoAblak { get; set; }

        /// <summary>
        /// Fixed delivery day as yyyyMMdd text, empty when none.
        /// </summary>
        public string DFixNapiKezb { get; set; }

        /// <summary>
        /// EWC code of the waste carried, if any.
        /// </summary>
        public string Hulladek { get; set; }

        public int EEloj { get; set; }

        public int EErt { get; set; }

        /// <summary>
        /// Id of the leading parcel of the shipment; 0 for parcels priced by the piece.
        /// </summary>
        public long VezerId { get; set; }

        public bool IsSzallitmanyKezelt { get; set; }

        public bool IsFizDijalNoveltUv { get; set; }

        public bool IsExtra { get; set; }

        public bool IsInverz { get; set; }

        public bool IsCsereInverz { get; set; }

        /// <summary>
        /// Handling mode chosen by the rating engine; null in rows written before the column existed.
        /// </summary>
        public int? KezelesiMod { get; set; }

        public int MeretX { get; set; }

        public int MeretY { get; set; }

        public int MeretZ { get; set; }

        public string MeretKategoria { get; set; }

        public string CimiratkepFajlPath
        {
            get;
            set;
        }

        public int Sorszam { get; set; }

        public int? SzallitmanySorszam { get; set; }

        /// <summary>
        /// Held as a double, unlike the decimal fee fields, so arithmetic that mixes it with them
        /// needs an explicit cast.
        /// </summary>
        public double EUtDij { get; set; }

        public double EUtDijSzazalek { get; set; }

        public decimal SzallitasiDij
        {
            get;
            set;
        }

        public string Alapszolgaltatas
        {
            get;
            set;
        }

        public string SzolgValtozat
        {
            get;
            set;
        }

        //ADATBAZISBA nincs!
        public bool isDummySorszam
        {
            get;
            set;
        }

        /// <summary>
        /// The set is built from Szolgaltatasok on first read and cached. Later changes to
        /// Szolgaltatasok are not reflected, and changes to the set are not written back to
        /// Szolgaltatasok. Example: "A,B,A" gives {A, B}.
        /// </summary>
        public HashSet<string> Kulonszolgaltatasok
        {
            get
            {
                // The set is built at most once per instance; every later read skips this block
                // and returns the same object.
                if (_kulonszolgaltatasok == null)
                {
                    _kulonszolgaltatasok = new HashSet<string>();
                    // Without this guard, Split on a null string would throw a
                    // NullReferenceException, and on "" it would add one empty code; with it, the
                    // set is simply left empty, so callers can use Contains or enumerate without a
                    // null check.
                    if (!string.IsNullOrEmpty(Szolgaltatasok))
                    {
                        // Empty pieces are kept: "A,,B" gives {"A", "", "B"}, and a trailing comma
                        // as in "A," adds "" as well.
                        foreach (var kulonszolg in Szolgaltatasok.Split(','))
                        {
                            _kulonszolgaltatasok.Add(kulonszolg);
                        }
                    }
                }
                // The cached instance itself is returned, so a caller that adds or removes codes
                // changes this entity's set directly.
                return _kulonszolgaltatasok;
            }
            set
            {
                // Assigning null clears the cache, so the next read rebuilds the set from the
                // current Szolgaltatasok text.
                _kulonszolgaltatasok = value;
            }
        }

        /// <summary>
        /// Declared virtual so Entity Framework can override it in a lazy-loading proxy when
        /// proxies are in use.
        /// </summary>
        public virtual FeladojegyzekEntity Feladojegyzek
        {
            get;
            set;
        }

        /// <summary>
        /// Virtual for the same reason; there is nothing to load while SzallitmanyId is null, so it
        /// then stays null.
        /// </summary>
        public virtual SzallitmanyEntity Szallitmany
        {
            get;
            set;
        }

        #endregion

        #region ICloneable Members

        /// <summary>
        /// Because the copy's cache field starts null, codes added to or removed from the source's
        /// Kulonszolgaltatasok set without updating Szolgaltatasok are not carried into the clone.
        /// CimzettPartnerKod passes through its setter again, which leaves an already uppercased
        /// value as it is.
        /// </summary>
        public object Clone()
        {
            // Id is copied as well, so the clone has the same key as the source. The Feladojegyzek
            // and Szallitmany links (and SzallitmanyId) are not copied. The cached special-service
            // set is rebuilt lazily from the copied Szolgaltatasok.
            var kuldemeny = new KuldemenyEntity
                                {
                                    Id = Id,
                                    FeladojegyzekId = FeladojegyzekId,
                                    CimzettPartnerKod = CimzettPartnerKod,
                                    CimzettNev = CimzettNev,
                                    Azonosito = Azonosito,
                                    CimadatMegnevezes = CimadatMegnevezes,
                                    CimzettIrsz = CimzettIrsz,
                                    CimzettTelepules = CimzettTelepules,
                                    CimzettKozterulet = CimzettKozterulet,
                                    CimzettKozteruletJelleg = CimzettKozteruletJelleg,
                                    CimzettHazszam = CimzettHazszam,
                                    CimzettEmail = CimzettEmail,
                                    CimzettTelefon = CimzettTelefon,
                                    Ugyfeladat1 = Ugyfeladat1,
                                    Ugyfeladat2 = Ugyfeladat2,
                                    Megjegyzes = Megjegyzes,
                                    Suly = Suly,
                                    AlapDij = AlapDij,
                                    FizDij = FizDij,
                                    KulonDij = KulonDij,
                                    Szolgaltatasok = Szolgaltatasok,
                                    EnyOsszeg = EnyOsszeg,
                                    UvOsszeg = UvOsszeg,
                                    Ragszam = Ragszam,
                                    CimiratNyomtatasiStatusz = CimiratNyomtatasiStatusz,
                                    CimiratEmailStatusz = CimiratEmailStatusz,
                                    TertivevenyStatusz = TertivevenyStatusz,
                                    Tipus = Tipus,
                                    DijTipus = DijTipus,
                                    OrzIdo = OrzIdo,
                                    KezbHely = KezbHely,
                                    KezbIdo = KezbIdo,
                                    IdoAblak = IdoAblak,
                                    DFixNapiKezb = DFixNapiKezb,
                                    Hulladek = Hulladek,
                                    EEloj = EEloj,
                                    EErt = EErt,
                                    VezerId = VezerId,
                                    IsSzallitmanyKezelt = IsSzallitmanyKezelt,
                                    IsFizDijalNoveltUv = IsFizDijalNoveltUv,
                                    IsExtra = IsExtra,
                                    IsInverz = IsInverz,
                                    IsCsereInverz = IsCsereInverz,
                                    KezelesiMod = KezelesiMod,
                                    MeretX = MeretX,
                                    MeretY = MeretY,
                                    MeretZ = MeretZ,
                                    MeretKategoria = MeretKategoria,
                                    CimiratkepFajlPath = CimiratkepFajlPath,
                                    Sorszam = Sorszam,
                                    SzallitmanySorszam = SzallitmanySorszam,
                                    EUtDij = EUtDij,
                                    EUtDijSzazalek = EUtDijSzazalek,
                                    SzallitasiDij = SzallitasiDij,
                                    Alapszolgaltatas = Alapszolgaltatas,
                                    SzolgValtozat = SzolgValtozat,
                                    isDummySorszam = isDummySorszam
                                };

            // Returned as object, as ICloneable requires, so callers cast it back to
            // KuldemenyEntity.
            return kuldemeny;
        }

        #endregion
    }
}
