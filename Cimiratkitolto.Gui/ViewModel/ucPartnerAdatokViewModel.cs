/*
 * Drives a WPF partner-and-address entry control. The outer view model picks a Uzemmod, builds one
 * nested Partner and sets the visibility and enabled properties for that mode. The Partner owns
 * the selected shipping mode, the list of the partner's saved addresses for that mode, and a
 * Cimadat holding the address being edited. Data enters through SetPartnerEsCimadat or through
 * user selections, and each selection callback rebuilds the next list from the manager classes:
 * shipping mode, then address list, then Cimadat, then postcode, street and pickup-point lists.
 * Each edit raises CimadatChanged or PartnerChanged, and PartnerChangedEventArgs yields a
 * Logic.Partner only when validation passes. Saving goes through SavePartnerEsCimadat, which may
 * finish later in a confirm-dialog callback.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// Hosts one Partner view model in the Partner dependency property and re-raises its
    /// PartnerChanged events. Its visibility and enabled properties are set only in the
    /// constructor, from the Uzemmod given there; only Inverz later replaces Captions.
    /// </summary>
    public class ucPartnerAdatokViewModel : DependencyObject, System.ComponentModel.INotifyPropertyChanged
    {
        #region Partner enumok
        /// <summary>
        /// Screen modes. The constructor, the partner-code lookup, address selection and validation
        /// each switch on this value. A member not listed in a switch takes that switch's default
        /// branch, and in PartnerChangedEventArgs an unlisted mode never counts as valid.
        /// </summary>
        public enum Uzemmod
        {
            Altalanos,
            UjPartnerRogzites,
            UjCimRogzites,
            Modositas,
            Megtekintes,
            ImportPartnerModositas
        }
        #endregion Partner enumok

        #region Partner dependencyprop-ok
        /// <summary>
        /// Set once in the constructor. Partner keeps its own copy in its AktualisUzemmod field,
        /// and that copy is what the Partner callbacks read.
        /// </summary>
        public static DependencyProperty AktualisUzemmodProperty = DependencyProperty.Register("AktualisUzemmod", typeof(Uzemmod), typeof(ucPartnerAdatokViewModel));
        /// <summary>
        /// Visible only in Altalanos mode, where the user searches for a partner; every other
        /// handled mode sets it Hidden.
        /// </summary>
        public static DependencyProperty PartnerKeresesVisibilityProperty = DependencyProperty.Register("PartnerKeresesVisibility", typeof(Visibility), typeof(ucPartnerAdatokViewModel));
        /// <summary>
        /// The opposite of PartnerKeresesVisibility: Hidden in Altalanos and Visible in every other
        /// handled mode.
        /// </summary>
        public static DependencyProperty PartnerKodTextBoxVisibilityProperty = DependencyProperty.Register("PartnerKodTextBoxVisibility", typeof(Visibility), typeof(ucPartnerAdatokViewModel));
        /// <summary>
        /// Starts true and is set false only in the Megtekintes branch.
        /// </summary>
        public static DependencyProperty IsEnabledProperty = DependencyProperty.Register("IsEnabled", typeof(bool), typeof(ucPartnerAdatokViewModel));
        /// <summary>
        /// Set Visible in every handled mode except UjCimRogzites, where it keeps the property's
        /// default.
        /// </summary>
        public static DependencyProperty CimadatokVisibilityProperty = DependencyProperty.Register("CimadatokVisibility", typeof(Visibility), typeof(ucPartnerAdatokViewModel));
        /// <summary>
        /// Holds the nested Partner view model. Several public methods here read it through
        /// GetValue and return early when it is null.
        /// </summary>
        public static DependencyProperty PartnerProperty = DependencyProperty.Register("Partner", typeof(Partner), typeof(ucPartnerAdatokViewModel));
        /// <summary>
        /// Replaced by Inverz when the sender/recipient role flips. The Partner keeps the Captions
        /// instance it was built with and uses it for its shipping-mode names.
        /// </summary>
        public static DependencyProperty CaptionsProperty = DependencyProperty.Register("Captions", typeof(Captions), typeof(ucPartnerAdatokViewModel));
        #endregion Partner dependencyprop-ok

        /// <summary>
        /// Passed on to Partner, where it lowers the name length limit to 120 and lets an empty
        /// organisation name be filled on load; here it only decides the fax and organisation-name
        /// visibility.
        /// </summary>
        bool nemzetkoziFelado;
        /// <summary>
        /// Passed through to Partner. When true, SetPartnerEsCimadat copies Ugyfeladat1 from the
        /// loaded partner entity; when false, the current value is kept.
        /// </summary>
        bool Ugyfeladat1InicializalasAPartnerTorzsbol;
        /// <summary>
        /// Same rule as the Ugyfeladat1 flag, for Ugyfeladat2.
        /// </summary>
        bool Ugyfeladat2InicializalasAPartnerTorzsbol;

        /// <summary>
        /// Stores the flags, builds Captions for the role, then creates the Partner for the mode
        /// and sets the visibility properties. The Partner constructor loads the entities it
        /// receives, so the switch decides what gets loaded: UjPartnerRogzites gets none,
        /// UjCimRogzites only the partner, and Altalanos the address only when both entities are
        /// given.
        /// </summary>
        public ucPartnerAdatokViewModel(Partner.CimadatTipus CimadatTipusa, Uzemmod Uzemmod, PartnerEntity PartnerEntity, CimekEntity CimekEntity, bool Ugyfeladat1InicializalasAPartnerTorzsbol, bool Ugyfeladat2InicializalasAPartnerTorzsbol, bool KuldemenyRogzitesModositas, bool NemzetkoziFelado)
        {
            nemzetkoziFelado = NemzetkoziFelado;
            this.Ugyfeladat1InicializalasAPartnerTorzsbol = Ugyfeladat1InicializalasAPartnerTorzsbol;
            this.Ugyfeladat2InicializalasAPartnerTorzsbol = Ugyfeladat2InicializalasAPartnerTorzsbol;
            this.SetValue(IsEnabledProperty, true);
            // Caption is still null here, so CaptionVisibility always starts Collapsed.
            CaptionVisibility = String.IsNullOrEmpty(Caption) ? Visibility.Collapsed : Visibility.Visible;
            // The two visibilities are plain auto-properties set only here, so they stay fixed for
            // the life of the view model.
            if (NemzetkoziFelado)
            {
                FaxVisibility = Visibility.Visible;
                SzervezetNevVisibility = Visibility.Visible;
            }
            else
            {
                FaxVisibility = Visibility.Collapsed;
                SzervezetNevVisibility = Visibility.Collapsed;
            }
            // Captions must exist before the switch, because each Partner constructor receives
            // this same instance to name its shipping modes.
            this.SetValue(CaptionsProperty, new Captions(CimadatTipusa));
            this.SetValue(AktualisUzemmodProperty, Uzemmod);

            // Read back from the dependency property, so the Partner and this view model share one
            // Captions object until Inverz replaces this one.
            Captions captions = (Captions)GetValue(CaptionsProperty);
            Partner partnerVM;
            switch (Uzemmod)
            {
                // Read-only view: both entities are loaded, the code box is shown without the
                // search box, and IsEnabled turns false.
                case Uzemmod.Megtekintes:
                    partnerVM = new Partner(CimadatTipusa, captions, Uzemmod, PartnerEntity, CimekEntity, this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol, nemzetkoziFelado);
                    this.SetValue(PartnerKeresesVisibilityProperty, Visibility.Hidden);
                    this.SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Visible);
                    this.SetValue(CimadatokVisibilityProperty, Visibility.Visible);
                    this.SetValue(IsEnabledProperty, false);
                    break;
                // Import editing loads both entities; Partner keeps the address as ImportCimadat
                // together with the partner's import row number.
                case Uzemmod.ImportPartnerModositas:
                    partnerVM = new Partner(CimadatTipusa, captions, Uzemmod, PartnerEntity, CimekEntity, this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol, nemzetkoziFelado);
                    this.SetValue(PartnerKeresesVisibilityProperty, Visibility.Hidden);
                    this.SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Visible);
                    this.SetValue(CimadatokVisibilityProperty, Visibility.Visible);
                    break;
                // General entry shows the search box. The address is passed on only when both
                // entities are present; otherwise Partner gets null for it and SetPartnerEsCimadat
                // may pick one of the partner's own saved addresses.
                case Uzemmod.Altalanos:
                    if (PartnerEntity != null && CimekEntity != null)
                    {
                        partnerVM = new Partner(CimadatTipusa, captions, Uzemmod, PartnerEntity, CimekEntity, this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol, nemzetkoziFelado);
                        this.SetValue(PartnerKeresesVisibilityProperty, Visibility.Visible);
                        this.SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Hidden);
                        this.SetValue(CimadatokVisibilityProperty, Visibility.Visible);
                        // When a recorded shipment is being edited, Ugyfeladat1/2 are copied from
                        // the entity even if the Ugyfeladat flags kept SetPartnerEsCimadat from
                        // copying them. The address note is copied only when a Cimadat was
                        // actually built.
                        if (KuldemenyRogzitesModositas)
                        {
                            partnerVM.Ugyfeladat1 = PartnerEntity.Ugyfeladat1;
                            partnerVM.Ugyfeladat2 = PartnerEntity.Ugyfeladat2;
                        }
                        if (KuldemenyRogzitesModositas && partnerVM.Cimadat != null)
                        {
                            partnerVM.Cimadat.Megjegyzes = CimekEntity.Megjegyzes;
                        }
                    }
                    else
                    {
                        // Without an address the Partner receives only the partner entity, which
                        // may itself be null; a null partner leaves the form empty apart from the
                        // default shipping mode.
                        partnerVM = new Partner(CimadatTipusa, captions, Uzemmod, PartnerEntity, null, this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol, nemzetkoziFelado);
                        this.SetValue(PartnerKeresesVisibilityProperty, Visibility.Visible);
                        this.SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Hidden);
                        this.SetValue(CimadatokVisibilityProperty, Visibility.Visible);
                    }
                    break;
                // A new partner always starts empty, whatever entities the caller passed.
                case Uzemmod.UjPartnerRogzites:
                    partnerVM = new Partner(CimadatTipusa, captions, Uzemmod, null, null, this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol, nemzetkoziFelado);
                    this.SetValue(PartnerKeresesVisibilityProperty, Visibility.Hidden);
                    this.SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Visible);
                    this.SetValue(CimadatokVisibilityProperty, Visibility.Visible);
                    break;
                // New address for an existing partner: the partner data is loaded without an
                // address, and CimadatokVisibility is left untouched.
                case Uzemmod.UjCimRogzites:
                    partnerVM = new Partner(CimadatTipusa, captions, Uzemmod, PartnerEntity, null, this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol, nemzetkoziFelado);
                    this.SetValue(PartnerKeresesVisibilityProperty, Visibility.Hidden);
                    this.SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Visible);
                    break;
                // Editing loads both entities with the search box hidden and the code box shown.
                case Uzemmod.Modositas:
                    partnerVM = new Partner(CimadatTipusa, captions, Uzemmod, PartnerEntity, CimekEntity, this.Ugyfeladat1InicializalasAPartnerTorzsbol, this.Ugyfeladat2InicializalasAPartnerTorzsbol, nemzetkoziFelado);
                    this.SetValue(PartnerKeresesVisibilityProperty, Visibility.Hidden);
                    this.SetValue(PartnerKodTextBoxVisibilityProperty, Visibility.Visible);
                    this.SetValue(CimadatokVisibilityProperty, Visibility.Visible);
                    break;
                // Reached only with a value outside the declared enum members.
                default:
                    partnerVM = null;
                    break;
            }

            // Stored before IsPartnerkodBlocked is touched, because that property reads the
            // Partner back from this dependency property.
            this.SetValue(PartnerProperty, partnerVM);
            // Dereferences the Partner without a null check, so the constructor throws when no
            // Partner was created for the mode.
            IsPartnerkodBlocked = false;
            if (partnerVM != null)
            {
                // OnPartnerChanged only re-raises the nested event, passing the same source and
                // arguments through.
                partnerVM.PartnerChanged += OnPartnerChanged;
                // Raised once by hand so listeners get the initial validated state; the Partner's
                // own constructor fires before this handler exists.
                OnPartnerChanged(partnerVM, new PartnerChangedEventArgs(partnerVM));
            }
        }

        #region Partner property-k
        /// <summary>
        /// Requires a Partner. It forwards to the Partner's plain flag of the same name, which the
        /// Partner's code callback also resets to false after each code change in an edit mode.
        /// </summary>
        public bool IsPartnerkodBlocked
        {
            get
            {
                return (GetValue(PartnerProperty) as Partner).IsPartnerkodBlocked;
            }
            set
            {
                (GetValue(PartnerProperty) as Partner).IsPartnerkodBlocked = value;
            }
        }
        #endregion Partner property-k

        /// <summary>
        /// Typed read of the Partner dependency property for callers outside this class.
        /// </summary>
        public Partner PartnerVM
        {
            get
            {
                return GetValue(PartnerProperty) as Partner;
            }
        }

        /// <summary>
        /// Plain settable text. CaptionVisibility is computed from it only in the constructor, so
        /// setting Caption later does not change the visibility.
        /// </summary>
        public string Caption { get; set; }
        public Visibility CaptionVisibility { get; set; }
        public Visibility FaxVisibility { get; set; }
        public Visibility SzervezetNevVisibility { get; set; }

        /// <summary>
        /// Write-only switch between the sender (true) and recipient (false) roles; it updates both
        /// the Partner's CimadatTipus and this view model's Captions.
        /// </summary>
        public bool Inverz
        {
            set
            {
                // Switching sender/recipient runs OnCimadatTipusPropertyChanged, which rebuilds
                // the allowed modes (a sender keeps only home and pallet), then listeners are
                // notified.
                if (GetValue(PartnerProperty) == null) return;
                if (value)
                {
                    (GetValue(PartnerProperty) as Partner).SetValue(Partner.CimadatTipusProperty, Partner.CimadatTipus.Felado);
                    this.SetValue(CaptionsProperty, new Captions(Partner.CimadatTipus.Felado));
                }
                else
                {
                    (GetValue(PartnerProperty) as Partner).SetValue(Partner.CimadatTipusProperty, Partner.CimadatTipus.Cimzett);
                    this.SetValue(CaptionsProperty, new Captions(Partner.CimadatTipus.Cimzett));
                }

                (GetValue(PartnerProperty) as Partner).RaiseEvent_PartnerChanged();
            }
        }

        /// <summary>
        /// Fixed at Collapsed, so anything bound to it stays hidden.
        /// </summary>
        public Visibility DebugControlVisibility
        {
            get
            {
                return Visibility.Collapsed;
            }
        }

        #region INotifyPropertyChanged Members
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Copies the delegate into a local before the null test, so an unsubscribe between the
        /// test and the call cannot leave a null delegate to invoke.
        /// </summary>
        protected void OnPropertyChanged(string name)
        {
            System.ComponentModel.PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new System.ComponentModel.PropertyChangedEventArgs(name));
            }
        }
        #endregion INotifyPropertyChanged Members

        #region Partner property-k
        /// <summary>
        /// Lets the host ask for a fresh PartnerChanged. It goes through Partner, so it is
        /// suppressed while SetPartnerEsCimadat is running.
        /// </summary>
        public void RaiseEvent_PartnerChanged()
        {
            if (GetValue(PartnerProperty) != null)
                (GetValue(PartnerProperty) as Partner).RaiseEvent_PartnerChanged();
        }
        #endregion Partner property-k

        #region Partner public methodok
        /// <summary>
        /// Narrows the Partner's selectable shipping modes to the allowed set and tries to keep the
        /// current selection. Example: with all five modes listed, Raklapos selected and allowed
        /// {PostanMarado, CsomagAutomata}, Raklapos is not allowed, so valasztott becomes
        /// PostanMarado. The list shrinks to PostanMarado and CsomagAutomata, and PostanMarado
        /// stays selected.
        /// </summary>
        public void SzukitValaszthatoSzallitasiModok(IEnumerable<Partner.SzallitasiModok> engedelyezettSzallitasiModok)
        {
            Partner partnerVM = (Partner)GetValue(PartnerProperty);
            if (partnerVM == null)
                return;

            // An empty allow-list leaves the modes unchanged instead of removing all of them.
            if (!engedelyezettSzallitasiModok.Any())
                return;

            // Starts from the current selection, or from the first allowed mode when nothing is
            // selected.
            Partner.SzallitasiModok valasztott = partnerVM.KivalasztottSzallitasiMod != null ? partnerVM.KivalasztottSzallitasiMod.SzallMod : engedelyezettSzallitasiModok.First();
            // A current selection outside the allowed set is replaced by the first allowed mode,
            // in the caller's order.
            if (!engedelyezettSzallitasiModok.Contains(valasztott))
                valasztott = engedelyezettSzallitasiModok.First();

            // Filled in the loop with the surviving list entry whose mode equals valasztott.
            SzallitasiMod valasztottSzallitasiMod = null;

            // Checked only after valasztott has been computed; with no list there is nothing to
            // narrow, and the selection is left as it was.
            if (partnerVM.ValaszthatoSzallitasiModok == null)
                return;

            // Iterates backwards so RemoveAt does not shift items that have not been checked yet.
            for (int i = partnerVM.ValaszthatoSzallitasiModok.Count - 1; i >= 0; i--)
            {
                if (!engedelyezettSzallitasiModok.Contains(partnerVM.ValaszthatoSzallitasiModok[i].SzallMod))
                {
                    partnerVM.ValaszthatoSzallitasiModok.RemoveAt(i);
                }
                else if (valasztott == partnerVM.ValaszthatoSzallitasiModok[i].SzallMod)
                {
                    // Keeps the matching instance from the list, so the selection refers to an
                    // item that is actually in the list rather than a new SzallitasiMod.
                    valasztottSzallitasiMod = partnerVM.ValaszthatoSzallitasiModok[i];
                }
            }
            // Assigns a new list instance with the remaining modes, so WPF sees a change and
            // notifies.
            partnerVM.ValaszthatoSzallitasiModok = new List<SzallitasiMod>(partnerVM.ValaszthatoSzallitasiModok);
            // Null when the chosen allowed mode was not among the partner's modes.
            partnerVM.KivalasztottSzallitasiMod = valasztottSzallitasiMod;
        }
        /// <summary>
        /// Accepts delivery codes such as "HA" or "PM". SzallModFromString removes duplicates and
        /// throws on an unknown code before anything is narrowed.
        /// </summary>
        public void SzukitValaszthatoSzallitasiModok(IEnumerable<string> engedelyezettSzallitasiModok)
        {
            var e = SzallitasiMod.SzallModFromString(engedelyezettSzallitasiModok);
            this.SzukitValaszthatoSzallitasiModok(e.AsEnumerable());
        }
        /// <summary>
        /// Params form, e.g. SzukitValaszthatoSzallitasiModok(Hazhozkezbesites, Raklapos). The
        /// array is turned into a list and handed to the IEnumerable overload.
        /// </summary>
        public void SzukitValaszthatoSzallitasiModok(params Partner.SzallitasiModok[] engedelyezettSzallitasiModok)
        {
            this.SzukitValaszthatoSzallitasiModok(((Partner.SzallitasiModok[])engedelyezettSzallitasiModok).ToList());
        }
        public void Reset()
        {
        }
        #endregion Partner public methodok

        #region Region Partner public eventek
        public delegate void PartnerChangedEventHandler(Object source, PartnerChangedEventArgs e);
        public event PartnerChangedEventHandler PartnerChanged;
        /// <summary>
        /// Re-raises the Partner's event unchanged. Listeners see the Partner as the source, and a
        /// PartnerChangedEventArgs whose Partner is null while the input is invalid.
        /// </summary>
        private void OnPartnerChanged(Object source, PartnerChangedEventArgs e)
        {
            if (PartnerChanged != null)
            {
                PartnerChanged(source, e);
            }
        }
        #endregion Region Partner public eventek

        #region Region Partner public methodok
        /// <summary>
        /// Copies the Partner and its address into new entities, then saves them through
        /// PartnerAdatokManager, asking the user first when the manager flags changes. Requires a
        /// Partner that has a Cimadat. The Ugyfeladat and note flags are passed unchanged to the
        /// manager calls. The returned entity carries the Ids known when this method returns.
        /// </summary>
        public PartnerEntity SavePartnerEsCimadat(bool Ugyfeladat1Update, bool Ugyfeladat2Update, bool CimadatMegjegyzesUpdate)
        {
            Partner partnerVM = (Partner)GetValue(PartnerProperty);

            // A snapshot of the form at call time; later edits in the form do not change these
            // entities.
            PartnerEntity savePartner = new PartnerEntity
            {
                Email = partnerVM.Email,
                Id = partnerVM.PartnerId,
                Nev = partnerVM.PartnerNev,
                PartnerKod = partnerVM.PartnerKod,
                Telefonszam = partnerVM.Telefonszam,
                Fax = partnerVM.Fax,
                SzervezetNev = partnerVM.SzervezetNev,
                Ugyfeladat1 = partnerVM.Ugyfeladat1,
                Ugyfeladat2 = partnerVM.Ugyfeladat2,
            };
            // Id and the pickup-point name are read with GetValue directly. Id stays 0 for a
            // Cimadat that was built without an entity.
            CimekEntity saveCimadat = new CimekEntity
            {
                Hazszam = partnerVM.Cimadat.Hazszam,
                Id = (long)partnerVM.Cimadat.GetValue(Cimadat.IdProperty),
                Irsz = partnerVM.Cimadat.Iranyitoszam,
                Jelleg = partnerVM.Cimadat.KozteruletJelleg,
                KezbesitesiMod = partnerVM.Cimadat.KezbesitesiMod,
                KozteruletNev = partnerVM.Cimadat.KozteruletNev,
                Megnevezes = (string)partnerVM.Cimadat.GetValue(Cimadat.TelvoTiaProperty),
                PartnerId = partnerVM.PartnerId,
                Telepules = partnerVM.Cimadat.Telepules,
                Megjegyzes = partnerVM.Cimadat.Megjegyzes
            };

            var beallitasokManager = new BeallitasokManager();
            // When the register is not maintained, nothing is written to the database; the entity
            // and its address are only returned to the caller.
            if (!beallitasokManager.GetAlapbeallitasok().PartnertorzsEpites)
            {
                // This is the only branch in this method that attaches the address to the returned
                // partner; the saving path below returns it without Cimek.
                savePartner.Cimek = new List<CimekEntity>();
                savePartner.Cimek.Add(saveCimadat);
                return savePartner;
            }
            var pManager = new PartnerAdatokManager(false);
            Boolean OnlyPartnerModified = false;
            Boolean OnlyCimadatModified = false;
            bool CsakCimadatMegjegyzesModositottak = false;
            // The out flags set here choose the dialog below: partner and address both flagged,
            // address only (or only the note changed), or partner only.
            pManager.ModositottPartnerVagyCimadat(savePartner, saveCimadat, out OnlyPartnerModified, out OnlyCimadatModified, Ugyfeladat1Update, Ugyfeladat2Update, CimadatMegjegyzesUpdate, out CsakCimadatMegjegyzesModositottak);
            // With neither flag set, the data is saved directly and no dialog is shown.
            if (OnlyPartnerModified || OnlyCimadatModified)
            {
                DialogParameters parameters;
                // Depending on what changed, the user is asked whether to overwrite; answering
                // "no" saves the data as new only when CimadatMentesAnswerProcess_SaveAsNew is
                // true.
                if(OnlyPartnerModified && OnlyCimadatModified)
                {
                    // Partner and address both flagged: a "no" answer still saves the data, as
                    // new.
                    parameters = new DialogParameters()
                    {
                        Content = Lokalizacio.Instance.GetUIString("CimadatokModosultakUjkent"),
                        OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
                        CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM")
                    };
                    CimadatMentesAnswerProcess_SaveAsNew = true;
                }
                else if (CsakCimadatMegjegyzesModositottak || (!OnlyPartnerModified && OnlyCimadatModified))
                {
                    // Address only, or only its note: the yes/no outcome is the same as above,
                    // with a different message.
                    parameters = new DialogParameters()
                    {
                        Content = Lokalizacio.Instance.GetUIString("CimadatokModosultakUjkentVagyModositottkent"),
                        OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
                        CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM")
                    };
                    CimadatMentesAnswerProcess_SaveAsNew = true;
                }
                else
                {
                    // Partner only: a "no" answer saves nothing.
                    parameters = new DialogParameters()
                    {
                        Content = Lokalizacio.Instance.GetUIString("CimadatokModosultakMentes"),
                        OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
                        CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM")
                    };
                    CimadatMentesAnswerProcess_SaveAsNew = false;
                }
                // The values are stored in fields because the dialog result comes later through
                // the callback; a second save before it answers overwrites them.
                CimadatMentesAnswerProcess_PartnerEntity = savePartner;
                CimadatMentesAnswerProcess_CimekEntity = saveCimadat;
                CimadatMentesAnswerProcess_Ugyfeladat1Update = Ugyfeladat1Update;
                CimadatMentesAnswerProcess_Ugyfeladat2Update = Ugyfeladat2Update;
                CimadatMentesAnswerProcess_CimadatMegjegyzesUpdate = CimadatMegjegyzesUpdate;
                App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Confirm, CimadatMentesAnswerProcess);
            }
            else
            {
                pManager.SavePartnerEsCimadat(savePartner, saveCimadat, false, Ugyfeladat1Update, Ugyfeladat2Update, CimadatMegjegyzesUpdate);
            }

            // Runs without waiting for the dialog, so the Ids copied back are those known at this
            // point; CimadatMentesAnswerProcess copies them back again after its save.
            if (partnerVM.PartnerId == 0 || partnerVM.PartnerId != savePartner.Id)
                partnerVM.PartnerId = savePartner.Id;
            if (partnerVM.Cimadat != null && (partnerVM.Cimadat.Id == 0 || partnerVM.Cimadat.Id != saveCimadat.Id))
                partnerVM.Cimadat.Id = saveCimadat.Id;

            return savePartner;
        }

        /// <summary>
        /// Hand-off state between SavePartnerEsCimadat and the dialog callback. It is written just
        /// before the dialog opens and read only by CimadatMentesAnswerProcess.
        /// </summary>
        bool CimadatMentesAnswerProcess_CimadatMegjegyzesUpdate;
        CimekEntity CimadatMentesAnswerProcess_CimekEntity;
        PartnerEntity CimadatMentesAnswerProcess_PartnerEntity;
        /// <summary>
        /// Set by each dialog branch; true when a "no" answer should still insert the data as new.
        /// </summary>
        bool CimadatMentesAnswerProcess_SaveAsNew;
        bool CimadatMentesAnswerProcess_Ugyfeladat1Update;
        bool CimadatMentesAnswerProcess_Ugyfeladat2Update;
        /// <summary>
        /// Confirm-dialog callback. It saves the entities stored at dialog time, not the current
        /// form, so edits made while the dialog was open are not saved by it.
        /// </summary>
        public void CimadatMentesAnswerProcess(WindowClosedEventArgs result)
        {
            var pManager = new PartnerAdatokManager(false);
            // "Yes" updates the existing records; "No" inserts a new copy when allowed, and
            // otherwise nothing is saved.
            if (result.DialogResult is Boolean && (Boolean)result.DialogResult == true)
            {
                pManager.UpdatePartnerEsCimadat(CimadatMentesAnswerProcess_PartnerEntity, CimadatMentesAnswerProcess_CimekEntity, CimadatMentesAnswerProcess_Ugyfeladat1Update, CimadatMentesAnswerProcess_Ugyfeladat2Update);
            }
            else if (CimadatMentesAnswerProcess_SaveAsNew)
            {
                pManager.SavePartnerEsCimadat(CimadatMentesAnswerProcess_PartnerEntity, CimadatMentesAnswerProcess_CimekEntity, false, CimadatMentesAnswerProcess_Ugyfeladat1Update, CimadatMentesAnswerProcess_Ugyfeladat2Update, CimadatMentesAnswerProcess_CimadatMegjegyzesUpdate);
            }
            // The Ids are copied back even when nothing was saved, so the Partner then shows the
            // Ids the entities had when the dialog opened.
            Partner partnerVM = GetValue(PartnerProperty) as Partner;
            if (partnerVM != null)
            {
                partnerVM.PartnerId = CimadatMentesAnswerProcess_PartnerEntity.Id;
                if (partnerVM.Cimadat != null)
                    partnerVM.Cimadat.Id = CimadatMentesAnswerProcess_CimekEntity.Id;
            }
        }

        /// <summary>
        /// Forwards focus loss of the search box; Partner may then take the typed text as the
        /// partner name when the search found nothing.
        /// </summary>
        public void PartnerKeresesLostFocus()
        {
            if (GetValue(PartnerProperty) == null) return;
            (GetValue(PartnerProperty) as Partner).PartnerKeresesLostFocus();
        }

        /// <summary>
        /// Tries to split the free-text street field into name, type and house number. Returns
        /// false when there is no Partner, no address, or the split came back incomplete.
        /// </summary>
        public bool KozteruletNevDarabolas()
        {
            if (GetValue(PartnerProperty) == null) return false;
            Partner partnerVM = (Partner)GetValue(PartnerProperty);
            if (partnerVM.Cimadat == null)
                return false;

            return partnerVM.Cimadat.KozelebbiCimDarabolas();
        }

        /// <summary>
        /// Builds a PartnerChangedEventArgs only to reuse its conversion: the result is a
        /// Logic.Partner when the current input validates and null otherwise. Building it runs the
        /// validators, which also refreshes field errors.
        /// </summary>
        public Logic.Partner GetPartner()
        {
            var cimChangedEventArgs = new PartnerChangedEventArgs((Partner)GetValue(PartnerProperty));
            return cimChangedEventArgs.Partner;
        }
        #endregion Region Partner public methodok

        #region Partner ViewModel osztalyok
        /// <summary>
        /// Address view model behind the address fields. It holds the entered values and the lookup
        /// lists that feed the dropdowns (postcodes, streets, street types, pickup points),
        /// rebuilds those lists from CimAdatokManager when a search text or selection changes, and
        /// raises CimadatChanged for the owning Partner. IDataErrorInfo reports per-field messages
        /// from PartnerEllenorzes.
        /// </summary>
        public class Cimadat : DependencyObject, System.ComponentModel.IDataErrorInfo
        {
            #region Deprop-ok
            #region Cimadat dependencyprop-ok
            /// <summary>
            /// Checked only by the postcode, pickup-place, pickup-point and street-search-text
            /// callbacks; the other callbacks ignore it.
            /// </summary>
            static bool SuspendAutomatisms;
            /// <summary>
            /// Re-entry guards set by the SetKivalasztottIranyitoszam overloads that start from a
            /// street or a pickup point. While one is set, a postcode change does not rebuild that
            /// overload's own list.
            /// </summary>
            bool IranyitoszamEsTelepulesKivalasztasKozteruletAlapjanFolyamatban;
            bool IranyitoszamEsTelepulesKivalasztasTelvoTiaAlapjanFolyamatban;
            /// <summary>
            /// Shared instance from GetInstance; every lookup list in this class is built through
            /// it.
            /// </summary>
            private readonly CimAdatokManager cimadatManager = CimAdatokManager.GetInstance();

            /// <summary>
            /// Stays 0 when the Cimadat was built without an entity.
            /// </summary>
            public static DependencyProperty IdProperty = DependencyProperty.Register("Id", typeof(long), typeof(Cimadat));
            /// <summary>
            /// Iranyitoszam and Telepules hold the committed values. Their callbacks are empty, so
            /// changes to them raise nothing on their own; the KivalasztottIranyitoszam callback
            /// reports them instead.
            /// </summary>
            public static DependencyProperty IranyitoszamProperty = DependencyProperty.Register("Iranyitoszam", typeof(string), typeof(Cimadat), new PropertyMetadata(OnIranyitoszamPropertyChanged));
            public static DependencyProperty TelepulesProperty = DependencyProperty.Register("Telepules", typeof(string), typeof(Cimadat), new PropertyMetadata(OnTelepulesPropertyChanged));
            /// <summary>
            /// Street name, type, house number and note raise CimadatChanged on every change, so
            /// the Partner revalidates while the user types.
            /// </summary>
            public static DependencyProperty KozteruletNevProperty = DependencyProperty.Register("KozteruletNev", typeof(string), typeof(Cimadat), new PropertyMetadata(OnKozteruletNevPropertyChanged));
            public static DependencyProperty KozteruletJellegProperty = DependencyProperty.Register("KozteruletJelleg", typeof(string), typeof(Cimadat), new PropertyMetadata(OnKozteruletJellegPropertyChanged));
            public static DependencyProperty HazszamProperty = DependencyProperty.Register("Hazszam", typeof(string), typeof(Cimadat), new PropertyMetadata(OnHazszamPropertyChanged));
            public static DependencyProperty MegjegyzesProperty = DependencyProperty.Register("Megjegyzes", typeof(string), typeof(Cimadat), new PropertyMetadata(OnMegjegyzesPropertyChanged));
            /// <summary>
            /// Name of the selected pickup point. Its callback is empty; the selection callbacks
            /// that write it raise CimadatChanged themselves.
            /// </summary>
            public static DependencyProperty TelvoTiaProperty = DependencyProperty.Register("TelvoTia", typeof(string), typeof(Cimadat), new PropertyMetadata(OnTelvoTiaPropertyChanged));
            public static DependencyProperty PartnerIdProperty = DependencyProperty.Register("PartnerId", typeof(long), typeof(Cimadat));
            /// <summary>
            /// Delivery code of the address. It has no callback; the lookup methods read it to
            /// choose the address type, and the house-number check uses it too.
            /// </summary>
            public static DependencyProperty KezbesitesiModProperty = DependencyProperty.Register("KezbesitesiMod", typeof(string), typeof(Cimadat));

            /// <summary>
            /// Postcode/settlement candidates from the last postcode search.
            /// SetValaszthatoIranyitoszamok always replaces this list and never edits it in place.
            /// </summary>
            public static DependencyProperty ValaszthatoIranyitoszamokProperty = DependencyProperty.Register("ValaszthatoIranyitoszamok", typeof(List<Telepules>), typeof(Cimadat), new PropertyMetadata(OnValaszthatoIranyitoszamokPropertyChanged));
            /// <summary>
            /// Pickup places for the delivery code, not filtered by postcode or settlement.
            /// </summary>
            public static DependencyProperty ValaszthatoKezbesitoHelyekProperty = DependencyProperty.Register("ValaszthatoKezbesitoHelyek", typeof(List<ValaszthatoTelvoTia>), typeof(Cimadat), new PropertyMetadata(OnValaszthatoKezbesitoHelyekPropertyChanged));
            /// <summary>
            /// The chosen postcode/settlement. Its callback copies the values into Iranyitoszam and
            /// Telepules and refreshes the lists that depend on them.
            /// </summary>
            public static DependencyProperty KivalasztottIranyitoszamProperty = DependencyProperty.Register("KivalasztottIranyitoszam", typeof(Telepules), typeof(Cimadat), new PropertyMetadata(OnKivalasztottIranyitoszamPropertyChanged));
            /// <summary>
            /// Pickup place picked from the unfiltered list. Its callback moves the postcode to the
            /// place's location and selects the matching entry of ValaszthatoTelvoTiaok.
            /// </summary>
            public static DependencyProperty KivalasztottKezbesitoHelyProperty = DependencyProperty.Register("KivalasztottKezbesitoHely", typeof(ValaszthatoTelvoTia), typeof(Cimadat), new PropertyMetadata(OnKivalasztottKezbesitoHelyPropertyChanged));
            /// <summary>
            /// Pickup point selected from the location-filtered list; its callback writes TelvoTia
            /// and the postcode selection.
            /// </summary>
            public static DependencyProperty KivalasztottTelvoTiaProperty = DependencyProperty.Register("KivalasztottTelvoTia", typeof(ValaszthatoTelvoTia), typeof(Cimadat), new PropertyMetadata(OnKivalasztottTelvoTiaPropertyChanged));

            /// <summary>
            /// Street candidates built by SetValaszthatoKozteruletNevek.
            /// </summary>
            public static DependencyProperty ValaszthatoKozteruletekProperty = DependencyProperty.Register("ValaszthatoKozteruletek", typeof(List<ValaszthatoKozterulet>), typeof(Cimadat), new PropertyMetadata(OnValaszthatoKozteruletekPropertyChanged));
            public static DependencyProperty ValaszthatoKozteruletJellegekProperty = DependencyProperty.Register("ValaszthatoKozteruletJellegek", typeof(List<string>), typeof(Cimadat), new PropertyMetadata(OnValaszthatoKozteruletJellegekPropertyChanged));
            public static DependencyProperty ValaszthatoTelvoTiaokProperty = DependencyProperty.Register("ValaszthatoTelvoTiaok", typeof(List<ValaszthatoTelvoTia>), typeof(Cimadat), new PropertyMetadata(OnValaszthatoTelvoTiaokPropertyChanged));
            /// <summary>
            /// Selected street; its callback fills the postcode, name and type from it.
            /// </summary>
            public static DependencyProperty KivalasztottKozteruletProperty = DependencyProperty.Register("KivalasztottKozterulet", typeof(ValaszthatoKozterulet), typeof(Cimadat), new PropertyMetadata(OnKivalasztottKozteruletPropertyChanged));

            /// <summary>
            /// Search text of the pickup-place box; its callback is empty.
            /// </summary>
            public static DependencyProperty KezbesitoHelySearchTextProperty = DependencyProperty.Register("KezbesitoHelySearchText", typeof(string), typeof(Cimadat), new PropertyMetadata(OnKezbesitoHelySearchTextPropertyChanged));
            /// <summary>
            /// Typed postcode/settlement text; every change reruns the postcode search.
            /// </summary>
            public static DependencyProperty IranyitoszamSearchTextProperty = DependencyProperty.Register("IranyitoszamSearchText", typeof(string), typeof(Cimadat), new PropertyMetadata(OnIranyitoszamSearchTextPropertyChanged));
            /// <summary>
            /// Typed street text. Outside construction, each change becomes KozteruletNev and
            /// reruns the street search.
            /// </summary>
            public static DependencyProperty KozteruletNevSearchTextProperty = DependencyProperty.Register("KozteruletNevSearchText", typeof(string), typeof(Cimadat), new PropertyMetadata(OnKozteruletNevSearchTextPropertyChanged));
            #endregion Cimadat dependencyprop-ok

            #region Cimadat public deleg-k, event-ek
            public delegate void CimadatChangedEventHandler(Object source, CimadatChangedEventArgs e);
            public event CimadatChangedEventHandler CimadatChanged;
            /// <summary>
            /// Each raise builds a CimadatChangedEventArgs, which runs ErvenyesCimadat, so every
            /// notification validates the whole address. The Partner's handler then raises
            /// PartnerChanged, which validates the partner as well.
            /// </summary>
            public void RaiseEvent_CimadatChanged()
            {
                if (CimadatChanged != null)
                {
                    CimadatChanged(this, new CimadatChangedEventArgs(this));
                }
            }
            #endregion Cimadat public deleg-k, event-ek
            #endregion Deprop-ok

            /// <summary>
            /// Builds the address view model from an optional entity and a delivery code. The order
            /// matters: street types first, then the values, then the postcode list (searched with
            /// the stored postcode as text) and its selection, then the pickup lists, and last the
            /// street list, which needs the committed postcode and settlement.
            /// </summary>
            public Cimadat(CimekEntity CimekEntity, string KezbesitesModja)
            {
                // SuspendAutomatisms is static, so while any Cimadat is being built the selection
                // callbacks of every instance skip their cascading updates.
                SuspendAutomatisms = true;
                // The delivery code goes in first, because the postcode search and the pickup
                // lookups below filter by it.
                this.SetValue(KezbesitesiModProperty, KezbesitesModja);
                SetValaszthatoKozteruletJellegek();

                // Without an entity every text field starts as an empty string and Id and
                // PartnerId stay 0. With an entity, the search boxes start from the stored
                // postcode and street name.
                if (CimekEntity == null)
                {
                    this.SetValue(IranyitoszamProperty, "");
                    this.SetValue(IranyitoszamSearchTextProperty, "");
                    this.SetValue(TelepulesProperty, "");
                    this.SetValue(KozteruletNevProperty, "");
                    // Stores "" through SetValue directly, so the KozteruletJelleg setter, which
                    // would turn it into null, is bypassed.
                    this.SetValue(KozteruletJellegProperty, "");
                    this.SetValue(HazszamProperty, "");
                    this.SetValue(MegjegyzesProperty, "");
                    this.SetValue(TelvoTiaProperty, "");
                }
                else
                {
                    this.SetValue(IdProperty, CimekEntity.Id);
                    this.SetValue(IranyitoszamProperty, CimekEntity.Irsz);
                    // Setting the search text fires its callback, which already runs one postcode
                    // search; the explicit call below searches again.
                    this.SetValue(IranyitoszamSearchTextProperty, CimekEntity.Irsz);
                    this.SetValue(TelepulesProperty, CimekEntity.Telepules);
                    this.SetValue(KozteruletNevProperty, CimekEntity.KozteruletNev);
                    this.SetValue(KozteruletNevSearchTextProperty, CimekEntity.KozteruletNev);
                    this.SetValue(KozteruletJellegProperty, CimekEntity.Jelleg);
                    this.SetValue(HazszamProperty, CimekEntity.Hazszam);
                    this.SetValue(TelvoTiaProperty, CimekEntity.Megnevezes);
                    this.SetValue(PartnerIdProperty, CimekEntity.PartnerId);
                    this.SetValue(MegjegyzesProperty, CimekEntity.Megjegyzes);
                }

                // Searches with the postcode text set above; an empty text yields an empty list.
                this.SetValaszthatoIranyitoszamok();
                // Selects the candidate whose postcode and settlement both match exactly. When
                // either stored value is empty the selection is cleared instead.
                this.SetKivalasztottIranyitoszam(this.Iranyitoszam, this.Telepules);
                // The filtered pickup list uses the committed postcode and settlement set above,
                // not the selection.
                this.SetValaszthatoTelvoTiaok();
                this.SetValaszthatoKezbesitoHelyek();

                // This is the same instance SetValaszthatoTelvoTiaok already selected with
                // SetValue, so assigning it again fires no change callback.
                if (this.ValaszthatoTelvoTiaok != null && this.ValaszthatoTelvoTiaok.Count == 1)
                {
                    this.KivalasztottTelvoTia = this.ValaszthatoTelvoTiaok[0];
                }
                // For pickup modes the stored point is reselected by name, settlement and
                // postcode; FirstOrDefault leaves it null when the point is no longer listed.
                if (CimekEntity != null && CimekEntity.KezbesitesiMod != null && "CS,PP,PM".Contains(CimekEntity.KezbesitesiMod))
                {
                    this.KivalasztottTelvoTia = this.ValaszthatoTelvoTiaok.FirstOrDefault(x => x.Megnevezes.Equals(CimekEntity.Megnevezes) && x.Telepules.Equals(CimekEntity.Telepules) && x.Iranyitoszam.Equals(CimekEntity.Irsz));
                }

                // The street search runs last, with the committed postcode and settlement and the
                // stored street name already in the search text.
                this.SetValaszthatoKozteruletNevek();

                // When the stored postcode/settlement pair is not in the lookup, the search box
                // still shows the stored values ("1234-Town", or just one part) so the user can
                // correct them.
                if (this.KivalasztottIranyitoszam == null && CimekEntity != null)
                {
                    if (!String.IsNullOrEmpty(CimekEntity.Telepules) && !String.IsNullOrEmpty(CimekEntity.Irsz))
                        this.IranyitoszamSearchText = String.Format("{0}-{1}", CimekEntity.Irsz, CimekEntity.Telepules);
                    else if (String.IsNullOrEmpty(CimekEntity.Telepules) && !String.IsNullOrEmpty(CimekEntity.Irsz))
                        this.IranyitoszamSearchText = CimekEntity.Irsz;
                    else if (!String.IsNullOrEmpty(CimekEntity.Telepules) && String.IsNullOrEmpty(CimekEntity.Irsz))
                        this.IranyitoszamSearchText = CimekEntity.Telepules;
                }
                // Cascades resume only after every list and selection is in place.
                SuspendAutomatisms = false;
            }

            #region Cimadat propertyval kapcsolatos
            /// <summary>
            /// Empty: changes to postcode and settlement are reported through the
            /// KivalasztottIranyitoszam callback instead.
            /// </summary>
            public static void OnIranyitoszamPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
            }

            public static void OnTelepulesPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
            }

            /// <summary>
            /// The same notification runs for street type, house number and note, so each keystroke
            /// in those fields revalidates the address and then the partner.
            /// </summary>
            public static void OnKozteruletNevPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                (d as Cimadat).RaiseEvent_CimadatChanged();
            }

            public static void OnKozteruletJellegPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                (d as Cimadat).RaiseEvent_CimadatChanged();
            }

            public static void OnHazszamPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                (d as Cimadat).RaiseEvent_CimadatChanged();
            }

            public static void OnMegjegyzesPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                (d as Cimadat).RaiseEvent_CimadatChanged();
            }

            public static void OnTelvoTiaPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
            }

            public static void OnValaszthatoIranyitoszamokPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
            }

            public static void OnValaszthatoKezbesitoHelyekPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
            }

            /// <summary>
            /// Leaving the postcode box with exactly one candidate completes the text to
            /// "postcode-settlement". Setting the text reruns the search and replaces the list, so
            /// the candidate selected on the next line comes from the refreshed list.
            /// </summary>
            public void IranyitoszamEsTelepulesLostFocus()
            {
                if (this.ValaszthatoIranyitoszamok != null)
                {
                    if (this.ValaszthatoIranyitoszamok.Count == 1)
                    {
                        this.IranyitoszamSearchText = this.ValaszthatoIranyitoszamok[0].IranyitoszamEsTelepules;
                        this.KivalasztottIranyitoszam = this.ValaszthatoIranyitoszamok[0];
                    }
                }
            }

            public void KezbesitoHelyLostFocus()
            {
            }
            /// <summary>
            /// Space confirms a single postcode candidate; any other key, or a null event, does
            /// nothing. Unlike focus loss, the search text is left as typed.
            /// </summary>
            public void IranyitoszamEsTelepulesKeyUp(System.Windows.Input.KeyEventArgs e)
            {
                if (e == null) return;

                if (e.Key != System.Windows.Input.Key.Space)
                    return;

                if (this.ValaszthatoIranyitoszamok != null)
                {
                    if (this.ValaszthatoIranyitoszamok.Count == 1)
                    {
                        this.KivalasztottIranyitoszam = this.ValaszthatoIranyitoszamok[0];
                    }
                }
            }
            /// <summary>
            /// Space confirms the only pickup place in the list, which then runs the
            /// KivalasztottKezbesitoHely cascade.
            /// </summary>
            public void KezbesitoHelyKeyUp(System.Windows.Input.KeyEventArgs e)
            {
                if (e == null) return;

                if (e.Key != System.Windows.Input.Key.Space)
                    return;

                if (this.ValaszthatoKezbesitoHelyek != null)
                {
                    if (this.ValaszthatoKezbesitoHelyek.Count == 1)
                    {
                        KivalasztottKezbesitoHely = this.ValaszthatoKezbesitoHelyek[0];
                    }
                }
            }

            /// <summary>
            /// Commits the chosen postcode/settlement into Iranyitoszam and Telepules (both "" when
            /// cleared) and rebuilds the pickup-point and street lists that are filtered by them.
            /// CimadatChanged is raised even while SuspendAutomatisms is set.
            /// </summary>
            public static void OnKivalasztottIranyitoszamPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                Cimadat cimadat = d as Cimadat;
                if (!SuspendAutomatisms)
                {
                    if (e.NewValue != e.OldValue)
                    {
                        if (e.NewValue == null)
                        {
                            cimadat.Iranyitoszam = "";
                            cimadat.Telepules = "";
                        }
                        else
                        {
                            cimadat.Iranyitoszam = (e.NewValue as Telepules).Iranyitoszam;
                            cimadat.Telepules = (e.NewValue as Telepules).TelepulesNev;
                        }

                        // Each guard protects only its own list: a postcode set from a pickup
                        // point still refreshes the streets, and one set from a street still
                        // refreshes the pickup points.
                        if (!cimadat.IranyitoszamEsTelepulesKivalasztasTelvoTiaAlapjanFolyamatban)
                            cimadat.SetValaszthatoTelvoTiaok();
                        if (!cimadat.IranyitoszamEsTelepulesKivalasztasKozteruletAlapjanFolyamatban)
                            cimadat.SetValaszthatoKozteruletNevek();
                    }
                }
                cimadat.RaiseEvent_CimadatChanged();
            }

            /// <summary>
            /// A pickup place is applied in two passes. The first clears the point name, the
            /// postcode and the filtered selection and raises CimadatChanged with the emptied
            /// address. When that clearing changes the postcode selection, its callback rebuilds
            /// ValaszthatoTelvoTiaok with an empty postcode. The second pass sets the name and
            /// postcode from the place, with the guard keeping that list, and selects its entry
            /// with the same CimadatText.
            /// </summary>
            public static void OnKivalasztottKezbesitoHelyPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                Cimadat cimadat = d as Cimadat;
                if (!SuspendAutomatisms)
                {
                    if (e.NewValue == null)
                    {
                        (d as Cimadat).TelvoTia = "";
                    }
                    else
                    {
                        (d as Cimadat).TelvoTia = "";
                        (d as Cimadat).SetKivalasztottIranyitoszam("", "");
                        (d as Cimadat).KivalasztottTelvoTia = null;

                        cimadat.RaiseEvent_CimadatChanged();

                        (d as Cimadat).TelvoTia = (String)(e.NewValue as ValaszthatoTelvoTia).GetValue(ValaszthatoTelvoTia.MegnevezesProperty);
                        (d as Cimadat).SetKivalasztottIranyitoszam(e.NewValue as ValaszthatoTelvoTia);
                        (d as Cimadat).KivalasztottTelvoTia = (d as Cimadat).ValaszthatoTelvoTiaok.FirstOrDefault(x => x.CimadatText == (d as Cimadat).KivalasztottKezbesitoHely.CimadatText);
                    }
                }
                cimadat.RaiseEvent_CimadatChanged();
            }

            /// <summary>
            /// A pickup point chosen from the filtered list sets TelvoTia and moves the postcode
            /// selection to the point's location. Clearing the choice empties TelvoTia but leaves
            /// the postcode as it was.
            /// </summary>
            public static void OnKivalasztottTelvoTiaPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {

                Cimadat cimadat = d as Cimadat;
                if (!SuspendAutomatisms)
                {
                    if (e.NewValue == null)
                    {
                        (d as Cimadat).TelvoTia = "";
                    }
                    else
                    {
                        (d as Cimadat).TelvoTia = (String)(e.NewValue as ValaszthatoTelvoTia).GetValue(ValaszthatoTelvoTia.MegnevezesProperty);
                        (d as Cimadat).SetKivalasztottIranyitoszam(e.NewValue as ValaszthatoTelvoTia);
                    }
                }
                cimadat.RaiseEvent_CimadatChanged();
            }

            public static void OnValaszthatoKozteruletekPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) { }
            public static void OnValaszthatoKozteruletJellegekPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) { }
            public static void OnValaszthatoTelvoTiaokPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) { }

            /// <summary>
            /// A street chosen from the list sets the postcode first, then the name and type; a
            /// null choice changes nothing. It ignores SuspendAutomatisms. Writing KozteruletNev
            /// raises CimadatChanged but leaves KozteruletNevSearchText alone, so no new street
            /// search starts.
            /// </summary>
            public static void OnKivalasztottKozteruletPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                if (e.NewValue != null)
                {
                    //Beallitja a kivalasztott iranyitoszamot
                    (d as Cimadat).SetKivalasztottIranyitoszam(e.NewValue as ValaszthatoKozterulet);
                    (d as Cimadat).KozteruletNev = (String)(e.NewValue as ValaszthatoKozterulet).GetValue(ValaszthatoKozterulet.KozteruletNevProperty);
                    (d as Cimadat).KozteruletJelleg = (String)(e.NewValue as ValaszthatoKozterulet).GetValue(ValaszthatoKozterulet.JellegProperty);
                }
            }
            #endregion Cimadat propertyval kapcsolatos

            #region Cimadat feldolgozo methodok - Region
            /// <summary>
            /// A null point clears the postcode selection, and that property's callback then
            /// empties Iranyitoszam and Telepules.
            /// </summary>
            public void SetKivalasztottIranyitoszam(ValaszthatoTelvoTia telvoTia)
            {
                // Choosing a postcode from a pickup point resets the point list via
                // OnKivalasztottIranyitoszamPropertyChanged; this flag blocks re-entry and keeps
                // the point list from being rebuilt while one is being chosen.
                if (IranyitoszamEsTelepulesKivalasztasTelvoTiaAlapjanFolyamatban) return;
                IranyitoszamEsTelepulesKivalasztasTelvoTiaAlapjanFolyamatban = true;

                if (telvoTia == null)
                    this.KivalasztottIranyitoszam = null;
                else
                    this.SetKivalasztottIranyitoszam(telvoTia.Iranyitoszam, telvoTia.Telepules);

                IranyitoszamEsTelepulesKivalasztasTelvoTiaAlapjanFolyamatban = false;
            }
            /// <summary>
            /// Moves the postcode selection to the given postcode and settlement. An empty search
            /// box first takes the postcode. When the box does not already read
            /// "postcode-settlement", it is rewritten and searched, and then the matching candidate
            /// is selected. With either value empty the selection is cleared; with no matching
            /// candidate, nothing new is selected.
            /// </summary>
            public void SetKivalasztottIranyitoszam(string Iranyitoszam, string Telepules)
            {
                // Example: with an empty box and ("1234", "Town"), the box first becomes "1234".
                // The check below then finds that "1234-town" differs and rewrites the box to
                // "1234-Town", so the search runs several times before the match is selected.
                if (String.IsNullOrEmpty(this.IranyitoszamSearchText))
                    this.IranyitoszamSearchText = Iranyitoszam;

                // Compared case-insensitively so differences in letter case alone do not restart
                // the postcode search.
                if (!String.IsNullOrEmpty(Iranyitoszam) && !String.IsNullOrEmpty(Telepules) && !String.Format("{0}-{1}", Iranyitoszam, Telepules).ToLower().Equals(this.IranyitoszamSearchText.ToLower()))
                {
                    this.IranyitoszamSearchText = String.Format("{0}-{1}", Iranyitoszam, Telepules);
                    this.SetValaszthatoIranyitoszamok();
                }

                // The match below compares postcode and settlement case-sensitively, unlike the
                // search-text check above.
                if (this.ValaszthatoIranyitoszamok != null && !String.IsNullOrEmpty(Iranyitoszam) && !String.IsNullOrEmpty(Telepules))
                {
                    foreach (Telepules tel in this.ValaszthatoIranyitoszamok)
                    {
                        if (tel.TelepulesNev == Telepules && tel.Iranyitoszam == Iranyitoszam)
                        {
                            if (this.KivalasztottIranyitoszam != tel)
                            {
                                this.KivalasztottIranyitoszam = tel;
                            }
                            break;
                        }
                    }
                }
                else
                {
                    this.KivalasztottIranyitoszam = null;
                }
            }
            /// <summary>
            /// Unlike the other overloads, this one always overwrites the search box with the bare
            /// postcode, or "" for null, then searches and selects by postcode and settlement. A
            /// null street therefore clears the postcode selection.
            /// </summary>
            public void SetKivalasztottIranyitoszam(ValaszthatoKozterulet kozterulet)
            {
                // Same guard for street selection: the street list is not rebuilt while one of its
                // items is setting the postcode.
                if (IranyitoszamEsTelepulesKivalasztasKozteruletAlapjanFolyamatban) return;
                IranyitoszamEsTelepulesKivalasztasKozteruletAlapjanFolyamatban = true;

                string iranyitoszam = "";
                string telepules = "";
                if (kozterulet != null)
                {
                    iranyitoszam = (string)kozterulet.GetValue(ValaszthatoKozterulet.IranyitoszamProperty);
                    telepules = (string)kozterulet.GetValue(ValaszthatoKozterulet.TelepulesProperty);
                }

                this.IranyitoszamSearchText = iranyitoszam;
                this.SetValaszthatoIranyitoszamok();
                this.SetKivalasztottIranyitoszam(iranyitoszam, telepules);

                IranyitoszamEsTelepulesKivalasztasKozteruletAlapjanFolyamatban = false;
            }
            #endregion Cimadat feldolgozo methodok

            #region Cimadat public methodok
            /// <summary>
            /// Asks PartnerAdatokManager to split the current street text, using the postcode, into
            /// name, type and house number. On success the name goes to the search box, whose
            /// callback outside construction also writes KozteruletNev and reruns the street
            /// search. The name is then written again directly, the type is lower-cased, and true
            /// is returned.
            /// </summary>
            public bool KozelebbiCimDarabolas()
            {
                string KozteruletNev = "";
                string KozteruletJelleg = "";
                string Hazszam = "";

                PartnerAdatokManager.KozelebbiCimDarabolas(this.KozteruletNev, ref KozteruletNev, ref KozteruletJelleg, ref Hazszam, this.Iranyitoszam);
                // The split result is used only when street name, type and house number all came
                // back non-empty; otherwise the fields stay as they were.
                if (KozteruletNev != "" && KozteruletJelleg != "" && Hazszam != "")
                {
                    this.KozteruletNevSearchText = KozteruletNev;
                    this.KozteruletNev = KozteruletNev;
                    // A null type passes the check above, since null differs from "", so it is
                    // stored as empty, which the setter in turn stores as null.
                    this.KozteruletJelleg = KozteruletJelleg == null ? string.Empty : KozteruletJelleg.ToLower();
                    this.Hazszam = Hazszam;
                    return true;
                }
                else
                    return false;
            }
            /// <summary>
            /// Validates a snapshot from GetCimEntity; the error text and code are discarded, and
            /// only the verdict is returned.
            /// </summary>
            public bool ErvenyesCimadat()
            {
                String hiba = "";
                String hibaKod = "";
                return PartnerEllenorzes.ErvenyesCimadat(this.GetCimEntity(), out hiba, out hibaKod);
            }
            /// <summary>
            /// Snapshot of the current address values. PartnerId is not set here, so it keeps the
            /// entity's default.
            /// </summary>
            public CimekEntity GetCimEntity()
            {
                CimekEntity cimadat = new CimekEntity
                {
                    Id = this.Id,
                    Hazszam = this.Hazszam,
                    Irsz = this.Iranyitoszam,
                    Jelleg = this.KozteruletJelleg,
                    KezbesitesiMod = this.KezbesitesiMod,
                    KozteruletNev = this.KozteruletNev,
                    Megnevezes = this.TelvoTia,
                    Telepules = this.Telepules,
                    Megjegyzes = this.Megjegyzes
                };
                return cimadat;
            }
            #endregion Cimadat public methodok

            #region Cimadat local properties
            public List<string> ValaszthatoKozteruletJellegek
            {
                get
                {
                    return (List<string>)GetValue(ValaszthatoKozteruletJellegekProperty);
                }
                set
                {
                    SetValue(ValaszthatoKozteruletJellegekProperty, value);
                }
            }
            public List<ValaszthatoTelvoTia> ValaszthatoTelvoTiaok
            {
                get
                {
                    return (List<ValaszthatoTelvoTia>)GetValue(ValaszthatoTelvoTiaokProperty);
                }
                set
                {
                    SetValue(ValaszthatoTelvoTiaokProperty, value);
                }
            }
            public List<Telepules> ValaszthatoIranyitoszamok
            {
                get
                {
                    return (List<Telepules>)GetValue(ValaszthatoIranyitoszamokProperty);
                }
                set
                {
                    SetValue(ValaszthatoIranyitoszamokProperty, value);
                }
            }
            public List<ValaszthatoTelvoTia> ValaszthatoKezbesitoHelyek
            {
                get
                {
                    return (List<ValaszthatoTelvoTia>)GetValue(ValaszthatoKezbesitoHelyekProperty);
                }
                set
                {
                    SetValue(ValaszthatoKezbesitoHelyekProperty, value);
                }
            }
            public ValaszthatoTelvoTia KivalasztottKezbesitoHely
            {
                get
                {
                    return (ValaszthatoTelvoTia)GetValue(KivalasztottKezbesitoHelyProperty);
                }
                set
                {
                    SetValue(KivalasztottKezbesitoHelyProperty, value);
                }
            }
            public Telepules KivalasztottIranyitoszam
            {
                get
                {
                    return (Telepules)GetValue(KivalasztottIranyitoszamProperty);
                }
                set
                {
                    SetValue(KivalasztottIranyitoszamProperty, value);
                }
            }
            public ValaszthatoTelvoTia KivalasztottTelvoTia
            {
                get
                {
                    return (ValaszthatoTelvoTia)GetValue(KivalasztottTelvoTiaProperty);
                }
                set
                {
                    SetValue(KivalasztottTelvoTiaProperty, value);
                }
            }
            public string KezbesitesiMod
            {
                get
                {
                    return (string)GetValue(KezbesitesiModProperty);
                }
                set
                {
                    SetValue(KezbesitesiModProperty, value);
                }
            }
            public string Iranyitoszam
            {
                get
                {
                    return (string)GetValue(IranyitoszamProperty);
                }
                set
                {
                    SetValue(IranyitoszamProperty, value);
                }
            }
            public string Telepules
            {
                get
                {
                    return (string)GetValue(TelepulesProperty);
                }
                set
                {
                    SetValue(TelepulesProperty, value);
                }
            }
            public string KozteruletNev
            {
                get
                {
                    return (string)GetValue(KozteruletNevProperty);
                }
                set
                {
                    SetValue(KozteruletNevProperty, value);
                }
            }
            public string KozteruletJelleg
            {
                get
                {
                    return (string)GetValue(KozteruletJellegProperty);
                }
                set
                {
                    // Only this CLR setter maps "" to null; code that calls SetValue with
                    // KozteruletJellegProperty directly, as the constructor does, stores ""
                    // unchanged.
                    if (value == "")
                    {
                        base.SetValue(KozteruletJellegProperty, null);
                        return;
                    }
                    base.SetValue(KozteruletJellegProperty, value);
                }
            }
            public string Hazszam
            {
                get
                {
                    return (string)GetValue(HazszamProperty);
                }
                set
                {
                    SetValue(HazszamProperty, value);
                }
            }
            public string Megjegyzes
            {
                get
                {
                    return (string)GetValue(MegjegyzesProperty);
                }
                set
                {
                    SetValue(MegjegyzesProperty, value);
                }
            }
            /// <summary>
            /// PartnerChangedEventArgs and SavePartnerEsCimadat read IdProperty through GetValue
            /// rather than this accessor; both give the same value.
            /// </summary>
            public long Id
            {
                get
                {
                    return (long)GetValue(IdProperty);
                }
                set
                {
                    SetValue(IdProperty, value);
                }
            }
            /// <summary>
            /// Pickup-point name written to CimekEntity.Megnevezes. The KivalasztottTelvoTia error
            /// check tests this text, not the selection.
            /// </summary>
            public string TelvoTia
            {
                get
                {
                    return (string)GetValue(TelvoTiaProperty);
                }
                set
                {
                    SetValue(TelvoTiaProperty, value);
                }
            }
            #endregion Cimadat local properties

            #region Cimadat IDataErrorInfo interface
            /// <summary>
            /// Always empty; errors are reported per column by the indexer.
            /// </summary>
            public string Error
            {
                get { return String.Empty; }
            }

            /// <summary>
            /// Per-field error for the bound column. Columns not listed below get an empty string,
            /// which IDataErrorInfo consumers treat as no error. KozteruletNevSearchText is checked
            /// against KozteruletNev, and KivalasztottTelvoTia against the TelvoTia text.
            /// </summary>
            public string this[string columnName]
            {
                get
                {
                    string result = String.Empty;
                    if (columnName == "KivalasztottIranyitoszam")
                    {
                        if (KivalasztottIranyitoszam == null)
                        {
                            result = PartnerEllenorzes.Hibastringek()["iranyitonincsmegadvaszamhibastring"];
                        }
                    }
                    else if (columnName == "Hazszam")
                    {
                        // The house-number rules receive the delivery code as well.
                        result = PartnerEllenorzes.Hazszam(this.Hazszam, KezbesitesiMod);
                    }
                    else if (columnName == "KozteruletNevSearchText")
                    {
                        result = PartnerEllenorzes.KozteruletNev(this.KozteruletNev);
                    }
                    else if (columnName == "Megjegyzes")
                    {
                        result = PartnerEllenorzes.CimadatMegjegyzes(this.Megjegyzes);
                    }
                    else if (columnName == "KivalasztottTelvoTia")
                    {
                        if (String.IsNullOrEmpty(this.TelvoTia))
                        {
                            result = PartnerEllenorzes.Hibastringek()["kezbesitohelynincsmegadvahibastring"];
                        }
                    }
                    return result;
                }
            }
            #endregion Cimadat IDataErrorInfo interface

            #region Private methodok
            /// <summary>
            /// Meghívódik minden keresés, szűrés esetén.
            /// </summary>
            internal void SetValaszthatoIranyitoszamok()
            {
                // The list is always replaced; it is an empty list when the search text is empty.
                IList<IrszamEntity> irszamok = null;
                List<Telepules> telepulestemp = new List<Telepules>();

                if (!string.IsNullOrEmpty(this.IranyitoszamSearchText))
                {
                    string iranyitoszamKereses = "";
                    string telepulesKereses = "";

                    string bemenet = this.IranyitoszamSearchText;
                    // Splits the text into at most 4 leading postcode digits and a settlement
                    // part, skipping a '-' that comes before the settlement. For example
                    // "1234-Budapest" gives "1234" and "Budapest"; "12345" gives "1234" and "5".
                    foreach(var c in bemenet)
                    {
                        int temp;
                        // Digits are taken wherever they appear until four are collected, so "Town
                        // 1234" gives the postcode "1234" and the settlement "Town " with its
                        // trailing space.
                        if(int.TryParse(c.ToString(), out temp) && iranyitoszamKereses.Length < 4)
                        {
                            iranyitoszamKereses += c.ToString();
                        }
                        else
                        {
                            // A '-' is dropped only while no settlement text exists yet: "12-34"
                            // gives "1234" and an empty settlement, while "1234-A-B" keeps the
                            // inner hyphen in "A-B".
                            if (!(telepulesKereses == "" && c.ToString() == "-"))
                                telepulesKereses += c.ToString();
                        }
                    }

                    // The delivery code is passed to the postcode search along with both parts.
                    irszamok = cimadatManager.SearchIrszamEntity(iranyitoszamKereses, telepulesKereses, KezbesitesiMod);
                    // Each result becomes a Telepules with its Id, settlement and postcode, in the
                    // order the manager returned them.
                    foreach (IrszamEntity i in irszamok)
                    {
                        Telepules telepules = new Telepules();
                        telepules.SetValue(ucPartnerAdatokViewModel.Telepules.TelepulesIdProperty, i.Id);
                        telepules.SetValue(ucPartnerAdatokViewModel.Telepules.TelepulesNevProperty, i.Telepules);
                        telepules.SetValue(ucPartnerAdatokViewModel.Telepules.IranyitoszamProperty, i.Irsz);
                        telepulestemp.Add(telepules);
                    }
                }
                this.SetValue(ucPartnerAdatokViewModel.Cimadat.ValaszthatoIranyitoszamokProperty, telepulestemp);
            }

            /// <summary>
            /// Meghívódik minden keresés, szűrés esetén.
            /// </summary>
            public void SetValaszthatoKozteruletNevek()
            {
                // Street search by the committed postcode and settlement and the typed street
                // text.
                List<ValaszthatoKozterulet> valaszthatoKozteruletek = new List<ValaszthatoKozterulet>();
                // The result may be null; then the list is left as it was, just as for an empty
                // result.
                IList<KozteruletEntity> kozteruletek = cimadatManager.SearchKozteruletEntity(this.Iranyitoszam, this.Telepules, KozteruletNevSearchText);
                if (kozteruletek != null)
                {
                    // Streets with the current postcode are listed first by name, then those of
                    // other postcodes by postcode and name.
                    foreach (KozteruletEntity kozt in from k in kozteruletek
                                                      where k.Telepules.Irsz == this.Iranyitoszam
                                                      orderby k.KozteruletNev
                                                      select k)
                    {
                        ValaszthatoKozterulet valaszthatokozterulet = new ValaszthatoKozterulet();
                        valaszthatokozterulet.SetValue(ValaszthatoKozterulet.IdProperty, kozt.Id);
                        valaszthatokozterulet.SetValue(ValaszthatoKozterulet.IranyitoszamProperty, kozt.Telepules.Irsz);
                        valaszthatokozterulet.SetValue(ValaszthatoKozterulet.TelepulesProperty, kozt.Telepules.Telepules);
                        valaszthatokozterulet.SetValue(ValaszthatoKozterulet.KozteruletNevProperty, kozt.KozteruletNev);
                        valaszthatokozterulet.SetValue(ValaszthatoKozterulet.JellegProperty, kozt.Jelleg);
                        valaszthatoKozteruletek.Add(valaszthatokozterulet);
                    }

                    foreach (KozteruletEntity kozt in from k in kozteruletek
                                                      where k.Telepules.Irsz != this.Iranyitoszam
                                                      orderby k.Telepules.Irsz, k.KozteruletNev
                                                      select k)
                    {
                        ValaszthatoKozterulet valaszthatokozterulet = new ValaszthatoKozterulet();
                        valaszthatokozterulet.SetValue(ValaszthatoKozterulet.IdProperty, kozt.Id);
                        valaszthatokozterulet.SetValue(ValaszthatoKozterulet.IranyitoszamProperty, kozt.Telepules.Irsz);
                        valaszthatokozterulet.SetValue(ValaszthatoKozterulet.TelepulesProperty, kozt.Telepules.Telepules);
                        valaszthatokozterulet.SetValue(ValaszthatoKozterulet.KozteruletNevProperty, kozt.KozteruletNev);
                        valaszthatokozterulet.SetValue(ValaszthatoKozterulet.JellegProperty, kozt.Jelleg);
                        valaszthatoKozteruletek.Add(valaszthatokozterulet);
                    }
                }

                // An empty result keeps the previous list, so a search with no matches does not
                // clear the dropdown.
                if (valaszthatoKozteruletek.Count != 0)
                    this.SetValue(ValaszthatoKozteruletekProperty, valaszthatoKozteruletek);
            }

            /// <summary>
            /// Fills the unfiltered pickup-place list for the current delivery code. It always
            /// assigns a new list, which is empty for HA, RA or no code.
            /// </summary>
            public void SetValaszthatoKezbesitoHelyek()
            {
                List<ValaszthatoTelvoTia> ValaszthatoKezbesitoHelyek = new List<ValaszthatoTelvoTia>();

                // Delivery codes map to address types 3 (PM), 4 (PP) and 5 (CS); any other mode
                // has no pickup places and gets an empty list.
                int cim_tipus = 0;
                switch ((String)this.GetValue(KezbesitesiModProperty))
                {
                    case "PM":
                        cim_tipus = 3;
                        break;
                    case "PP":
                        cim_tipus = 4;
                        break;
                    case "CS":
                        cim_tipus = 5;
                        break;
                    default:
                        break;
                }

                if (cim_tipus == 3 || cim_tipus == 4 || cim_tipus == 5)
                {
                    // The pickup-place search is not filtered by postcode or settlement, unlike
                    // SetValaszthatoTelvoTiaok.
                    var cimadatok = this.cimadatManager.SearchCimmadatokEntity(cim_tipus, "", "");
                    // No ordering is applied here, so places appear in the manager's order.
                    foreach (CimadatokEntity c in cimadatok)
                    {
                        ValaszthatoKezbesitoHelyek.Add(new ValaszthatoTelvoTia(c));
                    }
                }
                this.ValaszthatoKezbesitoHelyek = ValaszthatoKezbesitoHelyek;
            }
            /// <summary>
            /// Lists pickup points of the delivery code's type at the committed postcode and
            /// settlement, sorted by name and then street. It always assigns a new list of new
            /// instances, so an earlier KivalasztottTelvoTia is no longer one of its items.
            /// </summary>
            public void SetValaszthatoTelvoTiaok()
            {
                List<ValaszthatoTelvoTia> ValaszthatoTelvoTiaok = new List<ValaszthatoTelvoTia>();

                int cim_tipus = 0;
                switch ((String)this.GetValue(KezbesitesiModProperty))
                {
                    case "PM":
                        cim_tipus = 3;
                        break;
                    case "PP":
                        cim_tipus = 4;
                        break;
                    case "CS":
                        cim_tipus = 5;
                        break;
                    default:
                        break;
                }

                if (cim_tipus == 3 || cim_tipus == 4 || cim_tipus == 5)
                {
                    var cimadatok = from c in this.cimadatManager.SearchCimmadatokEntity(cim_tipus, this.Iranyitoszam, this.Telepules)
                                    orderby c.Megnevezes, c.KozteruletNev
                                    select c;
                    foreach (CimadatokEntity c in cimadatok)
                    {
                        ValaszthatoTelvoTiaok.Add(new ValaszthatoTelvoTia(c));
                    }
                }
                this.ValaszthatoTelvoTiaok = ValaszthatoTelvoTiaok;
                if (ValaszthatoTelvoTiaok != null)
                {
                    // A single matching pickup point is selected directly through SetValue.
                    if (ValaszthatoTelvoTiaok.Count == 1)
                    {
                        // SetValue still runs OnKivalasztottTelvoTiaPropertyChanged, which outside
                        // construction writes TelvoTia and the postcode selection from this point.
                        this.SetValue(KivalasztottTelvoTiaProperty, ValaszthatoTelvoTiaok.First());
                    }
                }
            }
            /// <summary>
            /// Loads every street type name, in the manager's order.
            /// </summary>
            public void SetValaszthatoKozteruletJellegek()
            {
                List<string> valaszthatoKozteruletJellegek = new List<string>();
                IList<JellegEntity> jellegek = cimadatManager.OsszesKozteruletJellegEntity();
                foreach (JellegEntity j in jellegek)
                {
                    valaszthatoKozteruletJellegek.Add(j.Nev);
                }
                // The empty first entry lets the user leave the street type unset; the
                // KozteruletJelleg setter stores "" as null.
                valaszthatoKozteruletJellegek.Insert(0, "");
                this.ValaszthatoKozteruletJellegek = valaszthatoKozteruletJellegek;
            }

            #endregion Private methodok

            public string KezbesitoHelySearchText
            {
                get
                {
                    return (string)GetValue(KezbesitoHelySearchTextProperty);
                }
                set
                {
                    SetValue(KezbesitoHelySearchTextProperty, value);
                }
            }
            public static void OnKezbesitoHelySearchTextPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {

            }

            public string IranyitoszamSearchText
            {
                get
                {
                    return (string)GetValue(IranyitoszamSearchTextProperty);
                }
                set
                {
                    SetValue(IranyitoszamSearchTextProperty, value);
                }
            }
            /// <summary>
            /// Runs even while SuspendAutomatisms is set, so every search-text write, including
            /// those in the constructor, reruns the postcode search.
            /// </summary>
            public static void OnIranyitoszamSearchTextPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                // Once the text no longer equals the selected "postcode-settlement", the selection
                // is dropped so the displayed text and the selection stay in agreement.
                if (((d as Cimadat).KivalasztottIranyitoszam != null) && (!((string)e.NewValue).Equals((d as Cimadat).KivalasztottIranyitoszam.IranyitoszamEsTelepules)))
                {
                    (d as Cimadat).KivalasztottIranyitoszam = null;
                }
                (d as Cimadat).SetValaszthatoIranyitoszamok();
            }

            public string KozteruletNevSearchText
            {
                get
                {
                    return (string)GetValue(KozteruletNevSearchTextProperty);
                }
                set
                {
                    SetValue(KozteruletNevSearchTextProperty, value);
                }
            }
            /// <summary>
            /// Skipped during construction, so loading an entity neither overwrites KozteruletNev
            /// nor searches streets from the stored text.
            /// </summary>
            public static void OnKozteruletNevSearchTextPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                if (!SuspendAutomatisms)
                {
                    (d as Cimadat).KozteruletNev = (String)e.NewValue;
                    (d as Cimadat).SetValaszthatoKozteruletNevek();
                }
            }
        }
        /// <summary>
        /// Carries a copy of the address values, or null when there is no address or it fails
        /// ErvenyesCimadat. Id and PartnerId are not copied.
        /// </summary>
        public class CimadatChangedEventArgs : EventArgs
        {
            public CimekEntity CimekEntity;
            public CimadatChangedEventArgs(Cimadat cimadat)
            {
                if (cimadat == null)
                {
                    CimekEntity = null;
                }
                else
                {
                    // Invalid address data is reported as a null CimekEntity instead of a partial
                    // one.
                    if (cimadat.ErvenyesCimadat())
                    {
                        CimekEntity = new CimekEntity
                        {
                            KezbesitesiMod = cimadat.KezbesitesiMod,
                            Irsz = cimadat.Iranyitoszam,
                            Telepules = cimadat.Telepules,
                            KozteruletNev = cimadat.KozteruletNev,
                            Jelleg = cimadat.KozteruletJelleg,
                            Hazszam = cimadat.Hazszam,
                            Megnevezes = cimadat.TelvoTia,
                            Megjegyzes = cimadat.Megjegyzes
                        };
                    }
                    else
                    {
                        CimekEntity = null;
                    }
                }
            }
        }
        /// <summary>
        /// Localised labels and watermarks, fetched from Lokalizacio on every get. Only the partner
        /// search, code and name captions vary with the role given to the constructor.
        /// </summary>
        public class Captions : DependencyObject
        {
            /// <summary>
            /// Fixed for the instance; Inverz builds a new Captions rather than changing this.
            /// </summary>
            private Partner.CimadatTipus cimadatTipusa;
            public Captions(Partner.CimadatTipus cimadatTipusa = Partner.CimadatTipus.NemMeghatarozott)
            {
                this.cimadatTipusa = cimadatTipusa;
            }

            public string TelvoTiaCaption { get { return Lokalizacio.Instance.GetUIString("TelvoTiaCaption"); } }
            public string HazszamWatermarkContent { get { return Lokalizacio.Instance.GetUIString("HazszamWatermarkContent"); } }
            public string HazszamCaption { get { return Lokalizacio.Instance.GetUIString("HazszamCaption"); } }
            /// <summary>
            /// Recipient and sender each get their own key; NemMeghatarozott falls back to the
            /// generic partner key.
            /// </summary>
            public string PartnerKeresesCaption
            {
                get
                {
                    switch(this.cimadatTipusa)
                    {
                        case Partner.CimadatTipus.Cimzett:
                            return Lokalizacio.Instance.GetUIString("CimzettKeresesCaption");
                        case Partner.CimadatTipus.Felado:
                            return Lokalizacio.Instance.GetUIString("FeladoKeresesCaption");
                    }
                    return Lokalizacio.Instance.GetUIString("PartnerKeresesCaption");
                }
            }
            public string PartnerKeresesWatermarkContent { get { return Lokalizacio.Instance.GetUIString("PartnerKeresesWatermarkContent"); } }
            public string PartnerKodCaption
            {
                get
                {
                    switch (this.cimadatTipusa)
                    {
                        case Partner.CimadatTipus.Cimzett:
                            return Lokalizacio.Instance.GetUIString("CimzettKodCaption");
                        case Partner.CimadatTipus.Felado:
                            return Lokalizacio.Instance.GetUIString("FeladoKodCaption");
                    }
                    return Lokalizacio.Instance.GetUIString("PartnerKodCaption");
                }
            }
            public string PartnerKodWatermarkContent { get { return Lokalizacio.Instance.GetUIString("PartnerKodWatermarkContent"); } }
            public string PartnerNevCaption
            {
                get
                {
                    switch (this.cimadatTipusa)
                    {
                        case Partner.CimadatTipus.Cimzett:
                            return Lokalizacio.Instance.GetUIString("CimzettNevCaption"); 
                        case Partner.CimadatTipus.Felado:
                            return Lokalizacio.Instance.GetUIString("FeladoNevCaption");
                    }
                    return Lokalizacio.Instance.GetUIString("PartnerNevCaption");
                }
            }
            public string PartnerSzervezetNevCaption
            {
                get
                {
                    return Lokalizacio.Instance.GetUIString("PartnerSzervezetNevCaption");
                }
            }
            public string PartnerSzervezetNevWatermarkContent
            {
                get
                {
                    return Lokalizacio.Instance.GetUIString("PartnerSzervezetNevWatermarkContent");
                }
            }
            public string PartnerNevWatermarkContent { get { return Lokalizacio.Instance.GetUIString("PartnerNevWatermarkContent"); } }
            public string PartnerEmailCaption { get { return Lokalizacio.Instance.GetUIString("PartnerEmailCaption"); } }
            public string PartnerEmailWatermarkContent { get { return Lokalizacio.Instance.GetUIString("PartnerEmailWatermarkContent"); } }
            public string PartnerTelefonszamCaption { get { return Lokalizacio.Instance.GetUIString("PartnerTelefonszamCaption"); } }
            public string PartnerFaxCaption { get { return Lokalizacio.Instance.GetUIString("PartnerFaxCaption"); } }
            public string PartnerTelefonszamWatermarkContent { get { return Lokalizacio.Instance.GetUIString("PartnerTelefonszamWatermarkContent"); } }
            public string PartnerUgyfeladat1Caption
            {
                get { return Lokalizacio.Instance.GetUIString("PartnerUgyfeladat1Caption"); }
            }
            public string PartnerUgyfeladat1WatermarkContent { get { return Lokalizacio.Instance.GetUIString("PartnerUgyfeladat1WatermarkContent"); } }
            public string PartnerUgyfeladat2Caption
            {
                get { return Lokalizacio.Instance.GetUIString("PartnerUgyfeladat2Caption"); }
            }
            public string PartnerUgyfeladat2WatermarkContent { get { return Lokalizacio.Instance.GetUIString("PartnerUgyfeladat2WatermarkContent"); } }
            public string IranyitoszamEsTelepulesCaption { get { return Lokalizacio.Instance.GetUIString("IranyitoszamEsTelepulesCaption"); } }
            public string IranyitoszamEsTelepulesWatermarkContent { get { return Lokalizacio.Instance.GetUIString("IranyitoszamEsTelepulesWatermarkContent"); } }
            public string SzallitasModjaCaption
            {
                get { return Lokalizacio.Instance.GetUIString("SzallitasModjaCaption"); }
            }
            public string LetezoCimadatokCaption
            {
                get { return Lokalizacio.Instance.GetUIString("LetezoCimadatokCaption"); }
            }
            public string SzallitasModjaHazhozKezbesitesCaption
            {
                get { return Lokalizacio.Instance.GetUIString("SzallitasModjaHazhozKezbesitesCaption"); }
            }
            public string SzallitasModjaRaklaposCaption
            {
                get { return Lokalizacio.Instance.GetUIString("SzallitasModjaRaklaposCaption"); }
            }
            public string SzallitasModjaCsomagautomataCaption
            {
                get { return Lokalizacio.Instance.GetUIString("SzallitasModjaCsomagautomataCaption"); }
            }
            public string SzallitasModjaPostanMaradoCaption
            {
                get { return Lokalizacio.Instance.GetUIString("SzallitasModjaPostanMaradoCaption"); }
            }
            public string SzallitasModjaTelvoTiaCaption
            {
                get { return Lokalizacio.Instance.GetUIString("SzallitasModjaTelvoTiaCaption"); }
            }
            public string KozteruletNevCaption { get { return Lokalizacio.Instance.GetUIString("KozteruletNevCaption"); } }
            public string KozteruletNevWatermarkContent { get { return Lokalizacio.Instance.GetUIString("KozteruletNevWatermarkContent"); } }
            public string KozteruletJellegCaption { get { return Lokalizacio.Instance.GetUIString("KozteruletJellegCaption"); } }
            public string KozteruletJellegWatermarkContent { get { return Lokalizacio.Instance.GetUIString("KozteruletJellegWatermarkContent"); } }
            public string CimadatMegjegyzesCaption { get { return Lokalizacio.Instance.GetUIString("CimadatMegjegyzesCaption"); } }
            public string CimadatMegjegyzesWatermarkContent { get { return Lokalizacio.Instance.GetUIString("CimadatMegjegyzesWatermarkContent"); } }

            public string HelyKeresesCaption { get { return Lokalizacio.Instance.GetUIString("HelyKeresesCaption"); } }
            public string HelyKeresesWatermarkContent { get { return Lokalizacio.Instance.GetUIString("HelyKeresesWatermarkContent"); } }
        }
        /// <summary>
        /// Two registered properties, with no CLR wrappers and an empty constructor.
        /// </summary>
        public class KozteruletJelleg : DependencyObject
        {
            public static DependencyProperty KozteruletJellegIdProperty = DependencyProperty.Register("KozteruletJellegId", typeof(long), typeof(KozteruletJelleg));
            public static DependencyProperty KozteruletJellegNevProperty = DependencyProperty.Register("KozteruletJellegNev", typeof(string), typeof(KozteruletJelleg));
            public KozteruletJelleg()
            {
            }
        }
        /// <summary>
        /// Partner view model: identity and contact fields, the chosen shipping mode, the partner's
        /// saved addresses for that mode, and the Cimadat being edited. Loading goes through
        /// SetPartnerEsCimadat. The shipping mode drives ValaszthatoCimadatok, whose selection
        /// builds Cimadat. Validation is split between an MvvmValidation ValidationHelper and the
        /// IDataErrorInfo indexer, and PartnerChanged follows most edits unless a load is in
        /// progress.
        /// </summary>
        public class Partner : DependencyObject, System.ComponentModel.IDataErrorInfo, System.ComponentModel.INotifyPropertyChanged
        {
            #region Deprop-ok
            #region Partner dependencyprop-ok
            /// <summary>
            /// Collapsed for senders, whose mode is fixed; Visible for the other roles.
            /// </summary>
            public static readonly DependencyProperty ValaszthatoSzallitasiModokVisibilityProperty = DependencyProperty.Register("ValaszthatoSzallitasiModokVisibility", typeof(Visibility), typeof(Partner));
            /// <summary>
            /// Its callback rebuilds the shipping-mode list, which reads Captions, so Captions must
            /// be set before this property changes.
            /// </summary>
            public static DependencyProperty CimadatTipusProperty = DependencyProperty.Register("CimadatTipus", typeof(CimadatTipus), typeof(Partner), new PropertyMetadata(OnCimadatTipusPropertyChanged));
            /// <summary>
            /// Empty callback: a change of Id triggers no notification or validation.
            /// </summary>
            public static DependencyProperty PartnerIdProperty = DependencyProperty.Register("PartnerId", typeof(long), typeof(Partner), new PropertyMetadata(OnPartnerIdPropertyChanged));
            public static DependencyProperty PartnerKodProperty = DependencyProperty.Register("PartnerKod", typeof(string), typeof(Partner), new PropertyMetadata(OnPartnerKodPropertyChanged));
            public static DependencyProperty PartnerNevProperty = DependencyProperty.Register("PartnerNev", typeof(string), typeof(Partner), new PropertyMetadata(OnPartnerNevPropertyChanged));
            public static DependencyProperty EmailProperty = DependencyProperty.Register("Email", typeof(string), typeof(Partner), new PropertyMetadata(OnEmailPropertyChanged));
            /// <summary>
            /// Defaults to "" and has a coerce callback that formats every written value.
            /// </summary>
            public static DependencyProperty TelefonszamProperty = DependencyProperty.Register("Telefonszam", typeof(string), typeof(Partner), new PropertyMetadata("", OnTelefonszamPropertyChanged, OnTelefonszamCoerceValue));
            public static DependencyProperty FaxProperty = DependencyProperty.Register("Fax", typeof(string), typeof(Partner), new PropertyMetadata("", OnFaxPropertyChanged, OnFaxCoerceValue));
            public static DependencyProperty SzervezetNevProperty = DependencyProperty.Register("SzervezetNev", typeof(string), typeof(Partner), new PropertyMetadata(OnSzervezetNevPropertyChanged));
            public static DependencyProperty Ugyfeladat1Property = DependencyProperty.Register("Ugyfeladat1", typeof(string), typeof(Partner), new PropertyMetadata(OnUgyfeladat1PropertyChanged));
            public static DependencyProperty Ugyfeladat2Property = DependencyProperty.Register("Ugyfeladat2", typeof(string), typeof(Partner), new PropertyMetadata(OnUgyfeladat2PropertyChanged));

            /// <summary>
            /// Name-search text; its callback schedules a debounced search.
            /// </summary>
            public static DependencyProperty PartnerKereses_ByNev_SearchTextProperty = DependencyProperty.Register("PartnerKereses_ByNev_SearchText", typeof(String), typeof(Partner), new PropertyMetadata(OnPartnerKereses_ByNev_SearchTextPropertyChanged));
            /// <summary>
            /// Wraps the name-search results; a new CollectionViewSource is created for every
            /// update, with Source null to mean no results.
            /// </summary>
            public static DependencyProperty PartnerKereses_ByNev_ItemsSourceProperty = DependencyProperty.Register("PartnerKereses_ByNev_ItemsSource", typeof(System.Windows.Data.CollectionViewSource), typeof(Partner));
            public static DependencyProperty PartnerKereses_ByNev_SelectedItemProperty = DependencyProperty.Register("PartnerKereses_ByNev_SelectedItem", typeof(PartnerKeresesItem), typeof(Partner), new PropertyMetadata(OnPartnerKereses_ByNev_SelectedItemPropertyChanged));
            /// <summary>
            /// Plain list of code matches, filled by the partner-code lookup.
            /// </summary>
            public static DependencyProperty PartnerKereses_ByKod_ItemsSourceProperty = DependencyProperty.Register("PartnerKereses_ByKod_ItemsSource", typeof(IList<PartnerKeresesItem>), typeof(Partner));
            public static DependencyProperty PartnerKereses_ByKod_SelectedItemProperty = DependencyProperty.Register("PartnerKereses_ByKod_SelectedItem", typeof(PartnerKeresesItem), typeof(Partner), new PropertyMetadata(OnPartnerKereses_ByKod_SelectedItemPropertyChanged));

            /// <summary>
            /// Declared as IList, but the code here always stores a List&lt;SzallitasiMod&gt;.
            /// </summary>
            public static DependencyProperty ValaszthatoSzallitasiModokProperty = DependencyProperty.Register("ValaszthatoSzallitasiModok", typeof(IList<SzallitasiMod>), typeof(Partner));
            /// <summary>
            /// Its callback rebuilds ValaszthatoCimadatok for the new mode.
            /// </summary>
            public static DependencyProperty KivalasztottSzallitasiModProperty = DependencyProperty.Register("KivalasztottSzallitasiMod", typeof(SzallitasiMod), typeof(Partner), new PropertyMetadata(OnKivalasztottSzallitasiModPropertyChanged));

            /// <summary>
            /// Its callback selects the first entry automatically for one- or two-item lists.
            /// </summary>
            public static DependencyProperty ValaszthatoCimadatokProperty = DependencyProperty.Register("ValaszthatoCimadatok", typeof(List<ValaszthatoCimadat>), typeof(Partner), new PropertyMetadata(OnValaszthatoCimadatokPropertyChanged));
            /// <summary>
            /// Its callback creates the Cimadat for the selected entry, or sets it to null when the
            /// selection is cleared.
            /// </summary>
            public static DependencyProperty KivalasztottCimadatProperty = DependencyProperty.Register("KivalasztottCimadat", typeof(ValaszthatoCimadat), typeof(Partner), new PropertyMetadata(OnKivalasztottCimadatPropertyChanged));
            /// <summary>
            /// Empty callback; changes inside the Cimadat arrive through CimadatChanged
            /// subscriptions instead.
            /// </summary>
            public static DependencyProperty CimadatProperty = DependencyProperty.Register("Cimadat", typeof(Cimadat), typeof(Partner), new PropertyMetadata(OnCimadatPropertyChanged));
            #endregion Partner dependencyprop-ok

            #region Partner enumok
            public enum CimadatTipus
            {
                NemMeghatarozott,
                Cimzett,
                Felado
            }
            /// <summary>
            /// These numeric values are stored in SzallitasiMod.IdProperty and mapped to and from
            /// the codes HA, RA, PM, PP and CS in SzallitasiMod.
            /// </summary>
            public enum SzallitasiModok
            {
                Hazhozkezbesites = 1,
                Raklapos = 2,
                PostanMarado = 3,
                Telvotia = 4,
                CsomagAutomata = 5
            }
            #endregion Partner enumok

            #region Partner public deleg-k, event-ek
            public delegate void PartnerChangedEventHandler(Object source, PartnerChangedEventArgs e);
            public event PartnerChangedEventHandler PartnerChanged;
            #endregion Partner public deleg-k, event-ek
            #endregion Deprop-ok

            /// <summary>
            /// Exposes the Validator's results per property name to the indexer.
            /// </summary>
            private readonly MvvmValidation.DataErrorInfoAdapter DataErrorInfoAdapter;
            /// <summary>
            /// Holds the five rules added in the constructor; ValidateAll runs after most field
            /// changes.
            /// </summary>
            protected ValidationHelper Validator { get; private set; }
            /// <summary>
            /// Lowers the name length limit from 150 to 120 and, on load, lets an empty
            /// organisation name be filled with the current user's name.
            /// </summary>
            private bool nemzetkoziFelado;
            private readonly bool Ugyfeladat1InicializalasAPartnerTorzsbol;
            private readonly bool Ugyfeladat2InicializalasAPartnerTorzsbol;

            #region Partner public methodok
            /// <summary>
            /// Takes the typed search text as the partner name only when a finished search returned
            /// an empty list. Below three characters the result has no list, so nothing is copied.
            /// </summary>
            public void PartnerKeresesLostFocus()
            {
                if (GetValue(PartnerKereses_ByNev_ItemsSourceProperty) == null) return;
                var items = (GetValue(PartnerKereses_ByNev_ItemsSourceProperty) as System.Windows.Data.CollectionViewSource).Source as IList<PartnerKeresesItem>;
                if (items == null || items.Count > 0) return;
                var bemenet = (String)GetValue(PartnerKereses_ByNev_SearchTextProperty);
                if (String.IsNullOrEmpty(bemenet)) return;
                // A search text with '@' or a digit looks like an e-mail or phone number, so it is
                // not copied in as the partner name when nothing was found.
                if (bemenet.Contains('@') || GlobalStatic.TartalmazSzamot(bemenet)) return;
                PartnerNev = bemenet;
            }
            #endregion Partner public methodok

            /// <summary>
            /// Bridges address changes to PartnerChanged; every Cimadat created in this class is
            /// subscribed to it.
            /// </summary>
            private void OnCimadatChanged(Object source, CimadatChangedEventArgs e)
            {
                RaiseEvent_PartnerChanged();
            }

            #region Partner property-k, publikus methodjai
            /// <summary>
            /// Builds a new PartnerChangedEventArgs for each raise, which validates the whole
            /// partner. While SetPartnerEsCimadat runs it does nothing, and that method's finally
            /// block raises once afterwards.
            /// </summary>
            public void RaiseEvent_PartnerChanged()
            {
                if (SetPartnerEsCimadatFolyamatban) return;
                if (PartnerChanged != null)
                {
                    PartnerChanged(this, new PartnerChangedEventArgs(this));
                }
            }

            /// <summary>
            /// Rebuilds the mode list without an entity, so the selection falls back to the first
            /// allowed mode for every role.
            /// </summary>
            public static void OnCimadatTipusPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                (d as Partner).ValaszthatoSzallitasiModokBeallitasa(null);
            }
            public static void OnPartnerIdPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
            }
            /// <summary>
            /// Reacts to PartnerKod writes in one of two ways: in the edit modes it notifies and
            /// revalidates at once; in the other modes it schedules a lookup of the typed code.
            /// </summary>
            public static void OnPartnerKodPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                // Loading a partner writes PartnerKod too; without this check that write would
                // restart the lookup timer and reload the partner it came from.
                if ((d as Partner).SetPartnerEsCimadatFolyamatban)
                    return;
                switch ((d as Partner).AktualisUzemmod)
                {
                    case Uzemmod.UjPartnerRogzites:
                    case Uzemmod.Modositas:
                    case Uzemmod.ImportPartnerModositas:
                        (d as Partner).RaiseEvent_PartnerChanged();
                        (d as Partner).Validator.ValidateAll();
                        (d as Partner).IsPartnerkodBlocked = false;
                        break;
                    default:
                        // Outside the edit modes, typing a partner code is debounced: each
                        // keystroke restarts a 500 ms timer and only the last value is looked up.
                        // For example, typing "ABC" quickly causes a single lookup for "ABC".
                        if ((d as Partner).PartnerKodTimer == null)
                        {
                            (d as Partner).PartnerKodTimer = new System.Windows.Threading.DispatcherTimer();
                            (d as Partner).PartnerKodTimer.Interval = TimeSpan.FromMilliseconds(500);
                            (d as Partner).PartnerKodTimerNewValue = (String)e.NewValue;
                            (d as Partner).PartnerKodTimer.Tick += (d as Partner).PartnerKodPropertyChanged;
                            (d as Partner).PartnerKodTimer.Start();
                            // The console lines only trace the timer path; they do not affect it.
                            Console.WriteLine("PartnerKodTimer.Start()");
                        }
                        else
                        {
                            (d as Partner).PartnerKodTimer.Stop();
                            (d as Partner).PartnerKodTimerNewValue = (String)e.NewValue;
                            (d as Partner).PartnerKodTimer.Start();
                            Console.WriteLine("PartnerKodTimer not null");
                        }
                        break;
                };
            }

            /// <summary>
            /// Public field set once in the constructor; every mode-dependent switch in Partner and
            /// in PartnerChangedEventArgs reads it.
            /// </summary>
            public Uzemmod AktualisUzemmod;
            /// <summary>
            /// Per-instance debounce timer; it is null whenever no lookup is pending.
            /// </summary>
            public System.Windows.Threading.DispatcherTimer PartnerKodTimer;
            /// <summary>
            /// The latest typed code, captured whenever the timer is started; the tick looks up
            /// this value, not PartnerKod.
            /// </summary>
            public string PartnerKodTimerNewValue;
            /// <summary>
            /// Timer tick, also called directly by PartnerKodLostFocus. It tears the timer down,
            /// then, outside the edit modes, looks the code up. An exact match is loaded into the
            /// fields. With no exact match, or with more than one address, the code-contains
            /// matches are also offered. It always ends by notifying, validating and raising
            /// NeedRevalidation.
            /// </summary>
            private void PartnerKodPropertyChanged(object sender, EventArgs e)
            {
                Console.WriteLine("PartnerKodPropertyChanged()");
                if (this.PartnerKodTimer != null)
                {
                    PartnerKodTimer.Stop();
                    this.PartnerKodTimer.Tick -= this.PartnerKodPropertyChanged;
                    this.PartnerKodTimer = null;
                }

                switch (AktualisUzemmod)
                {
                    case Uzemmod.UjPartnerRogzites:
                    case Uzemmod.Modositas:
                    case Uzemmod.ImportPartnerModositas:
                        break;
                    default:
                        using (var partnerManager = new PartnerAdatokManager(false))
                        {
                            PartnerEntity partner;

                            // An emptied code box triggers no lookup, so the fields of an already
                            // loaded partner stay as they are.
                            if (!String.IsNullOrEmpty(this.PartnerKodTimerNewValue))
                            {
                                // Exact-code lookup; the contains search below runs only when this
                                // finds nothing or finds a partner with several addresses.
                                partner = partnerManager.GetPartner_By_PartnerKod(PartnerKodTimerNewValue);
                                // No exact code match, or a partner with several addresses: the
                                // list of code matches is offered instead of a single automatic
                                // choice.
                                if (partner == null
                                    || (partner != null && partner.Cimek.Count > 1)
                                    )
                                {
                                    if (!String.IsNullOrEmpty(this.PartnerKodTimerNewValue))
                                    {
                                        IList<PartnerKeresesItem> keresesreIlleszkedoPartnerek = new List<PartnerKeresesItem>();
                                        foreach (CimekEntity cim in partnerManager.SearchCimekByPartnerKodContains(PartnerKodTimerNewValue))
                                        {
                                            bool probalomHozzaadni = false;
                                            switch ((CimadatTipus)this.GetValue(CimadatTipusProperty))
                                            {
                                                case CimadatTipus.NemMeghatarozott:
                                                case CimadatTipus.Cimzett:
                                                    probalomHozzaadni = true;
                                                    break;
                                                // Senders can only use home delivery (HA) or pallet
                                                // (RA), so addresses with other delivery modes are
                                                // left out of the results for a sender.
                                                case CimadatTipus.Felado:
                                                    switch (cim.KezbesitesiMod)
                                                    {
                                                        case "HA":
                                                        case "RA":
                                                            probalomHozzaadni = true;
                                                            break;
                                                        default:
                                                            break;
                                                    }
                                                    break;
                                            }
                                            if (probalomHozzaadni)
                                            {
                                                PartnerKeresesItem p = new PartnerKeresesItem { CimEntity = cim };
                                                keresesreIlleszkedoPartnerek.Add(p);
                                                // The mode is cleared as soon as any match is
                                                // accepted. That empties ValaszthatoCimadatok, and
                                                // through its callback clears the selected address
                                                // and the Cimadat.
                                                this.KivalasztottSzallitasiMod = null;
                                            }
                                        }
                                        // Replaced even when no address passed the role filter,
                                        // which leaves an empty list.
                                        this.SetValue(PartnerKereses_ByKod_ItemsSourceProperty, keresesreIlleszkedoPartnerek);
                                    }
                                }
                                else
                                {
                                    // With a single exact match the mode is cleared first as well,
                                    // so the address list is emptied before the partner is loaded.
                                    this.KivalasztottSzallitasiMod = null;
                                }

                                // Always reached after a lookup; with a null partner
                                // SetPartnerEsCimadat only clears its guard and raises
                                // PartnerChanged.
                                SetPartnerEsCimadat(partner, null);
                            }
                        }
                        break;
                }

                // In the edit modes, reached through PartnerKodLostFocus, only this final
                // notification and validation run.
                RaiseEvent_PartnerChanged();
                Validator.ValidateAll();
                OnNeedRevalidation();
                // Dispatcher.Invoke with an empty action on the owning thread runs synchronously,
                // so pending dispatcher work at higher priority gets processed before this method
                // returns.
                this.Dispatcher.Invoke(new Action(() => { }));
            }
            /// <summary>
            /// Raised after every name, e-mail, phone, fax and organisation-name change and after
            /// each code lookup.
            /// </summary>
            public event EventHandler NeedRevalidation;
            private void OnNeedRevalidation()
            {
                System.EventHandler handler = this.NeedRevalidation;
                if (handler != null)
                {
                    handler(this, EventArgs.Empty);
                }
            }
            /// <summary>
            /// Raised only when an import address has been rebuilt for a selected mode.
            /// </summary>
            public event EventHandler NeedRevalidationOnImport;
            private void OnNeedRevalidationOnImport()
            {
                System.EventHandler handler = this.NeedRevalidationOnImport;
                if (handler != null)
                {
                    handler(this, EventArgs.Empty);
                }
            }

            /// <summary>
            /// The field callbacks below follow the same three steps in order: notify listeners
            /// (which validates through PartnerChangedEventArgs), run the Validator so its error
            /// list refreshes, then raise NeedRevalidation. While SetPartnerEsCimadat runs, only
            /// the first step is suppressed.
            /// </summary>
            public static void OnPartnerNevPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                Partner partner = d as Partner;
                if (d != null)
                {
                    partner.RaiseEvent_PartnerChanged();
                    partner.Validator.ValidateAll();
                    partner.OnNeedRevalidation();
                }
            }
            public static void OnEmailPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                Partner partner = d as Partner;
                // Setting Email to its trimmed value runs this callback again; it stops once the
                // value no longer changes. A null Email is left as it is.
                if (partner != null && partner.Email != null)
                    partner.Email = partner.Email.Trim();
                if (d != null)
                {
                    partner.RaiseEvent_PartnerChanged();
                    partner.Validator.ValidateAll();
                    partner.OnNeedRevalidation();
                }
            }
            /// <summary>
            /// The value arriving here has already passed through OnTelefonszamCoerceValue.
            /// </summary>
            public static void OnTelefonszamPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                Partner partner = d as Partner;
                if (d != null)
                {
                    partner.RaiseEvent_PartnerChanged();
                    partner.Validator.ValidateAll();
                    partner.OnNeedRevalidation();
                }
            }
            public static void OnFaxPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                Partner partner = d as Partner;
                if (d != null)
                {
                    partner.RaiseEvent_PartnerChanged();
                    partner.Validator.ValidateAll();
                    partner.OnNeedRevalidation();
                }
            }
            public static void OnSzervezetNevPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                Partner partner = d as Partner;
                if (d != null)
                {
                    partner.RaiseEvent_PartnerChanged();
                    partner.Validator.ValidateAll();
                    partner.OnNeedRevalidation();
                }
            }
            /// <summary>
            /// Phone and fax are normalised on every write, including values loaded from the
            /// register.
            /// </summary>
            static object OnTelefonszamCoerceValue(DependencyObject obj, object baseValue)
            {
                return PartnerEllenorzes.TelefonszamFormazas((string)baseValue);
            }
            static object OnFaxCoerceValue(DependencyObject obj, object baseValue)
            {
                return PartnerEllenorzes.TelefonszamFormazas((string)baseValue);
            }
            /// <summary>
            /// Ugyfeladat changes only notify. They have no Validator rule; their errors come from
            /// the indexer.
            /// </summary>
            public static void OnUgyfeladat1PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                (d as Partner).RaiseEvent_PartnerChanged();
            }
            public static void OnUgyfeladat2PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                (d as Partner).RaiseEvent_PartnerChanged();
            }

            /// <summary>
            /// Debounce timer for the name search; it is null when no search is pending.
            /// </summary>
            private static System.Windows.Threading.DispatcherTimer _partnerKeresesTimer;
            /// <summary>
            /// DB lekérések a PartnerKereses_ByNev_ItemsSourceProperty propertybe.
            /// </summary>
            public static void OnPartnerKereses_ByNev_SearchTextPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                // Example: typing "Ab" clears the results. Typing "Abc" starts a 500 ms timer, and
                // typing "Abcd" within that time restarts it, so only "Abcd" is searched.
                string bemenet = e.NewValue.ToString();
                // Fewer than 3 characters clears the result list without a database query.
                if (bemenet.Length < 3)
                {
                    // CurrentDispatcher is the calling thread's dispatcher, the one that owns this
                    // object, so Invoke runs the action synchronously before returning.
                    System.Windows.Threading.Dispatcher.CurrentDispatcher.Invoke(() =>
                    {
                        System.Windows.Data.CollectionViewSource collectionviewsource = new System.Windows.Data.CollectionViewSource();
                        collectionviewsource.Source = null;
                        d.SetValue(PartnerKereses_ByNev_ItemsSourceProperty, collectionviewsource);
                    });
                    return;
                }

                // The role is read now, so a role change during the 500 ms wait does not affect
                // this search.
                var cimTipus = (CimadatTipus)d.GetValue(CimadatTipusProperty);

                // The timer is static, so it is shared by every Partner instance; a new keystroke
                // cancels the pending search in any instance and clears the results of the
                // instance being typed into.
                if (_partnerKeresesTimer != null)
                {
                    _partnerKeresesTimer.Stop();
                    _partnerKeresesTimer = null;
                    System.Windows.Data.CollectionViewSource collectionviewsource = new System.Windows.Data.CollectionViewSource();
                    collectionviewsource.Source = null;
                    d.SetValue(PartnerKereses_ByNev_ItemsSourceProperty, collectionviewsource);
                }
                _partnerKeresesTimer = new System.Windows.Threading.DispatcherTimer();
                _partnerKeresesTimer.Interval = new TimeSpan(0, 0, 0, 0, 500);
                // The lambda captures bemenet and d from this call, so a tick always searches the
                // text that started this timer for the instance that started it.
                _partnerKeresesTimer.Tick += (obj, arg) =>
                {
                    // The timer is stopped and forgotten first, so each timer searches once.
                    _partnerKeresesTimer.Stop();
                    _partnerKeresesTimer = null;
                    IList<PartnerKeresesItem> KeresesreIlleszkedoPartnerek = new List<PartnerKeresesItem>();
                    if (!String.IsNullOrEmpty(bemenet))
                    {
                        using (PartnerAdatokManager cimManager = new PartnerAdatokManager(false))
                        {
                            // Each returned address becomes its own result item.
                            foreach (CimekEntity cim in cimManager.SearchCimek(bemenet))
                            {
                                bool probalomHozzaadni = false;
                                switch (cimTipus)
                                {
                                    case CimadatTipus.NemMeghatarozott:
                                    case CimadatTipus.Cimzett:
                                        probalomHozzaadni = true;
                                        break;
                                    // Same sender filter as in the code lookup: only HA and RA
                                    // addresses are kept.
                                    case CimadatTipus.Felado:
                                        switch (cim.KezbesitesiMod)
                                        {
                                            case "HA":
                                            case "RA":
                                                probalomHozzaadni = true;
                                                break;
                                            default:
                                                break;
                                        }
                                        break;
                                }
                                if (probalomHozzaadni)
                                {
                                    PartnerKeresesItem partnerKereses = new PartnerKeresesItem();
                                    partnerKereses.CimEntity = cim;
                                    KeresesreIlleszkedoPartnerek.Add(partnerKereses);
                                }
                            }
                        }
                    }
                    System.Windows.Threading.Dispatcher.CurrentDispatcher.Invoke(() =>
                    {
                        System.Windows.Data.CollectionViewSource collectionviewsource = new System.Windows.Data.CollectionViewSource();
                        collectionviewsource.Source = KeresesreIlleszkedoPartnerek;
                        d.SetValue(PartnerKereses_ByNev_ItemsSourceProperty, collectionviewsource);
                    });
                };
                _partnerKeresesTimer.Start();
            }
            /// <summary>
            /// Loads the partner and the exact address of the picked result; clearing the selection
            /// does nothing.
            /// </summary>
            public static void OnPartnerKereses_ByNev_SelectedItemPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                if (e.NewValue != null)
                {
                    (d as Partner).SetPartnerEsCimadat((e.NewValue as PartnerKeresesItem).CimEntity.Partner, (e.NewValue as PartnerKeresesItem).CimEntity);
                }
            }
            /// <summary>
            /// Same as a name-search pick, then blanks the name-search text, which clears the name
            /// results because the text is now shorter than three characters.
            /// </summary>
            public static void OnPartnerKereses_ByKod_SelectedItemPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                if (e.NewValue != null)
                {
                    (d as Partner).SetPartnerEsCimadat((e.NewValue as PartnerKeresesItem).CimEntity.Partner, (e.NewValue as PartnerKeresesItem).CimEntity);
                    (d as Partner).SetValue(PartnerKereses_ByNev_SearchTextProperty, "");
                }
            }

            /// <summary>
            /// Rebuilds the list of addresses offered for the selected mode. Each path assigns a
            /// new list, which triggers the automatic selection in
            /// OnValaszthatoCimadatokPropertyChanged. A null mode yields an empty list.
            /// </summary>
            public static void OnKivalasztottSzallitasiModPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                long partnerId;
                String kivalasztottKezbesitesiMod;

                IList<ValaszthatoCimadat> valaszthatoCimadatok = new List<ValaszthatoCimadat>();
                if (e.NewValue != null)
                {
                    // Read only when a mode is set; a partnerId of 0 skips the database query
                    // below.
                    partnerId = (long)d.GetValue(PartnerIdProperty);
                    kivalasztottKezbesitesiMod = (e.NewValue as SzallitasiMod).SzallitasiModKod();

                    switch ((d as Partner).AktualisUzemmod)
                    {
                        // In Modositas the one entry is the address being edited, converted to the
                        // new mode. Moving into a pickup mode clears the street, house number,
                        // type and note; moving into a home mode clears the point name.
                        case Uzemmod.Modositas:

                            switch ((e.NewValue as SzallitasiMod).SzallitasiModKod())
                            {
                                case "HA":
                                case "RA":
                                    if ((d as Partner).Cimadat != null)
                                    {
                                        CimekEntity cimadatTemp = (d as Partner).Cimadat.GetCimEntity();
                                        switch (cimadatTemp.KezbesitesiMod)
                                        {
                                            case "HA":
                                            case "RA":
                                                cimadatTemp.KezbesitesiMod = kivalasztottKezbesitesiMod;
                                                // An address switching between HA and RA keeps all
                                                // its fields; only the code changes.
                                                valaszthatoCimadatok.Add(new ValaszthatoCimadat(cimadatTemp.Id, cimadatTemp.CimadatDisplayText(), cimadatTemp));
                                                break;
                                            default:
                                                cimadatTemp.Megnevezes = "";
                                                cimadatTemp.KezbesitesiMod = kivalasztottKezbesitesiMod;
                                                valaszthatoCimadatok.Add(new ValaszthatoCimadat(cimadatTemp.Id, cimadatTemp.CimadatDisplayText(), cimadatTemp));
                                                break;
                                        }
                                    }
                                    else
                                    {
                                        // Without a Cimadat, the only entry has Id 0 and no
                                        // entity, which the Modositas branch of
                                        // OnKivalasztottCimadatPropertyChanged skips, so the
                                        // Cimadat stays null.
                                        valaszthatoCimadatok.Add(new ValaszthatoCimadat(0, "", null));
                                    }
                                    break;
                                case "PM":
                                case "CS":
                                case "PP":
                                    if ((d as Partner).Cimadat != null)
                                    {
                                        CimekEntity cimadatTemp = (d as Partner).Cimadat.GetCimEntity();
                                        switch (cimadatTemp.KezbesitesiMod)
                                        {
                                            case "PM":
                                            case "CS":
                                            case "PP":
                                                cimadatTemp.KezbesitesiMod = kivalasztottKezbesitesiMod;
                                                valaszthatoCimadatok.Add(new ValaszthatoCimadat(cimadatTemp.Id, cimadatTemp.CimadatDisplayText(), cimadatTemp));
                                                break;
                                            default:
                                                cimadatTemp.Hazszam = "";
                                                cimadatTemp.Megjegyzes = "";
                                                cimadatTemp.Jelleg = "";
                                                cimadatTemp.KezbesitesiMod = kivalasztottKezbesitesiMod;
                                                cimadatTemp.KozteruletNev = "";

                                                valaszthatoCimadatok.Add(new ValaszthatoCimadat(cimadatTemp.Id, cimadatTemp.CimadatDisplayText(), cimadatTemp));
                                                break;
                                        }
                                    }
                                    else
                                    {
                                        valaszthatoCimadatok.Add(new ValaszthatoCimadat(0, "", null));
                                    }
                                    break;
                                default:
                                    break;
                            }
                            break;
                        case Uzemmod.ImportPartnerModositas:
                            // Import always offers one blank entry; the selection callback builds
                            // the Cimadat from ImportCimadat, not from this entry.
                            valaszthatoCimadatok.Add(new ValaszthatoCimadat(0, "", null));
                            break;
                        case Uzemmod.UjCimRogzites:
                            // The only entry carries the UjCimadat label and no entity. The
                            // default branch of the selection callback looks up Id 0, and when
                            // that finds nothing it builds an empty Cimadat.
                            valaszthatoCimadatok.Add(new ValaszthatoCimadat(0, Lokalizacio.Instance.GetUIString("UjCimadat"), null));
                            break;
                        default:
                            using (PartnerAdatokManager cimManager = new PartnerAdatokManager(false))
                            {
                                if (partnerId != 0)
                                {
                                    foreach (CimekEntity cim in cimManager.GetCimek(partnerId, kivalasztottKezbesitesiMod))
                                    {
                                        valaszthatoCimadatok.Add(new ValaszthatoCimadat(cim.Id, cim.CimadatDisplayText(), cim));
                                    }
                                }
                                // Every mode other than Modositas gets a trailing "new address"
                                // entry with Id 0 and no entity.
                                if ((d as Partner).AktualisUzemmod != Uzemmod.Modositas)
                                    valaszthatoCimadatok.Add(new ValaszthatoCimadat(0, Lokalizacio.Instance.GetUIString("UjCimadat"), null));
                            }
                            break;
                    }
                }
                // Assigned even for a null mode, so the list always matches the current mode.
                d.SetValue(ValaszthatoCimadatokProperty, valaszthatoCimadatok);
                (d as Partner).RaiseEvent_PartnerChanged();
            }
            /// <summary>
            /// Example: a partner with two saved HA addresses gives three entries, so nothing is
            /// preselected and the user must choose.
            /// </summary>
            public static void OnValaszthatoCimadatokPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                Partner PartnerVM = d as Partner;
                if (PartnerVM != null)
                {
                    // Count 1 or 2 covers a single saved address, optionally followed by the "new
                    // address" entry; either way the first entry is selected automatically. Longer
                    // lists leave the choice to the user.
                    if (PartnerVM.ValaszthatoCimadatok.Count() == 1 || PartnerVM.ValaszthatoCimadatok.Count() == 2)
                    {
                        PartnerVM.KivalasztottCimadat = PartnerVM.ValaszthatoCimadatok[0];
                    }
                    else
                    {
                        if (PartnerVM.KivalasztottCimadat != null)
                            PartnerVM.KivalasztottCimadat = null;
                    }
                }
            }

            /// <summary>
            /// Creates a fresh Cimadat for the chosen entry, subscribes to it and raises
            /// CimadatChanged once, so listeners see the new address; clearing the choice sets
            /// Cimadat to null. The values come from the entry's entity in Modositas, from
            /// ImportCimadat in import, and otherwise from the saved address reloaded by Id.
            /// </summary>
            public static void OnKivalasztottCimadatPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
                if (e.NewValue == null)
                {
                    d.SetValue(CimadatProperty, null);
                    return;
                }
                Cimadat cimClassViewModel;
                CimekEntity customerEntity;
                String kivalasztottKezbesitesiMod = null;

                Partner partner = (Partner)d;

                ValaszthatoCimadat cimadatKivalasztva = e.NewValue as ValaszthatoCimadat;

                switch (partner.AktualisUzemmod)
                {
                    case Uzemmod.Modositas:
                        customerEntity = cimadatKivalasztva.CimekEntity;
                        if (customerEntity != null)
                        {
                            // Needs a selected mode; the new Cimadat takes the mode's code,
                            // matching the conversion done when the list was built.
                            kivalasztottKezbesitesiMod = partner.KivalasztottSzallitasiMod.SzallitasiModKod();
                            cimClassViewModel = new Cimadat(customerEntity, kivalasztottKezbesitesiMod);

                            d.SetValue(CimadatProperty, cimClassViewModel);
                            cimClassViewModel.CimadatChanged += partner.OnCimadatChanged;
                            cimClassViewModel.RaiseEvent_CimadatChanged();
                        }
                        break;
                    case Uzemmod.ImportPartnerModositas:
                        {
                            kivalasztottKezbesitesiMod = partner.KivalasztottSzallitasiMod.SzallitasiModKod();

                            switch (kivalasztottKezbesitesiMod)
                            {
                                case "HA":
                                case "RA":
                                case "CS":
                                case "PP":

                                    cimClassViewModel = new Cimadat(partner.ImportCimadat, kivalasztottKezbesitesiMod);
                                    break;
                                // For post-office pickup only the postcode and settlement are
                                // carried over from the imported address, so the rest of Cimadat
                                // starts empty and the office is chosen again.
                                case "PM":

                                    CimekEntity tempCimadat = new CimekEntity();
                                    tempCimadat.Irsz = partner.ImportCimadat.Irsz;
                                    tempCimadat.Telepules = partner.ImportCimadat.Telepules;
                                    cimClassViewModel = new Cimadat(tempCimadat, kivalasztottKezbesitesiMod);
                                    break;
                                default:
                                    cimClassViewModel = new Cimadat(partner.ImportCimadat, kivalasztottKezbesitesiMod);
                                    break;
                            }
                            d.SetValue(CimadatProperty, cimClassViewModel);
                            cimClassViewModel.CimadatChanged += partner.OnCimadatChanged;
                            cimClassViewModel.RaiseEvent_CimadatChanged();

                            // Raised only here, so import screens can revalidate once the imported
                            // address has been rebuilt for the selected mode.
                            partner.OnNeedRevalidationOnImport();
                        }
                        break;
                    default:
                        using (PartnerAdatokManager cimManager = new PartnerAdatokManager(false))
                        {
                            long idValaszthatoCimadat = cimadatKivalasztva.Id;
                            // The address is read again from the database by Id, so the Cimadat
                            // shows the stored values rather than the list entry's copy.
                            customerEntity = cimManager.GetCim(idValaszthatoCimadat);

                            if (customerEntity != null)
                            {
                                // A saved address keeps its own delivery code; the new-address
                                // entry instead takes the code of the selected mode.
                                kivalasztottKezbesitesiMod = customerEntity.KezbesitesiMod;
                            }
                            //Ha kiválasztott egy alapból nem létezőt, hanem a "+ Új cím"-et, akkor üres jön vissza a getcim
                            else
                            {
                                customerEntity = cimadatKivalasztva.CimekEntity;
                                kivalasztottKezbesitesiMod = partner.KivalasztottSzallitasiMod.SzallitasiModKod();
                            }
                            cimClassViewModel = new Cimadat(customerEntity, kivalasztottKezbesitesiMod);
                            d.SetValue(CimadatProperty, cimClassViewModel);
                            cimClassViewModel.CimadatChanged += partner.OnCimadatChanged;
                            cimClassViewModel.RaiseEvent_CimadatChanged();
                        }
                        break;
                }
                // Raised after the switch as well, though the CimadatChanged raise above has
                // already notified once through OnCimadatChanged.
                partner.RaiseEvent_PartnerChanged();
            }
            public static void OnCimadatPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
            {
            }
            #endregion Partner property-k, publikus methodjai
            #region Partner local methodok
            /// <summary>
            /// Builds the shipping modes allowed for the role: all five for a recipient or an
            /// undetermined role, only home delivery and pallet for a sender. It then aligns the
            /// selection with the given address's mode and sets the selector's visibility.
            /// </summary>
            public void ValaszthatoSzallitasiModokBeallitasa(CimekEntity CimekEntity)
            {
                List<SzallitasiMod> valaszthatoSzallitasiModok = new List<SzallitasiMod>();
                switch ((CimadatTipus)this.GetValue(CimadatTipusProperty))
                {
                    case CimadatTipus.NemMeghatarozott:
                    case CimadatTipus.Cimzett:
                        if (AktualisUzemmod == Uzemmod.Modositas)
                        {
                            valaszthatoSzallitasiModok.Add(new SzallitasiMod(SzallitasiModok.Hazhozkezbesites, this.Captions.SzallitasModjaHazhozKezbesitesCaption));
                            valaszthatoSzallitasiModok.Add(new SzallitasiMod(SzallitasiModok.Raklapos, this.Captions.SzallitasModjaRaklaposCaption));
                            valaszthatoSzallitasiModok.Add(new SzallitasiMod(SzallitasiModok.PostanMarado, this.Captions.SzallitasModjaPostanMaradoCaption));
                            valaszthatoSzallitasiModok.Add(new SzallitasiMod(SzallitasiModok.Telvotia, this.Captions.SzallitasModjaTelvoTiaCaption));
                            valaszthatoSzallitasiModok.Add(new SzallitasiMod(SzallitasiModok.CsomagAutomata, this.Captions.SzallitasModjaCsomagautomataCaption));
                        }
                        else
                        {
                            valaszthatoSzallitasiModok.Add(new SzallitasiMod(SzallitasiModok.Hazhozkezbesites, this.Captions.SzallitasModjaHazhozKezbesitesCaption));
                            valaszthatoSzallitasiModok.Add(new SzallitasiMod(SzallitasiModok.Raklapos, this.Captions.SzallitasModjaRaklaposCaption));
                            valaszthatoSzallitasiModok.Add(new SzallitasiMod(SzallitasiModok.PostanMarado, this.Captions.SzallitasModjaPostanMaradoCaption));
                            valaszthatoSzallitasiModok.Add(new SzallitasiMod(SzallitasiModok.Telvotia, this.Captions.SzallitasModjaTelvoTiaCaption));
                            valaszthatoSzallitasiModok.Add(new SzallitasiMod(SzallitasiModok.CsomagAutomata, this.Captions.SzallitasModjaCsomagautomataCaption));
                        }
                        break;
                    case CimadatTipus.Felado:
                        valaszthatoSzallitasiModok.Add(new SzallitasiMod(SzallitasiModok.Hazhozkezbesites, this.Captions.SzallitasModjaHazhozKezbesitesCaption));
                        valaszthatoSzallitasiModok.Add(new SzallitasiMod(SzallitasiModok.Raklapos, this.Captions.SzallitasModjaRaklaposCaption));
                        break;
                }

                // The list is stored before the selection is adjusted, so the selection always
                // refers to an item of the new list.
                this.SetValue(ValaszthatoSzallitasiModokProperty, valaszthatoSzallitasiModok);
                KivalasztottSzallitasiModHozzaigazitasaValaszthatokhoz(CimekEntity, valaszthatoSzallitasiModok);

                switch ((CimadatTipus)this.GetValue(CimadatTipusProperty))
                {
                    case CimadatTipus.NemMeghatarozott:
                    case CimadatTipus.Cimzett:
                        ValaszthatoSzallitasiModokVisibility = Visibility.Visible;
                        break;
                    case CimadatTipus.Felado:
                        // A sender is always given the first allowed mode (home delivery) and the
                        // selector is hidden, so a mode taken from CimekEntity is overwritten.
                        this.KivalasztottSzallitasiMod = this.ValaszthatoSzallitasiModok[0];
                        ValaszthatoSzallitasiModokVisibility = Visibility.Collapsed;
                        break;
                }
            }
            /// <summary>
            /// Example: an address with code "PM" under a sender finds no match among HA and RA, so
            /// HA, the first item, is selected.
            /// </summary>
            private void KivalasztottSzallitasiModHozzaigazitasaValaszthatokhoz(CimekEntity cimekEntity, List<SzallitasiMod> valaszthatoSzallitasiModok)
            {
                if (valaszthatoSzallitasiModok != null)
                {
                    if (valaszthatoSzallitasiModok.Any())
                    {
                        SzallitasiMod szallMod = null;
                        if (cimekEntity != null)
                            szallMod = valaszthatoSzallitasiModok.FirstOrDefault(x => x.SzallitasiModKod() == cimekEntity.KezbesitesiMod);
                        // The entity's delivery mode is kept when it is in the allowed list;
                        // otherwise the first allowed mode is used.
                        if (szallMod != null)
                        {
                            KivalasztottSzallitasiMod = szallMod;
                        }
                        else
                        {
                            KivalasztottSzallitasiMod = valaszthatoSzallitasiModok[0];
                        }
                    }
                }
            }
            /// <summary>
            /// Plain flag with no notification. The outer view model clears it at construction, and
            /// the code callback clears it after each edit-mode change.
            /// </summary>
            public bool IsPartnerkodBlocked { get; set; }
            /// <summary>
            /// Loads a partner and, optionally, a specific address. The partner fields are written
            /// first, with PartnerKod last. Then, if an address is given or can be taken from the
            /// partner's own list, the matching shipping mode is selected, which rebuilds the
            /// address list. Finally the matching entry is selected, or a standalone Cimadat is
            /// built.
            /// </summary>
            private void SetPartnerEsCimadat(PartnerEntity PartnerEntity, CimekEntity CimekEntity)
            {
                Console.WriteLine("SetPartnerEsCimadat()");
                
                // Re-entrancy guard: setting PartnerKod, the shipping mode and the address below
                // fires property-changed callbacks that would call back in here or raise
                // PartnerChanged with half-loaded data; RaiseEvent_PartnerChanged is suppressed
                // while the flag is set.
                if (SetPartnerEsCimadatFolyamatban) return;
                SetPartnerEsCimadatFolyamatban = true;
                try
                {
                    // The early return still passes through finally, so a null entity clears the
                    // guard and raises PartnerChanged for the current state.
                    if (PartnerEntity == null) return;

                    this.SetValue(PartnerIdProperty, PartnerEntity.Id);
                    this.SetValue(PartnerNevProperty, PartnerEntity.Nev);
                    this.SetValue(EmailProperty, PartnerEntity.Email);
                    this.SetValue(TelefonszamProperty, PartnerEntity.Telefonszam);
                    this.SetValue(FaxProperty, PartnerEntity.Fax);
                    this.SetValue(SzervezetNevProperty, PartnerEntity.SzervezetNev);
                    // For an international sender without an organisation name, the current user's
                    // name is filled in through the property, so its callback validates as usual.
                    if (nemzetkoziFelado && String.IsNullOrEmpty(SzervezetNev))
                    {
                        SzervezetNev = FelhasznaloEntity.AktualisFelhasznalo.FelhasznaloNev;
                    }
                    // Ugyfeladat values are loaded only when the matching constructor flag allows
                    // it; otherwise the current values stay.
                    if (Ugyfeladat1InicializalasAPartnerTorzsbol)
                    {
                        this.SetValue(Ugyfeladat1Property, PartnerEntity.Ugyfeladat1);
                    }
                    if (Ugyfeladat2InicializalasAPartnerTorzsbol)
                    {
                        this.SetValue(Ugyfeladat2Property, PartnerEntity.Ugyfeladat2);
                    }
                    this.SetValue(PartnerKodProperty, PartnerEntity.PartnerKod);

                    if (CimekEntity == null)
                    {
                        // In these modes a partner given without an address is loaded with no
                        // address. Only Altalanos goes on to pick one of the partner's saved
                        // addresses.
                        switch (AktualisUzemmod)
                        {
                            case Uzemmod.UjCimRogzites:
                            case Uzemmod.Modositas:
                            case Uzemmod.UjPartnerRogzites:
                            case Uzemmod.ImportPartnerModositas:
                            case Uzemmod.Megtekintes:
                                return;
                        }
                        if (PartnerEntity.Cimek == null) return;
                        // With more than one saved address and the mode selector visible, the user
                        // has to choose, so nothing is preloaded; a single address, or a hidden
                        // selector (sender), loads the first address automatically.
                        if (PartnerEntity.Cimek.Count != 1 && (Visibility)GetValue(ValaszthatoSzallitasiModokVisibilityProperty) == Visibility.Visible) return;
                        // Reached for a single address, or for a hidden selector with any count;
                        // zero addresses end here. Example: a sender with three saved addresses
                        // has the selector hidden, so the first of them is loaded.
                        if (PartnerEntity.Cimek.Count == 0) return;
                        //Ha létezik a modositand entitynek legalább 1 címe, akkor betöltjük a címet, hozzá továbblépünk a szállítási módhoz.

                        CimekEntity = PartnerEntity.Cimek.ElementAt(0);
                    }

                    // Clearing the selection sets Cimadat to null through its callback before the
                    // new address is chosen.
                    KivalasztottCimadat = null;
                    // Looks for the mode whose code equals the address's delivery code. If none
                    // matches, for example a pickup code for a sender, the loop ends and no
                    // address is loaded.
                    foreach (SzallitasiMod valasztottSzallitasiMod in this.ValaszthatoSzallitasiModok)
                    {
                        if (valasztottSzallitasiMod.SzallitasiModKod() == CimekEntity.KezbesitesiMod)
                        {
                            // Setting null first forces the property-changed callback to run even
                            // when the same mode is reselected, so ValaszthatoCimadatok is rebuilt
                            // for this partner's PartnerId.
                            this.KivalasztottSzallitasiMod = null;
                            this.KivalasztottSzallitasiMod = valasztottSzallitasiMod;

                            // KivalasztottCimadat may already be set at this point without the
                            // loop below: setting the mode rebuilt the list, and a one- or
                            // two-entry list selects its first entry automatically.
                            if (this.ValaszthatoCimadatok != null)
                            {
                                foreach (ValaszthatoCimadat valaszthatocimadat in this.ValaszthatoCimadatok)
                                {
                                    // The first entry that EgyezoCimadat reports as equal is
                                    // selected, and the selection callback builds the Cimadat.
                                    if (CimekEntity.EgyezoCimadat(valaszthatocimadat.CimekEntity) == true)
                                    {
                                        KivalasztottCimadat = valaszthatocimadat;
                                        break;
                                    }
                                }
                            }
                            // No listed address matched, so a standalone Cimadat is built from the
                            // entity and KivalasztottCimadat stays null.
                            if (KivalasztottCimadat == null)
                            {
                                // This Cimadat is not tied to any list entry, so it is subscribed
                                // here by hand, and its pickup list is rebuilt right away.
                                this.Cimadat = new Cimadat(CimekEntity, CimekEntity.KezbesitesiMod);
                                this.Cimadat.SetValaszthatoTelvoTiaok();
                                this.Cimadat.CimadatChanged += OnCimadatChanged;
                            }
                            else
                            {
                                // The matched entry is not an exact match, so the entity's own
                                // values override it; the pickup point is then reselected by name
                                // because the new list holds new instances.
                                if ((CimekEntity.Irsz != "") && CimekEntity.EgyezoCimadat(KivalasztottCimadat.CimekEntity) == false)
                                {
                                    this.Cimadat = new Cimadat(CimekEntity, CimekEntity.KezbesitesiMod);
                                    this.Cimadat.SetValaszthatoTelvoTiaok();
                                    foreach (var p in this.Cimadat.ValaszthatoTelvoTiaok)
                                    {
                                        if (p.Megnevezes == CimekEntity.Megnevezes)
                                        {
                                            this.Cimadat.KivalasztottTelvoTia = p;
                                            break;
                                        }
                                    }
                                    this.Cimadat.CimadatChanged += OnCimadatChanged;
                                }
                            }
                            break;
                        }
                    }

                }
                finally
                {
                    // The flag is cleared before raising the event, otherwise
                    // RaiseEvent_PartnerChanged would return early and listeners would never see
                    // the loaded partner.
                    SetPartnerEsCimadatFolyamatban = false;
                    RaiseEvent_PartnerChanged();
                }
            }
            /// <summary>
            /// True only while SetPartnerEsCimadat runs; RaiseEvent_PartnerChanged and the
            /// PartnerKod callback check it.
            /// </summary>
            public bool SetPartnerEsCimadatFolyamatban { get; set; }
            public SzallitasiMod KivalasztottSzallitasiMod
            {
                get
                {
                    return (SzallitasiMod)GetValue(Partner.KivalasztottSzallitasiModProperty);
                }
                set
                {
                    // IsDropDownOpened is only ever set to true here and never reset in this
                    // class.
                    if (value != GetValue(Partner.KivalasztottSzallitasiModProperty))
                    {
                        IsDropDownOpened = true;
                    }
                    SetValue(Partner.KivalasztottSzallitasiModProperty, value);
                }
            }
            public bool IsDropDownOpened { get; set; }
            public IList<SzallitasiMod> ValaszthatoSzallitasiModok
            {
                get
                {
                    return (IList<SzallitasiMod>)GetValue(ValaszthatoSzallitasiModokProperty);
                }
                set
                {
                    SetValue(ValaszthatoSzallitasiModokProperty, value);
                }
            }
            public Visibility ValaszthatoSzallitasiModokVisibility
            {
                get
                {
                    return (Visibility)GetValue(ValaszthatoSzallitasiModokVisibilityProperty);
                }
                set
                {
                    this.SetValue(ValaszthatoSzallitasiModokVisibilityProperty, value);
                }
            }
            public ValaszthatoCimadat KivalasztottCimadat
            {
                get
                {
                    return (ValaszthatoCimadat)GetValue(KivalasztottCimadatProperty);
                }
                set
                {
                    this.SetValue(KivalasztottCimadatProperty, value);
                }
            }
            /// <summary>
            /// True when no registered partner has this code, or when the one that has it is the
            /// partner shown here (same PartnerId). Queries the database on every get, and the
            /// finally block disposes the manager even if the lookup throws.
            /// </summary>
            public bool EgyediPartnerKod
            {
                get
                {
                    PartnerAdatokManager Manager = new PartnerAdatokManager(false);
                    PartnerEntity partner;
                    try
                    {
                        partner = Manager.GetPartner_By_PartnerKod(PartnerKod);

                        if (partner != null)
                        {
                            //ellenorzi, hogy a findelt partner a jelenlegi form-on megjelenitett
                            //partner-e vagy más partner-e. Erre azért van szükség, mert ha a Saját partnertörzsből keresek,
                            //és kiválasztok egy Partner-t, akkor a partnerkod változni fog ezen form-on. Ezzel viszont kicsit a partnertörzsben
                            //lévő partnerkod-unikusságot törik.
                            //ha nem ellenorzi ezt, akkor külön-külön bátran rögzíthetünk bennük ugyanolyan partnerkódot
                            //(különféle címeket az adott partnernek (pl.: más email, más név stb.))
                            if (partner.Id != (long)GetValue(PartnerIdProperty))
                            {
                                return false;
                            }
                        }
                        else
                        {
                            return true;
                        }
                        return true;
                    }
                    finally
                    {
                        if (Manager != null)
                            Manager.Dispose();
                    }
                }
            }
            public string PartnerKod
            {
                get
                {
                    return (string)GetValue(PartnerKodProperty);
                }
                set
                {
                    // Partner codes are stored upper-cased; null is kept as null.
                    SetValue(PartnerKodProperty, value == null ? null : value.ToUpper());
                }
            }
            public long PartnerId
            {
                get
                {
                    return (long)GetValue(PartnerIdProperty);
                }
                set
                {
                    SetValue(PartnerIdProperty, value);
                }
            }
            public string PartnerNev
            {
                get
                {
                    return (string)GetValue(PartnerNevProperty);
                }
                set
                {
                    SetValue(PartnerNevProperty, value);
                }
            }
            public string Email
            {
                get
                {
                    return (string)GetValue(EmailProperty);
                }
                set
                {
                    SetValue(EmailProperty, value);
                }
            }
            public string Telefonszam
            {
                get
                {
                    return (string)GetValue(TelefonszamProperty);
                }
                set
                {
                    SetValue(TelefonszamProperty, value);
                }
            }
            public string Fax
            {
                get
                {
                    return (string)GetValue(FaxProperty);
                }
                set
                {
                    SetValue(FaxProperty, value);
                }
            }
            public string SzervezetNev
            {
                get
                {
                    return (string)GetValue(SzervezetNevProperty);
                }
                set
                {
                    SetValue(SzervezetNevProperty, value);
                }
            }
            public string Ugyfeladat1
            {
                get
                {
                    return (string)GetValue(Ugyfeladat1Property);
                }
                set
                {
                    SetValue(Ugyfeladat1Property, value);
                }
            }
            public string Ugyfeladat2
            {
                get
                {
                    return (string)GetValue(Ugyfeladat2Property);
                }
                set
                {
                    SetValue(Ugyfeladat2Property, value);
                }
            }
            public List<ValaszthatoCimadat> ValaszthatoCimadatok
            {
                get
                {
                    return (List<ValaszthatoCimadat>)GetValue(ValaszthatoCimadatokProperty);
                }
                set
                {
                    SetValue(ValaszthatoCimadatokProperty, value);
                }
            }
            public Cimadat Cimadat
            {
                get
                {
                    return (Cimadat)GetValue(CimadatProperty);
                }
                set
                {
                    SetValue(CimadatProperty, value);
                }
            }
            #endregion Partner local methodok

            /// <summary>
            /// Overall validity requires a Cimadat that passes ErvenyesCimadat, partner data valid
            /// for the mode's check type, no parcel-locker contact errors, and a clean Validator
            /// result. The contact checks here use the Cimadat's delivery code, while the Validator
            /// rules use the selected shipping mode.
            /// </summary>
            public bool ErvenyesPartnerEsCimadat()
            {
                bool pa = false;
                if (this.Cimadat != null)
                {
                    if (this.Cimadat.ErvenyesCimadat())
                    {
                        // Maps the mode to a check type. Import uses PartnerImportalas here, while
                        // the PartnerKod rule and the indexer use PartnerImportModositas.
                        Func<Logic.PartnerEllenorzes.EllenorzesTipus> egyediPartnerKodErrorMessageEllenorzesTipus = () =>
                        {
                            switch (AktualisUzemmod)
                            {
                                case Uzemmod.ImportPartnerModositas:
                                    return Logic.PartnerEllenorzes.EllenorzesTipus.PartnerImportalas;
                                case Uzemmod.UjPartnerRogzites:
                                    return Logic.PartnerEllenorzes.EllenorzesTipus.UjPartner;
                                case Uzemmod.Modositas:
                                    return Logic.PartnerEllenorzes.EllenorzesTipus.PartnerModositas;
                                default:
                                    return Logic.PartnerEllenorzes.EllenorzesTipus.PartnerRogzites;
                            }
                        };
                        // Name length limit is 120 characters for an international sender and 150
                        // otherwise; the parcel-locker e-mail and phone checks use the address's
                        // delivery mode.
                        pa = ErvenyesPartnerAdatok(egyediPartnerKodErrorMessageEllenorzesTipus(), nemzetkoziFelado ? 120 : 150) &&
                            String.IsNullOrEmpty(PartnerEllenorzes.CsomagAutomataEmail(this.Email, this.Telefonszam, this.Cimadat.KezbesitesiMod)) &&
                            String.IsNullOrEmpty(PartnerEllenorzes.CsomagAutomataTelefon(this.Telefonszam, this.Email, this.Cimadat.KezbesitesiMod))
                            ;
                    }
                }

                // ValidateAll runs even when the address is missing or invalid, so field errors
                // still refresh; pa stays false in that case.
                var ValidationResult = Validator.ValidateAll();
                return pa && ValidationResult.IsValid;
            }
            /// <summary>
            /// Validates a snapshot built by GetPartnerEntity, which includes the import row
            /// number.
            /// </summary>
            public bool ErvenyesPartnerAdatok(Logic.PartnerEllenorzes.EllenorzesTipus EllenorzesTipus, int partnerNevMaximumHossz)
            {
                return PartnerEllenorzes.ErvenyesPartnerAdat(GetPartnerEntity(), EllenorzesTipus, partnerNevMaximumHossz);
            }

            #region Partner entitybol/entitybe-
            /// <summary>
            /// Unlike the copy made in SavePartnerEsCimadat, this one sets Sorszam from
            /// ImportSorszam, which stays 0 outside import.
            /// </summary>
            private PartnerEntity GetPartnerEntity()
            {
                return new PartnerEntity
                {
                    Email = this.Email,
                    Id = this.PartnerId,
                    Nev = this.PartnerNev,
                    PartnerKod = this.PartnerKod,
                    Telefonszam = this.Telefonszam,
                    Fax = this.Fax,
                    SzervezetNev = this.SzervezetNev,
                    Ugyfeladat1 = this.Ugyfeladat1,
                    Ugyfeladat2 = this.Ugyfeladat2,
                    Sorszam = this.ImportSorszam
                };
            }
            #endregion Partner entitybol/entitybe-

            private string KezmodTelefonEllenorzes()
            {
                // Without a selected mode the contact checks use home delivery ("HA").
                string kezbesitesiMod = "HA";
                if (KivalasztottSzallitasiMod != null)
                {
                    kezbesitesiMod = KivalasztottSzallitasiMod.SzallitasiModKod();
                }
                return PartnerEllenorzes.CsomagAutomataTelefon(this.Telefonszam, this.Email, kezbesitesiMod);
            }
            /// <summary>
            /// Falls back to HA like the phone check when no mode is selected.
            /// </summary>
            private string KezmodEmailEllenorzes()
            {
                string kezbesitesiMod = "HA";
                if (KivalasztottSzallitasiMod != null)
                {
                    kezbesitesiMod = KivalasztottSzallitasiMod.SzallitasiModKod();
                }
                return PartnerEllenorzes.CsomagAutomataEmail(this.Email, this.Telefonszam, kezbesitesiMod);
            }
            /// <summary>
            /// If the form is invalid when the code box loses focus, the lookup runs at once and
            /// also tears down any pending timer; a valid form is left alone.
            /// </summary>
            internal void PartnerKodLostFocus()
            {
                if (!ErvenyesPartnerEsCimadat())
                {
                    PartnerKodPropertyChanged(this, EventArgs.Empty);
                }
            }

            #region Partner ImportPartner validáció
            /// <summary>
            /// Csak import-nál használatos.
            /// </summary>
            private readonly int ImportSorszam;
            /// <summary>
            /// The import address as given. Each mode selection in import builds a new Cimadat from
            /// it, so edits in the form do not flow back into it.
            /// </summary>
            private readonly
            Cimiratkitolto.Model.CimekEntity ImportCimadat;
            /// <summary>
            /// Passed in by the outer view model; used for the shipping-mode names.
            /// </summary>
            readonly Captions Captions;
            #endregion Partner ImportPartner validáció

            #region Partner IDataErrorInfo interface
            public string Error
            {
                get { return String.Empty; }
            }

            /// <summary>
            /// For PartnerKod, Email, Telefonszam, Fax and SzervezetNev a failing rule's message
            /// wins. The name and Ugyfeladat fields have no rule, so only the checks below apply to
            /// them.
            /// </summary>
            public string this[string columnName]
            {
                get
                {
                    string result = null;
                    result = DataErrorInfoAdapter[columnName];
                    // Adapter errors come first; the field checks below run only when the adapter
                    // reports no error for this column.
                    if (String.IsNullOrEmpty(result))
                    {
                        if (columnName == "PartnerKod")
                        {
                            // Length is checked first; uniqueness is checked only when the length
                            // is acceptable, as in the PartnerKod rule in the constructor.
                            result = PartnerEllenorzes.PartnerKodHosszEllenorzesErrorMessage(this.PartnerKod);
                            if (String.IsNullOrEmpty(result))
                            {
                                Func<Uzemmod, Logic.PartnerEllenorzes.EllenorzesTipus> egyediPartnerKodErrorMessageEllenorzesTipus = (uz) =>
                                {
                                    switch (uz)
                                    {
                                        case Uzemmod.UjPartnerRogzites:
                                            return Logic.PartnerEllenorzes.EllenorzesTipus.UjPartner;
                                        case Uzemmod.Modositas:
                                            return Logic.PartnerEllenorzes.EllenorzesTipus.PartnerModositas;
                                        case Uzemmod.ImportPartnerModositas:
                                            return Logic.PartnerEllenorzes.EllenorzesTipus.PartnerImportModositas;
                                        default:
                                            return Logic.PartnerEllenorzes.EllenorzesTipus.PartnerRogzites;
                                    }
                                };

                                result = PartnerEllenorzes.EgyediPartnerKodErrorMessage(this.PartnerKod, this.PartnerId, this.PartnerNev, this.Email, this.Telefonszam, egyediPartnerKodErrorMessageEllenorzesTipus(AktualisUzemmod), ImportSorszam);
                            }
                        }
                        else if (columnName == "PartnerNev")
                        {
                            // Same limit as in ErvenyesPartnerEsCimadat: 120 for an international
                            // sender, 150 otherwise.
                            result = PartnerEllenorzes.PartnerNev(this.PartnerNev, nemzetkoziFelado ? 120 : 150);
                        }
                        else if (columnName == "Email")
                        {
                            // The format check comes first; the delivery-mode contact check runs
                            // only when the format passes.
                            result = PartnerEllenorzes.Email(this.Email);
                            if (String.IsNullOrEmpty(result))
                            {
                                result = this.KezmodEmailEllenorzes();
                            }
                        }
                        else if (columnName == "Telefonszam")
                        {
                            result = PartnerEllenorzes.Telefonszam(this.Telefonszam);
                            if (String.IsNullOrEmpty(result))
                            {
                                result = this.KezmodTelefonEllenorzes();
                            }
                        }
                        else if (columnName == "Fax")
                        {
                            result = PartnerEllenorzes.Fax(this.Fax);
                        }
                        else if (columnName == "SzervezetNev")
                        {
                            result = PartnerEllenorzes.SzervezetNev(this.SzervezetNev);
                        }
                        else if (columnName == "Ugyfeladat1")
                        {
                            result = PartnerEllenorzes.Ugyfeladat1(this.Ugyfeladat1);
                        }
                        else if (columnName == "Ugyfeladat2")
                        {
                            result = PartnerEllenorzes.Ugyfeladat2(this.Ugyfeladat2);
                        }
                    }
                    return result;
                }
            }
            #endregion Partner IDataErrorInfo interface

            #region Partner INotifyPropertyChanged Members
            public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
            protected void OnPropertyChanged(string name)
            {
                System.ComponentModel.PropertyChangedEventHandler handler = PropertyChanged;
                if (handler != null)
                {
                    handler(this, new System.ComponentModel.PropertyChangedEventArgs(name));
                }
            }
            #endregion Partner INotifyPropertyChanged Members

            #region Partner ValidationBlokk
            /// <summary>
            /// The order is significant. Flags and Validator rules come first, then mode, Captions
            /// and role (the role callback needs Captions), then import data or register matching,
            /// the shipping-mode list, and finally loading the entities through
            /// SetPartnerEsCimadat.
            /// </summary>
            public Partner(CimadatTipus CimadatTipusa, Captions Captions, Uzemmod Uzemmod, PartnerEntity PartnerEntity, CimekEntity CimekEntity, bool Ugyfeladat1InicializalasAPartnerTorzsbol, bool Ugyfeladat2InicializalasAPartnerTorzsbol, bool NemzetkoziFelado)
            {
                nemzetkoziFelado = NemzetkoziFelado;
                this.Ugyfeladat1InicializalasAPartnerTorzsbol = Ugyfeladat1InicializalasAPartnerTorzsbol;
                this.Ugyfeladat2InicializalasAPartnerTorzsbol = Ugyfeladat2InicializalasAPartnerTorzsbol;
                // The rules must exist before any property is set, because the field callbacks
                // call Validator.ValidateAll.
                Validator = new ValidationHelper();

                DataErrorInfoAdapter = new MvvmValidation.DataErrorInfoAdapter(Validator);

                // The MvvmValidation rules cover only code, e-mail, phone, fax and organisation
                // name; the other fields are checked through the IDataErrorInfo indexer.
                Validator.AddRule(() => (this.PartnerKod), () =>
                {
                    string partnerKodErrorMessage = PartnerEllenorzes.PartnerKodHosszEllenorzesErrorMessage(this.PartnerKod);
                    if (String.IsNullOrEmpty(partnerKodErrorMessage))
                    {
                        Func<Uzemmod, Logic.PartnerEllenorzes.EllenorzesTipus> egyediPartnerKodErrorMessageEllenorzesTipus = (uz) =>
                        {
                            switch (uz)
                            {
                                case Uzemmod.Modositas:
                                    return Logic.PartnerEllenorzes.EllenorzesTipus.PartnerModositas;
                                case Uzemmod.UjPartnerRogzites:
                                    return Logic.PartnerEllenorzes.EllenorzesTipus.UjPartner;
                                case Uzemmod.ImportPartnerModositas:
                                    return Logic.PartnerEllenorzes.EllenorzesTipus.PartnerImportModositas;
                                default:
                                    return Logic.PartnerEllenorzes.EllenorzesTipus.PartnerRogzites;
                            }
                        };
                        partnerKodErrorMessage = PartnerEllenorzes.EgyediPartnerKodErrorMessage(this.PartnerKod, this.PartnerId, this.PartnerNev, this.Email, this.Telefonszam, egyediPartnerKodErrorMessageEllenorzesTipus(AktualisUzemmod), ImportSorszam);
                    }
                    if (String.IsNullOrEmpty(partnerKodErrorMessage))
                    {
                        return new RuleResult();
                    }

                    // Assert(false, message) turns any non-empty message into a failed rule.
                    return RuleResult.Assert(false, partnerKodErrorMessage);
                });
                // The e-mail and phone rules run only the delivery-mode checks; plain format
                // errors come from the indexer.
                Validator.AddRule(() => (this.Email), () =>
                {
                    var x = this.KezmodEmailEllenorzes() ;

                    if (String.IsNullOrEmpty(x))
                    {
                        return new RuleResult();
                    }

                    return RuleResult.Assert(false, x);
                });
                Validator.AddRule(() => (this.Telefonszam), () =>
                {
                    var x = KezmodTelefonEllenorzes();
                    
                    if (String.IsNullOrEmpty(x))
                    {
                        return new RuleResult();
                    }

                    return RuleResult.Assert(false, x);
                });
                Validator.AddRule(() => (this.Fax), () =>
                {
                    if (String.IsNullOrEmpty(PartnerEllenorzes.Fax(this.Fax)))
                    {
                        return new RuleResult();
                    }

                    return RuleResult.Assert(false, PartnerEllenorzes.Fax(this.Fax));
                });
                Validator.AddRule(() => (this.SzervezetNev), () =>
                {
                    if (String.IsNullOrEmpty(PartnerEllenorzes.SzervezetNev(this.SzervezetNev)))
                    {
                        return new RuleResult();
                    }

                    return RuleResult.Assert(false, PartnerEllenorzes.SzervezetNev(this.SzervezetNev));
                });

                #region Partner konstruktor
                //AKTUÁLIS ÉRTÉKEK BEÁLLITÁSA
                this.AktualisUzemmod = Uzemmod;
                this.Captions = Captions;
                // The role callback fires only when the role differs from the default
                // NemMeghatarozott; the explicit call below builds the modes in every case.
                this.SetValue(CimadatTipusProperty, CimadatTipusa);

                // Import mode keeps the incoming address and row number; GetPartnerEntity sends
                // ImportSorszam on so that validation can refer to the imported row.
                if (Uzemmod == Uzemmod.ImportPartnerModositas)
                {
                    // ImportPartnerModositas requires a non-null PartnerEntity, since its Sorszam
                    // is read.
                    ImportCimadat = CimekEntity;
                    ImportSorszam = PartnerEntity.Sorszam;
                }
                else if (Uzemmod == Uzemmod.Altalanos)
                {
                    PartnerAdatokManager pm = new PartnerAdatokManager(false);
                    if(PartnerEntity != null)
                    {
                        // An unsaved partner that has a name is matched against the register by
                        // name, e-mail, phone and code, so saving reuses the existing row.
                        if (PartnerEntity.Id == 0 && !string.IsNullOrEmpty(PartnerEntity.Nev))
                        {
                            PartnerEntity temppartner = pm.GetPartner_By_Nev_Email_Telefon_PartnerKod(PartnerEntity.Nev, PartnerEntity.Email, PartnerEntity.Telefonszam, PartnerEntity.PartnerKod);
                            if (temppartner != null)
                            {
                                PartnerEntity.Id = temppartner.Id;
                            }
                        }
                        // These writes change the caller's PartnerEntity and CimekEntity objects:
                        // the address is tied to the known partner, overwriting a different
                        // PartnerId.
                        if(PartnerEntity.Id != 0 && CimekEntity != null)
                        {
                            if(CimekEntity.PartnerId != PartnerEntity.Id)
                            {
                                CimekEntity.PartnerId = PartnerEntity.Id;
                            }
                            // A new address is likewise matched to an identical saved one; the Id
                            // stays 0 when GetLetezoCimId finds none.
                            if(CimekEntity.Id == 0)
                            {
                                var cimekId = pm.GetLetezoCimId(CimekEntity);
                                if(cimekId != 0)
                                {
                                    CimekEntity.Id = cimekId;
                                }
                            }
                        }
                    }
                }
                ValaszthatoSzallitasiModokBeallitasa(CimekEntity);
                // A new partner defaults to home delivery no matter what
                // ValaszthatoSzallitasiModokBeallitasa chose.
                if (AktualisUzemmod == Uzemmod.UjPartnerRogzites)
                {
                    foreach (SzallitasiMod sz in ValaszthatoSzallitasiModok)
                    {
                        if (sz.SzallitasiModKod() == "HA")
                        {
                            KivalasztottSzallitasiMod = sz;
                        }
                    }
                }

                // Without a partner entity only the name is set to "", which runs the name
                // callback and the Validator once.
                if (PartnerEntity == null)
                {
                    this.SetValue(PartnerNevProperty, "");
                }
                else
                {
                    SetPartnerEsCimadat(PartnerEntity, CimekEntity);
                }
                #endregion Partner konstruktor
            }
            #endregion Partner ValidationBlokk
        }
        /// <summary>
        /// Snapshot handed to PartnerChanged listeners. Building one runs the full validation
        /// through ErvenyesPartnerEsCimadat.
        /// </summary>
        public class PartnerChangedEventArgs : EventArgs
        {
            public Logic.Partner Partner;
            /// <summary>
            /// Delivery code of the selected shipping mode; it is set only for a valid partner.
            /// </summary>
            public String KivalasztottKezbesitesiMod;
            public PartnerChangedEventArgs(Partner Partner)
            {
                if (Partner == null)
                {
                    this.Partner = null;
                    return;
                }

                // Only a valid partner and address produce a Logic.Partner; Megtekintes counts as
                // valid without checks. A null Partner in the event means the current input is
                // invalid.
                bool ervenyesPartne = false;
                switch (Partner.AktualisUzemmod)
                {
                    case Uzemmod.Altalanos:
                    case Uzemmod.UjPartnerRogzites:
                    case Uzemmod.ImportPartnerModositas:
                        ervenyesPartne = Partner.ErvenyesPartnerEsCimadat();
                        break;
                    case Uzemmod.UjCimRogzites:
                    case Uzemmod.Modositas:
                        ervenyesPartne = Partner.ErvenyesPartnerEsCimadat();
                        break;
                    case Uzemmod.Megtekintes:
                        ervenyesPartne = true;
                        break;
                }

                if(ervenyesPartne)
                {
                    // Built from a null entity and then filled field by field from the view model.
                    this.Partner = new Logic.Partner((PartnerEntity)null);
                    this.Partner.Id = (long)Partner.GetValue(ucPartnerAdatokViewModel.Partner.PartnerIdProperty);
                    this.Partner.PartnerKod = Partner.PartnerKod;
                    this.Partner.Nev = Partner.PartnerNev;
                    this.Partner.Email = Partner.Email;
                    this.Partner.Telefonszam = Partner.Telefonszam;
                    this.Partner.Fax = Partner.Fax;
                    this.Partner.SzervezetNev = Partner.SzervezetNev;
                    this.Partner.Ugyfeladat1 = Partner.Ugyfeladat1;
                    this.Partner.Ugyfeladat2 = Partner.Ugyfeladat2;
                    switch (Partner.AktualisUzemmod)
                    {
                        case Uzemmod.Megtekintes:
                        case Uzemmod.Modositas:
                        case Uzemmod.UjCimRogzites:
                        case Uzemmod.ImportPartnerModositas:
                        case Uzemmod.UjPartnerRogzites:
                        case Uzemmod.Altalanos:
                            // Needs a selected mode and a Cimadat; a valid partner always has a
                            // Cimadat because ErvenyesPartnerEsCimadat returns false without one.
                            this.KivalasztottKezbesitesiMod = Partner.KivalasztottSzallitasiMod.SzallitasiModKod();
                            this.Partner.KivalasztottCim = new CimekEntity
                            {
                                Id = (long)Partner.Cimadat.GetValue(Cimadat.IdProperty),
                                KezbesitesiMod = Partner.Cimadat.KezbesitesiMod,
                                Irsz = Partner.Cimadat.Iranyitoszam,
                                Telepules = Partner.Cimadat.Telepules,
                                KozteruletNev = Partner.Cimadat.KozteruletNev,
                                Jelleg = Partner.Cimadat.KozteruletJelleg,
                                Hazszam = Partner.Cimadat.Hazszam,
                                Megnevezes = Partner.Cimadat.TelvoTia,
                                Megjegyzes = Partner.Cimadat.Megjegyzes
                            };
                            break;
                    }
                }
                else
                {
                    this.Partner = null;
                }
            }
        }
        /// <summary>
        /// Search-result row wrapping one address. Every text property reads through
        /// CimEntity.Partner, so an item needs an address with its partner loaded.
        /// </summary>
        public class PartnerKeresesItem : DependencyObject
        {
            public static DependencyProperty CimEntityProperty = DependencyProperty.Register("CimEntity", typeof(CimekEntity), typeof(PartnerKeresesItem));
            public CimekEntity CimEntity
            {
                get
                {
                    return (CimekEntity)GetValue(CimEntityProperty);
                }
                set
                {
                    SetValue(CimEntityProperty, value);
                }
            }
            public string Cim
            {
                get
                {
                    return CimEntity.CimadatDisplayText();
                }
            }
            public string PartnerKod
            {
                get
                {
                    return this.CimEntity.Partner.PartnerKod;
                }
            }
            /// <summary>
            /// Example: name "Name", e-mail "a@b", phone "123" and address text "X" give "Name
            /// [a@b] (123) (X)"; empty parts are left out together with their brackets.
            /// </summary>
            public string DisplayText
            {
                get
                {
                    string result = this.CimEntity.Partner.Nev;
                    if (!String.IsNullOrEmpty((this.CimEntity.Partner.Email)))
                        result = String.Format("{0} [{1}]", result, this.CimEntity.Partner.Email);

                    if (!String.IsNullOrEmpty((this.CimEntity.Partner.Telefonszam)))
                        result = String.Format("{0} ({1})", result, this.CimEntity.Partner.Telefonszam);

                    if (!String.IsNullOrEmpty((this.CimEntity.CimadatDisplayText())))
                        result = String.Format("{0} ({1})", result, this.CimEntity.CimadatDisplayText());

                    return result;
                }
            }

            /// <summary>
            /// Kereséshez kimaradtak a Kezbesitesimod, jelleg, TelvoTia (bosszantják a keresés, és a felhasználó a névből/telszámból tudja azonosítani), PartnerKod
            /// </summary>
            public string PartnerNevEmailTelefonszam
            {
                // Same as DisplayText without the address part.
                get
                {
                    string result = this.CimEntity.Partner.Nev;
                    if (!String.IsNullOrEmpty((this.CimEntity.Partner.Email)))
                        result = String.Format("{0} [{1}]", result, this.CimEntity.Partner.Email);

                    if (!String.IsNullOrEmpty((this.CimEntity.Partner.Telefonszam)))
                        result = String.Format("{0} ({1})", result, this.CimEntity.Partner.Telefonszam);

                    return result;
                }
            }
        }
        /// <summary>
        /// One shipping mode: the enum value stored as an int plus a display name, with conversions
        /// between the enum and the two-letter codes.
        /// </summary>
        public class SzallitasiMod : DependencyObject
        {
            public static DependencyProperty IdProperty = DependencyProperty.Register("Id", typeof(int), typeof(SzallitasiMod));
            public static DependencyProperty MegnevezesProperty = DependencyProperty.Register("Megnevezes", typeof(string), typeof(SzallitasiMod));
            public SzallitasiMod(Partner.SzallitasiModok Id, String Megnevezes)
            {
                this.SetValue(IdProperty, (int)Id);
                this.SetValue(MegnevezesProperty, Megnevezes);
            }
            public Partner.SzallitasiModok SzallMod
            {
                get
                {
                    return (Partner.SzallitasiModok)this.GetValue(IdProperty);
                }
            }
            public static IEnumerable<Partner.SzallitasiModok> SzallModFromString(IEnumerable<string> szallMod)
            {
                var lista = new List<Partner.SzallitasiModok>();
                // GroupBy removes duplicates, so each mode appears once; unknown codes throw.
                foreach (var mod in szallMod.GroupBy(sz => sz).Select(g => g.Key))
                {
                    lista.Add(SzallModFromString(mod));
                }

                return lista;
            }
            /// <summary>
            /// Code to enum; PP maps to Telvotia. Anything else, including null or lower-case
            /// codes, throws.
            /// </summary>
            public static Partner.SzallitasiModok SzallModFromString(string szallMod)
            {
                Partner.SzallitasiModok result;
                switch (szallMod)
                {
                    case "HA":
                        result = Partner.SzallitasiModok.Hazhozkezbesites;
                        break;
                    case "PM":
                        result = Partner.SzallitasiModok.PostanMarado;
                        break;
                    case "PP":
                        result = Partner.SzallitasiModok.Telvotia;
                        break;
                    case "RA":
                        result = Partner.SzallitasiModok.Raklapos;
                        break;
                    case "CS":
                        result = Partner.SzallitasiModok.CsomagAutomata;
                        break;
                    default:
                        throw new Exception("Invalid " + Lokalizacio.Instance.GetUIString("COL_KEZBESITOHELY"));
                }

                return result;
            }
            /// <summary>
            /// Code to a SzallitasiMod with its localised name; throws on an unknown code.
            /// </summary>
            public static SzallitasiMod CreateSzallitasiMod(String szallMod)
            {
                return CreateSzallitasiMod(SzallModFromString(szallMod));
            }
            public static SzallitasiMod CreateSzallitasiMod(Partner.SzallitasiModok Id)
            {
                // A default Captions is enough here, because the mode names do not depend on the
                // role.
                var captions = new Captions();
                String Megnevezes;
                switch (Id)
                {
                    case Partner.SzallitasiModok.Hazhozkezbesites:
                        Megnevezes = captions.SzallitasModjaHazhozKezbesitesCaption;
                        break;
                    case Partner.SzallitasiModok.PostanMarado:
                        Megnevezes = captions.SzallitasModjaPostanMaradoCaption;
                        break;
                    case Partner.SzallitasiModok.Telvotia:
                        Megnevezes = captions.SzallitasModjaTelvoTiaCaption;
                        break;
                    case Partner.SzallitasiModok.Raklapos:
                        Megnevezes = captions.SzallitasModjaRaklaposCaption;
                        break;
                    case Partner.SzallitasiModok.CsomagAutomata:
                        Megnevezes = captions.SzallitasModjaCsomagautomataCaption;
                        break;
                    default:
                        throw new Exception("Invalid " + Lokalizacio.Instance.GetUIString("COL_KEZBESITOHELY"));
                }

                return new SzallitasiMod(Id, Megnevezes);
            }
            /// <summary>
            /// Inverse of SzallModFromString; an id outside the enum gives "". Round trip: "PP"
            /// gives Telvotia (4), which gives "PP" again.
            /// </summary>
            public String SzallitasiModKod()
            {
                String kod;
                switch ((int)this.GetValue(IdProperty))
                {
                    case (int)Partner.SzallitasiModok.Hazhozkezbesites:
                        kod = "HA";
                        break;
                    case (int)Partner.SzallitasiModok.Raklapos:
                        kod = "RA";
                        break;
                    case (int)Partner.SzallitasiModok.PostanMarado:
                        kod = "PM";
                        break;
                    case (int)Partner.SzallitasiModok.Telvotia:
                        kod = "PP";
                        break;
                    case (int)Partner.SzallitasiModok.CsomagAutomata:
                        kod = "CS";
                        break;
                    default:
                        kod = "";
                        break;
                }
                return kod;
            }
        }
        /// <summary>
        /// Postcode/settlement candidate built by SetValaszthatoIranyitoszamok; TelepulesId has no
        /// CLR wrapper.
        /// </summary>
        public class Telepules : DependencyObject
        {
            public static DependencyProperty TelepulesIdProperty = DependencyProperty.Register("TelepulesId", typeof(long), typeof(Telepules));
            public static DependencyProperty IranyitoszamProperty = DependencyProperty.Register("Iranyitoszam", typeof(string), typeof(Telepules));
            public static DependencyProperty TelepulesNevProperty = DependencyProperty.Register("TelepulesNev", typeof(string), typeof(Telepules));
            public string Iranyitoszam
            {
                get
                {
                    return (string)GetValue(IranyitoszamProperty);
                }
                set
                {
                    SetValue(IranyitoszamProperty, value);
                }
            }
            public string TelepulesNev
            {
                get
                {
                    return (string)GetValue(TelepulesNevProperty);
                }
                set
                {
                    SetValue(TelepulesNevProperty, value);
                }
            }
            public string IranyitoszamEsTelepules
            {
                get
                {
                    // Produces the "postcode-settlement" form compared against
                    // IranyitoszamSearchText, for example "1234-Town".
                    return this.GetValue(IranyitoszamProperty)?.ToString() + "-" + this.GetValue(TelepulesNevProperty)?.ToString();
                }
            }
        }
        /// <summary>
        /// Entry of the address list. Id 0 with a null entity marks a placeholder or new-address
        /// entry; any other entry carries an address entity.
        /// </summary>
        public class ValaszthatoCimadat : DependencyObject
        {
            public static DependencyProperty IdProperty = DependencyProperty.Register("Id", typeof(long), typeof(ValaszthatoCimadat));
            public static DependencyProperty MegnevezesProperty = DependencyProperty.Register("Megnevezes", typeof(string), typeof(ValaszthatoCimadat));
            public static DependencyProperty CimekEntityProperty = DependencyProperty.Register("CimekEntity", typeof(CimekEntity), typeof(ValaszthatoCimadat));
            public ValaszthatoCimadat(long Id, string Megnevezes, CimekEntity CimekEntity)
            {
                this.Id = Id;
                this.Megnevezes = Megnevezes;
                this.CimekEntity = CimekEntity;
            }
            public long Id
            {
                get
                {
                    return (long)GetValue(IdProperty);
                }
                set
                {
                    SetValue(IdProperty, value);
                }
            }
            public string Megnevezes
            {
                get
                {
                    return (string)GetValue(MegnevezesProperty);
                }
                set
                {
                    SetValue(MegnevezesProperty, value);
                }
            }
            public CimekEntity CimekEntity
            {
                get
                {
                    return (CimekEntity)GetValue(CimekEntityProperty);
                }
                set
                {
                    SetValue(CimekEntityProperty, value);
                }
            }
        }
        /// <summary>
        /// Street candidate; its values are set through SetValue by SetValaszthatoKozteruletNevek.
        /// </summary>
        public class ValaszthatoKozterulet : DependencyObject
        {
            public static DependencyProperty IdProperty = DependencyProperty.Register("Id", typeof(long), typeof(ValaszthatoKozterulet));
            public static DependencyProperty IranyitoszamProperty = DependencyProperty.Register("Iranyitoszam", typeof(string), typeof(ValaszthatoKozterulet));
            public static DependencyProperty TelepulesProperty = DependencyProperty.Register("Telepules", typeof(string), typeof(ValaszthatoKozterulet));
            public static DependencyProperty KozteruletNevProperty = DependencyProperty.Register("KozteruletNev", typeof(string), typeof(ValaszthatoKozterulet));
            public static DependencyProperty JellegProperty = DependencyProperty.Register("Jelleg", typeof(string), typeof(ValaszthatoKozterulet));
            /// <summary>
            /// Example: "1234", "Town", "Main" and "st" give "1234 Town Main st"; null parts become
            /// empty but keep their separating spaces.
            /// </summary>
            public string DisplayText
            {
                get
                {
                    return this.GetValue(IranyitoszamProperty)?.ToString() + " " + this.GetValue(TelepulesProperty)?.ToString() + " " + this.GetValue(KozteruletNevProperty)?.ToString() + " " + this.GetValue(JellegProperty)?.ToString();
                }
            }
        }
        /// <summary>
        /// Irányítószám, Település, Telvotia
        /// </summary>
        public class ValaszthatoTelvoTia : DependencyObject
        {
            public static DependencyProperty MegnevezesProperty = DependencyProperty.Register("Megnevezes", typeof(string), typeof(ValaszthatoTelvoTia));
            public static DependencyProperty CimadatProperty = DependencyProperty.Register("Cimadat", typeof(string), typeof(ValaszthatoTelvoTia));
            public static DependencyProperty IranyitoszamProperty = DependencyProperty.Register("Iranyitoszam", typeof(string), typeof(ValaszthatoTelvoTia));
            public static DependencyProperty TelepulesProperty = DependencyProperty.Register("Telepules", typeof(string), typeof(ValaszthatoTelvoTia));

            /// <summary>
            /// Copies name, postcode and settlement from the entity, and joins postcode,
            /// settlement, street, type and house number into one address text.
            /// </summary>
            public ValaszthatoTelvoTia(CimadatokEntity C)
            {
                this.SetValue(MegnevezesProperty, C.Megnevezes);
                this.SetValue(CimadatProperty, C.Irszam + " " + C.Telepules + " " + C.KozteruletNev + " " + C.Jelleg + " " + C.Hazszam);
                this.SetValue(IranyitoszamProperty, C.Irszam);
                this.SetValue(TelepulesProperty, C.Telepules);
            }
            /// <summary>
            /// Name followed by the address text. OnKivalasztottKezbesitoHelyPropertyChanged
            /// matches items of the two pickup lists by this text, because they hold different
            /// instances.
            /// </summary>
            public string CimadatText
            {
                get
                {
                    return (String)GetValue(MegnevezesProperty) + " " + (String)GetValue(CimadatProperty);
                }
            }
            public string Megnevezes
            {
                get
                {
                    return (String)GetValue(MegnevezesProperty);
                }
            }
            public string Iranyitoszam
            {
                get
                {
                    return (String)GetValue(IranyitoszamProperty);
                }
            }
            public string Telepules
            {
                get
                {
                    return (String)GetValue(TelepulesProperty);
                }
            }
        }
        #endregion
    }
}
