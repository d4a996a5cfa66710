/*
 * Wraps one stored FeladojegyzekEntity as a bindable object. Each property reads or writes the
 * entity field, and most setters raise PropertyChanged only when the value really changes.
 * Küldemény wrappers are built lazily from the entity and cached in _kuldemenyek. On a full load,
 * items that share a SzallitmanySorszam but differ in address data get fresh numbers above the
 * highest number in use. Persistence runs through a repository taken from a UnitOfWorkLocalDb, and
 * Save, Delete and Lezar end with that unit's Commit. Lezar runs no checks of its own: the closing
 * rules live in IsLezarhato, which reports a broken rule by throwing.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;

using Cimiratkitolto.Model;
using Cimiratkitolto.DataRepository;

using ClsStr1;
using ClsStr1.POB;
using ZallaZa.DralaTo;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Instances are created empty, loaded by Id, or wrapped around an entity and a unit of work
    /// supplied by the caller. The last form is what Clone uses, so several objects can share one
    /// unit of work and one Commit.
    /// </summary>
    public class Feladojegyzek : ICloneable, INotifyPropertyChanged, Cimiratkitolto.Model.IFeladojegyzek
    {
        /// <summary>
        /// Thrown by IsLezarhato with a message key such as JEGYZEK_LEZARAS_HIBA_1 naming which
        /// closing rule failed, rather than readable text.
        /// </summary>
        public class JegyzekZarasException : System.ApplicationException
        {
            public JegyzekZarasException( String message ) : base( message ) { }
        }

        /// <summary>
        /// Replacing the repository does not replace _uow, so Save still commits the unit of work
        /// created or passed in at construction.
        /// </summary>
        public IFeladojegyzekRepository Repository
        {
            get
            {
                return _repo;
            }
            set
            {
                if(_repo != value)
                {
                    _repo = value;
                    OnPropertyChanged( "Repository" );
                }
            }
        }

        private FeladojegyzekEntity _entity;
        /// <summary>
        /// Returns the live entity itself, so changes made through it bypass the setters here and
        /// raise no PropertyChanged.
        /// </summary>
        public FeladojegyzekEntity Entity
        {
            get
            {
                return _entity;
            }
        }

        public Int64 Id
        {
            get
            {
                return _entity.Id;
            }
        }

        /// <summary>
        /// Null until LoadDalvorixJegyzek runs. Reset rebuilds it, but Clone does not copy it.
        /// </summary>
        public clsDALVORIXJegyzek DalvorixJegyzek
        {
            get
            {
                return this._dalvorixJegyzek;
            }
        }

        public System.DateTime Nyitas
        {
            get
            {
                return _entity.Nyitas;
            }
            set
            {
                if(_entity.Nyitas != value)
                {
                    _entity.Nyitas = value;
                    OnPropertyChanged( "Nyitas" );
                }
            }
        }
        
        public FeladojegyzekAllapot Allapot
        {
            get
            {
                // The stored int is cast straight to the enum, so an int outside the defined
                // members comes back as an unnamed enum value instead of failing.
                return (FeladojegyzekAllapot)_entity.Allapot;
            }
            set
            {
                if( _entity.Allapot != (int)value )
                {
                    _entity.Allapot = (int)value;
                    OnPropertyChanged( "Allapot" );
                }
            }
        }

        public System.DateTime? Zaras {
            get
            {
                return _entity.Zaras;
            }
            set
            {
                if( _entity.Zaras != value )
                {
                    _entity.Zaras = value;
                    OnPropertyChanged( "Zaras" );
                }
            }
        }

        public System.DateTime ZarasDt
        {
            get
            {
                // Lezar is what sets Zaras, so before closing this yields DateTime.MinValue.
                return Zaras.HasValue ? Zaras.Value : System.DateTime.MinValue;
            }
        }

        public EfjAllapot EfjStatus {
            get
            {
                return (EfjAllapot)_entity.EfjStatus;
            }
            set
            {
                if( _entity.EfjStatus != (int)value )
                {
                    _entity.EfjStatus = (int)value;
                    OnPropertyChanged( "EfjStatus" );
                }
            }
        }

        public string Nev
        {
            get
            {
                return _entity.Nev;
            }
            set
            {
                if( _entity.Nev != value )
                {
                    _entity.Nev = value;
                    OnPropertyChanged( "Nev" );
                }
            }
        }

        public System.DateTime Feladas
        {
            get
            {
                return _entity.Feladas;
            }
            set
            {
                if( _entity.Feladas != value )
                {
                    _entity.Feladas = value;
                    OnPropertyChanged( "Feladas" );
                }
            }
        }

        public string UvKezMod
        {
            get
            {
                return _entity.UvKezMod;
            }
            set
            {
                if( _entity.UvKezMod != value )
                {
                    _entity.UvKezMod = value;
                    OnPropertyChanged( "UvKezMod" );
                }
            }
        }

        public string FelvevoHelyMegnevezes
        {
            get
            {
                return _entity.FelvevoHelyMegnevezes;
            }
            set
            {
                if( _entity.FelvevoHelyMegnevezes != value )
                {
                    _entity.FelvevoHelyMegnevezes = value;
                    OnPropertyChanged( "FelvevoHelyMegnevezes" );
                }
            }
        }

        public string FeladoNev
        {
            get
            {
                return _entity.FeladoNev;
            }
            set
            {
                if( _entity.FeladoNev != value )
                {
                    _entity.FeladoNev = value;
                    OnPropertyChanged( "FeladoNev" );
                }
            }
        }

        public string FelvevoHelyIrsz
        {
            get
            {
                return _entity.FelvevoHelyIrsz;
            }
            set
            {
                if( _entity.FelvevoHelyIrsz != value )
                {
                    _entity.FelvevoHelyIrsz = value;
                    OnPropertyChanged( "FelvevoHelyIrsz" );
                }
            }
        }

        public string FeladoIranyitoszam
        {
            get
            {
                return _entity.FeladoIranyitoszam;
            }
            set
            {
                if( _entity.FeladoIranyitoszam != value )
                {
                    _entity.FeladoIranyitoszam = value;
                    OnPropertyChanged( "FeladoIranyitoszam" );
                }
            }
        }

        public string FeladoTelepules
        {
            get
            {
                return _entity.FeladoTelepules;
            }
            set
            {
                if( _entity.FeladoTelepules != value )
                {
                    _entity.FeladoTelepules = value;
                    OnPropertyChanged( "FeladoTelepules" );
                }
            }
        }

        public string FeladoKozteruletNev
        {
            get
            {
                return _entity.FeladoKozteruletNev;
            }
            set
            {
                if( _entity.FeladoKozteruletNev != value )
                {
                    _entity.FeladoKozteruletNev = value;
                    OnPropertyChanged( "FeladoKozteruletNev" );
                }
            }
        }

        public string FeladoJelleg
        {
            get
            {
                return _entity.FeladoJelleg;
            }
            set
            {
                if( _entity.FeladoJelleg != value )
                {
                    _entity.FeladoJelleg = value;
                    OnPropertyChanged( "FeladoJelleg" );
                }
            }
        }

        public string FeladoHazszam
        {
            get
            {
                return _entity.FeladoHazszam;
            }
            set
            {
                if(_entity.FeladoHazszam != value)
                {
                    _entity.FeladoHazszam = value;
                    OnPropertyChanged( "FeladoHazszam" );
                }
            }
        }

        public string FeladoTelefonszam
        {
            get
            {
                return _entity.FeladoTelefonszam;
            }
            set
            {
                if( _entity.FeladoTelefonszam != value )
                {
                    _entity.FeladoTelefonszam = value;
                    OnPropertyChanged( "FeladoTelefonszam" );
                }
            }
        }
        
        public string FeladoEmail
        {
            get
            {
                return _entity.FeladoEmail;
            }
            set
            {
                if( _entity.FeladoEmail != value )
                {
                    _entity.FeladoEmail = value;
                    OnPropertyChanged("FeladoEmail");
                }
            }
        }

        public string Szamlaszam
        {
            get
            {
                return _entity.Szamlaszam;
            }
            set
            {
                if( _entity.Szamlaszam != value )
                {
                    _entity.Szamlaszam = value;
                    OnPropertyChanged( "Szamlaszam" );
                }
            }
        }

        public bool IsLehivasos
        {
            get { return _entity.IsLehivasos; }
            set
            {
                if( _entity.IsLehivasos != value )
                {
                    _entity.IsLehivasos = value;
                    OnPropertyChanged( "IsLehivasos" );
                }
            }
        }

        /// <summary>
        /// Cached wrapper for the agreement. It is filled lazily by the getter, set directly by the
        /// setter, and kept across Reset.
        /// </summary>
        private Megallapodas _megallapodas;
        public virtual Megallapodas Megallapodas
        {
            get
            {
                // Built once and then cached. If the entity's Megallapodas navigation is not
                // loaded yet, the repository loads it onto the entity first. The wrapper is then
                // made with a null second argument, whereas ListAktivMegallapodasok passes a date
                // there.
                if( _megallapodas == null )
                {
                    if( _entity.Megallapodas == null )
                    {
                        _repo.LoadMegallapodas( _entity );
                    }

                    _megallapodas = new Megallapodas( _entity.Megallapodas, null );
                }
                return _megallapodas;
            }
            set
            {
                _megallapodas = value;
                // Setting a wrapper also adopts its Repo as this object's repository and keeps the
                // entity's navigation and MegallapodasId in step. Setting null clears both, and
                // MegallapodasId becomes 0.
                if( value != null )
                {
                    _repo = value.Repo;                   
                    _entity.Megallapodas = value.GetEntity();
                    _entity.MegallapodasId = value.Id;
                    OnPropertyChanged("Megallapodas");
                }
                else
                {
                    _entity.Megallapodas = null;
                    _entity.MegallapodasId =  0;
                    OnPropertyChanged( "Megallapodas" );
                }
            }
        }

        public bool DijszamitasChkBox
        {
            get
            {
                // True when the stored flag is null, empty or "0". Any other stored text gives
                // false, so this is the inverse of a "1" in Dijszamitas.
                if( string.IsNullOrEmpty( _entity.Dijszamitas ) )
                {
                    return true;
                }
                else if( _entity.Dijszamitas == "0" )
                {
                    return true;
                }
                return false;
            }
        }
        public String Dijszamitas
        {
            get
            {
                // An empty stored field reads as "0", matching what the setter would store for it.
                return string.IsNullOrEmpty( _entity.Dijszamitas ) ? "0" : _entity.Dijszamitas;
            }
            set
            {
                // Normalises input to two values. Null, empty and "0" store "0", and anything
                // else, such as "2", stores "1". Unlike the other setters, this one raises no
                // PropertyChanged.
                if( string.IsNullOrEmpty( value ) )
                {
                    _entity.Dijszamitas = "0";
                }
                else if( value == "0" )
                {
                    _entity.Dijszamitas = "0";
                }
                else
                {
                    _entity.Dijszamitas = "1";
                }
            }
        }

        /// <summary>
        /// Cache of wrappers, where null means not built yet. The Kuldemenyek getter,
        /// LoadKuldemenyek and RefreshKuldemenyek fill it, and Reset clears it.
        /// </summary>
        private ObservableCollection<Kuldemeny> _kuldemenyek;
        private clsDALVORIXJegyzek _dalvorixJegyzek;
        private IFeladojegyzekRepository _repo;
        /// <summary>
        /// Shared with any clone and with any object built from the same pUow, so a Commit through
        /// one of them commits for all of them.
        /// </summary>
        private UnitOfWorkLocalDb _uow;

        /// <summary>
        /// Starts a new, unsaved list. Id 0 marks it as new, both for Save and for the lazy
        /// Kuldemenyek load, and the fee flag starts at "0".
        /// </summary>
        public Feladojegyzek()
        {
            _uow                 = new UnitOfWorkLocalDb();
            _repo                = _uow.JegyzekRepo;
            _entity              = new FeladojegyzekEntity();
            _entity.Id           = 0;

            BeallitasokManager beallitasokManager = new BeallitasokManager();
            beallitasokManager.GetAlapbeallitasok();

            _entity.Dijszamitas     = "0";

            _kuldemenyek = null;
        }

        /// <summary>
        /// Loads the entity by Id and builds the wrappers at once, so numbering clashes are
        /// resolved right after loading. If the repository gives no entity, LoadKuldemenyek does
        /// nothing and the cache stays null.
        /// </summary>
        public Feladojegyzek( long JegyzekId )
        {
            _uow       = new UnitOfWorkLocalDb();
            _repo      = _uow.JegyzekRepo;
            _entity    = _repo.Get( JegyzekId );

            LoadKuldemenyek();
        }

        /// <summary>
        /// Wraps an existing entity in the caller's unit of work. Wrappers are not built here but
        /// on the first Kuldemenyek read.
        /// </summary>
        public Feladojegyzek( FeladojegyzekEntity pEntity, UnitOfWorkLocalDb pUow )
        {
            // Either argument being null fails with ArgumentNullException, which carries no
            // parameter name.
            if( pEntity == null || pUow == null )
                throw new ArgumentNullException();

            _uow    = pUow;
            _repo   = _uow.JegyzekRepo;
            _entity = pEntity;
        }

        public int KuldemenyekSzama40KgAlatt
        {
            get
            {
                // These three counts read only the cache: before Kuldemenyek or LoadKuldemenyek
                // has run, they give 0 instead of loading. Inverse items are left out of all
                // three, and items with KezbHely "RA" are counted only by
                // RaklaposKuldemenyekSzama.
                if( _kuldemenyek == null )
                    return 0;

                // A Tomeg of exactly 40000 falls into this count, while 40001 goes to
                // KuldemenyekSzama40KgFelett.
                return _kuldemenyek.Count( k => !k.IsInverz && k.Tomeg <= 40000 && k.KezbHely != "RA" );
            }
        }

        public int KuldemenyekSzama40KgFelett
        {
            get
            {
                if( _kuldemenyek == null )
                    return 0;

                return _kuldemenyek.Count( k => !k.IsInverz && k.Tomeg > 40000 && k.KezbHely != "RA" );
            }
        }

        public int RaklaposKuldemenyekSzama
        {
            get
            {
                if( _kuldemenyek == null )
                    return 0;

                return _kuldemenyek.Count( k => !k.IsInverz && k.KezbHely == "RA" );
            }
        }

        public ObservableCollection<Kuldemeny> Kuldemenyek
        {
            get
            {
                if( _kuldemenyek == null )
                {
                    #region Ellenorzések
                    // When the entity has no items, a new list (Id 0) gets an empty collection. A
                    // stored list goes through LoadKuldemenyek, which also renumbers clashing
                    // SzallitmanySorszam values.
                    if( Entity.Kuldemenyek == null || Entity.Kuldemenyek.Count == 0 )
                    {
                        if( _entity.Id == 0 )
                        {
                            _kuldemenyek = new ObservableCollection<Kuldemeny>();
                        }
                        else
                        {
                            LoadKuldemenyek();
                        }
                    }
                    else
                    {
                        // Items already on the entity are wrapped as they are. Because the cache
                        // is still null here, FindOrCreateKuldemeny makes a new wrapper for each
                        // one, and no renumbering runs on this path.
                        _kuldemenyek = new ObservableCollection<Kuldemeny>( _entity.Kuldemenyek.Select( k => FindOrCreateKuldemeny( k ) ) );
                    }
                    #endregion //Ellenorzések
                }
                return _kuldemenyek;
            }
        }

        public int KuldemenyekSzama
        {
            get
            {
                // Stored total, refreshed from the wrappers by UpdateKuldemenyDarabSzamok during
                // Save. Setting it directly raises no PropertyChanged.
                return _entity.KuldemenyekSzama;
            }
            set
            {
                _entity.KuldemenyekSzama = value;
            }
        }

        public int InverzKuldemenyekSzama
        {
            get
            {
                return _entity.InverzKuldemenyekSzama;
            }
            set
            {
                _entity.InverzKuldemenyekSzama = value;
            }
        }

        public FeladojegyzekTipus Tipus
        {
            get
            {
                // Lehivasos takes precedence over Postaszolgalati: a list with both reports
                // Lehivasos. Reading Megallapodas below may load it from the repository.
                if( IsLehivasos )
                    return FeladojegyzekTipus.Lehivasos;

                if( Megallapodas.Postaszolgalati == true )
                    return FeladojegyzekTipus.Postaszolgalati;
                
                return FeladojegyzekTipus.Normal;
            }
        }

        public DateTime? UtolsoEfjGeneralas
        {
            get { return _entity.UtolsoEfjGeneralas; }
            set { _entity.UtolsoEfjGeneralas = value; }
        }

        public string FeladoTeljeKozelebbiCim
        {
            get
            {
                // The parts are joined by single spaces, and a null part becomes empty text. For
                // example, street "A", no Jelleg and house number "5" give "A  5", with a double
                // space.
                return $"{FeladoKozteruletNev} {FeladoJelleg} {FeladoHazszam}";
            }
        }

        public string FeladoTeljesCime
        {
            get
            {
                return $"{FeladoIranyitoszam} {FeladoTelepules} {FeladoKozteruletNev} {FeladoJelleg} {FeladoHazszam}";
            }
        }

        public bool IsLezart
        {
            get
            {
                return this.Allapot == FeladojegyzekAllapot.Lezart;
            }
        }

        // A feladás dátuma nem módosítható, ha van a jegyzéken K_FNK különszolgáltatású
        // küldemény, vagy ha a jegyzék le lett zárva.
        public bool FeladasDatumNemModosithato
        {
            get
            {
                // Reading Kuldemenyek here can load the items from the repository. Either
                // condition alone is enough to lock the date.
                if( this.Kuldemenyek.Count( k => k.Kulonszolgaltatasok.Contains( "K_FNK" ) ) > 0 || this.Allapot == FeladojegyzekAllapot.Lezart )
                {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// Builds the wrapper cache and then makes SzallitmanySorszam unique per address. Nothing
        /// happens when there is no entity.
        /// </summary>
        public void LoadKuldemenyek()
        {
            if( _entity != null )
            {
                // A list with Id 0 has nothing stored, so it starts empty and the renumbering
                // below has nothing to do.
                if( _entity.Id == 0 )
                {
                    _kuldemenyek = new ObservableCollection<Kuldemeny>();
                }
                else
                {
                    // The repository fills _entity.Kuldemenyek first, and the wrappers are then
                    // built from that collection.
                    _repo.LoadKuldemenyek( _entity );
                    _kuldemenyek = new ObservableCollection<Kuldemeny>( _entity.Kuldemenyek.Select( k => Kuldemeny.GetUjKuldemeny( this, k ) ) );
                }

                // Az azonos szállítmány sorszámú, de eltérő címadatú küldemények új sorszámot kapnak.
                Dictionary<int, Kuldemeny> igenyeltSorszamok                = new Dictionary<int, Kuldemeny>();
                Dictionary<Kuldemeny, List<Kuldemeny>> azonosSorszamuKulds  = new Dictionary<Kuldemeny, List<Kuldemeny>>();

                // Only items whose number is above 0 take part; null and 0 are skipped. The first
                // item seen with a given number claims it. A later item with the same number keeps
                // it when its address data equals the claimant's. Otherwise it joins the group
                // whose first member has equal address data, or starts a new group. Groups are
                // matched by address alone, so items from different original numbers but with
                // equal addresses share one group.
                foreach( var kuld in _kuldemenyek.Where( w => (w.SzallitmanySorszam??0) > 0 ) )
                {
                    if( igenyeltSorszamok.ContainsKey( kuld.SzallitmanySorszam.Value ) )
                    {
                        if( !KuldemenyAreEquals( igenyeltSorszamok[kuld.SzallitmanySorszam.Value], kuld ) )
                        {
                            if( azonosSorszamuKulds.Any( a => KuldemenyAreEquals( a.Key, kuld ) ) )
                            {
                                var kulds = azonosSorszamuKulds.First( f => KuldemenyAreEquals( f.Key, kuld ) );
                                kulds.Value.Add( kuld );
                            }
                            else
                            {
                                azonosSorszamuKulds[kuld] = new List<Kuldemeny> { kuld };
                            }
                        }
                    }
                    else
                    {
                        igenyeltSorszamok.Add( kuld.SzallitmanySorszam.Value, kuld );
                    }
                }

                Int32 hanyadik = 1;
                // New numbers start just above the highest claimed number. Example: items numbered
                // 3 (address A), 3 (B), 5 (C), 3 (B again) and 5 (D). A and C claim 3 and 5, the
                // two B items form one group and D forms another, and start is 5. Both B items
                // then get 6 and D gets 7, following the order in which the dictionary enumerates
                // the groups.
                Int32 start    = igenyeltSorszamok.Count > 0 ? igenyeltSorszamok.Max( s => s.Key ) : 0;

                foreach( var a in azonosSorszamuKulds )
                {
                    foreach( var kuld in a.Value )
                    {
                        kuld.SzallitmanySorszam = (start + hanyadik);
                    }
                    hanyadik += 1;
                }
            }
        }

        /// <summary>
        /// Two items count as equal when the clsSzallitmanyCimadat objects built from their
        /// entities are Equals. Which fields that compares is decided by that class.
        /// </summary>
        public bool KuldemenyAreEquals(Kuldemeny objA, Kuldemeny objB )
        {
            var objC = new clsSzallitmanyCimadat( objA.GetEntity() );
            var objD = new clsSzallitmanyCimadat( objB.GetEntity() );

            return objC.Equals(objD);
        }

        public void Reset()
        {
            // Starts a new unit of work and repository and reads the entity again by Id, so later
            // Save and Delete calls commit through the new unit.
            _uow             = new UnitOfWorkLocalDb();
            _repo            = _uow.JegyzekRepo;

            // The agreement and Szallitmanyok navigations are kept aside because the reload
            // replaces _entity. They are put back only when the reload returns nothing, on a new
            // entity with Id 0.
            MegallapodasEntity   rememberM = this._entity.Megallapodas;
            ICollection<SzallitmanyEntity>   rememberS = this._entity.Szallitmanyok;
            
            _entity          = _repo.Get(_entity.Id);

            if( this._entity == null )
            {
                _entity = new FeladojegyzekEntity();
                _entity.Megallapodas  = rememberM;
                _entity.Szallitmanyok = rememberS;
                _entity.Id            = 0;
            }
            // Clearing the cache makes the next Kuldemenyek read rebuild the wrappers from the
            // reloaded entity. The cached _megallapodas wrapper is kept, so LoadDalvorixJegyzek
            // reads agreement data from it.
            _kuldemenyek = null;
            LoadDalvorixJegyzek();
        }

        public void RefreshKuldemenyek()
        {
            // Rewraps every entity item with new wrappers, without the renumbering that
            // LoadKuldemenyek does. _entity.Kuldemenyek must not be null, or Select throws
            // ArgumentNullException.
            _kuldemenyek = new ObservableCollection<Kuldemeny>( _entity.Kuldemenyek.Select( k => Kuldemeny.GetUjKuldemeny( this, k ) ) );
        }

        public Kuldemeny FindOrCreateKuldemeny( KuldemenyEntity pEntity )
        {
            Kuldemeny kuldemeny = null;
            if( pEntity != null && _kuldemenyek != null )
            {
                // Reuses a cached wrapper whose entity Equals pEntity, so repeated calls for one
                // entity give one wrapper while the cache exists.
                kuldemeny = _kuldemenyek.FirstOrDefault( k => k.GetEntity().Equals( pEntity ) );
            }

            // With no cache, no match or a null pEntity, a new wrapper is made, and it is not
            // added to the cache here.
            if( kuldemeny == null )
            {
                kuldemeny = Kuldemeny.GetUjKuldemeny( this, pEntity );
            }

            return kuldemeny;
        }

        public void Save()
        {
            // Counts are refreshed first so the stored totals match the wrappers. A list with Id 0
            // is then added to the repository, and in every case the whole unit of work is
            // committed.
            UpdateKuldemenyDarabSzamok();

            if( _entity.Id == 0 )
            {
                _repo.AddJegyzek( _entity );
            }
            _uow.Commit();
        }

        public void UpdateKuldemenyDarabSzamok()
        {
            // Skipped while the entity has no item collection. Reading Kuldemenyek can build the
            // cache, and the totals come from the wrappers: 5 wrappers with 2 inverse store 5 and
            // 2.
            if( this._entity.Kuldemenyek != null )
            {
                _entity.KuldemenyekSzama = this.Kuldemenyek.Count;
                _entity.InverzKuldemenyekSzama = this.Kuldemenyek.Count( k => k.IsInverz );
            }
        }

        /// <summary>
        /// Deletion goes through the manifest logic object, which LoadDalvorixJegyzek must have created
        /// first. An empty list or null does nothing and commits nothing.
        /// </summary>
        public void Delete( IList<Kuldemeny> pKuldemenyek )
        {
            if( pKuldemenyek != null && pKuldemenyek.Count > 0 )
            {
                // Only the entities are passed on. The deleted items are not removed from
                // _kuldemenyek here.
                this.DalvorixJegyzek.KuldemenyekTorlese( pKuldemenyek.Select( k => k.GetEntity() ).ToList() );
               _uow.Commit();
            }
        }

        public IEnumerable<string> GetAzonositokKulonSzolgAlapjan( string kulonszolg )
        {
            // Lazy iterator, so nothing runs until the result is enumerated, and enumeration may
            // load the items. Yields the Azonosito of each item whose Kulonszolgaltatasok contains
            // the given code, in list order.
            foreach( Kuldemeny km in Kuldemenyek )
            {
                if( km.Kulonszolgaltatasok.Contains( kulonszolg ) )
                    yield return km.GetEntity().Azonosito;
            }

            yield break;
        }

        public Boolean IsLezarhato()
        {
            // Checks the closing rules in a fixed order and throws at the first one broken, so it
            // returns true or throws, but never returns false. The settings manager is disposed
            // when the check ends.
            using( BeallitasokManager beallitasok = new BeallitasokManager() )
            {
                // This setting decides whether the K_TEV rule below applies at all.
                Boolean isTertivevenyNyomtatasa = beallitasok.GetAlapbeallitasok().TertivevenyNyomtatasa;

                // An empty or missing item list fails with the first key before any status is
                // looked at.
                if( Kuldemenyek != null && Kuldemenyek.Count > 0 )
                {
                    // An item whose CimiratStatusz is still NincsNyomtatva or UjraNyomtatando
                    // fails the second rule, unless its EmailStatusz is something other than
                    // Nincs.
                    if( !Kuldemenyek.Any( k => (k.CimiratStatusz == Kuldemeny.CimiratNyomtatasiStatus.NincsNyomtatva || k.CimiratStatusz == Kuldemeny.CimiratNyomtatasiStatus.UjraNyomtatando) && k.EmailStatusz == Kuldemeny.CimiratEmailStatus.Nincs ))
                    {
                        // With the setting off, this rule passes at once. With it on, any K_TEV
                        // item whose TertivevenyStatusz is NincsNyomtatva or UjraNyomtatando fails
                        // with the third key.
                        if( !Kuldemenyek.Any( k => k.Kulonszolgaltatasok.Contains( "K_TEV" ) && (k.TertivevenyStatusz == Kuldemeny.TertivevenyNyomtatasiStatus.NincsNyomtatva || k.TertivevenyStatusz == Kuldemeny.TertivevenyNyomtatasiStatus.UjraNyomtatando )) || !isTertivevenyNyomtatasa )
                        {
                            return true;
                        }
                        else
                        {
                            throw new JegyzekZarasException( "JEGYZEK_LEZARAS_HIBA_3" );
                        }
                    }
                    else
                    {
                        throw new JegyzekZarasException( "JEGYZEK_LEZARAS_HIBA_2" );
                    }
                }
                else
                {
                    throw new JegyzekZarasException( "JEGYZEK_LEZARAS_HIBA_1" );
                }
            }
        }

        public void Lezar()
        {
            // State and closing time are set before the Szallitmanyok are removed through the
            // repository, and Save then writes all of it with a single Commit.
            this.Allapot = FeladojegyzekAllapot.Lezart;
            this.Zaras   = System.DateTime.Now;
            _repo.DeleteSzallitmanyokFromJegyzek( _entity, _entity.Szallitmanyok );
            Save();
        }

        public void LoadDalvorixJegyzek()
        {
            // Reference lists come from a separate UnitOfWorkGlobalDb, while prices, parameters
            // and tax keys come from the Megallapodas wrapper.
            IAlapAdatRepository alapRepo = new UnitOfWorkGlobalDb().Alapadatok;

            //
            // Ha a megállapodás alapján az inverz nem vehető igénybe, a K_INV szolgáltatási
            // feltételek kimaradnak.
            //
            var szolgFeltCollection = this.Megallapodas.IsInverzIgenybeveheto ? _megallapodas.SzolgFelt.ToList() : _megallapodas.SzolgFelt.Where( s => s.sSzolg != "K_INV" ).ToList();

            // The line above reads this.Megallapodas before touching _megallapodas, so the lazy
            // getter has filled the field before it is used directly here and for listAFAKulcs and
            // IsKulfoldiAdoalany.
            clsInitData initData = new clsInitData()
            {
                listAlapszolgDij       = this.Megallapodas.AlapszolgDijak.ToList(),
                listBOFelsorolasok     = alapRepo.ListsclsBOFelsorolasok(),
                listIranyitoszam       = alapRepo.ListIrszam().Cast<IrszamEntity>().GroupBy(i => i.Irsz ).Select(grps =>
                {
                    // One entry per postcode. The Telepules values sharing an Irsz are joined with
                    // "|": two rows with X and Y give "X|Y", and a single row keeps its name
                    // unchanged. sSoronKKezb comes from the first row's Szolg, and all other
                    // fields are empty or false.
                    return new sclsIranyitoszam()
                    {
                        bHazKezb          = false,
                        sCsomKezbPh       = string.Empty,
                        sEKPAdatrPh       = string.Empty,
                        sEKPCelPh         = string.Empty,
                        sEMSKezbPh        = string.Empty,
                        sExpCsomKezbPh    = string.Empty,
                        sExpLevKezbPh     = string.Empty,
                        sFaxKezbPh        = string.Empty,
                        sHelyseg          = grps.Aggregate( ( agr, cur ) => new IrszamEntity() {  Telepules = $"{agr.Telepules}|{cur.Telepules}" } ).Telepules,
                        sIrsz             = grps.Key,
                        sJelleg           = string.Empty,
                        sKezbPh           = string.Empty,
                        sRovCelPh         = string.Empty,
                        sSoronKKezb       = grps.First().Szolg,
                        sTaviratKezbPh    = string.Empty,
                        sUtalvanyKezbPh   = string.Empty
                    };
                }).ToList<sclsIranyitoszam>(),
                listKorzetszam         = alapRepo.ListKorzetSzam(),
                listKulonSzolg         = alapRepo.ListsclsKulonSzolg(),
                listKulonszolgDij      = this.Megallapodas.KulonszolgDijak.ToList(),
                listSzorzosDij         = this.Megallapodas.SzorzosDijak.ToList(),
                listLepcsosDij         = this.Megallapodas.LepcsosDijak.ToList(),
                listPostaiTermek       = alapRepo.ListsclsPostaiTermek(),
                listSzolgaltatas       = alapRepo.ListsclsSzolgaltatas(),
                listSzolgFelt          = szolgFeltCollection,
                listSzolgParam         = this.Megallapodas.SzolgParams.ToList(),
                listSzolgValtozat      = alapRepo.ListsclsSzolgValtozat(),
                listTipusXSzolg        = alapRepo.ListsclsTipusXSzolg(),
                listIdoablak           = alapRepo.ListsclsIdoablakok(),
                listHulladek           = alapRepo.ListsclsHulladekok(),
                sPHDijTipus            = "PH",
                listAFAKulcs           = _megallapodas.AFAKulcsok.ToList(),
                IsKulfoldiAdoalany     = _megallapodas.IsKulfoldiAdoalany,
            };

            BeallitasokManager beallitasokManager = new BeallitasokManager();
            // Any non-empty text returned by Initialize is thrown as ApplicationException. The
            // clsDALVORIXJegyzek is therefore created only when Initialize returns null or empty.
            string strResults = clsPBFGlobal.Initialize( true, initData, beallitasokManager.GetMeretBeallitasok() );
            if( !string.IsNullOrEmpty( strResults ) )
                throw new ApplicationException( strResults );

            // Receives the live entity and the current repository. The previous instance, if any,
            // is replaced.
            _dalvorixJegyzek = new clsDALVORIXJegyzek( this.Entity, this.Repository );
        }
        

        public string GetEfjFolder()
        {
            // Builds the current user's EfjKonyvtarPath, a backslash, and the UtolsoEfjGeneralas
            // time in the yyyy.MM.dd. HH.mm.ss format. Without a stored generation time, the
            // result is null.
            if( _entity.UtolsoEfjGeneralas != null )
                return $"{FelhasznaloEntity.AktualisFelhasznalo.EfjKonyvtarPath}\\{_entity.UtolsoEfjGeneralas.Value.ToString( "yyyy.MM.dd. HH.mm.ss" )}";

            return null;
        }

        public List<string> GetFilesFromEfjFolder()
        {
            List<string> files = new List<string>();

            try
            {
                // A null folder makes the DirectoryInfo constructor throw. That exception, like
                // any IO error, is swallowed by the empty catch, so the caller gets an empty list
                // instead.
                var dir = new DirectoryInfo( this.GetEfjFolder() );
                if( Directory.Exists( dir.FullName ) )
                {
                    // Only files directly in the folder are listed, each as a full path.
                    files.AddRange( dir.GetFiles()
                                       .Select( fi => fi.FullName ) );
                }
            }
            catch { }

            return files;
        }

        public IList<Megallapodas> ListAktivMegallapodasok(DateTime pDate)
        {
            // Each agreement gets the given date and this repository. Assigning one to
            // Megallapodas therefore leaves the repository unchanged.
            IList<Megallapodas> result = _repo.ListAktivMegallapodasok(pDate) .Select(m => new Megallapodas(m, pDate )
            {
                Repo = this._repo
            }).ToList();
            return result;
        }

        //
        // Ha nem azonos a megállapodás, az ügyfélkezelési mód vagy
        // a feladói adatok, akkor a jegyzékek nem vonhatók össze.
        public bool Osszevonhato( Feladojegyzek masik )
        {
            // Reading Megallapodas on either list may load it from the repository. The string
            // checks below use ordinal, case-sensitive equality, so null and empty text count as
            // different.
            if( this.Megallapodas.Id != masik.Megallapodas.Id )
                return false;

            if( this.UvKezMod != masik.UvKezMod )
                return false;

            if( this.FeladoEmail != masik.FeladoEmail )
                return false;

            if( this.FeladoHazszam != masik.FeladoHazszam )
                return false;

            if( this.FeladoIranyitoszam != masik.FeladoIranyitoszam )
                return false;

            if( this.FeladoJelleg != masik.FeladoJelleg )
                return false;

            if( this.FeladoKozteruletNev != masik.FeladoKozteruletNev )
                return false;

            if( this.FeladoNev != masik.FeladoNev )
                return false;

            if( this.FeladoTelefonszam != masik.FeladoTelefonszam )
                return false;

            if( this.FeladoTelepules != masik.FeladoTelepules )
                return false;

            if( this.FeladoTeljeKozelebbiCim != masik.FeladoTeljeKozelebbiCim )
                return false;

            return true;
        }

        public void SetPartner( Partner partner )
        {
            // Writes through the property setters, so each changed field raises PropertyChanged.
            this.FeladoTelepules    = partner.KivalasztottCim.Telepules;
            this.FeladoIranyitoszam = partner.KivalasztottCim.Irsz;
            this.FeladoNev          = partner.Nev;

            this.FeladoKozteruletNev = partner.KivalasztottCim.KozteruletNev;
            this.FeladoJelleg        = partner.KivalasztottCim.Jelleg;
            this.FeladoHazszam       = partner.KivalasztottCim.Hazszam;
            this.FeladoEmail         = partner.Email;
            PartnerEllenorzes.FormazottTelefonszam formazottTelefonszam = PartnerEllenorzes.TelefonszamFormazas( partner.Telefonszam );
            // A phone number that fails validation is stored as an empty string. A valid one is
            // stored in its formatted form.
            this.FeladoTelefonszam   = formazottTelefonszam.isValid ? formazottTelefonszam.BRITEVIAFormatumErtek : String.Empty;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged( string propertyName )
        {
            if( PropertyChanged != null )
                PropertyChanged( this, new PropertyChangedEventArgs( propertyName ) );
        }

        public object Clone()
        {
            // Shallow copy. The clone shares the entity, unit of work, repository, wrapper
            // collection and agreement wrapper, so edits through either object show in both, and
            // Save on either commits the same unit. The clsDALVORIXJegyzek and the PropertyChanged
            // subscribers are not carried over.
            Feladojegyzek result = new Feladojegyzek( this._entity, this._uow );
            result._repo         = this._repo;
            result._kuldemenyek  = this._kuldemenyek;
            result._megallapodas = this._megallapodas;
            return result;
        }
    }
}
