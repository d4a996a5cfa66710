/*
 * Drives the wizard step where the user picks the recipient (or, for inverse shipments, the
 * sender) partner and address for a shipment, and keeps the shipment's address, services and fees
 * in step with that choice. Partner changes from the partner view model arrive through
 * PartnerChanged, are debounced by a 250 ms DispatcherTimer, and then go through SetCimadat, which
 * copies the partner onto the shipment, recalculates fees and sets the two validity flags. Those
 * flags, together with the partner drop-down state, decide IsValid and WizardCanFinish.
 * WizardOnNext and OnFinish re-run SetCimadat only when no partner change was handled since the
 * last pass, and then clear that marker. BeforeShow subscribes the handler; WizardOnNext, OnCancel
 * and OnFinish unsubscribe it.
 */
using System;
using System.Windows;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;
using Cimiratkitolto.Model;
using Cimiratkitolto.Logic.Common;
using System.Windows.Media.Effects;
using System.Collections.Generic;
using ZallaZa.DralaTo;
using System.Windows.Input;
using System.Windows.Forms;
using System.Windows.Threading;
using Telerik.Windows.Controls;


namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard
{
    public class CimadatWizardStepViewModel : WizardStepViewModelBase<KuldemenyWizardModel>
    {


        /// <summary>
        /// True only when the last fee calculation in SetCimadat returned no message; WizardOnNext
        /// uses it to decide whether the shipment's services need to be stripped.
        /// </summary>
        private bool _IsValidKuldemeny = false;
        /// <summary>
        /// Partner last applied to the shipment; the debounced handler compares new selections
        /// against it by reference, so picking the same object again does not re-run SetCimadat.
        /// </summary>
        private Partner _currentPartner = null;
        /// <summary>
        /// Partner-level validity: set when a partner has been applied, cleared when the selection
        /// is emptied, the partner is null or a lock exception occurs.
        /// </summary>
        private bool _isValid = false;
        /// <summary>
        /// Delivery mode taken from the selected address; SetCimadat does nothing while this is
        /// null or empty.
        /// </summary>
        private string _kivalasztottKezbesitesiMod = string.Empty;
        /// <summary>
        /// Set by the debounced handler after it has already run SetCimadat, so the next
        /// WizardOnNext or OnFinish skips a second pass; both of them reset it.
        /// </summary>
        private bool _partnerValtozott = false;
        /// <summary>
        /// Re-entrancy guard for SetCimadat: while set, further calls change no shipment data and
        /// only raise IsSzallitmanyGridVisible.
        /// </summary>
        private bool _setCimadatLock = false;
        /// <summary>
        /// Latest event args waiting for the debounce timer; each new event overwrites it, so only
        /// the last one is handled.
        /// </summary>
        private ucPartnerAdatokViewModel.PartnerChangedEventArgs _PartnerChangedEventArgs;
        /// <summary>
        /// Records that the two-item shipment default has been applied once, so later SetCimadat
        /// passes do not overwrite the user's choice; it is cleared when the partner selection is
        /// emptied.
        /// </summary>
        private bool _isAlapertelmezettSzallitmanyKezelesBeallitva = false;

        /// <summary>
        /// Becomes true after the first WizardOnNext; from then on WizardOnNext strips invalid
        /// services in every mode, not only in Javitas and Modositas.
        /// </summary>
        bool MarVoltunkAKuldemenyLapon = false;

      

        public CimadatWizardStepViewModel(KuldemenyWizardModel businessObject)
            : base(businessObject)
        {
            // Builds the partner view model at once, so PartnerAdatokView is available before the
            // step is shown.
            InitPartnerAdatControl(true);
        }

      
       

        public ucPartnerAdatokViewModel PartnerAdatokView
        {
            get { return BusinessObject.PartnerViewModel; }
            set { BusinessObject.PartnerViewModel = value; }
        }

        public bool IsSzallitmanyKezelt
        {
            get
            {
                return BusinessObject.Kuldemeny.IsSzallitmanyKezelet;
            }
            set
            {
                BusinessObject.Kuldemeny.IsSzallitmanyKezelet = value;
                OnPropertyChanged("IsSzallitmanyKezelt");
            }
        }

        public int? SzallitmanySorszam
        {
            get
            {
                return BusinessObject.Kuldemeny.SzallitmanySorszam;
            }
        }

        public int KuldemenyekSzama
        {
            get
            {
                return BusinessObject.Kuldemeny.SzallitmanyKuldemenyekSzama;
            }
        }

        /// <summary>
        /// Example: with SzallitmanyKuldemenyekSzama at 1 the grid is hidden; at 2 or more it is
        /// shown.
        /// </summary>
        public bool IsSzallitmanyGridVisible
        {
            get
            {
                if (BusinessObject.Kuldemeny.SzallitmanyKuldemenyekSzama > 1)
                {
                    return true;
                }
                return false;
            }
        }

        public string FeladoNev
        {
            get { return BusinessObject.feladojegyzek.FeladoNev; }
        }


        public bool Inverz
        {
            get { return BusinessObject.Kuldemeny.IsInverz; }
            // Swapping sender and recipient changes which address the partner feeds, so the
            // shipment data is rebuilt without a reload and the swapped titles and commands are
            // refreshed.
            set
            {
                BusinessObject.Kuldemeny.IsInverz = value;
                SetCimadat(_kivalasztottKezbesitesiMod,false);
               
                OnPropertyChanged("CimzettTitle");
                OnPropertyChanged("FeladoTitle");
                OnPropertyChanged("Szolgaltatas");
                CommandManager.InvalidateRequerySuggested();
                // The partner view model is told last, after the shipment has already been
                // recalculated for the new direction.
                BusinessObject.PartnerViewModel.Inverz = value;
            }
        }

        public bool IsInverzEnabled
        {
            get
            {
                // Inverse is offered only if the agreement allows it and the wizard is not in
                // PlusInverz or Modositas mode, the list is not a call-off one and the shipment is
                // not an exchange-inverse.
                return (BusinessObject.feladojegyzek.Megallapodas.IsInverzIgenybeveheto &&
                                   BusinessObject.VarazsloMod != KuldemenyWizardMode.PlusInverz &&
                                   BusinessObject.VarazsloMod != KuldemenyWizardMode.Modositas &&
                                   !BusinessObject.feladojegyzek.IsLehivasos &&
                                   !BusinessObject.Kuldemeny.IsCsereInverz);
            }
        }
        
        public PartnerEntity KivalszatottPartner { get; set; }

        public bool SzallitmanyRendezesEnabled
        {
            get
            {
                return BusinessObject.VarazsloMod == KuldemenyWizardMode.Uj ||
                       BusinessObject.VarazsloMod == KuldemenyWizardMode.TovabbiCsomag;
            }
        }

        public bool ElzohozAdd
        {
            get
            {
                return BusinessObject.SzallitmanyKepzesiMod == SzallitmanyKepzes.ElozohozAdd;
            }
            // Bound as one of a radio pair with UjatKezd: only setting true has an effect; false
            // is ignored because the other option's setter makes the change.
            set
            {
                if (value)
                {
                    BusinessObject.SzallitmanyKepzesiMod = SzallitmanyKepzes.ElozohozAdd;
                    SetCimadat(_kivalasztottKezbesitesiMod,false);
                }
            }
        }

        public bool UjatKezd
        {
            get
            {
                return BusinessObject.SzallitmanyKepzesiMod == SzallitmanyKepzes.UjatKezd;
            }
            set
            {
                if (value)
                {
                    // Starting a new shipment group also turns off grouped handling, and the
                    // SetCimadat call below clears the shipment's special services because
                    // UjatKezd is now true.
                    BusinessObject.SzallitmanyKepzesiMod = SzallitmanyKepzes.UjatKezd;
                    IsSzallitmanyKezelt = false;
                    SetCimadat(_kivalasztottKezbesitesiMod,false);
                }
            }
        }

        public int CimzettKuldemenyekSzama
        {
            get
            {
                return 0;
            }
        }

        public string FeladoCim
        {
            get
            {
                // Joins postcode, settlement and address with single spaces and leaves a trailing
                // space.
                return string.Format("{0} {1} {2} ", BusinessObject.feladojegyzek.FeladoIranyitoszam, BusinessObject.feladojegyzek.FeladoTelepules, BusinessObject.feladojegyzek.FeladoTeljeKozelebbiCim);
            }
        }

        public string CimzettTitle
        {
            get
            {
                // With Inverz on, the two panel titles swap, so the partner panel shows the sender
                // label.
                return !Inverz ? Lokalizacio.Instance.GetUIString("CIMZETT") : Lokalizacio.Instance.GetUIString("FELADO");
            }
        }

        public string FeladoTitle
        {
            get
            {
                return !Inverz ? Lokalizacio.Instance.GetUIString("FELADO") : Lokalizacio.Instance.GetUIString("CIMZETT");
            }
        }


        /// <summary>
        /// Unsubscribing first keeps repeated BeforeShow calls from adding the handler twice, since
        /// removing a delegate that is not attached has no effect.
        /// </summary>
        public void HookResource()
        {
            UnhookResources();
            BusinessObject.PartnerViewModel.PartnerChanged += PartnerAdatokView_OnPartnerChanged;
        }

        public void UninitPartnerAdatControl()
        {
            BusinessObject.PartnerViewModel = null;
        }


        public void UnhookResources()
        {
            BusinessObject.PartnerViewModel.PartnerChanged -= PartnerAdatokView_OnPartnerChanged;
        }

        
        public override void BeforeShow()
        {
            HookResource();
        }

        /// <summary>
        /// Detaches the handler and drops the partner view model, then lets the cancel go ahead.
        /// </summary>
        public override bool OnCancel()
        {
            UnhookResources();
            UninitPartnerAdatControl();
            return true;
        }

        /// <summary>
        /// Creates the partner view model for the current wizard mode and pushes its initial state
        /// through the normal change path.
        /// </summary>
        private void InitPartnerAdatControl(bool FirstInit)
        {
            PartnerEntity currentPartnerEntity = null;
            CimekEntity cimekEntity = null;

            // For every mode except a new shipment, the partner view is prefilled from the
            // shipment's existing partner, and that partner becomes _currentPartner so selecting
            // it again is not treated as a change.
            if (BusinessObject.VarazsloMod != KuldemenyWizardMode.Uj)
            {
                var partner = BusinessObject.Kuldemeny.GetPartner();
                currentPartnerEntity = new PartnerEntity()
                {
                    Email = partner.Email,
                    PartnerKod = partner.PartnerKod,
                    Sorszam = BusinessObject.Kuldemeny.Sorszam,
                    Nev = partner.Nev,
                    Telefonszam = partner.Telefonszam,
                    Ugyfeladat1 = partner.Ugyfeladat1,
                    Ugyfeladat2 = partner.Ugyfeladat2
                };
                cimekEntity = partner.KivalasztottCim;
                _kivalasztottKezbesitesiMod = partner.KivalasztottCim.KezbesitesiMod;

                _currentPartner = partner;
            }

            // View-only for extra exchange packages, shipments with K_CSA or K_CSE, and
            // PlusInverz; Javitas gets import-partner editing; every other mode is the general
            // editor.
            Func<ucPartnerAdatokViewModel.Uzemmod> getUzemmod = () =>
            {
                if (BusinessObject.VarazsloMod == KuldemenyWizardMode.TovabbiCsereCsomag || BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_CSA") || BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_CSE"))
                    return ucPartnerAdatokViewModel.Uzemmod.Megtekintes;
                return BusinessObject.VarazsloMod == KuldemenyWizardMode.PlusInverz ? ucPartnerAdatokViewModel.Uzemmod.Megtekintes
                        : BusinessObject.VarazsloMod == KuldemenyWizardMode.Javitas ? ucPartnerAdatokViewModel.Uzemmod.ImportPartnerModositas : ucPartnerAdatokViewModel.Uzemmod.Altalanos;
            };

            var ugyeladatkotelezo1 = BusinessObject.Alapbeallitasok.Ugyfeladat1;
            var ugyeladatkotelezo2 = BusinessObject.Alapbeallitasok.Ugyfeladat2;
            // Document fields are shown only when an existing shipment is being modified.
            var showokmany = (BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas);

            // In an inverse shipment the partner is the sender, so the view edits a sender-type
            // address.
            var cimadatTipus = BusinessObject.Kuldemeny.IsInverz ? ucPartnerAdatokViewModel.Partner.CimadatTipus.Felado : ucPartnerAdatokViewModel.Partner.CimadatTipus.Cimzett;

            BusinessObject.PartnerViewModel = new ucPartnerAdatokViewModel(cimadatTipus, getUzemmod(), currentPartnerEntity, cimekEntity, ugyeladatkotelezo1, ugyeladatkotelezo2, showokmany, false);

            // Narrows the allowed shipping modes after the view model exists, before the first
            // change event is raised.
            BusinessObject.ValaszthatoSzallitasiModokSzukitese();

            BusinessObject.PartnerViewModel.PartnerChanged += PartnerAdatokView_OnPartnerChanged;
            // Raising the event here starts the debounce timer, so the prefilled partner is
            // applied to the shipment about 250 ms later, just like a user selection.
            BusinessObject.PartnerViewModel.RaiseEvent_PartnerChanged();

        }

      

        public override string DisplayName
        {
            get
            {
                return Lokalizacio.Instance.GetUIString("CIMZET_ADATOK");
            }
        }

        /// <summary>
        /// Finalises the address step before leaving: brings the shipment in line with the partner,
        /// and if fees no longer compute, drops services step by step until they do.
        /// </summary>
        public override void WizardOnNext()
        {
         
            // When the debounced handler has already applied the partner, this pass is skipped;
            // otherwise the data is rebuilt with a refresh, which in multi-user mode reloads the
            // list.
            if (!_partnerValtozott)
            {
                SetCimadat(_kivalasztottKezbesitesiMod,true);
            }
            _partnerValtozott = false;

            if (!_IsValidKuldemeny)
            {
                // Invalid shipments are repaired only when editing an existing one or when the
                // next page has been visited, because only then can services already be set on it.
                if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Javitas ||
                    BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas ||
                    MarVoltunkAKuldemenyLapon)
                {
                    // Default special services that were added automatically are removed first;
                    // the value, time window, fixed day and waste fields are cleared below unless
                    // their service code is still present.
                    var igenybevett =
                                      BusinessObject.Kuldemeny.GetIgenybevettAlapertelmezettKSzolgok();
                    BusinessObject.Kuldemeny.KulonszolgTorles(igenybevett);
                    //érték törlése
                    if (!BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_ENY"))
                    {
                        BusinessObject.Kuldemeny.Ertek = 0M;
                    }
                    //idoablak törlése
                    if (!BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_IDA"))
                    {
                        BusinessObject.Kuldemeny.Idoablak = null;
                    }
                    if (!BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_FNK"))
                    {
                        BusinessObject.Kuldemeny.Fixnap = "";
                    }
                    if (!BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_HUL"))
                    {
                        BusinessObject.Kuldemeny.Hulladek = null;
                    }


                    //átszámolás
                    var dijszamitasUzenet = BusinessObject.Dijszamitas(false);


                    // Fallback chain: if fees still fail, drop cash on delivery and recalculate;
                    // if they still fail, drop declared value and recalculate; if they still fail,
                    // zero the weight so the user must re-enter it.
                    if (!string.IsNullOrEmpty(dijszamitasUzenet))
                    {
                        dijszamitasUzenet = removeUVT();

                        if (!string.IsNullOrEmpty(dijszamitasUzenet))
                        {
                            dijszamitasUzenet = removeENY();

                            if (!string.IsNullOrEmpty(dijszamitasUzenet))
                            {
                                BusinessObject.Kuldemeny.Tomeg = 0M;
                            }
                        }
                    }

                    // Rebuilds the address data with the reduced services, without a reload.
                    SetCimadat(_kivalasztottKezbesitesiMod, false);
                    // Warns on the first pass of Javitas or Modositas every time, and on later
                    // passes only when fees still fail after the fallback chain.
                    if (!MarVoltunkAKuldemenyLapon || !string.IsNullOrEmpty(dijszamitasUzenet))
                    {
                        MainWindow.Alert(new DialogParameters() { Content = Lokalizacio.Instance.GetUIString("CIMVALTOZAS_MIATT_ERVENYTELEN") });
                    }
                }

            }

            MarVoltunkAKuldemenyLapon = true;

            UnhookResources();
        }

        /// <summary>
        /// Removes cash on delivery, including the fee-increased amount flag and the K_UVT code,
        /// then returns the new fee calculation message, which is empty on success.
        /// </summary>
        private string removeUVT()
        {
            BusinessObject.Kuldemeny.Utanvetel = 0;
            BusinessObject.Kuldemeny.IsFizDijalNoveltUv = false;

            if (BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_UVT"))
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove("K_UVT");

            return BusinessObject.Dijszamitas(false);
        }

        /// <summary>
        /// Zeroes the declared value and removes K_ENY, then returns the fee calculation message.
        /// </summary>
        private string removeENY()
        {
            BusinessObject.Kuldemeny.Ertek = 0M;

            if (BusinessObject.Kuldemeny.Kulonszolgaltatasok.Contains("K_ENY"))
                BusinessObject.Kuldemeny.Kulonszolgaltatasok.Remove("K_ENY");

            return BusinessObject.Dijszamitas(false);
        }

        /// <summary>
        /// Finishing from this step is possible only in Modositas mode, and needs available base
        /// services, all validators passing, a valid partner and shipment, and a closed partner
        /// drop-down.
        /// </summary>
        public override bool WizardCanFinish()
        {
            if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas)
            {
                if (PartnerAdatokView != null)
                {
                    return BusinessObject.ValaszthatoAlapszolgaltatasok != null && BusinessObject.ValaszthatoAlapszolgaltatasok.Count > 0 && Validator.ValidateAll().IsValid && _isValid && _IsValidKuldemeny && !PartnerAdatokView.PartnerVM.IsDropDownOpened;
                }
                else
                {
                    return BusinessObject.ValaszthatoAlapszolgaltatasok != null && BusinessObject.ValaszthatoAlapszolgaltatasok.Count > 0 && Validator.ValidateAll().IsValid && _isValid && _IsValidKuldemeny;
                }
            }
            return false;
        }


        

       

        

        /// <summary>
        /// Applies the partner one last time when needed, sets the email status, saves the partner
        /// and the shipment using the most expensive available base service variant, and stores the
        /// list.
        /// </summary>
        public override bool OnFinish()
        {
            if (!_partnerValtozott)
            {
                SetCimadat(_kivalasztottKezbesitesiMod,false);
            }
            _partnerValtozott = false;

            // The cover-sheet email is marked only when email sending is switched on in the
            // settings and allowed for this wizard; otherwise the status is Nincs.
            BusinessObject.Kuldemeny.EmailStatusz = (BusinessObject.CimiratBeallitasok.bEmailKuldes && BusinessObject.CimiratEmailKuldesEngedlyezett) ? Kuldemeny.CimiratEmailStatus.Jelolve : Kuldemeny.CimiratEmailStatus.Nincs;

            if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas)
            {
                BusinessObject.Dijszamitas(false);
            }

            BusinessObject.ValaszthatoAlapszolgaltatasok = null;

            // Ordering by FizDij in descending order makes the highest-fee variant the one the
            // shipment is saved with.
            var pKuldemenyEntity = BusinessObject.ValaszthatoAlapszolgaltatasok.OrderByDescending(s => s.FizDij).FirstOrDefault();

            if (pKuldemenyEntity != null)
            {
                var uzenet = string.Empty;
                var masolandoIsmetekSzama = 0;

                // Saving the partner can return a different partner code; the shipment then takes
                // that code and fees are recalculated, because they may depend on the partner.
                var currentPartnerKod = BusinessObject.PartnerViewModel.SavePartnerEsCimadat(
                    BusinessObject.Alapbeallitasok.Ugyfeladat1, BusinessObject.Alapbeallitasok.Ugyfeladat2, false).PartnerKod;

                if (currentPartnerKod != BusinessObject.Kuldemeny.Partnerkod)
                {
                    BusinessObject.Kuldemeny.Partnerkod = currentPartnerKod;
                    BusinessObject.Dijszamitas(false);
                }


                BusinessObject.Kuldemeny.Mentes(BusinessObject.Alapbeallitasok.SzallitmanyEgyuttesKezbesitese, pKuldemenyEntity.SzolgValtozat, 0, false);

                if (masolandoIsmetekSzama > 0)
                {
                    uzenet = KuldemenyMasolasManager.Masolas(BusinessObject.feladojegyzek, BusinessObject.Kuldemeny, masolandoIsmetekSzama, BusinessObject.Alapbeallitasok.SzallitmanyEgyuttesKezbesitese, false, 
                        (msg)=>{
                            bool result = false;
                            MainWindow.Confirm(new DialogParameters { Header = Lokalizacio.Instance.GetUIString("KERDES"), 
                                Content = Lokalizacio.Instance.GetUIString(msg),
                                Closed = (s, args) =>
                                {
                                    if (args.DialogResult != null && (bool)args.DialogResult)
                                    {
                                        result = true;
                                        return;
                                    }
                                }
                                });
                            return result;
                        }
                        );

                    if (!string.IsNullOrEmpty(uzenet))
                        System.Windows.Forms.MessageBox.Show(uzenet, "", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }


                // Convert.ToInt32 on a decimal rounds to the nearest whole number, with halves
                // going to the even one: 2.5 kg is stored as 2, 3.5 kg as 4.
                BusinessObject.Alapbeallitasok.UtolsoTomeg = Convert.ToInt32(BusinessObject.Kuldemeny.Tomeg);
                if (BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas)
                    BusinessObject.feladojegyzek.Save();

                if (BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas)
                {
                    BusinessObject.feladojegyzek.Save();
                }

                UnhookResources();
                UninitPartnerAdatControl();
                return base.OnFinish();
            }
            return false;
        }

        /// <summary>
        /// The step counts as valid only with a valid partner and, when the view exists, a closed
        /// drop-down, so a half-made selection cannot move the wizard on.
        /// </summary>
        public override bool IsValid()
        {
            if (PartnerAdatokView != null)
            {
                return _isValid && !PartnerAdatokView.PartnerVM.IsDropDownOpened;
            }
            return _isValid;
        }


        /// <summary>
        /// Exists only while a debounced partner change is pending; it is null when idle.
        /// </summary>
        private DispatcherTimer _PartnerChangedTimer;

        /// <summary>
        /// Runs once per burst of partner changes: stops and discards the timer, then handles the
        /// newest stored event.
        /// </summary>
        void PartnerChangedTimerHandler(object sender, EventArgs eee)
        {
            var e = _PartnerChangedEventArgs;

            _PartnerChangedTimer.Stop();
            _PartnerChangedTimer.Tick -= PartnerChangedTimerHandler;
            _PartnerChangedTimer = null;
            if (e.Partner != null)
            {
                // Example: selecting partner A, then partner B, within 250 ms applies only B;
                // selecting the current partner object again changes nothing.
                if (e.Partner != _currentPartner)
                {
                    _partnerValtozott = true;
                    _isValid = true;
                    _currentPartner = e.Partner;
                    _kivalasztottKezbesitesiMod = e.KivalasztottKezbesitesiMod;

                    // Applies the new partner with a refresh and marks the change as handled, so
                    // WizardOnNext or OnFinish will not apply it a second time.
                    SetCimadat(_kivalasztottKezbesitesiMod,true);

                    OnPropertyChanged("SzallitmanySorszam");
                    OnPropertyChanged("KuldemenyekSzama");
                }
            }
            else
            {
                // An empty selection makes the step invalid and allows the two-item grouping
                // default to be applied again for the next partner.
                _currentPartner = null;
                _isValid = false;
                _isAlapertelmezettSzallitmanyKezelesBeallitva = false;
            }
            if (PartnerAdatokView != null)
            {
                // The drop-down is forced closed so IsValid and WizardCanFinish can pass again.
                PartnerAdatokView.PartnerVM.IsDropDownOpened = false;
            }
            CommandManager.InvalidateRequerySuggested();

        }

        /// <summary>
        /// Debounces PartnerChanged: the first event creates and starts the 250 ms timer, and each
        /// later event restarts it with its own args; for example, events 100 ms apart run the
        /// handler once, 250 ms after the last one.
        /// </summary>
        void PartnerAdatokView_OnPartnerChanged(object source, ucPartnerAdatokViewModel.PartnerChangedEventArgs e)
        {
            if (_PartnerChangedTimer == null)
            {
                _PartnerChangedTimer = new DispatcherTimer { Interval = TimeSpan.FromMilliseconds(250) };

                _PartnerChangedEventArgs = e;

                _PartnerChangedTimer.Tick += new EventHandler(PartnerChangedTimerHandler);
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
            return BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas;
        }


        /// <summary>
        /// Rebuilds the shipment from _currentPartner and the chosen delivery mode, recalculates
        /// fees and updates _isValid and _IsValidKuldemeny; pNeedRefresh allows a reload of the
        /// list in multi-user mode.
        /// </summary>
        private void SetCimadat(string pKivalasztottKezbMod, bool pNeedRefresh = false)
        {
            if (!string.IsNullOrEmpty(pKivalasztottKezbMod))
            {

                if (!_setCimadatLock)
                {
                    //Ez csak egyfelhasználós üzemmód esetén nem kell végrehajtani (TÖBBFELHASZNÁLÓS ÜZEMMÓD)
                    //Ha nem mi vagyunk a "párhuzamos, akkor szólunk, hogy újraolvassuk a küldeményeket!!!
                    if (BusinessObject.Alapbeallitasok.TobbFelhasznalosUzemmod && SessionManager.Instance.VanMasEbbeACegbeBejelentkezettFelhasznalo() &&
                        pNeedRefresh &&
                        BusinessObject.VarazsloMod != KuldemenyWizardMode.PlusInverz && BusinessObject.VarazsloMod != KuldemenyWizardMode.Javitas && BusinessObject.VarazsloMod != KuldemenyWizardMode.TovabbiCsereCsomag
                        )
                    {
                        BusinessObject.Kuldemeny.Megsem();
                        BusinessObject.feladojegyzek.Reset();
                        // A saved shipment (Id above zero) is replaced by the reloaded instance
                        // from the list. A new shipment, or one the reloaded list no longer holds,
                        // keeps its object and is only re-attached to the reset list.
                        var ujraToltott = BusinessObject.Kuldemeny.Id > 0 ? BusinessObject.feladojegyzek.Kuldemenyek.FirstOrDefault(x => x.Id == BusinessObject.Kuldemeny.Id) : null;
                        if (ujraToltott != null)
                        {
                            BusinessObject.Kuldemeny = ujraToltott;
                        }
                        else
                        {
                            BusinessObject.Kuldemeny.Feladojegyzek = BusinessObject.feladojegyzek;
                        }
                        // Fee data is loaded again for the reloaded shipment so the calculation
                        // below uses the list's current contents.
                        BusinessObject.Kuldemeny.LoadDijszamitas(BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas, BusinessObject.Kuldemeny.GetEntity(), BusinessObject.VarazsloMod == KuldemenyWizardMode.PlusInverz, BusinessObject.VarazsloMod == KuldemenyWizardMode.TovabbiCsereCsomag);
                    }
                    // Starting a new shipment group discards fixed day, fee-increased cash on
                    // delivery, waste, time window and all special services.
                    if (UjatKezd)
                    {

                        BusinessObject.Kuldemeny.Fixnap = "";
                        BusinessObject.Kuldemeny.IsFizDijalNoveltUv = false;
                        BusinessObject.Kuldemeny.Hulladek = "";
                        BusinessObject.Kuldemeny.Idoablak = "";
                        BusinessObject.Kuldemeny.Kulonszolgaltatasok.Clear();
                    }

                    // The guard is set before the shipment is rebuilt; every normal path below
                    // clears it again, with one exception in the lock-exception handler.
                    _setCimadatLock = true;

                    BusinessObject.Kuldemeny.ResetWizard();
                   
                    
                    // Without a partner nothing can be applied, so the step is marked invalid.
                    if (_currentPartner != null)
                    {
                        // IsUj starts from the shipment-grouping choice and is forced true for
                        // postal-service agreements.
                        bool IsUj = UjatKezd; //refresh utan az újat szuri le.
                        try
                        {
                            if (BusinessObject.feladojegyzek.Megallapodas.IsPostaszolgalati)
                            {
                                IsUj = true;
                            }
                            // A non-empty result is a text key for a question; the dialog's answer
                            // goes to AtvarazsolValasz, and an explicit no sets IsUj to true.
                            var _AtirandoCimadatFajta = BusinessObject.Kuldemeny.SetPreCimadat(_currentPartner, ref IsUj);
                            if (!string.IsNullOrEmpty(_AtirandoCimadatFajta))
                            {
                                MainWindow.Confirm(new DialogParameters { Header = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KERDES"), Content = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString(_AtirandoCimadatFajta),
                                    Closed = (s, args) =>
                                    {
                                        BusinessObject.Kuldemeny.AtvarazsolValasz(_currentPartner, args.DialogResult == true);
                                    if (args.DialogResult != null && !(bool)args.DialogResult)
                                    {
                                        IsUj = true;
                                    }
                                    } 
                                });
                            }
                            // Runs one pass, or two when the first fee calculation fails for
                            // delivery place RA or CS in Uj or TovabbiCsomag mode: that failure
                            // sets meghivasok to 1, the second pass raises it to 2, and the loop
                            // stops after it.
                            int meghivasok = 0;

                            do
                            {
                                if (meghivasok == 1)
                                {
                                    meghivasok++;
                                }

                                BusinessObject.Kuldemeny.SetCimadat(_currentPartner, IsUj, _kivalasztottKezbesitesiMod);
                                if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas || BusinessObject.VarazsloMod == KuldemenyWizardMode.Javitas)
                                {
                                    // When editing an existing shipment whose delivery place is
                                    // RA, the storage time is forced to "0".
                                    if (BusinessObject.Kuldemeny.KezbHely == "RA" && BusinessObject.Kuldemeny.OrzesiIdo != "0")
                                    {
                                        BusinessObject.Kuldemeny.OrzesiIdo = "0";
                                    }
                                }

                                string dijszamitasUzenet = string.Empty;

                                decimal kuldemenytomeg = BusinessObject.Kuldemeny.Tomeg;
                                int tipusx = BusinessObject.Kuldemeny.MeretX;
                                int tipusy = BusinessObject.Kuldemeny.MeretY;
                                int tipusz = BusinessObject.Kuldemeny.MeretZ;

                                // Zero weight or dimensions are set to 1 only for the fee
                                // calculation and put back afterwards; for example, weight 0 and X
                                // 30 are calculated as 1 and 30, then the weight returns to 0.
                                if (kuldemenytomeg == 0) BusinessObject.Kuldemeny.Tomeg = 1;
                                if (tipusx == 0) BusinessObject.Kuldemeny.MeretX = 1;
                                if (tipusy == 0) BusinessObject.Kuldemeny.MeretY = 1;
                                if (tipusz == 0) BusinessObject.Kuldemeny.MeretZ = 1;

                                dijszamitasUzenet = BusinessObject.Dijszamitas(false);


                                BusinessObject.Kuldemeny.Tomeg = kuldemenytomeg;
                                BusinessObject.Kuldemeny.MeretX = tipusx;
                                BusinessObject.Kuldemeny.MeretY = tipusy;
                                BusinessObject.Kuldemeny.MeretZ = tipusz;

                                if (!string.IsNullOrEmpty(dijszamitasUzenet))
                                {
                                    if (BusinessObject.Kuldemeny.KezbHely == "RA" || BusinessObject.Kuldemeny.KezbHely == "CS")
                                    {

                                        // For new shipments the partner is applied again with
                                        // cleared services and IsUj set, in the second loop pass.
                                        if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Uj || BusinessObject.VarazsloMod == KuldemenyWizardMode.TovabbiCsomag)
                                        {
                                            meghivasok++;
                                            IsUj = true;
                                            BusinessObject.Kuldemeny.Kulonszolgaltatasok.Clear();
                                            BusinessObject.Kuldemeny.ResetWizard();
                                            BusinessObject.Kuldemeny.SetPreCimadat(_currentPartner, ref IsUj);
                                        }
                                        else if (BusinessObject.VarazsloMod == KuldemenyWizardMode.Modositas)
                                        {
                                            // In Modositas mode the message is shown and the
                                            // method returns at once, leaving the shipment
                                            // invalid; _isValid is not changed here and the grid
                                            // visibility is not raised.
                                            MainWindow.Alert(new DialogParameters() { Content = Lokalizacio.Instance.GetUIString(dijszamitasUzenet) });
                                            _setCimadatLock = false;
                                            _IsValidKuldemeny = false;
                                            return;
                                        }
                                    }
                                }
                                // Shipment validity follows the last pass's fee calculation: valid
                                // only when it returned no message.
                                _IsValidKuldemeny = string.IsNullOrEmpty(dijszamitasUzenet);
                            }
                            while (meghivasok == 1);


                            // When an import partner is being edited, it receives the applied
                            // partner's name, code, phone, email and customer data.
                            if (BusinessObject.ImportPartner != null)
                            {
                                BusinessObject.ImportPartner.Nev = _currentPartner.Nev;
                                BusinessObject.ImportPartner.PartnerKod = _currentPartner.PartnerKod;
                                BusinessObject.ImportPartner.Telefonszam = _currentPartner.Telefonszam;
                                BusinessObject.ImportPartner.Ugyfeladat1 = _currentPartner.Ugyfeladat1;
                                BusinessObject.ImportPartner.Ugyfeladat2 = _currentPartner.Ugyfeladat2;
                                BusinessObject.ImportPartner.Email = _currentPartner.Email;
                            }
                            // Grouped handling is set only for shipments with more than one item:
                            // with exactly two, the settings default is applied once, except in
                            // Modositas mode; with three or more, the shipment's own grouped
                            // delivery value is copied on every pass.
                            if (BusinessObject.Kuldemeny.SzallitmanyKuldemenyekSzama > 1 && !_isAlapertelmezettSzallitmanyKezelesBeallitva)
                            {
                                if (BusinessObject.Kuldemeny.SzallitmanyKuldemenyekSzama == 2)
                                {
                                    if (BusinessObject.VarazsloMod != KuldemenyWizardMode.Modositas && BusinessObject.Kuldemeny.IsSzallitmanyKezelet != BusinessObject.Alapbeallitasok.SzallitmanyEgyuttesKezbesitese)
                                    {
                                        BusinessObject.Kuldemeny.IsSzallitmanyKezelet = BusinessObject.Alapbeallitasok.SzallitmanyEgyuttesKezbesitese;
                                        OnPropertyChanged("IsSzallitmanyKezelt");
                                    }
                                    _isAlapertelmezettSzallitmanyKezelesBeallitva = true;
                                }
                                else
                                {
                                    if (BusinessObject.Kuldemeny.IsSzallitmanyKezelet != BusinessObject.Kuldemeny.SzallitmanyEgyutesKezbesitese)
                                    {
                                        BusinessObject.Kuldemeny.IsSzallitmanyKezelet = BusinessObject.Kuldemeny.SzallitmanyEgyutesKezbesitese;
                                        OnPropertyChanged("IsSzallitmanyKezelt");
                                    }
                                }
                            }

                            _isValid = true;
                            _setCimadatLock = false;
                        }
                        catch (clsCimadatLockException)
                        {
                            _isValid = false;
                            DialogParameters d = new DialogParameters
                            {
                                Content = Lokalizacio.Instance.GetUIString("SZALLITMANY_LOCKOLT")
                            };

                            // The callback is empty; the alert is only shown.
                            App.Current.SharedDialogService.ShowWindow(d, DialogWindowType.Alert, o =>
                            {

                            });
                            // In PlusInverz mode the guard stays set after a lock exception, so
                            // later SetCimadat calls change nothing; in other modes it is cleared.
                            _setCimadatLock = BusinessObject.VarazsloMod == KuldemenyWizardMode.PlusInverz;

                        }

                    }
                    else
                    {
                        _isValid = false;
                        _setCimadatLock = false;
                    }

                    // Raised on every pass that got past the guard, because the number of shipment
                    // items can change when the partner or list changes.
                    OnPropertyChanged("IsSzallitmanyGridVisible");
                }
                else
                {
                    // A missing delivery mode makes the step invalid without touching the
                    // shipment.
                    _isValid = false;
                }
            }
        }
    }
}
