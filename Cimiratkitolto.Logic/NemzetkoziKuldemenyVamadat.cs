/*
 * Wraps the customs-data entity of an international shipment for editing and validation in the UI.
 * Each property reads and writes straight through to the wrapped entity, and a set of static check
 * methods returns a localized error message or an empty string. The same checks are used in three
 * ways: as MvvmValidation rules registered in the constructor, by the IDataErrorInfo indexer, and
 * in a fixed order by the static Adatellenorzes on a bare entity. Edit copies the current values
 * into backing fields so that RejectChanges can write them back. The origin check compares against
 * country codes held in a static list loaded from the global database.
 */
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using Cimiratkitolto.DataRepository;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// IsInEditMode, IsNew, Edit and AcceptChanges used below come from EditableEntityBase.
    /// </summary>
    public class NemzetkoziKuldemenyVamadat : EditableEntityBase,
        INotifyPropertyChanged, IDataErrorInfo
    {
        /// <summary>
        /// The wrapped entity: every public property except AruTomeg stores its value here, so a
        /// caller holding Entity sees each change at once.
        /// </summary>
        private readonly NemzetkoziKuldemenyVamadatEntity _entity;

        /// <summary>
        /// These backing fields hold only the copy taken by Edit; the live values are in _entity.
        /// </summary>
        private decimal _aruErtek;
        private string _aruMegnevezes;
        private decimal _aruMennyiseg;
        private string _aruMennyisegEgysege;
        private long _id;
        private long _kuldemenyId;
        private decimal _nettoTomegMennyisegiEgyseg;
        private string _szarmazasiOrszag;
        private string _vamTarifakod;

        /// <summary>
        /// Static list shared by all instances and reloaded by every constructor;
        /// SzarmazasiOrszagEllenorzes loads it itself when no constructor has filled it yet.
        /// </summary>
        private static List<string> _orszagKodok = null;
        /// <summary>
        /// Supplies Error from the rules registered on Validator, while the indexer calls the check
        /// methods directly.
        /// </summary>
        private readonly MvvmValidation.DataErrorInfoAdapter _dataErrorInfoAdapter;

        public MvvmValidation.ValidationHelper Validator { get; private set; }




        /// <summary>
        /// Every construction queries the global database and replaces the shared country-code
        /// list, then registers one rule per validated property. In each rule an empty message
        /// becomes a passing result and any other message becomes a failure.
        /// </summary>
        public NemzetkoziKuldemenyVamadat(NemzetkoziKuldemenyVamadatEntity entity)
        {
            // A null entity is rejected at once, because every property getter reads from it.
            if (entity == null)
            {
                throw new ArgumentNullException("entity");
            }
            _entity = entity;

            // tölteni kell az ország kódokat
            using (var uow = new UnitOfWorkGlobalDb())
                _orszagKodok = uow.Alapadatok.ListsclsOrszagok().Select(o => o.sOrszId).ToList();


            // A ValidationHelper példány létrehozása
            Validator = new MvvmValidation.ValidationHelper();
            // A DataErrorInfoAdapter elkészítése a validátor alapján
            _dataErrorInfoAdapter = new MvvmValidation.DataErrorInfoAdapter(Validator);
            // A különböző validálásokat elvégző metódusok meghívása
            this.Validator.AddRule(
                () => this.AruErtek, () =>
                {
                    // Kiszámítjuk a validációs eredményt
                    var hibaUzenet = AruErtekEllenorzes(this.AruErtek, this.Entity.Kuldemeny.KuldemenyKategoria);
                    // Visszaadjuk a megfelelő típusú eredményt
                    return hibaUzenet == "" ? new MvvmValidation.RuleResult() : MvvmValidation.RuleResult.Assert(false, hibaUzenet);
                });
            // The AruErtek rule above reads Entity.Kuldemeny.KuldemenyKategoria each time it runs,
            // so Kuldemeny must be set on the entity by then.
            this.Validator.AddRule(
                () => this.AruMegnevezes, () =>
                {
                    // Kiszámítjuk a validációs eredményt
                    var hibaUzenet = AruMegnevezesEllenorzes(this.AruMegnevezes);
                    // Visszaadjuk a megfelelő típusú eredményt
                    return hibaUzenet == "" ? new MvvmValidation.RuleResult() : MvvmValidation.RuleResult.Assert(false, hibaUzenet);
                });
            this.Validator.AddRule(
                () => this.AruMennyiseg, () =>
                {
                    // Kiszámítjuk a validációs eredményt
                    var hibaUzenet = AruMennyisegEllenorzes(this.AruMennyiseg);
                    // Visszaadjuk a megfelelő típusú eredményt
                    return hibaUzenet == "" ? new MvvmValidation.RuleResult() : MvvmValidation.RuleResult.Assert(false, hibaUzenet);
                });
            this.Validator.AddRule(
                () => this.AruMennyisegEgysege, () =>
                {
                    // Kiszámítjuk a validációs eredményt
                    var hibaUzenet = AruMennyisegEgysegeEllenorzes(AruMennyisegEgysege);
                    // Visszaadjuk a megfelelő típusú eredményt
                    return hibaUzenet == "" ? new MvvmValidation.RuleResult() : MvvmValidation.RuleResult.Assert(false, hibaUzenet);
                });

            // This rule is on the raw weight property; AruTomeg has no rule of its own on
            // Validator and is checked only through the indexer.
            Validator.AddRule(
                () => this.NettoTomegMennyisegiEgyseg, () =>
                {
                    // Kiszámítjuk a validációs eredményt
                    var hibaUzenet = NettoTomegMennyisegiEgysegEllenorzes(this.NettoTomegMennyisegiEgyseg);
                    // Visszaadjuk a megfelelő típusú eredményt
                    return hibaUzenet == "" ? new MvvmValidation.RuleResult() : MvvmValidation.RuleResult.Assert(false, hibaUzenet);
                });

            // Its check can load the shared country-code list itself if the list is still null.
            this.Validator.AddRule(
                () => this.SzarmazasiOrszag, () =>
                {
                    // Kiszámítjuk a validációs eredményt
                    var hibaUzenet = SzarmazasiOrszagEllenorzes(this.SzarmazasiOrszag);
                    // Visszaadjuk a megfelelő típusú eredményt
                    return hibaUzenet == "" ? new MvvmValidation.RuleResult() : MvvmValidation.RuleResult.Assert(false, hibaUzenet);
                });
            // An empty tariff code passes this rule.
            this.Validator.AddRule(
                () => this.VamTarifakod, () =>
                {
                    // Kiszámítjuk a validációs eredményt
                    var hibaUzenet = VamTarifakodEllenorzes(this.VamTarifakod);
                    // Visszaadjuk a megfelelő típusú eredményt
                    return hibaUzenet == "" ? new MvvmValidation.RuleResult() : MvvmValidation.RuleResult.Assert(false, hibaUzenet);
                });


        }

        /// <summary>
        /// Accepts quantities in (0, 9999999999]: 0 and -1 fail, while 1 and 9999999999 pass and
        /// 10000000000 fails. An empty string means success, which every caller tests for.
        /// </summary>
        private static string AruMennyisegEllenorzes(decimal aruMennyiseg)
        {
            string hn;

            if (aruMennyiseg <= 0 || aruMennyiseg > 9999999999)
                hn = Lokalizacio.Instance.GetUIString("AzAruMennyisegNemMegfelelo");
            else hn = "";

            return hn;
        }

        /// <summary>
        /// The unit is required and may have at most 20 characters: null and "" get the required
        /// message, and a 21-character value gets the length message.
        /// </summary>
        private static string AruMennyisegEgysegeEllenorzes(string aruMennyisegEgysege)
        {
            string hn;

            if (string.IsNullOrEmpty(aruMennyisegEgysege))
                hn = Lokalizacio.Instance.GetUIString("AzAruMennyisegEgysegenekMegadasaKotelezo");
            else if (aruMennyisegEgysege.Length > 20)
                hn = Lokalizacio.Instance.GetUIString("AzAruMennyisegEgysegeMaximum20KarakterLehet");
            else hn = "";

            return hn;
        }
        /// <summary>
        /// Follows the unit check with a 50-character limit instead, and the same
        /// required-then-length order.
        /// </summary>
        private static string AruMegnevezesEllenorzes(string aruMegnevezes)
        {
            string hn;

            if (string.IsNullOrEmpty(aruMegnevezes))
                hn = Lokalizacio.Instance.GetUIString("AzAruMegnevezesenekMegadasaKotelezo");
            else if (aruMegnevezes.Length > 50)
                hn = Lokalizacio.Instance.GetUIString("AzAruMegnevezeseMaximum50KarakterLehet");
            else hn = "";

            return hn;
        }
        /// <summary>
        /// The value must lie in [0, 9999999999], and zero passes only when kuldemenyKategoria is
        /// 91. So 0 with category 91 passes, 0 with any other category fails, and -1 fails whatever
        /// the category.
        /// </summary>
        private static string AruErtekEllenorzes(decimal aruErtek, int kuldemenyKategoria)
        {
            string hn;

            if (aruErtek < 0 || aruErtek > 9999999999)
                hn = Lokalizacio.Instance.GetUIString("AzAruErtekNemMegfelelo");
            else if (aruErtek == 0 && kuldemenyKategoria != 91)
                hn = Lokalizacio.Instance.GetUIString("AzAruErtekNemMegfelelo");
            else hn = "";

            return hn;
        }

        /// <summary>
        /// The code is optional, so null or "" passes. Otherwise only its length is checked and
        /// must be 6, 8 or 10, so "1234567" fails and "12345678" passes; the characters themselves
        /// are not checked.
        /// </summary>
        private static string VamTarifakodEllenorzes(string vamTarifakod)
        {
            if (string.IsNullOrEmpty(vamTarifakod))
                return string.Empty;
            if (vamTarifakod.Length != 6 && vamTarifakod.Length != 8 && vamTarifakod.Length != 10)
                return Lokalizacio.Instance.GetUIString("VamtarifakodHosszHiba");
            return string.Empty;
        }

        /// <summary>
        /// Loads the list when no constructor has run yet, e.g. when Adatellenorzes is called
        /// first. The value passes only if it equals a listed code under ordinal, case-sensitive
        /// ==, so a lowercase form of a listed code fails.
        /// </summary>
        private static string SzarmazasiOrszagEllenorzes(string szarmazasiOrszag)
        {
            string hn;

            if (_orszagKodok == null)
                using (var uow = new UnitOfWorkGlobalDb())
                    _orszagKodok = uow.Alapadatok.ListsclsOrszagok().Select(o => o.sOrszId).ToList();
            if (!_orszagKodok.Any(o => o == szarmazasiOrszag))
                hn = Lokalizacio.Instance.GetUIString("ASzarmazasiOrszagMaximum2KarakterLehet");
            else hn = "";

            return hn;
        }

        /// <summary>
        /// Net weight must be in (0, 9999999999]. AruTomeg stores input times 1000 here, so "1.25"
        /// becomes 1250 and passes, while an unparsable entry becomes 0 and fails.
        /// </summary>
        private static string NettoTomegMennyisegiEgysegEllenorzes(decimal nettoTomegMennyisegiEgyseg)
        {
            string hn;

            if (nettoTomegMennyisegiEgyseg <= 0 || nettoTomegMennyisegiEgyseg > 9999999999)
                hn = Lokalizacio.Instance.GetUIString("ANettoTomegMennyisegiEgysegNemMegfelelo");
            else hn = "";

            return hn;
        }

        /// <summary>
        ///     Vámadat azonosító
        /// </summary>
        public long Id
        {
            get { return _entity.Id; }
            // As in the other setters, the entity is written before OnPropertyChanged, so
            // listeners already read the new value.
            set
            {
                _entity.Id = value;
                OnPropertyChanged("Id");
            }
        }

        /// <summary>
        ///     Küldemény azonosító, amelyhez a vámadat tartozik
        /// </summary>
        public long KuldemenyId
        {
            get { return _entity.KuldemenyId; }
            set
            {
                _entity.KuldemenyId = value;
                OnPropertyChanged("KuldemenyId");
            }
        }

        /// <summary>
        ///     Áru mennyisége
        /// </summary>
        public decimal AruMennyiseg
        {
            get { return _entity.AruMennyiseg; }
            set
            {
                _entity.AruMennyiseg = value;
                OnPropertyChanged("AruMennyiseg");
            }
        }

        /// <summary>
        ///     Áru mennyiségi egysége
        /// </summary>
        public string AruMennyisegEgysege
        {
            get { return _entity.AruMennyisegEgysege; }
            set
            {
                _entity.AruMennyisegEgysege = value;
                OnPropertyChanged("AruMennyisegEgysege");
            }
        }

        /// <summary>
        ///     Áru megnevezése
        /// </summary>
        public string AruMegnevezes
        {
            get { return _entity.AruMegnevezes; }
            set
            {
                _entity.AruMegnevezes = value;
                OnPropertyChanged("AruMegnevezes");
            }
        }

        /// <summary>
        ///     Áru értéke
        /// </summary>
        public decimal AruErtek
        {
            get { return _entity.AruErtek; }
            set
            {
                _entity.AruErtek = value;
                OnPropertyChanged("AruErtek");
            }
        }

        /// <summary>
        ///     Vám tarifakódja
        /// </summary>
        public string VamTarifakod
        {
            get { return _entity.VamTarifakod; }
            set
            {
                _entity.VamTarifakod = value;
                OnPropertyChanged("VamTarifakod");
            }
        }

        /// <summary>
        ///     Származási ország
        /// </summary>
        public string SzarmazasiOrszag
        {
            get { return _entity.SzarmazasiOrszag; }
            set
            {
                _entity.SzarmazasiOrszag = value;
                OnPropertyChanged("SzarmazasiOrszag");
            }
        }

        /// <summary>
        ///     Net tömeg mennyiségi egysége
        /// </summary>
        public decimal NettoTomegMennyisegiEgyseg
        {
            get { return _entity.NettoTomegMennyisegiEgyseg; }
            // Unlike the other setters this raises no PropertyChanged; AruTomeg's setter raises
            // its own notification after assigning here.
            set
            {
                _entity.NettoTomegMennyisegiEgyseg = value;
            }
        }

        /// <summary>
        /// Text view of the net weight in thousandths: the getter divides the stored value by 1000,
        /// so 1250 reads as 1.25, formatted with the current culture.
        /// </summary>
        public string AruTomeg
        {
            get
            {
                return (NettoTomegMennyisegiEgyseg / 1000m).ToString();
            }
            set
            {
                decimal t;
                // Parses with the current culture; on failure t stays 0, so the stored weight
                // becomes 0.
                decimal.TryParse(value, out t);
                // decimal.Round gives a whole number using banker's rounding: "1.2345" gives
                // 1234.5 and then 1234, while "1.2355" gives 1235.5 and then 1236.
                NettoTomegMennyisegiEgyseg = decimal.Round(t * 1000);
                OnPropertyChanged("AruTomeg");
            }
        }
        #region Calculated properties

        /// <summary>
        /// Returns the same wrapped instance, not a copy, so changes made through it bypass change
        /// notification.
        /// </summary>
        public NemzetkoziKuldemenyVamadatEntity Entity
        {
            get { return _entity; }
        }

        #endregion

        /// <summary>
        /// Takes the copy only when entering edit mode, so a second Edit while already editing
        /// keeps the first copy. RejectChanges then returns to the values from before the first
        /// call.
        /// </summary>
        public override void Edit()
        {
            // Edit this only if it is not already in Edit mode
            if (!IsInEditMode)
            {
                // Save the unchanged values
                _id = Id;
                _kuldemenyId = KuldemenyId;
                _vamTarifakod = VamTarifakod;
                _szarmazasiOrszag = SzarmazasiOrszag;
                _nettoTomegMennyisegiEgyseg = NettoTomegMennyisegiEgyseg;
                _aruMennyiseg = AruMennyiseg;
                _aruErtek = AruErtek;
                _aruMegnevezes = AruMegnevezes;
                _aruMennyisegEgysege = AruMennyisegEgysege;

                // Enter into the edit mode
                base.Edit();
            }
        }

        /// <summary>
        /// Keeps the current values; outside edit mode it does nothing.
        /// </summary>
        public override void AcceptChanges()
        {
            if (IsInEditMode)
            {
                base.AcceptChanges();
            }
        }

        /// <summary>
        /// Outside edit mode it does nothing. For an existing object the copy from Edit is written
        /// back; a new object keeps its current values, and in both cases base.AcceptChanges is
        /// called afterwards.
        /// </summary>
        public override void RejectChanges()
        {
            if (IsInEditMode)
            {
                // Restore the original values if it is an existing object (not new)
                if (IsNew == false)
                {
                    // Restoring through the property setters rather than the entity means each
                    // restored value raises its change notification, except the net weight.
                    Id = _id;
                    KuldemenyId = _kuldemenyId;
                    VamTarifakod = _vamTarifakod;
                    SzarmazasiOrszag = _szarmazasiOrszag;
                    NettoTomegMennyisegiEgyseg = _nettoTomegMennyisegiEgyseg;
                    AruMennyiseg = _aruMennyiseg;
                    AruErtek = _aruErtek;
                    AruMegnevezes = _aruMegnevezes;
                    AruMennyisegEgysege = _aruMennyisegEgysege;
                }
                base.AcceptChanges();
            }
        }

        #region IDataErrorInfo Members

        /// <summary>
        /// Validates one property on demand by calling its check directly, independent of any
        /// result stored in Validator. An unknown column name returns an empty string.
        /// </summary>
        public string this[string columnName]
        {
            get
            {
                string _hiba = "";
                switch (columnName)
                {
                    case "AruMennyiseg":
                        _hiba = AruMennyisegEllenorzes(AruMennyiseg);
                        break;
                    case "AruMennyisegEgysege":
                        _hiba = AruMennyisegEgysegeEllenorzes(AruMennyisegEgysege);
                        break;
                    case "AruMegnevezes":
                        _hiba = AruMegnevezesEllenorzes(AruMegnevezes);
                        break;
                    case "AruErtek":
                        // Needs Entity.Kuldemeny to be set, as the AruErtek rule does.
                        _hiba = AruErtekEllenorzes(AruErtek, Entity.Kuldemeny.KuldemenyKategoria);
                        break;
                    case "VamTarifakod":
                        _hiba = VamTarifakodEllenorzes(VamTarifakod);
                        break;
                    case "SzarmazasiOrszag":
                        _hiba = SzarmazasiOrszagEllenorzes(SzarmazasiOrszag);
                        break;
                    case "NettoTomegMennyisegiEgyseg":
                        _hiba = NettoTomegMennyisegiEgysegEllenorzes(NettoTomegMennyisegiEgyseg);
                        break;
                    // AruTomeg shares the net-weight check, so a bad weight typed as text is
                    // flagged on the field bound to AruTomeg.
                    case "AruTomeg":
                        _hiba = NettoTomegMennyisegiEgysegEllenorzes(NettoTomegMennyisegiEgyseg);
                        break;
                }
                return _hiba;
            }
        }

        /// <summary>
        /// Reflects only the rules registered on Validator, so AruTomeg errors appear in the
        /// indexer but not here.
        /// </summary>
        public string Error
        {
            get { return _dataErrorInfoAdapter.Error; }
        }
        #endregion IDataErrorInfo Members

        /// <summary>
        /// Checks a bare entity without building a wrapper, taking the category as a parameter. It
        /// returns the first failure in the order quantity, unit, name, value, tariff code, origin,
        /// net weight, or "" when all pass. A null vamAdat throws when its first property is read.
        /// </summary>
        public static string Adatellenorzes(NemzetkoziKuldemenyVamadatEntity vamAdat, int kuldemenyKategoria)
        {
            string hibaValasz = "";

            hibaValasz = AruMennyisegEllenorzes(vamAdat.AruMennyiseg);
            if (hibaValasz != "") return hibaValasz;

            hibaValasz = AruMennyisegEgysegeEllenorzes(vamAdat.AruMennyisegEgysege);
            if (hibaValasz != "") return hibaValasz;

            hibaValasz = AruMegnevezesEllenorzes(vamAdat.AruMegnevezes);
            if (hibaValasz != "") return hibaValasz;

            hibaValasz = AruErtekEllenorzes(vamAdat.AruErtek, kuldemenyKategoria);
            if (hibaValasz != "") return hibaValasz;

            hibaValasz = VamTarifakodEllenorzes(vamAdat.VamTarifakod);
            if (hibaValasz != "") return hibaValasz;

            hibaValasz = SzarmazasiOrszagEllenorzes(vamAdat.SzarmazasiOrszag);
            if (hibaValasz != "") return hibaValasz;

            hibaValasz = NettoTomegMennyisegiEgysegEllenorzes(vamAdat.NettoTomegMennyisegiEgyseg);
            return hibaValasz;
        }
    }
}
