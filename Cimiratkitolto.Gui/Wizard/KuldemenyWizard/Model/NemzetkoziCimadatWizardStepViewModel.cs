/*
 * Drives the recipient-address step of the international shipment wizard: it shows sender data
 * from the shipment list, tracks the partner picked in the partner control, and keeps the
 * shipment's country, base service and fees in line with that partner. Partner changes arrive
 * through the PartnerChanged event and are debounced by a 250 ms DispatcherTimer. The timer
 * handler then sets the country, which rebuilds the base services offered for that country and
 * reselects the earlier service. SetCimadat writes the partner's address into the shipment, runs
 * the fee calculation and records in _IsValidKuldemeny whether it succeeded. WizardOnNext and
 * OnFinish call SetCimadat themselves unless the timer handler already has; Next also repairs a
 * failing shipment and Finish saves the partner and the shipment.
 */
using Cimiratkitolto.Gui.ViewModel.Nemzetkozi;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Nemzetkozi;
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using Cimiratkitolto.Gui.Wizard.KuldemenyWizard.Model;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;
using ZallaZa.DralaTo;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Threading;
using System.Windows.Forms;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard.Model
{
    public class NemzetkoziCimadatWizardStepViewModel : WizardStepViewModelBase<NemzetkoziKuldemenyWizardModel>
    {
        public NemzetkoziCimadatWizardStepViewModel(NemzetkoziKuldemenyWizardModel businessObject)
            : base(businessObject)
        {
            // Runs during construction, so the partner control, the country's service list and the
            // PartnerChanged subscription all exist before the step is shown.
            InitPartnerAdatControl(true);
        }

        /// <summary>
        /// The partner view model is stored on the business object rather than in this class, so
        /// the wizard model and every step read the same instance that InitPartnerAdatControl
        /// created.
        /// </summary>
        public ucNemzetkoziPartnerAdatokViewModel PartnerAdatokView
        {
            get { return BusinessObject.PartnerViewModel; }
            set { BusinessObject.PartnerViewModel = value; }
        }        
        /// <summary>
        /// Az éppen létrehozandó küldeményekből hány darab lesz csak a képernyőn is megjelenítendő
        /// </summary>
        public int KuldemenyekSzama
        {
            get { return 0; }
        }
        /// <summary>
        /// A felvett küldemény adatai alapján a címadatok lapon megjelenítendő feladó név
        /// </summary>
        public string FeladoNev
        {
            get
            {
                return BusinessObject.feladojegyzek.FeladoNev;
            }
        }
        /// <summary>
        /// A felvett küldemény adatai alapján a címadatok lapon megjelenítendő céges feladó név
        /// </summary>
        public string FeladoCegMegnevezes
        {
            get
            {
                return BusinessObject.feladojegyzek.FeladoCegMegnevezes;
            }
        }
        public string FeladoEmail
        {
            get
            {
                return BusinessObject.feladojegyzek.FeladoEmail;
            }
        }
        /// <summary>
        /// A felvett küldemény adatai alapján a címadatok lapon megjelenítendő feladó telefonszáma
        /// </summary>
        public string FeladoTelefon
        {
            get
            {
                return BusinessObject.feladojegyzek.FeladoTelefonszam;
            }
        }
        /// <summary>
        /// A felvett küldemény adatai alapján a címadatok lapon megjelenítendő feladó fax
        /// </summary>
        public string FeladoFax
        {
            get
            {
                return BusinessObject.feladojegyzek.FeladoFax;
            }
        }
        public bool Inverz
        {
            get { return BusinessObject.Kuldemeny.IsInverz; }
        }

        public PartnerEntity KivalszatottPartner { get; set; }

        /// <summary>
        /// A felvett küldemény adatai alapján a címadatok lapon kiszállítandó küldemények összesített száma amennyiben közös a  CímNyomtatóba adtuk le
        /// </summary>
        public int CimzettKuldemenyekSzama
        {
            get { return 0; }
        }
        /// <summary>
        /// A felvett küldemény adatai alapján a címadatok lapon megjelenítendő feladó cím
        /// </summary>
        public string FeladoCim
        {
            get
            {
                // Joins postcode, settlement and street address with single spaces and leaves a
                // trailing space, e.g. "1234", "Town", "Main St 5" gives "1234 Town Main St 5 ".
                return string.Format("{0} {1} {2} ", BusinessObject.feladojegyzek.FeladoIranyitoszam, BusinessObject.feladojegyzek.FeladoTelepules, BusinessObject.feladojegyzek.FeladoTeljeKozelebbiCim);
            }
        }
        /// <summary>
        /// Base services valid for the selected country; rebuilt by the ValasztottOrszagKod setter
        /// and created empty on first read if null.
        /// </summary>
        private ObservableCollection<Alapszolgaltatas> _alapszolgaltatasok;

        /// <summary>
        /// True when the last fee calculation in SetCimadat returned no error; WizardOnNext and
        /// WizardCanFinish depend on it.
        /// </summary>
        private bool _IsValidKuldemeny;

        /// <summary>
        /// Partner whose address was last applied to the shipment; SetCimadat does nothing with the
        /// address while this is null.
        /// </summary>
        Logic.Nemzetkozi.NemzetkoziPartner _currentPartner;

        /// <summary>
        /// Holds only the newest PartnerChanged arguments; earlier ones that arrive within the
        /// debounce window are overwritten and never processed.
        /// </summary>
        ucNemzetkoziPartnerAdatokViewModel.PartnerChangedEventArgs _PartnerChangedEventArgs;
        DispatcherTimer _PartnerChangedTimer;
        /// <summary>
        /// True when a partner is selected and its address has been applied; IsValid and
        /// WizardCanFinish require it.
        /// </summary>
        bool _isValid = false;
        /// <summary>
        /// Set when the timer handler has already run SetCimadat for a new partner, so the next
        /// WizardOnNext or OnFinish does not run it again; both reset it.
        /// </summary>
        bool _partnerValtozott = false;
        /// <summary>
        /// Becomes true after the first WizardOnNext, so a later Next repairs an invalid shipment
        /// even in new-shipment mode.
        /// </summary>
        bool MarVoltunkAKuldemenyLapon = false;

        public Alapszolgaltatas ValasztottAlapszolgaltatas
        {
            get
            {
                return _valasztottAlapszolgaltatas;
            }
            set
            {
                // Switching from one service to a different one while special services exist
                // clears every service-dependent field of the shipment, because those settings
                // were chosen for the old service. Setting null, or the first selection from null,
                // clears nothing.
                if (_valasztottAlapszolgaltatas != null && value != null && _valasztottAlapszolgaltatas.SzolgId != value.SzolgId
                    && BusinessObject.Kuldemeny.Kulonszolgaltatasok.Count > 0)
                {
                    MainWindow.Alert(new DialogParameters { Content = Lokalizacio.Instance.GetUIString("MINDENKULONSZOLGAUTOTOROLT") });
                    BusinessObject.Kuldemeny.Kulonszolgaltatasok.Clear();
                    BusinessObject.Kuldemeny.Ertek = 0;
                    BusinessObject.Kuldemeny.Vamertek = 0;
                    BusinessObject.Kuldemeny.NemzetkoziKuldemenyVamadatok.Clear();
                    BusinessObject.Kuldemeny.NemzetkoziKuldemenyDokumentumok.Clear();
                    BusinessObject.Kuldemeny.Utanvetel = 0;
                    BusinessObject.Kuldemeny.KuldemenyKategoria = 0;
                    BusinessObject.Kuldemeny.KuldemenyKategoriaMagyarazat = string.Empty;
                    BusinessObject.Kuldemeny.ExportEngedelyszam = string.Empty;
                    BusinessObject.Kuldemeny.Valutanem = string.Empty;
                    BusinessObject.Kuldemeny.KezbesithetetlensegRendelkezes = 0;
                }

                _valasztottAlapszolgaltatas = value;
                OnPropertyChanged("ValasztottAlapszolgaltatas");
            }
        }

        public Visibility NincsValaszthatoAlapszolgaltatas
        {
            get
            {
                // Hidden when there is no service list or it is empty, Visible otherwise.
                if (_alapszolgaltatasok == null || (_alapszolgaltatasok != null && _alapszolgaltatasok.Count == 0))
                    return Visibility.Hidden;
                else
                    return Visibility.Visible;
            }
        }
        public ObservableCollection<Alapszolgaltatas> OrszaghozErtelmezettAlapszolgaltatasok
        {
            get
            {
                // Lazy creation lets callers such as KivalasztottAlapszolgaltatasBeallitasa query
                // the list safely after the setter has stored null.
                if (_alapszolgaltatasok == null)
                    _alapszolgaltatasok = new ObservableCollection<Alapszolgaltatas>();
                return _alapszolgaltatasok;
            }
            set
            {
                _alapszolgaltatasok = value;
                OnPropertyChanged("OrszaghozErtelmezettAlapszolgaltatasok");
            }
        }
        private string _valasztottOrszagKod;

        public string ValasztottOrszagKod
        {
            get
            {
                return _valasztottOrszagKod;
            }
            set
            {
                // The service selected before the country change is remembered so the same service
                // can be reselected from the rebuilt list when the new country still offers it.
                Alapszolgaltatas XValasztottAlapszolgaltatas = ValasztottAlapszolgaltatas;
                if (value != null)
                {

                    // Setting the same code again does nothing, so the list is not rebuilt and the
                    // selection stays unchanged.
                    if (_valasztottOrszagKod != value)
                    {
                        _valasztottOrszagKod = value;

                        if (!string.IsNullOrEmpty(_valasztottOrszagKod))
                        {
                            List<clsAlapszolgValaszto> alapszolgaltatasok = BusinessObject.GetValasztahatoAlapszolgaltatasok(_valasztottOrszagKod);

                            List<Alapszolgaltatas> alapszolgaltatasList = new List<Alapszolgaltatas>();
                            foreach (clsAlapszolgValaszto item in alapszolgaltatasok)
                            {
                                string szolgNev = item.sNev;
                                // Four known service ids get a localized display name; any other
                                // id keeps the name from the service list.
                                switch (item.sSzolgId)
                                {
                                    case "A_123_EUP":
                                        szolgNev = Lokalizacio.Instance.GetUIString("EUROPA_PLUSSZ_CSOMAG");
                                        break;
                                    case "A_13_EMS":
                                        szolgNev = Lokalizacio.Instance.GetUIString("EMS");
                                        break;
                                    case "A_122_ECS":
                                        szolgNev = Lokalizacio.Instance.GetUIString("NEMZETKOZI_ELSOBBSEGI_CSOMAG");
                                        break;
                                    case "A_121_CSG":
                                        szolgNev = Lokalizacio.Instance.GetUIString("NEMZETKOZI_CSOMAG");
                                        break;
                                }

                                alapszolgaltatasList.Add(new Alapszolgaltatas() { SzolgId = item.sSzolgId, SzolgNev = szolgNev, KuldemenyTipus=item.kuldTipus });
                            }

                            OrszaghozErtelmezettAlapszolgaltatasok = new ObservableCollection<Alapszolgaltatas>(alapszolgaltatasList);
                        }
                        else
                        {
                            _valasztottOrszagKod = value;
                            // Null makes the getter hand out a new empty collection on the next
                            // read, so no service can be selected.
                            OrszaghozErtelmezettAlapszolgaltatasok = null;
                        }
                        OnPropertyChanged("ValasztottOrszagKod");

                        // Reselects by the previous service id, or by the shipment's stored type
                        // when nothing was selected; if the id is not in the new list the
                        // selection becomes null and IsValid returns false.
                        if (XValasztottAlapszolgaltatas != null)
                            KivalasztottAlapszolgaltatasBeallitasa(XValasztottAlapszolgaltatas.SzolgId);
                        else
                            KivalasztottAlapszolgaltatasBeallitasa(BusinessObject.Kuldemeny.Tipus);
                    }
                }
                else
                {
                    // Clearing the country also drops the service list but leaves the selected
                    // service in place.
                    if (_valasztottOrszagKod != null)
                    {
                        _valasztottOrszagKod = null;
                        OrszaghozErtelmezettAlapszolgaltatasok = null;
                        OnPropertyChanged("ValasztottOrszagKod");
                    }
                }
            }
        }

        public string CimzettTitle
        {
            get
            {
                // In inverse mode the roles swap, so the partner edited on this step is labelled
                // as the sender and the list's sender as the recipient.
                if (Inverz)
                    return Lokalizacio.Instance.GetUIString("FELADO");
                else
                    return Lokalizacio.Instance.GetUIString("CIMZETT");
            }
        }

        public string FeladoTitle
        {
            get
            {
                if (Inverz)
                    return Lokalizacio.Instance.GetUIString("CIMZETT");
                else
                    return Lokalizacio.Instance.GetUIString("FELADO");
            }
        }

        private Alapszolgaltatas _valasztottAlapszolgaltatas;

        private void InitPartnerAdatControl(bool firstInit)
        {


            NemzetkoziPartnerEntity selectedPartner = null;
            NemzetkoziCimekEntity selectedCim = null;

            // For every mode except a new shipment, the control is pre-filled with the shipment's
            // existing partner and address, and that partner becomes _currentPartner so SetCimadat
            // can run before any change event.
            if (BusinessObject.VarazsloMod != KuldemenyWizardMode.Uj)
            {
                Logic.Nemzetkozi.NemzetkoziPartner partner = BusinessObject.Kuldemeny.GetPartner();

                selectedPartner = new NemzetkoziPartnerEntity()
                {
                    Email = partner.Email,
                    PartnerKod = partner.PartnerKod,
                    Sorszam = BusinessObject.Kuldemeny.Sorszam,
                    Nev = partner.Nev,
                    SzervezetNev = partner.SzervezetNev,
                    Telefonszam = partner.Telefonszam,
                    Fax = partner.Fax,
                    Ugyfeladat1 = partner.Ugyfeladat1,
                    Ugyfeladat2 = partner.Ugyfeladat2,
                    
                };
                selectedCim = partner.KivalasztottCim;
                _currentPartner = partner;
            }

            // Inverse shipments open the partner control read-only, correction mode opens it for
            // editing an imported partner, and all other modes use the general mode.
            Func<ucNemzetkoziPartnerAdatokViewModel.Uzemmod> getUzemMod = () =>
            {
                if (BusinessObject.Kuldemeny.IsInverz)
                    return ucNemzetkoziPartnerAdatokViewModel.Uzemmod.Megtekintes;
                else if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Javitas)
                    return ucNemzetkoziPartnerAdatokViewModel.Uzemmod.ImportPartnerModositas;
                else
                    return ucNemzetkoziPartnerAdatokViewModel.Uzemmod.Altalanos;
            };

            bool Ugyfeladat1 = BusinessObject.Alapbeallitasok.Ugyfeladat1;
            bool Ugyfeladat2 = BusinessObject.Alapbeallitasok.Ugyfeladat2;
            // Only modification mode passes true for this constructor flag.
            bool isserializeable = BusinessObject.VarazsloMod==KuldemenyWizardMode.Modositas;
            BusinessObject.PartnerViewModel = new ucNemzetkoziPartnerAdatokViewModel(Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus.Cimzett,
                getUzemMod(), selectedPartner, selectedCim, Ugyfeladat1, Ugyfeladat2, isserializeable);

            if (selectedCim != null)
            {
                // Setting the country builds its service list and already reselects by the
                // shipment type; the explicit call after it reapplies the shipment's stored type.
                ValasztottOrszagKod = selectedCim.OrszagKod;
                KivalasztottAlapszolgaltatasBeallitasa(BusinessObject.Kuldemeny.Tipus);
            }

            BusinessObject.PartnerViewModel.PartnerChanged += PartnerAdatokView_OnPartnerChanged;
            // Raising the event once pushes the initial partner through the debounced handler,
            // which validates the step and applies the address.
            BusinessObject.PartnerViewModel.RaiseEvent_PartnerChanged();
        }

        private void KivalasztottAlapszolgaltatasBeallitasa(string szolgId)
        {
            Alapszolgaltatas KivalasztottAlapszolgaltatas;

            // An empty id picks the first service offered for the country; otherwise the matching
            // id is chosen, or null when the country does not offer it.
            if (string.IsNullOrEmpty(szolgId))
                KivalasztottAlapszolgaltatas = OrszaghozErtelmezettAlapszolgaltatasok.FirstOrDefault();
            else
                KivalasztottAlapszolgaltatas = OrszaghozErtelmezettAlapszolgaltatasok.FirstOrDefault(i => i.SzolgId == szolgId);
            ValasztottAlapszolgaltatas = KivalasztottAlapszolgaltatas;
        }

        public override string DisplayName
        {
            get
            {
                return Lokalizacio.Instance.GetUIString("CIMZET_ADATOK");
            }
        }

        public override void WizardOnNext()
        {
            // If the timer handler already applied the current partner, the address and fee
            // calculation are up to date and are not run again.
            if (!_partnerValtozott)
                SetCimadat(true);

            // Requires a selected service; IsValid returns false without one.
            BusinessObject.Kuldemeny.Tipus = ValasztottAlapszolgaltatas.SzolgId;
            BusinessObject.Kuldemeny.SetKuldemenyTipus(ValasztottAlapszolgaltatas.KuldemenyTipus);
            _partnerValtozott = false;
            // Repair happens only when the last fee calculation failed, and only in correction or
            // modification mode or when Next was pressed before; otherwise the invalid state is
            // left as it is.
            if (!_IsValidKuldemeny)
            {
                if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Javitas || BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas || MarVoltunkAKuldemenyLapon)
                {

                    // The first repair step removes the special services the shipment was given by
                    // default and clears the declared value unless the value-declaration service
                    // remains, then recalculates fees.
                    HashSet<string> AlapSzolgSet = BusinessObject.Kuldemeny.GetIgenybevettAlapertelmezettKSzolgok();
                    BusinessObject.Kuldemeny.KulonszolgTorles(AlapSzolgSet);
                    if (!BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_ENY"))
                        BusinessObject.Kuldemeny.Ertek = 0;

                    // The fee calculation returns an empty string on success and an error text
                    // otherwise; each failing step escalates: remove cash on delivery, then the
                    // declared value, and finally reset the weight to 0.
                    string DijszamHuba = BusinessObject.Dijszamitas(false);
                    if (!string.IsNullOrEmpty(DijszamHuba))
                    {
                        DijszamHuba = removeUVT();
                        if (!string.IsNullOrEmpty(DijszamHuba))
                        {
                            DijszamHuba = removeENY();
                            if (!string.IsNullOrEmpty(DijszamHuba))
                            {
                                BusinessObject.Kuldemeny.Tomeg = 0;
                            }
                        }
                    }
                    // Reapplies the address and reruns the fee calculation on the reduced
                    // shipment, which updates _IsValidKuldemeny.
                    SetCimadat(false);
                    // The user is told the address change invalidated settings on the first Next,
                    // or whenever the last fee calculation still failed.
                    if (!MarVoltunkAKuldemenyLapon || !string.IsNullOrEmpty(DijszamHuba))
                    {
                        MainWindow.Alert(new DialogParameters { Content = Lokalizacio.Instance.GetUIString("CIMVALTOZAS_MIATT_ERVENYTELEN") });
                    }
                }

            }
            MarVoltunkAKuldemenyLapon = true;
            return;
        }

        private string removeUVT()
        {
            // Clears the cash-on-delivery amount and its fee-increase flag as well as the service
            // itself, then returns the new fee calculation result (empty on success).
            BusinessObject.Kuldemeny.Utanvetel = 0;
            BusinessObject.Kuldemeny.IsFizDijalNoveltUv = false;
            if (BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_UVT"))
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove("K_UVT");
            }
            return BusinessObject.Dijszamitas(false);

        }
        private string removeENY()
        {
            // Clears the declared value and its service, then returns the new fee calculation
            // result (empty on success).
            BusinessObject.Kuldemeny.Ertek = 0;
            if (BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_ENY"))
            {
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove("K_ENY");
            }
            return BusinessObject.Dijszamitas(false);

        }

        public override bool WizardCanFinish()
        {
            // Finishing directly from this step is possible only in modification mode, when all
            // validators pass, a partner is applied, fees calculated without error and the partner
            // drop-down is closed.
            return BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas && Validator.ValidateAll().IsValid && _isValid && _IsValidKuldemeny && !PartnerAdatokView.PartnerVM.IsDropDownOpened;
        }

        public override bool OnFinish()
        {
            // Without a pending timer update the address is reapplied without the multi-user
            // reload.
            if (!_partnerValtozott)
                SetCimadat();

            _partnerValtozott = false;

            BusinessObject.Kuldemeny.EmailStatusz = BusinessObject.CimiratBeallitasok.bEmailKuldes && BusinessObject.CimiratEmailKuldesEngedlyezett ? NemzetkoziKuldemeny.CimiratEmailStatus.Nincs : NemzetkoziKuldemeny.CimiratEmailStatus.Nincs;

            int DarabSzam = 0;
            string Hiba = string.Empty;

            // Saving the partner may yield a different partner code; the shipment then takes the
            // new code and fees are recalculated before saving.
            string partnerkod = this.BusinessObject.PartnerViewModel.SavePartnerEsCimadat(BusinessObject.Alapbeallitasok.Ugyfeladat1, BusinessObject.Alapbeallitasok.Ugyfeladat2, false).PartnerKod;

            if (partnerkod != this.BusinessObject.Kuldemeny.Partnerkod)
            {
                BusinessObject.Kuldemeny.Partnerkod = partnerkod;
                BusinessObject.Dijszamitas(false);
            }

            if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas)
            {
                BusinessObject.Dijszamitas(false);
            }



            // The customs data and document collections are passed as lists built from their
            // current contents.
            BusinessObject.Kuldemeny.Mentes(BusinessObject.Kuldemeny.NemzetkoziKuldemenyVamadatok.ToList(), BusinessObject.Kuldemeny.NemzetkoziKuldemenyDokumentumok.ToList());
            if (DarabSzam > 0)
            {
                Hiba = NemzetkoziKuldemenyMasolasManager.Masolas(BusinessObject.feladojegyzek, BusinessObject.Kuldemeny, DarabSzam, false);
                if (!string.IsNullOrEmpty(Hiba))
                {
                    System.Windows.Forms.MessageBox.Show(Hiba, string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                }
            }

            // The last used weight is stored as an int; Convert.ToInt32 rounds a decimal to the
            // nearest integer, with halves going to the even one, so 2.5 becomes 2.
            BusinessObject.Alapbeallitasok.UtolsoTomeg = Convert.ToInt32(BusinessObject.Kuldemeny.Tomeg);
            // The shipment list is saved in every mode except correction.
            if (BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas)
                BusinessObject.feladojegyzek.Save();
            if (BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas)
                BusinessObject.feladojegyzek.Save();
            return base.OnFinish();
        }

        public override bool IsValid()
        {
            // The step is valid only with a partner applied and a base service selected.
            return _isValid && ValasztottAlapszolgaltatas != null;
        }

        void PartnerChangedTimerHandler(object sender, EventArgs eee)
        {
            // The newest arguments are read before the timer is stopped, unsubscribed and dropped,
            // so the next PartnerChanged event starts a fresh 250 ms wait.
            ucNemzetkoziPartnerAdatokViewModel.PartnerChangedEventArgs e = _PartnerChangedEventArgs;
            _PartnerChangedTimer.Stop();
            _PartnerChangedTimer.Tick -= this.PartnerChangedTimerHandler;
            _PartnerChangedTimer = null;

            if (e.Partner != null)
            {
                // Only a partner that differs from the one already applied triggers an update;
                // re-reporting the same partner leaves the shipment unchanged.
                if (e.Partner != _currentPartner)
                {
                    _partnerValtozott = true;
                    _isValid = true;
                    _currentPartner = e.Partner;
                    if (e.Partner.KivalasztottCim != null)
                    {
                        if (ValasztottOrszagKod != e.Partner.KivalasztottCim.OrszagKod)
                        {
                            // Setting the country rebuilds the service list and reselects the
                            // service; the extra notification refreshes the bound list.
                            ValasztottOrszagKod = e.Partner.KivalasztottCim.OrszagKod;
                            OnPropertyChanged("OrszaghozErtelmezettAlapszolgaltatasok");
                        }
                    }
                    else
                    {
                        if (_valasztottOrszagKod != null)
                        {
                            // Only the backing field is cleared here, so the setter's list reset
                            // is skipped and just the list notification is raised.
                            _valasztottOrszagKod = null;
                            OnPropertyChanged("OrszaghozErtelmezettAlapszolgaltatasok");
                        }
                    }
                    // Applies the new address with the multi-user reload allowed;
                    // _partnerValtozott tells the next Next or Finish not to repeat this.
                    SetCimadat(true);
                    OnPropertyChanged("SzallitmanySorszam");
                    OnPropertyChanged("KuldemenyekSzama");
                    OnPropertyChanged("NincsValaszthatoAlapszolgaltatas");
                }
            }
            else
            {
                // A cleared partner invalidates the step until another partner is chosen.
                _currentPartner = null;
                _isValid = false;
            }

            PartnerAdatokView.PartnerVM.IsDropDownOpened = true;

            // Asks WPF to re-evaluate command CanExecute so wizard buttons reflect the new
            // validity.
            System.Windows.Input.CommandManager.InvalidateRequerySuggested();
        }

        private void PartnerAdatokView_OnPartnerChanged(object source, ucNemzetkoziPartnerAdatokViewModel.PartnerChangedEventArgs e)
        {
            //Partner alapján hozzá tartozó címhez igazítjuk az alapszolgáltatásokat
            
                
                if (_PartnerChangedTimer == null)
                {
                    _PartnerChangedTimer = new DispatcherTimer();
                    _PartnerChangedTimer.Interval = TimeSpan.FromMilliseconds(250);
                    _PartnerChangedEventArgs = e;
                    _PartnerChangedTimer.Tick += PartnerChangedTimerHandler;
                    _PartnerChangedTimer.Start();
                }
                else
                {
                    _PartnerChangedTimer.Stop();
                    _PartnerChangedEventArgs = e;
                    _PartnerChangedTimer.Start();
                }
        }

        public override bool? IsFinishButtonVisible()
        {
            // The Finish button appears on this step only in modification mode.
            return BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas;
        }
        /// <summary>
        /// One selectable base service: its id, display name and the shipment type it sets.
        /// </summary>
        public class Alapszolgaltatas
        {
            public string SzolgId { get; set; }
            public string SzolgNev { get; set; }

            public clsNemzetkoziJegyzek.NemzetkoziKuldemenyTipus KuldemenyTipus { get; set; }
            public Alapszolgaltatas() { }
        }
        private void SetCimadat(bool pNeedRefresh = false)
        {

            // When several users work in the same company, the shipment list is reloaded before
            // applying the address so fees are calculated on current data; the reload needs a
            // refresh request and is not done in correction or inverse-plus mode.
            if (BusinessObject.Alapbeallitasok.TobbFelhasznalosUzemmod && SessionManager.Instance.VanMasEbbeACegbeBejelentkezettFelhasznalo()
                && pNeedRefresh
                && BusinessObject.VarazsloMod != KuldemenyWizardMode.PlusInverz && BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas)
            {
                // Pending edits are discarded before the list is reset, after which the shipment
                // is looked up again by Id.
                BusinessObject.Kuldemeny.Megsem();

                BusinessObject.feladojegyzek.Reset();
                if (BusinessObject.Kuldemeny.Id > 0)
                {
                    // If the reloaded list no longer holds this Id, the current instance is kept
                    // and attached to the reloaded list.
                    var ujraToltott = BusinessObject.feladojegyzek.Kuldemenyek.FirstOrDefault(x => x.Id == BusinessObject.Kuldemeny.Id);
                    if (ujraToltott != null)
                        BusinessObject.Kuldemeny = ujraToltott;
                    else
                        BusinessObject.Kuldemeny.Feladojegyzek = BusinessObject.feladojegyzek;
                }
                else
                {
                    BusinessObject.Kuldemeny.Feladojegyzek = BusinessObject.feladojegyzek;
                }

                BusinessObject.Kuldemeny.LoadDijszamitas(BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas, BusinessObject.Kuldemeny.GetEntity(),BusinessObject.VarazsloMod==KuldemenyWizardMode.PlusInverz);
            }

            if (_currentPartner != null)
            {
                int Denied = 0;
                // Runs at most twice: a fee error in new or further-parcel mode sets Denied to 1
                // and clears special services, the second pass raises it to 2 first, so the loop
                // ends whatever that pass returns.
                do
                {
                    if (Denied == 1)
                        Denied++;
                    BusinessObject.Kuldemeny.SetCimadat(_currentPartner, "HA");
                    BusinessObject.SetCimzettOrszag(BusinessObject.Kuldemeny.CimzettOrszag);

                    // Schengen countries need no customs data, so all customs fields and attached
                    // documents are cleared.
                    if (BusinessObject.CimzettOrszag != null && BusinessObject.CimzettOrszag.bShengeni)
                    {
                        BusinessObject.Kuldemeny.Vamertek = 0;
                        BusinessObject.Kuldemeny.KuldemenyKategoria = 0;
                        BusinessObject.Kuldemeny.KuldemenyKategoriaMagyarazat = string.Empty;
                        BusinessObject.Kuldemeny.ExportEngedelyszam = string.Empty;
                        BusinessObject.Kuldemeny.Valutanem = string.Empty;
                        BusinessObject.Kuldemeny.NemzetkoziKuldemenyVamadatok.Clear();
                        BusinessObject.Kuldemeny.NemzetkoziKuldemenyDokumentumok.Clear();
                    }


                    string DijszamHuba = string.Empty;

                    // A zero weight is replaced by 1 only for the fee calculation and then
                    // restored, e.g. weight 0 is priced as 1 and stored back as 0, so an empty
                    // weight does not make the calculation fail.
                    decimal LastSulyBought = BusinessObject.Kuldemeny.Tomeg;
                    if (LastSulyBought == 0)
                    {
                        BusinessObject.Kuldemeny.Tomeg = 1;
                    }

                    DijszamHuba = BusinessObject.Dijszamitas(false);
                    BusinessObject.Kuldemeny.Tomeg = LastSulyBought;

                    if (!string.IsNullOrEmpty(DijszamHuba))
                    {
                        // In new or further-parcel mode a fee error is retried once without
                        // special services; in modification mode it is shown and the method stops
                        // with the shipment marked invalid; in other modes it only marks the
                        // shipment invalid.
                        if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Uj || BusinessObject.VarazsloMod == KuldemenyWizardMode.TovabbiCsomag)
                        {
                            Denied++;
                            BusinessObject.Kuldemeny.Kulonszolgaltatasok.Clear();
                        }
                        else if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas)
                        {
                            MainWindow.Alert(new DialogParameters { Content = Lokalizacio.Instance.GetUIString(DijszamHuba) });
                            _IsValidKuldemeny = false;
                            return;
                        }
                    }
                    _IsValidKuldemeny = string.IsNullOrEmpty(DijszamHuba);
                } while (Denied == 1);

                // When an import partner exists, it takes the applied partner's name, code,
                // contact details and customer data fields.
                if (BusinessObject.ImportPartner != null)
                {
                    BusinessObject.ImportPartner.Nev = _currentPartner.Nev;


                    BusinessObject.ImportPartner.PartnerKod = _currentPartner.PartnerKod;
                    BusinessObject.ImportPartner.Telefonszam = _currentPartner.Telefonszam;
                    BusinessObject.ImportPartner.Fax = _currentPartner.Fax;
                    BusinessObject.ImportPartner.SzervezetNev = _currentPartner.SzervezetNev;
                    BusinessObject.ImportPartner.Ugyfeladat1 = _currentPartner.Ugyfeladat1;
                    BusinessObject.ImportPartner.Ugyfeladat2 = _currentPartner.Ugyfeladat2;
                    BusinessObject.ImportPartner.Email = _currentPartner.Email;

                }
                _isValid = true;
            }
            else
            {
                _isValid = false;
            }
        }
    }
}
