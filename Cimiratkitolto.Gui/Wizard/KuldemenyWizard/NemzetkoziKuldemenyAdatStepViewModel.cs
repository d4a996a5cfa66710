/*
 * Drives the data step of the international shipment wizard. It mirrors the shipment's weight,
 * declared value, cash on delivery, customs value, currency, category and undeliverability choices
 * into bindable properties, and recalculates fees and validates after each edit. Setters write
 * through to BusinessObject.Kuldemeny only while IsCurrentStep holds, then call
 * ValidateOnPropertyChanged. That method runs Dijszamitas, keeps any error in BriteviaHiba for the
 * rules from InitRules, and redraws through KepernyoFrissit. BeforeShow must run before the step
 * is used, because it builds the eleven extra-service panels, the combo lists and the customs and
 * document child view models. OnFinish waits briefly for pending input, checks tracking-number
 * stock, saves partner and shipment, makes any copies and detaches the panels.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Gui.Services;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.Wizard.KuldemenyWizard.Model;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using ClsStr1;
using log4net;
using MvvmValidation;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard
{
    /// <summary>
    /// Most state lives in BusinessObject.Kuldemeny. The string fields _tomeg, _ertek, _utanvetel
    /// and _vamertek hold the text shown in the input boxes, which a setter rewrites into a
    /// normalised form once it accepts a value.
    /// </summary>
    internal class NemzetkoziKuldemenyAdatStepViewModel : WizardStepViewModelBase<NemzetkoziKuldemenyWizardModel>
    {
        /// <summary>
        /// Service panels keyed by service code such as "K_TEV". The field is null until
        /// InitKulonszolgaltatasPanel runs from BeforeShow, so KepernyoFrissit and the Set...
        /// methods that iterate it need BeforeShow first. RemovePanels clears it after a successful
        /// finish.
        /// </summary>
        private Dictionary<string, ucKulonszolgaltatasPanelModel> _kulonszolgaltatasPanelItems;

        /// <summary>
        /// SetEngedelyezettKulonszolgaltatasok assigns it the same list object as
        /// _valaszthatoKoulonszolgaltatasok, not a copy. SetLathatokulonszolgaltatasok shows a
        /// panel only when the panel's code is in this list.
        /// </summary>
        private List<string> _engedelyzettKulonszolgaltatasok = new List<string>();

        /// <summary>
        /// SetLathatokulonszolgaltatasok rebuilds this from the code part of every two-part
        /// "code;flag" default setting, whatever the flag is.
        /// </summary>
        private List<string> _preferaltSzolgaltatasok = new List<string>();

        /// <summary>
        /// Codes the fee backend reports as selectable for the current shipment. Replaced by a new
        /// list on every refresh through SetValaszthatoKulonszolgaltatasok.
        /// </summary>
        private List<string> _valaszthatoKoulonszolgaltatasok = new List<string>();

        /// <summary>
        /// Error from the latest Dijszamitas in ValidateOnPropertyChanged, where empty means the
        /// fee calculation succeeded. The Tomeg, Ertek and Utanvetel rules pass it to Lokalizacio
        /// as a UI string key, so one fee error marks all three fields. BeforeShow resets it.
        /// </summary>
        private string BriteviaHiba = string.Empty;

        /// <summary>
        /// In Modositas and Javitas mode the text fields are seeded from the stored shipment:
        /// Ertek, Vamertek and Tomeg with the invariant culture, and Utanvetel with the current
        /// culture. The recipient country is resolved next, then the rules are registered and
        /// validated once. VamadatokViewModel and DokumentumokViewModel are still null at that
        /// point, so their rules fail until BeforeShow creates them.
        /// </summary>
        public NemzetkoziKuldemenyAdatStepViewModel(NemzetkoziKuldemenyWizardModel businessObject,
            Dictionary<string, string> infoMessages) : base(businessObject)
        {
            if (businessObject.VarazsloMod == KuldemenyWizardMode.Modositas ||
                businessObject.VarazsloMod == KuldemenyWizardMode.Javitas)
            {
                // A meglévő - utólag módosítható adatok betöltése
                _ertek = businessObject.Kuldemeny.Ertek.ToString(CultureInfo.InvariantCulture);
                _utanvetel = businessObject.Kuldemeny.Utanvetel.ToString();
                _vamertek = businessObject.Kuldemeny.Vamertek.ToString(CultureInfo.InvariantCulture);
                _tomeg = businessObject.Kuldemeny.Tomeg.ToString(CultureInfo.InvariantCulture);

                // Each key is looked up as a public property of this class by name, and its value
                // is written through that property's setter by reflection. Any IsCurrentStep guard
                // in the setter therefore decides whether the value is kept.
                if (infoMessages != null)
                {
                    // A korábban rogzített infoMessageket elteszem, hogy megmutassam.
                    Type _thisType = typeof(NemzetkoziKuldemenyAdatStepViewModel);
                    foreach (var item in infoMessages)
                    {
                        PropertyInfo info = _thisType.GetProperty(item.Key);
                        info.SetValue(this, item.Value);
                    }
                }
            }

            // Cimzett orszag beallitasa
            SetCimzettOrszag(businessObject);

            // Rules have to be registered before ValidateAll, because the validator only checks
            // what was added to it.
            InitRules();
            Validator.ValidateAll();
        }

        /// <summary>
        /// Clears the country only when the wizard model itself is null. A model whose Kuldemeny is
        /// null leaves the current value untouched.
        /// </summary>
        private void SetCimzettOrszag(NemzetkoziKuldemenyWizardModel businessObject)
        {
            if(businessObject != null)
            {
                if(businessObject.Kuldemeny != null)
                {
                    SetCimzettOrszag(businessObject.Kuldemeny);
                }
            }
            else
            {
                CimzettOrszag = null;
            }
        }

        /// <summary>
        /// Matches the shipment's country code against sOrszId in the global country list. An empty
        /// code, or a code with no match, yields null. The result goes through the CimzettOrszag
        /// setter, so it only reaches BusinessObject while this step is current.
        /// </summary>
        private void SetCimzettOrszag(NemzetkoziKuldemeny nemzetkoziKuldemeny)
        {
            // Cimzett orszag kivalasztasa
            if(nemzetkoziKuldemeny.CimzettOrszag != "")
            {
                // The unit of work lives only for this one lookup and is disposed by the using
                // block.
                using (UnitOfWorkGlobalDb gdc = new UnitOfWorkGlobalDb())
                {
                    CimzettOrszag = gdc.Alapadatok.ListsclsOrszagok()
                        .FirstOrDefault(o => o.sOrszId == nemzetkoziKuldemeny.CimzettOrszag);
                }
            }
            else
            {
                CimzettOrszag = null;
            }
        }

        #region Properties

        public override string DisplayName => Lokalizacio.Instance.GetUIString("KULDEMENY_SV_KULDEMENY_ADATOK");

        private readonly List<string> colRendben = new List<string>();

        /// <summary>
        /// The setter ignores the assigned value and only raises a change notification while this
        /// step is current. The getter is true whenever colRendben is empty.
        /// </summary>
        public bool IsRendben
        {
            get => colRendben.Count == 0;
            set
            {
                if (IsCurrentStep)
                {
                    OnPropertyChanged(nameof(IsRendben));
                }
            }
        }

        public DokumentumokViewModel DokumentumokViewModel { get; set; }

        public VamadatokViewModel VamadatokViewModel { get; set; }

        /// <summary>Gets a value indicating whether [shall disable all kulonszolg].</summary>
        /// <value>
        /// <c>true</c> if [shall disable all kulonszolg]; otherwise, <c>false</c>.</value>
        private bool ShallDisableAllKulonszolg => BusinessObject.Kuldemeny.Tomeg == 0;

        private RelayCommand plusCsomagCommand;
        /// <summary>
        /// Created on first access. IsValid is its CanExecute, so the further-parcel button follows
        /// the full validation state.
        /// </summary>
        public RelayCommand PlusCsomagCommand => plusCsomagCommand ?? (plusCsomagCommand = new RelayCommand(PlusCsomagCommandExecute,IsValid));
        private RelayCommand plusInverzCommand;
        /// <summary>
        /// CanExecute is PlusInverzEnabled, which limits the inverse button to A_125_HAR shipments.
        /// </summary>
        public RelayCommand PlusInverzCommand => plusInverzCommand ?? (plusInverzCommand = new RelayCommand(PlusInverzCommandExecute, PlusInverzEnabled));

        /// <summary>
        /// Gets or sets the cimzett orszag.
        /// </summary>
        /// <value>
        /// The cimzett orszag.
        /// </value>
        public sclsOrszag CimzettOrszag
        {
            // Reads and writes the wizard model's country rather than a local field. Writes are
            // dropped unless this step is current, and also when BusinessObject is null.
            get => BusinessObject?.CimzettOrszag;
            set
            {
                if (IsCurrentStep)
                {
                    if (BusinessObject == null) return;
                    BusinessObject.CimzettOrszag = value;
                    OnPropertyChanged(nameof(CimzettOrszag));
                }
            }
        }

        private string _masolat = string.Empty;

        /// <summary>
        /// Copy count as typed. Only EnabledUtanVetelMasolasa and OnFinish parse it, and text that
        /// is not an integer counts as 0 there. Setting it also notifies EnabledUtanVetelMasolasa,
        /// so the copy-COD checkbox follows the count.
        /// </summary>
        public string MasolatDb
        {
            get => _masolat;
            set
            {
                if (IsCurrentStep)
                {
                    _masolat = value;
                    OnPropertyChanged( nameof (EnabledUtanVetelMasolasa));
                    OnPropertyChanged(nameof(MasolatDb));
                }
            }
        }

        /// <summary>
        /// Copies are offered only for a non-inverse shipment outside PlusInverz and Javitas modes.
        /// </summary>
        public bool IsEnabledMasolat
        {
            get
            {
                if (BusinessObject.Kuldemeny.IsInverz)
                    return false;

                return (BusinessObject.VarazsloMod != KuldemenyWizardMode.PlusInverz &&
                        BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas);
            }
        }

        /// <summary>
        /// Passed to Mentes and to NemzetkoziKuldemenyMasolasManager.Masolas in OnFinish. It starts
        /// as true, so copies carry the cash-on-delivery setting unless the user unticks it.
        /// </summary>
        private bool _utanverelMasolasa = true;

        public bool UtanvetelMasolasa
        {
            get => _utanverelMasolasa;
            set
            {
                if (IsCurrentStep)
                {
                    _utanverelMasolasa = value;
                    OnPropertyChanged(nameof(UtanvetelMasolasa));

                }
            }
        }

        /// <summary>
        /// True only when MasolatDb parses as a positive integer and the shipment is not inverse.
        /// "2" gives true, while "0", "-1", "" or "abc" give false.
        /// </summary>
        public bool EnabledUtanVetelMasolasa
        {
            get
            {
                int masolatdb = 0;

                if (int.TryParse(_masolat, out masolatdb))
                {
                    if (masolatdb > 0 && !BusinessObject.Kuldemeny.IsInverz)
                        return true;
                }

                return false;
            }
        }

        // Bekérhető-e decimális utánvét
        public bool UtanvetelIsDecimalVisible => BusinessObject.Kuldemeny.Tipus == "A_125_HAR";

        #endregion

        #region Kulonszolg

        /// <summary>
        /// Postaszolgálati
        /// </summary>
        public ucKulonszolgaltatasPanelModel Postaszolgalati { get; set; }
        /// <summary>
        /// Kiviteli vámnyilatkozat KKO
        /// </summary>
        public ucKulonszolgaltatasPanelModel KiviteliVamKKO { get; set; }
        /// <summary>
        /// Kiviteli vámnyilatkozat potlap
        /// </summary>
        public ucKulonszolgaltatasPanelModel KiviteliVamPotlap { get; set; }
        /// <summary>
        /// Elektronikus tértivevény
        /// </summary>
        public ucKulonszolgaltatasPanelModel ETertiveveny { get; set; }
        /// <summary>
        /// Felvétel háznál
        /// </summary>
        public ucKulonszolgaltatasPanelModel FelvetelHaznal { get; set; }
        /// <summary>
        /// Feladó kézbesítési rendelkezése
        /// </summary>
        public ucKulonszolgaltatasPanelModel FeladoKezbesitesiRendelkezese { get; set; }
        /// <summary>
        /// Terjedelmes küldemény
        /// </summary>
        public ucKulonszolgaltatasPanelModel Terjedelmes { get; set; }
        /// <summary>
        /// Törékeny küldemény
        /// </summary>
        public ucKulonszolgaltatasPanelModel Torekeny { get; set; }
        /// <summary>
        /// Tértivevény
        /// </summary>
        public ucKulonszolgaltatasPanelModel Tertiveveny { get; set; }
        /// <summary>
        /// Címzett fizet
        /// </summary>
        public ucKulonszolgaltatasPanelModel CimzettFizet { get; set; }
        /// <summary>
        /// Postai lezárás
        /// </summary>
        public ucKulonszolgaltatasPanelModel PostaiLezaras { get; set; }

        /// <summary>
        /// Panelek eltávolítása
        /// </summary>
        private void RemovePanels()
        {
            // Detaches the handler from each of the eleven panels before they are dropped, so a
            // panel that outlives this step no longer calls KulonszolgaltatasPanelValtozott. Every
            // panel property must be non-null here, which holds once InitKulonszolgaltatasPanel
            // has run.
            Postaszolgalati.PanelValtozott -= KulonszolgaltatasPanelValtozott;
            KiviteliVamKKO.PanelValtozott -= KulonszolgaltatasPanelValtozott;
            KiviteliVamPotlap.PanelValtozott -= KulonszolgaltatasPanelValtozott;
            ETertiveveny.PanelValtozott -= KulonszolgaltatasPanelValtozott;
            FelvetelHaznal.PanelValtozott -= KulonszolgaltatasPanelValtozott;
            FeladoKezbesitesiRendelkezese.PanelValtozott -= KulonszolgaltatasPanelValtozott;
            Terjedelmes.PanelValtozott -= KulonszolgaltatasPanelValtozott;
            Torekeny.PanelValtozott -= KulonszolgaltatasPanelValtozott;
            Tertiveveny.PanelValtozott -= KulonszolgaltatasPanelValtozott;
            CimzettFizet.PanelValtozott -= KulonszolgaltatasPanelValtozott;
            PostaiLezaras.PanelValtozott -= KulonszolgaltatasPanelValtozott;
            // After this the dictionary is empty and every panel property is null until the next
            // BeforeShow rebuilds them.
            _kulonszolgaltatasPanelItems.Clear();

            Postaszolgalati = null;
            KiviteliVamKKO = null;
            KiviteliVamPotlap = null;
            ETertiveveny = null;
            FelvetelHaznal = null;
            FeladoKezbesitesiRendelkezese = null;
            Terjedelmes = null;
            Torekeny = null;
            Tertiveveny = null;
            CimzettFizet = null;
            PostaiLezaras = null;
        }

        #endregion

        #region Műveletek, tranzakció

        /// <summary>
        /// Guards _bUserUpdateInProgress. Several property setters reset the flag through
        /// UserDataUpdated, and OnFinish polls it through IsUserUpdateInProgress.
        /// </summary>
        readonly object _lockDataChanged = new object();

        /// <summary>
        /// Felhasználói adatbevitel van folyamatban.
        /// </summary>
        public void UserDataChanged()
        {
            lock (_lockDataChanged)
            {
                _bUserUpdateInProgress = true;
            }
        }


        /// <summary>
        /// A felhasználói adatbevitel befejeződött, a varázsló befejezhető.
        /// </summary>
        public void UserDataUpdated()
        {
            lock(_lockDataChanged)
            {
                _bUserUpdateInProgress = false;
            }
        }
        /// <summary>
        /// Reads the flag under the same lock as the writers, so OnFinish's polling loop sees the
        /// latest value.
        /// </summary>
        public bool IsUserUpdateInProgress()
        {
            bool bIsChanging;

            lock (_lockDataChanged)
            {
                bIsChanging = _bUserUpdateInProgress;
            }

            return bIsChanging;
        }

        /// <summary>
        /// True from UserDataChanged until the next UserDataUpdated. Setters such as Tomeg, Ertek,
        /// Utanvetel and the undeliverability ones clear it at their end.
        /// </summary>
        private bool _bUserUpdateInProgress = false;

        #endregion

        #region Validation

        /// <summary>
        /// Valdidációs szabalyok leírása.
        /// </summary>
        private void InitRules()
        {
            // Tömeg ellenőrzése
            Validator.AddRule(
                () => Tomeg,
                () =>
                {
                    string strHibaUzenet = string.Empty;

                    // The weight is checked first. The fee error is reported only when the weight
                    // itself passes, so a weight message is never hidden behind it.
                    strHibaUzenet = NemzetkoziKuldemeny.TomegEllenorzes(BusinessObject.Kuldemeny, _tomeg, false);
                    if (string.IsNullOrWhiteSpace(strHibaUzenet) && !string.IsNullOrWhiteSpace(this.BriteviaHiba))
                    {
                        strHibaUzenet = Lokalizacio.Instance.GetUIString(this.BriteviaHiba);
                    }

                    if (strHibaUzenet == string.Empty)
                    {
                        return RuleResult.Valid();
                    }

                    return RuleResult.Invalid(strHibaUzenet);
                });

            // Értéknyilvánítás ellenőrzése
            Validator.AddRule(
                () => Ertek,
                () =>
                {
                    // An empty value is allowed, and any other value must pass IsInteger. A fee
                    // error is reported only after the format check succeeds.
                    if (!string.IsNullOrEmpty(Ertek) && !Ertek.IsInteger())
                    {
                        return RuleResult.Assert(false, Lokalizacio.Instance.GetUIString("INTVALIDATIONRES1"));
                    }

                    if (!string.IsNullOrEmpty(BriteviaHiba))
                    {
                        return RuleResult.Assert(false, Lokalizacio.Instance.GetUIString(BriteviaHiba));
                    }

                    // An empty RuleResult counts as valid in MvvmValidation.
                    return new RuleResult();
                });

            // Utánvét ellenőrzése
            Validator.AddRule(
                () => Utanvetel,
                () =>
                {
                    // Empty is allowed, and any other value may have at most three decimal places
                    // according to IsDecimalWithMaxDecimalDigits. As with Ertek, a fee error comes
                    // after the format check.
                    if (!string.IsNullOrEmpty(Utanvetel) && !Utanvetel.IsDecimalWithMaxDecimalDigits(3))
                    {
                        return RuleResult.Assert(false, Lokalizacio.Instance.GetUIString("IMPCSAKHAROMTIZEDESLEHET"));
                    }

                    if (!string.IsNullOrEmpty(BriteviaHiba))
                    {
                        return RuleResult.Assert(false, Lokalizacio.Instance.GetUIString(BriteviaHiba));
                    }

                    return new RuleResult();
                });

            // Küldemény kategória ellenőrzése
            Validator.AddRule(
                () => KivalasztottKuldemenyKategoria,
                () =>
                {
                    // Reads the shipment's stored category and Schengen flag, not the combo
                    // selection, so it checks whatever KivalasztottKuldemenyKategoria last wrote.
                    string strHibaUzenet = NemzetkoziKuldemeny.KuldemenyKategoriaEllenorzes(BusinessObject.Kuldemeny.Tipus, BusinessObject.Kuldemeny.KuldemenyKategoria, BusinessObject.Kuldemeny.CimzettOrszagShengeni);

                    if (strHibaUzenet == "")
                    {
                        return RuleResult.Valid();
                    }

                    return RuleResult.Invalid(strHibaUzenet);
                });

            // Exportengedélyszám ellenőrzése
            Validator.AddRule(
                () => ExportEngedelyszam,
                () =>
                {
                    // Each rule delegates to a NemzetkoziKuldemeny check that returns an empty
                    // string when the data is acceptable.
                    string strHibaUzenet = NemzetkoziKuldemeny.ExportEngedelySzamEllenorzes(BusinessObject.Kuldemeny.ExportEngedelyszam);

                    if (strHibaUzenet == "")
                    {
                        return RuleResult.Valid();
                    }

                    return RuleResult.Invalid(strHibaUzenet);
                });

            // Küldemény kategória magyarázat ellenőrzése
            Validator.AddRule(
                () => KuldemenyKategoriaMagyarazat,
                () =>
                {
                    string strHibaUzenet = NemzetkoziKuldemeny.KuldemenyKategoriaMagyarazatEllenorzes(BusinessObject.Kuldemeny.Tipus, BusinessObject.Kuldemeny.KuldemenyKategoria, BusinessObject.Kuldemeny.KuldemenyKategoriaMagyarazat, BusinessObject.Kuldemeny.CimzettOrszagShengeni);

                    if (strHibaUzenet == "")
                    {
                        return RuleResult.Valid();
                    }

                    return RuleResult.Invalid(strHibaUzenet);
                });

            // Vámérték ellenőrzése
            Validator.AddRule(
                () => Vamertek,
                () =>
                {
                    // Checks the text in _vamertek, which is the value the Vamertek setter last
                    // accepted, together with the shipment's customs items.
                    string strHibaUzenet = NemzetkoziKuldemeny.VamertekEllenorzes(BusinessObject.Kuldemeny, _vamertek, BusinessObject.Kuldemeny.NemzetkoziKuldemenyVamadatok , false);

                    if (strHibaUzenet == "")
                    {
                        return RuleResult.Valid();
                    }

                    return RuleResult.Invalid(strHibaUzenet);
                });

            // Valutanem ellenőrzése
            Validator.AddRule(
                () => KivalasztottValutanem,
                () =>
                {
                    string strHibaUzenet = NemzetkoziKuldemeny.ValutanemEllenorzes(BusinessObject.Kuldemeny.Valutanem, BusinessObject.Kuldemeny.CimzettOrszagShengeni);

                    if (strHibaUzenet == "")
                    {
                        return RuleResult.Valid();
                    }

                    return RuleResult.Invalid(strHibaUzenet);
                });

            // Kézbesíthetetlenség rendelkezés ellenőrzése
            Validator.AddRule(
                () => KezbesithetetlensegRendelkezes,
                () =>
                {
                    // The three undeliverability rules share one shape. Each passes the shipment
                    // type and the stored instruction, plus the parameter or transport mode where
                    // relevant.
                    string strHibaUzenet = NemzetkoziKuldemeny.KezbesithetetlensegRendelkezesEllenorzes(BusinessObject.Kuldemeny.Tipus, BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezes);

                    if (strHibaUzenet == "")
                    {
                        return RuleResult.Valid();
                    }

                    return RuleResult.Invalid(strHibaUzenet);
                });

            // Kézbesíthetetlenség rendelkezés paraméter ellenőrzése
            Validator.AddRule(
                () => KezbesithetetlensegRendelkezesParameter,
                () =>
                {
                    string strHibaUzenet = NemzetkoziKuldemeny.KezbesithetetlensegRendelkezesParameterEllenorzes(BusinessObject.Kuldemeny.Tipus, BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezes, BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezesParameter);

                    if (strHibaUzenet == "")
                    {
                        return RuleResult.Valid();
                    }

                    return RuleResult.Invalid(strHibaUzenet);
                });

            Validator.AddRule(
                () => KezbesithetetlensegRendelkezesSzallitasiMod,
                () =>
                {
                    string strHibaUzenet = NemzetkoziKuldemeny.KezbesithetetlensegRendelkezesSzallitasiModEllenorzes(BusinessObject.Kuldemeny.Tipus, BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezes, BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezesSzallitasiMod);

                    if (strHibaUzenet == "")
                    {
                        return RuleResult.Valid();
                    }

                    return RuleResult.Invalid(strHibaUzenet);
                });

            // Ha vannak szerkesztésben lévő vámadat elemek, nem engedem tovább lépni
            Validator.AddRule(
                () => VamadatokViewModel,
                () =>
                {
                    // Blocks moving on while a customs item is still being edited. A null
                    // VamadatokViewModel, as before BeforeShow, also fails this rule.
                    return RuleResult.Assert(VamadatokViewModel != null && !VamadatokViewModel.HasEditedEntity, "Szerkesztésben vannak Vamadat elemek");
                });

            // Kuldemeny ellenőrzése
            Validator.AddRule(
                () => BusinessObject.Kuldemeny,
                () =>
                {
                    // Shengeni országok esetén vámérték és a vámadatok nem kötelezőek. Bármi rogzitése hiba.
                    if (BusinessObject.Kuldemeny.CimzettOrszagShengeni && BusinessObject.Kuldemeny.Vamertek != 0)
                    {
                        return
                            RuleResult.Invalid(ErrorMessageProvider.GetErrorMessages()
                                .VamertekRogziteseNemEngedelyezett);
                    }

                    // Schengen shipments fail as soon as any customs item exists on the entity,
                    // regardless of its content.
                    if (BusinessObject.Kuldemeny.CimzettOrszagShengeni && BusinessObject.Kuldemeny.GetEntity().Vamadatok.Count != 0)
                    {
                        return
                            RuleResult.Invalid(ErrorMessageProvider.GetErrorMessages()
                                .VamadatokRogziteseNemEngedelyezett);
                    }

                    // Nem shengeni országok esetén a vámadatok ellenőrzése
                    if (!BusinessObject.Kuldemeny.CimzettOrszagShengeni && BusinessObject.Kuldemeny.GetEntity().Vamadatok != null)
                    {
                        // Returns the first failing customs item's message, so later items are not
                        // checked once one fails.
                        foreach (NemzetkoziKuldemenyVamadatEntity vamadat in BusinessObject.Kuldemeny.GetEntity().Vamadatok)
                        {
                            string sVamadatHibaUzenet = NemzetkoziKuldemenyVamadat.Adatellenorzes(vamadat,
                                BusinessObject.Kuldemeny.KuldemenyKategoria);
                            if (sVamadatHibaUzenet != "")
                            {
                                return RuleResult.Invalid(sVamadatHibaUzenet);
                            }
                        }
                    }

                    return RuleResult.Valid();
                });

            
            // Ha vannak szerkesztésben lévő dokumentum elemek, nem engedem tovább lépni
            Validator.AddRule(
                () => DokumentumokViewModel,
                () =>
                {
                    // Two separate rules target DokumentumokViewModel, so an open edit and an
                    // invalid document are reported independently. Both fail while it is null.
                    return RuleResult.Assert(DokumentumokViewModel != null && !DokumentumokViewModel.HasEditedEntity, "Szerkesztésben vannak dokumentum elemek");
                });

            // Ha vannak dokumentum elemek, akkor ellenőrzöm azokat
            Validator.AddRule(
                () => DokumentumokViewModel,
                () =>
                {
                    return RuleResult.Assert(DokumentumokViewModel != null && !DokumentumokViewModel.HasInvalidEntity, Lokalizacio.Instance.GetUIString("HIBASDOKUMENTUMADAT"));
                });
        }

        /// <summary>
        /// Validálás és esetlegesen megjelnítés
        /// </summary>
        /// <param name="pProperty"></param>
        private void ValidateOnPropertyChanged(string pProperty)
        {
            // Díjszámítás
            BriteviaHiba = BusinessObject.Dijszamitas(false);  

            // When the fee calculation succeeds, every rule is rerun. When it fails, only the
            // rules for pProperty run. That is enough for Tomeg, Ertek and Utanvetel to show the
            // new BriteviaHiba, but other properties keep their earlier results.
            if (string.IsNullOrEmpty(BriteviaHiba))
            {
                if (Validator.ValidateAll().IsValid)
                    IsRendben = true;
            }
            else
            {
                IsRendben = false;
                Validator.Validate(pProperty); // Change notification is not raised. So run manually.
            }

            // Makes WPF re-query CanExecute, so command buttons reflect the new validation state.
            CommandManager.InvalidateRequerySuggested();

            // The refresh runs after fee calculation and validation, so panel states and fee texts
            // show the recalculated values.
            KepernyoFrissit();
        }

        /// <summary>
        /// Képernyő frissítése, a kombó ill. a chackboxok tartalmának frissítése
        /// </summary>
        internal void KepernyoFrissit()
        {
            // Küldemény kulönszolgáltatások
            SetKulonszolgaltatasok();
            // Order matters here. Checked states come first because SetLathatokulonszolgaltatasok
            // hides K_POT unless it is ticked. SetEngedelyezettKulonszolgaltatasok zeroes the
            // weight of an inverse shipment before SetLathatokulonszolgaltatasok reads
            // ShallDisableAllKulonszolg, so an inverse shipment ends up with every panel disabled.
            SetValaszthatoKulonszolgaltatasok();
            SetEngedelyezettKulonszolgaltatasok();
            SetLathatokulonszolgaltatasok();

            // Igény szerinti preferált szolgáltatások kiválasztása
            if (BusinessObject.KellIgenyelniApreferaltSzolgaltatasokat)
                this.SetPreferaltSzolgaltatasok();

            // Raising these makes the boxes show the normalised text in _tomeg, _utanvetel and
            // _ertek. For example, "1 200" typed into Ertek comes back as "1200".
            OnPropertyChanged(nameof(Tomeg));
            OnPropertyChanged(nameof(Utanvetel));
            OnPropertyChanged(nameof(Ertek));
            

            // The IsEnabledDijPlusUtanvetel getter can itself write IsFizDijalNoveltUv, so reading
            // it after this notification can start a nested refresh; see that getter.
            OnPropertyChanged(nameof(IsEnabledDijPlusUtanvetel));
            OnPropertyChanged(nameof(IsFizDijalNoveltUv));
            OnPropertyChanged(nameof(FizDijalNoveltUvOsszeg));


            OnPropertyChanged(nameof(Alapdij));
            OnPropertyChanged(nameof(FizDij));
            OnPropertyChanged("SzallitmanyDij");
            OnPropertyChanged("SzallitmanyTomeg");
            OnPropertyChanged(nameof(KulonszolgDij));


            OnPropertyChanged("IsErtesitesEngedelyzett");
            OnPropertyChanged("IsEElorejelzesEngedelyzett");
            OnPropertyChanged(nameof(IsEnabledErteknyilvanitas));
            OnPropertyChanged("IsEnabledVamertek");
        }

        /// <summary>
        /// The shipment's service list is the source of truth. Each panel is ticked exactly when
        /// its code is in that list.
        /// </summary>
        private void SetKulonszolgaltatasok()
        {
            foreach (var itemViewModel in _kulonszolgaltatasPanelItems.Values)
            {
                itemViewModel.IsChecked = BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains(itemViewModel.KszolgKod);
            }
        }

        /// <summary>
        /// Copies the reference to the selectable list rather than its items. It also normalises
        /// the weight: any non-positive weight, and the weight of every inverse shipment, becomes
        /// 0, which makes ShallDisableAllKulonszolg true.
        /// </summary>
        private void SetEngedelyezettKulonszolgaltatasok()
        {
            _engedelyzettKulonszolgaltatasok = _valaszthatoKoulonszolgaltatasok;

            if (!(BusinessObject.Kuldemeny.Tomeg > 0) || BusinessObject.Kuldemeny.IsInverz)
            {
                BusinessObject.Kuldemeny.Tomeg = 0;
            }

        }

        /// <summary>
        /// A panel is shown and enabled when its code is selectable. K_POT stays hidden unless
        /// already ticked, K_VNY is hidden for Schengen countries, and a zero weight disables every
        /// panel while leaving it visible.
        /// </summary>
        private void SetLathatokulonszolgaltatasok()
        {
            _preferaltSzolgaltatasok = new List<string>();

            // Settings entries have the form "code;flag", and any entry that does not split into
            // exactly two parts is skipped.
            foreach (string item in BusinessObject.Alapbeallitasok.Kulonszolgaltatasok)
            {
                string[] itemArray = item.Split(';');

                if (itemArray.Length == 2)
                {
                    _preferaltSzolgaltatasok.Add(itemArray[0]);
                }
            }

            bool shallDisableAllKulonszolg = ShallDisableAllKulonszolg;

            foreach (var item in _kulonszolgaltatasPanelItems)
            {
                // This overwrites the IsEnabled value set by SetValaszthatoKulonszolgaltatasok
                // with the visibility result.
                item.Value.IsVisible = _engedelyzettKulonszolgaltatasok.Contains(item.Key);
                item.Value.IsEnabled = item.Value.IsVisible;

                if (item.Key == "K_POT" && !item.Value.IsChecked)
                {
                    item.Value.IsVisible = false;
                    item.Value.IsEnabled = false;
                }

                if(item.Key == "K_VNY" && BusinessObject.Kuldemeny.CimzettOrszagShengeni)
                {
                    _kulonszolgaltatasPanelItems["K_VNY"].IsVisible = false;
                    _kulonszolgaltatasPanelItems["K_VNY"].IsEnabled = false;
                }

                if (item.Value.IsEnabled && shallDisableAllKulonszolg)
                {
                    item.Value.IsEnabled = false;
                }

                // A nem látható különszolgáltatásokat törölni kell a küldeményről, de csak javítás módban és ha a küldemény tömege nagyobb mint 0
                if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Javitas && !item.Value.IsVisible && BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains(item.Key) && BusinessObject.Kuldemeny.Tomeg > 0)
                {
                    // In Javitas mode with a positive weight, a ticked service that is now hidden
                    // is dropped from the shipment. For example, a ticked K_VNY is removed once
                    // the recipient country is Schengen.
                    BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove(item.Key);
                }
            }
        }

        /// <summary>
        /// Runs a fee-backend query that needs a weight even when the caller only wants a service
        /// list. A weight below 1 is raised to 1 for the call and then set to 0. For example,
        /// weight 0 becomes 1 during the call and 0 afterwards, while weight 250 is left alone.
        /// param is passed to the delegate unchanged.
        /// </summary>
        private object KerdezMegAzIPHtTomegMeretNemSzamit(Func<bool, object> briteviaMeghivasa, bool param)
        {
            bool bMostSulyozas = false;

            // Az BRITEVIA hívásához tömeg kell, ezért ha még nincs, ideiglenesen 1-re állítjuk
            if (this.BusinessObject.Kuldemeny.Tomeg < 1)
            {
                bMostSulyozas = true;
                this.BusinessObject.Kuldemeny.Tomeg = 1;
            }

            object lstRet = briteviaMeghivasa(param);

            if (bMostSulyozas)
            {
                // Az ideiglenes tömeg visszaállítása
                this.BusinessObject.Kuldemeny.Tomeg = 0;
            }

            return lstRet;
        }

        /// <summary>
        /// Wraps GetValaszthatoSzolgaltatsok in the temporary-weight helper. The result is cast
        /// back with as, so anything other than a List&lt;string&gt; becomes null.
        /// </summary>
        private List<string> GetValaszthatoKulonszolgaltatasok()
        {
            List<string> lstRet = KerdezMegAzIPHtTomegMeretNemSzamit((param) =>
            {
                return this.BusinessObject.GetValaszthatoSzolgaltatsok();
            }, true) as List<string>;

            return lstRet;
        }

        /// <summary>
        /// Enables each panel whose code the backend offers. It then forces K_POT off, and K_VNY
        /// off for Schengen countries, whatever the backend returned.
        /// </summary>
        private void SetValaszthatoKulonszolgaltatasok()
        {
            // Kérdezzük meg milyen szolgáltatások lehetnek választhatóak
            _valaszthatoKoulonszolgaltatasok = GetValaszthatoKulonszolgaltatasok();

            // majd a szerint állítgatjuk az engedelyezettséget

            foreach (var item in _kulonszolgaltatasPanelItems)
            {
                item.Value.IsEnabled = _valaszthatoKoulonszolgaltatasok.Contains(item.Key);
            }

            if (_kulonszolgaltatasPanelItems.ContainsKey("K_POT"))
            {
                _kulonszolgaltatasPanelItems["K_POT"].IsEnabled = false;
            }

            if (BusinessObject.Kuldemeny.CimzettOrszagShengeni && _kulonszolgaltatasPanelItems.ContainsKey("K_VNY"))
            {
                _kulonszolgaltatasPanelItems["K_VNY"].IsEnabled = false;
            }
        }

        /// <summary>
        /// Adds default services whose settings flag is "1" (for example "K_TEV;1", but not
        /// "K_TEV;0") when their panel is both enabled and visible. Each addition is tried with a
        /// fee calculation, and it is logged and removed again if that fails.
        /// </summary>
        private void SetPreferaltSzolgaltatasok()
        {
            List<string> lstPreferaltSzolgaltatasok = new List<string>();

            foreach (string item in BusinessObject.Alapbeallitasok.Kulonszolgaltatasok)
            {
                string[] itemArray = item.Split(';');

                if ((itemArray.Length == 2) && (itemArray[1] == "1"))
                {
                    lstPreferaltSzolgaltatasok.Add(itemArray[0]);
                }
            }

            foreach (string sItem in lstPreferaltSzolgaltatasok)
            {
                if (_kulonszolgaltatasPanelItems.ContainsKey(sItem))
                {
                    ucKulonszolgaltatasPanelModel psKuldemenyKulonszolgaltatas  = _kulonszolgaltatasPanelItems[sItem];

                    if(psKuldemenyKulonszolgaltatas.IsEnabled && psKuldemenyKulonszolgaltatas.IsVisible)
                    {
                        BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add(sItem);
                        string sBriteviaHiba = BusinessObject.Dijszamitas(true);

                        if (!String.IsNullOrEmpty(sBriteviaHiba))
                        {
                            Logolas.Instance.ErrorFormat("Preferalt szolg beállítása nem sikerült: {0}, {1}", sItem, sBriteviaHiba);
                            BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove(sItem);
                        }

                        // The flag is cleared before the nested KepernyoFrissit, which would
                        // otherwise call back into this method. It is cleared only when at least
                        // one preferred panel was usable, so otherwise the request stays pending
                        // for the next refresh.
                        BusinessObject.KellIgenyelniApreferaltSzolgaltatasokat = false;
                        this.KepernyoFrissit();
                    }
                }
            }
        }

        #endregion

        /// <summary>
        /// Revalidates everything on every call. It is used as CanExecute, for the finish and
        /// previous checks, and by Function1.
        /// </summary>
        public override bool IsValid()
        {
            return Validator.ValidateAll().IsValid;
        }

        public override bool IsFunction1Valid()
        {
            return IsValid();
        }

        public override bool? IsFunction1ButtonVisible()
        {
            return true;
        }

        /// <summary>
        /// Going back is blocked as well while the step is invalid.
        /// </summary>
        public override bool CanUsePrev()
        {
            return IsValid();
        }

        public override string GetFunction1ButtonText()
        {
            return Lokalizacio.Instance.GetUIString("UJ_KULDEMENY");
        }

        /// <summary>
        /// Saves through the normal finish path, with UjRogzites as the follow-up action.
        /// </summary>
        public override void OnFunction1()
        {
            BusinessObject.ValasztottAkcio = Akcio.UjRogzites;
            ClickFinish();
        }

        /// <summary>
        /// A varázsló végezhet a folyamaton
        /// </summary>
        /// <returns></returns>
        public override bool WizardCanFinish()
        {
            return IsValid();
        }


        /// <summary>
        /// Nothing happens on Next, because saving is done in OnFinish.
        /// </summary>
        public override void WizardOnNext()
        {
        }

        /// <summary>
        /// Wizard lépés megkezdése előtt elvégezendő feladatok (Wizard Next gombjának megnyomásának megfelelő)
        /// </summary>
        public override void BeforeShow()
        {
            // Clears a fee error left over from an earlier visit before the fields are reloaded.
            BriteviaHiba = string.Empty;

            // Meglévő vagy nem meglévő értékek betöltése
            _ertek = BusinessObject.Kuldemeny.Ertek > 0 ? BusinessObject.Kuldemeny.Ertek.ToString(CultureInfo.InvariantCulture) : string.Empty;
            // Zero values load as empty text, so a new shipment shows blank boxes instead of "0".
            _utanvetel = BusinessObject.Kuldemeny.Utanvetel > 0 ? BusinessObject.Kuldemeny.Utanvetel.ToString() : string.Empty;

            // Módosítás és javítás esetén a meglévő vámérték betöltése
            if ((BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas) || (BusinessObject.VarazsloMod == KuldemenyWizardMode.Javitas))
            {
                // The customs value is loaded only from an existing shipment. In other modes
                // _vamertek keeps whatever text it already holds.
                _vamertek = BusinessObject.Kuldemeny.Vamertek.ToString(CultureInfo.InvariantCulture);
            }

            // Panels are rebuilt on every visit. This has to precede any refresh, because the
            // Set... methods iterate the dictionary it creates.
            InitKulonszolgaltatasPanel();

            // Inverznél alapból legyen a listában a K_INV jelölés
            if (BusinessObject.Kuldemeny.IsInverz && !BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_INV"))
            {
                // Added only once, even when the step is shown again.
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add("K_INV");
            }

            // Ha inverz küldemény, akkor nincs utánvét
            if (BusinessObject.Kuldemeny.IsInverz)
            {
                // Goes through the Utanvetel setter. When this is the current step and an amount
                // or the fee-increased COD was set, both are reset.
                Utanvetel = String.Empty;
            }

            Validator.ValidateAll();

            // Valutanem
            Valutanem emptyItem = new Valutanem() { ValutanemCode = "", ValutanemNev = "" };
            // The empty item lets the combo show no currency. A stored code that matches none of
            // HUF, EUR or USD falls back to it.
            Valutanemek = new ObservableCollection<Valutanem>
            {
                emptyItem,
                new Valutanem() { ValutanemCode = "HUF", ValutanemNev = "HUF" },
                new Valutanem() { ValutanemCode = "EUR", ValutanemNev = "EUR" },
                new Valutanem() { ValutanemCode = "USD", ValutanemNev = "USD" }
            };
            var kivalasztottValutanem = Valutanemek.FirstOrDefault(i => i.ValutanemCode == BusinessObject.Kuldemeny.Valutanem);
            
            KivalasztottValutanem = kivalasztottValutanem ?? emptyItem;

            // Küldemény kategóriák
            using (UnitOfWorkGlobalDb gdc = new UnitOfWorkGlobalDb())
            {

                // Categories come from the "VamKuldFajta" selection list. Each code goes through
                // Convert.ToInt32, which throws FormatException on a non-numeric code. The
                // ObservableCollection constructor enumerates the query at once, inside the using
                // block.
                ValaszthatoKuldemenyKategoriak = new ObservableCollection<KuldemenyKategoria>(
                        from v in gdc.Alapadatok.ListValasztas()
                            where v.sLista == "VamKuldFajta"
                      select new KuldemenyKategoria()
                      {
                          Id = Convert.ToInt32(v.sKod),
                          Megnevezes = v.sNev
                      });
            }

            // With no matching Id the selection becomes null, and the setter then leaves the
            // stored category unchanged.
            KivalasztottKuldemenyKategoria = ValaszthatoKuldemenyKategoriak.FirstOrDefault(i => i.Id == BusinessObject.Kuldemeny.KuldemenyKategoria);

            // Kézbesíthetetlenség rendelkezés
            ValaszthatoKezbesithetetlensegRendelkezesek = new ObservableCollection<KezbesithetetlensegRendelkezes>
            {
                new KezbesithetetlensegRendelkezes() {Id = 0, Megnevezes = ""},
                new KezbesithetetlensegRendelkezes() {Id = 1, Megnevezes = Lokalizacio.Instance.GetUIString("KEZBESITHETETLENSEG_RENDELKEZES_KULDJEK_VISSZA_A_FELADONAK_X_NAP_UTAN")},
                new KezbesithetetlensegRendelkezes() {Id = 2, Megnevezes = Lokalizacio.Instance.GetUIString("KEZBESITHETETLENSEG_RENDELKEZES_KULDJEK_A_CIMZETTNEK_AZ_ALABBI_CIMRE")},
                new KezbesithetetlensegRendelkezes() {Id = 3, Megnevezes = Lokalizacio.Instance.GetUIString("KEZBESITHETETLENSEG_RENDELKEZES_AZONNAL_KULDJEK_VISSZA_A_FELADONAK")},
                new KezbesithetetlensegRendelkezes() {Id = 4, Megnevezes = Lokalizacio.Instance.GetUIString("KEZBESITHETETLENSEG_RENDELKEZES_KEZELJEK_UGY_MINT_AMIROL_LEMONDTAK")}
            };

            // Ids 0 to 4 are matched against the stored instruction, and Id 0 has an empty label.
            // A stored value outside that range gives a null selection.
            KivalasztottKezbesithetetlensegRendelkezes = ValaszthatoKezbesithetetlensegRendelkezesek.FirstOrDefault(i => i.Id == BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezes);


            // Written through the setter, so the parameter is validated and the fees are
            // recalculated as well.
            KezbesithetetlensegRendelkezesParameter = BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezesParameter;

            // Kézbesíthetetlenség rendelkezés szállítási mód
            ValaszthatoKezbesithetetlensegRendelkezesSzallitasiModok = new ObservableCollection<KezbesithetetlensegRendelkezesSzallitasiMod>
            {
                new KezbesithetetlensegRendelkezesSzallitasiMod() {Id = 0, Megnevezes = Lokalizacio.Instance.GetUIString("KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD_FELULETI")},
                new KezbesithetetlensegRendelkezesSzallitasiMod() {Id = 1, Megnevezes = Lokalizacio.Instance.GetUIString("KEZBESITHETETLENSEG_RENDELKEZES_SZALLITASIMOD_LEGI")}
            };

            // The transport mode offers Ids 0 and 1. Any other stored value leaves the selection
            // null.
            KivalasztottKezbesithetetlensegRendelkezesSzallitasiMod = ValaszthatoKezbesithetetlensegRendelkezesSzallitasiModok.FirstOrDefault(i => i.Id == BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezesSzallitasiMod);

            // New child view models are created on each visit. OnFinish saves their EntityList
            // contents, and the rules on these properties stop failing only once they exist.
            DokumentumokViewModel = new DokumentumokViewModel(BusinessObject.Kuldemeny, true);

            VamadatokViewModel = new VamadatokViewModel(this, true);

            // Runs the fee calculation and refresh for the loaded data. No rule in InitRules
            // targets EMSPrintPakkVisibility, so on a fee error the single-property validation
            // adds no message.
            ValidateOnPropertyChanged(nameof(EMSPrintPakkVisibility));

            base.BeforeShow();
        }

        /// <summary>
        /// A varázsló befejezése: a küldemény mentése és az esetleges másolatok elkészítése
        /// </summary>
        public override bool OnFinish()
        {
            // Várakozás a folyamatban lévő felhasználói adatbevitel befejezésére
            int iProbalkozas = 10;
            // Polls at most ten times, 500 ms apart, so the calling thread waits up to about five
            // seconds. After that it carries on even if input is still flagged as in progress.
            while (IsUserUpdateInProgress())
            {
                Thread.Sleep(500);
                iProbalkozas--;
                if (iProbalkozas < 1)
                    break;
            }

            // The e-mail status is marked only when both the address-sheet setting and the
            // wizard's permission allow it.
            BusinessObject.Kuldemeny.EmailStatusz = BusinessObject.CimiratBeallitasok.bEmailKuldes && BusinessObject.CimiratEmailKuldesEngedlyezett
                ? NemzetkoziKuldemeny.CimiratEmailStatus.Jelolve
                : NemzetkoziKuldemeny.CimiratEmailStatus.Nincs;

            BusinessObject.Dijszamitas(false);

            string sHibaUzenet = string.Empty;
            int iMasolatDb = 0;
            // An empty or non-numeric copy count leaves iMasolatDb at 0.
            int.TryParse(_masolat, out iMasolatDb);

            // Van-e elég ragszám a küldeményhez és a másolatokhoz
            if (!VanElegRegszam(true, 1 + iMasolatDb))
            {
                // Stock is checked for the shipment plus every copy, so three copies need four
                // tracking numbers. On a shortage the dialog is shown and the step stays open.
                MainWindow.Alert(new Telerik.Windows.Controls.DialogParameters()
                {
                    Content = Services.DialogService.HyperlinkDialogs.TrackingNumber(Lokalizacio.Instance.GetUIString("RAGSZAM_ELFOGYOTT"))
                });
                return false;
            }

            // The partner and address are saved first. A changed partner code is copied onto the
            // shipment, and the fees are recalculated before the shipment is saved.
            string sPartnerKod = BusinessObject.PartnerViewModel.SavePartnerEsCimadat(BusinessObject.Alapbeallitasok.Ugyfeladat1, BusinessObject.Alapbeallitasok.Ugyfeladat2, false).PartnerKod;
            if (sPartnerKod != BusinessObject.Kuldemeny.Partnerkod)
            {
                BusinessObject.Kuldemeny.Partnerkod = sPartnerKod;
                BusinessObject.Dijszamitas(false);
            }

            // Saves with the current customs items and documents. The last argument tells Mentes
            // whether this is a correction.
            sHibaUzenet = BusinessObject.Kuldemeny.Mentes(
                VamadatokViewModel.EntityList.ToList<NemzetkoziKuldemenyVamadat>(),
                DokumentumokViewModel.EntityList.ToList<NemzetkoziKuldemenyDokumentum>(),
                0,
                UtanvetelMasolasa,
                BusinessObject.VarazsloMod == KuldemenyWizardMode.Javitas);

            // Másolatok készítése
            if (iMasolatDb > 0 && BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas && string.IsNullOrEmpty(sHibaUzenet))
            {
                // The posting list is saved before copies are made into it.
                BusinessObject.feladojegyzek.Save();
                sHibaUzenet = NemzetkoziKuldemenyMasolasManager.Masolas(BusinessObject.feladojegyzek, BusinessObject.Kuldemeny, iMasolatDb, _utanverelMasolasa);
            }

            if (!string.IsNullOrEmpty(sHibaUzenet))
            {
                // Any error from saving or copying is shown, and returning false keeps the wizard
                // on this step.
                System.Windows.Forms.MessageBox.Show(sHibaUzenet, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                return false;
            }

            // Remembers the weight for the next shipment. Convert.ToInt32 rounds a decimal to the
            // nearest integer with ties to even, so 2.5 becomes 2 and 3.5 becomes 4.
            BusinessObject.Alapbeallitasok.UtolsoTomeg = Convert.ToInt32(BusinessObject.Kuldemeny.Tomeg);

            if (BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas)
            {
                // Corrections skip saving and reloading the posting list.
                BusinessObject.feladojegyzek.Save();
                BusinessObject.feladojegyzek.NemzetkoziJegyzek.ReloadKuldemenyek();
            }

            // Panels are detached only on success. Every earlier return keeps them so the user can
            // continue editing.
            RemovePanels();

            return base.OnFinish();
        }

        private bool VanElegRegszam(bool pIsSilent, int pMennyiseg)
        {
            // pMennyiseg is the number of tracking numbers needed, and OnFinish passes 1 plus the
            // copy count.
            return App.Current.RagszamEllenorzes(false, pIsSilent, pMennyiseg, 2);
        }

        /// <summary>
        /// Különszolgáltatás panelek létrehozása
        /// </summary>
        private void InitKulonszolgaltatasPanel()
        {
            // A new dictionary replaces the previous one, and each AddKulonszolgaltatasPanel call
            // fills it and subscribes to the panel.
            _kulonszolgaltatasPanelItems = new Dictionary<string, ucKulonszolgaltatasPanelModel>();

            // Each service code is also the localisation key of the panel's label and the name of
            // its icon file.
            Postaszolgalati = AddKulonszolgaltatasPanel("K_PSZ");
            KiviteliVamKKO = AddKulonszolgaltatasPanel("K_VNY");
            KiviteliVamPotlap = AddKulonszolgaltatasPanel("K_POT");
            ETertiveveny = AddKulonszolgaltatasPanel("K_ETV");
            FelvetelHaznal = AddKulonszolgaltatasPanel("K_TEP");
            FeladoKezbesitesiRendelkezese = AddKulonszolgaltatasPanel("K_KRF");
            Terjedelmes = AddKulonszolgaltatasPanel("K_TER");
            Torekeny = AddKulonszolgaltatasPanel("K_TOR");
            Tertiveveny = AddKulonszolgaltatasPanel("K_TEV");
            CimzettFizet = AddKulonszolgaltatasPanel("K_BER");
            PostaiLezaras = AddKulonszolgaltatasPanel("K_LEZ");

            // Runs the same sequence as KepernyoFrissit here, so preferred services are applied
            // before the first fee calculation.
            SetKulonszolgaltatasok();
            SetValaszthatoKulonszolgaltatasok();
            SetEngedelyezettKulonszolgaltatasok();
            SetLathatokulonszolgaltatasok();

            if (BusinessObject.KellIgenyelniApreferaltSzolgaltatasokat)
                SetPreferaltSzolgaltatasok();

            // Új rögzítés vagy további csomag esetén díjszámítás, ha nincs automatikus tömeg
            if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Uj || BusinessObject.VarazsloMod == KuldemenyWizardMode.TovabbiCsomag)
            {
                // For a new shipment or a further parcel, the fee is computed here unless the
                // weight is filled in automatically.
                if (!BusinessObject.Alapbeallitasok.AutomatikusTomeg)
                {
                    BusinessObject.Dijszamitas(false);
                }
            }

            KepernyoFrissit();
        }

        /// <summary>
        /// Adding the same code twice would make Dictionary.Add throw ArgumentException.
        /// </summary>
        private ucKulonszolgaltatasPanelModel AddKulonszolgaltatasPanel(string kod)
        {
            ucKulonszolgaltatasPanelModel panel = new ucKulonszolgaltatasPanelModel()
            {
                Megnevezes = Lokalizacio.Instance.GetUIString(kod),
                KszolgKod = kod,
                Ikon = GetKulonszolgaltatasIkon(kod)
            };

            _kulonszolgaltatasPanelItems.Add(kod, panel);
            panel.PanelValtozott += KulonszolgaltatasPanelValtozott;

            return panel;
        }

        /// <summary>
        /// A különszolgáltatás ikonjának betöltése a telepítési könyvtárból
        /// </summary>
        private BitmapImage GetKulonszolgaltatasIkon(string kod)
        {
            BitmapImage ikon = null;
            // Looks for Ikonok/<code>.jpg under the install path. A missing file returns null, and
            // the panel then has no icon.
            string sFajl = string.Format("{0}/Ikonok/{1}.jpg", Infrastructure.ApplicationInstallPath, kod);

            if (File.Exists(sFajl))
            {
                ikon = new BitmapImage();
                ikon.BeginInit();
                ikon.UriSource = new Uri(string.Format("file:///{0}", sFajl), UriKind.RelativeOrAbsolute);
                // OnLoad reads the whole image during EndInit, so the file is not held open
                // afterwards.
                ikon.CacheOption = BitmapCacheOption.OnLoad;
                ikon.EndInit();
            }

            return ikon;
        }

        private void PlusCsomagCommandExecute()
        {
            // The follow-up action is set before ClickFinish, so the finish path can read it.
            BusinessObject.ValasztottAkcio = Akcio.TovabbiCsomag;
            ClickFinish();
        }

        /// <summary>
        /// The inverse button is offered in every mode except correction.
        /// </summary>
        public bool IsEnabledInverz => BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas;

        private bool PlusInverzEnabled()
        {
            // Allowed only for A_125_HAR as service or type, when the shipment is not itself
            // inverse and has no inverse yet, and then only while the step is valid.
            if (BusinessObject.Kuldemeny.Alapszolgaltatas == "A_125_HAR" || BusinessObject.Kuldemeny.Tipus == "A_125_HAR")
            {
                if (!BusinessObject.Kuldemeny.IsInverz && !BusinessObject.Kuldemeny.HasInverz)
                {
                    return IsValid();
                }
            }

            return false;
        }

        private void PlusInverzCommandExecute()
        {
            BusinessObject.ValasztottAkcio = Akcio.Inverz;
            ClickFinish();
        }

        /// <summary>
        /// Különszolgáltatás ki- vagy bekapcsolása; sikertelen díjszámítás esetén visszaállítás
        /// </summary>
        private void KulonszolgaltatasPanelValtozott(object sender, ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventArgs e)
        {
            if (IsCurrentStep)
            {
                // An event without a code only triggers a refresh.
                if (!string.IsNullOrEmpty(e.KulonszolgaltasKod))
                {
                    bool bFelvesz = e.Akcio == ucKulonszolgaltatasPanelModel.KulonszolgaltatasValtozottEventArgs.KulonszolgaltatasAkcio.Felvesz;

                    KulonszolgModositas(e.KulonszolgaltasKod, bFelvesz);

                    // A failed recalculation is undone: the alert shows the error, the opposite
                    // change restores the service list, and a second Dijszamitas brings the fees
                    // back in line. Ticking a service that the backend rejects therefore leaves it
                    // off.
                    string sBriteviaHiba = BusinessObject.Dijszamitas(false);
                    if (!string.IsNullOrEmpty(sBriteviaHiba))
                    {
                        MainWindow.Alert(sBriteviaHiba);
                        KulonszolgModositas(e.KulonszolgaltasKod, !bFelvesz);
                        BusinessObject.Dijszamitas(false);
                    }
                }

                // The refresh also re-syncs IsChecked from the shipment, so a rejected tick is
                // cleared on screen.
                KepernyoFrissit();
            }
        }

        /// <summary>
        /// Adding K_BER switches off the fee-increased COD, and the IsFizDijalNoveltUv setter
        /// removes K_BER when that option is turned on. Through these two paths the pair cannot
        /// both stay on.
        /// </summary>
        private void KulonszolgModositas(string kulonszolgaltasKod, bool felvesz)
        {
            if (felvesz)
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Add(kulonszolgaltasKod);

                if (kulonszolgaltasKod.Equals("K_BER"))
                {
                    BusinessObject.Kuldemeny.IsFizDijalNoveltUv = false;
                }
            }
            else
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove(kulonszolgaltasKod);
            }
        }

        
        private ObservableCollection<Valutanem> _valutanemek;
        /// <summary>
        /// Választható pénznemek
        /// </summary>
        public ObservableCollection<Valutanem> Valutanemek
        {
            get => _valutanemek;
            
            set
            {
                // Each accepted write also runs a fee calculation and refresh through
                // ValidateOnPropertyChanged.
                if (IsCurrentStep)
                {
                    _valutanemek = value;
                    ValidateOnPropertyChanged(nameof(Valutanemek));
                }
            }
        }
        
        private ObservableCollection<KuldemenyKategoria> _ValaszthatoKuldemenyKategoriak;

        /// <summary>
        /// Választható küldemény kategóriák
        /// </summary>
        public ObservableCollection<KuldemenyKategoria> ValaszthatoKuldemenyKategoriak
        {
            get => _ValaszthatoKuldemenyKategoriak;
            set
            {
                if (IsCurrentStep)
                {
                    _ValaszthatoKuldemenyKategoriak = value;
                    ValidateOnPropertyChanged("ValaszthatoDokumentumTipusok");
                }
            }
        }
        

        private ObservableCollection<KezbesithetetlensegRendelkezes> _ValaszthatoKezbesithetetlensegRendelkezesek;

        /// <summary>
        /// Választható kézbesíthetetlenség rendelkezések
        /// </summary>
        public ObservableCollection<KezbesithetetlensegRendelkezes> ValaszthatoKezbesithetetlensegRendelkezesek
        {
            get => _ValaszthatoKezbesithetetlensegRendelkezesek;

            set
            {
                if (IsCurrentStep)
                {
                    _ValaszthatoKezbesithetetlensegRendelkezesek = value;
                    ValidateOnPropertyChanged(nameof(ValaszthatoKezbesithetetlensegRendelkezesek));
                }
            }
        }

        private ObservableCollection<KezbesithetetlensegRendelkezesSzallitasiMod> _ValaszthatoKezbesithetetlensegRendelkezesSzallitasiModok;

        /// <summary>
        /// Választható kézbesíthetetlenség rendelkezés szállítási módok
        /// </summary>
        public ObservableCollection<KezbesithetetlensegRendelkezesSzallitasiMod> ValaszthatoKezbesithetetlensegRendelkezesSzallitasiModok
        {
            get => _ValaszthatoKezbesithetetlensegRendelkezesSzallitasiModok;

            set
            {
                if (IsCurrentStep)
                {
                    _ValaszthatoKezbesithetetlensegRendelkezesSzallitasiModok = value;
                    ValidateOnPropertyChanged(nameof(ValaszthatoKezbesithetetlensegRendelkezesSzallitasiModok));
                }
            }
        }

        /// <summary>
        /// Text shown in the customs-value box. The setter rewrites it to the invariant form of the
        /// stored number, for example "150.5".
        /// </summary>
        private string _vamertek;

        /// <summary>
        /// Vámérték
        /// </summary>
        public string Vamertek
        {
            get => _vamertek;
            set
            {
                if (IsCurrentStep)
                {
                    // For a Schengen country the box is emptied and the stored value set to 0,
                    // whatever was typed. This reads the selected CimzettOrszag rather than the
                    // shipment's Schengen flag.
                    if (CimzettOrszag != null && CimzettOrszag.bShengeni)
                    {
                        // Shengeni esetén üresítjük a mezőt
                        BusinessObject.Kuldemeny.Vamertek = 0;
                        _vamertek = "";
                    }
                    else
                    { 
                        // Vámadat elemek osszes aruerteke
                        decimal decAruErtekOsszesen = BusinessObject.Kuldemeny.NemzetkoziKuldemenyVamadatok.Sum(v => v.AruErtek);
                        int iVamadatDb = BusinessObject.Kuldemeny.NemzetkoziKuldemenyVamadatok.Count;

                        // With customs items present, the value cannot differ from the sum of
                        // their goods values. Empty, unparsable or different input all become that
                        // sum, with an info message. For example, items worth 100 and 50 with
                        // input "120" give 150. Without items, empty or unparsable input changes
                        // nothing.
                        if (string.IsNullOrWhiteSpace(value))
                        {
                            if (iVamadatDb != 0)
                            {
                                BusinessObject.Kuldemeny.Vamertek = decAruErtekOsszesen;
                                _vamertek = decAruErtekOsszesen.ToString(CultureInfo.InvariantCulture);
                                VamInfoMessage = ErrorMessageProvider.GetErrorMessages().ARogzitettVamadatokErtekeModositvaLettAzOsszErtekre;
                            }
                        }
                        else
                        {
                            value = value.Replace(" ", "");
                            decimal decVamerto;

                            // After spaces are removed, the text is tried with the invariant
                            // culture and then the current one, allowing only a decimal point.
                            // "12.5" passes the first try. "12,5" passes only under a current
                            // culture with a comma separator. "-3" fails both, because no sign is
                            // allowed.
                            if (Decimal.TryParse(value, NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, out decVamerto) ||
                                Decimal.TryParse(value, NumberStyles.AllowDecimalPoint, CultureInfo.CurrentCulture, out decVamerto))
                            {
                                // Ha vannak vámadatok és a megadott érték eltér az áruértékek összegétől, akkor az összeg lesz beállítva
                                if (decVamerto != decAruErtekOsszesen && iVamadatDb != 0)
                                {
                                    BusinessObject.Kuldemeny.Vamertek = decAruErtekOsszesen;
                                    _vamertek = decAruErtekOsszesen.ToString(CultureInfo.InvariantCulture);
                                    VamInfoMessage = ErrorMessageProvider.GetErrorMessages().ARogzitettVamadatokErtekeModositvaLettAzOsszErtekre;
                                }
                                else
                                {
                                    BusinessObject.Kuldemeny.Vamertek = decVamerto;
                                    _vamertek = decVamerto.ToString(CultureInfo.InvariantCulture);
                                    VamInfoMessage = string.Empty;
                                }
                            }
                            else
                            {
                                if (iVamadatDb != 0)
                                {
                                    BusinessObject.Kuldemeny.Vamertek = decAruErtekOsszesen;
                                    _vamertek = decAruErtekOsszesen.ToString(CultureInfo.InvariantCulture);
                                    VamInfoMessage = ErrorMessageProvider.GetErrorMessages().ARogzitettVamadatokErtekeModositvaLettAzOsszErtekre;
                                }
                            }
                        }
                    }

                    // VamInfoMessage and HasVamertek have no notification of their own, so they
                    // are raised here by hand.
                    OnPropertyChanged(nameof(VamInfoMessage));

                    ValidateOnPropertyChanged(nameof(Vamertek));
                    OnPropertyChanged(nameof(HasVamertek));
                }
                
            }
        }

        public string VamInfoMessage { get; set; }

        /// <summary>
        /// Export engedély szám
        /// </summary>
        public string ExportEngedelyszam
        {
            get => BusinessObject.Kuldemeny.ExportEngedelyszam;
            set
            {
               
                if (IsCurrentStep)
                {
                    // Stored directly on the shipment. Its rule then checks the stored value.
                    BusinessObject.Kuldemeny.ExportEngedelyszam = value;
                    ValidateOnPropertyChanged(nameof(ExportEngedelyszam));
                }
            }
        }

        /// <summary>
        /// Megjegyzés
        /// </summary>
        public string Megjegyzes
        {
            get => BusinessObject.Kuldemeny.Megjegyzes;
            set
            {
               
                if (IsCurrentStep)
                {
                    // The note has no rule, but writing it still recalculates the fees and
                    // refreshes the screen.
                    BusinessObject.Kuldemeny.Megjegyzes = value;
                    ValidateOnPropertyChanged(nameof(Megjegyzes));
                }
            }
        }

        /// <summary>
        /// Küldemény kategória magyarázat
        /// </summary>
        public string KuldemenyKategoriaMagyarazat
        {
            get => BusinessObject.Kuldemeny.KuldemenyKategoriaMagyarazat;
            set
            {
               
                if (IsCurrentStep)
                {
                    // The explanation's rule also depends on the type, category and Schengen flag,
                    // so it is revalidated against the current category.
                    BusinessObject.Kuldemeny.KuldemenyKategoriaMagyarazat = value;
                    ValidateOnPropertyChanged(nameof(KuldemenyKategoriaMagyarazat));
                }
            }
        }

        /// <summary>
        /// Van-e megadott vámérték
        /// </summary>
        public bool HasVamertek
        {
            get
            {
                // Based on the text, not the stored number, so "0" counts as present. Writes are
                // ignored.
                return !String.IsNullOrEmpty(_vamertek);
            }
            set
            {
            }
        }

        /// <summary>
        /// Collapsed, so the undeliverability section takes no space when it does not apply.
        /// </summary>
        public Visibility KezbesithetetlensegRendelkezesVisibility => BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezesErtelmezett ? Visibility.Visible : Visibility.Collapsed;

        /// <summary>
        /// Hidden, so the print/pack choice still reserves its space for types other than A_13_EMS.
        /// </summary>
        public Visibility EMSPrintPakkVisibility => BusinessObject.Kuldemeny.Tipus == "A_13_EMS" ? Visibility.Visible : Visibility.Hidden;

        /// <summary>
        /// EMS print kiválasztva.
        /// </summary>
        public bool HasPrint
        {
            // EMSPrintPakk 1 means print and 0 means pack. HasPrint and HasPakk are two views of
            // that one value, so setting either one to false selects the other. Both also
            // revalidate Ertek.
            get => BusinessObject.Kuldemeny.EMSPrintPakk == 1;
            set
            {
                if (IsCurrentStep)
                {
                    BusinessObject.Kuldemeny.EMSPrintPakk = value ? 1 : 0;
                    ValidateOnPropertyChanged(nameof(HasPrint));
                    ValidateOnPropertyChanged(nameof(Ertek));
                }
            }
        }

        public bool HasPakk
        {
            get => BusinessObject.Kuldemeny.EMSPrintPakk == 0;
            set
            {
                if (IsCurrentStep)
                {
                    BusinessObject.Kuldemeny.EMSPrintPakk = value ? 0 : 1;
                    ValidateOnPropertyChanged(nameof(HasPakk));
                    ValidateOnPropertyChanged(nameof(Ertek));
                }
            }
        }
        
        /// <summary>
        /// Inverse shipments lock weight, cash on delivery, note and declared value. Currency and
        /// export licence are also locked for Schengen countries.
        /// </summary>
        public bool IsEnabledTomeg
        {
            get
            {
                // Nem lehet modositani, ha inverz küldemény
                if (BusinessObject.Kuldemeny.IsInverz)
                    return false;

                return true;
            }
        }

        public bool IsEnabledUtanvetel
        {
            get
            {
                // Nem lehet modositani, ha inverz küldemény
                if (BusinessObject.Kuldemeny.IsInverz)
                    return false;

                return true;
            }
        }

        public bool IsEnabledMegjegyzes
        {
            get
            {
                // Nem lehet modositani, ha inverz küldemény
                if (BusinessObject.Kuldemeny.IsInverz)
                    return false;

                return true;
            }
        }

        public bool IsEnabledValutanem
        {
            get
            {
                // Nem lehet modositani shengeni orszag, vagy inverz küldemény esetén
                if (BusinessObject.Kuldemeny.IsInverz || BusinessObject.Kuldemeny.CimzettOrszagShengeni)
                    return false;

                return true;
            }
        }

        public bool IsEnabledExportEngedelyszam
        {
            get
            {
                // Nem lehet modositani shengeni orszag vagy inverz küldemény esetén
                if (BusinessObject.Kuldemeny.IsInverz || BusinessObject.Kuldemeny.CimzettOrszagShengeni)
                    return false;

                return true;
            }
        }

        public bool IsEnabledErteknyilvanitas
        {
            get
            {
                // Nem lehet modositani, ha inverz küldemény
                if (BusinessObject.Kuldemeny.IsInverz)
                    return false;

                return true;
            }
        }

        private bool _isElozoEnabledDijPlusUtanvetel = false;
        /// <summary>
        /// This getter has a side effect. On the first switch to enabled in Uj mode it copies the
        /// SzallitasiDij default into IsFizDijalNoveltUv. The flag is set before that write,
        /// because the setter refreshes the screen and raises this property again; with the flag
        /// already true, the nested read returns without writing. Becoming disabled resets the
        /// flag, so the next enable applies the default again.
        /// </summary>
        public bool IsEnabledDijPlusUtanvetel
        {
            get
            {
                if (BusinessObject.Kuldemeny.IsFizDijalNoveltUvEnabled)
                {
                    if (!_isElozoEnabledDijPlusUtanvetel)
                    {
                        // ha először enabled-re váltunk, a küldemény alapbeálításokban be van kapcsolva a négyzet
                        // azt betesszük
                        _isElozoEnabledDijPlusUtanvetel = true;
                        if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Uj)
                        {
                            IsFizDijalNoveltUv = BusinessObject.Alapbeallitasok.SzallitasiDij;
                        }
                    }

                    return true;
                }

                _isElozoEnabledDijPlusUtanvetel = false;
                return false;
            }
        }

        public bool IsFizDijalNoveltUv
        {
            get => BusinessObject.Kuldemeny.IsFizDijalNoveltUv;
            set
            {
                if (IsCurrentStep)
                {
                    BusinessObject.Kuldemeny.IsFizDijalNoveltUv = value;
                    if (value)
                    {
                        // Turning the fee-increased COD on drops K_BER from the services, while
                        // turning it off leaves the services alone.
                        BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove("K_BER");
                    }
                    ValidateOnPropertyChanged(nameof(Utanvetel));
                    OnPropertyChanged("IsEnabledEUtdij");
                    this.KepernyoFrissit();
                }
            }
        }

        public string FizDijalNoveltUvOsszeg
        {
            get
            {
                // Empty unless the fee-increased COD is on. Characters are grouped in threes from
                // the right with spaces, so "1234567" becomes "1 234 567".
                char[] chXMLSZuldemenyAllapot = (BusinessObject.Kuldemeny.IsFizDijalNoveltUv ? BusinessObject.Kuldemeny.FizDijjalNoveltUv.ToString() : string.Empty).ToArray();
                int ihszam = 0;
                StringBuilder sbSzoveg = new StringBuilder();

                // Ezres tagolás szóközzel
                for (int ix = chXMLSZuldemenyAllapot.Length - 1; ix >= 0; ix--)
                {
                    sbSzoveg.Insert(0, chXMLSZuldemenyAllapot[ix]);
                    ihszam += 1;

                    // ihszam counts characters since the last space. The ix != 0 test keeps a
                    // space from being put before the first character, so "123456" becomes "123
                    // 456", not " 123 456".
                    if (ihszam == 3 && ix != 0)
                    {
                        ihszam = 0;
                        sbSzoveg.Insert(0, " ");
                    }
                }

                return sbSzoveg.ToString();
            }
        }
        
        public string Alapdij
        {
            get
            {
                // Fee amounts are formatted with the invariant culture, so the decimal separator
                // is a dot.
                return BusinessObject.Kuldemeny.AlapDij.ToString(CultureInfo.InvariantCulture);
            }
        }

        public string FizDij
        {
            get
            {
                return BusinessObject.Kuldemeny.FizDij.ToString(CultureInfo.InvariantCulture);
            }
        }
        
        public string KulonszolgDij
        {
            get
            {
                return BusinessObject.Kuldemeny.KulonszolgDij.ToString(CultureInfo.InvariantCulture);
            }
        }

        /// <summary>
        /// Text shown in the weight box. It is either a whole number or the invariant form of the
        /// customs items' net-weight sum.
        /// </summary>
        private string _tomeg;

        public string Tomeg
        {
            get
            {                
                return _tomeg;
            }
            set
            {
                if (IsCurrentStep)
                {
                    // Vámadat elemek osszes tömege
                    decimal decTomegOsszesen = BusinessObject.Kuldemeny.NemzetkoziKuldemenyVamadatok.Sum(v => v.NettoTomegMennyisegiEgyseg);

                    // The weight cannot go below the sum of the customs items' net weights. Empty
                    // input sets the weight to that sum, which is 0 without items, and shows the
                    // info message in that case as well.
                    if (string.IsNullOrWhiteSpace(value))
                    {
                        BusinessObject.Kuldemeny.Tomeg = decTomegOsszesen;
                        _tomeg = decTomegOsszesen.ToString(CultureInfo.InvariantCulture);
                        TomegInfoMessage = Lokalizacio.Instance.GetUIString("AVamadatokOsszesitettTomegeModositvaLettAzOssztomegre");
                    }
                    else
                    {
                        value = value.Replace(" ", "");
                        int iTomeg = -1;

                        // Only positive whole numbers are accepted. With a sum of 300, input "200"
                        // gives 300 with a message, "1 500" gives 1500 with the message cleared,
                        // and "2.5" or "0" give 300.
                        if (int.TryParse(value, out iTomeg) && iTomeg > 0)
                        {
                            // Ha a megadott tömeg kisebb a vámadatok összesített tömegénél, akkor az összesített tömeg lesz beállítva
                            if (iTomeg < decTomegOsszesen)
                            {
                                BusinessObject.Kuldemeny.Tomeg = decTomegOsszesen;
                                _tomeg = decTomegOsszesen.ToString(CultureInfo.InvariantCulture);
                                TomegInfoMessage = Lokalizacio.Instance.GetUIString("AVamadatokOsszesitettTomegeModositvaLettAzOssztomegre");
                            }
                            else
                            {
                                BusinessObject.Kuldemeny.Tomeg = iTomeg;
                                _tomeg = iTomeg.ToString(CultureInfo.InvariantCulture);
                                TomegInfoMessage = string.Empty;
                            }
                            
                        }
                        else
                        {
                            BusinessObject.Kuldemeny.Tomeg = decTomegOsszesen;
                            _tomeg = decTomegOsszesen.ToString(CultureInfo.InvariantCulture);
                            TomegInfoMessage = Lokalizacio.Instance.GetUIString("AVamadatokOsszesitettTomegeModositvaLettAzOssztomegre");
                        }
                    }

                    OnPropertyChanged(nameof(TomegInfoMessage));

                    // The fee calculation runs after the weight is stored. Then the flag polled by
                    // OnFinish is cleared.
                    ValidateOnPropertyChanged(nameof(Tomeg));
                    
                    // Felhasználói adatbevitel befejeződött
                    UserDataUpdated();
                }
            }
        }

        public string TomegInfoMessage { get; set; }

        /// <summary>
        /// Küldemény kategóriákat meg kell jeleníteni vagy nem
        /// </summary>
        public Visibility KuldemenyKategoriaVisibility
        {
            // Hidden rather than collapsed. It is also hidden when the model or the shipment is
            // missing.
            get
            {
                if (BusinessObject == null)
                    return Visibility.Hidden;

                if (BusinessObject.Kuldemeny == null)
                    return Visibility.Hidden;

                if(NemzetkoziKuldemeny.KuldemenyKategoriaErtelmezett(BusinessObject.Kuldemeny.Tipus, BusinessObject.Kuldemeny.CimzettOrszagShengeni))
                {
                    return Visibility.Visible;
                }
                else
                {
                    return Visibility.Hidden;
                }

            }
        }
         /// <summary>
         /// Integer access to the category. It writes the same shipment field as
         /// KivalasztottKuldemenyKategoria.
         /// </summary>
         public int KuldemenyKategoria
        {
            get => BusinessObject.Kuldemeny.KuldemenyKategoria;
            set
            {
                   if (IsCurrentStep)
                    {
                        BusinessObject.Kuldemeny.KuldemenyKategoria = value;
                        ValidateOnPropertyChanged(nameof(KuldemenyKategoria));

                        // Felhasználói adatbevitel befejeződött
                        UserDataUpdated();
                   }
            }
        }

        /// <summary>
        /// Integer access to the instruction. Unlike KivalasztottKezbesithetetlensegRendelkezes, it
        /// does not clear the parameter when the value changes.
        /// </summary>
        public int KezbesithetetlensegRendelkezes
        {
            get => BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezes;
            set
            {
                    if (IsCurrentStep)
                    {
                        BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezes = value;
                        ValidateOnPropertyChanged(nameof(KezbesithetetlensegRendelkezes));

                        // Felhasználói adatbevitel befejeződött
                        UserDataUpdated();
                   }
            }
        }

        public string KezbesithetetlensegRendelkezesParameter
        {
            get => BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezesParameter;
            set
            {
                if (IsCurrentStep)
                {
                    BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezesParameter = value;
                    ValidateOnPropertyChanged(nameof(KezbesithetetlensegRendelkezesParameter));

                    // Felhasználói adatbevitel befejeződött
                    UserDataUpdated();
                }
            }
        }

        public int KezbesithetetlensegRendelkezesSzallitasiMod
       {
            get => BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezesSzallitasiMod;
            set
            {
                if (IsCurrentStep)
                {
                    BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezesSzallitasiMod = value;
                    ValidateOnPropertyChanged(nameof(KezbesithetetlensegRendelkezesSzallitasiMod));

                    // Felhasználói adatbevitel befejeződött
                    UserDataUpdated();
                }
            }
        }
        /// <summary>
        /// Text shown in the declared-value box, either empty or a positive whole number once the
        /// setter has accepted it.
        /// </summary>
        private string _ertek;
        /// <summary>
        /// Értek
        /// </summary>
        public string Ertek
        {
            get => _ertek;
            set
            {
                if (IsCurrentStep)
                {
                    // Spaces are removed, so "1 200" becomes 1200. Only a positive integer is
                    // stored, and the fees are recalculated only when it differs from the stored
                    // value. Zero, negative or non-numeric text leaves both _ertek and the
                    // shipment as they were.
                    if (!string.IsNullOrEmpty(value)) { value = value.Replace(" ", ""); }
                    int iErtek = -1;

                    if (int.TryParse(value, out iErtek) && iErtek > 0)
                    {
                        if (BusinessObject.Kuldemeny.Ertek != iErtek)
                        {
                            BusinessObject.Kuldemeny.Ertek = iErtek;
                            _ertek = iErtek.ToString();
                            ValidateOnPropertyChanged(nameof(Ertek));
                        }
                    }

                    // Empty input clears the stored value. Revalidation runs only when there was
                    // something to clear.
                    if (String.IsNullOrEmpty(value))
                    {
                        if (BusinessObject.Kuldemeny.Ertek != 0)
                        {
                            BusinessObject.Kuldemeny.Ertek = 0;
                            _ertek = string.Empty;
                            ValidateOnPropertyChanged(nameof(Ertek));
                        }
                        else
                        {
                            _ertek = string.Empty;
                        }
                    }

                    // Felhasználói adatbevitel befejeződött
                    UserDataUpdated();
                }
            }
        }

        private string _utanvetel;
        /// <summary>
        /// Utánvétel
        /// </summary>
        public string Utanvetel
        {
            get => _utanvetel;
            set
            {
                    if (IsCurrentStep)
                    {
                        if (!string.IsNullOrEmpty(value)) { value = value.Replace(" ", ""); }
                        decimal iUtanvetel = -1;

                        // decimal.TryParse uses the current culture here, so the decimal separator
                        // follows the user's settings. Only amounts above zero are stored, and a
                        // changed amount triggers a fee recalculation.
                        if (decimal.TryParse(value, out iUtanvetel) && iUtanvetel > 0)
                        {
                            if (BusinessObject.Kuldemeny.Utanvetel != iUtanvetel)
                            {
                                BusinessObject.Kuldemeny.Utanvetel = iUtanvetel;
                                _utanvetel = iUtanvetel.ToString();
                                ValidateOnPropertyChanged(nameof(Utanvetel));
                            }
                        }

                        if (String.IsNullOrEmpty(value))
                        {
                            // Clearing resets the amount and the fee-increased COD option
                            // together. Revalidation runs only when either of them was set.
                            if (BusinessObject.Kuldemeny.Utanvetel != 0 || BusinessObject.Kuldemeny.IsFizDijalNoveltUv)
                            {
                                BusinessObject.Kuldemeny.Utanvetel = 0;
                                BusinessObject.Kuldemeny.IsFizDijalNoveltUv = false;
                                _utanvetel = string.Empty;
                                ValidateOnPropertyChanged(nameof(Utanvetel));
                            }
                            else
                            {
                                _utanvetel = string.Empty;
                            }
                        }

                        // Felhasználói adatbevitel befejeződött
                        UserDataUpdated();
                   }
            }
        }

        private Valutanem _kivalasztottValutanem;
        public Valutanem KivalasztottValutanem
        {
            get => _kivalasztottValutanem;
            set
            {
                        if (IsCurrentStep)
                        {
                            // The selection is kept even when null. The shipment then gets the
                            // item's code, which is "" for the empty item, or null.
                            _kivalasztottValutanem = value;

                        if ( value != null)
                        {
                            BusinessObject.Kuldemeny.Valutanem = value.ValutanemCode;
                        }
                        else
                        {
                            BusinessObject.Kuldemeny.Valutanem = null;
                        }
                    

                        ValidateOnPropertyChanged(nameof(KivalasztottValutanem));
                        }
            }
        }

        // Kuldemeny utanvetbe megadott valuta
        public string UtanvetelValutanem => BusinessObject.Kuldemeny.UtanvetelValutanem;

        private KuldemenyKategoria _KivalasztottKuldemenyKategoria;
        public KuldemenyKategoria KivalasztottKuldemenyKategoria
        {
            get => _KivalasztottKuldemenyKategoria;
            set
            {
                
                    if (IsCurrentStep)
                    {
                        _KivalasztottKuldemenyKategoria = value;

                        if (value != null)
                        {
                            // A null selection leaves the stored category as it was.
                            BusinessObject.Kuldemeny.KuldemenyKategoria = value.Id;

                            // Any category other than 999 clears the explanation through its
                            // setter, which also revalidates it. With 999 the explanation is kept.
                            if(BusinessObject.Kuldemeny.KuldemenyKategoria != 999)
                            {
                                KuldemenyKategoriaMagyarazat = "";
                            }
                        }

                        ValidateOnPropertyChanged(nameof(KivalasztottKuldemenyKategoria));
                        OnPropertyChanged(nameof(KivalasztottKuldemenyKategoria));
                    }
            }
        }

        private KezbesithetetlensegRendelkezes _KivalasztottKezbesithetetlensegRendelkezes;
        public KezbesithetetlensegRendelkezes KivalasztottKezbesithetetlensegRendelkezes
        {
            get => _KivalasztottKezbesithetetlensegRendelkezes;
            set
            {
                if (IsCurrentStep)
                {
                    _KivalasztottKezbesithetetlensegRendelkezes = value;

                    if (value != null)
                    {
                        // Changing the instruction clears its parameter first, through the
                        // parameter's setter, so that setter's fee calculation runs before the new
                        // Id is stored. Selecting the same Id keeps the parameter.
                        if (BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezes != value.Id)
                            KezbesithetetlensegRendelkezesParameter = "";

                        BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezes = value.Id;
                    }

                    ValidateOnPropertyChanged(nameof(KivalasztottKezbesithetetlensegRendelkezes));
                    OnPropertyChanged(nameof(KivalasztottKezbesithetetlensegRendelkezes));
                    // Notifying the parameter lets its box show the cleared text.
                    OnPropertyChanged(nameof(KezbesithetetlensegRendelkezesParameter));
                }
            }
        }

        private KezbesithetetlensegRendelkezesSzallitasiMod _KivalasztottKezbesithetetlensegRendelkezesSzallitasiMod;

        public KezbesithetetlensegRendelkezesSzallitasiMod KivalasztottKezbesithetetlensegRendelkezesSzallitasiMod
        {
            get => _KivalasztottKezbesithetetlensegRendelkezesSzallitasiMod;
            set
            {
                if (IsCurrentStep)
                {
                    _KivalasztottKezbesithetetlensegRendelkezesSzallitasiMod = value;

                    if (value != null)
                    {
                        // A null selection leaves the stored transport mode unchanged.
                        BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezesSzallitasiMod = value.Id;
                    }

                    ValidateOnPropertyChanged(nameof(KivalasztottKezbesithetetlensegRendelkezesSzallitasiMod));
                    OnPropertyChanged(nameof(KivalasztottKezbesithetetlensegRendelkezesSzallitasiMod));
                }
            }
        }
    }
}
