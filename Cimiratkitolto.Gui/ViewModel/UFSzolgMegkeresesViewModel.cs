/*
 * Backs a general customer-service message form that works like the customer-instruction form but
 * without a shipment. The constructor creates a Hibajelzes model for the customer-service
 * operation. It registers rules for the recipient, the copy list and a required message text, and
 * only then copies the model's values into the properties. Setters record failing property names
 * in colRendben, and IsRendben keeps the send command disabled while that list is non-empty.
 * Sending revalidates, writes the copy list and message back to the model and builds an HTML body,
 * then either shows any error text in an alert or raises Visszalepes on success.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using MvvmValidation;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.Navigation;

namespace Cimiratkitolto.Gui.ViewModel {
    class UfSzolgMegkeresesViewModel : ViewModelBase {
        #region Commands

        RelayCommand emailKuldesCommand;
        /// <summary>
        /// kommunikációs üzenet küldése
        /// </summary>
        public RelayCommand EmailKuldesCommand {
            get {
                if (emailKuldesCommand == null) {
                    // Built lazily once and cached; its CanExecute just reads IsRendben.
                    emailKuldesCommand = new RelayCommand(() => this.EmailKuldesExecute(), () => this.EmailKuldesCanExecute());
                }
                return emailKuldesCommand;
            }
        }
        /// <summary>
        /// üzenetküldés megvalósítása
        /// </summary>
        void EmailKuldesExecute() {
            // ValidateAll checks all three rules together, including the required message text,
            // before anything is sent.
            if (Validator.ValidateAll().IsValid) {
                string response = "error";
                // Masolat and Megjegyzes must reach _model before Level_generalas runs, since the
                // body reads the message text from _model.
                ULFeltolt();
                // Success is signalled by an empty return string; anything else is treated as
                // alert text.
                response = _model.EmailKuld(App.Current.EmailManager, Lokalizacio.Instance.GetUIString("EMAILERROR"), Level_generalas());
                if (response != "") {
                    // The dialog parameters are filled after construction, and the error text is
                    // shown wrapped at a fixed 250 width.
                    DialogParameters dialogoParam = new DialogParameters();
                    TextBlock messageStr = new TextBlock {
                        TextWrapping = TextWrapping.Wrap,
                        Text = response,
                        Width = 250
                    };
                    dialogoParam.Content = messageStr;
                    // After an error the form stays open, so the user can correct fields and
                    // retry.
                    App.Current.SharedDialogService.ShowWindow(dialogoParam, DialogWindowType.Alert, ProcessTheAnswer);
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
            // Only the setter-time state in colRendben is consulted here; the full check happens
            // in EmailKuldesExecute.
            return IsRendben;
        }
        /// <summary>
        /// Üzenet előállítása
        /// </summary>
        /// <returns>a kialakított üzenet</returns>
        private string Level_generalas() {
            // The headings are fixed Hungarian literals inside interpolated strings, not
            // localization lookups, so changing them means editing this method.
            StringBuilder emailBody = new StringBuilder();
            emailBody.AppendLine($"{"Tisztelt Címzett!"}");
            emailBody.AppendLine();
            emailBody.AppendLine($"{"Ügyfél adatok"}:");
            // Hibaleiro and the customer's name and e-mail are read from _model, and each value
            // line is indented by one space for the &nbsp; conversion.
            emailBody.AppendLine($" {_model.Hibaleiro}");
            emailBody.AppendLine();
            emailBody.AppendLine($"{"Üzenet szövege"}:");
            emailBody.AppendLine($" {_model.Megjegyzes}");
            emailBody.AppendLine();
            emailBody.AppendLine();
            emailBody.AppendLine($"{"Üdvözlettel"}:");
            emailBody.AppendLine($" {_model.Ugyfel.Nev}");
            emailBody.AppendLine($" {_model.Ugyfel.Email}");
            // Newlines become <br/>, then spaces become &nbsp;. For example, " Név\r\n" becomes
            // "&nbsp;Név<br/>". The order is safe because <br/> contains no space.
            return emailBody.ToString().Replace(System.Environment.NewLine, "<br/>").Replace(" ", "&nbsp;"); ;
        }

        RelayCommand eldobasCommand;
        /// <summary>
        /// visszalépés - elvetés az előző nézetre
        /// </summary>
        public RelayCommand EldobasCommand {
            get {
                if (eldobasCommand == null) {
                    // Always enabled; discarding skips validation and ULFeltolt, so nothing typed
                    // reaches the model.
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
            // Raised both after a successful send and on discard; it is a no-op when nobody has
            // subscribed.
            Visszalepes?.Invoke(this, EventArgs.Empty);
        }

        #endregion

        #region Fields

        /// <summary>
        /// Created in the constructor for the customer-service operation and the current user;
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
        /// Szolgáltatási megkereséshez tartozó nézet-modell konstruktora.
        /// </summary>
        public UfSzolgMegkeresesViewModel() : base(false) {
            // Only raises PropertyChanged; the getter derives the actual state from colRendben.
            IsRendben = false;
            // No shipment is attached here; the model is created only from the operation kind and
            // the current user.
            this._model = new Logic.Hibajelzes(Logic.Hibajelzes.JelzesMuvelet.Ugyfelszolgalat, App.Current.AktualisFelhasznalo);
            // email rendben
            this.Validator.AddRule(() => this.CimzettEmail, 
                            () => {
                                RuleResult result = new RuleResult();
                                if (string.IsNullOrEmpty(this.CimzettEmail)) {
                                    result = RuleResult.Assert(!string.IsNullOrEmpty(this.CimzettEmail), Lokalizacio.Instance.GetUIString("FIELDREQUIRED"));
                                }
                                else {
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
            // Megjegyzes is required in this form: a null or empty text fails with FIELDREQUIRED.
            this.Validator.AddRule(() => this.Megjegyzes, 
                            () => RuleResult.Assert(!string.IsNullOrEmpty(this.Megjegyzes),
                                Lokalizacio.Instance.GetUIString("FIELDREQUIRED")));
            // VMFeltolt runs after the rules are registered, so the validating setters check the
            // initial model values. For example, an empty Megjegyzes from the model puts
            // "Megjegyzes" into colRendben and the send command starts disabled.
            VMFeltolt();
        }

        #endregion Constructor

        #region Properties

        public bool IsRendben {
            // Validity is derived from colRendben; the assigned value is ignored and only triggers
            // a change notification.
            get { return (this.colRendben.Count == 0); }
            private set {
                OnPropertyChanged("IsRendben");
            }
        }

        string mCimzettEmail;
        public string CimzettEmail {
            get { return this.mCimzettEmail; }
            private set {
                // Only VMFeltolt sets the recipient. Removing first, then re-adding on a failed
                // check, keeps colRendben's entry in step with the latest value.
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
                // A value that fails the copy-list rule records "Masolat" in colRendben; a later
                // valid or empty value removes it.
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
                // Unlike the other form, Megjegyzes is validated here, so typing any text removes
                // its name from colRendben and clearing it adds the name back.
                this.colRendben.Remove("Megjegyzes");
                this.mMegjegyzes = value;
                OnPropertyChanged("Megjegyzes");
                if (!this.Validator.Validate(() => this.Megjegyzes).IsValid) {
                    this.colRendben.Add("Megjegyzes");
                    IsRendben = false;
                }
            }
        }

        string mHibaleiro;
        public string Hibaleiro {
            get { return this.mHibaleiro; }
            private set {
                // Set only from the model in VMFeltolt and never written back.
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
            // Only the user-editable fields go back to the model; the recipient and Hibaleiro are
            // read-only in this view model.
            _model.Masolat = this.mMasolat;
            _model.Megjegyzes = this.mMegjegyzes;
        }
        /// <summary>
        /// ViewModell feltöltése
        /// </summary>
        private void VMFeltolt() {
            // Each value passes through its setter, so bindings are notified and the three
            // validated properties update colRendben.
            this.CimzettEmail = _model.CimzettEmail;
            this.Masolat = _model.Masolat;
            this.Megjegyzes = _model.Megjegyzes;
            this.Hibaleiro = _model.Hibaleiro;
        }
        #endregion Methods
    }
}
