/*
 * Persisted record of one international item, together with its NemzetkoziKuldemenyVamadatEntity
 * rows and NemzetkoziKuldemenyDokumentumEntity documents. Most members are plain properties.
 * CimzettPartnerKod is stored in upper case, Kulonszolgaltatasok is built on first read from the
 * comma-separated Szolgaltatasok string, and Vamadatok and Dokumentumok are created on demand and
 * refuse null. Clone copies the scalar fields and deep-copies both child collections, pointing
 * each child's Kuldemeny at the new parent. GetCimadatText joins address fields into one
 * semicolon-separated line.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{   
    public class NemzetkoziKuldemenyEntity : ICloneable
    {
        #region Fields

        /// <summary>
        /// Written only through the CimzettPartnerKod setter, so it always holds either null or an
        /// upper-cased string.
        /// </summary>
        private string _cimzettPartnerKod;
        private long _id;
        /// <summary>
        /// Cache for Kulonszolgaltatasok. Null means the set has not yet been built from
        /// Szolgaltatasok.
        /// </summary>
        private HashSet<string> _kulonszolgaltatasok;
        /// <summary>
        /// Backing lists for Vamadatok and Dokumentumok. They stay null until the getters first
        /// run.
        /// </summary>
        private ICollection<NemzetkoziKuldemenyVamadatEntity> _vamadatok;
        private ICollection<NemzetkoziKuldemenyDokumentumEntity> _dokumentumok;

        #endregion

        #region Enums

        /// <summary>
        /// The codes are explicit and not sequential. The member with value 0 is also
        /// default(KuldemenyKategoriak).
        /// </summary>
        public enum KuldemenyKategoriak
        {
            IsmeretlenVagyNemErtelmezett = 0,
            Egyeb = 999,
            Ajandek = 31,
            Dokumentum = 91,
            KereskedelmiMinta = 32,
            Visszaru = 21,
            EladottAru = 11
        }

        /// <summary>
        /// Named values run from 1 to 4, and 0 is the member used for an unknown value.
        /// </summary>
        public enum KezbesithetetlensegRendelkezesek
        {
            IsmeretlenVagyNemErtelmezett = 0,
            KuldjekVisszaAFeladonakXNapUtan = 1,
            KuldjekACimzettnekAzAlabbiCimre = 2,
            AzonnalKuldjekVisszaAFeladonak = 3,
            KezeljekUgyMintAmirolLemondtak = 4
        }

        /// <summary>
        /// Feluleti has the value 0, so it is the default of this enum.
        /// </summary>
        public enum KezbesithetetlensegRendelkezesSzallitasiModok
        {
            Feluleti = 0,
            Legi = 1
        }

        #endregion

        #region Constructors

        public NemzetkoziKuldemenyEntity()
        {
            _id = 0;
        }

        #endregion

        #region Properties

        /// <summary>
        /// The Key attribute marks Id as the primary key. Clone copies it, so a clone shares the
        /// source's key.
        /// </summary>
        [Key]
        public long Id
        {
            get { return _id; }
            set { _id = value; }
        }

        public long FeladojegyzekId
        {
            get;
            set;
        }

        /// <summary>
        /// The setter upper-cases with ToUpper, which follows the current culture. For example,
        /// "ab12" is stored as "AB12". Null is kept as null instead of causing an exception.
        /// </summary>
        public string CimzettPartnerKod
        {
            get
            {
                return _cimzettPartnerKod;
            }
            set
            {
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

        public string CimzettSzervezet
        {
            get;
            set;
        }

        public string CimzettOrszag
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

        public string CimzettCim
        {
            get;
            set;
        }

        public string CimzettFax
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
        
        public int KuldemenyKategoria
        {
            get;
            set;
        }
        
        public string KuldemenyKategoriaMagyarazat
        {
            get;
            set;
        }

        public int KezbesithetetlensegRendelkezes
        {
            get;
            set;
        }

        public string KezbesithetetlensegRendelkezesParameter
        {
            get;
            set;
        }

        public int KezbesithetetlensegRendelkezesSzallitasiMod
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

        public string Szolgaltatasok { get; set; }

        public decimal EnyOsszeg { get; set; }        

        public decimal UvOsszeg { get; set; }

        public string UtanvetelValutanem { get; set; }
        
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

        //ADATBAZISBA nincs!
        public string Tipus { get; set; }

        //ADATBAZISBA nincs!
        public string DijTipus { get; set; }

        //ADATBAZISBA nincs!
        public string KezbHely { get; set; }

        //ADATBAZISBA nincs!
        public string KezbIdo { get; set; }

        //ADATBAZISBA nincs!
        public int EEloj { get; set; }

        //ADATBAZISBA nincs!
        public int EErt { get; set; }

        //ADATBAZISBA nincs!
        public bool IsFizDijalNoveltUv { get; set; }

        //ADATBAZISBA nincs!
        public bool IsExtra { get; set; }

        //ADATBAZISBA nincs!
        public bool IsInverz { get; set; }
        
        //ADATBAZISBA nincs!
        public int MeretX { get; set; }
        
        //ADATBAZISBA nincs!
        public int MeretY { get; set; }
        
        //ADATBAZISBA nincs!
        public int MeretZ { get; set; }
        
        //ADATBAZISBA nincs!
        public string MeretKategoria { get; set; }

        //ADATBAZISBA nincs!
        public string CimiratkepFajlPath
        {
            get;
            set;
        }

        //ADATBAZISBA nincs!
        public int Sorszam { get; set; }

        //ADATBAZISBA nincs!
        public double EUtDij { get; set; }

        //ADATBAZISBA nincs!
        public double EUtDijSzazalek { get; set; }
        
        //NINCS!!
        public string Valutanem { get; set; }
        
        //NINCS!!
        public decimal Vamertek {get; set; }

        //NINCS!!
        public int EMSPrintPakk { get; set; }

        //NINCS!!
        public int Potlapszam { get; set; }

        //NINCS!!
        public string ExportEngedelyszam { get; set; }

        /// <summary>
        /// The getter builds the set only once. On a read with nothing cached, it splits
        /// Szolgaltatasok on commas and adds each part untrimmed, so "A,B,A" gives {"A","B"} and
        /// "A, B" gives {"A"," B"}. Later edits to Szolgaltatasok are not picked up. The setter
        /// replaces the cache without touching Szolgaltatasok, and assigning null makes the next
        /// read parse the string again.
        /// </summary>
        public HashSet<string> Kulonszolgaltatasok
        {
            get
            {
                if (_kulonszolgaltatasok == null)
                {
                    _kulonszolgaltatasok = new HashSet<string>();
                    // A null or empty Szolgaltatasok leaves an empty set rather than a set holding
                    // one empty string.
                    if (!string.IsNullOrEmpty(Szolgaltatasok))
                    {
                        foreach (var kulonszolg in Szolgaltatasok.Split(','))
                        {
                            _kulonszolgaltatasok.Add(kulonszolg);
                        }
                    }
                }
                return _kulonszolgaltatasok;
            }
            set
            {
                _kulonszolgaltatasok = value;
            }
        }
               
        public virtual NemzetkoziFeladojegyzekEntity Feladojegyzek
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

        public decimal SzallitasiDij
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
            
        //NemzetkoziKuldemenyVamadatEntity        
        public ICollection<NemzetkoziKuldemenyVamadatEntity> Vamadatok
        {
            // Never returns null: with nothing assigned, it creates and keeps an empty List on
            // first read.
            get
            {
                if (_vamadatok == null)
                {
                    _vamadatok = new List<NemzetkoziKuldemenyVamadatEntity>();
                }
                return _vamadatok;
            }
            // Throwing on null keeps the getter's non-null guarantee that Clone and other callers
            // rely on.
            set
            {
                if (value == null)
                {
                    throw new Exception("NemzetkoziKuldemenyVamadatEntity Vamadatok attr null-ra nem állítható!");
                }
                else
                    _vamadatok = value;
            }
        }
        
        //NemzetkoziKuldemenyDokumentumEntity
        public ICollection<NemzetkoziKuldemenyDokumentumEntity> Dokumentumok
        {
            // Works like Vamadatok: the getter creates an empty List on first read, and the setter
            // throws on null.
            get
            {
                if (_dokumentumok == null)
                {
                    _dokumentumok = new List<NemzetkoziKuldemenyDokumentumEntity>();
                }
                return _dokumentumok;
            }
            set
            {
                if (value == null)
                {
                    throw new Exception("NemzetkoziKuldemenyVamadatEntity Dokumentumok attr null-ra nem állítható!");
                }
                else
                    _dokumentumok = value;
            }
        }

        #endregion
        
        #region ICloneable Members
        
        /// <summary>
        /// Feladojegyzek is not copied, so the clone has no parent navigation. Kulonszolgaltatasok
        /// is not copied either, so the clone rebuilds it from Szolgaltatasok on first read, and
        /// entries added only to the source's set are not carried over.
        /// </summary>
        public object Clone()
        {
            // CimzettPartnerKod passes through the setter again, and since it is already upper
            // case it comes out unchanged.
            var marsKuldemeny = new NemzetkoziKuldemenyEntity
                                    {
                                        Id = Id,
                                        FeladojegyzekId = FeladojegyzekId,
                                        CimzettPartnerKod = CimzettPartnerKod,
                                        
                                        CimzettNev = CimzettNev,
                                        Azonosito = Azonosito,
                                        CimadatMegnevezes = CimadatMegnevezes,                                        
                                        CimzettIrsz = CimzettIrsz,
                                        CimzettTelepules = CimzettTelepules,
                                        CimzettCim = CimzettCim,
                                        CimzettEmail = CimzettEmail,
                                        CimzettTelefon = CimzettTelefon,
                                        Ugyfeladat1 = Ugyfeladat1,
                                        Ugyfeladat2 = Ugyfeladat2,
                                        Megjegyzes = Megjegyzes,
                                        KuldemenyKategoria = KuldemenyKategoria,
                                        KuldemenyKategoriaMagyarazat = KuldemenyKategoriaMagyarazat,
                                        KezbesithetetlensegRendelkezes = KezbesithetetlensegRendelkezes,
                                        KezbesithetetlensegRendelkezesParameter = KezbesithetetlensegRendelkezesParameter,
                                        KezbesithetetlensegRendelkezesSzallitasiMod = KezbesithetetlensegRendelkezesSzallitasiMod,
                                        Suly = Suly,
                                        AlapDij = AlapDij,
                                        FizDij = FizDij,
                                        Szolgaltatasok = Szolgaltatasok,
                                        EnyOsszeg = EnyOsszeg,
                                        UvOsszeg = UvOsszeg,
                                        UtanvetelValutanem = UtanvetelValutanem,
                                        Ragszam = Ragszam,
                                        CimiratNyomtatasiStatusz = CimiratNyomtatasiStatusz,
                                        CimiratEmailStatusz = CimiratEmailStatusz,
                                        TertivevenyStatusz = TertivevenyStatusz,                                        
                                        Tipus = Tipus,
                                        DijTipus = DijTipus,
                                        KezbHely = KezbHely,
                                        KezbIdo = KezbIdo,
                                        EEloj = EEloj,
                                        EErt = EErt,
                                        IsFizDijalNoveltUv = IsFizDijalNoveltUv,
                                        IsExtra = IsExtra,
                                        IsInverz = IsInverz,
                                        MeretX = MeretX,
                                        MeretY = MeretY,
                                        MeretZ = MeretZ,                                        
                                        MeretKategoria = MeretKategoria,
                                        CimiratkepFajlPath = CimiratkepFajlPath,
                                        Sorszam = Sorszam,
                                        EUtDij = EUtDij,
                                        EUtDijSzazalek = EUtDijSzazalek,
                                        SzallitasiDij=SzallitasiDij,
                                        CimzettSzervezet=CimzettSzervezet,
                                        CimzettOrszag=CimzettOrszag,
                                        CimzettFax=CimzettFax,
                                        Valutanem=Valutanem,
                                        Vamertek=Vamertek,
                                        EMSPrintPakk=EMSPrintPakk,
                                        Potlapszam=Potlapszam,
                                        ExportEngedelyszam=ExportEngedelyszam
                                    };

            // The Vamadatok getter never returns null, so this branch always runs. Reading it also
            // creates an empty list on the source if it had none.
            if (Vamadatok != null)
            {
                // A new list is used so that the clone and the source never share one collection.
                marsKuldemeny.Vamadatok = new List<NemzetkoziKuldemenyVamadatEntity>();
                foreach (var vamadat in this.Vamadatok)
                {
                    var clonedVamadat = (NemzetkoziKuldemenyVamadatEntity)vamadat.Clone();
                    // Each child now points to the new parent. Its copied KuldemenyId still holds
                    // the source's value.
                    clonedVamadat.Kuldemeny = marsKuldemeny;
                    marsKuldemeny.Vamadatok.Add(clonedVamadat);
                }
            }

            // Documents are copied the same way: a fresh list, a Clone of each entry, and
            // Kuldemeny re-pointed at the new parent.
            if (Dokumentumok != null)
            {
                marsKuldemeny.Dokumentumok = new List<NemzetkoziKuldemenyDokumentumEntity>();
                foreach (var dokumentum in this.Dokumentumok)
                {
                    var clonedDokumentum = (NemzetkoziKuldemenyDokumentumEntity)dokumentum.Clone();
                    clonedDokumentum.Kuldemeny = marsKuldemeny;
                    marsKuldemeny.Dokumentumok.Add(clonedDokumentum);
                }
            }

            return marsKuldemeny;
        }

        #endregion
        
        #region Metodusok

        /// <summary>
        /// Joins six fields with ";" in a fixed order, and a null field becomes empty text. For
        /// example, CimzettNev "N", CimzettIrsz "1111", CimzettTelepules "T", CimzettCim "C" with
        /// the other two null gives "N;1111;T;C;;". The result always has five separators.
        /// </summary>
        public string GetCimadatText()
        {
            return String.Format("{0};{1};{2};{3};{4};{5}",
                CimzettNev,
                CimzettIrsz, 
                CimzettTelepules,
                CimzettCim,
                CimadatMegnevezes,
                KezbHely);
        }
                
        #endregion
    }
}
