/*
 * Backs a settings screen where the SMTP server data, the sender addresses and the Cc lists for
 * several mail types are edited, checked, saved and tried out with a test mail. The constructor
 * loads the stored SmtpBeallitasok and EmailCimBeallitasok through BeallitasokManager and pushes
 * them through the property setters. It then registers one MvvmValidation rule per sender or Cc
 * field. Setters call Validate, which feeds IsValid, and the sender setters also keep the shared
 * "one sender for all" option and VanFeladoEmail in step. IsValid, FeldolgozasAlatt and
 * VanFeladoEmail together drive BTestButtonEnabled; Save stores both settings objects, Back
 * compares the edits with storage before leaving, and Test sends a mail on a BackgroundWorker that
 * a confirm dialog can cancel.
 */
using Cimiratkitolto.Logic;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using MvvmValidation;
using System.Text.RegularExpressions;
using Cimiratkitolto.Model;
using Telerik.Windows.Controls;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Services.EmailSenderService.Definition;
using Cimiratkitolto.Logic.Services.EmailSenderService.Implementation;

namespace Cimiratkitolto.Gui.ViewModel.Beallitasok
{
    internal class ucBeallitasokEmailViewModel : ViewModelBase
    {
        private const string EmailPattern = "^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$";
        private const string MultipleEmailPattern = "^(([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*)(;(\\s)*(([A-Za-z0-9_]+)([._-]([A-Za-z0-9]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*))*$";

        private RelayCommand _backCommand;
        private RelayCommand _saveCommand;
        private RelayCommand _testCommand;
        /// <summary>
        /// Result of the last ValidateAll run over every registered rule; SaveExecute refuses to
        /// save while it is false.
        /// </summary>
        private bool _isValid;
        public bool bTestButtonEnabled;
        private String cimzettEFJ;
        private String cimzettNemzetkoziEFJ;
        private String cimzettEFJCc;
        private String cimzettNemzetkoziEFJCc;
        private String cimzettHibajelzes;
        private String cimzettHibajelzesCc;
        private String cimzettSzallitasRendeles;
        private String cimzettSzallitasRendelesCc;
        private bool cimzettTajekoztatoMasolatFeladonak;
        private String cimzettUgyfelRendelkezes;
        private String cimzettUgyfelRendelkezesCc;
        private String cimzettUgyfelszolgalat;
        private String cimzettUgyfelszolgalatCc;
        private bool cramMD5;
        private String feladoEFJ;
        private String feladoHibajelzes;
        private String feladoSzallitasRendeles;
        private String feladoTajekoztato;
        private String feladoUgyfelszolgalat;
        /// <summary>
        /// True while a test mail's BackgroundWorker runs; OnTestSelected sets it before
        /// RunWorkerAsync and RunWorkerCompleted clears it.
        /// </summary>
        private bool feldolgozasAlatt;
        /// <summary>
        /// When true, every change to OsszesFeladoEmail is copied into all five sender fields.
        /// </summary>
        private bool osszesFelado;
        private String osszesFeladoEmail;
        private EmailSzolgaltatokEntity selectedSzolgaltato;
        private bool smtpAuthenticationRequired;
        private Nullable<int> smtpPort;
        private bool smtpSSL;
        private String smtpServer;
        private string status;
        private IList<EmailSzolgaltatokEntity> szolgaltatok;
        private String testEmailAddress;
        private String userName;
        private String userPw;
        /// <summary>
        /// True when at least one of the five sender fields holds a non-empty address that passes
        /// its rule; the test button needs it.
        /// </summary>
        private bool vanFeladoEmail;
        /// <summary>
        /// Loaded once in the constructor; the reference never changes, but BackExecute overwrites
        /// its members with the current edits before comparing.
        /// </summary>
        private readonly SmtpBeallitasok _smtpBeallitasok;
        private EmailCimBeallitasok _emailBeallitasok;
        /// <summary>
        /// Service of the running or last test mail; CancelSendingMail reads it from the dialog
        /// callback while the worker may still be sending, and a successful send resets it to null.
        /// </summary>
        private IEmailSenderService _emailSenderService;
        private System.Windows.Visibility _testRecipientVisibility;

        #region Commands
        /// <summary>
        /// Each command is created on first read and then cached, so every binding gets the same
        /// instance.
        /// </summary>
        public RelayCommand BackCommand
        {
            get
            {
                return _backCommand ?? (_backCommand = new RelayCommand(() => this.BackExecute()));
            }
        }
        public RelayCommand SaveCommand
        {
            get
            {
                return _saveCommand ?? (_saveCommand = new RelayCommand(() => this.SaveExecute()));
            }
        }
        public RelayCommand TestCommand
        {
            get
            {
                return _testCommand ?? (_testCommand = new RelayCommand(() => this.TestExecute()));
            }
        }
        #endregion
        /// <summary>
        /// Leaves the screen, but asks first when a test mail is still running or when the edits
        /// differ from storage. During a test the confirm answer goes to
        /// ProcessTheAnswerTesztMegszakit, which cancels the send and then leaves.
        /// </summary>
        private void BackExecute()
        {
            if (FeldolgozasAlatt)
            {
                var messageParameters = new DialogParameters
                {
                    Content = Lokalizacio.Instance.GetUIString("TESZT_MEGSZAKITAS")
                };
                App.Current.SharedDialogService.ShowWindow(messageParameters, DialogWindowType.Confirm, ProcessTheAnswerTesztMegszakit);
                return;
            }


            // The edits are written into the loaded _smtpBeallitasok object itself and compared
            // with a fresh read from storage. The comparison therefore sees the stored state, not
            // the object as it was loaded at start.
            _smtpBeallitasok.bAuthNeeded = SmtpAuthenticationRequired;
            _smtpBeallitasok.smtpPassword = this.UserPw;
            // An empty port field counts as 25 here, the same default SaveExecute stores, so a
            // blank field compared with a stored 25 counts as unchanged.
            if (!this.SmtpPort.HasValue)
            {
                _smtpBeallitasok.smtpPort = 25;
            }
            else
            {
                _smtpBeallitasok.smtpPort = SmtpPort.Value;
            }
            _smtpBeallitasok.smtpServerName = this.SmtpServer;
            _smtpBeallitasok.smtpUser = this.UserName;
            _smtpBeallitasok.sslEnabled = SmtpSSL;
            // Only the sender and Cc fields are compared; the main recipient addresses come from
            // constants in the constructor and take no part.
            var emailcimbeallitasok = new EmailCimBeallitasok
            {
                feladoEFJ = this.FeladoEFJ,
                feladoSzallitasRendeles = this.FeladoSzallitasRendeles,
                feladoTajekoztato = this.FeladoTajekoztato,
                feladoHibajelzes = this.FeladoHibajelzes,
                feladoUgyfelszolgalat = this.FeladoUgyfelszolgalat,
                cimzettEFJCc = this.CimzettEFJCc,
                cimzettNemzetkoziEFJCc = this.CimzettNemzetkoziEFJCc,
                cimzettSzallitasRendelesCc = this.CimzettSzallitasRendelesCc,
                cimzettTajekoztatoMasolatFeladonak = this.CimzettTajekoztatoMasolatFeladonak,
                cimzettHibajelzesCc = this.CimzettHibajelzesCc,
                cimzettUgyfelRendelkezesCc = this.CimzettUgyfelRendelkezesCc,
                cimzettUgyfelszolgalatCc = this.CimzettUgyfelszolgalatCc,
            };
            using (var beallitasokManager = new BeallitasokManager())
            {
                var oldSettings = beallitasokManager.GetSmtpBeallitasok();
                _emailBeallitasok = beallitasokManager.GetEmailCimBeallitasok();
                // With both comparisons equal there is nothing to lose and the screen closes at
                // once; otherwise ProcessTheAnswer closes it only after a yes.
                if (beallitasokManager.SmtpBeallitasEgyezik(oldSettings, _smtpBeallitasok) && beallitasokManager.EmailCimBeallitasEgyezik(emailcimbeallitasok, _emailBeallitasok))
                {
                    this.OnBackSelected();
                    return;
                }
                var messageParameters = new DialogParameters
                {
                    Content = Lokalizacio.Instance.GetUIString("BEALL_RAKERDEZES")
                };
                App.Current.SharedDialogService.ShowWindow(messageParameters, DialogWindowType.Confirm, ProcessTheAnswer);
            }
        }
        /// <summary>
        /// Refuses when any registered rule fails. Otherwise it builds new settings objects from
        /// the fields, stores them and tells the email manager that the SMTP settings changed. Any
        /// exception in building, saving or notifying ends in a single "not saved" alert.
        /// </summary>
        private void SaveExecute()
        {
            if (!this.IsValid)
            {
                var messageParameters = new DialogParameters
                {
                    Content = Lokalizacio.Instance.GetUIString("SMTP_NEM_HELYES")
                };
                App.Current.SharedDialogService.ShowWindow(messageParameters, DialogWindowType.Alert, null);
                return;
            }

            try
            {
                // A fresh SmtpBeallitasok is filled, not _smtpBeallitasok. User, password, SSL and
                // CRAM-MD5 are copied only when authentication is required; otherwise they keep
                // the new object's defaults.
                var smtpSettings = new SmtpBeallitasok();
                smtpSettings.bAuthNeeded = SmtpAuthenticationRequired;
                if (smtpSettings.bAuthNeeded)
                {
                    smtpSettings.smtpPassword = this.UserPw;
                    smtpSettings.smtpUser = this.UserName;
                    smtpSettings.sslEnabled = SmtpSSL;
                    smtpSettings.cramMD5 = CramMD5;
                }
                smtpSettings.smtpServerName = this.SmtpServer;
                // A null port is stored as 25; a port of 0 is stored as entered, while
                // CreateEmailSenderService turns 0 into 25 for a test.
                if (!this.SmtpPort.HasValue)
                {
                    smtpSettings.smtpPort = 25;
                }
                else
                {
                    smtpSettings.smtpPort = SmtpPort.Value;
                }

                var emailcimbeallitasok = new EmailCimBeallitasok
                {
                    feladoEFJ = this.FeladoEFJ,
                    feladoSzallitasRendeles = this.FeladoSzallitasRendeles,
                    feladoTajekoztato = this.FeladoTajekoztato,
                    feladoHibajelzes = this.FeladoHibajelzes,
                    feladoUgyfelszolgalat = this.FeladoUgyfelszolgalat,
                    cimzettEFJCc = this.CimzettEFJCc,
                    cimzettNemzetkoziEFJCc = this.CimzettNemzetkoziEFJCc,
                    cimzettSzallitasRendelesCc = this.CimzettSzallitasRendelesCc,
                    cimzettTajekoztatoMasolatFeladonak = this.CimzettTajekoztatoMasolatFeladonak,
                    cimzettHibajelzesCc = this.CimzettHibajelzesCc,
                    cimzettUgyfelRendelkezesCc = this.CimzettUgyfelRendelkezesCc,
                    cimzettUgyfelszolgalatCc = this.CimzettUgyfelszolgalatCc,
                };

                using (var beallitasokManager = new BeallitasokManager())
                {
                    beallitasokManager.SaveSmtpBeallitasok(smtpSettings);

                    beallitasokManager.SaveEmailCimBeallitasok(emailcimbeallitasok);

                    // Reached only after both saves returned without an exception.
                    App.Current.EmailManager.SmtpBeallitasokValtoztak();

                    var messageParameters = new DialogParameters();
                    messageParameters.Content = Lokalizacio.Instance.GetUIString("SMTP_MENTVE");
                    // Closing this alert runs ProcessTheAnswerSaved, which raises SaveSelected
                    // whatever the dialog result.
                    App.Current.SharedDialogService.ShowWindow(messageParameters, DialogWindowType.Alert, ProcessTheAnswerSaved);
                }
            }
            catch
            {
                var messageParameters = new DialogParameters();
                messageParameters.Content = Lokalizacio.Instance.GetUIString("SMTP_NEM_MENTVE");
                App.Current.SharedDialogService.ShowWindow(messageParameters, DialogWindowType.Alert, null);
            }
        }
        /// <summary>
        /// OnTestSelected either starts a send or, while one runs, offers to cancel it.
        /// </summary>
        private void TestExecute()
        {
            this.OnTestSelected();
        }
        /// <summary>
        /// Raised when the screen should close: directly when nothing changed, or after a yes in
        /// one of the confirm dialogs.
        /// </summary>
        public event EventHandler BackSelected;
        protected void OnBackSelected()
        {
            if (BackSelected != null)
            {
                BackSelected(this, EventArgs.Empty);
            }
        }
        /// <summary>
        /// Raised once the save-confirmation alert has been closed.
        /// </summary>
        public event EventHandler SaveSelected;
        protected void OnSaveSelected()
        {
            if (SaveSelected != null)
            {
                SaveSelected(this, EventArgs.Empty);
            }
        }
        #region properties
        /// <summary>
        /// Setting the same value returns early, so BTestButtonEnabled is recomputed only when
        /// overall validity flips. The button needs a server that passes its own rules, no running
        /// test and a usable sender address.
        /// </summary>
        public bool IsValid
        {
            get { return _isValid; }
            set
            {
                if (_isValid == value)
                {
                    return;
                }

                _isValid = value;
                OnPropertyChanged("IsValid");

                this.BTestButtonEnabled = Validator.Validate(() => this.SmtpServer).IsValid && !this.FeldolgozasAlatt && VanFeladoEmail;
            }
        }
        /// <summary>
        /// Every change reruns all rules through Validate, which can flip IsValid and, through it,
        /// the test button.
        /// </summary>
        public String SmtpServer
        {
            get
            {
                return smtpServer;
            }
            set
            {
                smtpServer = value;
                OnPropertyChanged("SmtpServer");

                Validate();
            }
        }
        public Visibility TestRecipientVisibility
        {
            get
            {
                return this._testRecipientVisibility;
            }
            set
            {
                this._testRecipientVisibility = value;
                OnPropertyChanged("TestRecipientVisibility");
            }
        }
        public String TestEmailAddress
        {
            get
            {
                return testEmailAddress;
            }
            set
            {
                testEmailAddress = value;
                OnPropertyChanged("TestEmailAddress");
            }
        }
        /// <summary>
        /// Null means the field is empty; BackExecute, SaveExecute and CreateEmailSenderService all
        /// read null as 25.
        /// </summary>
        public Nullable<int> SmtpPort
        {
            get
            {
                return smtpPort;
            }
            set
            {
                smtpPort = value;
                OnPropertyChanged("SmtpPort");
            }
        }
        public bool SmtpAuthenticationRequired
        {
            get
            {
                return smtpAuthenticationRequired;
            }
            set
            {
                smtpAuthenticationRequired = value;
                OnPropertyChanged("SmtpAuthenticationRequired");
            }
        }
        public bool SmtpSSL
        {
            get
            {
                return smtpSSL;
            }
            set
            {
                smtpSSL = value;
                OnPropertyChanged("SmtpSSL");
            }
        }
        public bool CramMD5
        {
            get { return cramMD5; }
            set
            {
                cramMD5 = value;
                OnPropertyChanged("CramMD5");
            }
        }
        public String UserName
        {
            get
            {
                return userName;
            }
            set
            {
                userName = value;
                OnPropertyChanged("UserName");
            }
        }
        public String UserPw
        {
            get
            {
                return userPw;
            }
            set
            {
                userPw = value;
                OnPropertyChanged("UserPw");
            }
        }
        /// <summary>
        /// Setting it true disables the test button. The recompute runs the validator, so it is
        /// guarded, and any exception simply leaves the button disabled.
        /// </summary>
        public bool FeldolgozasAlatt
        {
            get
            {
                return feldolgozasAlatt;
            }
            set
            {
                feldolgozasAlatt = value;
                OnPropertyChanged("FeldolgozasAlatt");
                try
                {
                    this.BTestButtonEnabled = Validator.Validate(() => this.SmtpServer).IsValid && !feldolgozasAlatt && VanFeladoEmail;
                }
                catch
                {
                    this.BTestButtonEnabled = false;
                }
            }
        }
        /// <summary>
        /// Multi-line progress text shown to the user; SetStatus prepends new entries and trims old
        /// ones.
        /// </summary>
        public String Status
        {
            get
            {
                return this.status;
            }
            set
            {
                status = value;
                OnPropertyChanged("Status");
            }
        }
        /// <summary>
        /// Within this class it is written only from the setters of IsValid, FeldolgozasAlatt and
        /// VanFeladoEmail, each combining the same three conditions.
        /// </summary>
        public bool BTestButtonEnabled
        {
            get { return bTestButtonEnabled; }
            set
            {
                bTestButtonEnabled = value;
                OnPropertyChanged("BTestButtonEnabled");
            }
        }
        #region Szolgáltatók
        /// <summary>
        /// Read from EmailSzolgaltatok on first access and cached for the view model's lifetime;
        /// the manager is disposed right after the list is fetched.
        /// </summary>
        public IList<EmailSzolgaltatokEntity> Szolgaltatok
        {
            get
            {
                if (szolgaltatok == null)
                {
                    using (var szolgaltatokManager = new EmailSzolgaltatok())
                        szolgaltatok = szolgaltatokManager.GetLista();
                }
                return szolgaltatok;
            }
        }
        /// <summary>
        /// Picking the same instance again does nothing, so reselecting does not overwrite fields
        /// edited after the first pick. A new pick replaces server, port, authentication, SSL, user
        /// and password through ChangeSzolgaltato.
        /// </summary>
        public EmailSzolgaltatokEntity SelectedSzolgaltato
        {
            get { return selectedSzolgaltato; }
            set
            {
                if (Object.ReferenceEquals(selectedSzolgaltato, value))
                    return;
                selectedSzolgaltato = value;
                OnPropertyChanged("SelectedSzolgaltato");
                ChangeSzolgaltato();
            }
        }
        #endregion
        #region  Feladó email címek 
        /// <summary>
        /// Validate runs before the address is cleared, because the OsszesFeladoEmail rule depends
        /// on this flag: with the flag off, an empty value is valid. Turning the flag off empties
        /// OsszesFeladoEmail but leaves the five sender fields as they are.
        /// </summary>
        public bool OsszesFelado
        {
            get { return osszesFelado; }
            set
            {
                osszesFelado = value;
                Validate();
                if (!osszesFelado)
                {
                    OsszesFeladoEmail = "";
                }
                OnPropertyChanged("OsszesFelado");
            }
        }
        /// <summary>
        /// While OsszesFelado is true, each change is copied into all five sender fields by
        /// FeladoEmailOsszesValtozott; while it is false, the value is only validated and
        /// VanFeladoEmail refreshed.
        /// </summary>
        public String OsszesFeladoEmail
        {
            get { return osszesFeladoEmail; }
            set
            {
                osszesFeladoEmail = value;
                Validate();
                FeladoEmailOsszesValtozott();
                OnPropertyChanged("OsszesFeladoEmail");
            }
        }
        /// <summary>
        /// All five sender setters use the same order: store, rerun all rules, then call
        /// FeladoEmailCimEgyezes, which may switch OsszesFelado on when all five now match and
        /// which refreshes VanFeladoEmail.
        /// </summary>
        public String FeladoEFJ
        {
            get { return feladoEFJ; }
            set
            {
                feladoEFJ = value;
                Validate();
                FeladoEmailCimEgyezes();
                OnPropertyChanged("FeladoEFJ");
            }
        }
        public String FeladoSzallitasRendeles
        {
            get { return feladoSzallitasRendeles; }
            set
            {
                feladoSzallitasRendeles = value;
                Validate();
                FeladoEmailCimEgyezes();
                OnPropertyChanged("FeladoSzallitasRendeles");
            }
        }
        public String FeladoTajekoztato
        {
            get { return feladoTajekoztato; }
            set
            {
                feladoTajekoztato = value;
                Validate();
                FeladoEmailCimEgyezes();
                OnPropertyChanged("FeladoTajekoztato");
            }
        }
        public String FeladoHibajelzes
        {
            get { return feladoHibajelzes; }
            set
            {
                feladoHibajelzes = value;
                Validate();
                FeladoEmailCimEgyezes();
                OnPropertyChanged("FeladoHibajelzes");
            }
        }
        public String FeladoUgyfelszolgalat
        {
            get { return feladoUgyfelszolgalat; }
            set
            {
                feladoUgyfelszolgalat = value;
                Validate();
                FeladoEmailCimEgyezes();
                OnPropertyChanged("FeladoUgyfelszolgalat");
            }
        }
        #endregion
        #region Címzett email címek
        /// <summary>
        /// The main recipient addresses are set from EmailCimManager and NemzetkoziEmailCimManager
        /// constants in the constructor and have no validation rule; only the Cc fields are
        /// checked.
        /// </summary>
        public String CimzettEFJ
        {
            get { return cimzettEFJ; }
            set
            {
                cimzettEFJ = value;
                OnPropertyChanged("CimzettEFJ");
            }
        }
        public String CimzettNemzetkoziEFJ
        {
            get { return cimzettNemzetkoziEFJ; }
            set
            {
                cimzettNemzetkoziEFJ = value;
                OnPropertyChanged("CimzettNemzetkoziEFJ");
            }
        }
        /// <summary>
        /// Each Cc setter reruns all rules, so one malformed Cc list makes IsValid false and blocks
        /// SaveExecute.
        /// </summary>
        public String CimzettEFJCc
        {
            get { return cimzettEFJCc; }
            set
            {
                cimzettEFJCc = value;
                OnPropertyChanged("CimzettEFJCc");
                Validate();
            }
        }
        public String CimzettNemzetkoziEFJCc
        {
            get { return cimzettNemzetkoziEFJCc; }
            set
            {
                cimzettNemzetkoziEFJCc = value;
                OnPropertyChanged("CimzettNemzetkoziEFJCc");
                Validate();
            }
        }
        public String CimzettSzallitasRendeles
        {
            get { return cimzettSzallitasRendeles; }
            set
            {
                cimzettSzallitasRendeles = value;
                OnPropertyChanged("CimzettSzallitasRendeles");
            }
        }
        public String CimzettSzallitasRendelesCc
        {
            get { return cimzettSzallitasRendelesCc; }
            set
            {
                cimzettSzallitasRendelesCc = value;
                OnPropertyChanged("CimzettSzallitasRendelesCc");
                Validate();
            }
        }
        public bool CimzettTajekoztatoMasolatFeladonak
        {
            get { return cimzettTajekoztatoMasolatFeladonak; }
            set
            {
                cimzettTajekoztatoMasolatFeladonak = value;
                OnPropertyChanged("CimzettTajekoztatoMasolatFeladonak");
            }
        }
        public String CimzettHibajelzes
        {
            get { return cimzettHibajelzes; }
            set
            {
                cimzettHibajelzes = value;
                OnPropertyChanged("CimzettHibajelzes");
            }
        }
        public String CimzettHibajelzesCc
        {
            get { return cimzettHibajelzesCc; }
            set
            {
                cimzettHibajelzesCc = value;
                OnPropertyChanged("CimzettHibajelzesCc");
                Validate();
            }
        }

        public String CimzettUgyfelszolgalat
        {
            get { return cimzettUgyfelszolgalat; }
            set
            {
                cimzettUgyfelszolgalat = value;
                OnPropertyChanged("CimzettUgyfelszolgalat");
            }
        }
        public String CimzettUgyfelszolgalatCc
        {
            get { return cimzettUgyfelszolgalatCc; }
            set
            {
                cimzettUgyfelszolgalatCc = value;
                OnPropertyChanged("CimzettUgyfelszolgalatCc");
                Validate();
            }
        }
        public String CimzettUgyfelRendelkezes
        {
            get { return cimzettUgyfelRendelkezes; }
            set
            {
                cimzettUgyfelRendelkezes = value;
                OnPropertyChanged("CimzettUgyfelRendelkezes");
                Validate();
            }
        }
        public String CimzettUgyfelRendelkezesCc
        {
            get { return cimzettUgyfelRendelkezesCc; }
            set
            {
                cimzettUgyfelRendelkezesCc = value;
                OnPropertyChanged("CimzettUgyfelRendelkezesCc");
                Validate();
            }
        }

        #endregion
        /// <summary>
        /// Each set recomputes the test button, using the new value directly.
        /// </summary>
        public bool VanFeladoEmail
        {
            get
            {
                return vanFeladoEmail;
            }
            set
            {
                vanFeladoEmail = value;
                OnPropertyChanged("VanFeladoEmail");
                this.BTestButtonEnabled = Validator.Validate(() => this.SmtpServer).IsValid && !this.FeldolgozasAlatt && vanFeladoEmail;
            }
        }
        public String FeladoEmailTeszthez
        {
            get
            {
                if (!String.IsNullOrEmpty(FeladoEFJ) && Validator.Validate(() => this.FeladoEFJ).IsValid)
                {
                    return this.FeladoEFJ;
                }
                if (!String.IsNullOrEmpty(FeladoSzallitasRendeles) && Validator.Validate(() => this.FeladoSzallitasRendeles).IsValid)
                {
                    return this.FeladoSzallitasRendeles;
                }
                if (!String.IsNullOrEmpty(FeladoTajekoztato) && Validator.Validate(() => this.FeladoTajekoztato).IsValid)
                {
                    return this.FeladoTajekoztato;
                }
                if (!String.IsNullOrEmpty(FeladoHibajelzes) && Validator.Validate(() => this.FeladoHibajelzes).IsValid)
                {
                    return this.FeladoHibajelzes;
                }
                if (!String.IsNullOrEmpty(FeladoUgyfelszolgalat) && Validator.Validate(() => this.FeladoUgyfelszolgalat).IsValid)
                {
                    return this.FeladoUgyfelszolgalat;
                }
                VanFeladoEmail = false;
                return "";
            }
        }
        #endregion
        /// <summary>
        /// Loads the stored settings and fills every field through its setter, so the setters'
        /// validation and sender syncing also run during construction.
        /// </summary>
        public ucBeallitasokEmailViewModel()
            : base(false)
        {
            // Set first, so the test button starts from a defined state before any other setter
            // runs.
            this.FeldolgozasAlatt = false;
            this.TestRecipientVisibility = Visibility.Hidden;
            // Any failure in loading, filling or rule registration is caught below and leaves
            // IsValid false, which makes SaveExecute refuse with an alert.
            try
            {
                using (var beallitasokManager = new BeallitasokManager())
                {
                    _smtpBeallitasok = beallitasokManager.GetSmtpBeallitasok();
                    _emailBeallitasok = beallitasokManager.GetEmailCimBeallitasok();
                }
                SmtpServer = _smtpBeallitasok.smtpServerName;
                SmtpPort = _smtpBeallitasok.smtpPort;
                SmtpAuthenticationRequired = _smtpBeallitasok.bAuthNeeded;
                SmtpSSL = _smtpBeallitasok.sslEnabled;
                CramMD5 = _smtpBeallitasok.cramMD5;
                UserName = _smtpBeallitasok.smtpUser;
                UserPw = _smtpBeallitasok.smtpPassword;
                TestEmailAddress = EmailCimManager.EMAIL_CIMZETT_TESZTEMAIL;
                // OsszesFelado is cleared before the sender fields are filled, so
                // FeladoEmailCimEgyezes can tell whether the five stored addresses are all equal.
                // While they are filled one by one, the later fields are still null. If the stored
                // FeladoEFJ is itself null, it already equals them and turns OsszesFelado on at
                // that first step.
                this.OsszesFelado = false;
                this.OsszesFeladoEmail = "";
                FeladoEFJ = _emailBeallitasok.feladoEFJ;
                FeladoSzallitasRendeles = _emailBeallitasok.feladoSzallitasRendeles;
                FeladoTajekoztato = _emailBeallitasok.feladoTajekoztato;
                FeladoHibajelzes = _emailBeallitasok.feladoHibajelzes;
                FeladoUgyfelszolgalat = _emailBeallitasok.feladoUgyfelszolgalat;
                CimzettEFJCc = _emailBeallitasok.cimzettEFJCc;
                CimzettNemzetkoziEFJCc = _emailBeallitasok.cimzettNemzetkoziEFJCc;
                CimzettSzallitasRendelesCc = _emailBeallitasok.cimzettSzallitasRendelesCc;
                CimzettTajekoztatoMasolatFeladonak = _emailBeallitasok.cimzettTajekoztatoMasolatFeladonak;
                CimzettHibajelzesCc = _emailBeallitasok.cimzettHibajelzesCc;
                CimzettUgyfelszolgalatCc = _emailBeallitasok.cimzettUgyfelszolgalatCc;
                CimzettUgyfelRendelkezesCc = _emailBeallitasok.cimzettUgyfelRendelkezesCc;

                // The main recipients are fixed constants, not stored settings.
                CimzettHibajelzes = EmailCimManager.EMAIL_CIMZETT_POSTAHIBAJELZES;
                CimzettUgyfelszolgalat = EmailCimManager.EMAIL_CIMZETT_POSTAUGYFELSZOLGALAT;
                CimzettEFJ = EmailCimManager.EMAIL_CIMZETT_POSTAEFJ;
                CimzettNemzetkoziEFJ = NemzetkoziEmailCimManager.EMAIL_CIMZETT_POSTAEFJ;
                CimzettSzallitasRendeles = EmailCimManager.EMAIL_CIMZETT_POSTASZALLITASRENDELES;
                CimzettUgyfelRendelkezes = EmailCimManager.EMAIL_CIMZETT_POSTAUGYFELRENDELKEZES;
                // Repeats the equality check once all fields are in place; when OsszesFelado is
                // already on, it only refreshes VanFeladoEmail.
                FeladoEmailCimEgyezes();

                // The rules are registered after the fields were filled, so the Validate calls
                // triggered above ran without them. This rule applies only while OsszesFelado is
                // on: then an empty value fails with NEM_LEHET_URES, and anything else must match
                // EmailPattern.
                Validator.AddRule(() => OsszesFeladoEmail, () =>
                {
                    var result = RuleResult.Valid();
                    if (OsszesFelado)
                    {
                        if (string.IsNullOrEmpty(OsszesFeladoEmail))
                        {
                            result.AddError(Lokalizacio.Instance.GetUIString("NEM_LEHET_URES"));
                        }
                        else
                        {
                            result = RuleResult.Assert(Regex.IsMatch(OsszesFeladoEmail, EmailPattern), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL"));
                        }
                    }
                    return result;
                });
                // Each sender field may stay empty; a non-empty value must be a single address
                // matching EmailPattern.
                Validator.AddRule(() => FeladoEFJ, () =>
                {
                    var result = RuleResult.Valid();
                    if (!string.IsNullOrEmpty(FeladoEFJ))
                    {
                        result = RuleResult.Assert(Regex.IsMatch(FeladoEFJ, EmailPattern), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL"));
                    }
                    return result;
                });
                Validator.AddRule(() => FeladoSzallitasRendeles, () =>
                {
                    var result = RuleResult.Valid();
                    if (!string.IsNullOrEmpty(FeladoSzallitasRendeles))
                    {
                        result = RuleResult.Assert(Regex.IsMatch(FeladoSzallitasRendeles, EmailPattern), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL"));
                    }
                    return result;
                });
                Validator.AddRule(() => FeladoTajekoztato, () =>
                {
                    var result = RuleResult.Valid();
                    if (!string.IsNullOrEmpty(FeladoTajekoztato))
                    {
                        result = RuleResult.Assert(Regex.IsMatch(FeladoTajekoztato, EmailPattern), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL"));
                    }
                    return result;
                });
                Validator.AddRule(() => FeladoHibajelzes, () =>
                {
                    var result = RuleResult.Valid();
                    if (!string.IsNullOrEmpty(FeladoHibajelzes))
                    {
                        result = RuleResult.Assert(Regex.IsMatch(FeladoHibajelzes, EmailPattern), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL"));
                    }
                    return result;
                });
                Validator.AddRule(() => FeladoUgyfelszolgalat, () =>
                {
                    var result = RuleResult.Valid();
                    if (!string.IsNullOrEmpty(FeladoUgyfelszolgalat))
                    {
                        result = RuleResult.Assert(Regex.IsMatch(FeladoUgyfelszolgalat, EmailPattern), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL"));
                    }
                    return result;
                });
                // Cc fields may stay empty; otherwise the whole string must match
                // MultipleEmailPattern, so one bad address fails the entire field.
                Validator.AddRule(() => CimzettEFJCc, () =>
                {
                    var result = RuleResult.Valid();
                    if (!string.IsNullOrEmpty(CimzettEFJCc))
                    {
                        result = RuleResult.Assert(Regex.IsMatch(CimzettEFJCc, MultipleEmailPattern), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL"));
                    }
                    return result;
                });
                Validator.AddRule(() => CimzettNemzetkoziEFJCc, () =>
                {
                    var result = RuleResult.Valid();
                    if (!string.IsNullOrEmpty(CimzettNemzetkoziEFJCc))
                    {
                        result = RuleResult.Assert(Regex.IsMatch(CimzettNemzetkoziEFJCc, MultipleEmailPattern), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL"));
                    }
                    return result;
                });
                Validator.AddRule(() => CimzettSzallitasRendelesCc, () =>
                {
                    var result = RuleResult.Valid();
                    if (!string.IsNullOrEmpty(CimzettSzallitasRendelesCc))
                    {
                        result = RuleResult.Assert(Regex.IsMatch(CimzettSzallitasRendelesCc, MultipleEmailPattern), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL"));
                    }
                    return result;
                });
                Validator.AddRule(() => CimzettHibajelzesCc, () =>
                {
                    var result = RuleResult.Valid();
                    if (!string.IsNullOrEmpty(CimzettHibajelzesCc))
                    {
                        result = RuleResult.Assert(Regex.IsMatch(CimzettHibajelzesCc, MultipleEmailPattern), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL"));
                    }
                    return result;
                });
                Validator.AddRule(() => CimzettUgyfelRendelkezesCc, () =>
                {
                    var result = RuleResult.Valid();
                    if (!string.IsNullOrEmpty(CimzettUgyfelRendelkezesCc))
                    {
                        result = RuleResult.Assert(Regex.IsMatch(CimzettUgyfelRendelkezesCc, MultipleEmailPattern), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL"));
                    }
                    return result;
                });
                Validator.AddRule(() => CimzettUgyfelszolgalatCc, () =>
                {
                    var result = RuleResult.Valid();
                    if (!string.IsNullOrEmpty(CimzettUgyfelszolgalatCc))
                    {
                        result = RuleResult.Assert(Regex.IsMatch(CimzettUgyfelszolgalatCc, MultipleEmailPattern), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL"));
                    }
                    return result;
                });
            }
            catch
            {
                // Forced false even if some of the setters above had already run and computed a
                // different value.
                IsValid = false;
            }
        }
        /// <summary>
        /// Switches OsszesFelado on when all five sender fields are equal, using string equality,
        /// so two nulls or two empty strings also match. Setting OsszesFeladoEmail then copies the
        /// value back into all five fields. Their setters call this method again, but with
        /// OsszesFelado now true the check is skipped, so the calls stop after one round. Once the
        /// flag is on, later edits to single fields leave it on; only its own setter turns it off.
        /// </summary>
        private void FeladoEmailCimEgyezes()
        {
            if (!OsszesFelado)
            {
                if (FeladoEFJ == FeladoHibajelzes && FeladoEFJ == FeladoSzallitasRendeles && FeladoEFJ == FeladoTajekoztato && FeladoEFJ == FeladoUgyfelszolgalat)
                {
                    OsszesFelado = true;
                    OsszesFeladoEmail = FeladoEFJ;
                }
                else
                {
                    // The OsszesFelado setter already clears OsszesFeladoEmail; the second
                    // assignment runs the same path with the flag off, which leaves the sender
                    // fields untouched.
                    OsszesFelado = false;
                    OsszesFeladoEmail = "";
                }
            }
            VanFeladoemailBeallitas();
        }
        /// <summary>
        /// Pushes the shared address into every sender field only while the shared option is on;
        /// each of those setters reruns validation and FeladoEmailCimEgyezes.
        /// </summary>
        private void FeladoEmailOsszesValtozott()
        {
            if (OsszesFelado)
            {
                FeladoEFJ = OsszesFeladoEmail;
                FeladoHibajelzes = OsszesFeladoEmail;
                FeladoSzallitasRendeles = OsszesFeladoEmail;
                FeladoTajekoztato = OsszesFeladoEmail;
                FeladoUgyfelszolgalat = OsszesFeladoEmail;
            }
            VanFeladoemailBeallitas();
        }
        /// <summary>
        /// Uses the same order and test as FeladoEmailTeszthez but only sets the flag; the first
        /// field that passes stops the search.
        /// </summary>
        private void VanFeladoemailBeallitas()
        {
            if (!String.IsNullOrEmpty(FeladoEFJ) && Validator.Validate(() => this.FeladoEFJ).IsValid)
            {
                VanFeladoEmail = true;
            }
            else if (!String.IsNullOrEmpty(FeladoSzallitasRendeles) && Validator.Validate(() => this.FeladoSzallitasRendeles).IsValid)
            {
                VanFeladoEmail = true;
            }
            else if (!String.IsNullOrEmpty(FeladoTajekoztato) && Validator.Validate(() => this.FeladoTajekoztato).IsValid)
            {
                VanFeladoEmail = true;
            }
            else if (!String.IsNullOrEmpty(FeladoHibajelzes) && Validator.Validate(() => this.FeladoHibajelzes).IsValid)
            {
                VanFeladoEmail = true;
            }
            else if (!String.IsNullOrEmpty(FeladoUgyfelszolgalat) && Validator.Validate(() => this.FeladoUgyfelszolgalat).IsValid)
            {
                VanFeladoEmail = true;
            }
            else
            {
                VanFeladoEmail = false;
            }
        }
        /// <summary>
        /// Starts a test mail when none is running; otherwise asks whether to cancel the running
        /// one. DoWork runs on a pool thread, while RunWorkerCompleted runs on the starting
        /// thread's synchronization context, which is the UI thread when the command comes from the
        /// screen.
        /// </summary>
        protected void OnTestSelected()
        {
            if (!FeldolgozasAlatt)
            {
                var worker = new System.ComponentModel.BackgroundWorker();
                worker.DoWork += (sender, e) =>
                {
                    SetStatus(Lokalizacio.Instance.GetUIString("TESZT_KULDESE"));
                    // The service is stored in the field before sending, so CancelSendingMail can
                    // reach it while SendMail is still running.
                    _emailSenderService = CreateEmailSenderService();
                    var feladoEmail = new EmailAddress(FeladoEmailTeszthez);
                    var to = TestEmailAddress;
                    var cc = FeladoEmailTeszthez;
                    Logolas.Instance.InfoFormat("Teszt email küldése... (címzett: {0}, cc:{1})", to, cc);
                    var emailMessage = new EmailMessage
                    {
                        Sender = feladoEmail
                    };
                    var tos = to.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries);
                    foreach (var s in tos)
                    {
                        if (!string.IsNullOrEmpty(s))
                        {
                            emailMessage.To.Add((EmailAddress)s.Trim());
                        }
                    }
                    // The Cc is the chosen test sender itself, split the same way but not trimmed.
                    var ccs = cc.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries);
                    foreach (var s in ccs)
                    {
                        if (!string.IsNullOrEmpty(s))
                        {
                            emailMessage.Cc.Add((EmailAddress)s);
                        }
                    }
                    emailMessage.Body = Lokalizacio.Instance.GetUIString("TESZT_SZOVEG");
                    emailMessage.Subject = Lokalizacio.Instance.GetUIString("TESZT");
                    // An exception here ends DoWork and arrives in RunWorkerCompleted as
                    // args.Error.
                    _emailSenderService.SendMail(emailMessage);
                };
                worker.RunWorkerCompleted += (sender, args) =>
                {
                    // Cleared first, so the test button is recomputed whatever the outcome.
                    FeldolgozasAlatt = false;
                    if (args.Error == null)
                    {
                        _emailSenderService = null;
                        SetStatus(Lokalizacio.Instance.GetUIString("TESZT_EMAIL_ELKULDVE"));
                    }
                    else if (_emailSenderService != null)
                    {
                        // An error counts as a cancellation when the service reports IsCancelled;
                        // otherwise it is shown as a failure and logged with the exception.
                        if (_emailSenderService.IsCancelled)
                        {
                            SetStatus(Lokalizacio.Instance.GetUIString("TESZT_EMAIL_MEGSZAKITVA"));
                            Logolas.Instance.InfoFormat("Teszt email küldése canceled.");
                        }
                        else
                        {
                            SetStatus(Lokalizacio.Instance.GetUIString("TESZT_HIBA"));
                            Logolas.Instance.Error("Teszt email küldése hibára futott!", args.Error);
                        }
                    }
                };
                // Status is cleared so each run starts a fresh log. FeldolgozasAlatt is set before
                // the worker starts, so a second click takes the cancel branch.
                Status = "";
                this.FeldolgozasAlatt = true;
                worker.RunWorkerAsync(_emailSenderService);
            }
            else
            {
                var messageParameters = new DialogParameters
                {
                    Content = Lokalizacio.Instance.GetUIString("TESZT_MEGSZAKITAS")
                };
                App.Current.SharedDialogService.ShowWindow(messageParameters, DialogWindowType.Confirm, CancelSendingMail);
                return;
            }
        }
        /// <summary>
        /// Builds a sender from the current, possibly unsaved, field values, so a test checks what
        /// is on screen rather than what is stored. A null or zero port becomes 25: an empty field
        /// gives 25, while 587 stays 587. Unlike SaveExecute, user, password and SSL are passed
        /// even when authentication is off.
        /// </summary>
        private IEmailSenderService CreateEmailSenderService()
        {
            var port = (SmtpPort.HasValue ? SmtpPort.GetValueOrDefault() : 25);
            if (port == 0)
            {
                port = 25;
            }
            return EmailSenderServiceFactory.Create(new SmtpSettings
            {
                ServerName = SmtpServer,
                SmtpPort = port,
                AuthenticationNeeded = SmtpAuthenticationRequired,
                SslEnabled = SmtpSSL,
                Password = UserPw,
                UserName = UserName,
                UseCramMd5Authentication = CramMD5
            });
        }
        /// <summary>
        /// DialogResult is a nullable bool, so only an explicit yes leaves; closing the dialog
        /// without an answer keeps the screen open.
        /// </summary>
        public void ProcessTheAnswer(Telerik.Windows.Controls.WindowClosedEventArgs result)
        {
            if (result.DialogResult == true)
            {
                this.OnBackSelected();
            }
        }
        /// <summary>
        /// Runs for any way the save alert closes, since the result is not checked.
        /// </summary>
        public void ProcessTheAnswerSaved(Telerik.Windows.Controls.WindowClosedEventArgs result)
        {
            this.OnSaveSelected();
        }

        /// <summary>
        /// Acts only on a yes and when a service exists. Any exception from Cancel is discarded, so
        /// this dialog callback does not throw.
        /// </summary>
        private void CancelSendingMail(WindowClosedEventArgs result)
        {
            if (result.DialogResult == true)
            {
                if (_emailSenderService != null)
                {
                    try
                    {
                        _emailSenderService.Cancel();
                    }
                    catch (Exception) { }
                }
            }
        }
        /// <summary>
        /// Passes its own result on, so the inner yes check also passes. The running send is asked
        /// to cancel, and the screen closes without waiting for the worker to finish.
        /// </summary>
        public void ProcessTheAnswerTesztMegszakit(Telerik.Windows.Controls.WindowClosedEventArgs result)
        {
            if (result.DialogResult == true)
            {
                CancelSendingMail(result);
                OnBackSelected();
            }
        }
        /// <summary>
        /// Copies the chosen provider's SMTP data over the fields: missing flags become false,
        /// missing texts become empty and a missing port becomes 25. CRAM-MD5 is always turned off.
        /// SmtpServer's setter already validates, but the final Validate runs once more after every
        /// field is set.
        /// </summary>
        private void ChangeSzolgaltato()
        {
            if (SelectedSzolgaltato.SMTP_IS_NEED_AUTH.HasValue)
            {
                SmtpAuthenticationRequired = SelectedSzolgaltato.SMTP_IS_NEED_AUTH.Value;
            }
            else
            {
                SmtpAuthenticationRequired = false;
            }

            if (SelectedSzolgaltato.SMTP_IS_SSL_ENABLED.HasValue)
            {
                SmtpSSL = SelectedSzolgaltato.SMTP_IS_SSL_ENABLED.Value;
            }
            else
            {
                SmtpSSL = false;
            }
            UserPw = SelectedSzolgaltato.SMTP_PASSWORD ?? "";
            SmtpPort = SelectedSzolgaltato.SMTP_PORT ?? 25;
            SmtpServer = SelectedSzolgaltato.SMTP_SERVER_NAME ?? "";
            UserName = SelectedSzolgaltato.SMTP_USER_NAME ?? "";
            CramMD5 = false;
            this.Validate();
        }
        /// <summary>
        /// Runs every registered rule, not just the one for the changed property, so IsValid
        /// reflects the whole form.
        /// </summary>
        private void Validate()
        {
            this.IsValid = Validator.ValidateAll().IsValid;
        }

        /// <summary>
        /// Prepends a message to Status, newest first, keeping at most three lines. When Status
        /// already has more than two lines, its oldest line is dropped first. For example,
        /// "C\nB\nA" splits into three parts, so "A" goes, leaving "C\nB", and adding "D" gives
        /// "D\nC\nB"; with only "B\nA", adding "C" gives "C\nB\nA" unchanged otherwise.
        /// </summary>
        private void SetStatus(string sUzenet)
        {
            if (string.IsNullOrEmpty(Status))
            {
                Status = sUzenet;
            }
            else
            {
                if (Status.Split(new string[] { Environment.NewLine }, StringSplitOptions.None).Length > 2)
                {
                    Status = Status.Substring(0, Status.LastIndexOf(Environment.NewLine));
                }
                Status = sUzenet + Environment.NewLine + Status;
            }
        }
    }
}
