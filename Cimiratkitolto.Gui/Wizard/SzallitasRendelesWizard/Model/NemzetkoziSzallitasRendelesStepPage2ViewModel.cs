/*
 * Backs the second page of the international shipping-order wizard: it mirrors the sender, contact
 * and e-mail fields of BusinessObject.SzallitasRendeles into bindable properties, checks them and
 * writes them back when the wizard finishes. The constructor registers the field rules and then
 * loads values through the property setters, and the same load reruns whenever the model raises
 * UpdateRequired. Each checking setter revalidates only its own property and records a failure by
 * name in _colRendben, whose emptiness is what IsRendben and WizardCanFinish report. OnFinish
 * revalidates everything and, if IsRendben holds, copies the backing fields into the model and
 * calls Lezar, showing an error window if that returns an exception.
 */
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.Model
{
    internal class NemzetkoziSzallitasRendelesStepPage2ViewModel : WizardStepViewModelBase<NemzetkoziSzallitasRendelesWizardModel>
    {
        /// <summary>
        /// Names of the properties whose last validation failed; empty means the page is in order.
        /// Every checking setter removes its own name before revalidating and adds it back only on
        /// failure, so each name appears at most once.
        /// </summary>
        private readonly List<string> _colRendben = new List<string>();
        private string _beszallitoPostahely;
        private string _emailEmail;
        private string _emailFelado;
        private string _emailMasolat;
        private string _feladoCim;
        private string _feladoEMail;
        private string _feladoNev;
        private string _kapcsolattartoMobiltelefon;
        private string _kapcsolattartoNev;
        private string _kapcsolattartoTelefon;

        public NemzetkoziSzallitasRendelesStepPage2ViewModel(NemzetkoziSzallitasRendelesWizardModel businessObject) : base(businessObject)
        {
            businessObject.UpdateRequired += businessObject_UpdateRequired;

            // Only spaces are trimmed before the emptiness check, so a name made of blanks fails
            // while one holding just a tab passes.
            Validator.AddRule(() => FeladoNev,
                () =>
                {
                    string strSzoveg = string.Empty;
                    if (!string.IsNullOrEmpty(FeladoNev)) strSzoveg = FeladoNev.Trim(' ');
                    return RuleResult.Assert(!string.IsNullOrEmpty(strSzoveg),
                        Lokalizacio.Instance.GetUIString("FIELDREQUIRED"));
                });
            // No trimming here, unlike FeladoNev: an address of only spaces counts as filled in.
            Validator.AddRule(() => FeladoCim,
                () => RuleResult.Assert(!string.IsNullOrEmpty(FeladoCim),
                    Lokalizacio.Instance.GetUIString("FIELDREQUIRED")));
            Validator.AddRule(() => FeladoEMail,
                () =>
                {
                    var result = new RuleResult();
                    if (!string.IsNullOrEmpty(FeladoEMail))
                        result = RuleResult.Assert(Regex.IsMatch(FeladoEMail, @"^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$"),
                            Lokalizacio.Instance.GetUIString("VALIDEMAILREQ"));
                    return result;
                });
            // Required: an empty value adds EMAILSETREQUIRED, otherwise the same single-address
            // pattern as FeladoEMail applies.
            Validator.AddRule(() => EmailFelado,
                () =>
                {
                    var result = new RuleResult();
                    if (string.IsNullOrEmpty(EmailFelado))
                        result.AddError(Lokalizacio.Instance.GetUIString("EMAILSETREQUIRED"));
                    else
                        result = RuleResult.Assert(Regex.IsMatch(EmailFelado, @"^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$"),
                            Lokalizacio.Instance.GetUIString("VALIDEMAILREQ"));
                    return result;
                });
            Validator.AddRule(() => EmailEmail,
                () =>
                {
                    var result = new RuleResult();
                    if (string.IsNullOrEmpty(EmailEmail))
                        result.AddError(Lokalizacio.Instance.GetUIString("EMAILSETREQUIRED"));
                    else
                        result = RuleResult.Assert(Regex.IsMatch(EmailEmail, @"^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$"),
                            Lokalizacio.Instance.GetUIString("VALIDEMAILREQ"));
                    return result;
                });
            Validator.AddRule(() => EmailMasolat,
                () =>
                {
                    var result = new RuleResult();
                    if (!string.IsNullOrEmpty(EmailMasolat))
                        result = RuleResult.Assert(Regex.IsMatch(EmailMasolat, @"^(([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*)(;(\s)*(([A-Za-z0-9_]+)([._-]([A-Za-z0-9]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*))*$"),
                            Lokalizacio.Instance.GetUIString("VALIDEMAILSREQ"));
                    return result;
                });
            // Same space-trimming emptiness check as FeladoNev.
            Validator.AddRule(() => KapcsolattartoNev,
                () =>
                {
                    string strSzoveg = string.Empty;
                    if (!string.IsNullOrEmpty(KapcsolattartoNev))
                        strSzoveg = KapcsolattartoNev.Trim(' ');
                    return RuleResult.Assert(!string.IsNullOrEmpty(strSzoveg),
                        Lokalizacio.Instance.GetUIString("FIELDREQUIRED"));
                });
            // Empty gives FIELDREQUIRED; otherwise PartnerEllenorzes.Telefonszam is asked, and any
            // non-empty string it returns is treated as a failure reported with VALIDPHONEREQ. The
            // value checked is the one already reformatted by the setter.
            Validator.AddRule(() => KapcsolattartoTelefon,
                () =>
                {
                    var result = new RuleResult();
                    if (string.IsNullOrEmpty(KapcsolattartoTelefon))
                        result.AddError(Lokalizacio.Instance.GetUIString("FIELDREQUIRED"));
                    else
                    {
                        if (Logic.PartnerEllenorzes.Telefonszam(KapcsolattartoTelefon,
                            Lokalizacio.Instance.GetUIString("VALIDPHONEREQ")) != "")
                            result.AddError(Lokalizacio.Instance.GetUIString("VALIDPHONEREQ"));
                    }
                    return result;
                });

            // Loading through the setters rather than the fields runs each property's rule, so
            // _colRendben reflects the model's initial values as soon as construction ends.
            BusinessToViewModel();
        }

        /// <summary>
        /// True when no tracked property is failing. The private setter ignores the assigned value
        /// and only raises the change notification; the getter always recomputes from _colRendben.
        /// </summary>
        public bool IsRendben
        {
            get => _colRendben.Count == 0;
            private set => OnPropertyChanged("IsRendben");
        }

        /// <summary>
        /// Setter pattern shared by the checked properties: drop the old failure mark, store,
        /// notify, validate only this property, re-add the mark on failure, then notify IsRendben.
        /// Example: setting '  ' leaves ['FeladoNev'] in the list and IsRendben false; a later
        /// 'Abc' removes it and, if nothing else fails, IsRendben turns true.
        /// </summary>
        public string FeladoNev
        {
            get => _feladoNev;
            set
            {
                // Removed first so a repeated failure does not leave two entries for the same
                // property.
                _colRendben.Remove("FeladoNev");
                _feladoNev = value;
                OnPropertyChanged("FeladoNev");
                if (Validator.Validate(() => FeladoNev).IsValid == false)
                {
                    _colRendben.Add("FeladoNev");
                    IsRendben = false;
                }
                else IsRendben = true;
            }
        }

        public string FeladoCim
        {
            get => _feladoCim;
            set
            {
                _colRendben.Remove("FeladoCim");
                _feladoCim = value;
                OnPropertyChanged("FeladoCim");
                if (Validator.Validate(() => FeladoCim).IsValid == false)
                {
                    _colRendben.Add("FeladoCim");
                    IsRendben = false;
                }
                else IsRendben = true;
            }
        }

        public string FeladoEMail
        {
            get => _feladoEMail;
            set
            {
                _colRendben.Remove("FeladoEMail");
                _feladoEMail = value;
                OnPropertyChanged("FeladoEMail");
                if (Validator.Validate(() => FeladoEMail).IsValid == false)
                {
                    _colRendben.Add("FeladoEMail");
                    IsRendben = false;
                }
                else IsRendben = true;
            }
        }

        /// <summary>
        /// Not validated and not tracked in _colRendben, so it never affects IsRendben or
        /// WizardCanFinish.
        /// </summary>
        public string BeszallitoPostahely
        {
            get => _beszallitoPostahely;
            set
            {
                _beszallitoPostahely = value;
                OnPropertyChanged("BeszallitoPostahely");
            }
        }

        public string KapcsolattartoNev
        {
            get => _kapcsolattartoNev;
            set
            {
                _colRendben.Remove("KapcsolattartoNev");
                _kapcsolattartoNev = value;
                OnPropertyChanged("KapcsolattartoNev");
                if (Validator.Validate(() => KapcsolattartoNev).IsValid == false)
                {
                    _colRendben.Add("KapcsolattartoNev");
                    IsRendben = false;
                }
                else IsRendben = true;
            }
        }

        public string KapcsolattartoTelefon
        {
            get => _kapcsolattartoTelefon;
            set
            {
                _colRendben.Remove("KapcsolattartoTelefon");
                // The formatted number, not the typed text, is stored, announced and then
                // validated.
                _kapcsolattartoTelefon = Telefonszamatalakito(value);
                OnPropertyChanged("KapcsolattartoTelefon");
                if (Validator.Validate(() => KapcsolattartoTelefon).IsValid == false)
                {
                    _colRendben.Add("KapcsolattartoTelefon");
                    IsRendben = false;
                }
                else IsRendben = true;
            }
        }

        /// <summary>
        /// No rule for this property is registered in the constructor; its value is still
        /// reformatted like KapcsolattartoTelefon.
        /// </summary>
        public string KapcsolattartoMobiltelefon
        {
            get => _kapcsolattartoMobiltelefon;
            set
            {
                _colRendben.Remove("KapcsolattartoMobiltelefon");
                _kapcsolattartoMobiltelefon = Telefonszamatalakito(value);
                OnPropertyChanged("KapcsolattartoMobiltelefon");

                if (Validator.Validate(() => KapcsolattartoMobiltelefon).IsValid == false)
                {
                    _colRendben.Add("KapcsolattartoMobiltelefon");
                    IsRendben = false;
                }
                else IsRendben = true;
            }
        }

        public string EmailFelado
        {
            get => _emailFelado;
            // Private setter: within this class the value comes only from the model via
            // BusinessToViewModel.
            private set
            {
                _colRendben.Remove("EmailFelado");
                _emailFelado = value;
                OnPropertyChanged("EmailFelado");
                if (Validator.Validate(() => EmailFelado).IsValid == false)
                {
                    _colRendben.Add("EmailFelado");
                    IsRendben = false;
                }
                else IsRendben = true;
            }
        }

        public string EmailEmail
        {
            get => _emailEmail;
            set
            {
                _colRendben.Remove("EmailEmail");
                _emailEmail = value;
                OnPropertyChanged("EmailEmail");
                if (Validator.Validate(() => EmailEmail).IsValid == false)
                {
                    _colRendben.Add("EmailEmail");
                    IsRendben = false;
                }
                else IsRendben = true;
            }
        }

        public string EmailMasolat
        {
            get => _emailMasolat;
            set
            {
                _colRendben.Remove("EmailMasolat");
                _emailMasolat = value;
                OnPropertyChanged("EmailMasolat");
                if (Validator.Validate(() => EmailMasolat).IsValid == false)
                {
                    _colRendben.Add("EmailMasolat");
                    IsRendben = false;
                }
                else IsRendben = true;
            }
        }

        public override string DisplayName
        {
            get
            {
                // The EloreJelzes flag of the order selects between two localized page titles.
                if (BusinessObject.SzallitasRendeles.EloreJelzes)
                {
                    return Lokalizacio.Instance.GetUIString("SZALLITASELOREJELZES_ADATOK2");
                }
                else
                {
                    return Lokalizacio.Instance.GetUIString("SZALLITASRENDELES_ADATOK2");
                }
            }
        }

        /// <summary>
        /// Reloading goes through the setters, so every rule reruns on the refreshed model values
        /// and _colRendben is rebuilt from them.
        /// </summary>
        private void businessObject_UpdateRequired(object sender,EventArgs e)
        {
            BusinessToViewModel();
        }

        public override string GetFinishButtonText()
        {
            // Localized KULDES text, upper-cased with the current culture.
            return Lokalizacio.Instance.GetUIString("KULDES").ToUpper();
        }

        /// <summary>
        /// Reads through SzallitasRendeles and its Felado, Kapcsolattarto and EMail parts, so each
        /// of those must be non-null when this runs.
        /// </summary>
        private void BusinessToViewModel()
        {
            FeladoNev = BusinessObject.SzallitasRendeles.Felado.Nev;
            FeladoCim = BusinessObject.SzallitasRendeles.Felado.Cim;
            FeladoEMail = BusinessObject.SzallitasRendeles.Felado.Email;
            BeszallitoPostahely = BusinessObject.SzallitasRendeles.Felado.BeszallitoPostahely;
            KapcsolattartoNev = BusinessObject.SzallitasRendeles.Kapcsolattarto.Nev;
            KapcsolattartoTelefon = BusinessObject.SzallitasRendeles.Kapcsolattarto.Telefon;
            KapcsolattartoMobiltelefon = BusinessObject.SzallitasRendeles.Kapcsolattarto.Mobiltelefon;
            EmailFelado = BusinessObject.SzallitasRendeles.EMail.Felado;
            EmailEmail = BusinessObject.SzallitasRendeles.EMail.Email;
            EmailMasolat = BusinessObject.SzallitasRendeles.EMail.Masolat;
        }

        /// <summary>
        /// Writes the backing fields back into the same model parts; the phone values written are
        /// the reformatted ones. Called only from OnFinish once IsRendben holds.
        /// </summary>
        private void ViewModelToBusiness()
        {
            BusinessObject.SzallitasRendeles.Felado.Nev = _feladoNev;
            BusinessObject.SzallitasRendeles.Felado.Cim = _feladoCim;
            BusinessObject.SzallitasRendeles.Felado.Email = _feladoEMail;
            BusinessObject.SzallitasRendeles.Felado.BeszallitoPostahely = _beszallitoPostahely;

            BusinessObject.SzallitasRendeles.Kapcsolattarto.Nev = _kapcsolattartoNev;
            BusinessObject.SzallitasRendeles.Kapcsolattarto.Telefon = _kapcsolattartoTelefon;
            BusinessObject.SzallitasRendeles.Kapcsolattarto.Mobiltelefon = _kapcsolattartoMobiltelefon;

            BusinessObject.SzallitasRendeles.EMail.Felado = _emailFelado;
            BusinessObject.SzallitasRendeles.EMail.Email = _emailEmail;
            BusinessObject.SzallitasRendeles.EMail.Masolat = _emailMasolat;
        }

        /// <summary>
        /// Both phone setters store this result instead of the raw input.
        /// </summary>
        private static string Telefonszamatalakito(string baseValue)
        {
            return PartnerEllenorzes.TelefonszamFormazas(baseValue);
        }

        public override void WizardOnNext()
        {
        }

        /// <summary>
        /// Finish is allowed only while _colRendben is empty, that is after the latest per-property
        /// checks have all passed.
        /// </summary>
        public override bool WizardCanFinish()
        {
            return IsRendben;
        }

        public override bool OnFinish()
        {
            Exception exception = null;
            // Runs every registered rule at once; assigning the result to IsRendben raises its
            // notification, and the branch below reads IsRendben, which comes from _colRendben.
            var validationResult = Validator.ValidateAll();
            IsRendben = validationResult.IsValid;
            if (IsRendben)
            {
                // The model is updated before Lezar so that it works on the values entered on this
                // page.
                ViewModelToBusiness();
                // The exception Lezar returns, null on success, decides whether the error window
                // appears and what OnFinish returns.
                exception = BusinessObject.Lezar();
                //Ha nem sikerült, megjelenítem a hibaüzenetet
                if (exception != null)
                {
                    // The error window receives the exception through HibaWindowViewModel as its
                    // dialog content.
                    var model = new HibaWindowViewModel(exception);
                    var parameters = new DialogParameters
                    {
                        Content = model
                    };
                    // ProcessTheAnswer, which does nothing, is passed as the callback for the
                    // window's close event.
                    App.Current.SharedDialogService.ShowWindow(parameters, DialogWindowType.Hibajelzes,
                        ProcessTheAnswer);
                }
            }

            return exception == null;
        }

        public void ProcessTheAnswer(WindowClosedEventArgs result)
        {
        }

        /// <summary>
        /// Always true; this page's readiness is reported through WizardCanFinish and IsRendben
        /// instead.
        /// </summary>
        public override bool IsValid()
        {
            return true;
        }
    }
}
