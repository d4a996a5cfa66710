/*
 * Wraps a persisted international posting-list entity as a bindable object that raises
 * PropertyChanged and manages the list's shipments, agreement and saving. Scalar properties read
 * and write straight through to _entity. The shipment wrappers and the agreement wrapper are built
 * lazily from the entity, and the repository is loaded when the entity lacks them. Every instance
 * holds a unit of work, and Save, Delete and Reset commit or replace it. Closing is meant to run
 * IsLezarhato first and then Lezar, and removing shipments needs LoadDalvorixJegyzek to have built
 * the global calculation data and the clsNemzetkoziJegyzek object.
 */
namespace Cimiratkitolto.Logic
{
    using ClsStr1;
    using ClsStr1.POB;
    using Cimiratkitolto.DataRepository;
    using Cimiratkitolto.Model;
    using ZallaZa.DralaTo;
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.IO;
    using System.Linq;

    public class NemzetkoziFeladojegyzek : ICloneable, INotifyPropertyChanged, IFeladojegyzek
    {
        /// <summary>
        /// Backing store for nearly every property, and the object handed to the repository and the
        /// unit of work; an Id of 0 marks a list not yet stored.
        /// </summary>
        private NemzetkoziFeladojegyzekEntity _entity;
        /// <summary>
        /// Lazily built wrappers around _entity.Kuldemenyek. While it is null, the count properties
        /// report 0 and the Kuldemenyek getter builds it on first access.
        /// </summary>
        private ObservableCollection<NemzetkoziKuldemeny> _kuldemenyek;

        /// <summary>
        /// Cached wrapper for the agreement, filled on first read of Megallapodas or by its setter.
        /// </summary>
        private NemzetkoziMegallapodas _megallapodas;
        /// <summary>
        /// Set only by LoadDalvorixJegyzek; until then NemzetkoziJegyzek is null and Delete removes
        /// nothing.
        /// </summary>
        private clsNemzetkoziJegyzek _nemzetkoziJegyzek;

        private INemzetkoziFeladojegyzekRepository _repo;
        /// <summary>
        /// Unit of work that owns _repo; Save and Delete commit through it, and Reset replaces it.
        /// </summary>
        private UnitOfWorkLocalDb _uow;

        /// <summary>
        /// Raises PropertyChanged only when a different reference is assigned.
        /// </summary>
        public INemzetkoziFeladojegyzekRepository Repository
        {
            get { return _repo; }
            set
            {
                if (_repo != value)
                {
                    _repo = value;
                    OnPropertyChanged("Repository");
                }
            }
        }

        /// <summary>
        /// An Id of 0 means the entity has not been added to the repository yet; Save,
        /// LoadKuldemenyek and the Kuldemenyek getter branch on it.
        /// </summary>
        public long Id
        {
            get
            {
                return _entity.Id;
            }
        }

        public clsNemzetkoziJegyzek NemzetkoziJegyzek
        {
            get { return _nemzetkoziJegyzek; }
        }

        /// <summary>
        /// Like the other entity-backed properties below, the setter writes through to _entity and
        /// raises PropertyChanged only when the value actually differs, so assigning the same value
        /// again notifies no one.
        /// </summary>
        public DateTime Nyitas
        {
            get { return _entity.Nyitas; }
            set
            {
                if (_entity.Nyitas != value)
                {
                    _entity.Nyitas = value;
                    OnPropertyChanged("Nyitas");
                }
            }
        }

        /// <summary>
        /// Stored as an int on the entity and cast both ways, so any int in the store is returned
        /// as an enum value even if no member is named for it.
        /// </summary>
        public FeladojegyzekAllapot Allapot
        {
            get { return (FeladojegyzekAllapot)_entity.Allapot; }
            set
            {
                if (_entity.Allapot != (int)value)
                {
                    _entity.Allapot = (int)value;
                    OnPropertyChanged("Allapot");
                }
            }
        }

        public DateTime? Zaras
        {
            get { return _entity.Zaras; }
            set
            {
                if (_entity.Zaras != value)
                {
                    _entity.Zaras = value;
                    OnPropertyChanged("Zaras");
                }
            }
        }

        /// <summary>
        /// Non-nullable view of Zaras for sorting or display: a list with no closing time yields
        /// DateTime.MinValue.
        /// </summary>
        public DateTime ZarasDt
        {
            get
            {
                if (!this.Zaras.HasValue)
                {
                    return DateTime.MinValue;
                }
                return (DateTime)this.Zaras;
            }
        }

        /// <summary>
        /// Stored as an int on the entity, like Allapot.
        /// </summary>
        public EfjAllapot EfjStatus
        {
            get { return (EfjAllapot)_entity.EfjStatus; }
            set
            {
                if (_entity.EfjStatus != (int)value)
                {
                    _entity.EfjStatus = (int)value;
                    OnPropertyChanged("EfjStatus");
                }
            }
        }

        public string Nev
        {
            get { return _entity.Nev; }
            set
            {
                if (_entity.Nev != value)
                {
                    _entity.Nev = value;
                    OnPropertyChanged("Nev");
                }
            }
        }

        public DateTime Feladas
        {
            get { return _entity.Feladas; }
            set
            {
                if (_entity.Feladas != value)
                {
                    _entity.Feladas = value;
                    OnPropertyChanged("Feladas");
                }
            }
        }

        public string UvKezMod
        {
            get { return _entity.UvKezMod; }
            set
            {
                if (_entity.UvKezMod != value)
                {
                    _entity.UvKezMod = value;
                    OnPropertyChanged("UvKezMod");
                }
            }
        }

        public string FelvevoHelyMegnevezes
        {
            get { return _entity.FelvevoHelyMegnevezes; }
            set
            {
                if (_entity.FelvevoHelyMegnevezes != value)
                {
                    _entity.FelvevoHelyMegnevezes = value;
                    OnPropertyChanged("FelvevoHelyMegnevezes");
                }
            }
        }

        public string FeladoNev
        {
            get { return _entity.FeladoNev; }
            set
            {
                if (_entity.FeladoNev != value)
                {
                    _entity.FeladoNev = value;
                    OnPropertyChanged("FeladoNev");
                }
            }
        }

        public string FeladoCegMegnevezes
        {
            get { return _entity.FeladoCegMegnevezes; }
            set
            {
                if (_entity.FeladoCegMegnevezes != value)
                {
                    _entity.FeladoCegMegnevezes = value;
                    OnPropertyChanged("FeladoCegMegnevezes");
                }
            }
        }

        public string FelvevoHelyIrsz
        {
            get { return _entity.FelvevoHelyIrsz; }
            set
            {
                if (_entity.FelvevoHelyIrsz != value)
                {
                    _entity.FelvevoHelyIrsz = value;
                    OnPropertyChanged("FelvevoHelyIrsz");
                }
            }
        }

        public string FeladoOrszagKod
        {
            get { return _entity.FeladoOrszagKod; }
            set
            {
                if (_entity.FeladoOrszagKod != value)
                {
                    _entity.FeladoOrszagKod = value;
                    OnPropertyChanged("FeladoOrszagKod");
                }
            }
        }

        public string FeladoIranyitoszam
        {
            get { return _entity.FeladoIranyitoszam; }
            set
            {
                if (_entity.FeladoIranyitoszam != value)
                {
                    _entity.FeladoIranyitoszam = value;
                    OnPropertyChanged("FeladoIranyitoszam");
                }
            }
        }

        public string FeladoTelepules
        {
            get { return _entity.FeladoTelepules; }
            set
            {
                if (_entity.FeladoTelepules != value)
                {
                    _entity.FeladoTelepules = value;
                    OnPropertyChanged("FeladoTelepules");
                }
            }
        }

        public string FeladoKozteruletNev
        {
            get { return _entity.FeladoKozteruletNev; }
            set
            {
                if (_entity.FeladoKozteruletNev != value)
                {
                    _entity.FeladoKozteruletNev = value;
                    OnPropertyChanged("FeladoKozteruletNev");
                }
            }
        }

        public string FeladoJelleg
        {
            get { return _entity.FeladoJelleg; }
            set
            {
                if (_entity.FeladoJelleg != value)
                {
                    _entity.FeladoJelleg = value;
                    OnPropertyChanged("FeladoJelleg");
                }
            }
        }

        public string FeladoHazszam
        {
            get { return _entity.FeladoHazszam; }
            set
            {
                if (_entity.FeladoHazszam != value)
                {
                    _entity.FeladoHazszam = value;
                    OnPropertyChanged("FeladoHazszam");
                }
            }
        }

        public string FeladoTelefonszam
        {
            get { return _entity.FeladoTelefonszam; }
            set
            {
                if (_entity.FeladoTelefonszam != value)
                {
                    _entity.FeladoTelefonszam = value;
                    OnPropertyChanged("FeladoTelefonszam");
                }
            }
        }

        public string FeladoFax
        {
            get { return _entity.FeladoFax; }
            set
            {
                if (_entity.FeladoFax != value)
                {
                    _entity.FeladoFax = value;
                    OnPropertyChanged("FeladoFax");
                }
            }
        }

        public string FeladoEmail
        {
            get { return _entity.FeladoEmail; }
            set
            {
                if (_entity.FeladoEmail != value)
                {
                    _entity.FeladoEmail = value;
                    OnPropertyChanged("FeladoEmail");
                }
            }
        }

        public string Szamlaszam
        {
            get { return _entity.Szamlaszam; }
            set
            {
                if (_entity.Szamlaszam != value)
                {
                    _entity.Szamlaszam = value;
                    OnPropertyChanged("Szamlaszam");
                }
            }
        }

        public bool IsLehivasos
        {
            get { return _entity.IsLehivasos; }
            set
            {
                if (_entity.IsLehivasos != value)
                {
                    _entity.IsLehivasos = value;
                    OnPropertyChanged("IsLehivasos");
                }
            }
        }

        /// <summary>
        /// On first read, the agreement is loaded through the repository when the entity has none
        /// attached, and the wrapper is then cached. Setting a value also adopts that agreement's
        /// Repo as this list's repository and copies its entity and Id. Setting null clears both
        /// and sets MegallapodasId to 0.
        /// </summary>
        public virtual NemzetkoziMegallapodas Megallapodas
        {
            get
            {
                if (_megallapodas == null)
                {
                    if (this._entity.Megallapodas == null)
                    {
                        this._repo.LoadMegallapodas(this._entity);
                    }

                    _megallapodas = new NemzetkoziMegallapodas(_entity.Megallapodas);
                }
                return _megallapodas;
            }
            set
            {
                _megallapodas = value;
                if (value != null)
                {
                    _repo = value.Repo;
                    _entity.Megallapodas = value.GetEntity();
                    _entity.MegallapodasId = value.Id;
                    OnPropertyChanged("Megallapodas");
                }
                else
                {
                    _entity.Megallapodas = null;
                    _entity.MegallapodasId = 0;
                    OnPropertyChanged("Megallapodas");
                }

            }
        }

        /// <summary>
        /// True when the stored flag is empty or "0", matching the "0" that Dijszamitas reports for
        /// an empty value.
        /// </summary>
        public bool DijszamitasChkBox
        {
            get { return string.IsNullOrEmpty(_entity.Dijszamitas) || _entity.Dijszamitas == "0"; }
        }

        /// <summary>
        /// Normalises to "0" or "1": null, empty and "0" store "0", and anything else stores "1",
        /// so "2" is kept as "1". This setter raises no PropertyChanged.
        /// </summary>
        public string Dijszamitas
        {
            get { return string.IsNullOrEmpty(_entity.Dijszamitas) ? "0" : _entity.Dijszamitas; }
            set
            {
                if (string.IsNullOrEmpty(value)) _entity.Dijszamitas = "0";
                else if (value == "0") _entity.Dijszamitas = "0";
                else _entity.Dijszamitas = "1";
            }
        }

        /// <summary>
        /// Creates an unsaved list (Id 0) with its own unit of work and fee calculation switched on
        /// ("1"). Shipments stay unloaded, so the first read of Kuldemenyek creates an empty
        /// collection.
        /// </summary>
        public NemzetkoziFeladojegyzek()
        {
            _uow = new UnitOfWorkLocalDb();
            _repo = _uow.NemzetkoziJegyzekRepo;

            _entity = new NemzetkoziFeladojegyzekEntity();
            _entity.Id = 0;

            BeallitasokManager bm = new BeallitasokManager();
            var beall = bm.GetAlapbeallitasok();
            _entity.Dijszamitas = "1";

            _kuldemenyek = null;
        }

        /// <summary>
        /// Loads the stored list by Id, then its shipments. If the repository returns null,
        /// LoadKuldemenyek leaves _kuldemenyek null.
        /// </summary>
        public NemzetkoziFeladojegyzek(long JegyzekId)
        {
            _uow = new UnitOfWorkLocalDb();
            _repo = _uow.NemzetkoziJegyzekRepo;
            _entity = _repo.Get(JegyzekId);
            LoadKuldemenyek();
        }

        /// <summary>
        /// Wraps an entity already tracked by the caller's unit of work, so this list commits
        /// through that shared unit of work. Either argument being null throws
        /// ArgumentNullException, and shipments are not loaded here.
        /// </summary>
        public NemzetkoziFeladojegyzek(NemzetkoziFeladojegyzekEntity pEntity, UnitOfWorkLocalDb pUow)
        {
            if (pEntity == null || pUow == null)
            {
                throw new ArgumentNullException();
            }
            _uow = pUow;
            _repo = _uow.NemzetkoziJegyzekRepo;
            _entity = pEntity;
        }

        public NemzetkoziFeladojegyzekEntity Entity => _entity;

        /// <summary>
        /// Counts non-inverse shipments whose Tomeg is at most 40000 and whose KezbHely is not
        /// "RA". Tomeg 40000 counts here and 40001 counts in KuldemenyekSzama40KgFelett. Together
        /// with RaklaposKuldemenyekSzama the three counts split every non-inverse shipment exactly
        /// once.
        /// </summary>
        public int KuldemenyekSzama40KgAlatt
        {
            get
            {
                if (_kuldemenyek == null)
                {
                    return 0;
                }
                return _kuldemenyek.Count(k => !k.IsInverz && k.Tomeg <= 40000 && k.KezbHely != "RA");
            }
        }

        public int KuldemenyekSzama40KgFelett
        {
            get
            {
                if (_kuldemenyek == null)
                {
                    return 0;
                }
                return _kuldemenyek.Count(k => !k.IsInverz && k.Tomeg > 40000 && k.KezbHely != "RA");
            }
        }

        /// <summary>
        /// Counts non-inverse shipments with KezbHely "RA" of any weight.
        /// </summary>
        public int RaklaposKuldemenyekSzama
        {
            get
            {
                if (_kuldemenyek == null)
                {
                    return 0;
                }
                return _kuldemenyek.Count(k => !k.IsInverz && k.KezbHely == "RA");
            }
        }

        /// <summary>
        /// Builds the wrapper collection once. With no shipment entities attached, an unsaved list
        /// gets an empty collection and a stored one loads from the repository. Otherwise the
        /// attached entities are wrapped; _kuldemenyek is still null during that enumeration, so
        /// FindOrCreateKuldemeny creates a new wrapper for each.
        /// </summary>
        public ObservableCollection<NemzetkoziKuldemeny> Kuldemenyek
        {
            get
            {
                if (_kuldemenyek == null)
                {
                    if (Entity.Kuldemenyek == null || Entity.Kuldemenyek.Count == 0)
                    {
                        if (_entity.Id == 0)
                        {
                            _kuldemenyek = new ObservableCollection<NemzetkoziKuldemeny>();
                        }
                        else
                        {
                            LoadKuldemenyek();
                        }
                    }

                    else
                    {
                        _kuldemenyek = new ObservableCollection<NemzetkoziKuldemeny>(_entity.Kuldemenyek.Select(k => this.FindOrCreateKuldemeny(k)));
                    }
                }

                return _kuldemenyek;
            }
        }

        /// <summary>
        /// Stored total that UpdateKuldemenyDarabSzamok refreshes before each Save; it is not
        /// computed from the collection on read.
        /// </summary>
        public int KuldemenyekSzama
        {
            get { return _entity.KuldemenyekSzama; }
            set { this._entity.KuldemenyekSzama = value; }
        }

        public int InverzKuldemenyekSzama
        {
            get { return _entity.InverzKuldemenyekSzama; }
            set { this._entity.InverzKuldemenyekSzama = value; }
        }

        /// <summary>
        /// IsLehivasos takes precedence over the agreement's Postaszolgalati flag. Reading the
        /// agreement may load it through the repository.
        /// </summary>
        public FeladojegyzekTipus Tipus
        {
            get
            {
                if (this.IsLehivasos)
                {
                    return FeladojegyzekTipus.Lehivasos;
                }

                if (this.Megallapodas.Postaszolgalati)
                {
                    return FeladojegyzekTipus.Postaszolgalati;
                }

                return FeladojegyzekTipus.Normal;
            }
        }

        /// <summary>
        /// Timestamp that GetEfjFolder uses to name the folder of the last generated files; the
        /// setter raises no PropertyChanged.
        /// </summary>
        public DateTime? UtolsoEfjGeneralas
        {
            get
            {
                return this._entity.UtolsoEfjGeneralas;
            }
            set
            {
                this._entity.UtolsoEfjGeneralas = value;
            }
        }

        /// <summary>
        /// Joins public-place name, type and house number with single spaces, so an empty part
        /// leaves a double space; Osszevonhato compares this combined string.
        /// </summary>
        public string FeladoTeljeKozelebbiCim
        {
            get
            {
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

        public bool IsLezart => this.Allapot == FeladojegyzekAllapot.Lezart;

        /// <summary>
        /// True once the list is closed, or when any shipment's Kulonszolgaltatasok contains
        /// "K_FNK". Reading Kuldemenyek here may load the shipments.
        /// </summary>
        public bool FeladasDatumNemModosithato
        {
            get
            {
                if (Kuldemenyek.Count(k => k.Kulonszolgaltatasok.Contains("K_FNK")) > 0 ||
                                       this.Allapot == FeladojegyzekAllapot.Lezart)
                {
                    return true;
                }

                return false;
            }
        }

        /// <summary>
        /// Replaces _kuldemenyek with a new collection. An unsaved list gets an empty one; a stored
        /// list has its shipment entities loaded by the repository and each is wrapped. Bindings
        /// holding the previous collection instance do not see the new one.
        /// </summary>
        public void LoadKuldemenyek()
        {
            if (_entity != null)
            {
                if (_entity.Id == 0)
                {
                    _kuldemenyek = new ObservableCollection<NemzetkoziKuldemeny>();
                }
                else
                {
                    _repo.LoadKuldemenyek(_entity);
                    _kuldemenyek = new ObservableCollection<NemzetkoziKuldemeny>(_entity.Kuldemenyek.Select(k => NemzetkoziKuldemeny.GetUjKuldemeny(this, k)));
                }
            }
        }

        /// <summary>
        /// The result is whatever clsNemzetkoziSzallitmanyCimadat.Equals decides for the two
        /// underlying shipment entities.
        /// </summary>
        public bool KuldemenyAreEquals(NemzetkoziKuldemeny objA, NemzetkoziKuldemeny objB)
        {
            var clsA = new clsNemzetkoziSzallitmanyCimadat(objA.GetEntity());
            var clsB = new clsNemzetkoziSzallitmanyCimadat(objB.GetEntity());
            return clsA.Equals(clsB);
        }

        /// <summary>
        /// Discards in-memory state by creating a fresh unit of work and re-reading the entity by
        /// Id. The current agreement entity is saved first so that a list the store does not return
        /// (for example Id 0) can be recreated as a new unsaved entity still attached to it. The
        /// cached _megallapodas wrapper is kept.
        /// </summary>
        public void Reset()
       {
            _uow = new UnitOfWorkLocalDb();
            _repo = _uow.NemzetkoziJegyzekRepo;

            var megallapodas = _entity.Megallapodas;
            _entity = _repo.Get(this._entity.Id);
            if (_entity == null)
            {
                _entity = new NemzetkoziFeladojegyzekEntity();
                _entity.Megallapodas = megallapodas;
                _entity.Id = 0;
            }

            // Clearing the wrappers makes the next Kuldemenyek read wrap the freshly loaded
            // entities; LoadDalvorixJegyzek then rebuilds the list object over the new entity.
            _kuldemenyek = null;
            _repo.LoadKuldemenyek(this.Entity);
            LoadDalvorixJegyzek();
        }

        /// <summary>
        /// Re-wraps the entity's current shipment entities without going to the repository;
        /// _entity.Kuldemenyek must not be null, or Select throws.
        /// </summary>
        public void RefreshKuldemenyek()
        {
            _kuldemenyek = new ObservableCollection<NemzetkoziKuldemeny>(_entity.Kuldemenyek.Select(k => NemzetkoziKuldemeny.GetUjKuldemeny(this, k)));
        }

        /// <summary>
        /// Reuses the wrapper in the current collection whose entity Equals pEntity, otherwise
        /// creates a new wrapper. A null pEntity, or a collection not yet built, always creates a
        /// new wrapper.
        /// </summary>
        public NemzetkoziKuldemeny FindOrCreateKuldemeny(NemzetkoziKuldemenyEntity pEntity)
        {
            NemzetkoziKuldemeny result = null;
            if (pEntity != null && _kuldemenyek != null)
            {
                result = _kuldemenyek.FirstOrDefault(k => k.GetEntity().Equals(pEntity));
            }
            if (result == null)
            {
                result = NemzetkoziKuldemeny.GetUjKuldemeny(this, pEntity);
            }

            return result;
        }

        /// <summary>
        /// Counts are refreshed first so the stored totals match the collection being committed. A
        /// new list is added to the repository before the commit. An existing one is committed as
        /// tracked by the same unit of work.
        /// </summary>
        public void Save()
        {
            UpdateKuldemenyDarabSzamok();
            if (this._entity.Id == 0)
            {
                this._repo.AddJegyzek(this._entity);
            }
            this._uow.Commit();
        }

        /// <summary>
        /// Runs only when shipment entities are attached, and counts the wrapper collection, which
        /// may be built on this call. With 5 shipments of which 2 are inverse, it stores 5 and 2.
        /// </summary>
        public void UpdateKuldemenyDarabSzamok()
        {
            if (this._entity.Kuldemenyek != null)
            {
                _entity.KuldemenyekSzama = this.Kuldemenyek.Count;
                _entity.InverzKuldemenyekSzama = Kuldemenyek.Count(k => k.IsInverz);

            }
        }

        /// <summary>
        /// A null or empty list is a no-op. Removal goes through the dispatch-list object, which
        /// exists only after LoadDalvorixJegyzek. Without it nothing is removed, but the commit still
        /// runs.
        /// </summary>
        public void Delete(IList<NemzetkoziKuldemeny> pKuldemenyek)
        {
            if (pKuldemenyek != null && pKuldemenyek.Count > 0)
            {
                // Only the underlying entities are passed on for removal; this method does not
                // remove anything from the _kuldemenyek wrapper collection.
                List<NemzetkoziKuldemenyEntity> suldemenyek = new List<NemzetkoziKuldemenyEntity>();
                foreach (var k in pKuldemenyek)
                {
                    var ke = k.GetEntity();
                    suldemenyek.Add(ke);
                }

                if (this.NemzetkoziJegyzek != null)
                {
                    this.NemzetkoziJegyzek.KuldemenyekTorlese(suldemenyek);
                }

                this._uow.Commit();
            }
        }

        /// <summary>
        /// A lazy iterator: Kuldemenyek is read only when the caller enumerates, and the result
        /// yields the Azonosito of each shipment whose Kulonszolgaltatasok contains the given
        /// value.
        /// </summary>
        public IEnumerable<string> GetAzonositokKulonSzolgAlapjan(string kulonszolg)
        {
            foreach (var k in this.Kuldemenyek)
            {
                if (k.Kulonszolgaltatasok.Contains(kulonszolg))
                {
                    yield return k.GetEntity().Azonosito;
                }
            }
        }

        /// <summary>
        /// Never returns false: it returns true or throws JegyzekZarasException carrying a message
        /// key. An empty or missing shipment list gives JEGYZEK_LEZARAS_HIBA_1.
        /// </summary>
        public bool IsLezarhato()
        {
            using (var bm = new BeallitasokManager())
            {
                var tertivevenyNyomtatasa = bm.GetAlapbeallitasok().TertivevenyNyomtatasa;
                if (Kuldemenyek != null && Kuldemenyek.Count > 0)
                {
                    // A shipment blocks closing when its label is not printed or must be reprinted
                    // and it also has no email status. A reprint-needed label with an email status
                    // other than Nincs does not block. Any blocking shipment gives
                    // JEGYZEK_LEZARAS_HIBA_2.
                    if (!Kuldemenyek.Any(k => (k.CimiratStatusz == NemzetkoziKuldemeny.CimiratNyomtatasiStatus.NincsNyomtatva || k.CimiratStatusz == NemzetkoziKuldemeny.CimiratNyomtatasiStatus.UjraNyomtatando) &&
                                              k.EmailStatusz == NemzetkoziKuldemeny.CimiratEmailStatus.Nincs))
                    {
                        return true;
                    }

                    throw new JegyzekZarasException("JEGYZEK_LEZARAS_HIBA_2");
                }
                else
                {
                    throw new JegyzekZarasException("JEGYZEK_LEZARAS_HIBA_1");
                }
            }
        }
        /// <summary>
        /// Does not call IsLezarhato itself; it stamps the state and the local current time, then
        /// saves, which also refreshes the shipment counts.
        /// </summary>
        public void Lezar()
        {
            this.Allapot = FeladojegyzekAllapot.Lezart;
            this.Zaras = DateTime.Now;
            this.Save();
        }

        /// <summary>
        /// Initialises the global calculation data from this list's agreement and the shared base
        /// data, then creates the dispatch-list object.
        /// </summary>
        public void LoadDalvorixJegyzek()
        {
            // Base data comes from a separate global unit of work, while the agreement-specific
            // price lists come from this list's agreement.
            var adatok = new UnitOfWorkGlobalDb().Alapadatok;

            // Reading Megallapodas here also fills the _megallapodas cache, which the initializer
            // below reads directly, so this line must run before it.
            var szolgfels = this.Megallapodas.SzolgFelt.ToList();
            var init = new clsInitData
            {
                listAlapszolgDij = this.Megallapodas.AlapszolgDijak.ToList(),
                listBOFelsorolasok = adatok.ListsclsBOFelsorolasok(),
                listIranyitoszam = adatok.ListIrszam().Cast<IrszamEntity>().GroupBy(i => i.Irsz).Select(grps => new sclsIranyitoszam
                {
                    bHazKezb = false,
                    sCsomKezbPh = string.Empty,
                    sEKPAdatrPh = string.Empty,
                    sEKPCelPh = string.Empty,
                    sEMSKezbPh = string.Empty,
                    sExpCsomKezbPh = string.Empty,
                    sExpLevKezbPh = string.Empty,
                    sFaxKezbPh = string.Empty,
                    sHelyseg = grps.Aggregate((agr, cur) => new IrszamEntity { Telepules = $"{agr.Telepules}|{cur.Telepules}" }).Telepules,
                    sIrsz = grps.Key,
                    sJelleg = string.Empty,
                    sKezbPh = string.Empty,
                    sRovCelPh = string.Empty,
                    sSoronKKezb = grps.First().Szolg,
                    sTaviratKezbPh = string.Empty,
                    sUtalvanyKezbPh = string.Empty,
                }).ToList(),
                listKorzetszam = adatok.ListKorzetSzam(),
                listKulonSzolg = adatok.ListsclsKulonSzolg(),
                listKulonszolgDij = this._megallapodas.KulonszolgDijak.ToList(),
                listSzorzosDij = this._megallapodas.SzorzosDijak.ToList(),
                listLepcsosDij = this._megallapodas.LepcsosDijak.ToList(),
                listPostaiTermek = adatok.ListsclsPostaiTermek(),
                listSzolgaltatas = adatok.ListsclsSzolgaltatas(),
                listSzolgFelt = szolgfels,
                listSzolgParam = this._megallapodas.SzolgParams.ToList(),
                listSzolgValtozat = adatok.ListsclsSzolgValtozat(),
                listTipusXSzolg = adatok.ListsclsTipusXSzolg(),
                listIdoablak = adatok.ListsclsIdoablakok(),
                listHulladek = adatok.ListsclsHulladekok(),
                listOrszag = adatok.ListsclsOrszagok(),
                listValuta = adatok.ListsclsValutak(),
                listValasztas = adatok.ListsclsValasztasok(),
                sPHDijTipus = "PH",
                listAFAKulcs = this._megallapodas.AFAKulcsok.ToList(),
                IsKulfoldiAdoalany = this._megallapodas.IsKulfoldiAdoalany,
            };

            var bmanager = new BeallitasokManager();
            var settings = bmanager.GetMeretBeallitasok();
            // A non-empty returned string reports failure and is rethrown as ApplicationException
            // with that text. The list object is created only after initialization succeeds.
            string szResult = clsPBFGlobal.Initialize(true, init, settings);
            if (!string.IsNullOrEmpty(szResult))
            {
                throw new ApplicationException(szResult);
            }

            _nemzetkoziJegyzek = new clsNemzetkoziJegyzek(Entity, Repository);
        }

        /// <summary>
        /// Returns the current user's EFJ directory joined with a subfolder named after the last
        /// generation time, formatted year.month.day. hour.minute.second. It returns null when no
        /// generation has been recorded.
        /// </summary>
        public string GetEfjFolder()
        {
            if (this._entity.UtolsoEfjGeneralas != null)
            {
                return $"{FelhasznaloEntity.AktualisFelhasznalo.EfjKonyvtarPath}\\{_entity.UtolsoEfjGeneralas.Value.ToString("yyyy.MM.dd. HH.mm.ss")}";
            }

            return null;
        }

        /// <summary>
        /// Any exception, including the one DirectoryInfo throws for the null path when no
        /// generation time exists, leaves the result empty. A missing folder also yields an empty
        /// list.
        /// </summary>
        public List<string> GetFilesFromEfjFolder()
        {
            List<string> result = new List<string>();

            try
            {
                DirectoryInfo dInfo = new DirectoryInfo(GetEfjFolder());
                if (Directory.Exists(dInfo.FullName))
                {
                    result.AddRange(dInfo.GetFiles().Select(fi => fi.FullName));
                }
            }
            catch { }

            return result;
        }

        /// <summary>
        /// Thrown by IsLezarhato with a message key rather than display text.
        /// </summary>
        public class JegyzekZarasException : ApplicationException
        {
            public JegyzekZarasException(string message) : base(message) { }
        }

        /// <summary>
        /// Wraps each agreement active on the given date and gives it this list's repository, so
        /// assigning one to Megallapodas keeps the same repository.
        /// </summary>
        public IList<NemzetkoziMegallapodas> ListAktivMegallapodasok(DateTime pDate)
        {
            return this._repo.ListAktivMegallapodasok(pDate).Select(m => new NemzetkoziMegallapodas(m, pDate) { Repo = this._repo }).ToList();
        }

        /// <summary>
        /// Two lists are mergeable only with the same agreement Id and identical sender fields,
        /// compared as ordinal strings where two nulls are equal. Name, dates, state, Szamlaszam
        /// and IsLehivasos are not compared. Reading Megallapodas on both sides may load them.
        /// </summary>
        public bool Osszevonhato(NemzetkoziFeladojegyzek masik)
        {
            if (this.Megallapodas.Id != masik.Megallapodas.Id)
            {
                return false;
            }
            if (this.FeladoEmail != masik.FeladoEmail)
            {
                return false;
            }
            if (this.FeladoHazszam != masik.FeladoHazszam)
            {
                return false;
            }
            if (this.FeladoOrszagKod != masik.FeladoOrszagKod)
            {
                return false;
            }
            if (this.FeladoIranyitoszam != masik.FeladoIranyitoszam)
            {
                return false;
            }
            if (this.FeladoJelleg != masik.FeladoJelleg)
            {
                return false;
            }
            if (this.FeladoKozteruletNev != masik.FeladoKozteruletNev)
            {
                return false;
            }
            if (this.FeladoNev != masik.FeladoNev)
            {
                return false;
            }
            if (this.FeladoCegMegnevezes != masik.FeladoCegMegnevezes)
            {
                return false;
            }
            if (this.FeladoTelefonszam != masik.FeladoTelefonszam)
            {
                return false;
            }
            if (this.FeladoFax != masik.FeladoFax)
            {
                return false;
            }
            if (this.FeladoTelepules != masik.FeladoTelepules)
            {
                return false;
            }
            if (this.FeladoTeljeKozelebbiCim != masik.FeladoTeljeKozelebbiCim)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Copies the partner's contact and selected-address data into the sender fields, with the
        /// country always set to "HU". partner.KivalasztottCim must not be null. Each setter
        /// notifies only for values that actually change.
        /// </summary>
        public void SetPartner(Partner partner)
        {
            this.FeladoNev = partner.Nev;
            this.FeladoCegMegnevezes = partner.SzervezetNev;
            this.FeladoEmail = partner.Email;
            this.FeladoTelefonszam = partner.Telefonszam;
            this.FeladoFax = partner.Fax;
            this.FeladoOrszagKod = "HU";
            this.FeladoIranyitoszam = partner.KivalasztottCim.Irsz;
            this.FeladoTelepules = partner.KivalasztottCim.Telepules;
            this.FeladoKozteruletNev = partner.KivalasztottCim.KozteruletNev;
            this.FeladoJelleg = partner.KivalasztottCim.Jelleg;
            this.FeladoHazszam = partner.KivalasztottCim.Hazszam;
        }

        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Shallow copy: the clone shares this list's entity, unit of work, shipment collection and
        /// agreement wrapper, so edits through either object affect both.
        /// </summary>
        public object Clone()
        {
            NemzetkoziFeladojegyzek result = new NemzetkoziFeladojegyzek(this._entity, this._uow);
            // Overrides the repository the constructor took from the unit of work, because the
            // Megallapodas setter may have switched this list to the agreement's repository.
            result._repo = this._repo;
            result._kuldemenyek = this._kuldemenyek;
            result._megallapodas = this._megallapodas;

            return result;
        }
    }
}
