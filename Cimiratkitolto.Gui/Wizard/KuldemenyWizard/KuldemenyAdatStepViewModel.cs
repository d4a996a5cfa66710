/*
 * Drives one wizard step that edits a Kuldemeny held in the shared KuldemenyWizardModel: numeric
 * text fields (Tomeg, Ertek, Utanvetel and three sizes), OrzesiIdo, Fixnap, Idoablak, Hulladek and
 * a grid of toggle panels keyed by Kulonszolgaltatas codes. Most edits write straight to
 * BusinessObject.Kuldemeny, rerun BusinessObject.Dijszamitas, whose non-empty string result is
 * handled as an error, and then call KepernyoFrissit. That refresh rebuilds the selectable,
 * inherited and visible code sets, sets each panel's checked, visible and enabled state, and
 * raises change notifications so the bound getters are read again. Panel events are subscribed in
 * BeforeShow and dropped on cancel, on back and on a successful finish. OnFinish saves the partner
 * and the item, can make copies through KuldemenyMasolasManager, and saves the feladojegyzek.
 */
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;
using Cimiratkitolto.Logic.Common;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard
{
    /// <summary>
    /// Keeps two layers of state: string backing fields hold what the text boxes show, while the
    /// parsed integers live on BusinessObject.Kuldemeny, which the rules, the fee calculation and
    /// the save read.
    /// </summary>
    class KuldemenyAdatStepViewModel : WizardStepViewModelBase<KuldemenyWizardModel>
    {
        #region members and constructors *************************************

        /// <summary>
        /// Set true by UserDataChanged and false by UserDataUpdated, which every numeric setter
        /// calls at its end; OnFinish polls it before saving.
        /// </summary>
        private bool _bUserUpdateInProgress = false;
        /// <summary>
        /// Guards _bUserUpdateInProgress; all three accessors take this lock so a read and a write
        /// from different threads never interleave.
        /// </summary>
        private readonly object _lockDataChanged = new object();
        /// <summary>
        /// Panel models keyed by service code, filled once by InitKulonszolgaltatasPanel. The keys
        /// K_IDO and K_IDO1 must exist, because SetLathatokulonszolgaltatasok indexes them directly
        /// and would throw KeyNotFoundException otherwise.
        /// </summary>
        private Dictionary<string, ucKulonszolgaltatasPanelModel> _kulonszolgaltatasPanelItems;

        public KuldemenyAdatStepViewModel(KuldemenyWizardModel businessObject) :
            base(businessObject)
        {
            // In Modositas and Javitas modes the display strings are seeded from the stored item
            // so the fields open filled in; other modes start with null strings until BeforeShow
            // sets them.
            if (businessObject.VarazsloMod == KuldemenyWizardMode.Modositas ||
                businessObject.VarazsloMod == KuldemenyWizardMode.Javitas)
            {
                // ToString on a zero value gives "0" here, unlike BeforeShow, which turns zero
                // into an empty string.
                _ertek = businessObject.Kuldemeny.Ertek.ToString();
                _utanvetel = businessObject.Kuldemeny.Utanvetel.ToString();

                // A size of zero or below is shown as empty, so the rule that needs all size
                // fields on a "CS" item sees the field as not filled in.
                _meretx = businessObject.Kuldemeny.MeretX > 0 ? businessObject.Kuldemeny.MeretX.ToString() : string.Empty;
                _merety = businessObject.Kuldemeny.MeretY > 0 ? businessObject.Kuldemeny.MeretY.ToString() : string.Empty;
                _meretz = businessObject.Kuldemeny.MeretZ > 0 ? businessObject.Kuldemeny.MeretZ.ToString() : string.Empty;

                // The stored category is captured first because SetMeretKategoria overwrites both
                // the view-model and the model value. Example: stored category "M" with sizes 10,
                // 20, 0 becomes "-" in SetMeretKategoria, then is put back to "M" below, so a
                // stored non-null category wins over the computed one.
                var taroltMeretKategoria = businessObject.Kuldemeny.MeretKategoria;
                SetMeretKategoria();

                if (taroltMeretKategoria != null)
                {
                    MeretKategoria = taroltMeretKategoria;
                }
            }
            // Rules must be registered before ValidateAll below runs, otherwise that first pass
            // would find nothing to check.
            InitRules();
            // Builds the panel dictionary and the public panel properties; HookResources in
            // BeforeShow relies on these properties being non-null.
            InitKulonszolgaltatasPanel();
            Validator.ValidateAll();
        }
        #endregion

        #region properties and commands **************************************

        #region overrides

        public override string DisplayName => Lokalizacio.Instance.GetUIString("KULDEMENY_SV_KULDEMENY_ADATOK");

        public override void WizardOnNext()
        {
        }
        #endregion

        public bool IsRendben
        {
            // True only while colRendben is empty. The setter ignores the assigned value and just
            // raises the notification, so assignments in ValidateOnPropertyChanged only make the
            // binding re-read this getter.
            get { return colRendben.Count == 0; }
            set
            {
                OnPropertyChanged("IsRendben");
            }
        }

        readonly List<string> colRendben = new List<string>();

        /// <summary>
        /// Holds the last Dijszamitas result stored by ValidateOnPropertyChanged. The value rules
        /// pass a non-empty text to GetUIString as a localization key and fail with it; BeforeShow
        /// clears it.
        /// </summary>
        string BriteviaHiba = string.Empty;

        /// <summary>
        /// Bindable aliases for entries of _kulonszolgaltatasPanelItems, assigned in
        /// InitKulonszolgaltatasPanel; HookResources and UnhookResources subscribe through them, so
        /// reassigning one would leave the old panel hooked.
        /// </summary>
        public ucKulonszolgaltatasPanelModel Idogarancia { get; set; }
        public ucKulonszolgaltatasPanelModel AtfutasiIdo1 { get; set; }
        public ucKulonszolgaltatasPanelModel AlkalmiAtvevo { get; set; }
        public ucKulonszolgaltatasPanelModel SajatKezbe { get; set; }
        public ucKulonszolgaltatasPanelModel Terjedelmes { get; set; }
        public ucKulonszolgaltatasPanelModel EgyediKezeles { get; set; }
        public ucKulonszolgaltatasPanelModel Szombati { get; set; }
        public ucKulonszolgaltatasPanelModel Ejszakai { get; set; }
        public ucKulonszolgaltatasPanelModel Aruhazi { get; set; }
        public ucKulonszolgaltatasPanelModel Teteles { get; set; }
        public ucKulonszolgaltatasPanelModel Zsilipes { get; set; }
        public ucKulonszolgaltatasPanelModel Torekeny { get; set; }
        public ucKulonszolgaltatasPanelModel Tertiveveny { get; set; }
        public ucKulonszolgaltatasPanelModel DokMenedzsment { get; set; }
        public ucKulonszolgaltatasPanelModel CimzettFizet { get; set; }
        public ucKulonszolgaltatasPanelModel Raklapcsere { get; set; }
        public ucKulonszolgaltatasPanelModel PostaiLezaras { get; set; }
        public ucKulonszolgaltatasPanelModel KonnyitettKezbesites { get; set; }
        public ucKulonszolgaltatasPanelModel ExtraKezeles { get; set; }

        /// <summary>
        /// True when a non-inverz item has Tomeg 0, or when a "CS" item misses any size. Example:
        /// KezbHely "CS" with sizes 30, 20, 0 gives true, and SetLathatokulonszolgaltatasok then
        /// disables every panel even if it stays visible.
        /// </summary>
        private bool ShallDisableAllKulonszolg => (!BusinessObject.Kuldemeny.IsInverz && BusinessObject.Kuldemeny.Tomeg == 0) ||
            (BusinessObject.Kuldemeny.KezbHely == "CS" && (BusinessObject.Kuldemeny.MeretX == 0 || BusinessObject.Kuldemeny.MeretY == 0 || BusinessObject.Kuldemeny.MeretZ == 0));
        

        /// <summary>
        /// Replaced in SetEngedelyezettEsOrokoltKulonszolgaltatasok by the same list object as
        /// _valaszthatoKoulonszolgaltatasok, so it includes the K_IDO1 entry added there.
        /// </summary>
        List<string> _engedelyzettKulonszolgaltatasok = new List<string>();
		/// <summary>
		/// Codes the item carries with only the base set applied; their panels show checked but
		/// disabled, and they block the OrzesiIdo, Fixnap, Idoablak and DijPlusUtanvetel choices.
		/// Entries are only ever added, so a code stays inherited for the life of this view model.
		/// </summary>
		readonly List<string> _orokoltKulonszolgaltatasok = new List<string>();

		private RelayCommand osszesSzolgaltatasCommand;
        public RelayCommand OsszesSzolgaltatasCommand
        {
            get
            {
                // Created once on first read; it can run while at least one panel is enabled.
                return osszesSzolgaltatasCommand ?? (
                    osszesSzolgaltatasCommand = new RelayCommand(OsszesSzolgaltatasExecute, () => _kulonszolgaltatasPanelItems.Values.FirstOrDefault(p => p.IsEnabled) != null)
                    );
            }
        }

        public bool OsszesSzolgaltatasGombVisible
        {
            get
            {
                // Shown until the all-services mode is switched on, and only while some permitted
                // code has a hidden panel, which in the normal mode means it is permitted but not
                // among the preferred codes.
                return !_osszesSzolgaltatasLathato && _kulonszolgaltatasPanelItems.Any(x => _engedelyzettKulonszolgaltatasok.Contains(x.Key) && !x.Value.IsVisible);
            }
        }

        private RelayCommand plusCsomagCommand;
        public RelayCommand PlusCsomagCommand
        {
            get
            {
                // Lazily created; its can-execute predicate PlusCsomagEnabled is re-evaluated when
                // CommandManager requeries, which ValidateOnPropertyChanged triggers.
                return plusCsomagCommand ?? (
                    plusCsomagCommand = new RelayCommand(PlusCsomagCommandExecute, PlusCsomagEnabled));
            }
        }

        private RelayCommand plusCsereCsomagCommand;

        public RelayCommand PlusCsereCsomagCommand
        {
            get
            {
                // Lazily created; PlusCsereCsomagEnabled decides whether the button is active.
                return plusCsereCsomagCommand ?? (
                    plusCsereCsomagCommand = new RelayCommand(PlusCsereCsomagCommandExecute, PlusCsereCsomagEnabled));
            }
        }

        private RelayCommand plusInverzCommand;

        public RelayCommand PlusInverzCommand
        {
            get
            {
                // Lazily created; PlusInverzEnabled decides whether the button is active.
                return plusInverzCommand ?? (
                    plusInverzCommand = new RelayCommand(PlusInverzCommandExecute, PlusInverzEnabled));
            }
        }

        /// <summary>
        /// Selectable codes from the last SetValaszthatoKulonszolgaltatasok run, with K_IDO1 always
        /// appended; read by the Orzido, Fixnap and Idoablak gates.
        /// </summary>
        List<string> _valaszthatoKoulonszolgaltatasok = new List<string>();

        /// <summary>
        /// Copy count as typed. Text that is not a number counts as 0 in OnFinish and disables
        /// EnabledUtanVetelMasolasa.
        /// </summary>
        string _masolat = string.Empty;

        public string MasolatDb
        {
            get
            {
                return _masolat;
            }
            set
            {
                // EnabledUtanVetelMasolasa depends on this text, so it is notified along with
                // MasolatDb itself.
                _masolat = value;
                OnPropertyChanged($"EnabledUtanVetelMasolasa");
                OnPropertyChanged($"MasolatDb");
            }
        }

        // INVERZ
        public bool IsEnabledInverz
        {
            get
            {
                // IsEnabledInverz, IsEnabledCsereCsomag and IsEnabledCsomag all switch off only in
                // Javitas mode.
                return BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas;
            }
        }

        public bool IsEnabledCsereCsomag
        {
            get
            {
                return BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas;
            }
        }

        public bool IsEnabledCsomag
        {
            get
            {
                return BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas;
            }
        }

        public bool IsEnabledMasolat
        {
            get
            {
                // Copies are blocked in PlusInverz, Javitas and TovabbiCsereCsomag modes and
                // whenever the item already carries K_CSA or K_CSE.
                return (BusinessObject.VarazsloMod != KuldemenyWizardMode.PlusInverz) &&
                    (BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas) &&
                    (BusinessObject.VarazsloMod != KuldemenyWizardMode.TovabbiCsereCsomag) &&
                    (!BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_CSA")) &&
                    (!BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_CSE"));
            }
        }

        /// <summary>
        /// Passed to KuldemenyMasolasManager.Masolas in OnFinish; starts true.
        /// </summary>
        bool _utanverelMasolasa = true;
        public bool UtanvetelMasolasa
        {
            get
            {
                return _utanverelMasolasa;
            }
            set
            {
                _utanverelMasolasa = value;
                OnPropertyChanged($"UtanvetelMasolasa");
            }
        }

        public bool EnabledUtanVetelMasolasa
        {
            get
            {
                int piece = 0;
                // Needs a positive whole copy count and a non-inverz item. Example: "3" gives
                // true; "0", "", "abc" or "-1" give false.
                return int.TryParse(_masolat, out piece) && piece > 0 && !BusinessObject.Kuldemeny.IsInverz;
            }
        }

        // Tomeg
        public string Tomeg
        {
            get
            {
                // Zero is shown as an empty string, so the required rule on Tomeg fails for a
                // non-inverz item with no value.
                return BusinessObject.Kuldemeny.Tomeg > 0 ? BusinessObject.Kuldemeny.Tomeg.ToString() : "";
            }
            set
            {
                if (!string.IsNullOrEmpty(value))
                {
                    // Spaces are stripped first, so grouped input such as "1 500" parses as 1500.
                    value = value.Replace(" ", "");
                }

                int tempInt = -1;
                // Only a positive value different from the stored one is written and revalidated.
                // Zero, negative or non-numeric text leaves the model unchanged, and since this
                // property has no backing field the box shows the old model value again on the
                // next refresh.
                if (int.TryParse(value, out tempInt) && tempInt > 0 && BusinessObject.Kuldemeny.Tomeg != tempInt)
                {
                    BusinessObject.Kuldemeny.Tomeg = tempInt;
                    ValidateOnPropertyChanged("Tomeg");
                }

                // Empty input always resets Tomeg to 0 and revalidates, even when it was already
                // 0.
                if (string.IsNullOrEmpty(value))
                {
                    BusinessObject.Kuldemeny.Tomeg = 0;
                    ValidateOnPropertyChanged("Tomeg");
                }

                // Above 40000 the code forces OrzesiIdo to "0" and drops K_FNK, the chosen Fixnap
                // and K_IDO. Example: entering 45000 clears a chosen fixed day and K_IDO, and
                // IsFixnapEnabled then stays false for the same limit.
                if (BusinessObject.Kuldemeny.Tomeg > 40000)
                {
                    BusinessObject.Kuldemeny.OrzesiIdo = "0";
                    ValidateOnPropertyChanged("OrzIdo0");

                    bool torles = false;
                    if (BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_FNK"))
                    {
                        BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove("K_FNK");
                        torles = true;
                    }

                    // Assigning KivalasztottFixnap goes through its setter, which itself removes
                    // K_FNK for an empty key and runs Dijszamitas and KepernyoFrissit.
                    if (KivalasztottFixnap.Value != Fixnapok.First().Value)
                    {
                        KivalasztottFixnap = Fixnapok.First();
                        torles = true;
                    }

                    if (BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_IDO"))
                    {
                        BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove("K_IDO");
                        torles = true;
                    }

                    // Revalidation runs only if something was actually removed, so a heavy item
                    // without those services does not recalculate again.
                    if (torles)
                    {
                        ValidateOnPropertyChanged("KivalasztottFixnap");
                        ValidateOnPropertyChanged("Tomeg");
                        ValidateOnPropertyChanged("Idogarancia");
                    }
                }

                // Clears the in-progress flag on every set, whether or not anything changed.
                UserDataUpdated();
            }
        }

        //Értek
        string _ertek;
        public string Ertek
        {
            get
            {
                return _ertek;
            }
            set
            {
                // Same parsing as Tomeg, but the accepted text is kept in _ertek, so the box shows
                // the normalized number, e.g. "12 000" becomes "12000".
                if (!string.IsNullOrEmpty(value))
                {
                    value = value.Replace(" ", "");
                }

                int tempInt = -1;
                // Zero, negative or non-numeric text changes neither _ertek nor the model; the box
                // then shows the last accepted value on refresh.
                if (int.TryParse(value, out tempInt) && tempInt > 0 && BusinessObject.Kuldemeny.Ertek != tempInt)
                {
                    BusinessObject.Kuldemeny.Ertek = tempInt;
                    _ertek = tempInt.ToString();
                    ValidateOnPropertyChanged("Ertek");
                }

                if (string.IsNullOrEmpty(value))
                {
                    // Empty input revalidates only when the model held a non-zero value; otherwise
                    // only the display string is cleared, avoiding a needless fee run.
                    if (BusinessObject.Kuldemeny.Ertek != 0)
                    {
                        BusinessObject.Kuldemeny.Ertek = 0;
                        _ertek = "";
                        ValidateOnPropertyChanged("Ertek");
                    }
                    else
                    {
                        _ertek = "";
                    }
                }

                UserDataUpdated();
            }
        }

        //Utánvét
        string _utanvetel;
        public string Utanvetel
        {
            get
            {
                return _utanvetel;
            }
            set
            {
                // Parsing and display follow Ertek: spaces stripped, only positive changed values
                // written, and the normalized number kept in _utanvetel.
                if (!string.IsNullOrEmpty(value))
                {
                    value = value.Replace(" ", "");
                }

                int tempInt = -1;
                if (int.TryParse(value, out tempInt) && tempInt > 0 && BusinessObject.Kuldemeny.Utanvetel != tempInt)
                {
                    BusinessObject.Kuldemeny.Utanvetel = tempInt;
                    _utanvetel = tempInt.ToString();
                    ValidateOnPropertyChanged("Utanvetel");
                }

                if (string.IsNullOrEmpty(value))
                {
                    // Clearing the amount also switches IsFizDijalNoveltUv off, and revalidation
                    // runs if either the amount or that flag was set.
                    if ((BusinessObject.Kuldemeny.Utanvetel != 0) || (BusinessObject.Kuldemeny.IsFizDijalNoveltUv))
                    {
                        BusinessObject.Kuldemeny.Utanvetel = 0;
                        BusinessObject.Kuldemeny.IsFizDijalNoveltUv = false;
                        _utanvetel = "";
                        ValidateOnPropertyChanged("Utanvetel");
                    }
                    else
                    {
                        _utanvetel = "";
                    }
                }

                UserDataUpdated();
            }
        }

        //Árufizetés
        public bool IsEnabledArufizetes
        {
            get
            {
                return !BusinessObject.Kuldemeny.IsInverz;
            }
        }

        //Értéknyilvánítás
        public bool IsEnabledErteknyilvanitas
        {
            get
            {
                return !String.IsNullOrEmpty(this.Ertek) || true;
            }
        }


        //Tömeg
        public bool IsEnabledTomeg
        {
            get
            {
                return !BusinessObject.Kuldemeny.IsInverz;
            }
        }
        /// <summary>
        /// Remembers whether IsEnabledDijPlusUtanvetel was true on its last read, so the default
        /// below is applied only on a change from disabled to enabled.
        /// </summary>
        private bool _isElozoEnabledDijPlusUtanvetel = false;
        public bool IsEnabledDijPlusUtanvetel
        {
            get
            {
                // Enabled when the model allows it and K_BER is not inherited. On each switch to
                // enabled in Uj mode the default from Alapbeallitasok.SzallitasiDij is applied
                // through the IsFizDijalNoveltUv setter; that setter refreshes the screen and
                // reads this getter again, but the flag is already true by then, so the default is
                // not applied twice.
                if (BusinessObject.Kuldemeny.IsFizDijalNoveltUvEnabled && !_orokoltKulonszolgaltatasok.Contains("K_BER"))
                {
                    if (!_isElozoEnabledDijPlusUtanvetel)
                    {
                        _isElozoEnabledDijPlusUtanvetel = true;
                        if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Uj)
                        {
                            IsFizDijalNoveltUv = BusinessObject.Alapbeallitasok.SzallitasiDij;
                        }
                    }
                    return true;
                }
                else
                {
                    _isElozoEnabledDijPlusUtanvetel = false;
                    return false;
                }
            }
        }

        public bool IsFizDijalNoveltUv
        {
            get
            {
                return BusinessObject.Kuldemeny.IsFizDijalNoveltUv;
            }
            set
            {
                // Turning the flag on removes K_BER, the counterpart of KulonszolgModositas, which
                // turns the flag off when K_BER is added; the two are never kept together.
                this.BusinessObject.Kuldemeny.IsFizDijalNoveltUv = value;
                if (value)
                {
                    _ = this.BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove("K_BER");
                }
                // ValidateOnPropertyChanged recalculates fees and refreshes the screen, and
                // KepernyoFrissit then runs once more.
                ValidateOnPropertyChanged("Utanvetel");
                OnPropertyChanged("IsEnabledEUtdij");
                KepernyoFrissit();
            }
        }


        public string FizDijalNoveltUvOsszeg
        {
            get
            {
                // Groups digits in threes from the right with a space. Example: 1234567 gives "1
                // 234 567"; 123 gives "123" with no leading space because no separator is added
                // before index 0. With the flag off the result is an empty string.
                var strParam = BusinessObject.Kuldemeny.IsFizDijalNoveltUv ? BusinessObject.Kuldemeny.FizDijjalNoveltUv.ToString().ToArray() : "".ToArray();
                int countLength = 0;
                StringBuilder sb = new StringBuilder();

                for (int i = strParam.Length - 1; i >= 0; i--)
                {
                    sb.Insert(0, strParam[i]);
                    countLength++;
                    if (countLength == 3 && i != 0)
                    {
                        countLength = 0;
                        sb.Insert(0, " ");
                    }
                }

                return sb.ToString();
            }
        }

        public System.Windows.Visibility IsVisibleEUtdij
        {
            get
            {
                // Returns Hidden rather than Collapsed, so in WPF the element keeps its layout
                // space while invisible.
                if (this.IsEnabledEUtdij)
                {
                    return System.Windows.Visibility.Visible;
                }

                return System.Windows.Visibility.Hidden;
            }
        }

        public bool IsEnabledEUtdij
        {
            get
            {
                // Needs both the IsFizDijalNoveltUv flag and a positive EUtDijFelar in the
                // settings.
                return IsFizDijalNoveltUv && BusinessObject.Alapbeallitasok.EUtDijFelar > 0;
            }
        }

        public string EUtDij
        {
            get
            {
                // Formatted with the invariant culture, so the text does not change with the UI
                // culture.
                return this.BusinessObject.Kuldemeny.EUtdij.ToString(System.Globalization.CultureInfo.InvariantCulture);
            }
        }

        //Méret
        string _meretx;
        public string MeretX
        {
            get
            {
                return _meretx;
            }
            set
            {
                // The model always receives the parsed value or 0, even when the text is
                // unchanged; spaces are not stripped here. Example: "abc", "-3" or "1 0" store 0
                // while _meretx keeps the raw text.
                int tempInt = -1;
                BusinessObject.Kuldemeny.MeretX = int.TryParse(value, out tempInt) && tempInt >= 0 ? tempInt : 0;

                // Category and validation are recomputed only when the text actually changed,
                // since the category depends on all three sizes.
                if (_meretx != value)
                {
                    _meretx = value;
                    SetMeretKategoria();
                    ValidateOnPropertyChanged("MeretX");
                }

                UserDataUpdated();
            }
        }
        string _merety;
        public string MeretY
        {
            get
            {
                return _merety;
            }
            set
            {
                int tempInt = -1;
                // Same handling as MeretX: the model gets the parsed value or 0, and the category
                // is recomputed only on a text change.
                BusinessObject.Kuldemeny.MeretY = int.TryParse(value, out tempInt) && tempInt >= 0 ? tempInt : 0;

                if (_merety != value)
                {
                    _merety = value;
                    SetMeretKategoria();
                    ValidateOnPropertyChanged("MeretY");
                }

                UserDataUpdated();
            }
        }
        string _meretz;
        public string MeretZ
        {
            get
            {
                return _meretz;
            }
            set
            {
                int tempInt = -1;
                // Same handling as MeretX and MeretY for the third size.
                BusinessObject.Kuldemeny.MeretZ = int.TryParse(value, out tempInt) && tempInt >= 0 ? tempInt : 0;

                if (_meretz != value)
                {
                    _meretz = value;
                    SetMeretKategoria();
                    ValidateOnPropertyChanged("MeretZ");
                }

                UserDataUpdated();
            }
        }
        string _meretKategoria;
        public string MeretKategoria
        {
            get
            {
                return _meretKategoria;
            }
            set
            {
                // Writes through to the model; no notification is raised here, KepernyoFrissit
                // raises MeretKategoria.
                _meretKategoria = value;
                BusinessObject.Kuldemeny.MeretKategoria = value;
            }
        }
        private void SetMeretKategoria()
        {
            // A category is computed only when all three sizes are positive; otherwise, or if
            // GetMeretKordinta throws, "-" is stored. Example: sizes 10, 20, 0 give "-".
            if (BusinessObject.Kuldemeny.MeretX > 0 && BusinessObject.Kuldemeny.MeretY > 0 && BusinessObject.Kuldemeny.MeretZ > 0)
            {
                try
                {
                    MeretKategoria = BusinessObject.GetMeretKordinta(BusinessObject.Kuldemeny.MeretX, BusinessObject.Kuldemeny.MeretY, BusinessObject.Kuldemeny.MeretZ);
                }
                catch
                {
                    MeretKategoria = "-";
                }
            }
            else
            {
                MeretKategoria = "-";
            }
        }

        // Orzesido
        public bool OrzIdo0
        {
            get
            {
                // OrzIdo0, OrzIdo5 and OrzIdo10 compare the stored text exactly, so at most one of
                // them reads true.
                return BusinessObject.Kuldemeny.OrzesiIdo == "0";
            }
            set
            {
                // Setting false is ignored; only selecting a different value writes OrzesiIdo,
                // recalculates fees and refreshes the screen.
                if (value && BusinessObject.Kuldemeny.OrzesiIdo != "0")
                {
                    BusinessObject.Kuldemeny.OrzesiIdo = "0";
                    BusinessObject.Dijszamitas();
                    KepernyoFrissit();
                }
            }
        }

        public bool OrzIdo5
        {
            get
            {
                return BusinessObject.Kuldemeny.OrzesiIdo == "5";
            }
            set
            {
                // Same pattern as OrzIdo0 for the value "5".
                if (value && BusinessObject.Kuldemeny.OrzesiIdo != "5")
                {
                    BusinessObject.Kuldemeny.OrzesiIdo = "5";
                    BusinessObject.Dijszamitas();
                    KepernyoFrissit();
                }
            }
        }

        public bool OrzIdo10
        {
            get
            {
                return BusinessObject.Kuldemeny.OrzesiIdo == "10";
            }
            set
            {
                // Same pattern as OrzIdo0 for the value "10".
                if (value && BusinessObject.Kuldemeny.OrzesiIdo != "10")
                {
                    BusinessObject.Kuldemeny.OrzesiIdo = "10";
                    BusinessObject.Dijszamitas();
                    KepernyoFrissit();
                }
            }
        }

        public bool IsEnabledOrzido0
        {
            get
            {
                // Each IsEnabledOrzido getter delegates to CheckEnabledOrzido, which can also
                // change the stored value.
                return CheckEnabledOrzido("0");
            }
        }

        public bool IsEnabledOrzido5
        {
            get
            {
                return CheckEnabledOrzido("5");
            }
        }

        public bool IsEnabledOrzido10
        {
            get
            {
                return CheckEnabledOrzido("10");
            }
        }

        public bool IsEnabledOrzido30
        {
            get
            {
                return CheckEnabledOrzido("30");
            }
        }

        private bool CheckEnabledOrzido(string pOrzIdo)
        {
            bool result = false;
            List<string> lstOrzIdok = null;
            // A value is enabled only when K_ORZ is selectable, not inherited and the value is
            // among GetValaszthatoOrzIdok.
            if (_valaszthatoKoulonszolgaltatasok.Contains("K_ORZ") && !_orokoltKulonszolgaltatasok.Contains("K_ORZ"))
            {           
                lstOrzIdok = BusinessObject.Kuldemeny.GetValaszthatoOrzIdok();
                result = lstOrzIdok.Contains(pOrzIdo);
            }

            // If the stored value is the one just found not allowed, the item is moved to the
            // first allowed value through the setters. Example: stored "10" with allowed ["0",
            // "5"] makes the IsEnabledOrzido10 read set OrzIdo0, which writes "0", recalculates
            // and refreshes; the nested refresh reads these getters again, but the stored value no
            // longer matches, so no further switch happens. If K_ORZ is not selectable the list
            // stays null and nothing is switched.
            if (!result && (BusinessObject.Kuldemeny.OrzesiIdo.Equals(pOrzIdo)) && lstOrzIdok != null && lstOrzIdok.Count > 0)
            {
                var elsoOrzId = lstOrzIdok[0];

                OrzIdo0 = elsoOrzId.Equals("0");
                OrzIdo5 = elsoOrzId.Equals("5");
                OrzIdo10 = elsoOrzId.Equals("10");
            }

            return result;

        }

        // Dijak
        public string Alapdij
        {
            // The fee and total properties only format model values; they change on screen when
            // KepernyoFrissit raises their names after a recalculation.
            get
            {
                return BusinessObject.Kuldemeny.AlapDij.ToString();
            }
        }

        public string FizDij
        {
            get
            {
                return BusinessObject.Kuldemeny.FizDij.ToString();
            }
        }

        public string KulonszolgDij
        {
            get
            {
                return BusinessObject.Kuldemeny.KulonszolgDij.ToString();
            }
        }

        public string SzallitmanyDij
        {
            get
            {
                return BusinessObject.Kuldemeny.SzallitmanyDij.ToString();
            }
        }

        public string SzallitmanyTomeg
        {
            get
            {
                return BusinessObject.Kuldemeny.SzallitmanyOssztomeg.ToString();
            }
        }

        // Fixnapok
        Dictionary<string, string> _fixnapok = null;
        public Dictionary<string, string> Fixnapok
        {
            get
            {
                // Built once on first read and cached, with the empty key and the NINCS_FIXNAP
                // text first; later changes to feladojegyzek.Feladas do not rebuild it. Keys are
                // the listed texts with every "." removed, so two texts that differ only by dots
                // would make Add throw ArgumentException.
                if (_fixnapok == null)
                {
                    _fixnapok = new Dictionary<string, string>();
                    _fixnapok.Add("", Lokalizacio.Instance.GetUIString("NINCS_FIXNAP"));

                    var napok = BusinessObject.Kuldemeny.GetFixnapLista(BusinessObject.feladojegyzek.Feladas);

                    foreach (var nap in napok)
                    {
                        _fixnapok.Add(nap.Replace(".", ""), nap);
                    }
                }

                return _fixnapok;
            }
        }

        public KeyValuePair<string, string> KivalasztottFixnap
        {
            get
            {
                // A null or unknown stored key falls back to the first entry, the empty "no fixed
                // day" choice.
                if (BusinessObject.Kuldemeny.Fixnap == null || !Fixnapok.ContainsKey(BusinessObject.Kuldemeny.Fixnap))
                {
                    return Fixnapok.FirstOrDefault();
                }
                else
                {
                    return Fixnapok.FirstOrDefault(k => k.Key == BusinessObject.Kuldemeny.Fixnap);
                }
            }
            set
            {
                // Dots are stripped again, so both a key and a raw listed text store the same
                // form.
                var fixnap = value.Key;
                if (!string.IsNullOrEmpty(fixnap))
                {
                    fixnap = fixnap.Replace(".", "");
                }
                BusinessObject.Kuldemeny.Fixnap = fixnap;

                // An empty key removes K_FNK, a chosen day adds it once, so the service code
                // always follows the selection.
                if (string.IsNullOrEmpty(fixnap))
                {
                    if (BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_FNK"))
                    {
                        BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove("K_FNK");
                    }
                }
                else
                {
                    if (!BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_FNK"))
                    {
                        BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add("K_FNK");
                    }
                }

                BusinessObject.Dijszamitas();
                KepernyoFrissit();
            }
        }

        public bool IsFixnapEnabled
        {
            get
            {
                // Needs K_FNK selectable and not inherited, Tomeg at most 40000 (the same limit
                // that clears the day in the Tomeg setter), a DijTipus other than "CIMKIS" and the
                // model's IsFNKEnabled.
                return _valaszthatoKoulonszolgaltatasok.Contains("K_FNK") && !_orokoltKulonszolgaltatasok.Contains("K_FNK") && (BusinessObject.Kuldemeny.Tomeg <= 40000) && (BusinessObject.Kuldemeny.DijTipus != "CIMKIS" && BusinessObject.Kuldemeny.IsFNKEnabled);
            }
        }

        // Idoablakok
        Dictionary<string, string> _idoablakok = null;
        public Dictionary<string, string> Idoablakok
        {
            get
            {
                // Rebuilt on every read, unlike Fixnapok, so it always reflects the current
                // GetIdoablakLista; the KivalasztottIdoablak getter can build it twice. Keys equal
                // the listed texts, and a repeated text would make Add throw.
                _idoablakok = new Dictionary<string, string>();
                _idoablakok.Add("", Lokalizacio.Instance.GetUIString("NINCS_IDOABLAK"));

                var idosavok = BusinessObject.Kuldemeny.GetIdoablakLista();
                foreach (var ido in idosavok)
                {
                    _idoablakok.Add(ido, ido);
                }

                return _idoablakok;
            }
        }

        public KeyValuePair<string, string> KivalasztottIdoablak
        {
            get
            {
                // A null or unknown stored value falls back to the empty "no time window" entry.
                if (BusinessObject.Kuldemeny.Idoablak == null || !Idoablakok.ContainsKey(BusinessObject.Kuldemeny.Idoablak))
                {
                    return Idoablakok.FirstOrDefault();
                }
                else
                {
                    return Idoablakok.FirstOrDefault(k => k.Key == BusinessObject.Kuldemeny.Idoablak);
                }
            }
            set
            {
                // The stored key and the K_IDA code are updated together before the fee
                // calculation.
                BusinessObject.Kuldemeny.Idoablak = value.Key;
                if (string.IsNullOrEmpty(value.Key))
                {
                    BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove("K_IDA");
                }
                else
                {
                    BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add("K_IDA");
                }

                // If the calculation reports an error, the choice is undone and fees recalculated.
                // The alert is queued on a pool thread that invokes it on the UI dispatcher, so
                // this setter does not wait for the dialog and the refresh below runs first.
                string dijszamitasHiba = BusinessObject.Dijszamitas();
                if (!string.IsNullOrWhiteSpace(dijszamitasHiba))
                {
                    Logolas.Instance.Error($"Hiba miatt kiválsztott időablak törölve lett!{Environment.NewLine}Kiválasztott időablak: {value.Key} Dijszamitasi hiba: {dijszamitasHiba}");

                    ThreadPool.QueueUserWorkItem((object a) =>
                    {

                        App.Current.Dispatcher.Invoke(() =>
                        {
                            MainWindow.Alert(new Telerik.Windows.Controls.DialogParameters() { Content = "A kiválasztott időablakra díj nem számítható. A választás törölve lett!" });
                        });
                    });


                    BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove("K_IDA");
                    BusinessObject.Kuldemeny.Idoablak = null;

                    BusinessObject.Dijszamitas();
                }
                KepernyoFrissit();
            }
        }

        public bool IsIdoablakEnabled
        {
            get
            {
                // Needs K_IDA selectable and not inherited and a DijTipus other than "CIMKIS".
                return _valaszthatoKoulonszolgaltatasok.Contains("K_IDA") && !_orokoltKulonszolgaltatasok.Contains("K_IDA") && BusinessObject.Kuldemeny.DijTipus != "CIMKIS";
            }
        }

        //Hulladékok

        Dictionary<string, string> _hulladekok = null;
        public Dictionary<string, string> Hulladekok
        {
            get
            {
                if (_hulladekok == null)
                {
                    // Built once and cached: the empty entry first, then the entries ordered by
                    // trimmed text with a Hungarian culture comparer that keeps case (ignoreCase
                    // false).
                    _hulladekok = new Dictionary<string, string>();
                    _hulladekok.Add("", Lokalizacio.Instance.GetUIString("NINCS_HULLADEK"));

                    var hulladekok = BusinessObject.Kuldemeny.GetHulladekLista();

                    foreach (var hulladek in hulladekok.OrderBy(i => i.Value.Trim(), StringComparer.Create(new System.Globalization.CultureInfo("hu-HU"), false)))
                    {
                        _hulladekok.Add(hulladek.Key, hulladek.Value.Trim());
                    }
                }

                return _hulladekok;
            }
        }

        public bool IsHulladekEnabled
        {
            get
            {
                // Only inverz items can pick a Hulladek.
                return (BusinessObject.Kuldemeny.IsInverz);
            }
        }

        KeyValuePair<string, string> _kivalasztottHulladek;
        public KeyValuePair<string, string> KivalasztottHulladek
        {
            get
            {
                // The default pair (null key) marks the cache as not resolved yet. Once resolved,
                // even to the empty-key entry, it no longer equals the default, so the model is
                // not read again.
                if (_kivalasztottHulladek.Equals(new KeyValuePair<string, string>()))
                {
                    if (!string.IsNullOrWhiteSpace(BusinessObject.Kuldemeny.Hulladek) && Hulladekok.ContainsKey(BusinessObject.Kuldemeny.Hulladek))
                    {
                        _kivalasztottHulladek = Hulladekok.FirstOrDefault(k => k.Key == BusinessObject.Kuldemeny.Hulladek);
                    }
                    else
                    {
                        _kivalasztottHulladek = Hulladekok.FirstOrDefault();
                    }
                }
                return _kivalasztottHulladek;
            }
            set
            {
                // Writes model and cache together; an empty or whitespace key removes K_HUL,
                // anything else adds it, then fees and screen are refreshed.
                BusinessObject.Kuldemeny.Hulladek = value.Key;
                _kivalasztottHulladek = value;

                if (string.IsNullOrWhiteSpace(value.Key))
                {
                    BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove("K_HUL");
                }
                else
                {
                    BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add("K_HUL");

                }
                BusinessObject.Dijszamitas();
                KepernyoFrissit();
            }
        }
        #endregion

        public void UserDataChanged()
        {
            // Pairs with UserDataUpdated; the numeric setters call UserDataUpdated at their end,
            // and OnFinish waits while the flag is set.
            lock (_lockDataChanged)
            {
                _bUserUpdateInProgress = true;
            }
        }

        public void UserDataUpdated()
        {
            lock (_lockDataChanged)
            {
                _bUserUpdateInProgress = false;
            }
        }

        public bool IsUserUpdateInProgress()
        {
            lock (_lockDataChanged)
            {
                return _bUserUpdateInProgress;
            }
        }

        private void InitRules()
        {
            // Each rule is keyed to a property; MvvmValidation evaluates every rule of a property,
            // so Tomeg and each size have several rules that all must pass. Messages are
            // localization keys resolved through GetUIString.
            Validator.AddRule(
            () => this.Tomeg,
            () =>
            {
                // Non-empty text that is not an integer fails first; only then does a stored fee
                // error fail the field.
                if (!string.IsNullOrEmpty(this.Tomeg) && !Tomeg.IsInteger())
                {
                    return RuleResult.Assert(false, Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                }
                else
                {
                    if (!string.IsNullOrEmpty(BriteviaHiba))
                    {
                        return RuleResult.Assert(false, Lokalizacio.Instance.GetUIString(BriteviaHiba));
                    }
                    else
                        return new MvvmValidation.RuleResult();
                }
            });

            Validator.AddRule(
            () => this.Ertek,
            () =>
            {
                if (!string.IsNullOrEmpty(this.Ertek) && !Ertek.IsInteger())
                {
                    return RuleResult.Assert(false, Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                }
                else
                {
                    if (!string.IsNullOrEmpty(BriteviaHiba))
                    {
                        return RuleResult.Assert(false, Lokalizacio.Instance.GetUIString(BriteviaHiba));
                    }
                    else
                        return new MvvmValidation.RuleResult();
                }
            });

            Validator.AddRule(
            () => this.Utanvetel,
            () =>
            {
                if (!string.IsNullOrEmpty(this.Utanvetel) && !Utanvetel.IsInteger())
                {
                    return RuleResult.Assert(false, Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                }
                else
                {
                    if (!string.IsNullOrEmpty(BriteviaHiba))
                    {
                        return RuleResult.Assert(false, Lokalizacio.Instance.GetUIString(BriteviaHiba));
                    }
                    else
                        return new MvvmValidation.RuleResult();
                }
            });

            // The size rules only report BriteviaHiba; parse errors are not possible here because
            // the size setters store 0 for bad text.
            Validator.AddRule(
            () => this.MeretX,
            () =>
            {
                    if (!string.IsNullOrEmpty(BriteviaHiba))
                    {
                        return RuleResult.Assert(false, Lokalizacio.Instance.GetUIString(BriteviaHiba));
                    }
                    else
                        return new MvvmValidation.RuleResult();
            });

            // Uses the model's IsValidMeret, so a size typed as text that parsed to 0 is judged by
            // the stored numbers.
            Validator.AddRule(
            () => this.MeretX,
            () =>
            {
                return RuleResult.Assert(BusinessObject.Kuldemeny.IsValidMeret, Lokalizacio.Instance.GetUIString("MINDEN_MERET_MEZO_KITOLTESE_KOTELEZO"));
            });

            Validator.AddRule(
            () => this.MeretY,
            () =>
            {
                return RuleResult.Assert(BusinessObject.Kuldemeny.IsValidMeret, Lokalizacio.Instance.GetUIString("MINDEN_MERET_MEZO_KITOLTESE_KOTELEZO"));
            });

            Validator.AddRule(
            () => this.MeretZ,
            () =>
            {
                return RuleResult.Assert(BusinessObject.Kuldemeny.IsValidMeret, Lokalizacio.Instance.GetUIString("MINDEN_MERET_MEZO_KITOLTESE_KOTELEZO"));
            });

            Validator.AddRule(
            () => this.MeretY,
            () =>
            {
                    if (!string.IsNullOrEmpty(BriteviaHiba))
                    {
                        return RuleResult.Assert(false, Lokalizacio.Instance.GetUIString(BriteviaHiba));
                    }
                    else
                        return new MvvmValidation.RuleResult();
            });

            Validator.AddRule(
            () => this.MeretZ,
            () =>
            {
                    if (!string.IsNullOrEmpty(BriteviaHiba))
                    {
                        return RuleResult.Assert(false, Lokalizacio.Instance.GetUIString(BriteviaHiba));
                    }
                    else
                        return new MvvmValidation.RuleResult();
            });

            Validator.AddRule(
            () => this.Tomeg,
            () =>
            {
                {
                    // Tomeg is required unless the item is inverz; inverz items keep Tomeg 0.
                    return MvvmValidation.RuleResult.Assert(!string.IsNullOrEmpty(Tomeg) || BusinessObject.Kuldemeny.IsInverz, Lokalizacio.Instance.GetUIString("TOMEG_MEGADASA_KOTELEZO"));
                }
            });

            Validator.AddRule(
            () => this.MeretX,
            () =>
            {
                    // Each size is required only when KezbHely is "CS".
                    return RuleResult.Assert(!string.IsNullOrEmpty(this.MeretX) || BusinessObject.Kuldemeny.KezbHely != "CS", Lokalizacio.Instance.GetUIString("MINDEN_MERET_MEZO_KITOLTESE_KOTELEZO"));
            });

            Validator.AddRule(
            () => this.MeretY,
            () =>
            {
                    return RuleResult.Assert(!string.IsNullOrEmpty(this.MeretY) || BusinessObject.Kuldemeny.KezbHely != "CS", Lokalizacio.Instance.GetUIString("MINDEN_MERET_MEZO_KITOLTESE_KOTELEZO"));
            });

            Validator.AddRule(
            () => this.MeretZ,
            () =>
            {
                    return RuleResult.Assert(!string.IsNullOrEmpty(this.MeretZ) || BusinessObject.Kuldemeny.KezbHely != "CS", Lokalizacio.Instance.GetUIString("MINDEN_MERET_MEZO_KITOLTESE_KOTELEZO"));
            });

            Validator.AddRule(() => this.IsFizDijalNoveltUv, () =>
            {
                    // The flag is allowed when off, or when SzallitmanyKuldemenyekSzama is at most
                    // 1, or SzallitmanyKuldemenyekSzama_UVSZ is at most 1. Example: counts 3 and 2
                    // with the flag on make the rule fail.
                    if (!IsFizDijalNoveltUv)
                        return RuleResult.Valid();

                    if (BusinessObject.Kuldemeny.SzallitmanyKuldemenyekSzama <= 1)
                        return RuleResult.Valid();

                    if (BusinessObject.Kuldemeny.SzallitmanyKuldemenyekSzama_UVSZ <= 1)
                        return RuleResult.Valid();

                    return RuleResult.Invalid(Lokalizacio.Instance.GetUIString("A szállítmányban csak egy küldeményben jelölhető a szállítási díj hozzáadása"));
            });
        }

        /// <summary>
        /// Central path after a user edit. The fee calculation result is stored in BriteviaHiba, which
        /// every value rule reads. So a calculation error marks the edited fields invalid even when
        /// their text is a valid number.
        /// </summary>
        private void ValidateOnPropertyChanged(string pProperty)
        {
            // ValaszthatoAlapszolgaltatasok is reset to null before Dijszamitas runs; IsValid
            // later needs it non-null and non-empty.
            BusinessObject.ValaszthatoAlapszolgaltatasok = null;
            BriteviaHiba = BusinessObject.Dijszamitas();
            if (string.IsNullOrEmpty(BriteviaHiba))
            {
                // With no fee error all rules are rerun; with an error only the edited property is
                // validated, so its box shows the error while other fields keep their last state.
                if (Validator.ValidateAll().IsValid)
                {
                    IsRendben = true;
                }
            }
            else
            {
                IsRendben = false;
                Validator.Validate(pProperty);
            }

            // Asks WPF's CommandManager to raise RequerySuggested so command buttons re-evaluate
            // their can-execute state after the data change.
            System.Windows.Input.CommandManager.InvalidateRequerySuggested();

            KepernyoFrissit();
        }

        internal void KepernyoFrissit()
        {
            // Order matters: checked states first, then a fresh selectable list, then inherited
            // codes computed from that list, then visibility and enabling, which overrides the
            // enabling done in SetValaszthatoKulonszolgaltatasok.
            SetKulonszolgaltatasok();
            SetValaszthatoKulonszolgaltatasok();
            SetEngedelyezettEsOrokoltKulonszolgaltatasok();
            SetLathatokulonszolgaltatasok(_osszesSzolgaltatasLathato);
            // Preferred services are applied while the model asks for it;
            // SetPreferaltSzolgaltatasok clears that request before its nested refresh, so the
            // nested call does not apply them again.
            if (BusinessObject.KellIgenyelniApreferaltSzolgaltatasokat)
            {
                SetPreferaltSzolgaltatasok();
            }

            // Raising all these names makes every bound getter run again, including the Orzido
            // checks that may switch the stored value.
            OnPropertyChanged("Tomeg");
            OnPropertyChanged("Utanvetel");
            OnPropertyChanged("Ertek");
            OnPropertyChanged("MeretX");
            OnPropertyChanged("MeretY");
            OnPropertyChanged("MeretZ");
            OnPropertyChanged("MeretKategoria");
            OnPropertyChanged("IsEnabledDijPlusUtanvetel");
            OnPropertyChanged("IsFizDijalNoveltUv");
            OnPropertyChanged("FizDijalNoveltUvOsszeg");
            OnPropertyChanged("KivalasztottEElorejelzes");
            OnPropertyChanged("KivalasztottEErtesites");
            OnPropertyChanged("KivalasztottIdoablak");
            OnPropertyChanged("Alapdij");
            OnPropertyChanged("FizDij");
            OnPropertyChanged("SzallitmanyDij");
            OnPropertyChanged("SzallitmanyTomeg");
            OnPropertyChanged("KulonszolgDij");
            OnPropertyChanged("OrzIdo0");
            OnPropertyChanged("OrzIdo5");
            OnPropertyChanged("OrzIdo10");
            OnPropertyChanged("OrzIdo30");
            OnPropertyChanged("IsEnabledOrzido0");
            OnPropertyChanged("IsEnabledOrzido5");
            OnPropertyChanged("IsEnabledOrzido10");
            OnPropertyChanged("IsEnabledOrzido30");
            OnPropertyChanged("IsIdoablakEnabled");
            OnPropertyChanged("IsErtesitesEngedelyzett");
            OnPropertyChanged("IsEElorejelzesEngedelyzett");
            OnPropertyChanged("IsEnabledErteknyilvanitas");
            OnPropertyChanged("EUtDij");
            OnPropertyChanged("OsszesSzolgaltatasGombVisible");
            OnPropertyChanged("KivalasztottFixnap");
            OnPropertyChanged("IsFixnapEnabled");
            OnPropertyChanged("KivalasztottHulladek");
        }

        private void SetKulonszolgaltatasok()
        {
            // A mandatory K_IDO is added to the item on every refresh before the checked states
            // are set.
            if (K_IDO_Kotelezo())
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add("K_IDO");
            }

            foreach (ucKulonszolgaltatasPanelModel um in this._kulonszolgaltatasPanelItems.Values)
            {
                // && binds tighter than ||, so a panel is checked when its code is selected or
                // inherited, and K_IDO1 is also checked exactly when K_IDO is not selected.
                // Example: without K_IDO the K_IDO1 panel shows checked.
                um.IsChecked = BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains(um.KszolgKod) ||
                    _orokoltKulonszolgaltatasok.Contains(um.KszolgKod) ||
                    um.KszolgKod.Equals("K_IDO1") && !BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_IDO");
            }
        }

        private void SetEngedelyezettEsOrokoltKulonszolgaltatasok()
        {
            // The current selection is copied aside because the item's codes are replaced by a
            // minimal base set for one fee run and then restored.
            var megnyitas = _valaszthatoKoulonszolgaltatasok;
            HashSet<string> regiKulonszolgalatatasok = new HashSet<string>();

            var voltSuly = BusinessObject.Kuldemeny.Tomeg > 0;

            foreach (var key in BusinessObject.Kuldemeny.Kulonszolgaltatasok)
            {
                regiKulonszolgalatatasok.Add(key);
            }

            // The base set holds K_LEH for a lehivasos list, K_INV, K_UVT for a positive
            // Utanvetel, K_ENY for a positive Ertek, and always K_ORZ.
            BusinessObject.Kuldemeny.Kulonszolgaltatasok.Clear();
            if (BusinessObject.feladojegyzek.IsLehivasos)
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add("K_LEH");
            }
            if (BusinessObject.Kuldemeny.IsInverz)
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add("K_INV");
            }
            if (BusinessObject.Kuldemeny.Utanvetel > 0)
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add("K_UVT");
            }
            if (BusinessObject.Kuldemeny.Ertek > 0)
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add("K_ENY");
            }
            BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add("K_ORZ");

            var briteviaRes = BusinessObject.Dijszamitas();

            _engedelyzettKulonszolgaltatasok = megnyitas;
            // Only after an error-free run, each code left on the item that is not in the
            // selectable list becomes inherited; on an error the inherited list is left as it was.
            if (string.IsNullOrEmpty(briteviaRes))
            {
                foreach (var key in BusinessObject.Kuldemeny.Kulonszolgaltatasok)
                {
                    if (!_engedelyzettKulonszolgaltatasok.Contains(key))
                    {
                        _orokoltKulonszolgaltatasok.Add(key);
                    }
                }
            }

            // Tomeg is forced to 0 when it was 0 before the run or the item is inverz, so a value
            // set by the base-set calculation does not remain.
            if (!voltSuly || BusinessObject.Kuldemeny.IsInverz)
            {
                BusinessObject.Kuldemeny.Tomeg = 0;
            }

            // Restores the saved codes; from here the item's code collection is the HashSet built
            // above.
            BusinessObject.Kuldemeny.Kulonszolgaltatasok = regiKulonszolgalatatasok;

            // A final run recomputes fees for the restored full selection.
            BusinessObject.Dijszamitas();
        }

        private List<string> _preferaltSzolgaltatasok = new List<string>();
        private void SetLathatokulonszolgaltatasok(bool isOsszes)
        {
            // Every settings entry of the form "code;flag" counts as preferred for visibility,
            // whatever the flag. Example: "K_TOR;0" and "K_TOR;1" both show K_TOR; "K_TOR" alone
            // is ignored. SetPreferaltSzolgaltatasok adds only those with flag "1".
            _preferaltSzolgaltatasok = new List<string>();
            foreach (var ssz in BusinessObject.Alapbeallitasok.Kulonszolgaltatasok)
            {
                string[] d = ssz.Split(';');
                if (d.Length == 2)
                {
                    _preferaltSzolgaltatasok.Add(d[0]);
                }
            }

            var disableAll = ShallDisableAllKulonszolg;


            foreach (var kvp in _kulonszolgaltatasPanelItems)
            {
                // Visible when the code is permitted or inherited, and either all services are
                // shown or the code is preferred.
                kvp.Value.IsVisible = (_engedelyzettKulonszolgaltatasok.Contains(kvp.Key) || _orokoltKulonszolgaltatasok.Contains(kvp.Key))
                    &&

                    ((isOsszes) || (_preferaltSzolgaltatasok.Contains(kvp.Key)));

                // Inherited panels stay visible but locked; ShallDisableAllKulonszolg then locks
                // every panel.
                kvp.Value.IsEnabled = kvp.Value.IsVisible && !_orokoltKulonszolgaltatasok.Contains(kvp.Key);

                if (kvp.Value.IsEnabled && disableAll)
                    kvp.Value.IsEnabled = false;

                // In Javitas mode a selected code whose panel ended up hidden is removed from the
                // item, but only once Tomeg is positive.
                if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Javitas && !kvp.Value.IsVisible && BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains(kvp.Key) && BusinessObject.Kuldemeny.Tomeg > 0)
                {
                    BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove(kvp.Key);
                }
            }
            //Kotelezo idogarancia corner case
            if (K_IDO_Kotelezo())
            {
                // A mandatory K_IDO cannot be unchecked.
                _kulonszolgaltatasPanelItems["K_IDO"].IsEnabled = false;
            }
            //Kotelezo idogarancia corner case
            if (!_kulonszolgaltatasPanelItems["K_IDO"].IsVisible)
            {
                // The K_IDO panel is always shown; when it would be hidden it is shown disabled
                // instead.
                _kulonszolgaltatasPanelItems["K_IDO"].IsVisible = true;
                _kulonszolgaltatasPanelItems["K_IDO"].IsEnabled = false;
            }

            // The K_IDO1 panel mirrors K_IDO's visibility and enabling, since both toggle the same
            // code.
            _kulonszolgaltatasPanelItems["K_IDO1"].IsVisible = _kulonszolgaltatasPanelItems["K_IDO"].IsVisible;
            _kulonszolgaltatasPanelItems["K_IDO1"].IsEnabled = _kulonszolgaltatasPanelItems["K_IDO"].IsEnabled;
        }

        private bool K_IDO_Kotelezo()
        {
            // K_IDO is mandatory exactly when there is a single choosable base service whose name
            // starts with "A_176".
            var alaps = BusinessObject.Kuldemeny.GetValasztahatoAlapszolgaltatasok();
            if (alaps.Count == 1 && alaps[0].Alapszolgaltatas.StartsWith("A_176"))
            {
                return true;
            }
            return false;
        }

        private object KerdezMegAzIPHtTomegMeretNemSzamit(Func<bool, object> briteviaMeghivasa, bool param)
        {
            // Runs the given query with Tomeg at least 1: a value below 1 is set to 1 for the call
            // and then set to 0, so the result never depends on the field being empty yet.
            bool briteviaNemSzamitthat = false;
            if (BusinessObject.Kuldemeny.Tomeg < 1)
            {
                briteviaNemSzamitthat = true;
                BusinessObject.Kuldemeny.Tomeg = 1;
            }

            object tmp = briteviaMeghivasa(param);

            if (briteviaNemSzamitthat)
            {
                BusinessObject.Kuldemeny.Tomeg = 0;
            }

            return tmp;
        }

        private List<string> GetValaszthatoKulonszolgaltatasok()
        {
            // The selectable service list is fetched through the Tomeg workaround; the cast yields
            // null if the result is not a List<string>.
            return KerdezMegAzIPHtTomegMeretNemSzamit((bool b) =>
            {
                return BusinessObject.GetValaszthatoSzolgaltatsok();
            }, true) as List<string>;
        }

        private void SetValaszthatoKulonszolgaltatasok()
        {
            _valaszthatoKoulonszolgaltatasok = GetValaszthatoKulonszolgaltatasok();
            // K_IDO1 is not a model code, so it is added here to make its panel count as
            // selectable and permitted.
            _valaszthatoKoulonszolgaltatasok.Add("K_IDO1");//ido garancia ujabb panelja

            foreach (var kvp in _kulonszolgaltatasPanelItems)
            {
                // A first enabling pass; SetLathatokulonszolgaltatasok later sets IsEnabled again
                // from visibility and inherited codes.
                kvp.Value.IsEnabled = _valaszthatoKoulonszolgaltatasok.Contains(kvp.Key);
            }
        }

        private void SetPreferaltSzolgaltatasok()
        {
            // This local list shadows the field of the same name; only entries whose flag is "1"
            // are auto-selected.
            List<string> _preferaltSzolgaltatasok = new List<string>();
            foreach (var ssz in BusinessObject.Alapbeallitasok.Kulonszolgaltatasok)
            {
                string[] d = ssz.Split(';');
                if (d.Length == 2)
                {
                    if (d[1] == "1")//hogy benne van a vizualisan preferaltak kozott
                    {
                        _preferaltSzolgaltatasok.Add(d[0]);
                    }
                }
            }

            foreach (var ssz in _preferaltSzolgaltatasok)
            {
                if (_kulonszolgaltatasPanelItems.ContainsKey(ssz))
                {
                    var model = _kulonszolgaltatasPanelItems[ssz];
                    // Only panels currently enabled and visible are tried; each code is added,
                    // Dijszamitas(true) run, and on an error the failure is logged and the code
                    // removed.
                    if (model.IsEnabled && model.IsVisible)
                    {
                        BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add(ssz);

                        var briteviaRes = BusinessObject.Dijszamitas(true);
                        if (!string.IsNullOrEmpty(briteviaRes))
                        {
                            Logolas.Instance.ErrorFormat("Preferalt szolg beállítása nem sikerült: {0}, {1}", ssz, briteviaRes);
                            BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove(ssz);
                        }

                        // The request flag is cleared before the nested refresh, which would
                        // otherwise apply the preferences again; the loop still continues with the
                        // remaining codes.
                        BusinessObject.KellIgenyelniApreferaltSzolgaltatasokat = false;
                        KepernyoFrissit();
                    }
                }
            }
        }
        public override bool IsValid()
        {
            // The step is valid only with a non-empty list of choosable base services and all
            // rules passing.
            return this.BusinessObject.ValaszthatoAlapszolgaltatasok != null && this.BusinessObject.ValaszthatoAlapszolgaltatasok.Count > 0 && Validator.ValidateAll().IsValid;
        }

        public override bool IsFunction1Valid()
        {
            // The function button and going back follow the same check as finishing.
            return this.IsValid();
        }

        public override bool? IsFunction1ButtonVisible()
        {
            return true;
        }

        public override bool CanUsePrev()
        {
            return this.IsValid();
        }

        public override string GetFunction1ButtonText()
        {
            return Lokalizacio.Instance.GetUIString("UJ_KULDEMENY");
        }

        public override void OnFunction1()
        {
            // Records the chosen action before ClickFinish so the wizard knows what to do after
            // the save.
            this.BusinessObject.ValasztottAkcio = Akcio.UjRogzites;
            ClickFinish();
        }

        public override bool WizardCanFinish()
        {
            return this.IsValid();
        }

        public override void BeforeShow()
        {
            // Clears the previous fee error and the cached base services so the step starts
            // without stale messages.
            BriteviaHiba = string.Empty;
            BusinessObject.ValaszthatoAlapszolgaltatasok = null;
            // Zero values show as empty boxes here, unlike the constructor.
            _ertek = BusinessObject.Kuldemeny.Ertek > 0 ? BusinessObject.Kuldemeny.Ertek.ToString() : string.Empty;
            _utanvetel = BusinessObject.Kuldemeny.Utanvetel > 0 ? BusinessObject.Kuldemeny.Utanvetel.ToString() : string.Empty;
            if (BusinessObject.Kuldemeny.IsInverz && !BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_INV"))
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add("K_INV");
            }

            if (BusinessObject.Kuldemeny.IsInverz)
            {
                // Goes through the setter, so for inverz items IsFizDijalNoveltUv is also reset
                // and revalidation runs when a value had been set.
                Utanvetel = string.Empty;
            }

            // Default OrzesiIdo must be set before the refresh so the Orzido enable checks see the
            // final value.
            InitOrzesiIdo();

            if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Uj ||
                BusinessObject.VarazsloMod == KuldemenyWizardMode.TovabbiCsomag)
            {
                // For new items without AutomatikusTomeg an initial fee calculation runs before
                // the screen is refreshed.
                if (!BusinessObject.Alapbeallitasok.AutomatikusTomeg)
                {
                    BusinessObject.Dijszamitas();
                }
            }

            // HookResources unhooks first, so calling BeforeShow again does not subscribe the
            // handlers twice.
            HookResources();
            KepernyoFrissit();
            Validator.ValidateAll();
            base.BeforeShow();
        }

        public void UninitPartnerAdatControl()
        {
            BusinessObject.PartnerViewModel = null;
        }

        public override bool OnCancel()
        {
            // Handlers are removed and the partner view model released before the wizard closes.
            UnhookResources();
            UninitPartnerAdatControl();
            return true;
        }

        public override bool OnFinish()
        {
            // Waits while a user edit is still marked in progress, at most 10 times 500 ms, then
            // continues regardless; the wait blocks the calling thread.
            int cntToWaitWhenUserUpdate = 10;
            while (IsUserUpdateInProgress())
            {
                System.Threading.Thread.Sleep(500);
                cntToWaitWhenUserUpdate--;
                if (cntToWaitWhenUserUpdate < 1)
                    break;
            }

            // A time window without K_IDO or K_FNK gets K_IDO added before saving.
            if (this.BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_IDA") &&
                !this.BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_IDO") &&
                !this.BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_FNK"))
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add("K_IDO");
            }

            // Email status is Jelolve only when both the settings flag and the model permission
            // are set.
            BusinessObject.Kuldemeny.EmailStatusz = (BusinessObject.CimiratBeallitasok.bEmailKuldes && BusinessObject.CimiratEmailKuldesEngedlyezett)
                ? Logic.Kuldemeny.CimiratEmailStatus.Jelolve
                : Logic.Kuldemeny.CimiratEmailStatus.Nincs;

            BusinessObject.Dijszamitas();
            var briteviaHiba = string.Empty;

            // The base services are reset to null and read back right away; the entry with the
            // lowest FizDij supplies the variant for the save. With no entry the method returns
            // false without a message.
            BusinessObject.ValaszthatoAlapszolgaltatasok = null;

            var cheapest = BusinessObject.ValaszthatoAlapszolgaltatasok.OrderBy(s => s.FizDij).FirstOrDefault();
            if (cheapest != null)
            {
                int db = 0;
                // Non-numeric copy text leaves db at 0, meaning no copies.
                int.TryParse(_masolat, out db);

                // Enough numbers are needed for the item plus its copies. Example: copy text "3"
                // checks for 4.
                if (!VanElegRegszam(true, (1 + db)))
                {
                    MainWindow.Alert(new Telerik.Windows.Controls.DialogParameters() { Content = Gui.Services.DialogService.HyperlinkDialogs.TrackingNumber(Lokalizacio.Instance.GetUIString("RAGSZAM_ELFOGYOTT")) });
                    return false;
                }

                // The partner is saved first; if it returns a different partner code the item
                // takes it and fees are recalculated before the item is saved.
                string pkod = BusinessObject.PartnerViewModel.SavePartnerEsCimadat(
                    BusinessObject.Alapbeallitasok.Ugyfeladat1,
                    BusinessObject.Alapbeallitasok.Ugyfeladat2,
                    false).PartnerKod;

                //Ha valamiert a savePartner nem itta be a partnerkodot
                if (pkod != BusinessObject.Kuldemeny.Partnerkod)
                {
                    BusinessObject.Kuldemeny.Partnerkod = pkod;
                    BusinessObject.Dijszamitas();
                }

                // Mentes returns an error text, empty on success; the last argument is true only
                // in Javitas mode.
                briteviaHiba = BusinessObject.Kuldemeny.Mentes(BusinessObject.Alapbeallitasok.SzallitmanyEgyuttesKezbesitese, cheapest.SzolgValtozat, 0, UtanvetelMasolasa, this.BusinessObject.VarazsloMod == KuldemenyWizardMode.Javitas);

                // Copies are made only for a positive count outside Javitas mode after a
                // successful save; the list is saved first.
                if (db > 0 && (this.BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas) && string.IsNullOrEmpty(briteviaHiba))
                {
                    BusinessObject.feladojegyzek.Save();

                    briteviaHiba = Logic.KuldemenyMasolasManager.Masolas(BusinessObject.feladojegyzek, BusinessObject.Kuldemeny, db, BusinessObject.Alapbeallitasok.SzallitmanyEgyuttesKezbesitese, _utanverelMasolasa, (msg) =>
                    {
                        var ret = false;
                        // The callback returns ret, which is true only if the dialog's Closed
                        // handler has already run with a true result by the time
                        // MainWindow.Confirm returns.
                        MainWindow.Confirm(new Telerik.Windows.Controls.DialogParameters() { Header = Lokalizacio.Instance.GetUIString("KERDES"), Content = Lokalizacio.Instance.GetUIString(msg), Closed = new EventHandler<Telerik.Windows.Controls.WindowClosedEventArgs>((s, args) => {
                            if (args.DialogResult.HasValue)
                            {
                                if (args.DialogResult.Value)
                                {
                                    ret = true;
                                }
                            }
                        }) });
                        return ret;
                    });
                }

                if (!string.IsNullOrEmpty(briteviaHiba))
                {
                    // A save or copy error is shown in a WinForms message box and the step stays
                    // open.
                    System.Windows.Forms.MessageBox.Show(briteviaHiba, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);

                    return false;
                }
                    

                else
                {
                    // The saved Tomeg is kept in the settings as UtolsoTomeg.
                    BusinessObject.Alapbeallitasok.UtolsoTomeg = Convert.ToInt32(BusinessObject.Kuldemeny.Tomeg);

                    if (BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas)
                    {
                        BusinessObject.feladojegyzek.Save();

                        // For a shipment-managed parcel with no leader id, the list's DALVORIX data is
                        // reset and the list saved again.
                        if (BusinessObject.Kuldemeny.IsSzallitmanyKezelet && BusinessObject.Kuldemeny.VezerId == 0)
                        {
                            //mentes utan nullazva van
                            BusinessObject.feladojegyzek.DalvorixJegyzek.Reset();
                            BusinessObject.feladojegyzek.Save();
                        }
                    }

                    // Only a successful save unhooks the panels, releases the partner view model
                    // and lets the base class finish.
                    UnhookResources();
                    UninitPartnerAdatControl();
                    return base.OnFinish();
                }
            }
            // Reached when no base service was available.
            return false;
        }


        private bool VanElegRegszam(bool pIsSilent, int pMennyiseg)
        {
            // Passes the required quantity and the silent flag to App.Current.RagszamEllenorzes.
            return App.Current.RagszamEllenorzes(false, pIsSilent, pMennyiseg, 1);
        }

        private void InitOrzesiIdo()
        {
            //Default orzidok cornercase kezelesehez

            var cornerCaseOrzesIdok = new Dictionary<string, string[]>()
            {
                {"HA", new[] {"0","5","10"}},
                {"PM", new[] {"5","10"}},
                {"PP", new[] {"5","10"}},
                {"CS", new[] {"0","5","10"}}
            };

            // Defaults apply only when the settings hold an OrzesiIdo and the mode is neither
            // Modositas nor Javitas.
            if ((!string.IsNullOrEmpty(this.BusinessObject.Alapbeallitasok.OrzesiIdo)) &&
                (BusinessObject.VarazsloMod != KuldemenyWizardMode.Modositas) &&
                (BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas))
            {
                // Inverz items and KezbHely "RA" get "0"; a KezbHely missing from the table gets
                // "5".
                if (BusinessObject.Kuldemeny.IsInverz || BusinessObject.Kuldemeny.KezbHely == "RA")
                {
                    this.BusinessObject.Kuldemeny.OrzesiIdo = "0";
                }
                else if (!cornerCaseOrzesIdok.ContainsKey(BusinessObject.Kuldemeny.KezbHely))
                {
                    this.BusinessObject.Kuldemeny.OrzesiIdo = "5";
                }
                else
                {
                    var a = cornerCaseOrzesIdok[BusinessObject.Kuldemeny.KezbHely];
                    // For a listed KezbHely the value is replaced when it is not allowed there or
                    // OrzidoFirstModified is false: the settings default if allowed, else the
                    // first allowed value. Example: "PM" with default "0" gets "5"; "HA" with
                    // default "10" gets "10".
                    if (!a.Contains(BusinessObject.Kuldemeny.OrzesiIdo) || (!BusinessObject.Kuldemeny.OrzidoFirstModified))
                    {
                        if (a.Contains(this.BusinessObject.Alapbeallitasok.OrzesiIdo))
                        {
                            this.BusinessObject.Kuldemeny.OrzesiIdo = this.BusinessObject.Alapbeallitasok.OrzesiIdo;
                        }
                        else this.BusinessObject.Kuldemeny.OrzesiIdo = a[0];

                    }
                }
            }
        }


        private void InitKulonszolgaltatasPanel()
        {
            // Twenty panels are created, each with its localized name and an icon that may be
            // null.
            _kulonszolgaltatasPanelItems = new Dictionary<string, ucKulonszolgaltatasPanelModel>();
            _kulonszolgaltatasPanelItems.Add("K_IDO", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_IDO"), KszolgKod = "K_IDO", Ikon = GetKulonszolgaltatasIkon("K_IDO") });
            _kulonszolgaltatasPanelItems.Add("K_IDO1", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_IDO1"), KszolgKod = "K_IDO1", Ikon = GetKulonszolgaltatasIkon("K_IDO1") });
            _kulonszolgaltatasPanelItems.Add("K_ALA", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_ALA"), KszolgKod = "K_ALA", Ikon = GetKulonszolgaltatasIkon("K_ALA") });
            _kulonszolgaltatasPanelItems.Add("K_SKZ", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_SKZ"), KszolgKod = "K_SKZ", Ikon = GetKulonszolgaltatasIkon("K_SKZ") });
            _kulonszolgaltatasPanelItems.Add("K_TER", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_TER"), KszolgKod = "K_TER", Ikon = GetKulonszolgaltatasIkon("K_TER") });
            _kulonszolgaltatasPanelItems.Add("K_EKE", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_EKE"), KszolgKod = "K_EKE", Ikon = GetKulonszolgaltatasIkon("K_EKE") });
            _kulonszolgaltatasPanelItems.Add("K_MSZ", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_MSZ"), KszolgKod = "K_MSZ", Ikon = GetKulonszolgaltatasIkon("K_MSZ") });
            _kulonszolgaltatasPanelItems.Add("K_ESZ", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_ESZ"), KszolgKod = "K_ESZ", Ikon = GetKulonszolgaltatasIkon("K_ESZ") });
            _kulonszolgaltatasPanelItems.Add("K_AAA", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_AAA"), KszolgKod = "K_AAA", Ikon = GetKulonszolgaltatasIkon("K_AAA") });
            _kulonszolgaltatasPanelItems.Add("K_AAT", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_AAT"), KszolgKod = "K_AAT", Ikon = GetKulonszolgaltatasIkon("K_AAT") });
            _kulonszolgaltatasPanelItems.Add("K_ZSK", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_ZSK"), KszolgKod = "K_ZSK", Ikon = GetKulonszolgaltatasIkon("K_ZSK") });
            _kulonszolgaltatasPanelItems.Add("K_TOR", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_TOR"), KszolgKod = "K_TOR", Ikon = GetKulonszolgaltatasIkon("K_TOR") });
            _kulonszolgaltatasPanelItems.Add("K_TEV", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_TEV"), KszolgKod = "K_TEV", Ikon = GetKulonszolgaltatasIkon("K_TEV") });
            _kulonszolgaltatasPanelItems.Add("K_DOK", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_DOK"), KszolgKod = "K_DOK", Ikon = GetKulonszolgaltatasIkon("K_DOK") });
            _kulonszolgaltatasPanelItems.Add("K_BER", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_BER"), KszolgKod = "K_BER", Ikon = GetKulonszolgaltatasIkon("K_BER") });
            _kulonszolgaltatasPanelItems.Add("K_RLC", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_RLC"), KszolgKod = "K_RLC", Ikon = GetKulonszolgaltatasIkon("K_RLC") });
            _kulonszolgaltatasPanelItems.Add("K_LEZ", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_LEZ"), KszolgKod = "K_LEZ", Ikon = GetKulonszolgaltatasIkon("K_LEZ") });
            _kulonszolgaltatasPanelItems.Add("K_KNY", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_KNY"), KszolgKod = "K_KNY", Ikon = GetKulonszolgaltatasIkon("K_KNY") });
            _kulonszolgaltatasPanelItems.Add("K_EXT", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_EXT"), KszolgKod = "K_EXT", Ikon = GetKulonszolgaltatasIkon("K_EXT") });
            _kulonszolgaltatasPanelItems.Add("K_HUL", new ucKulonszolgaltatasPanelModel() { Megnevezes = Lokalizacio.Instance.GetUIString("K_HUL"), KszolgKod = "K_HUL", Ikon = GetKulonszolgaltatasIkon("K_HUL") });



            // Nineteen panels get public properties; K_HUL has none, so HookResources attaches no
            // handler to it.
            Idogarancia = _kulonszolgaltatasPanelItems["K_IDO"];
            AtfutasiIdo1 = _kulonszolgaltatasPanelItems["K_IDO1"];
            AlkalmiAtvevo = _kulonszolgaltatasPanelItems["K_ALA"];
            SajatKezbe = _kulonszolgaltatasPanelItems["K_SKZ"];
            Terjedelmes = _kulonszolgaltatasPanelItems["K_TER"];
            EgyediKezeles = _kulonszolgaltatasPanelItems["K_EKE"];
            Szombati = _kulonszolgaltatasPanelItems["K_MSZ"];
            Ejszakai = _kulonszolgaltatasPanelItems["K_ESZ"];
            Aruhazi = _kulonszolgaltatasPanelItems["K_AAA"];
            Teteles = _kulonszolgaltatasPanelItems["K_AAT"];
            Zsilipes = _kulonszolgaltatasPanelItems["K_ZSK"];
            Torekeny = _kulonszolgaltatasPanelItems["K_TOR"];
            Tertiveveny = _kulonszolgaltatasPanelItems["K_TEV"];
            DokMenedzsment = _kulonszolgaltatasPanelItems["K_DOK"];
            CimzettFizet = _kulonszolgaltatasPanelItems["K_BER"];
            Raklapcsere = _kulonszolgaltatasPanelItems["K_RLC"];
            PostaiLezaras = _kulonszolgaltatasPanelItems["K_LEZ"];
            KonnyitettKezbesites = _kulonszolgaltatasPanelItems["K_KNY"];
            ExtraKezeles = _kulonszolgaltatasPanelItems["K_EXT"];
        }

        private System.Windows.Media.Imaging.BitmapImage GetKulonszolgaltatasIkon(string kod)
        {
            System.Windows.Media.Imaging.BitmapImage ikon = null;

            // The icon is read from the Ikonok folder under the install path as {kod}.jpg; a
            // missing file yields null.
            string ikonPath = $"{Cimiratkitolto.Model.Infrastructure.ApplicationInstallPath}/Ikonok/{kod}.jpg";
            if (System.IO.File.Exists(ikonPath))
            {
                ikon = new System.Windows.Media.Imaging.BitmapImage();
                ikon.BeginInit();
                ikon.UriSource = new Uri(string.Format("file:///{0}", ikonPath), UriKind.RelativeOrAbsolute);
                // OnLoad makes WPF read the whole image at EndInit, so the file is not held open
                // afterwards.
                ikon.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad;
                ikon.EndInit();
            }

            return ikon;
        }

        private void OsszesSzolgaltatasExecute()
        {
            // Once set, the all-services mode stays on for this view model; KepernyoFrissit passes
            // it to SetLathatokulonszolgaltatasok on every later refresh.
            _osszesSzolgaltatasLathato = true;
            SetLathatokulonszolgaltatasok(true);
            OnPropertyChanged("OsszesSzolgaltatasGombVisible");
            KepernyoFrissit();
        }

        bool _osszesSzolgaltatasLathato = false;

        private void PlusCsomagCommandExecute()
        {
            // Each Plus command records its action and finishes the step, so the save in OnFinish
            // runs first.
            this.BusinessObject.ValasztottAkcio = Akcio.TovabbiCsomag;
            ClickFinish();
        }

        private void PlusCsereCsomagCommandExecute()
        {
            this.BusinessObject.ValasztottAkcio = Akcio.TovabbiCsereCsomag;
            ClickFinish();
        }

        private bool PlusInverzEnabled()
        {
            // cheapest holds the entry with the highest FizDij, since the order is descending.
            var cheapest = BusinessObject.ValaszthatoAlapszolgaltatasok.OrderByDescending(s => s.FizDij).FirstOrDefault();
            // Needs an agreement allowing inverz, a non-inverz item outside a lehivasos list, a
            // top base service other than "A_176_NET", a valid step, KezbHely found in the text
            // "HA,RA" and no linked inverz yet.
            return this.BusinessObject.feladojegyzek.Megallapodas.IsInverzIgenybeveheto &&
                !this.BusinessObject.Kuldemeny.IsInverz && !this.BusinessObject.feladojegyzek.IsLehivasos && 
                cheapest != null && cheapest.Alapszolgaltatas != "A_176_NET" && IsValid() &&
                "HA,RA".Contains(this.BusinessObject.Kuldemeny.KezbHely) && this.BusinessObject.Kuldemeny.KapcsolodoInverz == null;
        }

        private bool PlusCsomagEnabled()
        {
            var cheapest = this.BusinessObject.ValaszthatoAlapszolgaltatasok.OrderByDescending(s => s.FizDij).FirstOrDefault();
            // Needs a valid step and neither K_CSA nor K_CSE on the item.
            return IsValid()
                && !BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_CSA")
                && !BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_CSE");
        }

        private bool PlusCsereCsomagEnabled()
        {
            var cheapest = this.BusinessObject.ValaszthatoAlapszolgaltatasok.OrderByDescending(s => s.FizDij).FirstOrDefault();
            // Adds to the inverz conditions an agreement allowing exchange, KezbHely found in
            // "HA,PM", K_CSE among the selectable services and an item not managed by shipment.
            if (this.BusinessObject.feladojegyzek.Megallapodas.IsInverzIgenybeveheto &&
                this.BusinessObject.feladojegyzek.Megallapodas.IsCsereIgenybeveheto &&
                !this.BusinessObject.Kuldemeny.IsInverz && !this.BusinessObject.feladojegyzek.IsLehivasos &&
                cheapest != null && cheapest.Alapszolgaltatas != "A_176_NET" && IsValid() &&
                "HA,PM".Contains(this.BusinessObject.Kuldemeny.KezbHely) &&
                this.BusinessObject.Kuldemeny.KapcsolodoInverz == null &&
                this.BusinessObject.GetValaszthatoSzolgaltatsok().Contains("K_CSE") &&
                !this.BusinessObject.Kuldemeny.IsSzallitmanyKezelet)
            {
                // Also needs an empty or "0" copy count and exactly one item in the shipment.
                return (string.IsNullOrEmpty(MasolatDb) || (MasolatDb == "0")) && (this.BusinessObject.Kuldemeny.SzallitmanyKuldemenyekSzama == 1);
            }

            return false;
        }

        private void PlusInverzCommandExecute()
        {
            this.BusinessObject.ValasztottAkcio = Akcio.Inverz;
            ClickFinish();
        }

        private void KulonszolgaltatasPanelValtozott_Ido1(object sender, ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventArgs e)
        {
            //Ido garancia panel
            if (e.Akcio == ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventArgs.KulonszolgaltatasAkcio.Felvesz)
            {
                // Checking K_IDO1 removes K_IDO and unchecking adds it, which keeps K_IDO1 checked
                // exactly when K_IDO is absent, as SetKulonszolgaltatasok expects.
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove("K_IDO");
            }
            else
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add("K_IDO");
            }

            BusinessObject.Dijszamitas();
            KepernyoFrissit();
        }

        private void KulonszolgaltatasPanelValtozott(object sender, ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventArgs e)
        {
            // An event without a code only triggers the refresh.
            if (!string.IsNullOrEmpty(e.KulonszolgaltasKod))
            {
                if (e.Akcio == ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventArgs.KulonszolgaltatasAkcio.Felvesz)
                {
                    KulonszolgModositas(e.KulonszolgaltasKod, true);
                }
                else
                {
                    KulonszolgModositas(e.KulonszolgaltasKod, false);
                }

                BusinessObject.ValaszthatoAlapszolgaltatasok = null;
                var briteviaRes = BusinessObject.Dijszamitas();
                // If the fee run rejects the change, the user is alerted and the change reversed,
                // then fees are recalculated for the restored selection.
                if (!string.IsNullOrEmpty(briteviaRes))
                {
                    MainWindow.Alert(briteviaRes);

                    if (e.Akcio == ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventArgs.KulonszolgaltatasAkcio.Felvesz)
                    {
                        KulonszolgModositas(e.KulonszolgaltasKod, false);
                    }
                    else
                    {
                        KulonszolgModositas(e.KulonszolgaltasKod, true);
                    }

                    BusinessObject.ValaszthatoAlapszolgaltatasok = null;
                    BusinessObject.Dijszamitas();
                }
            }
            KepernyoFrissit();
        }


        private void KulonszolgModositas(string kulonszolgaltasKod, bool felvesz)
        {
            if (felvesz)
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add(kulonszolgaltasKod);
                // Adding K_BER turns IsFizDijalNoveltUv off directly on the model, the counterpart
                // of the IsFizDijalNoveltUv setter, which removes K_BER.
                if (kulonszolgaltasKod.Equals("K_BER"))
                {//ha bekerelmenyzest kerunk
                    BusinessObject.Kuldemeny.IsFizDijalNoveltUv = false;
                }
            }
            else
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove(kulonszolgaltasKod);
            }
        }

        public override void OnPrev()
        {
            // Handlers are removed before going back, then the model's
            // ValaszthatoSzallitasiModokSzukitese runs.
            UnhookResources();
            this.BusinessObject.ValaszthatoSzallitasiModokSzukitese();
        }

        private void HookResources()
        {
            // Removing first makes this idempotent; K_IDO1 gets its own handler because it toggles
            // K_IDO inversely.
            UnhookResources();
            Idogarancia.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            AtfutasiIdo1.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott_Ido1);
            AlkalmiAtvevo.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            SajatKezbe.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Terjedelmes.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            EgyediKezeles.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Szombati.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Ejszakai.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Aruhazi.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Teteles.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Zsilipes.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Torekeny.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Tertiveveny.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            DokMenedzsment.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            CimzettFizet.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Raklapcsere.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            PostaiLezaras.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            KonnyitettKezbesites.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            ExtraKezeles.PanelValtozott += new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);

        }

        private void UnhookResources()
        {
            // Removing a delegate that was never added leaves a C# event unchanged, so this is
            // harmless before any HookResources call.
            Idogarancia.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            AtfutasiIdo1.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott_Ido1);
            AlkalmiAtvevo.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            SajatKezbe.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Terjedelmes.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            EgyediKezeles.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Szombati.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Ejszakai.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Aruhazi.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Teteles.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Zsilipes.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Torekeny.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Tertiveveny.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            DokMenedzsment.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            CimzettFizet.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            Raklapcsere.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            PostaiLezaras.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            KonnyitettKezbesites.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
            ExtraKezeles.PanelValtozott -= new ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventHandler(this.KulonszolgaltatasPanelValtozott);
        }
    }
}
