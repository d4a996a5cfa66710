/*
 * Backs a form that sends a customer-instruction message about a shipment. The constructor wraps
 * the given Kuldemeny in a Hibajelzes model, copies the model's values into bindable properties
 * and registers validation rules for the recipient and copy addresses. Property setters keep
 * colRendben as the list of currently invalid property names. IsRendben, which gates the send
 * command, is true only while that list is empty. Sending validates everything, writes the
 * editable fields back to the model and builds an HTML body from it, then either shows the
 * returned error text in an alert or raises Visszalepes.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using MvvmValidation;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.Navigation;

namespace Cimiratkitolto.Gui.ViewModel {
    class UfRendelkezesViewModel : ViewModelBase {
        #region Commands

        RelayCommand emailKuldesCommand;
        /// <summary>
        /// kommunikációs üzenet küldése
        /// </summary>
        public RelayCommand EmailKuldesCommand {
            get {
                if (emailKuldesCommand == null) {
                    // The command is created on first access and cached, so every binding shares
                    // one instance; whether it is enabled comes from IsRendben.
                    emailKuldesCommand = new RelayCommand(() => this.EmailKuldesExecute(), () => this.EmailKuldesCanExecute());
                }
                return emailKuldesCommand;
            }
        }
        /// <summary>
        /// üzenetküldés megvalósítása
        /// </summary>
        void EmailKuldesExecute() {
            // A full validation runs here even though the command is already gated by IsRendben,
            // because ValidateAll evaluates every registered rule, not only the ones a setter
            // happened to trigger.
            if (Validator.ValidateAll().IsValid) {
                string response = "error";
                // ULFeltolt has to come before Level_generalas and EmailKuld, because the body
                // reads Megjegyzes from _model rather than from this view model, and the model
                // must hold the edited copy list when sending.
                ULFeltolt();
                // An empty string from EmailKuld means success; any other value is message text to
                // show. The localized EMAILERROR string is handed to the model along with the
                // built body.
                response = _model.EmailKuld(App.Current.EmailManager, Lokalizacio.Instance.GetUIString("EMAILERROR"), Level_generalas());
                // For example, a failed send keeps the form open with an alert, while an empty
                // response closes it through Visszalepes.
                if (response != "") {
                    // The fixed 250 width with wrapping makes long error text break into lines
                    // inside the alert.
                    TextBlock messageStr = new TextBlock {
                        TextWrapping = TextWrapping.Wrap,
                        Text = response,
                        Width = 250
                    };

                    DialogParameters Parameters = new DialogParameters {
                        Content = messageStr
                    };
                    // ProcessTheAnswer is registered as the close callback; nothing here raises
                    // Visszalepes after an error, so the form stays open for corrections.
                    App.Current.SharedDialogService.ShowWindow(Parameters, DialogWindowType.Alert, ProcessTheAnswer);
                } else
                    this.OnVisszalepes();
            }
        }

        public void ProcessTheAnswer(WindowClosedEventArgs result) {
            bool? dialogResult = result.DialogResult;
            if (dialogResult == true) {
            }
        }

        /// <summary>
        /// Ellenőrzés üzenetküldésre
        /// </summary>
        bool EmailKuldesCanExecute() {
            // Reflects only the setter-time results stored in colRendben.
            return IsRendben;
        }
        /// <summary>
        /// Üzenet előállítása
        /// </summary>
        /// <returns>a kialakított üzenet</returns>
        private string Level_generalas() {
            // The headings come from GetUIStringMagyar, while the dialog texts use GetUIString.
            // Each value line starts with one space, which the final conversion turns into &nbsp;.
            StringBuilder emailBody = new StringBuilder();
            emailBody.AppendLine($"{Lokalizacio.Instance.GetUIStringMagyar("EMAILMESS_TC")}");
            emailBody.AppendLine();
            emailBody.AppendLine();
            emailBody.AppendLine($"{Lokalizacio.Instance.GetUIStringMagyar("KULDEMENY_ADATAI")}:");
            // Hibaleiro, Megjegyzes and the customer data are all read from _model, which is why
            // ULFeltolt must run before this method.
            emailBody.AppendLine($" {_model.Hibaleiro}");
            emailBody.AppendLine();
            emailBody.AppendLine($"{Lokalizacio.Instance.GetUIStringMagyar("UGYFELREND_SZOVEGE")}:");
            emailBody.AppendLine($" {_model.Megjegyzes}");
            emailBody.AppendLine();
            emailBody.AppendLine($"{Lokalizacio.Instance.GetUIStringMagyar("EMAILMESS_RG")}:");
            emailBody.AppendLine($" {_model.Ugyfel.Nev}");
            emailBody.AppendLine($" {_model.Ugyfel.Email}");
            // Newlines become <br/> first, then every space becomes &nbsp;, so the leading indent
            // of each value line survives in HTML. For example, " Kovács\r\n" becomes
            // "&nbsp;Kovács<br/>". The replacement <br/> contains no space, so the second step
            // leaves it intact.
            return emailBody.ToString().Replace(System.Environment.NewLine, "<br/>").Replace(" ", "&nbsp;"); ;
        }

        RelayCommand eldobasCommand;
        /// <summary>
        /// visszalépés - elvetés az előző nézetre
        /// </summary>
        public RelayCommand EldobasCommand {
            get {
                if (eldobasCommand == null) {
                    // Discarding is always enabled and skips both validation and ULFeltolt, so
                    // edits are never written to the model.
                    eldobasCommand = new RelayCommand(() => this.EldobasExecute(), () => this.EldobasCanExecute());
                }
                return eldobasCommand;
            }
        }
        /// <summary>
        /// kilépés a képernyőről
        /// </summary>
        void EldobasExecute() {
            this.OnVisszalepes();
        }

        /// <summary>
        /// Engedélyezés
        /// </summary>
        bool EldobasCanExecute() {
            return true;
        }

        #endregion

        #region Revert

        public event EventHandler Visszalepes;
        protected void OnVisszalepes() {
            // With no subscribers the null-conditional call does nothing; both a successful send
            // and a discard end here.
            Visszalepes?.Invoke(this, EventArgs.Empty);
        }

        #endregion

        #region Fields

        /// <summary>
        /// Created in the constructor for the customer-instruction operation and the current user;
        /// VMFeltolt reads from it and ULFeltolt writes to it.
        /// </summary>
        readonly Logic.Hibajelzes _model;

        /// <summary>
        /// az üzenetküldés ellenőrzése
        /// </summary>
        readonly List<string> colRendben = new List<string>();


        #endregion Create

        #region Constructor

        /// <summary>
        /// Ügyfél-rendelkezéshez tartozó nézet-modell konstruktora.
        /// </summary>
        public UfRendelkezesViewModel(Kuldemeny kuldemeny) : base(false) {
            // Assigning to IsRendben only raises PropertyChanged; the value is ignored, because
            // the getter derives the state from colRendben.
            IsRendben = false;
            this._model = new Logic.Hibajelzes(Logic.Hibajelzes.JelzesMuvelet.Ugyfelrendelkezes, App.Current.AktualisFelhasznalo);
            // The shipment is attached before VMFeltolt, so the view model is filled from a model
            // that already holds the shipment.
            this._model.SetKuldemeny(kuldemeny);
            VMFeltolt();
            // email rendben
            this.Validator.AddRule(() => this.CimzettEmail,
                            () => {
                                RuleResult result = new RuleResult();
                                if (string.IsNullOrEmpty(this.CimzettEmail)) {
                                    result = RuleResult.Assert(!string.IsNullOrEmpty(this.CimzettEmail), Lokalizacio.Instance.GetUIString("FIELDREQUIRED"));
                                } else {
                                    result = RuleResult.Assert(Regex.IsMatch(this.CimzettEmail, @"^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$"),
                                        Lokalizacio.Instance.GetUIString("VALIDEMAILREQ"));
                                }
                                return result;
                            });
            this.Validator.AddRule(() => this.Masolat,
                            () => {
                                RuleResult result = new RuleResult();
                                if (!string.IsNullOrEmpty(this.Masolat)) {
                                    result = RuleResult.Assert(Regex.IsMatch(this.Masolat, @"^(([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*)(;(\s)*(([A-Za-z0-9_]+)([._-]([A-Za-z0-9]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*))*$"),
                                        Lokalizacio.Instance.GetUIString("VALIDEMAILSREQ"));
                                }
                                return result;
                            });
        }

        #endregion Constructor

        #region Properties

        public bool IsRendben {
            // The getter computes validity from colRendben; the setter discards its value and
            // serves only to notify bindings.
            get { return (this.colRendben.Count == 0); }
            set {
                OnPropertyChanged("IsRendben");
            }
        }

        string mCimzettEmail;
        public string CimzettEmail {
            get { return this.mCimzettEmail; }
            private set {
                // Private setter, so only VMFeltolt assigns it, from the model. The order is
                // remove, store, notify, then revalidate and re-add the name on failure; for
                // example, an invalid address leaves "CimzettEmail" in colRendben and IsRendben
                // false.
                this.colRendben.Remove("CimzettEmail");
                this.mCimzettEmail = value;
                OnPropertyChanged("CimzettEmail");
                if (!this.Validator.Validate(() => this.CimzettEmail).IsValid) {
                    this.colRendben.Add("CimzettEmail");
                    IsRendben = false;
                }
            }
        }

        string mMasolat;
        public string Masolat {
            get { return this.mMasolat; }
            set {
                // Same remove-store-validate pattern as CimzettEmail; its rule makes no assertion
                // for an empty value, so clearing the field takes "Masolat" out of colRendben.
                this.colRendben.Remove("Masolat");
                this.mMasolat = value;
                OnPropertyChanged("Masolat");
                if (!this.Validator.Validate(() => this.Masolat).IsValid) {
                    this.colRendben.Add("Masolat");
                    IsRendben = false;
                }
            }
        }

        string mMegjegyzes;
        public string Megjegyzes {
            get { return this.mMegjegyzes; }
            set {
                // No rule is registered for Megjegyzes in this form, so any text, including empty,
                // leaves colRendben unchanged.
                this.mMegjegyzes = value;
                OnPropertyChanged("Megjegyzes");
            }
        }

        string mHibaleiro;
        public string Hibaleiro {
            get { return this.mHibaleiro; }
            private set {
                // Filled once from the model and never written back by ULFeltolt.
                this.mHibaleiro = value;
                OnPropertyChanged("Hibaleiro");
            }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// felülírt tulajdonságok beírása az entitásba
        /// </summary>
        private void ULFeltolt() {
            // Only the two user-editable fields are written back; CimzettEmail and Hibaleiro have
            // private setters and always come from the model.
            _model.Masolat = this.mMasolat;
            _model.Megjegyzes = this.mMegjegyzes;
        }
        /// <summary>
        /// ViewModell feltöltése
        /// </summary>
        private void VMFeltolt() {
            // Each assignment goes through its setter, so PropertyChanged fires and the validating
            // setters update colRendben.
            this.CimzettEmail = _model.CimzettEmail;
            this.Masolat = _model.Masolat;
            this.Megjegyzes = _model.Megjegyzes;
            this.Hibaleiro = _model.Hibaleiro;
        }
        #endregion Methods
    }
}
