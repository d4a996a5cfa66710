/*
 * Backs a settings wizard step. Most properties pass straight through to
 * BusinessObject.Alapbeallitas and raise change notifications, and the folder and number setters
 * also rerun Validate, which stores the validator's result in BusinessObject.IsValid for
 * WizardCanFinish to read. Folder commands open the shared folder dialog and write the chosen path
 * back through those same setters. A second part keeps an ordered list of export columns: the
 * constructor loads the saved order, the up and down commands move the selected column, and
 * RendbenCommand saves the order, while IsOszlopSorrend marks the time the order editor is open.
 * OnFinish blocks finishing when automatic export is on without a path that ends in an accepted
 * extension, and ConfigOnlineMode writes the application's config file instead of the business
 * object.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Configuration;
using System.Globalization;
using System.Linq;
using System.Timers;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Input;
using System.Windows.Threading;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.Wizard.Alapbeallitasok.Model
{
    public class _2StepViewModel : WizardStepViewModelBase<AlapbeallitasokWizardModel>
    {
        public _2StepViewModel(AlapbeallitasokWizardModel businessObject)
            : base(businessObject)
        {
            // The column list is filled before the first Validate call, and Validate runs here so
            // BusinessObject.IsValid reflects the loaded settings before the user edits anything.
            OszlopListaFeltolt(GlobalStatic.GetKuldemenyOszlopok());
            Validate();
        }

        /// <summary>
        /// Holds the ordered export columns that the up and down commands edit. Replacing the whole
        /// collection raises a change, but moves inside it rely on the collection's own
        /// notifications.
        /// </summary>
        public ObservableCollection<OszlopHelper> OszlopLista
        {
            get
            {
                return mOszlopLista;
            }
            set
            {
                mOszlopLista = value;
                OnPropertyChanged("OszlopLista");
            }
        }

        /// <summary>
        /// This is the column that the up and down commands move, and both commands are disabled
        /// while it is null.
        /// </summary>
        public OszlopHelper KivalasztottOszlop
        {
            get
            {
                return mKivalasztottOszlop;
            }
            set
            {
                mKivalasztottOszlop = value;
                OnPropertyChanged("KivalasztottOszlop");
            }
        }

        public string SorrendTitle
        {
            get
            {
                return Lokalizacio.Instance.GetUIString("KULDEXPTITLE");
            }
        }

        public ICommand FelCommand
        {
            get
            {
                // The command is created on first read and cached, so bindings always get the same
                // instance.
                return _felCommand ?? (_felCommand = new RelayCommand(FelExecute, FelCanExecute));
            }
        }

        public ICommand LeCommand
        {
            get
            {
                return _leCommand ?? (_leCommand = new RelayCommand(LeExecute, LeCanExecute));
            }
        }

        public ICommand RendbenCommand
        {
            get
            {
                if (_rendbenCommand == null)
                {
                    // Closing the column order editor saves the current list order for the
                    // Kuldemeny import type. The command can always execute, so the order is saved
                    // even when nothing was moved.
                    _rendbenCommand = new RelayCommand(
                       delegate
                       {
                           IsOszlopSorrend = false;
                           ImpSzerkezet.ExpOszlopSorrendMent(ImpSzerkezet.ImportTipus.Kuldemeny, mOszlopLista);
                       },
                       delegate
                       {
                           return true;
                       }
                   );
                }
                return _rendbenCommand;
            }
        }

        /// <summary>
        /// There is nothing to do when moving on, because every setting property writes straight
        /// through to BusinessObject.Alapbeallitas as it changes.
        /// </summary>
        public override void WizardOnNext()
        {
        }

        private void OszlopListaFeltolt(IList<OszlopHelper> oszlopok)
        {
            mOszlopLista = new ObservableCollection<OszlopHelper>(oszlopok);

            // Loads the saved column order for the Kuldemeny type.
            mOszlopLista = ImpSzerkezet.GetExpOszlopSorrendMent(ImpSzerkezet.ImportTipus.Kuldemeny);
            // A saved order whose length differs from the current column set is discarded, and the
            // default order is used instead. For example, 10 saved columns against 11 current ones
            // falls back to all 11 in their default order. Only the count is compared, so a saved
            // list of the same size is kept as it is.
            if (mOszlopLista.Count != oszlopok.Count)
            {
                mOszlopLista = new ObservableCollection<OszlopHelper>();
                foreach (OszlopHelper item in oszlopok)
                {
                    mOszlopLista.Add(item);
                }
            }

            // The field was assigned directly above, so the change is raised here once. Selecting
            // the first column needs at least one column, since First throws on an empty list.
            OnPropertyChanged("OszlopLista");
            KivalasztottOszlop = mOszlopLista.First();
        }

        private void FelExecute()
        {
            Mozgat(true);
        }

        private bool FelCanExecute()
        {
            return mKivalasztottOszlop != null;
        }

        private void LeExecute()
        {
            Mozgat(false);
        }

        private bool LeCanExecute()
        {
            return mKivalasztottOszlop != null;
        }

        /// <summary>
        /// Moves the selected column one place by removing it and inserting it again. With [A, B,
        /// C] and B selected, up gives [B, A, C] and down gives [A, C, B]. At the top or bottom
        /// edge nothing moves, and a selection that is not in the list is ignored.
        /// </summary>
        private void Mozgat(bool bFel)
        {
            if (mKivalasztottOszlop != null && mOszlopLista.Contains(mKivalasztottOszlop))
            {
                OszlopHelper item = mKivalasztottOszlop;
                int ind = mOszlopLista.IndexOf(item);
                if (bFel)
                {
                    if (ind > 0)
                    {
                        mOszlopLista.Remove(item);
                        mOszlopLista.Insert(ind - 1, item);
                    }
                }
                else
                {
                    if (ind < mOszlopLista.Count - 1)
                    {
                        mOszlopLista.Remove(item);
                        mOszlopLista.Insert(ind + 1, item);
                    }
                }
                // Setting the selection again raises its change notification, so the view can
                // reselect the item after the remove and insert.
                KivalasztottOszlop = item;
            }
        }

        /// <summary>
        /// This is true while the column order editor is open: OnSzerkezetCommand sets it and
        /// RendbenCommand clears it.
        /// </summary>
        public bool IsOszlopSorrend
        {
            get
            {
                return _mIsOszlopSorrend;
            }
            set
            {
                _mIsOszlopSorrend = value;
                OnPropertyChanged("IsOszlopSorrend");
            }
        }

        /// <summary>
        /// Returns this same instance, so a nested view for the column order can bind to the same
        /// view model.
        /// </summary>
        public _2StepViewModel OszlopSorrendDataContext
        {
            get { return this; }
        }

        public override string DisplayName
        {
            get
            {
                // The title is built by joining three localized strings with " / ".
                return Lokalizacio.Instance.GetUIString("BEALLITASOK") + " / " + Lokalizacio.Instance.GetUIString("ALAPBEALLITASOK_KARBANTARTASA") + " / " + Lokalizacio.Instance.GetUIString("EGYEB");
            }
        }

        /// <summary>
        /// Returning false keeps the wizard from finishing after an alert is shown. The checks run
        /// only while automatic export is switched on.
        /// </summary>
        public override bool OnFinish()
        {
            if (AutoJegyzekExport)
            {
                if (string.IsNullOrEmpty(AutoJegyzekExportMappa))
                {
                    DialogParameters dialogParameters = new DialogParameters
                    {
                        Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_NINCSEN_ELERESIUT_AUTOEXPORT"),
                    };
                    App.Current.SharedDialogService.ShowWindow(dialogParameters, DialogWindowType.Alert, null);
                    return false;
                }
                else
                {
                    try
                    {
                        // The path must end with one of four extensions, compared
                        // case-insensitively: "D:\out\[auto].XLSX" passes, while "D:\out\data.txt"
                        // is rejected.
                        if (!(AutoJegyzekExportMappa.EndsWith(".xls", true, CultureInfo.InvariantCulture) || AutoJegyzekExportMappa.EndsWith(".xlsx", true, CultureInfo.InvariantCulture) || AutoJegyzekExportMappa.EndsWith(".csv", true, CultureInfo.InvariantCulture) || AutoJegyzekExportMappa.EndsWith(".xml", true, CultureInfo.InvariantCulture)))
                        {
                            DialogParameters dialogParameters = new DialogParameters
                            {
                                Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_NINCSEN_KITERJESZTES_AUTOEXPORT"),
                            };
                            App.Current.SharedDialogService.ShowWindow(dialogParameters, DialogWindowType.Alert, null);
                            return false;
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any exception raised during the check is shown with its message placed
                        // ahead of the missing-path text, and finishing is blocked.
                        DialogParameters dialogParameters = new DialogParameters
                        {
                            Content = $"{ex.Message} {Lokalizacio.Instance.GetUIString("ALAPBEALL_NINCSEN_ELERESIUT_AUTOEXPORT")}",
                        };
                        App.Current.SharedDialogService.ShowWindow(dialogParameters, DialogWindowType.Alert, null);
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// These flag properties read and write BusinessObject.Alapbeallitas directly, so a change
        /// reaches the business object at once without rerunning validation.
        /// </summary>
        public bool Ugyfeladat1
        {
            get
            {
                return BusinessObject.Alapbeallitas.Ugyfeladat1;
            }
            set
            {
                BusinessObject.Alapbeallitas.Ugyfeladat1 = value;
                OnPropertyChanged("Ugyfeladat1");
            }
        }

        public bool Ugyfeladat2
        {
            get
            {
                return BusinessObject.Alapbeallitas.Ugyfeladat2;
            }
            set
            {
                BusinessObject.Alapbeallitas.Ugyfeladat2 = value;
                OnPropertyChanged("Ugyfeladat2");
            }
        }

        public bool AutoTomeg
        {
            get
            {
                return BusinessObject.Alapbeallitas.AutomatikusTomeg;
            }
            set
            {
                BusinessObject.Alapbeallitas.AutomatikusTomeg = value;
                OnPropertyChanged("AutoTomeg");
            }
        }

        public bool TertivevenyNyomtatasa
        {
            get
            {
                return BusinessObject.Alapbeallitas.TertivevenyNyomtatasa;
            }
            set
            {
                BusinessObject.Alapbeallitas.TertivevenyNyomtatasa = value;
                OnPropertyChanged("TertivevenyNyomtatasa");
            }
        }

        public bool CsokkentettCimEllenorzes
        {
            get
            {
                return BusinessObject.Alapbeallitas.CsokkentettCimEllenorzes;
            }
            set
            {
                BusinessObject.Alapbeallitas.CsokkentettCimEllenorzes = value;
                OnPropertyChanged("CsokkentettCimEllenorzes");
            }
        }

        /// <summary>
        /// Unlike the other settings, this one lives in the application's appSettings rather than
        /// in the business object.
        /// </summary>
        public bool ConfigOnlineMode
        {
            get
            {
                // A missing key gives false, while text that is not a boolean makes
                // Convert.ToBoolean throw FormatException.
                return Convert.ToBoolean(ConfigurationManager.AppSettings["OnLineMode"]);
            }
            set
            {
                // The value is written only on the host machine and only by an administrator;
                // otherwise an alert is shown and the stored setting stays as it was. This setter
                // raises no change notification in any case.
                if (UpdateManager.Instance.IsHost)
                {
                    if (UpdateManager.IsUserAdministrator())
                    {
                        // The running settings are read-only, so the exe config file is saved and
                        // the section reloaded below, which lets this process see the change at once.
                        Configuration configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
                        configuration.AppSettings.Settings["OnLineMode"].Value = value.ToString();
                        configuration.Save(ConfigurationSaveMode.Modified);
                        ConfigurationManager.RefreshSection("appSettings");
                    }
                    else
                    {
                        MainWindow.Alert(new DialogParameters
                        {
                            Content = Lokalizacio.Instance.GetUIString("BEALLITAS_NEM_ADMIN"),
                        });
                    }
                }
                else
                {
                    MainWindow.Alert(new DialogParameters
                    {
                        Content = Lokalizacio.Instance.GetUIString("BEALLITAS_NEM_HOST"),
                    });
                }
            }
        }

        public bool AutoJegyzekExport
        {
            get
            {
                return BusinessObject.Alapbeallitas.AutoJegyzekExport;
            }
            set
            {
                BusinessObject.Alapbeallitas.AutoJegyzekExport = value;
                OnPropertyChanged("AutoJegyzekExport");
            }
        }

        public bool PartnertorzsEpites
        {
            get
            {
                return BusinessObject.Alapbeallitas.PartnertorzsEpites;
            }
            set
            {
                BusinessObject.Alapbeallitas.PartnertorzsEpites = value;
                OnPropertyChanged("PartnertorzsEpites");
            }
        }

        public bool TobbFelhasznalosUzemmod
        {
            get => BusinessObject.Alapbeallitas.TobbFelhasznalosUzemmod;
            set
            {
                BusinessObject.Alapbeallitas.TobbFelhasznalosUzemmod = value;
                OnPropertyChanged("TobbFelhasznalosUzemmod");
            }
        }

        /// <summary>
        /// Akkor aktív a többfelhasználós üzemmód a beállításoknál, ha nincs más bejelentkezve és a HOST gépen vagyunk.
        /// </summary>  
        public bool EnabledTobbFelhasznalosUzemmod => !SessionManager.Instance.VanMasBejelentkezettFelhasznalo() && UpdateManager.Instance.IsHost;

        /// <summary>
        /// The number and folder setters rerun Validate after each change, so
        /// BusinessObject.IsValid, and with it WizardCanFinish, follows every edit.
        /// </summary>
        public int ArchivalasXNaponta
        {
            get
            {
                return BusinessObject.Alapbeallitas.ArchivalasXNaponta;
            }
            set
            {
                BusinessObject.Alapbeallitas.ArchivalasXNaponta = value;
                OnPropertyChanged("ArchivalasXNaponta");
                Validate();
            }
        }

        public string ArchivMappa
        {
            get
            {
                return BusinessObject.Alapbeallitas.ArchivMappa;
            }
            set
            {
                BusinessObject.Alapbeallitas.ArchivMappa = value;
                OnPropertyChanged("ArchivMappa");
                Validate();
            }
        }

        public int ArchivalasXNapnalRegebbiekre
        {
            get
            {
                return BusinessObject.Alapbeallitas.ArchivalasXNapnalRegebbiekre;
            }
            set
            {
                BusinessObject.Alapbeallitas.ArchivalasXNapnalRegebbiekre = value;
                OnPropertyChanged("ArchivalasXNapnalRegebbiekre");
                Validate();
            }
        }

        public int BiztonsagiMentesXNaponta
        {
            get
            {
                return BusinessObject.Alapbeallitas.BiztonsagiMentesXNaponta;
            }
            set
            {
                BusinessObject.Alapbeallitas.BiztonsagiMentesXNaponta = value;
                OnPropertyChanged("BiztonsagiMentesXNaponta");
                Validate();
            }
        }

        public string BiztonsagiMentesMappa
        {
            get
            {
                return BusinessObject.Alapbeallitas.BiztonsagiMentesMappa;
            }
            set
            {
                BusinessObject.Alapbeallitas.BiztonsagiMentesMappa = value;
                OnPropertyChanged("BiztonsagiMentesMappa");
                Validate();
            }
        }

        public string UgyfelfileokMappa
        {
            get
            {
                return BusinessObject.Alapbeallitas.UgyfelfileokMappa;
            }
            set
            {
                BusinessObject.Alapbeallitas.UgyfelfileokMappa = value;
                OnPropertyChanged("UgyfelfileokMappa");
                Validate();
            }
        }

        public string AutoImportBemMappa
        {
            get
            {
                return BusinessObject.Alapbeallitas.AutoImportBemMappa;
            }
            set
            {
                BusinessObject.Alapbeallitas.AutoImportBemMappa = value;
                OnPropertyChanged("AutoImportBemMappa");
                Validate();
            }
        }

        public string AutoImportKimMappa
        {
            get
            {
                return BusinessObject.Alapbeallitas.AutoImportKimMappa;
            }
            set
            {
                BusinessObject.Alapbeallitas.AutoImportKimMappa = value;
                OnPropertyChanged("AutoImportKimMappa");
                Validate();
            }
        }

        public string AutoImportHibaMappa
        {
            get
            {
                return BusinessObject.Alapbeallitas.AutoImportHibaMappa;
            }
            set
            {
                BusinessObject.Alapbeallitas.AutoImportHibaMappa = value;
                OnPropertyChanged("AutoImportHibaMappa");
                Validate();
            }
        }

        public string AutoJegyzekExportMappa
        {
            get
            {
                return BusinessObject.Alapbeallitas.AutoJegyzekExportMappa;
            }
            set
            {
                BusinessObject.Alapbeallitas.AutoJegyzekExportMappa = value;
                OnPropertyChanged("AutoJegyzekExportMappa");
                Validate();
            }
        }

        /// <summary>
        /// Ugyfelfile importálás mappaválasztás
        /// </summary>
        public ICommand AutoImportBemMappa_FolderCommand
        {
            get
            {
                // A property cannot be passed by ref, so its value is copied into a local, updated
                // by FolderExecute, and written back through the setter, which reruns Validate. A
                // cancelled dialog writes back the unchanged value.
                if (_autoImportBemMappa_FolderCommand == null)
                {
                    _autoImportBemMappa_FolderCommand = new RelayCommand(
                        delegate {
                        string temp = AutoImportBemMappa;
                        FolderExecute(ref temp);
                        AutoImportBemMappa = temp;
                    });
                }
                return _autoImportBemMappa_FolderCommand;
            }
        }

        public ICommand AutoImportKimMappa_FolderCommand
        {
            get
            {
                if (_autoImportKimMappa_FolderCommand == null)
                {
                    _autoImportKimMappa_FolderCommand = new RelayCommand(
                        delegate {
                        string temp = AutoImportKimMappa;
                        FolderExecute(ref temp);
                        AutoImportKimMappa = temp;
                    });
                }
                return _autoImportKimMappa_FolderCommand;
            }
        }

        public ICommand AutoImportHibaMappa_FolderCommand
        {
            get
            {
                if (_autoImportHibaMappa_FolderCommand == null)
                {
                    _autoImportHibaMappa_FolderCommand = new RelayCommand(
                        delegate {
                        string temp = AutoImportHibaMappa;
                        FolderExecute(ref temp);
                        AutoImportHibaMappa = temp;
                    });
                }
                return _autoImportHibaMappa_FolderCommand;
            }
        }

        public ICommand AutoJegyzekExportMappa_FolderCommand
        {
            get
            {
                if (_autoJegyzekExportMappa_FolderCommand == null)
                {
                    _autoJegyzekExportMappa_FolderCommand = new RelayCommand(
                        delegate {
                            // The dialog starts with no folder selected, because the stored value
                            // is a file path rather than a folder. A chosen folder such as
                            // C:\Export becomes C:\Export\[auto].xls, which ends in .xls and so
                            // passes the OnFinish extension check; a cancelled dialog leaves the
                            // setting unchanged.
                            string temp = "";
                        FolderExecute(ref temp);
                        if (!string.IsNullOrEmpty(temp))
                        {
                            AutoJegyzekExportMappa = $"{temp}\\[auto].xls";
                        }
                    });
                }
                return _autoJegyzekExportMappa_FolderCommand;
            }
        }

        

        public ICommand AutoJegyzekExportMappa_SzerkezetCommand
        {
            get
            {
                if (_autoJegyzekExportMappa_SzerkezetCommand == null)
                {
                    // This command only opens the column order editor; RendbenCommand saves the
                    // order later.
                    _autoJegyzekExportMappa_SzerkezetCommand = new RelayCommand(OnSzerkezetCommand);
                }
                return _autoJegyzekExportMappa_SzerkezetCommand;
            }
        }

        public override bool IsValid()
        {
            return false;
        }

        /// <summary>
        /// Finishing depends on the flag that Validate last stored on the business object.
        /// </summary>
        public override bool WizardCanFinish()
        {
            return BusinessObject.IsValid;
        }

        /// <summary>
        /// Shows the shared folder dialog starting at selectedPath. The callback records the chosen
        /// path only for an OK result and reruns Validate either way. selectedPath is replaced only
        /// when a non-empty path was recorded, so cancelling keeps the caller's value.
        /// </summary>
        private void FolderExecute(ref string selectedPath)
        {
            FolderBrowserDialog dialog = new FolderBrowserDialog
            {
                Description = Lokalizacio.Instance.GetUIString("VALASSZON_MAPPAT"),
                SelectedPath = selectedPath
            };
            string newSelectedPath = null;

            App.Current.SharedDialogService.ShowFolderDialog(dialog, delegate (FolderBrowserDialog _dialog, DialogResult res)
            {
                if(res == DialogResult.OK)
                {
                    newSelectedPath = _dialog.SelectedPath;
                }
                Validate();
            });

            if (!string.IsNullOrEmpty(newSelectedPath))
            {
                selectedPath = newSelectedPath;
            }
        }

        private void OnSzerkezetCommand()
        {
            IsOszlopSorrend = true;
        }

        /// <summary>
        /// Stores the validator's overall result on the business object, where WizardCanFinish
        /// reads it. It is called from the constructor, from the folder and number setters, and
        /// after each folder dialog.
        /// </summary>
        void Validate()
        {
            BusinessObject.IsValid = Validator.ValidateAll().IsValid;
        }

        /// <summary>
        /// Each command field is filled on the first read of its property and reused after that.
        /// </summary>
        private ICommand _felCommand;
        private ICommand _leCommand;
        private ICommand _rendbenCommand;
        private OszlopHelper mKivalasztottOszlop;
        private ObservableCollection<OszlopHelper> mOszlopLista;
        private ICommand _autoImportBemMappa_FolderCommand;
        private ICommand _autoImportHibaMappa_FolderCommand;
        private ICommand _autoImportKimMappa_FolderCommand;
        private ICommand _autoJegyzekExportMappa_FolderCommand;
        private ICommand _autoJegyzekExportMappa_SzerkezetCommand;
        private bool _mIsOszlopSorrend;
    }
}
