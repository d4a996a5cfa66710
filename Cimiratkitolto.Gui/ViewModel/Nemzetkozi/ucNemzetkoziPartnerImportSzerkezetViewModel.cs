/*
 * Lets the user assign an import column identifier to each of fourteen international partner
 * fields, and blocks saving while two fields share a value. Values are loaded from an ImpSzerkezet
 * object through VMFeltolt. Every setter uppercases its value and calls PropertyChangedSpecial,
 * which rebuilds the uniqueness map mcolret, reruns every validation rule and re-raises change
 * notifications for all fields. Each rule reads its entry in mcolret and records a failing field
 * in colRendben; IsRendben is true when that list is empty, and it gates RendbenCommand. Executing
 * the command writes the fields back through ULFeltolt, calls the object's own Mentes and then
 * raises Rendben.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Runtime.CompilerServices;

namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
    class ucNemzetkoziPartnerImportSzerkezetViewModel : ViewModelBase
    {
        //==================================================================
        #region Member Variables

        private readonly List<string> colRendben = new List<string>();
        /// <summary>
        /// Values already claimed during the current OszlopEllenorzes run. It is replaced with a
        /// fresh list at the start of each run, so values from an earlier check never count.
        /// </summary>
        private List<string> colOszlopok = new List<string>();
        /// <summary>
        /// Source of the values shown at construction and target of ULFeltolt on save. It is
        /// readonly, so the same instance serves the view model for its whole life.
        /// </summary>
        private readonly ImpSzerkezet oUL;       
        private string mSORSZAM;
        private string mNEV;
        private string mSZERVEZET;
        private string mORSZAG;
        private string mTELEPULES;
        private string mCIM;
        private string mIRSZAM;
        private string mTELSZAM;
        private string mFAX;
        private string mEMAIL;
        private string mUGYF1;
        private string mUGYF2;
        private string mPARTNERKOD;
        private string mCIMADATMEGJEGYZES;
        private ObservableCollection<OszlopHelper> mOszlopLista;
        /// <summary>
        /// Latest result of OszlopEllenorzes, keyed by the fourteen property names. A value is true
        /// when the field is empty or was the first to claim its value. The rules index it
        /// directly, so it must be rebuilt before Validator.ValidateAll runs.
        /// </summary>
        private Dictionary<string, bool> mcolret;
        #endregion Member Variables
        //==================================================================
        #region Constructors

        public ucNemzetkoziPartnerImportSzerkezetViewModel() : base(false)
        {
            // The column list must exist before the next line hands it to the ImpSzerkezet
            // constructor.
            OszlopListaFeltolt();
            oUL = new ImpSzerkezet(Logic.ImpSzerkezet.ImportTipus.NemzetkoziPartner, mOszlopLista, false);
            // This call comes after oUL is assigned because VMFeltolt reads every field from it.
            PartnerImpSzerkezetInitialize();
        }

        /// <summary>
        /// Wraps an existing import structure. The column list is still built here, but this
        /// constructor does not pass it to the supplied object.
        /// </summary>
        public ucNemzetkoziPartnerImportSzerkezetViewModel(ImpSzerkezet ParimpszerkUL) : base(false)
        {
            OszlopListaFeltolt();
            oUL = ParimpszerkUL;
            PartnerImpSzerkezetInitialize();
        }

        #endregion Constructors
        //==================================================================
        #region Public Properties
        public Dictionary<string, string> GetOszlopMegfeleltetes => oUL.OszlopMegfeleltetes;

        /// <summary>
        /// True only while colRendben is empty. The setter discards the assigned value and only
        /// raises a change notification, so an assignment just makes bindings re-read the getter.
        /// </summary>
        public bool IsRendben
        {
            get { return (colRendben.Count == 0); }
            set { OnPropertyChanged("IsRendben"); }
        }

        /// <summary>
        /// Like the other thirteen field properties, the setter stores null or empty as "" and
        /// anything else uppercased with the current culture. As a result "a" and "A" name the same
        /// column and collide in the uniqueness check. CallerMemberName passes "SORSZAM" to
        /// PropertyChangedSpecial.
        /// </summary>
        public string SORSZAM
        {
            get { return mSORSZAM; }
            set
            {
                // The field is reset before the test, so the setter never stores null.
                mSORSZAM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mSORSZAM = value.ToUpper();
                }

                // This runs even when the value did not change, so every assignment re-checks all
                // fourteen fields.
                PropertyChangedSpecial();
            }
        }

        public string NEV
        {
            get { return mNEV; }
            set
            {
                mNEV = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mNEV = value.ToUpper();
                }

                PropertyChangedSpecial();
            }
        }

        public string SZERVEZET
        {
            get { return mSZERVEZET; }
            set
            {
                mSZERVEZET = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mSZERVEZET = value.ToUpper();
                }

                PropertyChangedSpecial();
            }
        }

        public string ORSZAG
        {
            get { return mORSZAG; }
            set
            {
                mORSZAG = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mORSZAG = value.ToUpper();
                }

                PropertyChangedSpecial();
            }
        }

        public string TELEPULES
        {
            get { return mTELEPULES; }
            set
            {
                mTELEPULES = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mTELEPULES = value.ToUpper();
                }

                PropertyChangedSpecial();
            }
        }

        public string CIM
        {
            get { return mCIM; }
            set
            {
                mCIM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mCIM = value.ToUpper();
                }

                PropertyChangedSpecial();
            }
        }

        public string IRSZAM
        {
            get { return mIRSZAM; }
            set
            {
                mIRSZAM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mIRSZAM = value.ToUpper();
                }

                PropertyChangedSpecial();
            }
        }

        public string TELSZAM
        {
            get { return mTELSZAM; }
            set
            {
                mTELSZAM = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mTELSZAM = value.ToUpper();
                }

                PropertyChangedSpecial();
            }
        }

        public string FAX
        {
            get { return mFAX; }
            set
            {
                mFAX = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mFAX = value.ToUpper();
                }

                PropertyChangedSpecial();
            }
        }

        public string EMAIL
        {
            get { return mEMAIL; }
            set
            {
                mEMAIL = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mEMAIL = value.ToUpper();
                }

                PropertyChangedSpecial();
            }
        }

        public string UGYF1
        {
            get { return mUGYF1; }
            set
            {
                mUGYF1 = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mUGYF1 = value.ToUpper();
                }

                PropertyChangedSpecial();
            }
        }

        public string UGYF2
        {
            get { return mUGYF2; }
            set
            {
                mUGYF2 = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mUGYF2 = value.ToUpper();
                }

                PropertyChangedSpecial();
            }
        }

        public string PARTNERKOD
        {
            get { return mPARTNERKOD; }
            set
            {
                mPARTNERKOD = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mPARTNERKOD = value.ToUpper();
                }

                PropertyChangedSpecial();
            }
        }

        /// <summary>
        /// VMFeltolt loads this property last, so when construction ends mcolret holds the check
        /// made with this name as the field checked last.
        /// </summary>
        public string CIMADATMEGJEGYZES
        {
            get { return mCIMADATMEGJEGYZES; }
            set
            {
                mCIMADATMEGJEGYZES = "";
                if (!string.IsNullOrEmpty(value))
                {
                    mCIMADATMEGJEGYZES = value.ToUpper();
                }

                PropertyChangedSpecial();
            }
        }
        #endregion Public Properties
        //==================================================================
        #region Public RelayCommands
        private RelayCommand rendbenCommand;

        /// <summary>
        /// The command is created on first read and cached. Its can-execute delegate is
        /// RendbenCanExecute, so it is enabled only while no field is flagged.
        /// </summary>
        public RelayCommand RendbenCommand
        {
            get
            {
                if (rendbenCommand == null)
                {
                    rendbenCommand = new RelayCommand(RendbenExecute, RendbenCanExecute);
                }

                return rendbenCommand;
            }
        }

        /// <summary>
        /// Saving happens before Rendben is raised, so handlers see the structure with the current
        /// values already stored.
        /// </summary>
        private void RendbenExecute()
        {
            Mentes();
            OnRendben();
        }

        private bool RendbenCanExecute() => IsRendben;
        #endregion Public RelayCommands
        //==================================================================
        #region Public Events
        public event EventHandler Rendben;
        /// <summary>
        /// Raised with EventArgs.Empty; when there are no subscribers it does nothing.
        /// </summary>
        protected void OnRendben()
        {
            Rendben?.Invoke(this, EventArgs.Empty);
        }

        #endregion Public Events
        //==================================================================
        #region Private Methods
        private bool OszlopErtekHozzaadasa(string ertek)
        {
            // Empty values are never claimed and always count as unique, so any number of fields
            // may stay blank. A non-empty value is claimed the first time it is seen; a later
            // identical value returns false and is not added again.
            bool egyedi = true;
            if (!string.IsNullOrEmpty(ertek))
            {
                if (colOszlopok.Contains(ertek))
                {
                    egyedi = false;
                }
                else
                {
                    colOszlopok.Add(ertek);
                }
            }
            return egyedi;
        }

        /// <summary>
        /// Every field is notified, not only the edited one, because changing one field can create
        /// or clear a duplicate on another. IsRendben is included so its bindings follow the new
        /// state of colRendben.
        /// </summary>
        private void OnPropertyChangedAll()
        {
            OnPropertyChanged("SORSZAM");
            OnPropertyChanged("NEV");
            OnPropertyChanged("SZERVEZET");
            OnPropertyChanged("ORSZAG");
            OnPropertyChanged("TELEPULES");
            OnPropertyChanged("CIM");
            OnPropertyChanged("IRSZAM");
            OnPropertyChanged("TELSZAM");
            OnPropertyChanged("FAX");
            OnPropertyChanged("EMAIL");
            OnPropertyChanged("UGYF1");
            OnPropertyChanged("UGYF2");
            OnPropertyChanged("PARTNERKOD");
            OnPropertyChanged("CIMADATMEGJEGYZES");
            OnPropertyChanged("IsRendben");
        }

        /// <summary>
        /// Pass 0 handles every name except sElso, and pass 1 handles only sElso. Each name is
        /// therefore added exactly once across both passes, and sElso claims its value last. A
        /// repeated name would make Dictionary.Add throw.
        /// </summary>
        private void AddRet(Dictionary<string, bool> colret, string Nev, string propErtek, string sElso, int iFutas)
        {
            if (iFutas == 0)
            {
                if (Nev != sElso)
                {
                    bool egyedi = OszlopErtekHozzaadasa(propErtek);
                    colret.Add(Nev, egyedi);
                }

            }
            else
            {
                if (Nev == sElso)
                {
                    bool egyedi = OszlopErtekHozzaadasa(propErtek);
                    colret.Add(Nev, egyedi);
                }

            }
        }

        /// <summary>
        /// Trace: NEV holds "B" and the user sets CIM to "b", which is stored as "B". In pass 0
        /// every field except CIM is checked, and NEV claims "B" (true). In pass 1 CIM finds "B"
        /// taken (false). The field just edited is the one reported as a duplicate, while the field
        /// that already held the value stays valid.
        /// </summary>
        private Dictionary<string, bool> OszlopEllenorzes(string ElsoNev)
        {
            Dictionary<string, bool> colret = new Dictionary<string, bool>();
            // A fresh list means the check starts with nothing claimed.
            colOszlopok = new List<string>();

            // Two passes, with i equal to 0 and then 1, split by AddRet as described there.
            for (int i = 0; i <= 1; i++)
            {
                AddRet(colret, "SORSZAM", SORSZAM, ElsoNev, i);
                AddRet(colret, "NEV", NEV, ElsoNev, i);
                AddRet(colret, "SZERVEZET", SZERVEZET, ElsoNev, i);
                AddRet(colret, "ORSZAG", ORSZAG, ElsoNev, i);
                AddRet(colret, "TELEPULES", TELEPULES, ElsoNev, i);
                AddRet(colret, "CIM", CIM, ElsoNev, i);
                AddRet(colret, "IRSZAM", IRSZAM, ElsoNev, i);
                AddRet(colret, "TELSZAM", TELSZAM, ElsoNev, i);
                AddRet(colret, "FAX", FAX, ElsoNev, i);
                AddRet(colret, "EMAIL", EMAIL, ElsoNev, i);
                AddRet(colret, "UGYF1", UGYF1, ElsoNev, i);
                AddRet(colret, "UGYF2", UGYF2, ElsoNev, i);
                AddRet(colret, "PARTNERKOD", PARTNERKOD, ElsoNev, i);
                AddRet(colret, "CIMADATMEGJEGYZES", CIMADATMEGJEGYZES, ElsoNev, i);
            }
            return colret;
        }

        
        /// <summary>
        /// The assignment to IsRendben only raises a notification. VMFeltolt then runs all the
        /// setters, which compute mcolret and call ValidateAll before the rules below are added.
        /// One rule per field follows, all with the same shape.
        /// </summary>
        private void PartnerImpSzerkezetInitialize()
        {
            IsRendben = false;
            VMFeltolt();

            // Each rule first withdraws its field from colRendben so an earlier failure does not
            // linger. For a non-empty value it asserts the uniqueness flag from mcolret, with the
            // localized VALIDEUNIQ message, and adds the field back on failure. An empty value
            // returns a default RuleResult and leaves the field out of colRendben.
            Validator.AddRule(() => SORSZAM,
                 delegate
                 {
                     RuleResult result = new RuleResult();

                     colRendben.Remove("SORSZAM");

                     if (!string.IsNullOrEmpty(SORSZAM))
                     {
                         // The lookup needs mcolret to hold "SORSZAM". OszlopEllenorzes adds all
                         // fourteen names on every run, since each name lands in exactly one of
                         // the two passes.
                         result = RuleResult.Assert(mcolret["SORSZAM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                         if (!result.IsValid)
                         {
                             colRendben.Add("SORSZAM");
                         }
                     }
                     return result;
                 });

            Validator.AddRule(() => NEV,
                delegate
                {
                    RuleResult result = new RuleResult();

                    colRendben.Remove("NEV");

                    if (!string.IsNullOrEmpty(NEV))
                    {
                        result = RuleResult.Assert(mcolret["NEV"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                        if (!result.IsValid)
                        {
                            colRendben.Add("NEV");
                        }
                    }
                    return result;
                });

            Validator.AddRule(() => SZERVEZET,
                delegate
                {
                    RuleResult result = new RuleResult();

                    colRendben.Remove("SZERVEZET");

                    if (!string.IsNullOrEmpty(SZERVEZET))
                    {
                        result = RuleResult.Assert(mcolret["SZERVEZET"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                        if (!result.IsValid)
                        {
                            colRendben.Add("SZERVEZET");
                        }
                    }
                    return result;
                });

            Validator.AddRule(() => ORSZAG,
                delegate
                {
                    RuleResult result = new RuleResult();

                    colRendben.Remove("ORSZAG");

                    if (!string.IsNullOrEmpty(ORSZAG))
                    {
                        result = RuleResult.Assert(mcolret["ORSZAG"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                        if (!result.IsValid)
                        {
                            colRendben.Add("ORSZAG");
                        }
                    }
                    return result;
                });

            Validator.AddRule(() => TELEPULES,
                delegate
                {
                    RuleResult result = new RuleResult();

                    colRendben.Remove("TELEPULES");

                    if (!string.IsNullOrEmpty(TELEPULES))
                    {
                        result = RuleResult.Assert(mcolret["TELEPULES"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                        if (!result.IsValid)
                        {
                            colRendben.Add("TELEPULES");
                        }
                    }
                    return result;
                });

            Validator.AddRule(() => CIM,
                delegate
                {
                    RuleResult result = new RuleResult();

                    colRendben.Remove("CIM");

                    if (!string.IsNullOrEmpty(CIM))
                    {
                        result = RuleResult.Assert(mcolret["CIM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                        if (!result.IsValid)
                        {
                            colRendben.Add("CIM");
                        }
                    }
                    return result;
                });

            Validator.AddRule(() => IRSZAM,
                delegate
                {
                    RuleResult result = new RuleResult();

                    colRendben.Remove("IRSZAM");

                    if (!string.IsNullOrEmpty(IRSZAM))
                    {
                        result = RuleResult.Assert(mcolret["IRSZAM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                        if (!result.IsValid)
                        {
                            colRendben.Add("IRSZAM");
                        }
                    }
                    return result;
                });

            Validator.AddRule(() => TELSZAM,
                delegate
                {
                    RuleResult result = new RuleResult();

                    colRendben.Remove("TELSZAM");

                    if (!string.IsNullOrEmpty(TELSZAM))
                    {
                        result = RuleResult.Assert(mcolret["TELSZAM"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                        if (!result.IsValid)
                        {
                            colRendben.Add("TELSZAM");
                        }
                    }
                    return result;
                });

            Validator.AddRule(() => FAX,
                delegate
                {
                    RuleResult result = new RuleResult();

                    colRendben.Remove("FAX");

                    if (!string.IsNullOrEmpty(FAX))
                    {
                        result = RuleResult.Assert(mcolret["FAX"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                        if (!result.IsValid)
                        {
                            colRendben.Add("FAX");
                        }
                    }
                    return result;
                });

            Validator.AddRule(() => EMAIL,
                delegate
                {
                    RuleResult result = new RuleResult();

                    colRendben.Remove("EMAIL");

                    if (!string.IsNullOrEmpty(EMAIL))
                    {
                        result = RuleResult.Assert(mcolret["EMAIL"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                        if (!result.IsValid)
                        {
                            colRendben.Add("EMAIL");
                        }
                    }
                    return result;
                });

            Validator.AddRule(() => UGYF1,
                delegate
                {
                    RuleResult result = new RuleResult();

                    colRendben.Remove("UGYF1");

                    if (!string.IsNullOrEmpty(UGYF1))
                    {
                        result = RuleResult.Assert(mcolret["UGYF1"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                        if (!result.IsValid)
                        {
                            colRendben.Add("UGYF1");
                        }
                    }
                    return result;
                });

            Validator.AddRule(() => UGYF2,
                delegate
                {
                    RuleResult result = new RuleResult();

                    colRendben.Remove("UGYF2");

                    if (!string.IsNullOrEmpty(UGYF2))
                    {
                        result = RuleResult.Assert(mcolret["UGYF2"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                        if (!result.IsValid)
                        {
                            colRendben.Add("UGYF2");
                        }
                    }
                    return result;
                });

            Validator.AddRule(() => PARTNERKOD,
                delegate
                {
                    RuleResult result = new RuleResult();

                    colRendben.Remove("PARTNERKOD");

                    if (!string.IsNullOrEmpty(PARTNERKOD))
                    {
                        result = RuleResult.Assert(mcolret["PARTNERKOD"], Lokalizacio.Instance.GetUIString("VALIDEUNIQ"));
                        if (!result.IsValid)
                        {
                            colRendben.Add("PARTNERKOD");
                        }
                    }
                    return result;
                });

            // The name strings used in Remove, Add and the mcolret key must match the ones in
            // OszlopEllenorzes exactly. Otherwise the dictionary indexer throws, or a flag is
            // never cleared.
            Validator.AddRule(() => CIMADATMEGJEGYZES,
                delegate
                {
                    RuleResult result = new RuleResult();

                    colRendben.Remove("CIMADATMEGJEGYZES");

                    if (!string.IsNullOrEmpty(CIMADATMEGJEGYZES))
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
        /// Copies each field into oUL under a lowercase key. The keys must match those in VMFeltolt
        /// so a saved mapping loads back into the same field. Empty fields are passed as "", never
        /// null.
        /// </summary>
        private void ULFeltolt()
        {
            oUL.SetOszlopAzonosito("sorszam", SORSZAM);
            oUL.SetOszlopAzonosito("nev", NEV);
            oUL.SetOszlopAzonosito("szervezetnev", SZERVEZET);
            oUL.SetOszlopAzonosito("orszagkod", ORSZAG);
            oUL.SetOszlopAzonosito("telepules", TELEPULES);
            oUL.SetOszlopAzonosito("cim", CIM);
            oUL.SetOszlopAzonosito("irsz", IRSZAM);
            oUL.SetOszlopAzonosito("telefonszam", TELSZAM);
            oUL.SetOszlopAzonosito("fax", FAX);
            oUL.SetOszlopAzonosito("email", EMAIL);
            oUL.SetOszlopAzonosito("ugyfeladat_1", UGYF1);
            oUL.SetOszlopAzonosito("ugyfeladat_2", UGYF2);
            oUL.SetOszlopAzonosito("partnerkod", PARTNERKOD);
            oUL.SetOszlopAzonosito("megjegyzes", CIMADATMEGJEGYZES);
        }

        /// <summary>
        /// Each assignment goes through its setter, so loaded values are uppercased and each one
        /// triggers a full uniqueness check and notification round, fourteen in all during
        /// construction.
        /// </summary>
        private void VMFeltolt()
        {
            SORSZAM = oUL.GetOszlopAzonosito("sorszam");
            NEV = oUL.GetOszlopAzonosito("nev");
            SZERVEZET = oUL.GetOszlopAzonosito("szervezetnev");
            ORSZAG = oUL.GetOszlopAzonosito("orszagkod");
            TELEPULES = oUL.GetOszlopAzonosito("telepules");
            CIM = oUL.GetOszlopAzonosito("cim");
            IRSZAM = oUL.GetOszlopAzonosito("irsz");
            TELSZAM = oUL.GetOszlopAzonosito("telefonszam");
            FAX = oUL.GetOszlopAzonosito("fax");
            EMAIL = oUL.GetOszlopAzonosito("email");
            UGYF1 = oUL.GetOszlopAzonosito("ugyfeladat_1");
            UGYF2 = oUL.GetOszlopAzonosito("ugyfeladat_2");
            PARTNERKOD = oUL.GetOszlopAzonosito("partnerkod");
            CIMADATMEGJEGYZES = oUL.GetOszlopAzonosito("megjegyzes");
        }

        /// <summary>
        /// ULFeltolt runs first so oUL holds the current values when its own Mentes runs. This
        /// method does not test IsRendben itself; only the command's can-execute delegate does.
        /// </summary>
        private void Mentes()
        {
            ULFeltolt();
            oUL.Mentes();
        }

        /// <summary>
        /// Builds a new collection from the GlobalStatic column set, replacing any previous list.
        /// </summary>
        private void OszlopListaFeltolt()
        {
            mOszlopLista = new ObservableCollection<OszlopHelper>();
            foreach (OszlopHelper helper in GlobalStatic.GetNemzetkoziPartnerOszlopokSzerkezet())
            {
                mOszlopLista.Add(helper);
            }
        }

        #endregion Private Methods
        //==================================================================
        #region Helper Methods

        private void PropertyChangedSpecial([CallerMemberName]string PropertyName = null)
        {
            // The edited field is notified first. Then mcolret is rebuilt with that field checked
            // last, validation runs, and all fields are notified. The rebuild must come before
            // ValidateAll because the rules read mcolret.
            OnPropertyChanged(PropertyName);

            // If PropertyName is not one of the fourteen names, pass 1 adds nothing and every
            // field is checked in declaration order during pass 0.
            mcolret = OszlopEllenorzes(PropertyName);
            Validator.ValidateAll();
            OnPropertyChangedAll();
        }

        #endregion Helper Methods
        //==================================================================
    }
}
