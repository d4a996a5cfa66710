/*
 * View model for a dialog that collects sending options for a NemzetkoziGenerator run: the
 * channel, the sender, recipient and copy addresses, and a target folder. Channel and folder edits
 * are written into EfjBeallitasok, while address edits are written straight into
 * Generator.CimzesiAdatok. Each setter re-runs its MvvmValidation rule and raises change
 * notification. SaveCommand is enabled only while IsValid passes. Finish hands the settings to
 * Generator.Continue and then raises FinishEvent; Cancel calls Generator.Cancel and then raises
 * CancelEvent.
 */
using Cimiratkitolto.Model;
using System;
using System.Windows.Input;
using Telerik.Windows.Controls;
using Cimiratkitolto.Logic.Common;
using MvvmValidation;
using System.Linq.Expressions;
using System.Text.RegularExpressions;
using System.Configuration;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Efj;
using System.IO;
using Cimiratkitolto.Gui.Services.DialogService;

namespace Cimiratkitolto.Gui.ViewModel
{
    public class NemzetkoziEfjGeneratorViewModel : ViewModelBase
    {
        public NemzetkoziEfjGeneratorViewModel()
            : base(false)
        { }

        public NemzetkoziEfjGeneratorViewModel(EfjKuldesBeallitas beallitasok, NemzetkoziFeladojegyzek feladojegyzek, NemzetkoziGenerator generator)
            : base(false)
        {

            // A null argument falls back to the settings returned by BeallitasokManager; otherwise
            // Clone() of the argument is used. The setters below write into whichever object ends
            // up here, and Finish passes that same object to Generator.Continue.
            EfjBeallitasok = (null == beallitasok) 
                ? new BeallitasokManager().GetEfjKuldesBeallitas() 
                : (EfjKuldesBeallitas)beallitasok.Clone();

            Feladojegyzek = feladojegyzek;
            Generator = generator;

            // Backing fields are seeded directly rather than through the setters, so no validation
            // or property-change notification fires during construction.
            _csatorna = EfjBeallitasok.Csatorna;
            _emailCsatorna = EfjBeallitasok.Csatorna == EfjCsatorna.Email;
            // GetTargy reads Feladojegyzek, so it must run after Feladojegyzek has been assigned.
            _targy = GetTargy();
            _celMappa = EfjBeallitasok.CelMappa;

            InitValidator();

            App.Current.ActiveTileHeader = Lokalizacio.Instance.GetUIString("ELEKTRONIKUS_FELADOJEGYZEK_KESSZETESE");
        }
        
        public EfjKuldesBeallitas EfjBeallitasok { get; set; }
        public NemzetkoziFeladojegyzek Feladojegyzek { get; set; }
        public NemzetkoziGenerator Generator { get; set; }

        private EfjCsatorna _csatorna;
        /// <summary>
        /// Computed once in the constructor; it does not follow later changes to Feladojegyzek.
        /// </summary>
        private readonly string _targy;

        public string Targy
        {
            get { return _targy; }
        }

        private bool _emailCsatorna;

        public bool IsEmailEnabled
        {
            get { return _emailCsatorna; }
        }

        #region Commands

        private ICommand _saveCommand;
        public ICommand SaveCommand
        {
            get
            {
                if (_saveCommand == null)
                {
                    // The can-execute check calls IsValid, which repeats its own regex and folder
                    // checks rather than reading the Validator's results.
                    _saveCommand = new RelayCommand(() => Finish(), () => IsValid());
                }
                return _saveCommand;
            }
        }

        private ICommand _cancelCommand;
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
        #region Event handling
        public event EventHandler FinishEvent;
        public event EventHandler CancelEvent;
        #endregion

        private void InitValidator()
        {
            this.Validator.AddRule(() => this.FeladoEmail, () =>
            {
                RuleResult result = new RuleResult();
                if (this.Csatorna == EfjCsatorna.Email && string.IsNullOrEmpty(FeladoEmail))
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("HIANYZO_EMAIL_CIM"));
                }
                else
                {
                    result = RuleResult.Assert((Regex.IsMatch(FeladoEmail, "^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$")), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL_CIM"));
                }
                return result;
            });

            this.Validator.AddRule(() => this.MasolatEmail, () =>
            {
                RuleResult result = new RuleResult();
                if (!string.IsNullOrEmpty(MasolatEmail))
                {
                    result = RuleResult.Assert((Regex.IsMatch(MasolatEmail, "^(([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*)(;(\\s)*(([A-Za-z0-9_]+)([._-]([A-Za-z0-9]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*))*$")), Lokalizacio.Instance.GetUIString("HIBAS_EMAIL_CIM"));
                }
                return result;
            });

            // This rule only requires a non-empty path; IsValid also requires that the directory
            // exists.
            this.Validator.AddRule(() => this.CelMappa, () =>
            {
                return RuleResult.Assert(!string.IsNullOrEmpty(CelMappa), Lokalizacio.Instance.GetUIString("EFJ_TARGET_FOLDER_NINCS"));
            });
        }

        public void Finish()
        {
            // The settings are passed to the generator before listeners are told the dialog
            // finished.
            Generator.Continue(EfjBeallitasok);
           
            RaiseFinishEvent();
        }

        public void Cancel()
        {
            Generator.Cancel();
            RaiseCancelEvent();
        }

        #region private methods
        private void RaiseFinishEvent()
        {
            if (FinishEvent != null)
            {
                FinishEvent.Invoke(this, EventArgs.Empty);
            }
        }

        private void RaiseCancelEvent()
        {
            if (CancelEvent != null)
            {
                CancelEvent.Invoke(this, EventArgs.Empty);
            }
        }
        #endregion

        #region properties

        /// <summary>
        /// The setter keeps three values in step: the field, EfjBeallitasok.Csatorna and
        /// _emailCsatorna. It also raises IsEmailEnabled because that value is derived from the
        /// channel.
        /// </summary>
        public EfjCsatorna Csatorna
        {
            get
            {
                return _csatorna;
            }
            set
            {
                if (_csatorna != value)
                {
                    _csatorna = value;
                    EfjBeallitasok.Csatorna = this._csatorna;
                    _emailCsatorna = EfjBeallitasok.Csatorna == EfjCsatorna.Email;
                    OnPropertyChanged("Csatorna");
                    OnPropertyChanged("IsEmailEnabled");
                }
            }
        }

        /// <summary>
        /// This property has no backing field of its own; the value lives on
        /// Generator.CimzesiAdatok. Validation runs after the assignment so the rule reads the new
        /// value.
        /// </summary>
        public string FeladoEmail
        {
            get { return Generator.CimzesiAdatok.Felado; }
            set
            {
                if (Generator.CimzesiAdatok.Felado != value)
                {
                    Generator.CimzesiAdatok.Felado = value;

                    this.Validator.Validate(() => this.FeladoEmail);

                    OnPropertyChanged("FeladoEmail");
                }
            }
        }

        /// <summary>
        /// This property is read-only and has no validation rule, but IsValid still requires a
        /// well-formed address here whenever the email channel is selected.
        /// </summary>
        public string CimzettEmail
        {
            get { return Generator.CimzesiAdatok.Cimzett; }
        }

        public string MasolatEmail
        {
            get { return Generator.CimzesiAdatok.CC; }
            set
            {
                if (Generator.CimzesiAdatok.CC != value)
                {
                    Generator.CimzesiAdatok.CC = value;

                    this.Validator.Validate(() => this.MasolatEmail);

                    OnPropertyChanged("MasolatEmail");
                }
            }
        }

        private string GetTargy()
        {
            // If the "version" app setting is absent, Get returns null, and string.Format renders
            // that slot as empty.
            string version = ConfigurationManager.AppSettings.Get("version");
            // For example, FeladoNev "A", FelvevoHelyMegnevezes "B", a localized VERSION text "V"
            // and a setting value "X" give "A (B, V: X)".
            return string.Format("{0} ({1}, {2}: {3})",
                Feladojegyzek.FeladoNev,
                Feladojegyzek.FelvevoHelyMegnevezes,
                Lokalizacio.Instance.GetUIString("VERSION"),
                version);
        }

        public bool IsValid()
        {
            // The address checks apply only when the email channel is selected; the folder check
            // below applies on every channel.
            if (_emailCsatorna)
            {
                if (string.IsNullOrEmpty(Generator.CimzesiAdatok.Felado) || !Regex.IsMatch(Generator.CimzesiAdatok.Felado, "^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$"))
                {
                    return false;
                }

                if (string.IsNullOrEmpty(Generator.CimzesiAdatok.Cimzett) || !Regex.IsMatch(Generator.CimzesiAdatok.Cimzett, "^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$"))
                {
                    return false;
                }

                if (!string.IsNullOrEmpty(Generator.CimzesiAdatok.CC) && !Regex.IsMatch(Generator.CimzesiAdatok.CC, "^(([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*)(;(\\s)*(([A-Za-z0-9_]+)([._-]([A-Za-z0-9]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*))*$"))
                {
                    return false;
                }
            }
            // A typed path that is non-empty but does not exist on disk passes the CelMappa rule
            // yet still makes IsValid return false.
            if (string.IsNullOrEmpty(_celMappa) || !Directory.Exists(this._celMappa))
            {
                return false;
            }

            return true;
        }


        private ICommand _tallozasCommand;

        public ICommand TallozasCommand
        {
            get
            {
                if (_tallozasCommand == null)
                {
                    // This command has no can-execute delegate, so browsing stays available
                    // whatever the validation state.
                    _tallozasCommand = new RelayCommand(() => Browse());
                }
                return _tallozasCommand;
            }
        }


        private string _celMappa;
        /// <summary>
        /// The chosen folder is written through to EfjBeallitasok.CelMappa, the same object that
        /// Finish passes to Generator.Continue.
        /// </summary>
        public string CelMappa
        {
            get { return _celMappa; }
            set
            {
                if (_celMappa != value)
                {
                    _celMappa = value;
                    EfjBeallitasok.CelMappa = _celMappa;
                    this.Validator.Validate(() => this.CelMappa);
                    OnPropertyChanged("CelMappa");
                }
            }
        }

        private void Browse()
        {
            BrowseFolderDialogParameters param = new BrowseFolderDialogParameters();
            // The result arrives through BrowseCallback rather than as a return value.
            Services.DialogService.DialogService.Current.DisplayDialog<BrowseFolderDialogParameters>(param, BrowseCallback);
        }

        private void BrowseCallback(BrowseFolderDialogParameters param)
        {
            // A cancelled dialog leaves the folder unchanged. A confirmed path goes through the
            // CelMappa setter, so the settings update, validation and notification all run.
            if (param.SelectionConfirmed)
            {
                CelMappa = param.Path;
            }
        }
        #endregion
    }
}
