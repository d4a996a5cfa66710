/*
 * Collects the recipient address, optional copy addresses and a note for a customer-instruction
 * message about an international shipment, then sends it as HTML e-mail through a Hibajelzes
 * model. The constructor builds the model, copies its values into the properties and registers one
 * rule each for CimzettEmail and Masolat. Those two setters re-check their own field and keep
 * failing names in colRendben. IsRendben is true when that list is empty and enables the send
 * command. Sending revalidates everything, copies Masolat and Megjegyzes back to the model and
 * builds the body. It then shows the returned message, or raises Visszalepes when the message is
 * empty. The discard command raises Visszalepes directly.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using MvvmValidation;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Telerik.Windows.Controls;
using System.Windows.Controls;
using System.Windows;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// ViewModel for sending the customer instruction e-mail of an international shipment
    /// </summary>
    class NemzetkoziUfRendelkezesViewModel : ViewModelBase
    {
        #region Fields
        RelayCommand emailKuldesCommand;
        RelayCommand eldobasCommand;
        readonly Hibajelzes _model;
        string mCimzettEmail;
        string mHibaleiro;
        string mMasolat;
        string mMegjegyzes;
        #endregion // Fields

        #region Constructor
        public NemzetkoziUfRendelkezesViewModel(NemzetkoziKuldemeny kuldemeny)
            : base(false)
        {
            // The IsRendben setter ignores the value and only raises a change notification.
            IsRendben = false;
            _model = new Hibajelzes(Hibajelzes.JelzesMuvelet.Ugyfelrendelkezes, App.Current.AktualisFelhasznalo);
            _model.SetNemzetkoziKuldemeny(kuldemeny);
            // The model's values are copied in before the rules below are registered.
            VMFeltolt();
            Validator.AddRule(() => this.CimzettEmail, () =>
            {

                RuleResult result = new RuleResult();
                if (string.IsNullOrEmpty(this.CimzettEmail))
                    result = RuleResult.Assert(!string.IsNullOrEmpty(this.CimzettEmail), Lokalizacio.Instance.GetUIString("FIELDREQUIRED"));
                else
                    result = RuleResult.Assert(Regex.IsMatch(this.CimzettEmail, @"^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$"), Lokalizacio.Instance.GetUIString("VALIDEMAILREQ"));
                return result;
            });
            Validator.AddRule(() => Masolat, () =>
            {
                RuleResult result = new RuleResult();
                if (!String.IsNullOrEmpty(this.Masolat))
                {
                    result = RuleResult.Assert(Regex.IsMatch(this.Masolat, @"^(([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*)(;(\s)*(([A-Za-z0-9_]+)([._-]([A-Za-z0-9]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*))*$")
                        , Lokalizacio.Instance.GetUIString("VALIDEMAILSREQ"));
                }
                return result;

            });
        }
        #endregion // Constructor

        #region EmailKuldesCommand
        /// <summary>
        /// Returns the command that email küléséét.
        /// </summary>
        public RelayCommand EmailKuldesCommand
        {
            get
            {
                if (emailKuldesCommand == null)
                {
                    emailKuldesCommand = new RelayCommand(EmailKuldesExecute, EmailKuldesCanExecute);
                }
                return emailKuldesCommand;
            }
        }

        private void EmailKuldesExecute()
        {
            // All rules run again at send time, whatever IsRendben says.
            if (Validator.ValidateAll().IsValid == true)
            {
                string uzenet = "error";
                ULFeltolt();
                uzenet = _model.EmailKuld(App.Current.EmailManager, Lokalizacio.Instance.GetUIString("EMAILERROR"),Level_generalas());
                // EmailKuld returns an empty string on success, which leaves the window. Any other
                // text is shown in a wrapped, 250-wide alert, and the window stays open.
                if (uzenet != "")
                {
                    var TextBlock = new TextBlock { TextWrapping = TextWrapping.Wrap, Text = uzenet, Width = 250 };
                    var p = new DialogParameters
                    {
                        Content = TextBlock,
                    };
                    App.Current.SharedDialogService.ShowWindow(p, DialogWindowType.Alert, ProcessTheAnswer);
                }
                else
                    OnVisszalepes();
            }
        }
        public void ProcessTheAnswer(WindowClosedEventArgs result)
        {
            // Only reads the alert's result. Closing the alert takes no further action.
            var ok = result.DialogResult;
        }
        private bool EmailKuldesCanExecute()
        {
            // Send is enabled only while no field is recorded as failing in colRendben.
            return IsRendben;
        }
        private string Level_generalas() //generálja a leírásokat
        {
            var sb = new StringBuilder();
            // The body labels use GetUIStringMagyar, while dialog texts use GetUIString.
            sb.AppendLine($"{Lokalizacio.Instance.GetUIStringMagyar("EMAILMESS_TC")}");
            sb.AppendLine();
            sb.AppendLine();
            sb.AppendLine($"{Lokalizacio.Instance.GetUIStringMagyar("KULDEMENY_ADATAI")}:");
            sb.AppendLine($" {_model.Hibaleiro}");
            sb.AppendLine();
            sb.AppendLine($"{Lokalizacio.Instance.GetUIStringMagyar("UGYFELREND_SZOVEGE")}:");
            sb.AppendLine($" {_model.Megjegyzes}");
            sb.AppendLine();
            sb.AppendLine($"{Lokalizacio.Instance.GetUIStringMagyar("EMAILMESS_RG")}:");
            sb.AppendLine($" {_model.Ugyfel.Nev}");
            sb.AppendLine($" {_model.Ugyfel.Email}");
            // The body is sent as HTML. Line breaks become <br/>, and every space becomes &nbsp;,
            // which keeps the leading indents.
            return sb.ToString().Replace(System.Environment.NewLine, "<br/>").Replace(" ","&nbsp;");
        }
        #endregion // EmailKuldesCommand

        #region EldobasCommand
        /// <summary>
        /// Returns the command that eldobási parancsot, ami bezárja az ablakot.
        /// </summary>
        public RelayCommand EldobasCommand
        {
            get
            {
                if (eldobasCommand == null)
                {
                    eldobasCommand = new RelayCommand(EldobasExecute, EldobasCanExecute);
                }
                return eldobasCommand;
            }
        }

        private void EldobasExecute() => OnVisszalepes();


        private bool EldobasCanExecute() => true;
        #endregion // EldobasCommand

        #region Events
        public event EventHandler Visszalepes;

        protected void OnVisszalepes()
        {
            Visszalepes?.Invoke(this, EventArgs.Empty);
        }
        #endregion // Events
        #region Validation
        /// <summary>
        /// Holds the names of the properties whose last check failed. It is empty when everything
        /// passes.
        /// </summary>
        readonly List<string> colRendben = new List<string>();
        public bool IsRendben {
            get => colRendben.Count == 0;
            set => OnPropertyChanged("IsRendben");
        }
        #endregion
        #region ViewModelProps
        public string CimzettEmail
        {
            get => mCimzettEmail;
            private set
            {
                // The name is removed before re-checking and added back only on failure, so it
                // appears at most once.
                colRendben.Remove("CimzettEmail");
                mCimzettEmail = value;
                OnPropertyChanged("CimzettEmail");
                if (!Validator.Validate(() => this.CimzettEmail).IsValid)
                {
                    colRendben.Add("CimzettEmail");
                    IsRendben = false;
                }
            }
        }
        public string Masolat
        {
            get => mMasolat;
            set
            {
                colRendben.Remove("Masolat");
                mMasolat = value;
                OnPropertyChanged("Masolat");
                if (!Validator.Validate(() => this.Masolat).IsValid)
                {
                    colRendben.Add("Masolat");
                    IsRendben = false;
                }
            }
        }
        public string Megjegyzes
        {
            get => mMegjegyzes;
            set
            {
                mMegjegyzes = value;
                OnPropertyChanged("Megjegyzes");
            }
        }
        public string Hibaleiro
        {
            get => mHibaleiro;
            private set
            {
                mHibaleiro = value;
                OnPropertyChanged("Hibaleiro");
            }
        }
        #endregion

        #region Util
        /// <summary>
        /// Only Masolat and Megjegyzes go back to the model. CimzettEmail has a private setter and
        /// is only ever taken from the model.
        /// </summary>
        void ULFeltolt()
        {
            _model.Masolat = mMasolat;
            _model.Megjegyzes = mMegjegyzes;
        }
        void VMFeltolt()
        {
            // These assignments go through the setters, so the two checked fields update
            // colRendben and raise change notifications.
            CimzettEmail = _model.CimzettEmail;
            Masolat = _model.Masolat;
            Megjegyzes = _model.Megjegyzes;
            Hibaleiro = _model.Hibaleiro;
        }
        #endregion
    }
}
