/*
 * Wraps a shipment document entity so the UI can edit it, passing every property read and write
 * straight through to the entity and raising a change notification after each write. Edit
 * snapshots the current values, RejectChanges writes them back, and AcceptChanges keeps the edits.
 * The same static check methods serve the MvvmValidation rules, the IDataErrorInfo indexer and the
 * static Adatellenorzes, so all three report the same messages. Valid document types come from the
 * database list "VamDokTipus" and are kept in a static cache shared by every instance, which is
 * used both for validation and for name lookup.
 */
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Cimiratkitolto.Logic
{
    public class NemzetkoziKuldemenyDokumentum : EditableEntityBase, System.ComponentModel.INotifyPropertyChanged, System.ComponentModel.IDataErrorInfo
    {
        /// <summary>
        /// The entity is the only store of the current values: every property getter and setter
        /// goes through it, and the class keeps no other copy.
        /// </summary>
        private readonly Model.NemzetkoziKuldemenyDokumentumEntity _entity;

        #region Eredeti értékek
        /// <summary>
        /// Snapshot fields filled by Edit and read back only by RejectChanges; between edits they
        /// may hold stale values.
        /// </summary>
        private Int64 _Id;
        private Int64 _KuldemenyId;
        private String _DokumentumAzonositoSzam;
        private Int32 _DokumentumTipus;
        private String _NyomtatvanySzam;
        #endregion

        #region Entitas property-k (get, set)

        public Int64 Id
        {
            get { return _entity.Id; }
            set { _entity.Id = value; OnPropertyChanged("Id"); }
        }

        public Int64 KuldemenyId
        {
            get { return _entity.KuldemenyId; }
            set { _entity.KuldemenyId = value; OnPropertyChanged("KuldemenyId"); }
        }
        
        /// <summary>
        /// Dokumentum azonositó szám
        /// </summary>
        public String DokumentumAzonositoSzam
        {
            get { return _entity.DokumentumAzonositoSzam; }
            set { _entity.DokumentumAzonositoSzam = value; OnPropertyChanged("DokumentumAzonositoSzam"); }
        }

        /// <summary>
        /// Dokumentum típus
        /// </summary>
        public Int32 DokumentumTipus
        {
            get { return _entity.DokumentumTipus; }
            set
            {
                // The clearing runs before the new type is stored and only when the type really
                // changes, so assigning the same type keeps the number. It goes through the
                // NyomtatvanySzam setter, so a change notification is raised for that property
                // too.
                if (_entity.DokumentumTipus != value)
                    NyomtatvanySzam = "";// Ha változik a dokumentum típus, akkor a nyomtatvány szám legyen üres
                _entity.DokumentumTipus = value; OnPropertyChanged("DokumentumTipus");
            }
        }

        /// <summary>
        /// Nyomtatvány szám
        /// </summary>
        public String NyomtatvanySzam
        {
            get { return _entity.NyomtatvanySzam; }
            set { _entity.NyomtatvanySzam = value; OnPropertyChanged("NyomtatvanySzam"); }
        }

        /// <summary>
        /// Returns the wrapped instance itself; writes made through it raise no change
        /// notification.
        /// </summary>
        public Model.NemzetkoziKuldemenyDokumentumEntity Entity
        {
            get { return _entity; }

        }

        #endregion

        #region Validációs logika
        /// <summary>
        /// FormValidationHelper_ a form ellenörzéséhez
        /// </summary>
        public MvvmValidation.ValidationHelper Validator { get; private set; }

        /// <summary>
        /// The entity must not be null. The constructor reloads the shared type cache, which
        /// replaces whatever list earlier instances loaded.
        /// </summary>
        public NemzetkoziKuldemenyDokumentum(Model.NemzetkoziKuldemenyDokumentumEntity entity)
        {
            if (entity == null)
                throw new System.ArgumentNullException("entity");
            _entity = entity;

            using (DataRepository.UnitOfWorkGlobalDb unitOfWorkGlobalDb = new DataRepository.UnitOfWorkGlobalDb())
            {
                // Convert.ToInt32 throws if an sKod in the list is not a numeric string, and in
                // that case the object is never created.
                _dokumentumTipusok =
                    (from d in unitOfWorkGlobalDb.Alapadatok.ListsclsValasztasok().Where(v => v.sLista == "VamDokTipus")
                     select new DokumentumTipus() { Id = Convert.ToInt32(d.sKod), Megnevezes = d.sNev }).ToList();
            }

            //MVVM ValidationHelper
            Validator = new ValidationHelper();
            // The adapter is used only by the Error property; the indexer calls the check methods
            // directly.
            this.mvvmDataErrorInfoAdapter = new DataErrorInfoAdapter(Validator);

            // Each rule turns a non-empty message from its check method into a failed result and
            // an empty message into a passing one. IsInvalid runs all three rules.
            Validator.AddRule(() => DokumentumAzonositoSzam,
                () =>
                {
                    string errormsg = DokumentumAzonositoSzamEllenorzes(DokumentumAzonositoSzam);
                    if (errormsg != "")
                        return RuleResult.Assert(false, errormsg);
                    return new RuleResult();
                });
            Validator.AddRule(() => DokumentumTipus,
                () =>
                {
                    string errormsg = DokumentumTipusEllenorzes(DokumentumTipus);
                    if (errormsg != "")
                        return RuleResult.Assert(false, errormsg);
                    return new RuleResult();
                });
            Validator.AddRule(() => NyomtatvanySzam,
                () =>
                {
                    string errormsg = DokumentumNyomtatvanySzamEllenorzes(DokumentumTipus, NyomtatvanySzam);
                    if (errormsg != "")
                        return RuleResult.Assert(false, errormsg);
                    return new RuleResult();
                });
        }

        /// <summary>
        /// A dokumentum azonositó elenörzése
        /// </summary>
        private static string DokumentumAzonositoSzamEllenorzes(string dokumentumAzonositoSzam)
        {
            // Null and empty both fail, but a string made only of spaces passes.
            if (string.IsNullOrEmpty(dokumentumAzonositoSzam))
                return Logic.Common.Lokalizacio.Instance.GetUIString("ADokumentumAzonositoSzamotKellAdni");

            // The limit is inclusive: 32 characters pass and 33 fail.
            if (dokumentumAzonositoSzam.Length > 32)
                return Logic.Common.Lokalizacio.Instance.GetUIString("ADokumentumAzonositoSzamHosszaMaximum32Karakterlehet");

            return "";
        }

        /// <summary>
        /// A dokumentum típus ellenörzése
        /// </summary>
        private static string DokumentumTipusEllenorzes(Int32 dokumentumTipus)
        {
            // Lazy load for calls made before any instance was built, such as a first
            // Adatellenorzes call; once any instance exists, the list filled by its constructor is
            // used.
            if (_dokumentumTipusok == null)
            {
                using (DataRepository.UnitOfWorkGlobalDb unitOfWorkGlobalDb = new DataRepository.UnitOfWorkGlobalDb())
                {
                    _dokumentumTipusok =
                        (from d in unitOfWorkGlobalDb.Alapadatok.ListsclsValasztasok().Where(v => v.sLista == "VamDokTipus")
                         select new DokumentumTipus() { Id = Convert.ToInt32(d.sKod), Megnevezes = d.sNev }).ToList();
                }
            }
            // A type is valid only if its number appears among the loaded ids; with an empty list
            // every type fails.
            if (_dokumentumTipusok.Any(d => d.Id == dokumentumTipus))
                return string.Empty;
            return Logic.Common.Lokalizacio.Instance.GetUIString("NemMegfeleloDokumentumTipus");
        }

        /// <summary>
        /// A nyomtátvány szám ellenörzése
        /// </summary>
        private static string DokumentumNyomtatvanySzamEllenorzes(int dokumentumTipus, string dokumentumNyomtatvanySzam)
        {
            // a nyomtatvány számra semmilyen ellenőrzés nem lesz a megadott logika szerint
            return string.Empty;
        }

        /// <summary>
        /// Kúldemény dokumentum adat ellenörzése
        /// </summary>
        public static string Adatellenorzes(Model.NemzetkoziKuldemenyDokumentumEntity dokumentum)
        {
            // Checks a bare entity without wrapping it and returns the first message found, in
            // this order: identifier, type, printed form number. An empty result means the entity
            // passed. The dokumentum argument must not be null.
            string errormsg = "";
            errormsg = DokumentumAzonositoSzamEllenorzes(dokumentum.DokumentumAzonositoSzam);
            if (errormsg != "")
                return errormsg;
            errormsg = DokumentumTipusEllenorzes(dokumentum.DokumentumTipus);
            if (errormsg != "")
                return errormsg;
            errormsg = DokumentumNyomtatvanySzamEllenorzes(dokumentum.DokumentumTipus, dokumentum.NyomtatvanySzam);
            return errormsg;

        }
        #endregion

        #region IEditableObject és társai

        public override void Edit()
        {
            // The guard stops a second Edit call from overwriting the snapshot taken at the start
            // of the edit.
            if (!IsInEditMode)
            {
                _Id = this.Id;
                _KuldemenyId = this.KuldemenyId;
                _DokumentumAzonositoSzam = this.DokumentumAzonositoSzam;
                _DokumentumTipus = this.DokumentumTipus;
                _NyomtatvanySzam = this.NyomtatvanySzam;

                base.Edit();
            }
        }

        /// <summary>
        /// Outside edit mode this does nothing.
        /// </summary>
        public override void AcceptChanges()
        {
            // Rögzitjük a változásokat
            if (IsInEditMode)
            {
                base.AcceptChanges();
            }
        }

        /// <summary>
        /// Outside edit mode there is no snapshot, so nothing is restored.
        /// </summary>
        public override void RejectChanges()
        {
            // Visszaállitjuk a szerkesztés előtti állapotot
            if (IsInEditMode)
            {
                // Ha nem új rekordot szerkesztettünk, akkor visszaállitjuk az eredeti értékeket,                 
                if (!IsNew)
                {
                    // DokumentumTipus is restored before NyomtatvanySzam because the type setter
                    // may clear the number; in the reverse order a restored number would be erased
                    // whenever the type changes back.
                    this.Id = _Id;
                    this.KuldemenyId = _KuldemenyId;
                    this.DokumentumAzonositoSzam = _DokumentumAzonositoSzam;
                    this.DokumentumTipus = _DokumentumTipus;
                    this.NyomtatvanySzam = _NyomtatvanySzam;
                }
                // After the values are restored, the edit session is ended through
                // base.AcceptChanges.
                base.AcceptChanges();
            }
        }

        /// <summary>
        /// Visszaadja, hogy az objektum értékei érvénytelenek-e
        /// </summary>
        public override bool IsInvalid
        {
            get
            {
                return (!Validator.ValidateAll().IsValid);
            }
        }
        #endregion

        #region ViewModelBase eseményeinek megvalósítása

        /// <summary>
        /// A mezők validálását végzi
        /// </summary>
        /// <param name="columnName">Property neve</param>
        /// <returns>Üres szöveg vagy a hibaüzenet</returns>
        public string this[string columnName]
        {
            // Each name runs a single check. Any other property name gets an empty string, which
            // the binding reads as no error.
            get
            {
                string result = "";
                if (columnName == "DokumentumAzonositoSzam")
                {
                    result = DokumentumAzonositoSzamEllenorzes(this.DokumentumAzonositoSzam);
                }
                if (columnName == "DokumentumTipus")
                {
                    result = DokumentumTipusEllenorzes(this.DokumentumTipus);
                }
                if (columnName == "NyomtatvanySzam")
                {
                    result = DokumentumNyomtatvanySzamEllenorzes(this.DokumentumTipus, this.NyomtatvanySzam);
                }

                return result;

            }
        }
        public string Error
        {
            get
            {
                return mvvmDataErrorInfoAdapter.Error;
            }
        }

        #endregion ViewModelBase eseményeinek megvalósítása

        #region Viszonyított értékek
        /// <summary>
        /// Display text of the current type, looked up through the shared cache.
        /// </summary>
        public string DokumentumTipusEFJ { get { return GetDokumentumTipusEFJ(this.DokumentumTipus, this.NyomtatvanySzam); } }

        private readonly DataErrorInfoAdapter mvvmDataErrorInfoAdapter;
        #endregion

        //Adatcache a dokumentum típusok listájához
        private static List<Logic.DokumentumTipus> _dokumentumTipusok;
        /// <summary>
        /// Reads the cache without loading it, so an instance must have been built, or
        /// DokumentumTipusEllenorzes called, first. An unknown type gives an empty string. The
        /// NyomtatvanySzam parameter is not used in the lookup.
        /// </summary>
        public static string GetDokumentumTipusEFJ(int DokumentumTipus, string NyomtatvanySzam)
        {
            DokumentumTipus dt = _dokumentumTipusok.FirstOrDefault(d => d.Id == DokumentumTipus);
            if (dt != null)
                return dt.Megnevezes;
            return string.Empty;
        }

        /// <summary>
        /// Does not use the database cache: the integer is cast to the entity's enum, and each
        /// known member maps to its own localized key. Any other number falls to the default branch
        /// and returns an empty string.
        /// </summary>
        public static string GetMegnevezes(int dokumentumTipus)
        {
            switch ((NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok)dokumentumTipus)
            {
                case NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.ProformaSzamla:
                    return Lokalizacio.Instance.GetUIString("DOKUMENTUMTIPUS_PROFORMASZAMLA");
                case NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.KereskedelmiSzamla:
                    return Lokalizacio.Instance.GetUIString("DOKUMENTUMTIPUS_KERESKEDELMISZAMLA");
                case NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.KiviteliEngedely:
                    return Lokalizacio.Instance.GetUIString("DOKUMENTUMTIPUS_KIVITELIENGEDELY");
                case NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.SzarmazasiTanusitvany:
                    return Lokalizacio.Instance.GetUIString("DOKUMENTUMTIPUS_SZARMAZASITANUSITVANY");
                case NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.BehozataliEngedely:
                    return Lokalizacio.Instance.GetUIString("DOKUMENTUMTIPUS_BEHOZATALIENGEDELY");
                default:
                    return "";
            }

        }
    }
}
