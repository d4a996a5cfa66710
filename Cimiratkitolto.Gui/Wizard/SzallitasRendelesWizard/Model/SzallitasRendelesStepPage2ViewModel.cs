/*
 * Backs the second page of a delivery-order wizard. It copies sender, contact and e-mail fields
 * from the shared SzallitasRendelesWizardModel into bindable properties, checks most of them on
 * assignment, and writes them back when the wizard finishes. The constructor registers
 * MvvmValidation rules first and only then loads values through BusinessToViewModel, because the
 * validated setters call Validator.Validate for their own property. Those setters keep the
 * _colRendben list of failing property names current, and IsRendben, which WizardCanFinish
 * returns, is true only while that list is empty. OnFinish reruns all rules, copies the fields
 * back with ViewModelToBusiness and calls Lezar on the model, showing an error window if Lezar
 * returns an exception.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.Model
{
    #region Page2ViewModel
    /// <summary>
    /// Wizard2. lapjának ViewModelje
    /// </summary>
    internal class SzallitasRendelesStepPage2ViewModel : WizardStepViewModelBase<SzallitasRendelesWizardModel>
    {
        #region Privates
        /// <summary>
        /// Names of properties whose last validation failed. Each validated setter removes its own
        /// name before validating and adds it back only on failure, so a name appears at most once:
        /// setting FeladoNev to "  " adds "FeladoNev", and a later "Abc" removes it again.
        /// </summary>
        private readonly List<string> _colRendben = new List<string>();

        /// <summary>
        /// Backing fields for the bindable properties; ViewModelToBusiness copies these fields, not
        /// the properties, into the model.
        /// </summary>
        private string _feladoNev;
        private string _feladoCim;
        private string _feladoEMail;
        /// <summary>
        /// Filled from the model in BusinessToViewModel, or from the first four digits of FeladoCim
        /// when that postcode is found in the postcode list.
        /// </summary>
        private string _beszallitoPostahely;
        private string _kapcsolattartoNev;
        private string _kapcsolattartoTelefon;
        private string _kapcsolattartoMobiltelefon;
        private string _emailFelado;
        private string _emailEmail;
        private string _emailMasolat;
        #endregion

        #region Constructor
        /// <summary>
        /// Wizard2. lapjának ViewModelje
        /// </summary>
        /// <param name="businessObject"></param>
        public SzallitasRendelesStepPage2ViewModel(SzallitasRendelesWizardModel businessObject)
            : base(businessObject)
        {
            //figyeljük a változtatást
            businessObject.UpdateRequired += businessObject_UpdateRequired;

            #region FeladoNev
            // The name counts as empty after trimming spaces, so "   " fails; only the space
            // character is trimmed, so a value made of other whitespace such as a tab still
            // passes.
            Validator.AddRule(() => FeladoNev, () =>
                   {
                       string fn = string.Empty;
                       if (!string.IsNullOrEmpty(FeladoNev))
                           fn = FeladoNev.Trim(' ');

                       return RuleResult.Assert(!string.IsNullOrEmpty(fn), Lokalizacio.Instance.GetUIString("FIELDREQUIRED"));
                   });
            #endregion

            #region FeladoCim
            // No trimming here, unlike FeladoNev: a value of only spaces passes this rule.
            Validator.AddRule(() => FeladoCim, () =>
                  RuleResult.Assert(!string.IsNullOrEmpty(FeladoCim), Lokalizacio.Instance.GetUIString("FIELDREQUIRED")));
            #endregion

            #region FeladoEMail
            Validator.AddRule(() => FeladoEMail,
                () =>
                {
                    // A new RuleResult carries no error, so an empty sender e-mail is accepted and
                    // only a non-empty value is matched against the pattern.
                    var result = new RuleResult();
                    if (!string.IsNullOrEmpty(FeladoEMail))
                        result = RuleResult.Assert(Regex.IsMatch(FeladoEMail, @"^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$"), Lokalizacio.Instance.GetUIString("VALIDEMAILREQ"));

                    return result;
                });
            #endregion

            #region EmailFelado
            Validator.AddRule(() => EmailFelado,
               () =>
               {
                   var result = new RuleResult();

                   // Required, unlike FeladoEMail: an empty value gets the EMAILSETREQUIRED error,
                   // otherwise the same single-address pattern is applied.
                   if (string.IsNullOrEmpty(EmailFelado))
                   {
                       result.AddError(Lokalizacio.Instance.GetUIString("EMAILSETREQUIRED"));
                   }
                   else
                   {
                       result = RuleResult.Assert(Regex.IsMatch(EmailFelado, @"^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$"), Lokalizacio.Instance.GetUIString("VALIDEMAILREQ"));
                   }

                   return result;
               });
            #endregion

            #region EmailEmail
            Validator.AddRule(() => EmailEmail,
               () =>
               {
                   var result = new RuleResult();

                   // Same rule as EmailFelado: required, then checked with the single-address
                   // pattern.
                   if (string.IsNullOrEmpty(EmailEmail))
                   {
                       result.AddError(Lokalizacio.Instance.GetUIString("EMAILSETREQUIRED"));
                   }
                   else
                   {
                       result = RuleResult.Assert(Regex.IsMatch(EmailEmail, @"^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$"), Lokalizacio.Instance.GetUIString("VALIDEMAILREQ"));
                   }

                   return result;
               });
            #endregion

            #region EmailMasolat
            Validator.AddRule(() => EmailMasolat,
                () =>
                {
                    var result = new RuleResult();

                    if (!string.IsNullOrEmpty(EmailMasolat))
                        result = RuleResult.Assert(Regex.IsMatch(EmailMasolat, @"^(([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*)(;(\s)*(([A-Za-z0-9_]+)([._-]([A-Za-z0-9]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*))*$"), Lokalizacio.Instance.GetUIString("VALIDEMAILSREQ"));

                    return result;
                });
            #endregion

            #region KapcsolattartoNev
            Validator.AddRule(() => KapcsolattartoNev, () =>
            {
                // Same space-trimming required check as FeladoNev.
                string kn = string.Empty;
                if (!string.IsNullOrEmpty(KapcsolattartoNev))
                    kn = KapcsolattartoNev.Trim(' ');

                return RuleResult.Assert(!string.IsNullOrEmpty(kn), Lokalizacio.Instance.GetUIString("FIELDREQUIRED"));
            });
            #endregion

            #region KapcsolattartoTelefon
            Validator.AddRule(() => KapcsolattartoTelefon,
                () =>
                {
                    var result = new RuleResult();
                    if (string.IsNullOrEmpty(KapcsolattartoTelefon))
                    {
                        result.AddError(Lokalizacio.Instance.GetUIString("FIELDREQUIRED"));
                    }
                    else
                    {
                        // Any non-empty string returned by Telefonszam is treated as a failure;
                        // the value checked here has already been formatted by the setter through
                        // Telefonszamatalakito.
                        if (Logic.PartnerEllenorzes.Telefonszam(KapcsolattartoTelefon, Lokalizacio.Instance.GetUIString("VALIDPHONEREQ")) != "")
                            result.AddError(Lokalizacio.Instance.GetUIString("VALIDPHONEREQ"));
                    }
                    return result;
                });
            #endregion

            // Runs last so the rules above exist when the setters it calls validate each loaded
            // value; it also triggers the FeladoCim postcode lookup.
            BusinessToViewModel();
        }
        #endregion

        #region Public props
        /// <summary>
        /// Rendben van-e az adatbevitel
        /// </summary>
        public bool IsRendben
        {
            // Computed from _colRendben on every read, so there is no stored flag to get out of
            // step.
            get { return _colRendben.Count == 0; }
            // The assigned value is discarded; the setter only raises PropertyChanged so bindings
            // re-read the getter.
            private set { OnPropertyChanged("IsRendben"); }
        }

        /// <summary>
        /// Küldő név, feladó
        /// </summary>
        public string FeladoNev
        {
            get { return _feladoNev; }
            set
            {
                // Clearing the name first lets a now-valid value drop out of the failure list; the
                // same remove, store, notify, validate sequence repeats in each validated setter.
                _colRendben.Remove("FeladoNev");
                _feladoNev = value;
                OnPropertyChanged("FeladoNev");

                if (!Validator.Validate(() => FeladoNev).IsValid)
                {
                    _colRendben.Add("FeladoNev");
                    // Assigning false only raises the change notification; the getter already
                    // reports false because the name was just added.
                    IsRendben = false;
                }
            }
        }

        /// <summary>
        /// Küldő cím, feladó
        /// </summary>
        public string FeladoCim
        {
            get { return _feladoCim; }
            set
            {
                _colRendben.Remove("FeladoCim");
                _feladoCim = value;
                OnPropertyChanged("FeladoCim");

                if (!Validator.Validate(() => FeladoCim).IsValid)
                {
                    _colRendben.Add("FeladoCim");
                    IsRendben = false;
                }

                //szövegből kiszedjük irsz-et
                if (!string.IsNullOrWhiteSpace(value) && value.Length >= 4 && value.Substring(0, 4).All(c => Char.IsDigit(c)))
                {
                    // The first four characters must be digits: for "1234 Fo utca 1" the candidate
                    // postcode is "1234"; shorter, blank or non-digit-led values skip the lookup
                    // and reach the alert below.
                    string irsz = value.Substring(0, 4);
                    //ellenőrizzük létezik-e ténybe, ha igen akkor betesszük a viewmodelbe
                    using (UnitOfWorkGlobalDb uow = new UnitOfWorkGlobalDb())
                    {
                        // The whole postcode list is loaded and scanned for an exact match inside
                        // a UnitOfWorkGlobalDb that is disposed when the using block ends.
                        if (uow.Alapadatok.ListIrszam().Any(i => i.Irsz == irsz))
                        {
                            // A match sets BeszallitoPostahely and rebuilds the e-mail subject
                            // from the current FeladoNev, so the name must already hold its value;
                            // BusinessToViewModel assigns it first.
                            BeszallitoPostahely = irsz;
                            // With EloreJelzes false, FeladoNev "Abc" and postcode "1234", the
                            // subject becomes "Csomagbeszállítás megrendelése (Abc) - IRSZ:1234".
                            BusinessObject.SzallitasRendeles.EMail.Targy = string.Format("Csomagbeszállítás {0} ({1}) - IRSZ:{2}", BusinessObject.SzallitasRendeles.EloreJelzes ? "előrejelzése" : "megrendelése", FeladoNev, irsz);
                        }
                        else
                        {
                            //kiírjuk adhelmetlen irszám
                            DialogParameters dp = new DialogParameters
                            {
                                Header = Lokalizacio.Instance.GetUIString("ALERT"),
                                Content = Lokalizacio.Instance.GetUIString("HIBASIRANYITOSZAM"),
                            };
                            // Unknown four-digit postcode: the alert is shown, but the address
                            // stays stored and BeszallitoPostahely keeps its previous content.
                            MainWindow.Alert(dp);
                        }
                    }
                }
                else
                {
                    //kiírjuk adhelmetlen irszám
                    DialogParameters dp = new DialogParameters
                    {
                        Header = Lokalizacio.Instance.GetUIString("ALERT"),
                        Content = Lokalizacio.Instance.GetUIString("HIBASIRANYITOSZAM"),
                    };
                    // Also reached for null or empty values, including when BusinessToViewModel
                    // loads a sender with no address, so the alert can appear while the page is
                    // built or refreshed.
                    MainWindow.Alert(dp);
                }
            }
        }

        /// <summary>
        /// Feladó email címe
        /// </summary>
        public string FeladoEMail
        {
            get { return _feladoEMail; }
            set
            {
                _colRendben.Remove("FeladoEMail");
                _feladoEMail = value;
                OnPropertyChanged("FeladoEMail");

                if (!Validator.Validate(() => FeladoEMail).IsValid)
                {
                    _colRendben.Add("FeladoEMail");
                    IsRendben = false;
                }
            }
        }

        /// <summary>
        /// Beszállító postahely
        /// </summary>
        public string BeszallitoPostahely
        {
            get { return _beszallitoPostahely; }
            set
            {
                // Not validated and not tracked in _colRendben, so this value never affects
                // IsRendben.
                _beszallitoPostahely = value;
                OnPropertyChanged("BeszallitoPostahely");

            }
        }

        /// <summary>
        /// Küldő kapcsolattartó neve
        /// </summary>
        public string KapcsolattartoNev
        {
            get { return _kapcsolattartoNev; }
            set
            {
                _colRendben.Remove("KapcsolattartoNev");
                _kapcsolattartoNev = value;
                OnPropertyChanged("KapcsolattartoNev");

                if (!Validator.Validate(() => KapcsolattartoNev).IsValid)
                {
                    _colRendben.Add("KapcsolattartoNev");
                    IsRendben = false;
                }
            }
        }

        /// <summary>
        /// Küldő kapcsolattartó telefonszáma
        /// </summary>
        public string KapcsolattartoTelefon
        {
            get { return _kapcsolattartoTelefon; }
            set
            {
                _colRendben.Remove("KapcsolattartoTelefon");
                // Stores the formatted number, so validation and the model see the output of
                // TelefonszamFormazas rather than the raw input.
                _kapcsolattartoTelefon = Telefonszamatalakito(value);
                OnPropertyChanged("KapcsolattartoTelefon");

                if (!Validator.Validate(() => KapcsolattartoTelefon).IsValid)
                {
                    _colRendben.Add("KapcsolattartoTelefon");
                    IsRendben = false;
                }
            }
        }

        /// <summary>
        /// Küldő kapcsolattartó mobiltelefonszáma
        /// </summary>
        public string KapcsolattartoMobiltelefon
        {
            get { return _kapcsolattartoMobiltelefon; }
            set
            {
                _colRendben.Remove("KapcsolattartoMobiltelefon");
                // No rule is registered for this property in the constructor, so the number is
                // formatted here but not checked by a phone rule.
                _kapcsolattartoMobiltelefon = Telefonszamatalakito(value);
                OnPropertyChanged("KapcsolattartoMobiltelefon");

                if (!Validator.Validate(() => KapcsolattartoMobiltelefon).IsValid)
                {
                    _colRendben.Add("KapcsolattartoMobiltelefon");
                    IsRendben = false;
                }
            }
        }

        /// <summary>
        /// E-mail feladó
        /// </summary>
        public string EmailFelado
        {
            get { return _emailFelado; }
            private set
            {
                // Only assigned from the model in BusinessToViewModel, yet still validated, so a
                // missing or malformed sender address in the model keeps IsRendben false.
                _colRendben.Remove("EmailFelado");
                _emailFelado = value;
                OnPropertyChanged("EmailFelado");
                if (!Validator.Validate(() => EmailFelado).IsValid)
                {
                    _colRendben.Add("EmailFelado");
                    IsRendben = false;
                }
            }
        }

        /// <summary>
        /// Címzett e-mail címe
        /// </summary>
        public string EmailEmail
        {
            get { return _emailEmail; }
            set
            {
                _colRendben.Remove("EmailEmail");
                _emailEmail = value;
                OnPropertyChanged("EmailEmail");
                if (!Validator.Validate(() => EmailEmail).IsValid)
                {
                    _colRendben.Add("EmailEmail");
                    IsRendben = false;
                }
            }
        }

        /// <summary>
        /// Email másolatok
        /// </summary>
        public string EmailMasolat
        {
            get { return _emailMasolat; }
            set
            {
                _colRendben.Remove("EmailMasolat");
                _emailMasolat = value;
                OnPropertyChanged("EmailMasolat");
                if (!Validator.Validate(() => EmailMasolat).IsValid)
                {
                    _colRendben.Add("EmailMasolat");
                    IsRendben = false;
                }
            }
        }
        #endregion Public props

        #region Methods
        /// <summary>
        /// 2. lap megjelenítendő neve
        /// </summary>
        public override string DisplayName
        {
            get
            {
                // The page title switches between the forecast and the order text keys according
                // to EloreJelzes.
                if (BusinessObject.SzallitasRendeles.EloreJelzes)
                    return Lokalizacio.Instance.GetUIString("SZALLITASELOREJELZES_ADATOK2");
                else
                    return Lokalizacio.Instance.GetUIString("SZALLITASRENDELES_ADATOK2");
            }
        }

        /// <summary>
        /// Következő lap
        /// </summary>
        public override void WizardOnNext()
        {

        }

        /// <summary>
        /// Befejezhető-e a wizard
        /// </summary>
        /// <returns></returns>
        public override bool WizardCanFinish()
        {
            // Uses the failure list kept by the setters instead of rerunning every rule.
            return IsRendben;
        }

        /// <summary>
        /// Befejezéskor ellenőriz, visszaírja az adatokat és lezárja a rendelést
        /// </summary>
        /// <returns></returns>
        public override bool OnFinish()
        {
            Exception hiba = null;
            // Reruns every registered rule before anything is written to the model.
            ValidationResult validationResult = Validator.ValidateAll();
            // The setter discards the assigned value, so the check below reads _colRendben, filled
            // by the individual setters, rather than validationResult.
            IsRendben = validationResult.IsValid;
            if (IsRendben)
            {
                ViewModelToBusiness();
                // Lezar reports failure by returning an exception rather than throwing; a null
                // return is treated as success.
                hiba = BusinessObject.Lezar();
                if (hiba != null)
                {
                    HibaWindowViewModel hibaViewModel = new HibaWindowViewModel(hiba);
                    DialogParameters dp = new DialogParameters
                    {
                        Content = hibaViewModel,
                    };
                    // The error window is shown through the shared dialog service with
                    // ProcessTheAnswer as its close callback.
                    App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Hibajelzes, ProcessTheAnswer);
                }
            }
            // A non-null exception from Lezar makes this return false.
            return hiba == null;
        }

        /// <summary>
        /// Hibaablak bezárásának kezelése
        /// </summary>
        /// <param name="result"></param>
        public void ProcessTheAnswer(WindowClosedEventArgs result)
        {
        }

        /// <summary>
        /// Érvényes-e a lap
        /// </summary>
        /// <returns></returns>
        public override bool IsValid()
        {
            // Always true; finishing depends on IsRendben and OnFinish instead.
            return true;
        }

        /// <summary>
        /// Ha valamiért máshonnan is frissitik a modelt, akkor itt tudjuk kezelni
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void businessObject_UpdateRequired(object sender, EventArgs e)
        {
            // Reloads every field through the setters, so validation, the failure list and the
            // FeladoCim postcode lookup all run again.
            BusinessToViewModel();
        }

        /// <summary>
        /// Finish gomb felirata
        /// </summary>
        /// <returns></returns>
        public override string GetFinishButtonText()
        {
            // The label key depends on EloreJelzes, and the localized text is upper-cased.
            return Lokalizacio.Instance.GetUIString(BusinessObject.SzallitasRendeles.EloreJelzes ? "TOVABB" : "KULDES").ToUpper();
        }

        /// <summary>
        /// Modelből a viewmodelbe másol
        /// </summary>
        private void BusinessToViewModel()
        {
            // Order matters: FeladoNev is set before FeladoCim because the address setter builds
            // the e-mail subject from the current name.
            FeladoNev = BusinessObject.SzallitasRendeles.Felado.Nev;
            FeladoCim = BusinessObject.SzallitasRendeles.Felado.Cim;
            FeladoEMail = BusinessObject.SzallitasRendeles.Felado.Email;
            // Assigned after FeladoCim, so the model's Irsz overwrites any postcode the address
            // setter just took from the address.
            BeszallitoPostahely = BusinessObject.SzallitasRendeles.Felado.Irsz;

            KapcsolattartoNev = BusinessObject.SzallitasRendeles.Kapcsolattarto.Nev;
            KapcsolattartoTelefon = BusinessObject.SzallitasRendeles.Kapcsolattarto.Telefon;
            KapcsolattartoMobiltelefon = BusinessObject.SzallitasRendeles.Kapcsolattarto.Mobiltelefon;

            // Going through the setters rather than the fields validates each loaded value and
            // refreshes _colRendben.
            EmailFelado = BusinessObject.SzallitasRendeles.EMail.Felado;
            EmailEmail = BusinessObject.SzallitasRendeles.EMail.Email;
            EmailMasolat = BusinessObject.SzallitasRendeles.EMail.Masolat;
        }

        /// <summary>
        /// Viewmodelből a modelbe másol
        /// </summary>
        private void ViewModelToBusiness()
        {
            // Copies the backing fields directly, so no setter logic, validation or postcode alert
            // runs on the way back.
            BusinessObject.SzallitasRendeles.Felado.Nev = _feladoNev;
            BusinessObject.SzallitasRendeles.Felado.Cim = _feladoCim;
            BusinessObject.SzallitasRendeles.Felado.Email = _feladoEMail;
            // Written to Felado.BeszallitoPostahely, while BusinessToViewModel loads this field
            // from Felado.Irsz.
            BusinessObject.SzallitasRendeles.Felado.BeszallitoPostahely = _beszallitoPostahely;

            BusinessObject.SzallitasRendeles.Kapcsolattarto.Nev = _kapcsolattartoNev;
            BusinessObject.SzallitasRendeles.Kapcsolattarto.Telefon = _kapcsolattartoTelefon;
            BusinessObject.SzallitasRendeles.Kapcsolattarto.Mobiltelefon = _kapcsolattartoMobiltelefon;

            BusinessObject.SzallitasRendeles.EMail.Felado = _emailFelado;
            BusinessObject.SzallitasRendeles.EMail.Email = _emailEmail;
            BusinessObject.SzallitasRendeles.EMail.Masolat = _emailMasolat;
        }
        #endregion Methods

        #region Private methods
        /// <summary>
        /// Telefonszámot alakít, ha kell
        /// </summary>
        /// <param name="baseValue"></param>
        /// <returns></returns>
        private static string Telefonszamatalakito(string baseValue)
        {
            // Delegates to TelefonszamFormazas; both phone setters call it before storing their
            // value.
            return PartnerEllenorzes.TelefonszamFormazas(baseValue);
        }
        #endregion
    }
    #endregion
}
