/*
 * Backs an editor that maps each of sixteen partner-import fields, such as serial number, name,
 * address parts, email and phone, to a source column identifier held in an ImpSzerkezet object.
 * Every property setter upper-cases its value and calls PropertyChangedSpecial. That method
 * rebuilds a map of which fields repeat a column already used by another field, reruns every
 * validation rule, and re-raises change notifications for all fields. The rules add a field name
 * to colRendben when that field is a duplicate and remove it otherwise. IsRendben is true only
 * while colRendben is empty, and it gates RendbenCommand. Running that command copies all sixteen
 * values back into ImpSzerkezet, saves it through ImpSzerkezet.Mentes, and then raises the Rendben
 * event.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// View model for the partner import structure editor; it keeps its own upper-cased copy of
    /// each column mapping and writes them to oUL only when saving.
    /// </summary>
    internal class ucPartnerImportSzerkezetViewModel : ViewModelBase
    {
        #region constructors
        /// <summary>
        /// Creates a new partner-type ImpSzerkezet from the partner column list, then loads its
        /// current mappings into the properties.
        /// </summary>
        public ucPartnerImportSzerkezetViewModel()
            : base(false)
        {
            OszlopListaFeltolt();
            // OszlopListaFeltolt must run first, because mOszlopLista is passed into the new
            // ImpSzerkezet here.
            this.oUL = new ImpSzerkezet(ImpSzerkezet.ImportTipus.Partner, mOszlopLista, false);
            PartnerImpSzerkezetInitialize();
        }
        /// <summary>
        /// Wraps an existing ImpSzerkezet supplied by the caller, so the editor starts from that
        /// object's current column mappings.
        /// </summary>
        public ucPartnerImportSzerkezetViewModel(ImpSzerkezet ParimpszerkUL)
            : base(false)
        {
            OszlopListaFeltolt();
            this.oUL = ParimpszerkUL;
            PartnerImpSzerkezetInitialize();
        }
        #endregion

        #region Properties

        /// <summary>
        /// The logic object that this view model reads mappings from (VMFeltolt) and writes them
        /// back to (ULFeltolt, then Mentes); both constructors assign it before any property is
        /// set.
        /// </summary>
        readonly ImpSzerkezet oUL;
        /// <summary>
        /// Names of the properties whose validation rule failed on the last validation; a rule
        /// removes its own name before checking, so each name appears at most once.
        /// </summary>
        readonly List<string> colRendben = new List<string>();
        /// <summary>
        /// Passes through the mapping dictionary owned by oUL; it reflects saved values only after
        /// Mentes has called ULFeltolt.
        /// </summary>
        public Dictionary<string, string> GetOszlopMegfeleltetes { get { return oUL.OszlopMegfeleltetes; } }

        /// <summary>
        /// Ready state for saving: true when no field is listed in colRendben.
        /// </summary>
        public bool IsRendben
        {
            get { return colRendben.Count == 0; }
            // The assigned value is ignored; setting this property only raises a change
            // notification, so that bindings and the command re-read the computed getter.
            set { OnPropertyChanged("IsRendben"); }
        }

        private string mSORSZAM;
        /// <summary>
        /// Column identifier for the serial number field; all sixteen mapping properties below
        /// follow this same setter pattern.
        /// </summary>
        public string SORSZAM
        {
            get { return mSORSZAM; }
            set
            {
                // Null or empty input is stored as "", and anything else is upper-cased, so "a"
                // and "A" count as the same column when duplicates are checked.
                mSORSZAM = "";
                if (!string.IsNullOrEmpty(value))
                    mSORSZAM = value.ToUpper();

                // Routes through PropertyChangedSpecial rather than a plain notification, so any
                // edit also rechecks every other field for column clashes.
                PropertyChangedSpecial("SORSZAM");
            }
        }

        private string mNEV;
        public string NEV
        {
            get { return mNEV; }
            set
            {
                mNEV = "";
                if (!string.IsNullOrEmpty(value))
                    mNEV = value.ToUpper();

                PropertyChangedSpecial("NEV");
            }
        }

        private string mKEZBMOD;
        public string KEZBMOD
        {
            get { return mKEZBMOD; }
            set
            {
                mKEZBMOD = "";
                if (!string.IsNullOrEmpty(value))
                    mKEZBMOD = value.ToUpper();

                PropertyChangedSpecial("KEZBMOD");
            }
        }

        private string mIRSZAM;
        public string IRSZAM
        {
            get { return mIRSZAM; }
            set
            {
                mIRSZAM = "";
                if (!string.IsNullOrEmpty(value))
                    mIRSZAM = value.ToUpper();

                PropertyChangedSpecial("IRSZAM");
            }
        }
        private string mTELEPULES;
        public string TELEPULES
        {
            get { return mTELEPULES; }
            set
            {
                mTELEPULES = "";
                if (!string.IsNullOrEmpty(value))
                    mTELEPULES = value.ToUpper();

                PropertyChangedSpecial("TELEPULES");
            }
        }
        private string mCIM;
        public string CIM
        {
            get { return mCIM; }
            set
            {
                mCIM = "";
                if (!string.IsNullOrEmpty(value))
                    mCIM = value.ToUpper();

                PropertyChangedSpecial("CIM");
            }
        }
        private string mUGYF1;
        public string UGYF1
        {
            get { return mUGYF1; }
            set
            {
                mUGYF1 = "";
                if (!string.IsNullOrEmpty(value))
                    mUGYF1 = value.ToUpper();

                PropertyChangedSpecial("UGYF1");
            }
        }
        private string mUGYF2;
        public string UGYF2
        {
            get { return mUGYF2; }
            set
            {
                mUGYF2 = "";
                if (!string.IsNullOrEmpty(value))
                    mUGYF2 = value.ToUpper();

                PropertyChangedSpecial("UGYF2");
            }
        }
        private string mEMAIL;
        public string EMAIL
        {
            get { return mEMAIL; }
            set
            {
                mEMAIL = "";
                if (!string.IsNullOrEmpty(value))
                    mEMAIL = value.ToUpper();

                PropertyChangedSpecial("EMAIL");
            }
        }
        private string mTELSZAM;
        public string TELSZAM
        {
            get { return mTELSZAM; }
            set
            {
                mTELSZAM = "";
                if (!string.IsNullOrEmpty(value))
                    mTELSZAM = value.ToUpper();

                PropertyChangedSpecial("TELSZAM");
            }
        }
        private string mPARTNERKOD;
        public string PARTNERKOD
        {
            get { return mPARTNERKOD; }
            set
            {
                mPARTNERKOD = "";
                if (!string.IsNullOrEmpty(value))
                    mPARTNERKOD = value.ToUpper();

                PropertyChangedSpecial("PARTNERKOD");
            }
        }
        private string mCIMKOZTNEV;
        public string CIMKOZTNEV
        {
            get { return mCIMKOZTNEV; }
            set
            {
                mCIMKOZTNEV = "";
                if (!string.IsNullOrEmpty(value))
                    mCIMKOZTNEV = value.ToUpper();

                PropertyChangedSpecial("CIMKOZTNEV");
            }
        }
        private string mCIMKOZTJELLEG;
        public string CIMKOZTJELLEG
        {
            get { return mCIMKOZTJELLEG; }
            set
            {
                mCIMKOZTJELLEG = "";
                if (!string.IsNullOrEmpty(value))
                    mCIMKOZTJELLEG = value.ToUpper();

                PropertyChangedSpecial("CIMKOZTJELLEG");
            }
        }
        private string mCIMKOZTHSZ;
        public string CIMKOZTHSZ
        {
            get { return mCIMKOZTHSZ; }
            set
            {
                mCIMKOZTHSZ = "";
                if (!string.IsNullOrEmpty(value))
                    mCIMKOZTHSZ = value.ToUpper();

                PropertyChangedSpecial("CIMKOZTHSZ");
            }
        }
        private string mKEZBESITESIHELY;
        public string KEZBESITESIHELY
        {
            get { return mKEZBESITESIHELY; }
            set
            {
                mKEZBESITESIHELY = "";
                if (!string.IsNullOrEmpty(value))
                    mKEZBESITESIHELY = value.ToUpper();

                PropertyChangedSpecial("KEZBESITESIHELY");
            }
        }
        private string mCIMADATMEGJEGYZES;
        public string CIMADATMEGJEGYZES
        {
            get { return mCIMADATMEGJEGYZES; }
            set
            {
                mCIMADATMEGJEGYZES = "";
                if (!string.IsNullOrEmpty(value))
                    mCIMADATMEGJEGYZES = value.ToUpper();

                PropertyChangedSpecial("CIMADATMEGJEGYZES");
            }
        }

        /// <summary>
        /// Partner column definitions from GlobalStatic, copied into an ObservableCollection when
        /// the object is built.
        /// </summary>
        private ObservableCollection<OszlopHelper> mOszlopLista;

        /// <summary>
        /// Scratch list of non-empty column values already seen during one OszlopEllenorzes run;
        /// OszlopEllenorzes resets it at the start of each run.
        /// </summary>
        List<string> colOszlopok = new List<string>();
        #endregion

        #region Methods
        /// <summary>
        /// Returns false when ertek is already in colOszlopok, which marks a duplicate; otherwise
        /// it records ertek and returns true. Empty or null values always return true and are never
        /// recorded, so unassigned fields never clash with each other.
        /// </summary>
        private bool OszlopErtekHozzaadasa(string ertek)
        {
            bool ret = true;
            if (!string.IsNullOrEmpty(ertek))
            {
                if (colOszlopok.Contains(ertek))
                {
                    ret = false;
                }
                else
                {
                    colOszlopok.Add(ertek);
                }
            }
            return ret;
        }
        /// <summary>
        /// Raises notifications for all sixteen mapping properties and IsRendben, so each field's
        /// validation error display and the save state refresh after any single edit.
        /// </summary>
        private void OnPropertyChangedAll()
        {
            OnPropertyChanged("SORSZAM");
            OnPropertyChanged("NEV");
            OnPropertyChanged("KEZBMOD");
            OnPropertyChanged("IRSZAM");
            OnPropertyChanged("TELEPULES");
            OnPropertyChanged("CIM");
            OnPropertyChanged("UGYF1");
            OnPropertyChanged("UGYF2");
            OnPropertyChanged("EMAIL");
            OnPropertyChanged("TELSZAM");
            OnPropertyChanged("PARTNERKOD");
            OnPropertyChanged("CIMKOZTNEV");
            OnPropertyChanged("CIMKOZTJELLEG");
            OnPropertyChanged("CIMKOZTHSZ");
            OnPropertyChanged("CIMADATMEGJEGYZES");
            OnPropertyChanged("KEZBESITESIHELY");
            OnPropertyChanged("IsRendben");
        }
        /// <summary>
        /// Latest uniqueness result per property name (true means unique), produced by
        /// OszlopEllenorzes and read by every validation rule; it stays null until the first
        /// PropertyChangedSpecial call.
        /// </summary>
        Dictionary<string, bool> mcolret;
        /// <summary>
        /// Adds one uniqueness entry during the pass selected by iFutas. Pass 0 handles every field
        /// except sElso, and pass 1 handles only sElso, so each name is added exactly once and
        /// Dictionary.Add never sees a duplicate key. Any other iFutas adds nothing.
        /// </summary>
        private void AddRet(Dictionary<string, bool> colret, string Nev, string propErtek, string sElso, int iFutas)
        {
            bool ertek;
            switch (iFutas)
            {
                case 0:
                    if (Nev != sElso)
                    {
                        ertek = OszlopErtekHozzaadasa(propErtek);
                        colret.Add(Nev, ertek);
                    }
                    break;
                case 1:
                    if (Nev == sElso)
                    {
                        ertek = OszlopErtekHozzaadasa(propErtek);
                        colret.Add(Nev, ertek);
                    }
                    break;
                default:
                    break;
            }
        }
        /// <summary>
        /// Builds the uniqueness map, checking the field named ElsoNev last so that, in a clash,
        /// the field just edited gets false and the field already using that column keeps true.
        /// Example: IRSZAM is "C" and the user sets NEV to "C". Pass 0 records "C" for IRSZAM
        /// (true), and pass 1 finds "C" again for NEV (false), so only NEV is flagged. Among other
        /// clashing fields, the one later in the listed order is flagged.
        /// </summary>
        private Dictionary<string, bool> OszlopEllenorzes(string ElsoNev)
        {
            Dictionary<string, bool> colret = new Dictionary<string, bool>();
            // Resets the seen-values list so results from an earlier run do not count as
            // duplicates.
            colOszlopok = new List<string>();
            // Exactly two passes: i = 0 covers all fields except ElsoNev, and i = 1 covers ElsoNev
            // alone. If ElsoNev matches no listed name, pass 0 already adds all sixteen entries.
            for (int i = 0; i <= 1; i++)
            {
                AddRet(colret, "SORSZAM", SORSZAM, ElsoNev, i);
                AddRet(colret, "NEV", NEV, ElsoNev, i);
                AddRet(colret, "KEZBMOD", KEZBMOD, ElsoNev, i);
                AddRet(colret, "IRSZAM", IRSZAM, ElsoNev, i);
                AddRet(colret, "TELEPULES", TELEPULES, ElsoNev, i);
                AddRet(colret, "CIM", CIM, ElsoNev, i);
                AddRet(colret, "UGYF1", UGYF1, ElsoNev, i);
                AddRet(colret, "UGYF2", UGYF2, ElsoNev, i);
                AddRet(colret, "EMAIL", EMAIL, ElsoNev, i);
                AddRet(colret, "TELSZAM", TELSZAM, ElsoNev, i);
                AddRet(colret, "PARTNERKOD", PARTNERKOD, ElsoNev, i);
                AddRet(colret, "CIMKOZTNEV", CIMKOZTNEV, ElsoNev, i);
                AddRet(colret, "CIMKOZTJELLEG", CIMKOZTJELLEG, ElsoNev, i);
                AddRet(colret, "CIMKOZTHSZ", CIMKOZTHSZ, ElsoNev, i);
                AddRet(colret, "CIMADATMEGJEGYZES", CIMADATMEGJEGYZES, ElsoNev, i);
                AddRet(colret, "KEZBESITESIHELY", KEZBESITESIHELY, ElsoNev, i);
            }
            return colret;
        }
        /// <summary>
        /// Loads the mappings from oUL and then registers one uniqueness rule per field.
        /// </summary>
        private void PartnerImpSzerkezetInitialize()
        {
            // Only raises a notification, because the setter discards the value; the result still
            // comes from colRendben.
            IsRendben = false;
            // Runs before the rules are registered. Each assignment here goes through
            // PropertyChangedSpecial, so mcolret is filled before any rule below can index into
            // it.
            VMFeltolt();

            // Each rule has the same shape: clear its own entry from colRendben, skip empty
            // values, and otherwise assert the field's mcolret entry, using the localized
            // VALIDEUNIQ text as the message.
            Validator.AddRule(
                () => this.SORSZAM,
                () =>
                {
                    var result = new RuleResult();
                    // Removing first keeps colRendben accurate when a field that used to clash
                    // becomes unique or empty.
                    colRendben.Remove("SORSZAM");

                    // An unassigned column is allowed, so the default RuleResult, which the rule
                    // leaves unchanged, counts as valid and nothing is added to colRendben.
                    if (!string.IsNullOrEmpty(this.SORSZAM))
                    {
                            // Looks up the map entry under the property name; OszlopEllenorzes
                            // always fills every key, so this lookup succeeds once mcolret is set.
                            result = RuleResult.Assert(mcolret["SORSZAM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                        if (!result.IsValid)
                        {
                            // Recording the failure here is what makes IsRendben false and
                            // disables RendbenCommand.
                            colRendben.Add("SORSZAM");
                        }
                    }
                    return result;

                });

            Validator.AddRule(
                 () => this.NEV,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("NEV");

                     if (!string.IsNullOrEmpty(this.NEV))
                     {
                         result = RuleResult.Assert(mcolret["NEV"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("NEV");
                         }

                     }

                     return result;
                 });

            Validator.AddRule(
                 () => this.TELEPULES,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("TELEPULES");

                     if (!string.IsNullOrEmpty(this.TELEPULES))
                     {
                         result = RuleResult.Assert(mcolret["TELEPULES"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("TELEPULES");
                         }

                     }
                     return result;
                 });
            // Rules are registered in a different order from the fields in OszlopEllenorzes; this
            // has no effect, because each rule reads and writes only its own name in mcolret and
            // colRendben.
            Validator.AddRule(
                 () => this.KEZBMOD,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("KEZBMOD");

                     if (!string.IsNullOrEmpty(this.KEZBMOD))
                     {
                         result = RuleResult.Assert(mcolret["KEZBMOD"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("KEZBMOD");
                         }

                     }

                     return result;
                 });
            Validator.AddRule(
                 () => this.CIM,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("CIM");

                     if (!string.IsNullOrEmpty(this.CIM))
                     {
                         result = RuleResult.Assert(mcolret["CIM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("CIM");
                         }

                     }
                     return result;
                 });
            Validator.AddRule(
                 () => this.IRSZAM,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("IRSZAM");

                     if (!string.IsNullOrEmpty(this.IRSZAM))
                     {
                         result = RuleResult.Assert(mcolret["IRSZAM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("IRSZAM");
                         }
                     }
                     return result;
                 });
            Validator.AddRule(
                 () => this.TELSZAM,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("TELSZAM");

                     if (!string.IsNullOrEmpty(this.TELSZAM))
                     {
                         result = RuleResult.Assert(mcolret["TELSZAM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("TELSZAM");
                         }

                     }
                     return result;
                 });
            Validator.AddRule(
                 () => this.EMAIL,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("EMAIL");

                     if (!string.IsNullOrEmpty(this.EMAIL))
                     {
                         result = RuleResult.Assert(mcolret["EMAIL"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("EMAIL");
                         }

                     }
                     return result;
                 });
            Validator.AddRule(
                 () => this.UGYF1,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("UGYF1");

                     if (!string.IsNullOrEmpty(this.UGYF1))
                     {
                         result = RuleResult.Assert(mcolret["UGYF1"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("UGYF1");
                         }
                     }
                     return result;
                 });
            Validator.AddRule(
                 () => this.UGYF2,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("UGYF2");

                     if (!string.IsNullOrEmpty(this.UGYF2))
                     {
                         result = RuleResult.Assert(mcolret["UGYF2"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("UGYF2");
                         }

                     }
                     return result;
                 });
            Validator.AddRule(
                 () => this.PARTNERKOD,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("PARTNERKOD");

                     if (!string.IsNullOrEmpty(this.PARTNERKOD))
                     {
                         result = RuleResult.Assert(mcolret["PARTNERKOD"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("PARTNERKOD");
                         }

                     }
                     return result;
                 });
            Validator.AddRule(
                 () => this.CIMKOZTNEV,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("CIMKOZTNEV");

                     if (!string.IsNullOrEmpty(this.CIMKOZTNEV))
                     {
                         result = RuleResult.Assert(mcolret["CIMKOZTNEV"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("CIMKOZTNEV");
                         }

                     }
                     return result;
                 });
            Validator.AddRule(
                 () => this.CIMKOZTJELLEG,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("CIMKOZTJELLEG");

                     if (!string.IsNullOrEmpty(this.CIMKOZTJELLEG))
                     {
                         result = RuleResult.Assert(mcolret["CIMKOZTJELLEG"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("CIMKOZTJELLEG");
                         }
                     }
                     return result;
                 });
            Validator.AddRule(
                 () => this.CIMKOZTHSZ,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("CIMKOZTHSZ");

                     if (!string.IsNullOrEmpty(this.CIMKOZTHSZ))
                     {
                         result = RuleResult.Assert(mcolret["CIMKOZTHSZ"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("CIMKOZTHSZ");
                         }

                     }
                     return result;
                 });
            Validator.AddRule(
                 () => this.KEZBESITESIHELY,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("KEZBESITESIHELY");

                     if (!string.IsNullOrEmpty(this.KEZBESITESIHELY))
                     {
                         result = RuleResult.Assert(mcolret["KEZBESITESIHELY"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("KEZBESITESIHELY");
                         }
                     }

                     return result;
                 });
            // The last rule; together with the others it covers the same sixteen names that
            // OszlopEllenorzes and OnPropertyChangedAll use, and a new mapping field must be added
            // in all of these places.
            Validator.AddRule(
                 () => this.CIMADATMEGJEGYZES,
                 () =>
                 {
                     var result = new RuleResult();
                     colRendben.Remove("CIMADATMEGJEGYZES");

                     if (!string.IsNullOrEmpty(this.CIMADATMEGJEGYZES))
                     {
                         result = RuleResult.Assert(mcolret["CIMADATMEGJEGYZES"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("CIMADATMEGJEGYZES");
                         }

                     }
                     return result;
                 });
        }

        /// <summary>
        /// A megjelenítő objektumról a propertykat feltölti a logicba
        /// </summary>
        private void ULFeltolt()
        {
            // Writes each property into oUL under its logic-side key; these keys differ from the
            // property names (for example "irsz" for IRSZAM), so the pairs here must match those
            // read in VMFeltolt.
            oUL.SetOszlopAzonosito("sorszam", this.SORSZAM);
            oUL.SetOszlopAzonosito("nev", this.NEV);
            oUL.SetOszlopAzonosito("telepules", this.TELEPULES);
            oUL.SetOszlopAzonosito("kezbesitesi_mod", this.KEZBMOD);
            oUL.SetOszlopAzonosito("cim", this.CIM);
            oUL.SetOszlopAzonosito("irsz", this.IRSZAM);
            oUL.SetOszlopAzonosito("telefonszam", this.TELSZAM);
            oUL.SetOszlopAzonosito("email", this.EMAIL);
            oUL.SetOszlopAzonosito("ugyfeladat_1", this.UGYF1);
            oUL.SetOszlopAzonosito("ugyfeladat_2", this.UGYF2);
            oUL.SetOszlopAzonosito("partnerkod", this.PARTNERKOD);
            oUL.SetOszlopAzonosito("kozterulet_nev", this.CIMKOZTNEV);
            oUL.SetOszlopAzonosito("kozterulet_jelleg", this.CIMKOZTJELLEG);
            oUL.SetOszlopAzonosito("kozterulet_hsz", this.CIMKOZTHSZ);
            oUL.SetOszlopAzonosito("kezbesito_hely", this.KEZBESITESIHELY);
            oUL.SetOszlopAzonosito("megjegyzes", this.CIMADATMEGJEGYZES);
        }
        /// <summary>
        /// A ViewModel feltöltése a logicból
        /// </summary>
        private void VMFeltolt()
        {
            // Each assignment goes through a setter, so every value read from oUL is upper-cased
            // (null becomes ""), and each one triggers a full uniqueness check and validation
            // pass.
            this.SORSZAM = oUL.GetOszlopAzonosito("sorszam");
            this.NEV = oUL.GetOszlopAzonosito("nev");
            this.TELEPULES = oUL.GetOszlopAzonosito("telepules");
            this.KEZBMOD = oUL.GetOszlopAzonosito("kezbesitesi_mod");
            this.CIM = oUL.GetOszlopAzonosito("cim");
            this.IRSZAM = oUL.GetOszlopAzonosito("irsz");
            this.TELSZAM = oUL.GetOszlopAzonosito("telefonszam");
            this.EMAIL = oUL.GetOszlopAzonosito("email");
            this.UGYF1 = oUL.GetOszlopAzonosito("ugyfeladat_1");
            this.UGYF2 = oUL.GetOszlopAzonosito("ugyfeladat_2");
            this.PARTNERKOD = oUL.GetOszlopAzonosito("partnerkod");
            this.CIMKOZTNEV = oUL.GetOszlopAzonosito("kozterulet_nev");
            this.CIMKOZTJELLEG = oUL.GetOszlopAzonosito("kozterulet_jelleg");
            this.CIMKOZTHSZ = oUL.GetOszlopAzonosito("kozterulet_hsz");
            this.KEZBESITESIHELY = oUL.GetOszlopAzonosito("kezbesito_hely");
            this.CIMADATMEGJEGYZES = oUL.GetOszlopAzonosito("megjegyzes");
        }
        /// <summary>
        /// BL mentése
        /// </summary>
        private void Mentes()
        {
            // Copies the edited values into oUL first, so that oUL.Mentes saves the current screen
            // state rather than the values loaded at construction.
            ULFeltolt();
            oUL.Mentes();
        }

        private void OszlopListaFeltolt()
        {
            // A new collection is created on each call rather than appending to an existing one.
            mOszlopLista = new ObservableCollection<OszlopHelper>();
            // The order of columns from GlobalStatic is kept.
            foreach (OszlopHelper oszlophelp in GlobalStatic.GetPartnerOszlopokSzerkezet())
            {
                mOszlopLista.Add(oszlophelp);
            }
        }

        private void PropertyChangedSpecial(string PropertyName)
        {
            // Notifies the edited property itself before the shared recheck below.
            OnPropertyChanged(PropertyName);
            // Rebuilds the uniqueness map with the edited property checked last, so that the
            // edited field, rather than its earlier rival, is the one reported as a duplicate.
            mcolret = OszlopEllenorzes(PropertyName);
            // Reruns every registered rule against the new map, because one edit can create or
            // clear a clash on a different field.
            this.Validator.ValidateAll();
            // Refreshes all fields and IsRendben after validation, so that error displays and the
            // command state reflect the new colRendben.
            OnPropertyChangedAll();
        }

        #endregion


        #region Command

        /// <summary>
        /// Created lazily by the RendbenCommand getter and reused on every later read.
        /// </summary>
        private RelayCommand rendbenCommand;
        public RelayCommand RendbenCommand
        {
            get
            {
                // The same instance is returned after the first read, so all bindings share one
                // command.
                if (this.rendbenCommand == null)
                {
                    this.rendbenCommand = new RelayCommand(this.RendbenExecute, this.RendbenCanExecute);
                }

                return this.rendbenCommand;
            }
        }

        /// <summary>
        /// Menti a szerkezetet, majd jelzi a Rendben eseményt.
        /// </summary>
        private void RendbenExecute()
        {
            // Pushes the current values into oUL and saves them before listeners are told.
            Mentes();
            // Listeners are notified only after Mentes returns; if saving throws, the event is not
            // raised.
            OnRendben();
        }
        /// <summary>
        /// A funkciógomb engedelyezese
        /// </summary>
        private bool RendbenCanExecute()
        {
            // Allows saving only when no field currently fails its uniqueness rule.
            return IsRendben;
        }
        #endregion

        #region Event
        /// <summary>
        /// Raised after a successful save from RendbenCommand, with this view model as sender and
        /// empty arguments.
        /// </summary>
        public event EventHandler Rendben;
        protected void OnRendben()
        {
            // The event is invoked only when there are subscribers, so raising it with none
            // attached does nothing.
            if (Rendben != null)
            {
                Rendben(this, EventArgs.Empty);
            }
        }
        #endregion
    }
}
