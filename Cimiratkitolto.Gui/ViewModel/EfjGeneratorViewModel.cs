/*
 * Backs a form that collects sender and copy e-mail addresses, the delivery channel and a target
 * folder before letting Generator go on. The addresses live on the generator's CimzesiAdatok,
 * while channel and folder are cached in fields and mirrored into EfjBeallitasok by the property
 * setters, which also re-run the matching validation rule. Save is enabled only while IsValid
 * passes, and it hands the settings to Generator.Continue before raising FinishEvent. Cancel calls
 * Generator.Cancel before raising CancelEvent.
 */
using Cimiratkitolto.Gui.Services.DialogService;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Efj;
using MvvmValidation;
using System;
using System.Text.RegularExpressions;
using System.Windows.Input;

namespace Cimiratkitolto.Gui.ViewModel
{
    public class EfjGeneratorViewModel : ViewModelBase
    {
        #region Mezők és tulajdonságok

        /// <summary>
        /// Built once in the constructor from Feladojegyzek and the app setting, and never
        /// recomputed.
        /// </summary>
        private readonly string _targy;

        private ICommand _cancelCommand;
        private string _celMappa;
        private bool _emailCsatorna;
        private ICommand _saveCommand;
        /// <summary>
        /// _csatorna and _emailCsatorna mirror EfjBeallitasok.Csatorna; outside the constructor
        /// only the Csatorna setter changes them, and it updates all three together.
        /// </summary>
        private Model.EfjCsatorna _csatorna;
        private ICommand _tallozasCommand;

        public Model.EfjKuldesBeallitas EfjBeallitasok { get; set; }
        public Logic.Feladojegyzek Feladojegyzek { get; set; }
        public Logic.Efj.Generator Generator { get; set; }

        public string Targy
        {
            get { return _targy; }
        }

        public bool IsEmailEnabled
        {
            get { return _emailCsatorna; }
        }

        public ICommand SaveCommand
        {
            get
            {
                if (_saveCommand == null)
                {
                    // IsValid is the can-execute predicate, so Save stays disabled until the
                    // addresses (on the e-mail channel) and an existing target folder pass.
                    _saveCommand = new RelayCommand(() => Finish(), () => IsValid());
                }

                return _saveCommand;
            }
        }

        public ICommand CancelCommand
        {
            get
            {
                if (_cancelCommand == null)
                {
                    _cancelCommand = new RelayCommand(() => Cancel());
                }

                return _cancelCommand;
            }
        }

        #endregion

        #region Konstruktor, eseménykezelők

        /// <summary>
        /// Leaves EfjBeallitasok, Feladojegyzek and Generator null, although the bound properties
        /// and commands all dereference them.
        /// </summary>
        public EfjGeneratorViewModel() 
            : base (false)
        { }

        public EfjGeneratorViewModel(Model.EfjKuldesBeallitas beallitasok, Logic.Feladojegyzek feladojegyzek, Logic.Efj.Generator generator) 
            : base (false)
        {
            // With null settings, stored ones are loaded through BeallitasokManager; otherwise the
            // Clone() result of the passed object is used, and all later edits go to that result.
            EfjBeallitasok = beallitasok == null ? new Logic.BeallitasokManager().GetEfjKuldesBeallitas() : (Model.EfjKuldesBeallitas)beallitasok.Clone();
            Feladojegyzek = feladojegyzek;
            Generator = generator;

            _csatorna = EfjBeallitasok.Csatorna;

            _emailCsatorna = EfjBeallitasok.Csatorna == Model.EfjCsatorna.Email;

            // Feladojegyzek must be non-null here because GetTargy reads its fields.
            _targy = GetTargy();
            _celMappa = EfjBeallitasok.CelMappa;
            // Rules are added only after the fields they read have been set.
            InitValidator();
            App.Current.ActiveTileHeader = Lokalizacio.Instance.GetUIString("ELEKTRONIKUS_FELADOJEGYZEK_KESSZETESE");
        }
        void InitValidator()
        {
            Validator.AddRule(() => this.FeladoEmail,
                () =>
                {
                    var ruleResult = new RuleResult();

                    // On the e-mail channel an empty sender gets the missing-address message; in
                    // every other case, including other channels, the value must match the
                    // pattern.
                    if (Csatorna == Model.EfjCsatorna.Email && string.IsNullOrEmpty(FeladoEmail))
                    {
                        ruleResult.AddError(Lokalizacio.Instance.GetUIString("HIANYZO_EMAIL_CIM"));
                    }
                    else
                    {
                        ruleResult = RuleResult.Assert(Regex.IsMatch(FeladoEmail, "^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$"), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL_CIM"));
                    }

                    return ruleResult;
                });

            Validator.AddRule(() => this.MasolatEmail,
                () =>
                {
                    var ruleResult = new RuleResult();

                    if (!string.IsNullOrEmpty(MasolatEmail))
                    {
                        ruleResult = RuleResult.Assert(Regex.IsMatch(MasolatEmail, "^(([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*)(;(\\s)*(([A-Za-z0-9_]+)([._-]([A-Za-z0-9]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*))*$"), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL_CIM"));
                    }

                    return ruleResult;
                });

            Validator.AddRule(() => this.CelMappa,
                () =>
                {
                    // This rule checks only that the folder is non-empty, while IsValid also
                    // requires the folder to exist, so Save can stay disabled while no error is
                    // shown.
                    return RuleResult.Assert(!string.IsNullOrEmpty(CelMappa), Lokalizacio.Instance.GetUIString("EFJ_TARGET_FOLDER_NINCS"));
                });
        }
        public void Finish()
        {
            // The generator gets the settings first, and FinishEvent listeners run only after
            // Continue returns, not at all if it throws.
            Generator.Continue(EfjBeallitasok);
            RaiseFinishEvent();
        }

        public void Cancel()
        {
            // The same order applies here: CancelEvent is raised only after Generator.Cancel
            // returns.
            Generator.Cancel();
            RaiseCancelEvent();
        }

        public event EventHandler FinishEvent;
        public event EventHandler CancelEvent;

        private void RaiseFinishEvent()
        {
            FinishEvent?.Invoke(this, EventArgs.Empty);
        }

        private void RaiseCancelEvent()
        {
            CancelEvent?.Invoke(this, EventArgs.Empty);
        }
        #endregion

        #region Publikus interfész

        public Model.EfjCsatorna Csatorna { get { return _csatorna; }
            set
            {
                if (_csatorna != value)
                {
                    _csatorna = value;
                    // Written straight into EfjBeallitasok so that Finish passes the chosen
                    // channel to Continue.
                    EfjBeallitasok.Csatorna = _csatorna;
                    _emailCsatorna = EfjBeallitasok.Csatorna == Model.EfjCsatorna.Email;
                    OnPropertyChanged(nameof(Csatorna));
                    // IsEmailEnabled has no setter of its own, so its change is announced here.
                    OnPropertyChanged(nameof(IsEmailEnabled));
                }
            } }
        /// <summary>
        /// Sender and copy addresses are stored on Generator.CimzesiAdatok rather than in
        /// EfjBeallitasok, so the generator holds them as soon as they are typed.
        /// </summary>
        public string FeladoEmail { get { return Generator.CimzesiAdatok.Felado; }  
            set
            {
                if (Generator.CimzesiAdatok.Felado != value)
                {
                    Generator.CimzesiAdatok.Felado = value;
                    // The rule is re-evaluated before PropertyChanged is raised.
                    Validator.Validate(() => this.FeladoEmail);
                    OnPropertyChanged(nameof(FeladoEmail));
                }
            } 
        }
        /// <summary>
        /// Read-only here and without a validation rule, but IsValid still rejects an empty or
        /// malformed recipient on the e-mail channel.
        /// </summary>
        public string CimzettEmail { get { return Generator.CimzesiAdatok.Cimzett; } }
        public string MasolatEmail { get { return Generator.CimzesiAdatok.CC; } 
            set
            {
                if (Generator.CimzesiAdatok.CC != value)
                {
                    Generator.CimzesiAdatok.CC = value;
                    Validator.Validate(() => this.MasolatEmail);
                    OnPropertyChanged(nameof(MasolatEmail));
                }
            } 
        }

        private string GetTargy()
        {
            // A missing "version" key yields null, which string.Format renders as empty. Example:
            // FeladoNev "A", FelvevoHelyMegnevezes "B", VERSION text "V" and version "n" give "A
            // (B, V: n)".
            string version = System.Configuration.ConfigurationManager.AppSettings.Get("version");

            return string.Format("{0} ({1}, {2}: {3})", Feladojegyzek.FeladoNev, Feladojegyzek.FelvevoHelyMegnevezes, Lokalizacio.Instance.GetUIString("VERSION"), version);
        }
#pragma warning disable S2589 // Boolean expressions should not be gratuitous
        public bool IsValid()
        {
            // Address checks apply only on the e-mail channel; the folder check below applies on
            // every channel.
            if (_emailCsatorna)
            {
                // Uses the same patterns as the Validator rules but reads CimzesiAdatok directly,
                // so values never set through the properties are checked too.
                if (string.IsNullOrEmpty(Generator.CimzesiAdatok.Felado) || !Regex.IsMatch(Generator.CimzesiAdatok.Felado, "^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$")) { return false; }
                if (string.IsNullOrEmpty(Generator.CimzesiAdatok.Cimzett) || !Regex.IsMatch(Generator.CimzesiAdatok.Cimzett, "^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$")) { return false; }
                if (!string.IsNullOrEmpty(Generator.CimzesiAdatok.CC) && !Regex.IsMatch(Generator.CimzesiAdatok.CC, "^(([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*)(;(\\s)*(([A-Za-z0-9_]+)([._-]([A-Za-z0-9]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*))*$")) { return false; }
            }
            // Directory.Exists reads the file system on every call, so a folder removed after it
            // was chosen disables Save again.
            if (string.IsNullOrEmpty(_celMappa) || !System.IO.Directory.Exists(_celMappa)) { return false; }
            return true;
        }
#pragma warning restore S2589 // Boolean expressions should not be gratuitous
        public ICommand TallozasCommand
        {
            get
            {
                if (_tallozasCommand == null)
                {
                    // No can-execute predicate is given.
                    _tallozasCommand = new RelayCommand(() => Browse());
                }

                return _tallozasCommand;
            }
        }
        public string CelMappa
        {
            get
            {
                return _celMappa;
            }
            set
            {
                if (_celMappa !=value)
                {
                    _celMappa = value;
                    // Mirrored into EfjBeallitasok so that Continue receives the chosen folder.
                    EfjBeallitasok.CelMappa = _celMappa;
                    Validator.Validate(() => this.CelMappa);
                    OnPropertyChanged(nameof(CelMappa));
                }
            }
        }
        #endregion

        #region Dialog megjelenítés

        private void Browse()
        {
            var p = new BrowseFolderDialogParameters();
            // This is the DialogService from the Services namespace, reached through its Current
            // instance, not the event-based one in this namespace; it reports back to
            // BrowseCallback with the parameter object.
            Services.DialogService.DialogService.Current.DisplayDialog(p, BrowseCallback);
        }

        private void BrowseCallback(BrowseFolderDialogParameters param)
        {
            // A cancelled browse leaves CelMappa unchanged; a confirmed one goes through the
            // setter, so the settings, validation and change notification all follow.
            if (param.SelectionConfirmed)
            {
                CelMappa = param.Path;
            }
        }
        #endregion
    }
}
