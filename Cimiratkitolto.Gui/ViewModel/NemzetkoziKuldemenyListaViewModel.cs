/*
 * Drives a WPF list screen over the NemzetkoziKuldemeny items of one NemzetkoziFeladojegyzek
 * through lazily built RelayCommands gated by the IsLezart state, isReadOnly, the selection and
 * _vanElerhetoRagszam. The view owns the grid selection: the view model requests it by raising
 * SelectedItemsRequested and pushes changes back through SelectionChangeRequested. When
 * TobbFelhasznalosUzemmod is set, most commands first call LoadKuldemenyek, which abandons the
 * action if the stored feladoJegyzek changed. Printing and PDF output run on BackgroundWorkers
 * that return to the UI thread through the dispatcher, while shared-data steps hold an ILock. The
 * Lezar path chains e-mails, list printing or PDF, an EfjGenerator run and optional export.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Gui.Services.DialogService;
using Cimiratkitolto.Gui.ViewModel.Kereses;
using Cimiratkitolto.Gui.Wizard.KuldemenyWizard;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Cimirat;
using Cimiratkitolto.Logic.Cimirat.Nemzetkozi;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Efj;
using Cimiratkitolto.Logic.Nyomtatvanyok;
using Cimiratkitolto.Logic.PdfTools;
using Cimiratkitolto.Model;
using ZallaZa.DralaTo;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Drawing.Printing;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Input;
using System.Windows.Threading;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel
{
    class NemzetkoziKuldemenyListaViewModel : ViewModelBase
    {
        #region Adattagok

        /// <summary>
        /// Created once in the constructor from pIsLehivasos and shared by JegyzekEldobas,
        /// JegyzekLezarasExecute and JegyzekLezarasPDFExecute. Each takes it through
        /// App.Current.TryAquireLock and releases it before leaving, checking isLocked first where
        /// an exception or early return may already have released it.
        /// </summary>
        private readonly ILock _jegyzekZarasLock;

        private RelayCommand tertivevenyNyomtatasCommand;
        private NemzetkoziKuldemeny _kivalasztottKuldemeny;
        private int _kivalasztottKuldemenyekSzama;
        /// <summary>
        /// Selection snapshot, assigned only in ModositasExecute before the wizard opens; whenever
        /// it is non-null, LoadKuldemenyek restores this list instead of asking the view for its
        /// current selection.
        /// </summary>
        public IList<NemzetkoziKuldemeny> _selectedItems;
        private NemzetkoziFeladojegyzek feladoJegyzek;
        /// <summary>
        /// Count returned by GetFelhasznalhatoragszam, refreshed on every UpdateDarabszamok call
        /// and published through FelhasznalhatoRagszam.
        /// </summary>
        private int felhasznalhatoRagszam;
        private int felhasznalhatoRagszamok;
        private bool isReadOnly;
        private bool vanFeladoJegyzek;
        /// <summary>
        /// Starts true so the editing commands are enabled before the first check.
        /// SetVanElerhetoRagszam overwrites it, and the Modositas, Torles, UjKuldemeny, Masolas,
        /// PluszInverz and PluszCsomag commands all refuse to execute while it is false.
        /// </summary>
        private bool _vanElerhetoRagszam = true;

        private ICommand visszaCommand;
        private RelayCommand ugyfelRendelkezesCommand;
        private RelayCommand exportCommand;
        private RelayCommand importCommand;
        private RelayCommand modositasCommand;
        private RelayCommand torlesCommand;
        private RelayCommand csoportosKijelolesCommand;
        private RelayCommand kijelolesFeloldasCommand;
        private bool csoportosKijelolesVisible = true; // default allapot
        /// <summary>
        /// KuldemenySelectionChanged keeps this as the opposite of csoportosKijelolesVisible, so
        /// exactly one of the two selection buttons is shown.
        /// </summary>
        private bool kijelolesfeloldasaVisible;
        private RelayCommand ujKuldemenyCommand;
        private RelayCommand masolasCommand;
        private RelayCommand pluszInverzCommand;
        private RelayCommand pluszCsomagCommand;
        private RelayCommand cimiratKuldesCommand;
        private RelayCommand pdfKeszitesCommand;
        /// <summary>
        /// Created eagerly but wired only once through InitPDFBackgroundWorker. The flag below
        /// stops the DoWork and RunWorkerCompleted handlers from being attached again, which would
        /// run PDFWorker twice for one RunWorkerAsync.
        /// </summary>
        private BackgroundWorker PDFBackgroundWorker = new BackgroundWorker();
        private bool PDFBackgroundWorkerInitialized = false;
        private RelayCommand cimiratNyomtatasCommand;
        /// <summary>
        /// Same pattern for label printing: InitBackgroundPrintWorker attaches PrintWorker once,
        /// guarded by bBackgroundWorkerInitialized. The IsBusy check in CimiratNyomtatas keeps one
        /// print job running at a time.
        /// </summary>
        private BackgroundWorker BackgroundPrintWorker = new BackgroundWorker();
        private bool bBackgroundWorkerInitialized = false;
        private RelayCommand szallitasMegrendelesCommand;
        private ICommand jegyzekEldobasCommand;
        private RelayCommand jegyzekLezarasCommand;
        private RelayCommand jegyzekLezarasPDFCommand;

        private RelayCommand refreshCommand;

        private bool refreshEnabled = true;

        #endregion Adattagok

        #region Command property-k
        /// <summary>
        /// Always executable; it only raises ExitRequested for whoever subscribed.
        /// </summary>
        public ICommand VisszaCommand
        {
            get
            {
                if (visszaCommand == null)
                {
                    visszaCommand = new RelayCommand(OnExitRequested, () => { return true; });
                }
                return visszaCommand;
            }
        }

        public RelayCommand UgyfelRendelkezesCommand
        {
            get
            {
                if (ugyfelRendelkezesCommand == null)
                {
                    ugyfelRendelkezesCommand = new RelayCommand(UgyfelRendelkezesExecute, UgyfelRendelkezesCanExecute);
                }
                return ugyfelRendelkezesCommand;
            }
        }

        /// <summary>
        /// Reloads first when TobbFelhasznalosUzemmod is set and stops if LoadKuldemenyek reports a
        /// change. It then takes element 0 of the view's selection, relying on
        /// UgyfelRendelkezesCanExecute having required exactly one selected item.
        /// </summary>
        private void UgyfelRendelkezesExecute()
        {
            if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
            {
                if (!LoadKuldemenyek())
                {
                    return;
                }
            }
            OnUgyfelRendelkezesRequested(GetSelectedItems()[0]);
        }

        /// <summary>
        /// Enabled only for an IsLezart feladoJegyzek with exactly one item selected in the view.
        /// GetSelectedItems raises SelectedItemsRequested on every evaluation.
        /// </summary>
        private bool UgyfelRendelkezesCanExecute()
        {
            return feladoJegyzek != null
                && feladoJegyzek.IsLezart
                && GetSelectedItems().Count == 1;
        }

        public event EventHandler<NemzetkoziKeresesViewModel.UgyfelRendelkezesEventArgs> UgyfelRendelkezesRequested;
        /// <summary>
        /// Raises UgyfelRendelkezesRequested with the chosen item; with no subscribers nothing
        /// happens.
        /// </summary>
        protected virtual void OnUgyfelRendelkezesRequested(NemzetkoziKuldemeny k)
        {
            if (UgyfelRendelkezesRequested != null)
                UgyfelRendelkezesRequested(this, new NemzetkoziKeresesViewModel.UgyfelRendelkezesEventArgs(k));
        }

        /// <summary>
        /// Payload of ExportImportRequested: the items to process, the owning feladoJegyzek, and a
        /// flag that ExportExecute sets to true and ImportExecute sets to false.
        /// </summary>
        public class KuldemenyListaEventArgs : EventArgs
        {
            public KuldemenyListaEventArgs(IList<NemzetkoziKuldemeny> kuldemenyek, NemzetkoziFeladojegyzek feladojegyzek, bool exportImport)
            {
                FeladoJegyzek = feladojegyzek;
                Kuldemenyek = kuldemenyek;
                ExportImport = exportImport;
            }

            public IList<NemzetkoziKuldemeny> Kuldemenyek { get; private set; }

            public NemzetkoziFeladojegyzek FeladoJegyzek { get; private set; }

            public bool ExportImport { get; private set; }
        }

        public RelayCommand ExportCommand
        {
            get
            {
                if (exportCommand == null)
                {
                    exportCommand = new RelayCommand(ExportExecute, ExportCanExecute);
                }
                return exportCommand;
            }
        }

        /// <summary>
        /// Picks the items to export. A selection of two or more is exported on its own, while zero
        /// or one selected item falls back to the whole Kuldemenyek list. For example, with 10
        /// items and 1 selected, all 10 go into the event. The selection is then cleared with
        /// CsoportosKijelolesMode.Semelyik.
        /// </summary>
        private void ExportExecute()
        {
            if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
            {
                if (!LoadKuldemenyek())
                {
                    return;
                }
            }

            var kuldemenyek = GetSelectedItems();
            if (kuldemenyek == null || kuldemenyek.Count < 2)
            {
                kuldemenyek = Kuldemenyek;
            }

            OnExportImportRequested(kuldemenyek, true);
            OnSelectionChangeRequested(CsoportosKijelolesMode.Semelyik);
        }

        /// <summary>
        /// Export needs at least one item in Kuldemenyek, which LoadKuldemenyek fills.
        /// </summary>
        private bool ExportCanExecute()
        {
            return Kuldemenyek.Count > 0;
        }

        public RelayCommand ImportCommand
        {
            get
            {
                if (importCommand == null)
                {
                    importCommand = new RelayCommand(ImportExecute, ImportCanExecute);
                }
                return importCommand;
            }
        }

        /// <summary>
        /// Mirrors ExportExecute with the same rule of two or more selected items versus the whole
        /// list, but raises the event with exportImport false.
        /// </summary>
        private void ImportExecute()
        {
            if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
            {
                if (!LoadKuldemenyek())
                {
                    return;
                }
            }

            var kuldemenyek = GetSelectedItems();
            if (kuldemenyek == null || kuldemenyek.Count < 2)
            {
                kuldemenyek = Kuldemenyek;
            }

            OnExportImportRequested(kuldemenyek, false);
            OnSelectionChangeRequested(CsoportosKijelolesMode.Semelyik);
        }

        private bool ImportCanExecute()
        {
            return true;
        }

        public RelayCommand ModositasCommand
        {
            get
            {
                if (modositasCommand == null)
                {
                    modositasCommand = new RelayCommand(ModositasExecute, ModositasCanExecute);
                }

                return modositasCommand;
            }
        }

        /// <summary>
        /// Requires a feladoJegyzek, isReadOnly false, exactly one selected item that is also
        /// KivalasztottKuldemeny, and available numbers. Within that, an IsInverz item is always
        /// editable, an A_125_HAR item only while HasInverz is false, and any other
        /// Alapszolgaltatas is editable. Example: a selected A_125_HAR item with HasInverz true
        /// yields false; the same item with HasInverz false yields true.
        /// </summary>
        private bool ModositasCanExecute()
        {
            if (feladoJegyzek != null)
            {
                if (!isReadOnly)
                {
                    if (_kivalasztottKuldemeny != null && GetSelectedItems().Count == 1)
                    {
                        if (_vanElerhetoRagszam)
                        {
                            if (_kivalasztottKuldemeny.IsInverz)
                            {
                                return true;
                            }
                            else if (_kivalasztottKuldemeny.Alapszolgaltatas == "A_125_HAR")
                            {
                                if (_kivalasztottKuldemeny.HasInverz)
                                {
                                    return false;
                                }
                                return true;
                            }
                            else
                            {
                                return true;
                            }
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// After the optional reload, the current selection is stored in _selectedItems so that
        /// later LoadKuldemenyek calls restore it rather than querying the view. The wizard then
        /// opens in Modositas mode on the entity of KivalasztottKuldemeny.
        /// </summary>
        private void ModositasExecute()
        {
            if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
            {
                if (!LoadKuldemenyek())
                {
                    return;
                }
            }
            _selectedItems = GetSelectedItems();
            OnKuldemenyVarazsloRequested(KuldemenyWizardMode.Modositas, _kivalasztottKuldemeny.GetEntity());
        }

        public RelayCommand TorlesCommand
        {
            get
            {
                if (torlesCommand == null)
                {
                    // Unlike most other checks, this reads the count the view reports through
                    // KuldemenySelectionChanged instead of calling GetSelectedItems, so one or
                    // more selected rows can be deleted together.
                    torlesCommand =
                        new RelayCommand(Torles, () =>
                        {
                            return !isReadOnly
                                && KivalasztottKuldemeny != null
                                && KivalasztottKuldemenyekSzama >= 1
                                && _vanElerhetoRagszam;
                        });
                }

                return torlesCommand;
            }
        }

        /// <summary>
        /// Wraps a single item in a list for the list overload.
        /// </summary>
        private bool CheckJegyzekAndKuldemenyAfterReload(NemzetkoziKuldemeny vizsgaltKuldemeny)
        {
            return CheckJegyzekAndKuldemenyAfterReload(new List<NemzetkoziKuldemeny>() { vizsgaltKuldemeny });

        }

        /// <summary>
        /// Called after a reload. Returns false with an alert when feladoJegyzek.Allapot is now
        /// Lezart, maximizing the Fokepernyo tile once that alert closes. It also returns false
        /// when any checked item's Id no longer occurs in Kuldemenyek. A null entry counts as
        /// missing, because the inner predicate is false for it and FirstOrDefault yields null.
        /// Returns true otherwise.
        /// </summary>
        private bool CheckJegyzekAndKuldemenyAfterReload(List<NemzetkoziKuldemeny> vizsgaltKuldemenyek)
        {
            DialogParameters dp = new DialogParameters();
            //HA atfordult a LEZÁRT állapotúra a jegyzék
            if (feladoJegyzek.Allapot == FeladojegyzekAllapot.Lezart)
            {
                dp = new DialogParameters();
                dp.Content = Lokalizacio.Instance.GetUIString("CONCURR_JEGYZEK_LEZARVA");
                App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, o =>
                {
                    App.Current.MaximizeTile(App.TileTipusok.Fokepernyo);
                });
                return false;
            }
            //HA a listában van olyan küldemény amely az adatbázisban már nem létezik
            if (
                vizsgaltKuldemenyek.Any(k => Kuldemenyek.FirstOrDefault(kk => k != null && kk.Id == k.Id) == null)
                )
            {
                dp = new DialogParameters();
                dp.Content = Lokalizacio.Instance.GetUIString("CONCURR_MARTOROLTEK");
                App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert,
                    o =>
                    {
                    });
                return false;
            }
            return true;
        }

        /// <summary>
        /// Delete flow: optional reload, a lock from createTorlesLock, a confirmation, then a
        /// second reload that maps the selected Ids onto fresh objects. The delete itself runs on a
        /// background task. Every exit after TryAquireLock releases torlesLock; on the success path
        /// that happens only inside the task continuation.
        /// </summary>
        private void Torles()
        {
            if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
            {
                if (!LoadKuldemenyek())
                {
                    return;
                }
            }
            bool megerositve = false;
            ILock torlesLock = LockManager.createTorlesLock(feladoJegyzek.IsLehivasos);
            if (!App.Current.TryAquireLock(torlesLock))
            {
                return;
            }
            DialogParameters dp= new DialogParameters();
            dp.Content = Lokalizacio.Instance.GetUIString("KULDEMENY_TORLES_MEGEROSITES");
            // A dialog closed without a result counts as not confirmed. megerositve is read right
            // after MainWindow.Confirm, so this handler must have run by the time Confirm returns.
            dp.Closed = (o, args) =>
            {
                megerositve = args.DialogResult.HasValue ? args.DialogResult.Value : false;
            };

            MainWindow.Confirm(dp);
            if (megerositve)
            {
                App.Current.IsBusy = true;
                App.Current.IsBusyText = Lokalizacio.Instance.GetUIString("Torles");
                // Ids are captured before the reload because the reload replaces the item objects.
                // Ids that vanished in between drop out of Torlendo. Example: selected Ids 5 and
                // 7, the reload keeps only 5, so Torlendo holds item 5.
                List<long> TorlendoIds = GetSelectedItems().Select(k => k.Id).ToList();
                // A failed reload returns here, so the busy flag and the lock are cleared before
                // leaving.
                if (!LoadKuldemenyek())
                {
                    App.Current.IsBusy = false;
                    torlesLock.release();
                    return;
                }
                List<NemzetkoziKuldemeny> Torlendo = Kuldemenyek.Where(k => TorlendoIds.Contains(k.Id)).ToList(); ;
                if (CheckJegyzekAndKuldemenyAfterReload(Torlendo))
                {
                    // The delete runs on a thread-pool task. FromCurrentSynchronizationContext
                    // schedules the continuation on the UI context, and it runs whether or not the
                    // delete threw. Only a clsCimadatLockException inner exception shows a dialog;
                    // every outcome then goes through the refresh, which recounts, reloads,
                    // requests a new selection and finally releases the lock.
                    Task.Factory.StartNew(() =>
                                {
                                    feladoJegyzek.Delete(Torlendo);
                                })
                                .ContinueWith(res =>
                                {
                                    if (res.IsFaulted)
                                    {
                                        if (res.Exception.InnerException is clsCimadatLockException)
                                        {
                                            DialogParameters dp2= new DialogParameters();
                                            dp2.Content = Lokalizacio.Instance.GetUIString("SZALLITMANY_LOCKOLT");
                                            App.Current.SharedDialogService.ShowWindow(dp2, DialogWindowType.Alert, o => { });
                                         
                                        }
                                    }
                                    UpdateDarabszamok();
                                    LoadKuldemenyek();
                                    // Requests a SorszamTartomany selection with bounds 0 and 1,
                                    // passing the freshly loaded kuldemenyek.
                                    OnSelectionChangeRequested(CsoportosKijelolesMode.SorszamTartomany, 0, 1, kuldemenyek);
                                    App.Current.IsBusy = false;
                                    torlesLock.release();
                                }, TaskScheduler.FromCurrentSynchronizationContext());
                    // Invoking an empty action at Background priority from the UI thread lets
                    // queued dispatcher work of higher priority run before Torles returns.
                    App.Current.Dispatcher.Invoke(DispatcherPriority.Background,
                        new Action(() => { }));
                }
                else
                {
                    App.Current.IsBusy = false;
                    torlesLock.release();
                }

            }
            else
                torlesLock.release();
        }

        public bool CsoportosKijelolesVisible
        {
            get
            {
                return csoportosKijelolesVisible;
            }

            set
            {
                if (csoportosKijelolesVisible != value)
                {
                    csoportosKijelolesVisible = value;
                    OnPropertyChanged("CsoportosKijelolesVisible");
                }
            }
        }

        public RelayCommand CsoportosKijelolesCommand
        {
            get
            {
                if (csoportosKijelolesCommand == null)
                {
                    csoportosKijelolesCommand = new RelayCommand(CsoportosKijelolesExecute, CsoportosKijelolesCanExecute);
                }

                return csoportosKijelolesCommand;
            }
        }

        /// <summary>
        /// Reads vm.DialogResult right after DisplayDialog, so the dialog must have closed by then;
        /// only a true result continues. Unparsable bounds become 0, and a reversed range is
        /// swapped. So "12" and "3" give kezdo 3 and zaro 12, while "abc" and "5" give 0 and 5.
        /// </summary>
        private void CsoportosKijelolesExecute()
        {
            var vm = new KuldemenyListaCsoportosKijelolesViewModel();
            Services.DialogService.DialogService.Current.DisplayDialog(vm);

            if (vm.DialogResult.HasValue)
            {
                if (vm.DialogResult.Value)
                {
                    int kezdo = 0;
                    int zaro = 0;

                    if (!int.TryParse(vm.KezdoSorszamStr, out kezdo))
                    {
                        kezdo = 0;
                    }
                    if (!int.TryParse(vm.ZaroSorszamStr, out zaro))
                    {
                        zaro = 0;
                    }

                    if (zaro < kezdo)
                    {
                        var tmp = zaro;
                        zaro = kezdo;
                        kezdo = tmp;
                    }

                    OnSelectionChangeRequested(vm.Mode, kezdo, zaro);
                }
            }
        }

        private bool CsoportosKijelolesCanExecute()
        {
            return Kuldemenyek.Count > 0;
        }

        public bool KijelolesFeloldasaVisible
        {
            get
            {
                return kijelolesfeloldasaVisible;
            }
            set
            {
                if (kijelolesfeloldasaVisible != value)
                {
                    kijelolesfeloldasaVisible = value;
                    OnPropertyChanged("KijelolesFeloldasaVisible");
                }
            }
        }

        public RelayCommand KijelolesFeloldasCommand
        {
            get
            {
                if (kijelolesFeloldasCommand == null)
                {
                    kijelolesFeloldasCommand = new RelayCommand(KijelolesFeloldasExecute, KijelolesFeloldasCanExecute);
                }

                return kijelolesFeloldasCommand;
            }
        }

        private void KijelolesFeloldasExecute()
        {
        }

        private bool KijelolesFeloldasCanExecute()
        {
            return true;
        }

        /// <summary>
        /// Returns one of two localised headers depending on feladoJegyzek.IsLezart; feladoJegyzek
        /// must be set.
        /// </summary>
        public string HeaderText
        {
            get
            {
                if (!feladoJegyzek.IsLezart)
                {
                    return Lokalizacio.Instance.GetUIString("NEMZETKOZI_ROGZITES");
                }
                else
                {
                    return Lokalizacio.Instance.GetUIString("FELADOJEGYZEK");
                }
            }
        }

        public RelayCommand UjKuldemenyCommand
        {
            get
            {
                if (ujKuldemenyCommand == null)
                {
                    ujKuldemenyCommand = new RelayCommand(UjKuldemenyExecute, UjKuldemenyCanExecute);
                }
                return ujKuldemenyCommand;
            }
        }

        /// <summary>
        /// Re-checks available numbers with IsSilent false, then opens the wizard in Uj mode with
        /// no item. UpdateDarabszamok runs after the event handlers return, so the counters are
        /// recomputed afterwards.
        /// </summary>
        private void UjKuldemenyExecute()
        {
            if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
            {
                if (!LoadKuldemenyek())
                {
                    return;
                }
            }
            SetVanElerhetoRagszam(false);
            OnKuldemenyVarazsloRequested(KuldemenyWizardMode.Uj);
            UpdateDarabszamok();
        }

        private bool UjKuldemenyCanExecute()
        {
            return !isReadOnly && _vanElerhetoRagszam;
        }

        public event NemzetkoziKuldemenyVarazsloRequestHandler KuldemenyVarazsloRequested;

        /// <summary>
        /// pItem stays null for a new item; the other modes pass the selected item's entity from
        /// GetEntity.
        /// </summary>
        private void OnKuldemenyVarazsloRequested(KuldemenyWizardMode pType, NemzetkoziKuldemenyEntity pItem = null)
        {
            if (KuldemenyVarazsloRequested != null)
                KuldemenyVarazsloRequested(this, new NemzetkoziKuldemenyWizardModel.NemzetkoziKuldemenyWizardRequestArgs()
                {
                    Item = pItem,
                    Type = pType
                });
        }

        public RelayCommand MasolasCommand
        {
            get
            {
                if (masolasCommand == null)
                {
                    masolasCommand = new RelayCommand(MasolasExecute, MasolasCanExecute);
                }

                return masolasCommand;
            }
        }

        /// <summary>
        /// Copying needs a feladoJegyzek, isReadOnly false, exactly one selected non-inverz item
        /// and available numbers.
        /// </summary>
        private bool MasolasCanExecute()
        {
            return feladoJegyzek != null
                && !isReadOnly
                && _kivalasztottKuldemeny != null
                && GetSelectedItems().Count == 1
                && !_kivalasztottKuldemeny.IsInverz
                && _vanElerhetoRagszam;
        }

        /// <summary>
        /// Copy flow: optional reload, a lock from createTorlesLock, a check of the selected item
        /// after the reload, then acquiring the lock. The user enters a count, numbers are checked
        /// for that count, and NemzetkoziKuldemenyMasolasManager.Masolas runs on a
        /// BackgroundWorker. The lock is released on every branch; on success, only in
        /// RunWorkerCompleted.
        /// </summary>
        private void MasolasExecute()
        {
            if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
            {
                if (!LoadKuldemenyek())
                {
                    return;
                }
            }
            // The lock object is created before the check but acquired only after it, so a failed
            // check returns without holding anything.
            ILock masolasLock = LockManager.createTorlesLock(feladoJegyzek.IsLehivasos);
            if (!CheckJegyzekAndKuldemenyAfterReload(KivalasztottKuldemeny))
            {
                return;
            }
            if (!App.Current.TryAquireLock(masolasLock))
            {
                return;
            }

            var vm = new AdatBekeresViewModel(
                    Lokalizacio.Instance.GetUIString("PROMPT_DARAB"),
                    "1", ValidateDarabszamString, Lokalizacio.Instance.GetUIString("MASOLAS"), true, 3);
            Services.DialogService.DialogService.Current.DisplayDialog(vm);

            if (vm.DialogResult.HasValue)
            {
                if (vm.DialogResult.Value)
                {
                    // int.Parse relies on the dialog having applied ValidateDarabszamString, which
                    // admits only whole numbers of at least 1.
                    int darab = int.Parse(vm.InputStr);
                    // Checks availability for the whole count: entering 5 asks RagszamEllenorzes
                    // for 5 through VanElegRegszam with pIsSilent false. On a shortage the lock is
                    // released and nothing is copied.
                    if (!VanElegRegszam(false, darab))
                    {
                        var err= new DialogParameters();
                        err.Content = HyperlinkDialogs.TrackingNumber(Lokalizacio.Instance.GetUIString("RAGSZAM_ELFOGYOTT"));
                        MainWindow.Alert(err);
                        masolasLock.release();
                        return;
                    }

                    App.Current.IsBusy = true;
                    App.Current.IsBusyText = "Másolás...";

                    BackgroundWorker MasolasWorker = new BackgroundWorker();
                    string sErr = null;
                    // DoWork runs off the UI thread. Masolas returns an error text, and a
                    // non-empty sErr is shown once the worker completes.
                    MasolasWorker.DoWork += (o, a) =>
                    {
                        sErr = NemzetkoziKuldemenyMasolasManager.Masolas(feladoJegyzek, KivalasztottKuldemeny, darab, true);
                    };
                    // The worker was started on the UI thread, so RunWorkerCompleted runs there
                    // too, which LoadKuldemenyek and the property notifications need. The lock is
                    // released before the reload. An exception thrown by Masolas also ends up
                    // here, with sErr still null.
                    MasolasWorker.RunWorkerCompleted += (s, o) =>
                    {
                            masolasLock.release();
                            LoadKuldemenyek();
                            UpdateDarabszamok();

                        if (!string.IsNullOrEmpty(sErr))
                        {
                            System.Windows.Forms.MessageBox.Show(sErr, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                        }

                        App.Current.IsBusy = false;
                        App.Current.IsBusyText = "Betöltés...";

                    };
                    MasolasWorker.RunWorkerAsync();
                }
                else
                    masolasLock.release();
            }
            else
                masolasLock.release();
        }

        /// <summary>
        /// MvvmValidation rule for the copy count. Empty or null gives INVALID_NO_VALUE. Text that
        /// int.TryParse rejects, including values beyond the Int32 range, gives INVALID_NEM_SZAM.
        /// Values below 1 give INVALID_KISEBB_EGYNEL. Example: "0" fails with
        /// INVALID_KISEBB_EGYNEL, while "3" passes with no error.
        /// </summary>
        private RuleResult ValidateDarabszamString(string darabszamStr)
        {
            RuleResult result = new RuleResult();
            if (string.IsNullOrEmpty(darabszamStr))
            {
                result.AddError(Lokalizacio.Instance.GetUIString("INVALID_NO_VALUE"));
            }
            else
            {
                int darabszam = 0;
                if (!int.TryParse(darabszamStr, out darabszam))
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("INVALID_NEM_SZAM"));
                }
                else if (darabszam < 1)
                {
                    result.AddError(Lokalizacio.Instance.GetUIString("INVALID_KISEBB_EGYNEL"));
                }
            };
            return result;
        }

        public RelayCommand PluszInverzCommand
        {
            get
            {
                if (pluszInverzCommand == null)
                {
                    pluszInverzCommand = new RelayCommand(PluszInverzExecute, PluszInverzCanExecute);
                }
                return pluszInverzCommand;
            }
        }

        /// <summary>
        /// Checks available numbers silently (IsSilent true), then opens the wizard in PlusInverz
        /// mode on the selected item's entity and recounts afterwards.
        /// </summary>
        private void PluszInverzExecute()
        {
            if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
            {
                if (!LoadKuldemenyek())
                {
                    return;
                }
            }
            SetVanElerhetoRagszam(true);
            OnKuldemenyVarazsloRequested(KuldemenyWizardMode.PlusInverz, _kivalasztottKuldemeny.GetEntity());
            UpdateDarabszamok();
        }

        /// <summary>
        /// An inverz item can be added only to a single selected A_125_HAR item that is not itself
        /// inverz and has none yet. The feladoJegyzek must not be IsLehivasos, isReadOnly must be
        /// false, and numbers must be available.
        /// </summary>
        private bool PluszInverzCanExecute()
        {
            return feladoJegyzek != null
                && !isReadOnly
                && _kivalasztottKuldemeny != null
                && GetSelectedItems().Count == 1
                && !_kivalasztottKuldemeny.IsInverz
                && !_kivalasztottKuldemeny.HasInverz
                && !feladoJegyzek.IsLehivasos
                && _kivalasztottKuldemeny.Alapszolgaltatas == "A_125_HAR"
                && _vanElerhetoRagszam;
        }

        public RelayCommand PluszCsomagCommand
        {
            get
            {
                if (pluszCsomagCommand == null)
                {
                    pluszCsomagCommand =
                        new RelayCommand(PluszCsomagExecute, PluszCsomagCanExecute);
                }
                return pluszCsomagCommand;
            }
        }

        /// <summary>
        /// Same pattern as UjKuldemenyExecute, with a visible number check, but opens the wizard in
        /// TovabbiCsomag mode on the selected item's entity.
        /// </summary>
        private void PluszCsomagExecute()
        {
            if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
            {
                if (!LoadKuldemenyek())
                {
                    return;
                }
            }
            SetVanElerhetoRagszam(false);
            OnKuldemenyVarazsloRequested(KuldemenyWizardMode.TovabbiCsomag, _kivalasztottKuldemeny.GetEntity());
            UpdateDarabszamok();
        }

        /// <summary>
        /// Needs isReadOnly false, exactly one selected item that is also KivalasztottKuldemeny,
        /// and available numbers; feladoJegyzek itself is not checked here.
        /// </summary>
        private bool PluszCsomagCanExecute()
        {
            return !isReadOnly
                && _kivalasztottKuldemeny != null
                && GetSelectedItems().Count == 1
                && _vanElerhetoRagszam;
        }

        public RelayCommand CimiratKuldesCommand
        {
            get
            {
                if (cimiratKuldesCommand == null)
                {
                    cimiratKuldesCommand = new RelayCommand(CimiratKuldesExecute, CimiratKuldesCanExecute);
                }
                return cimiratKuldesCommand;
            }
        }

        private void CimiratKuldesExecute()
        {
        }

        private bool CimiratKuldesCanExecute()
        {
            return false;
        }

        public RelayCommand PDFKeszitesCommand
        {
            get
            {
                if (pdfKeszitesCommand == null)
                {
                    pdfKeszitesCommand = new RelayCommand(PDFKeszitesExecute, PDFKeszitesCanExecute);
                }

                return pdfKeszitesCommand;
            }
        }
        /// <summary>
        /// The selection is copied before the folder dialog opens, so the PDF covers the rows
        /// selected when the command ran. The starting folder comes from the
        /// CIBEALL_CIMIRATMENTESIUTVONAL setting in the local database, with a fixed fallback path.
        /// Only an OK result starts PDFKeszites.
        /// </summary>
        private void PDFKeszitesExecute()
        {
            List<NemzetkoziKuldemeny> nemzetkoziKuldemenys = GetSelectedItems().ToList();
            string dir;
            using (var uow = new UnitOfWorkLocalDb())
            {
                dir = uow.Beallitasok.GetErtek<string>("CIBEALL_CIMIRATMENTESIUTVONAL", "C:\\Címiratképek");
            }

            FolderBrowserDialog fbd=new FolderBrowserDialog(){Description = Lokalizacio.Instance.GetUIString("CEL_MAPPA") ,SelectedPath = dir};
            App.Current.SharedDialogService.ShowFolderDialog(fbd, (dlg, res) =>
            {
                if (res == System.Windows.Forms.DialogResult.OK)
                {
                    PDFKeszites(dlg.SelectedPath, nemzetkoziKuldemenys);
                }
            });
        }

        private bool PDFKeszitesCanExecute()
        {
            return Kuldemenyek.Count > 0 && KivalasztottKuldemeny != null;
        }
        /// <summary>
        /// Attaches PDFWorker and PDFWorkerCompleted on the first call only; progress reporting and
        /// cancellation stay off.
        /// </summary>
        private void InitPDFBackgroundWorker()
        {
            if (!PDFBackgroundWorkerInitialized)
            {
                this.PDFBackgroundWorker.WorkerReportsProgress = false;
                this.PDFBackgroundWorker.WorkerSupportsCancellation = false;
                this.PDFBackgroundWorker.DoWork += PDFWorker;
                this.PDFBackgroundWorker.RunWorkerCompleted += PDFWorkerCompleted;

                PDFBackgroundWorkerInitialized = true;
            }
        }

        private void PDFWorkerCompleted(object sender, RunWorkerCompletedEventArgs eventArgs)
        {
            var result = eventArgs.Result;
        }

        /// <summary>
        /// Input handed to PDFWorker or PrintWorker through RunWorkerAsync: the items, whether to
        /// take a print lock, the feladoJegyzek and settings captured on the UI thread, and the
        /// target folder, which only PDFKeszites fills. The workers still read the feladoJegyzek
        /// field when creating the lock.
        /// </summary>
        private class PrintEventArgs
        {
            public List<NemzetkoziKuldemeny> pKuldemenyek;
            public bool IsWithLock;
            public NemzetkoziFeladojegyzek feladoJegyzek;
            public Alapbeallitasok mAlapbeallitasok;
            public string path;
        }

        /// <summary>
        /// Worker outcome stored in DoWorkEventArgs.Result. When the worker's catch block runs,
        /// bRes turns false and exRes and sRes are filled.
        /// </summary>
        private class PrintResultArgs
        {
            public Exception exRes = null;
            public bool bRes = true;
            public string sRes = "";
        }

        private class NyomtatasException : ApplicationException
        {
            public NyomtatasException()
            {
            }
        }

        /// <summary>
        /// One PDF job at a time: while the worker is busy, the request is dropped with a
        /// hard-coded alert. IsWithLock defaults to true, so the worker takes a print lock for this
        /// job.
        /// </summary>
        private void PDFKeszites(string path, List<NemzetkoziKuldemeny> pKuldemenyek, bool IsWithLock = true)
        {
            this.InitPDFBackgroundWorker();
            if (this.PDFBackgroundWorker.IsBusy)
            {
                //Hiba
                DialogParameters dp= new DialogParameters();
                dp.Header = "Figyelmeztetés!";
                dp.Content = "Az előző PDF készítés még folyamatban van! Kérem próbálja újra később!";
                MainWindow.Alert(dp);
                return;
            }
            PrintEventArgs printEventArgs = new PrintEventArgs();
            printEventArgs.pKuldemenyek = pKuldemenyek;
            printEventArgs.IsWithLock = IsWithLock;
            printEventArgs.feladoJegyzek = feladoJegyzek;
            printEventArgs.mAlapbeallitasok = mAlapbeallitasok;
            printEventArgs.path = path;

            this.PDFBackgroundWorker.RunWorkerAsync(printEventArgs);
        }

        /// <summary>
        /// Runs on the worker thread, so the busy indicator, the reload, dialogs and the final step
        /// go through Dispatcher.Invoke, which blocks until the UI thread has run them. Steps: busy
        /// indicator, optional lock, optional reload, a deleted-item check, swapping in the current
        /// objects, writing the PDF, marking items printed, clearing the selection, then
        /// NyomtatasElinditva. Any exception is recorded in PrintResultArgs, clears the busy flag
        /// and is logged.
        /// </summary>
        private void PDFWorker(object sender, DoWorkEventArgs eventArgs)
        {
            var nyomtatasParameterek = eventArgs.Argument as PrintEventArgs;
            eventArgs.Result = new PrintResultArgs();
            PrintResultArgs parameterek = eventArgs.Result as PrintResultArgs;

            ILock nyomtatasLock = null;

            try
            {
                App.Current.Dispatcher.Invoke(new Action(() => { App.Current.IsBusyText = Lokalizacio.Instance.GetUIString("NYOMTATAS_FOLYAMATBAN"); }));
                App.Current.Dispatcher.Invoke(new Action(() => App.Current.IsBusy = true));

                if (nyomtatasParameterek.IsWithLock)
                {
                    nyomtatasLock = LockManager.createNyomtatasLock(feladoJegyzek.IsLehivasos);

                    if (!App.Current.TryAquireLock(nyomtatasLock))
                    {
                        throw new Exception("Nem sikerült a nyomtatás lock létrehozása!");
                    }
                }

                var updateKuldemenyek = nyomtatasParameterek.pKuldemenyek;


                // Uses the settings captured in PrintEventArgs. LoadKuldemenyek has to run on the
                // UI thread because it raises property changes and may show dialogs; its result
                // comes back through the captured local.
                if (nyomtatasParameterek.mAlapbeallitasok.TobbFelhasznalosUzemmod)
                {
                    bool bLoadKuldemenyekResult = false;
                    App.Current.Dispatcher.Invoke(new Action(() =>
                    {
                        bLoadKuldemenyekResult = LoadKuldemenyek();
                    }));
                    if (!bLoadKuldemenyekResult)
                    {
                        throw new Exception("A küldemények betöltése nem sikerült!");
                    }
                }

                // Runs even without a reload and compares the requested items by Id with the
                // current Kuldemenyek. A single missing Id shows CONCURR_MARTOROLTEK and aborts
                // through the catch block below, so nothing is written.
                if (
                    updateKuldemenyek.Any(
                        k => Kuldemenyek.FirstOrDefault(kk => kk.Id == k.Id) == null)
                    )
                {
                    DialogParameters dp= new DialogParameters();
                    dp.Content = Lokalizacio.Instance.GetUIString("CONCURR_MARTOROLTEK");
                    App.Current.Dispatcher.Invoke(new Action(() => {App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, o => { });}));
                    throw new Exception("Olyan küldemények vannak a listában, melyeket közben már töröltek!");
                }

                // Replaces each requested item with the object of the same Id held by
                // feladoJegyzek.Kuldemenyek, so the Nyomtatva status set below lands on the
                // objects that NyomtatasElinditva saves. Items not found stay as passed. The list
                // inside PrintEventArgs is modified in place.
                for (int i = 0; i < nyomtatasParameterek.pKuldemenyek.Count; ++i)
                {
                    var found = nyomtatasParameterek.feladoJegyzek.Kuldemenyek.FirstOrDefault(x => x.Id == nyomtatasParameterek.pKuldemenyek[i].Id);
                    if (found != null)
                    {
                        nyomtatasParameterek.pKuldemenyek[i] = found;
                    }
                }

                var pdfManager = new NemzetkoziCimiratManager(new QrKodManager(App.Current.QrCodeGenerateFunc));


                DateTime cimDateTime = DateTime.Now;
                // The output name is the chosen folder, a backslash, and the current local time
                // formatted as yyyyMMdd_HHmmss, so runs in different seconds get different names.
                // The current user's Azonosito is passed along with the items.
                pdfManager.PDFKeszites(string.Format("{0}\\{1}",nyomtatasParameterek.path, cimDateTime.ToString("yyyyMMdd_HHmmss")), App.Current.AktualisFelhasznalo.Azonosito, nyomtatasParameterek.pKuldemenyek);

                foreach (NemzetkoziKuldemeny itUpdate in nyomtatasParameterek.pKuldemenyek)
                {
                    // The status changes only in memory here; NyomtatasElinditva persists it
                    // through feladoJegyzek.Save.
                    itUpdate.CimiratStatusz = NemzetkoziKuldemeny.CimiratNyomtatasiStatus.Nyomtatva;
                }
            
                // The selection is cleared on the UI thread before the save-and-reload step.
                App.Current.Dispatcher.Invoke(new Action(() => { OnSelectionChangeRequested(CsoportosKijelolesMode.Semelyik); }));
                App.Current.Dispatcher.Invoke(new Action(() => { NyomtatasElinditva(nyomtatasLock); }));
            }
            catch (Exception e)
            {
                // Failure path: the outcome is recorded for PDFWorkerCompleted, the busy indicator
                // is reset on the UI thread and the error is logged. The lock is left to the
                // finally block.
                parameterek.bRes = false;
                parameterek.exRes = e;
                parameterek.sRes = e.Message;

                App.Current.Dispatcher.Invoke(new Action(() => { App.Current.IsBusy = false; }));
                App.Current.Dispatcher.Invoke(new Action(() => { App.Current.IsBusyText = "Betöltés..."; }));
                Logolas.Instance.Error("PDF nyomtatás hiba", e);
            }
            finally
            {
                // NyomtatasElinditva normally releases the lock already, so isLocked guards
                // against a second release. Any exception from the check or release is swallowed,
                // so it cannot replace the recorded outcome.
                if (nyomtatasLock != null)
                {
                    try
                    {
                        if (nyomtatasLock.isLocked()) nyomtatasLock.release();
                        nyomtatasLock = null;
                    }
                    catch (Exception) { }
                }
            }
        }

        public RelayCommand CimiratNyomtatasCommand
        {
            get
            {
                if (cimiratNyomtatasCommand == null)
                {
                    cimiratNyomtatasCommand = new RelayCommand(CimiratNyomtatasExecute, CimiratNyomtatasCanExecute);
                }
                return cimiratNyomtatasCommand;
            }
        }

        /// <summary>
        /// Copies the current selection into a new list, which PrintWorker may modify in place.
        /// </summary>
        private void CimiratNyomtatasExecute()
        {
            List<NemzetkoziKuldemeny> pKuldemenyek = GetSelectedItems().ToList();
            this.CimiratNyomtatas(pKuldemenyek);
        }

        private void InitBackgroundPrintWorker()
        {
            if (!bBackgroundWorkerInitialized)
            {
                this.BackgroundPrintWorker.WorkerReportsProgress = false;
                this.BackgroundPrintWorker.WorkerSupportsCancellation = false;
                this.BackgroundPrintWorker.DoWork += PrintWorker;
                this.BackgroundPrintWorker.RunWorkerCompleted += PrintWorkerCompleted;

                bBackgroundWorkerInitialized = true;
            }
        }

        /// <summary>
        /// Same sequence as PDFWorker, but sends the items to the CimiratA4 printer setting instead
        /// of writing a file, and does not clear the selection afterwards.
        /// </summary>
        private void PrintWorker(object sender, DoWorkEventArgs eventArgs)
        {
            var nyomtatasParameterek = eventArgs.Argument as PrintEventArgs;
            eventArgs.Result = new PrintResultArgs();
            PrintResultArgs parameterek = eventArgs.Result as PrintResultArgs;

            ILock nyomtatasLock = null;

            try
            {
                App.Current.Dispatcher.Invoke(new Action(() => { App.Current.IsBusyText = Lokalizacio.Instance.GetUIString("NYOMTATAS_FOLYAMATBAN"); }));
                App.Current.Dispatcher.Invoke(new Action(() => App.Current.IsBusy = true));

                if (nyomtatasParameterek.IsWithLock)
                {
                    nyomtatasLock = LockManager.createNyomtatasLock(feladoJegyzek.IsLehivasos);

                    if (!App.Current.TryAquireLock(nyomtatasLock))
                    {
                        throw new Exception("Nem sikerült a nyomtatás lock létrehozása!");
                    }
                }


                var updateKuldemenyek = nyomtatasParameterek.pKuldemenyek;


                if (nyomtatasParameterek.mAlapbeallitasok.TobbFelhasznalosUzemmod)
                {
                    bool bLoadKuldemenyekResult = false;
                    App.Current.Dispatcher.Invoke(new Action(() =>
                    {
                        bLoadKuldemenyekResult = LoadKuldemenyek();
                    }));
                    if (!bLoadKuldemenyekResult)
                    {
                        throw new Exception("A küldemények betöltése nem sikerült!");
                    }

                }

                if (
                    updateKuldemenyek.Any(
                        k => Kuldemenyek.FirstOrDefault(kk => kk.Id == k.Id) == null)
                    )
                {
                    DialogParameters dp= new DialogParameters();
                    dp.Content = Lokalizacio.Instance.GetUIString("CONCURR_MARTOROLTEK");
                    App.Current.Dispatcher.Invoke(new Action(() => App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, o => { })));
                    throw new Exception("Olyan küldemények vannak a listában, melyeket közben már töröltek!");
                }

                for (int i = 0; i < nyomtatasParameterek.pKuldemenyek.Count; ++i)
                {
                    var found =
                        nyomtatasParameterek.feladoJegyzek.Kuldemenyek.FirstOrDefault(
                            x => x.Id == nyomtatasParameterek.pKuldemenyek[i].Id);
                    if (found != null)
                    {
                        nyomtatasParameterek.pKuldemenyek[i] = found;
                    }
                }

                var manager = new NemzetkoziCimiratManager(new QrKodManager(App.Current.QrCodeGenerateFunc));

                // A null result from GetPrinterSettings aborts the job as a failure before
                // anything is printed or marked.
                var printerSettings = App.Current.GetPrinterSettings(CimiratNyomtatasBeallitas.NyomtatvanyTipusok.CimiratA4, manager.NyomtatasiBeallitasok, true, 1);

                if (printerSettings == null)
                {
                    throw new Exception("Nincsen kiválasztott nyomtató! (Cimirat A4)");
                }

                manager.CimiratNyomtatas(printerSettings, nyomtatasParameterek.pKuldemenyek);
                
                foreach (NemzetkoziKuldemeny itUpdate in nyomtatasParameterek.pKuldemenyek)
                {
                    itUpdate.CimiratStatusz = NemzetkoziKuldemeny.CimiratNyomtatasiStatus.Nyomtatva;
                }
            
                App.Current.Dispatcher.Invoke(new Action(() => { NyomtatasElinditva(nyomtatasLock); }));

            }
            catch (Exception e)
            {
                parameterek.bRes = false;
                parameterek.exRes = e;
                parameterek.sRes = e.Message;

                App.Current.Dispatcher.Invoke(new Action(() => { App.Current.IsBusy = false; }));
                App.Current.Dispatcher.Invoke(new Action(() => { App.Current.IsBusyText = "Betöltés..."; }));
                Logolas.Instance.Error("Nyomtatás hiba", e);
            }
            finally
            {
                if (nyomtatasLock != null)
                {
                    try
                    {
                        if (nyomtatasLock.isLocked()) nyomtatasLock.release();
                        nyomtatasLock = null;
                    }
                    catch (Exception) { }
                }
            }
        }

        private void PrintWorkerCompleted(object sender, RunWorkerCompletedEventArgs eventArgs)
        {
            var result = eventArgs.Result;
        }


        /// <summary>
        /// One print job at a time: a busy worker drops the request with a hard-coded alert.
        /// KuldemenyAutomatikusNyomtatasa passes IsWithLock false, so that path prints without a
        /// print lock. path stays unset because printing needs no folder.
        /// </summary>
        private void CimiratNyomtatas(List<NemzetkoziKuldemeny> pKuldemenyek, bool IsWithLock = true)
        {
            this.InitBackgroundPrintWorker();
            if (this.BackgroundPrintWorker.IsBusy)
            {
                //Hiba
                DialogParameters dp= new DialogParameters();
                dp.Header = "Figyelmeztetés!";
                dp.Content = "Az előző nyomtatás még folyamatban van! Kérem próbálja újra később!";
                MainWindow.Alert(dp);
                return;
            }
            PrintEventArgs eventArgs = new PrintEventArgs();
            eventArgs.pKuldemenyek = pKuldemenyek;
            eventArgs.IsWithLock = IsWithLock;
            eventArgs.feladoJegyzek = this.feladoJegyzek;
            eventArgs.mAlapbeallitasok = this.mAlapbeallitasok;

            this.BackgroundPrintWorker.RunWorkerAsync(eventArgs);
        }

        /// <summary>
        /// Runs on the UI thread through Dispatcher.Invoke from a worker. It saves feladoJegyzek so
        /// the Nyomtatva statuses are stored, reloads unless isNeedReload is false, and clears the
        /// busy indicator. A failure is logged and rethrown; Dispatcher.Invoke passes it back, so
        /// it lands in the worker's catch block. The lock, which is null when the job ran without
        /// one, is released in finally on both paths.
        /// </summary>
        private void NyomtatasElinditva(ILock nyomtatasLock, bool isNeedReload = true)
        {
            try
            {
                this.feladoJegyzek.Save();
                if (isNeedReload) LoadKuldemenyek();

                App.Current.IsBusy = false;
                App.Current.IsBusyText = "Betöltés...";
            }
            catch (Exception e)
            {
                Logolas.Instance.Error("Nyomtatás", e);
                throw;
            }
            finally
            {
                if (nyomtatasLock != null)
                {
                    nyomtatasLock.release();
                }
            }
        }



        private bool CimiratNyomtatasCanExecute()
        {
            return Kuldemenyek.Count > 0 && KivalasztottKuldemeny != null;
        }

        public RelayCommand TertivevenyNyomtatasCommand
        {
            get
            {
                if (tertivevenyNyomtatasCommand == null)
                {
                    tertivevenyNyomtatasCommand = new RelayCommand(TertivevenyNyomtatasExecute, TertivevenyNyomtatasCanExecute);
                }
                return tertivevenyNyomtatasCommand;
            }
        }

        private void TertivevenyNyomtatasExecute()
        {
            ILock lck = LockManager.createNyomtatasLock(feladoJegyzek.IsLehivasos);
            if (!App.Current.TryAquireLock(lck))
            {
                return;
            }
            try
            {
                NemzetkoziTertivevenyDialogModel model = new NemzetkoziTertivevenyDialogModel();
                model.Nyomtatas(GetSelectedItems());
                LoadKuldemenyek();
                OnSelectionChangeRequested(CsoportosKijelolesMode.Semelyik);
            }
            catch (Exception e)
            {
                Logolas.Instance.Error(@"TertivevenyNyomtatas", e);
                throw;
            }
            finally
            {
                lck.release();
            }
        }

        private bool TertivevenyNyomtatasCanExecute()
        {
            return false;
        }

        public RelayCommand SzallitasMegrendelesCommand
        {
            get
            {
                if (szallitasMegrendelesCommand == null)
                {
                    szallitasMegrendelesCommand = new RelayCommand(SzallitasMegrendelesExecute, SzallitasMegrendelesCanExecute);
                }

                return szallitasMegrendelesCommand;
            }
        }

        /// <summary>
        /// After the optional reload, a feladoJegyzek in the Nyitott state raises
        /// SzallitasElorejelzesRequested; any other state raises SzallitasMegrendelesRequested.
        /// </summary>
        private void SzallitasMegrendelesExecute()
        {
            if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
            {
                if (!LoadKuldemenyek())
                {
                    return;
                }
            }

            if (FeladoJegyzek.Allapot == FeladojegyzekAllapot.Nyitott)
            {
                OnSzallitasElorejelzesRequested();
            }
            else
            {
                OnSzallitasMegrendelesRequested();
            }

        }

        /// <summary>
        /// Needs a feladoJegyzek that is not IsLezart, at least one item and a
        /// KivalasztottKuldemeny.
        /// </summary>
        private bool SzallitasMegrendelesCanExecute()
        {
            return feladoJegyzek != null
                && !feladoJegyzek.IsLezart
                 && Kuldemenyek.Count > 0
                 && KivalasztottKuldemeny != null;

        }

        public event EventHandler SzallitasMegrendelesRequested;
        private void OnSzallitasMegrendelesRequested()
        {
            if (SzallitasMegrendelesRequested != null)
                SzallitasMegrendelesRequested(this, EventArgs.Empty);
        }

        public event EventHandler SzallitasElorejelzesRequested;
        private void OnSzallitasElorejelzesRequested()
        {
            if (SzallitasElorejelzesRequested != null)
                SzallitasElorejelzesRequested(this, EventArgs.Empty);
        }


        /// <summary>
        /// Enabled while IsReadOnly is false.
        /// </summary>
        public ICommand JegyzekEldobasCommand
        {
            get
            {
                if (jegyzekEldobasCommand == null)
                {
                    jegyzekEldobasCommand = new RelayCommand(() => { JegyzekEldobas(); }, () => { return !IsReadOnly; });
                }

                return jegyzekEldobasCommand;
            }
        }

        /// <summary>
        /// Takes _jegyzekZarasLock, reloads, and asks for confirmation only when items exist. On
        /// discard, the lock is released before ExitRequested fires. The finally block releases it
        /// on the other paths, such as a failed reload or a refused confirmation, and isLocked
        /// keeps it from being released twice. Example: with 0 items Eldob runs at once; with 3
        /// items it needs a positive answer.
        /// </summary>
        private void JegyzekEldobas()
        {
            if (!App.Current.TryAquireLock(_jegyzekZarasLock))
            {
                return;
            }
            try
            {
                if (LoadKuldemenyek())
                {
                    var eldobjam = true;
                    if (kuldemenyek != null && kuldemenyek.Count > 0)
                    {
                        eldobjam = false;
                        DialogParameters dp = new DialogParameters
                        {
                            Content = Lokalizacio.Instance.GetUIString("JEGYZEK_BIZTOSAN_ELDOBJA"),
                            Closed = (o, args) =>
                            {
                                eldobjam = args.DialogResult.HasValue && args.DialogResult.Value;
                            }

                        };

                        MainWindow.Confirm(dp);
                    }
                    if (eldobjam)
                    {
                        NemzetkoziFeladojegyzekManager.Instance.Eldob(FeladoJegyzek);
                        _jegyzekZarasLock.release();
                        OnExitRequested();
                    }
                }
            }
            finally
            {
                if (_jegyzekZarasLock.isLocked())
                {
                    _jegyzekZarasLock.release();
                }
            }
        }

        /// <summary>
        /// Fills NemzetkoziJegyzekNyomtatvanyManager from feladoJegyzek and the current user, loads
        /// the non-inverz items, then either writes one PDF or prints. Without a filename, the PDF
        /// goes to a fixed folder named after the Nyitas time, with the feladoJegyzek Id in the
        /// file name.
        /// </summary>
        private void JegyzekNyomtatasa(bool toPDF = false, string filename = null)
        {
            NemzetkoziJegyzekNyomtatvanyManager man = new NemzetkoziJegyzekNyomtatvanyManager();
            man.Felado = feladoJegyzek.FeladoNev;
            man.FeladoTeljesCim = string.Format("{0} {1} {2}", feladoJegyzek.FeladoIranyitoszam, feladoJegyzek.FeladoTelepules,
                                                feladoJegyzek.FeladoTeljeKozelebbiCim);
            man.FelvevoPostahelyNev = feladoJegyzek.FelvevoHelyMegnevezes;
            // Zaras.Value throws when Zaras has no value; both callers reach this only after
            // feladoJegyzek.Lezar().
            man.Idoszak = string.Format("{0} - {1}", feladoJegyzek.Nyitas.ToString("yyyy.MM.dd HH:mm"),
                                        feladoJegyzek.Zaras.Value.ToString("yyyy.MM.dd HH:mm"));
            man.MegallapodasAzonosito = feladoJegyzek.Megallapodas.Azonosito;
            man.VevoKod = App.Current.AktualisFelhasznalo.Azonosito;
            man.Datum = feladoJegyzek.Feladas.ToString("yyyy.MM.dd");

            man.Setkuldemenyek(feladoJegyzek.Kuldemenyek.Where(k => !k.IsInverz).ToList());

            if (toPDF)
            {
                man.MentesEgyPdfbe(!string.IsNullOrWhiteSpace(filename) ? filename : string.Format("C:\\Jegyzékzárás\\{0}\\Nemzetközi_Jegyzék_{1}.pdf", feladoJegyzek.Nyitas.ToString("yyyyMMdd_HHmmss"), feladoJegyzek.Id));
            }
            else
            {
                // A null printer setting means nothing is printed. A positive
                // AutomatikusNyomtatasJegyzekPeldany becomes the copy count, so 2 gives Copies 2,
                // while 0 keeps the printer's own count. The orientation follows the printer's
                // default page settings.
                var printSettings = App.Current.GetPrinterSettings(CimiratNyomtatasBeallitas.NyomtatvanyTipusok.Feladojegyzek, null, true, 2);
                if (printSettings != null)
                {
                    var peldanyszam = App.Current.AutomatikusNyomtatasJegyzekPeldany();
                    if (peldanyszam > 0)
                    {
                        printSettings.Copies = (short)peldanyszam;
                    }

                    man.Landscape = printSettings.DefaultPageSettings.Landscape;
                    man.Nyomtatas(printSettings);
                }
            }
        }

        public RelayCommand JegyzekLezarasCommand
        {
            get
            {
                if (jegyzekLezarasCommand == null)
                {
                    jegyzekLezarasCommand = new RelayCommand(JegyzekLezarasExecute, JegyzekLezarasCanExecute);
                }

                return jegyzekLezarasCommand;
            }
        }

        public RelayCommand JegyzekLezarasPDFCommand
        {
            get
            {
                if (jegyzekLezarasPDFCommand == null)
                {
                    // Shares JegyzekLezarasCanExecute with JegyzekLezarasCommand; only the execute
                    // method differs.
                    jegyzekLezarasPDFCommand = new RelayCommand(JegyzekLezarasPDFExecute, JegyzekLezarasCanExecute);
                }

                return jegyzekLezarasPDFCommand;
            }
        }

        #endregion Command property-k

        /// <summary>
        /// Created on first use and reused by the settings properties below.
        /// </summary>
        private Cimiratkitolto.Logic.BeallitasokManager mBeallitasokManager
        {
            get
            {
                if (this._mBeallitasokManager == null)
                {
                    this._mBeallitasokManager = new BeallitasokManager();
                }
                return this._mBeallitasokManager;
            }
        }

        private CimiratNyomtatasBeallitas mNyomtatasiBeallitasok
        {
            get
            {
                if (this._mNyomtatasiBeallitasok == null)
                {
                    this._mNyomtatasiBeallitasok = this.mBeallitasokManager.GetCimiratNyomtatasBeallitas();
                }

                return this._mNyomtatasiBeallitasok;
            }
        }

        /// <summary>
        /// Read once from BeallitasokManager and cached for the life of this view model, so
        /// settings changed later are not seen here. TobbFelhasznalosUzemmod and the automatic
        /// export settings are read from it.
        /// </summary>
        private Alapbeallitasok mAlapbeallitasok
        {
            get
            {
                if (this._mAlapbeallitasok == null)
                {
                    this._mAlapbeallitasok = this.mBeallitasokManager.GetAlapbeallitasok();
                }

                return this._mAlapbeallitasok;
            }
        }

        private CimiratNyomtatasBeallitas mCimiratNyomtatasBeallitas
        {
            get
            {
                if (this._mCimiratNyomtatasBeallitas == null)
                {
                    this._mCimiratNyomtatasBeallitas = this.mBeallitasokManager.GetCimiratNyomtatasBeallitas();
                }
                return this._mCimiratNyomtatasBeallitas;
            }
        }
        #region Eventek
        public event EventHandler<KuldemenyListaEventArgs> ExportImportRequested;

        /// <summary>
        /// Builds KuldemenyListaEventArgs with the current FeladoJegyzek; without subscribers
        /// nothing happens.
        /// </summary>
        protected void OnExportImportRequested(IList<NemzetkoziKuldemeny> kuldemenyek, bool exportImport)
        {
            if (ExportImportRequested != null)
                ExportImportRequested(this, new KuldemenyListaEventArgs(kuldemenyek, FeladoJegyzek, exportImport));
        }

        public event EventHandler ExitRequested;

        protected void OnExitRequested()
        {
            if (ExitRequested != null)
                ExitRequested(this, EventArgs.Empty);
        }

        #region SelectionChangeRequestedEventManager
        /// <summary>
        /// WeakEventManager for SelectionChangeRequested. Listeners registered through AddListener
        /// receive the event via DeliverEvent without the view model holding a strong reference to
        /// them. StartListening casts directly, so a source of another type throws.
        /// </summary>
        public class SelectionChangeRequestedEventManager : WeakEventManager
        {
            /// <summary>
            /// Looks up the manager registered for this type and registers a new one on first use,
            /// so later calls reuse that instance.
            /// </summary>
            static SelectionChangeRequestedEventManager Current
            {
                get
                {
                    Type managerType = typeof(SelectionChangeRequestedEventManager);
                    SelectionChangeRequestedEventManager result = (SelectionChangeRequestedEventManager)WeakEventManager.GetCurrentManager(managerType);

                    if (result == null)
                    {
                        result = new SelectionChangeRequestedEventManager();
                        WeakEventManager.SetCurrentManager(managerType, result);
                    }
                    return result;
                }
            }

            public static void AddListener(object source, IWeakEventListener listener)
            {
                Current.ProtectedAddListener(source, listener);
            }
            public static void RemoveListener(object source, IWeakEventListener listener)
            {
                Current.ProtectedRemoveListener(source, listener);
            }

            protected override void StartListening(object source)
            {
                NemzetkoziKuldemenyListaViewModel control = (NemzetkoziKuldemenyListaViewModel)source;
                control.SelectionChangeRequested += vm_SelectionChangeRequested;
            }

            protected override void StopListening(object source)
            {
                NemzetkoziKuldemenyListaViewModel control = (NemzetkoziKuldemenyListaViewModel)source;
                control.SelectionChangeRequested -= vm_SelectionChangeRequested;
            }

            void vm_SelectionChangeRequested(object sender, SelectionChangeRequestedEventArgs e)
            {
                DeliverEvent(sender, e);
            }
        }
        #endregion
        /// <summary>
        /// Immutable selection request holding the mode, start and end numbers, and an optional
        /// item list. When no list is passed, Kuldemenyek stays null.
        /// </summary>
        public class SelectionChangeRequestedEventArgs : EventArgs
        {
            private readonly CsoportosKijelolesMode _mode;
            private readonly int _kezdo;
            private readonly int _zaro;
            private readonly IList<NemzetkoziKuldemeny> _kuldemenyek;

            public SelectionChangeRequestedEventArgs(CsoportosKijelolesMode mode, int kezdoSorszam, int zaroSorszam, IList<NemzetkoziKuldemeny> kuldemenyek = null)
            {
                _mode = mode;
                _kezdo = kezdoSorszam;
                _zaro = zaroSorszam;
                if (kuldemenyek != null)
                {
                    _kuldemenyek = kuldemenyek;
                }
            }

            public CsoportosKijelolesMode Mode
            {
                get { return _mode; }
            }

            public int KezdoSorszam
            {
                get { return _kezdo; }
            }

            public IList<NemzetkoziKuldemeny> Kuldemenyek
            {
                get { return _kuldemenyek; }
            }

            public int ZaroSorszam
            {
                get { return _zaro; }
            }
        }

        public event EventHandler<SelectionChangeRequestedEventArgs> SelectionChangeRequested;

        /// <summary>
        /// The range bounds default to 0 and the list to null; the Semelyik calls rely on these
        /// defaults.
        /// </summary>
        protected void OnSelectionChangeRequested(CsoportosKijelolesMode mode, int kezdoSorszam = 0, int zaroSorszam = 0, IList<NemzetkoziKuldemeny> kuldemenyek = null)
        {
            if (SelectionChangeRequested != null)
                SelectionChangeRequested(this, new SelectionChangeRequestedEventArgs(mode, kezdoSorszam, zaroSorszam, kuldemenyek));
        }

        #region SelectedItemsRequestedEventManager
        /// <summary>
        /// Weak-event counterpart for SelectedItemsRequested. Unlike the manager above, it casts
        /// with as and ignores sources of another type.
        /// </summary>
        public class SelectedItemsRequestedEventManager : WeakEventManager
        {
            static SelectedItemsRequestedEventManager Current
            {
                get
                {
                    Type managerType = typeof(SelectedItemsRequestedEventManager);
                    SelectedItemsRequestedEventManager result = (SelectedItemsRequestedEventManager)WeakEventManager.GetCurrentManager(managerType);

                    if (result == null)
                    {
                        result = new SelectedItemsRequestedEventManager();
                        WeakEventManager.SetCurrentManager(managerType, result);
                    }
                    return result;
                }
            }

            public static void AddListener(object source, IWeakEventListener listener)
            {
                Current.ProtectedAddListener(source, listener);
            }
            public static void RemoveListener(object source, IWeakEventListener listener)
            {
                Current.ProtectedRemoveListener(source, listener);
            }

            protected override void StartListening(object source)
            {
                NemzetkoziKuldemenyListaViewModel control = source as NemzetkoziKuldemenyListaViewModel;
                if (control != null)
                {
                    control.SelectedItemsRequested += vm_SelectedItemsRequested;
                }
            }

            protected override void StopListening(object source)
            {
                NemzetkoziKuldemenyListaViewModel control = source as NemzetkoziKuldemenyListaViewModel;
                if (control != null)
                {
                    control.SelectedItemsRequested -= vm_SelectedItemsRequested;
                }
            }

            void vm_SelectedItemsRequested(object sender, SelectedItemsRequestedEventArgs e)
            {
                DeliverEvent(sender, e);
            }
        }
        #endregion
        /// <summary>
        /// Created with an empty list that handlers fill in place, since the setter is private;
        /// GetSelectedItems returns that list.
        /// </summary>
        public class SelectedItemsRequestedEventArgs : EventArgs
        {
            public SelectedItemsRequestedEventArgs()
            {
                SelectedItems = new List<NemzetkoziKuldemeny>();
            }
            public IList<NemzetkoziKuldemeny> SelectedItems { get; private set; }
        }

        public event EventHandler<SelectedItemsRequestedEventArgs> SelectedItemsRequested;

        protected void OnSelectedItemsRequested(SelectedItemsRequestedEventArgs e)
        {
            if (SelectedItemsRequested != null)
                SelectedItemsRequested(this, e);
        }

        #endregion Eventek

        #region Properties

        /// <summary>
        /// Swapping feladoJegyzek drops the cached kuldemenyek, so Kuldemenyek is null until the
        /// next LoadKuldemenyek. vanFeladoJegyzek and isReadOnly are set from the new value without
        /// their own change notifications. When null is assigned, isReadOnly keeps its old value.
        /// </summary>
        public NemzetkoziFeladojegyzek FeladoJegyzek
        {
            get
            {
                return feladoJegyzek;
            }
            set
            {
                if (feladoJegyzek != value)
                {
                    feladoJegyzek = value;
                    kuldemenyek = null;
                    if (feladoJegyzek != null)
                    {
                        vanFeladoJegyzek = true;
                        isReadOnly = feladoJegyzek.IsLezart;
                    }
                    else
                    {
                        vanFeladoJegyzek = false;
                    }
                    OnPropertyChanged("FeladoJegyzek");
                }
            }
        }

        /// <summary>
        /// Accepts only a changed date that is today or later, and saves it at once.
        /// PropertyChanged is raised even on rejection, so the bound control returns to the stored
        /// date. Example: yesterday's date is ignored, tomorrow's is saved.
        /// </summary>
        public DateTime FeladasiDatum
        {
            get
            {
                return feladoJegyzek.Feladas;
            }
            set
            {
                if (feladoJegyzek.Feladas != value && DateTime.Today <= value)
                {
                    feladoJegyzek.Feladas = value;
                    feladoJegyzek.Save();
                }
                OnPropertyChanged("FeladasiDatum");
            }
        }

        /// <summary>
        /// Every changed name is saved immediately after the notification.
        /// </summary>
        public string JegyzekNev
        {
            get
            {
                return feladoJegyzek.Nev;
            }
            set
            {
                if (feladoJegyzek.Nev != value)
                {
                    feladoJegyzek.Nev = value;
                    OnPropertyChanged("JegyzekNev");
                    feladoJegyzek.Save();
                }
            }
        }

        /// <summary>
        /// Empty when there is no Szamlaszam; otherwise the localised UV_FIZ_MOD_BANKI text
        /// followed by Szamlaszam in parentheses. The format string references arguments 0 and 2
        /// only, so the empty string at index 1 never appears.
        /// </summary>
        public string ArufizetesText
        {
            get
            {
                if (string.IsNullOrEmpty(feladoJegyzek.Szamlaszam))
                {
                    return string.Empty;
                }
                return string.Format("{0} ({2})", Lokalizacio.Instance.GetUIString("UV_FIZ_MOD_BANKI"), string.Empty, feladoJegyzek.Szamlaszam);
            }
        }

        /// <summary>
        /// Read straight from feladoJegyzek; UpdateDarabszamok recounts and raises the notification
        /// for this property and InverzKuldemenyekSzama.
        /// </summary>
        public int KuldemenyekSzama
        {
            get
            {
                return feladoJegyzek.KuldemenyekSzama;
            }
        }

        public int InverzKuldemenyekSzama
        {
            get
            {
                return feladoJegyzek.InverzKuldemenyekSzama;
            }
        }

        public int FelhasznalhatoRagszam
        {
            get
            {
                return felhasznalhatoRagszam;
            }
            set
            {
                if (felhasznalhatoRagszam != value)
                {
                    felhasznalhatoRagszam = value;
                    OnPropertyChanged("FelhasznalhatoRagszam");
                }
            }
        }

        public int FelhasznalhatoRagszamok
        {
            get
            {
                return felhasznalhatoRagszamok;
            }
            set
            {
                if (felhasznalhatoRagszamok != value)
                {
                    felhasznalhatoRagszamok = value;
                    OnPropertyChanged("FelhasznalhatoRagszamok");
                }
            }
        }

        public string FelvevoHely
        {
            get
            {
                return string.Format("{0} - {1}", feladoJegyzek.FelvevoHelyIrsz, feladoJegyzek.FelvevoHelyMegnevezes);
            }
        }

        /// <summary>
        /// After LoadKuldemenyek this holds the same collection object as
        /// feladoJegyzek.Kuldemenyek. It is null before the first load and after FeladoJegyzek is
        /// replaced.
        /// </summary>
        private ObservableCollection<NemzetkoziKuldemeny> kuldemenyek { get; set; }

        public ObservableCollection<NemzetkoziKuldemeny> Kuldemenyek
        {
            get
            {
                return kuldemenyek;
            }
        }

        public NemzetkoziKuldemeny KivalasztottKuldemeny
        {
            get
            {
                return _kivalasztottKuldemeny;
            }
            set
            {
                if (_kivalasztottKuldemeny != value)
                {
                    _kivalasztottKuldemeny = value;
                    OnPropertyChanged("KivalasztottKuldemeny");
                }
            }
        }

        /// <summary>
        /// Fed by the view through KuldemenySelectionChanged; TorlesCommand reads it instead of
        /// calling GetSelectedItems.
        /// </summary>
        public int KivalasztottKuldemenyekSzama
        {
            get
            {
                return _kivalasztottKuldemenyekSzama;
            }
            set
            {
                if (_kivalasztottKuldemenyekSzama != value)
                {
                    _kivalasztottKuldemenyekSzama = value;
                    OnPropertyChanged("KivalasztottKuldemenyekSzama");
                }
            }
        }

        public bool IsReadOnly
        {
            get
            {
                return isReadOnly;
            }
            set
            {
                if (isReadOnly != value)
                {
                    isReadOnly = value;
                    OnPropertyChanged("IsReadOnly");
                }
            }
        }

        public bool VanFeladoJegyzek
        {
            get
            {
                return vanFeladoJegyzek;
            }
            set
            {
                if (vanFeladoJegyzek != value)
                {
                    vanFeladoJegyzek = value;
                    OnPropertyChanged("VanFeladoJegyzek");
                }
            }
        }

        #endregion Properties

        #region Konstruktor

        /// <summary>
        /// Parameterless form, which looks up the open feladoJegyzek with pIsLehivasos false.
        /// </summary>
        public NemzetkoziKuldemenyListaViewModel()
            : this(null)
        {
        }

        /// <summary>
        /// A null jegyzek is replaced by GetNyitottFeladojegyzek(pIsLehivasos). LoadKuldemenyek
        /// runs before any view has subscribed, so GetSelectedItems returns an empty list and, when
        /// items exist, the last one becomes KivalasztottKuldemeny. If no feladoJegyzek is found,
        /// LoadKuldemenyek shows the JEGYZEK_VALTOZOTT alert and returns false. _jegyzekZarasLock
        /// is created last, so it is null during that first load.
        /// </summary>
        public NemzetkoziKuldemenyListaViewModel(NemzetkoziFeladojegyzek jegyzek, bool pIsLehivasos = false)
            : base(false)
        {
            if (jegyzek == null)
            {
                jegyzek = NemzetkoziFeladojegyzekManager.Instance.GetNyitottFeladojegyzek(pIsLehivasos);
            }

            feladoJegyzek = jegyzek;
            vanFeladoJegyzek = jegyzek != null;
            isReadOnly = jegyzek != null ? jegyzek.IsLezart : false;
            LoadKuldemenyek();
            _jegyzekZarasLock = LockManager.createjegyzekZarasLock(pIsLehivasos);
        }

        #endregion Konstruktor

        #region Metódusok

        /// <summary>
        /// Asks the view synchronously for its selection by raising SelectedItemsRequested. The
        /// result is never null, and it is empty when nobody has subscribed.
        /// </summary>
        private IList<NemzetkoziKuldemeny> GetSelectedItems()
        {
            var e = new SelectedItemsRequestedEventArgs();
            OnSelectedItemsRequested(e);

            return e.SelectedItems;
        }

        /// <summary>
        /// Refreshes the items. The stored record is checked only when another user of the same
        /// company is logged in and the items were loaded before or Allapot is not Lezart. A
        /// missing record or a changed Allapot calls JegyzekValtozott and returns false. Otherwise
        /// the fresh items are compared with the held ones, and feladoJegyzek is Reset on any
        /// difference. Then it is reloaded, published and recounted, the selection is restored, and
        /// numbers are re-checked silently.
        /// </summary>
        public bool LoadKuldemenyek(bool pRagszamCheckIsSilent = true)
        {
            Logolas.Instance.Debug("Küldeménylista - A küldemények betöltése elkezdődött");
            // With no list the header falls back to international recording, and the null check
            // below returns false.
            if (FeladoJegyzek != null && FeladoJegyzek.IsLezart)
            {
                App.Current.ActiveTileHeader = Lokalizacio.Instance.GetUIString("KERESES");
            }
            else if (FeladoJegyzek != null && FeladoJegyzek.IsLehivasos)
            {
                App.Current.ActiveTileHeader = Lokalizacio.Instance.GetUIString("LEHIVAS");
            }
            else
            {
                App.Current.ActiveTileHeader = Lokalizacio.Instance.GetUIString("NEMZETKOZI_ROGZITES");
            }

            if (feladoJegyzek != null)
            {
                // The snapshot taken in ModositasExecute wins over the view's current selection.
                var selectedItems = _selectedItems ?? GetSelectedItems();

                ObservableCollection<NemzetkoziKuldemeny> loadRes = null;
                // A feladoJegyzek that is already Lezart and has never been loaded skips the
                // database comparison.
                if (kuldemenyek != null || feladoJegyzek.Allapot != FeladojegyzekAllapot.Lezart)
                {
                    using (UnitOfWorkLocalDb uow = new UnitOfWorkLocalDb())
                    {
                        if (SessionManager.Instance.VanMasEbbeACegbeBejelentkezettFelhasznalo())
                        {
                            NemzetkoziFeladojegyzekEntity entity = uow.NemzetkoziJegyzekRepo.Get(feladoJegyzek.Id);
                            // Compares the stored Allapot with the Allapot of the entity held in
                            // memory; a deleted record or a state change made by another user
                            // abandons the load.
                            if (entity == null || (entity != null && feladoJegyzek.Entity.Allapot != entity.Allapot))
                            {
                                JegyzekValtozott();
                                return false;
                            }
                            // A separate NemzetkoziFeladojegyzek built from the same Id supplies
                            // the stored items for the comparison below.
                            loadRes = new NemzetkoziFeladojegyzek(feladoJegyzek.Entity.Id).Kuldemenyek;
                        }
                    }
                }

                if (loadRes != null && kuldemenyek != null)
                {
                    // A difference in count is enough. With equal counts, both lists are sorted by
                    // Id and compared pairwise with MyEquals. Example: held Ids 3 and 4 against
                    // stored 3, 4 and 9 differ in count. Held 3 and 4 against stored 3 and 4,
                    // where the stored item 4 is not MyEquals, differ at index 1.
                    bool changed = kuldemenyek.Count != loadRes.Count;
                    if (!changed)
                    {
                        var emlistlist = kuldemenyek.OrderBy(k => k.Id).ToList();
                        var loadlist = loadRes.OrderBy(k => k.Id).ToList();
                        for (int i = 0; i < kuldemenyek.Count; i++)
                        {
                            if (!loadlist[i].MyEquals(emlistlist[i]))
                            {
                                changed = true;
                                break;
                            }
                        }
                    }
                    if (changed)
                    {
                        feladoJegyzek.Reset();
                    }
                }

                // Runs on every path that gets this far, so Kuldemenyek afterwards points at the
                // collection feladoJegyzek holds after its load.
                feladoJegyzek.LoadKuldemenyek();
                kuldemenyek = feladoJegyzek.Kuldemenyek;
                OnPropertyChanged("Kuldemenyek");
                UpdateDarabszamok();

                // With nothing selected and items present, the last item is chosen. Otherwise the
                // view is asked to reselect the remembered items in Egyedi mode, which also covers
                // an empty feladoJegyzek.
                if (kuldemenyek.Count > 0 && selectedItems.Count == 0)
                {
                    KivalasztottKuldemeny = kuldemenyek.Last();
                    OnPropertyChanged("KivalasztottKuldemeny");
                }
                else
                {
                    OnSelectionChangeRequested(CsoportosKijelolesMode.Egyedi, 0, 0, selectedItems);
                }
            }
            else
            {
                JegyzekValtozott();
                return false;
            }
            Logolas.Instance.Debug("Küldeménylista - Küldemények betöltve.");
            // A silent re-check, so _vanElerhetoRagszam is current after every successful load.
            SetVanElerhetoRagszam(true);

            return true;
        }
        /// <summary>
        /// Clears the feladoJegyzek field without going through the FeladoJegyzek setter, so no
        /// notification fires and kuldemenyek stays as it was. It then shows the JEGYZEK_VALTOZOTT
        /// alert and maximizes the Fokepernyo tile; its callers return false afterwards.
        /// </summary>
        private void JegyzekValtozott()
        {
            feladoJegyzek = null;
            DialogParameters dp2= new DialogParameters();
            dp2.Header = Lokalizacio.Instance.GetUIString("HIBA");
            dp2.Content = Lokalizacio.Instance.GetUIString("JEGYZEK_VALTOZOTT");
            MainWindow.Alert(dp2);
            App.Current.MaximizeTile(App.TileTipusok.Fokepernyo);
        }

        /// <summary>
        /// Called by the view with the selected row count: 0 or 1 shows the group-select button, 2
        /// or more shows the release-selection one. Example: 3 selected sets
        /// CsoportosKijelolesVisible false and KijelolesFeloldasaVisible true.
        /// </summary>
        public void KuldemenySelectionChanged(int pKuldemenyekDarabszama)
        {
            KivalasztottKuldemenyekSzama = pKuldemenyekDarabszama;
            CsoportosKijelolesVisible = pKuldemenyekDarabszama <= 1;
            KijelolesFeloldasaVisible = !csoportosKijelolesVisible;
        }


        /// <summary>
        /// Prints a single item automatically only when bAutomatikusNyomtatas is on, the item's
        /// CimiratStatusz is NincsNyomtatva and its EmailStatusz is not Elkuldve. This path runs
        /// without a print lock.
        /// </summary>
        public void KuldemenyAutomatikusNyomtatasa(NemzetkoziKuldemeny kuldemeny)
        {
            if (mCimiratNyomtatasBeallitas.bAutomatikusNyomtatas)
            {
                if (kuldemeny.CimiratStatusz == NemzetkoziKuldemeny.CimiratNyomtatasiStatus.NincsNyomtatva && kuldemeny.EmailStatusz != NemzetkoziKuldemeny.CimiratEmailStatus.Elkuldve)
                {
                    List<NemzetkoziKuldemeny> pKuldemenyek =
                        new List<NemzetkoziKuldemeny>();
                    pKuldemenyek.Add(kuldemeny);

                    this.CimiratNyomtatas(pKuldemenyek, false);
                }
            }
        }

        /// <summary>
        /// With bAutomatikusNyomtatasBCR on, prints the selected items whose CimiratStatusz is
        /// NincsNyomtatva, using the default print lock; nothing happens when none qualify.
        /// </summary>
        public void VonalkodOlvasoAutomatikusNyomtatasa()
        {
            if (mCimiratNyomtatasBeallitas.bAutomatikusNyomtatasBCR)
            {
                var nem_nyomtatott_kuldemenyek = GetSelectedItems().Where(x => x.CimiratStatusz == NemzetkoziKuldemeny.CimiratNyomtatasiStatus.NincsNyomtatva).ToList();
                if (nem_nyomtatott_kuldemenyek != null && nem_nyomtatott_kuldemenyek.Count > 0)
                {
                    CimiratNyomtatas(nem_nyomtatott_kuldemenyek);
                }
            }
        }
        /// <summary>
        /// Requires feladoJegyzek. It recomputes its counters, raises notifications for both count
        /// properties and rereads FelhasznalhatoRagszam from the local database.
        /// </summary>
        private void UpdateDarabszamok()
        {
            feladoJegyzek.UpdateKuldemenyDarabSzamok();
            OnPropertyChanged("KuldemenyekSzama");
            OnPropertyChanged("InverzKuldemenyekSzama");
            FelhasznalhatoRagszam = GetFelhasznalhatoragszam();
        }
        /// <summary>
        /// Opens its own unit of work for each call and disposes it after the query.
        /// </summary>
        private int GetFelhasznalhatoragszam()
        {
            using (UnitOfWorkLocalDb db = new UnitOfWorkLocalDb())
            {
                return db.Ragszamok.GetFelhasznalhatoRagszamok(2);
            }
        }

        /// <summary>
        /// Asks RagszamEllenorzes for quantity 1, in the position where VanElegRegszam passes its
        /// count; IsSilent is forwarded unchanged.
        /// </summary>
        private void SetVanElerhetoRagszam(bool IsSilent)
        {
            _vanElerhetoRagszam = App.Current.RagszamEllenorzes(false, IsSilent, 1, 2);
        }

        /// <summary>
        /// Same check as SetVanElerhetoRagszam, but for pMennyiseg items; the result is returned
        /// rather than stored.
        /// </summary>
        private bool VanElegRegszam(bool pIsSilent, int pMennyiseg)
        {
            return App.Current.RagszamEllenorzes(false, pIsSilent, pMennyiseg, 2);
        }
        #region JegyzekLezaras

        /// <summary>
        /// Backing fields of the lazily created settings properties; each is null until first use.
        /// </summary>
        private Cimiratkitolto.Logic.BeallitasokManager _mBeallitasokManager;

        private CimiratNyomtatasBeallitas _mNyomtatasiBeallitasok;

        private Alapbeallitasok _mAlapbeallitasok;

        private CimiratNyomtatasBeallitas _mCimiratNyomtatasBeallitas;

        #region Drukk
        /// <summary>
        /// Builds the export table from the whole kuldemenyek list, not the selection. It has one
        /// column per OszlopAzon and one row per item numbered from 1, followed by one row per
        /// Vamadat and per Dokumentum carrying that item's number. Example: a first item with two
        /// Vamadat entries and one Dokumentum yields four rows numbered 1, and the next item starts
        /// at 2.
        /// </summary>
        System.Data.DataTable KuldemenyAdatok(ObservableCollection<OszlopHelper> OszlopLista)
        {
            System.Data.DataTable table = new System.Data.DataTable("export");

            foreach (var it in OszlopLista)
            {
                table.Columns.Add(it.OszlopAzon);
            }

            DataRow drow;
            int i = 0;
            foreach (var k in kuldemenyek)
            {
                drow = table.NewRow();
                ++i;
                k.FillExportDataRow(ref drow,i);
                table.Rows.Add(drow);

                if (k.NemzetkoziKuldemenyVamadatok != null)
                {
                    foreach (var vd in k.NemzetkoziKuldemenyVamadatok)
                    {
                        drow = table.NewRow();
                        k.FillVamadatokExportDataRow(ref drow, i, vd);
                        table.Rows.Add(drow);
                    }
                }

                if (k.NemzetkoziKuldemenyDokumentumok != null)
                {
                    foreach (var dok in k.NemzetkoziKuldemenyDokumentumok)
                    {
                        drow = table.NewRow();
                        k.FillDokumentumExportDataRow(ref drow, i, dok);
                        table.Rows.Add(drow);
                    }
                }
            }
            return table;
        }


        /// <summary>
        /// Writes the export file in the requested format and returns the writer's exception, or
        /// null. The saved column order from ImpSzerkezet is used only when its count matches the
        /// default column list. A saved order of 30 columns against 31 defaults therefore falls
        /// back entirely. An UNKNOW type matches no case and writes nothing; Felszabadit runs after
        /// the switch.
        /// </summary>
        private Exception KuldemenyekMentese(GlobalStatic.KivalaszthatoTipus AllomanyTipus, string FileNev)
        {
            Exception Res = null;

            IList<OszlopHelper> mLapertekJellemzoLista = GlobalStatic.GetNemzetkoziKuldemenyOszlopok();
            ObservableCollection<OszlopHelper> oszlopLista = new ObservableCollection<OszlopHelper>(mLapertekJellemzoLista);
            oszlopLista = ImpSzerkezet.GetExpOszlopSorrendMent(ImpSzerkezet.ImportTipus.NemzetkoziKuldemeny);

            if (oszlopLista.Count != mLapertekJellemzoLista.Count)
            {
                oszlopLista = new ObservableCollection<OszlopHelper>();
                foreach (var it in mLapertekJellemzoLista)
                {
                    oszlopLista.Add(it);
                }
            }

            KuldemenyExp expKuldemeny = new KuldemenyExp(Lokalizacio.Instance.GetUIString("DOCWRITE_ERROR"), Lokalizacio.Instance.GetUIString("ERROR"));
            switch (AllomanyTipus)
            {
                case GlobalStatic.KivalaszthatoTipus.XML:
                    {
                        Res = expKuldemeny.MentesXML(KuldemenyAdatok(oszlopLista), FileNev, oszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus));
                    }
                    break;
                case GlobalStatic.KivalaszthatoTipus.CSV:
                    {
                        Res = expKuldemeny.MentesCSV(KuldemenyAdatok(oszlopLista), FileNev, oszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus));
                    }
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLS:
                    {
                        Res = expKuldemeny.MentesXLS(KuldemenyAdatok(oszlopLista), FileNev, oszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus));
                    }
                    break;
                case GlobalStatic.KivalaszthatoTipus.XLSX:
                    {
                        Res = expKuldemeny.MentesXLSX(KuldemenyAdatok(oszlopLista), FileNev, oszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopTipus));
                    }
                    break;
            }

            expKuldemeny.Felszabadit();
            return Res;
        }
        #endregion

        /// <summary>
        /// Lezar flow, skipped entirely when isReadOnly is set: optional reload, an IsLezarhato
        /// check with an error window when false, _jegyzekZarasLock, and a confirmation. Then come
        /// the information e-mail, Lezar, releasing the lock, the label e-mails, list printing, the
        /// EfjGenerator and the optional automatic export. The catch releases the lock if it is
        /// still held, shows JegyzekZarasException messages as localised text and rethrows anything
        /// else.
        /// </summary>
        private void JegyzekLezarasExecute()
        {
            if (!isReadOnly)
            {
                try
                {


                    if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
                    {
                        if (!LoadKuldemenyek())
                        {
                            return;
                        }
                    }
                    if (feladoJegyzek.IsLezarhato())
                    {
                        if (!App.Current.TryAquireLock(_jegyzekZarasLock))
                        {
                            return;
                        }
                        bool canel = false;
                        DialogParameters dp = new DialogParameters();
                        dp.Header = Lokalizacio.Instance.GetUIString("KERDES");
                        dp.Content = Lokalizacio.Instance.GetUIString("JEGYZEK_LEZARAS_MEGEROSITES");
                        dp.OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN");
                        dp.Closed=(s, args) =>
                                {
                                    // canel is true on a negative answer and when the dialog
                                    // closes without a result; it is read right after Confirm
                                    // returns.
                                    canel = args.DialogResult.HasValue ? !args.DialogResult.Value : true;
                                };

                        MainWindow.Confirm(dp);
                        if (canel)
                        {
                            _jegyzekZarasLock.release();
                        }
                        else
                        {
                            BeallitasokManager beallitasokMgr = new BeallitasokManager();
                            // Runs before Lezar, over the current Kuldemenyek.
                            TajekoztatoEmailKuldes(beallitasokMgr);
                            feladoJegyzek.Lezar();
                            _jegyzekZarasLock.release();
                            NemzetkoziCimiratManager mgr = new NemzetkoziCimiratManager(new QrKodManager(App.Current.QrCodeGenerateFunc));
                            mgr.Kuldemenyek = Kuldemenyek;
                            mgr.EmailKuldes(feladoJegyzek.Kuldemenyek);

                            // Printing is offered only when at least one item is not inverz, which
                            // matches JegyzekNyomtatasa printing only non-inverz items. With an
                            // automatic copy count of 0 the user is asked; any other count prints
                            // at once.
                            if (Kuldemenyek.Any(k => !k.IsInverz))
                            {
                                if (App.Current.AutomatikusNyomtatasJegyzekPeldany() == 0)
                                {
                                    DialogParameters nyomtatasDp = new DialogParameters();
                                    nyomtatasDp.Header = Lokalizacio.Instance.GetUIString("KERDES");
                                    nyomtatasDp.Content = Lokalizacio.Instance.GetUIString("JEGYZEK_NYOMTATAS_KERDES");
                                    nyomtatasDp.OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN");
                                    nyomtatasDp.CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM");
                                    nyomtatasDp.Closed = (s, args) =>
                                    {
                                        if (args.DialogResult.HasValue && args.DialogResult.Value)
                                        {
                                            JegyzekNyomtatasa();
                                        }
                                    };

                                    MainWindow.Confirm(nyomtatasDp);
                                }
                                else
                                {
                                    JegyzekNyomtatasa();
                                }
                            }

                            // WizardRequested is forwarded as EfjVarazsloRequested. Both Completed
                            // and Canceled raise JegyzekZarasCompletedRequested, so subscribers
                            // get one completion signal either way.
                            EfjGenerator gen = new NemzetkoziGenerator(feladoJegyzek);
                            gen.WizardRequested += efjGenerator_WizardRequested;
                            gen.Completed += efjGenerator_Completed;
                            gen.Canceled += efjGenerator_Completed;
                            gen.Start();

                            // The file type follows the extension of AutoJegyzekExportMappa,
                            // compared case-insensitively. Every "[auto]" is replaced by
                            // Megallapodas.Azonosito, an underscore and a yyyyMMdd_HHmmss stamp.
                            // Example: exp\[auto].XLSX with Azonosito M1 becomes exp\M1_ plus the
                            // stamp plus .XLSX, of type XLSX. An unknown extension yields UNKNOW,
                            // and nothing is written.
                            if (mAlapbeallitasok.AutoJegyzekExport && !string.IsNullOrEmpty(mAlapbeallitasok.AutoJegyzekExportMappa))
                            {
                                GlobalStatic.KivalaszthatoTipus type = GlobalStatic.KivalaszthatoTipus.XLS;
                                if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".xls", true, System.Globalization.CultureInfo.InvariantCulture))
                                {
                                    type = GlobalStatic.KivalaszthatoTipus.XLS;
                                }
                                else if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".xlsx", true, System.Globalization.CultureInfo.InvariantCulture))
                                {
                                    type = GlobalStatic.KivalaszthatoTipus.XLSX;
                                }
                                else if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".xml", true, System.Globalization.CultureInfo.InvariantCulture))
                                {
                                    type = GlobalStatic.KivalaszthatoTipus.XML;
                                }
                                else if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".csv", true, System.Globalization.CultureInfo.InvariantCulture))
                                {
                                    type = GlobalStatic.KivalaszthatoTipus.CSV;
                                }
                                else
                                {
                                    type = GlobalStatic.KivalaszthatoTipus.UNKNOW;
                                }

                                string fn = mAlapbeallitasok.AutoJegyzekExportMappa;
                                string desc = feladoJegyzek.Megallapodas.Azonosito + "_" + DateTime.Now.ToString("yyyyMMdd_HHmmss");
                                fn = fn.Replace("[auto]", desc);
                                KuldemenyekMentese(type, fn);
                            }
                        }
                    }
                    else
                    {
                        ShowErrorWindow(Lokalizacio.Instance.GetUIString("NINCS_KINYOMTATVA_AZ_OSSZES_CIMIRAT"));
                    }
                }
                catch (Exception ex)
                {
                    // Releases the lock only if an exception left it held, since the success path
                    // releases it right after Lezar.
                    if (_jegyzekZarasLock.isLocked())
                    {
                        _jegyzekZarasLock.release();
                    }
                    if (ex is NemzetkoziFeladojegyzek.JegyzekZarasException)
                    {
                        ShowErrorWindow(Lokalizacio.Instance.GetUIString(ex.Message));
                    }
                    else
                    {
                        throw ex;
                    }
                }
            }
        }

        /// <summary>
        /// PDF variant of JegyzekLezarasExecute with the same lock, confirmation, e-mail,
        /// EfjGenerator and export steps. Instead of printing, it asks for a folder, remembers a
        /// new choice in LEZARAS_PDF_MENTESIUTVONAL and writes the list there as a PDF.
        /// </summary>
        private void JegyzekLezarasPDFExecute()
        {
            if (!isReadOnly)
            {
                try
                {

                    if (mAlapbeallitasok.TobbFelhasznalosUzemmod)
                    {
                        if (!LoadKuldemenyek())
                        {
                            return;
                        }
                    }
                    if (feladoJegyzek.IsLezarhato())
                    {
                        if (!App.Current.TryAquireLock(_jegyzekZarasLock))
                        {
                            return;
                        }
                        bool canel = false;
                        DialogParameters dp = new DialogParameters();
                        dp.Header = Lokalizacio.Instance.GetUIString("KERDES");
                        dp.Content = Lokalizacio.Instance.GetUIString("JEGYZEK_LEZARAS_MEGEROSITES");
                        dp.OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN");
                        dp.Closed =(s, args) =>
                                {
                                    canel = args.DialogResult.HasValue ? !args.DialogResult.Value : true;
                                };

                        MainWindow.Confirm(dp);
                        if (canel)
                        {
                            _jegyzekZarasLock.release();
                        }
                        else
                        {
                            BeallitasokManager beallitasokMgr = new BeallitasokManager();
                            TajekoztatoEmailKuldes(beallitasokMgr);
                            feladoJegyzek.Lezar();
                            _jegyzekZarasLock.release();
                            NemzetkoziCimiratManager mgr = new NemzetkoziCimiratManager(new QrKodManager(App.Current.QrCodeGenerateFunc));
                            mgr.Kuldemenyek = Kuldemenyek;
                            mgr.EmailKuldes(feladoJegyzek.Kuldemenyek);

                            // selectedPath stays empty unless the folder dialog has reported OK by
                            // the time ShowFolderDialog returns.
                            string selectedPath = string.Empty;
                            string dir;
                            using (var uow = new UnitOfWorkLocalDb())
                            {
                                IBeallitasokRepository reps = uow.Beallitasok;
                                dir = reps.GetErtek<string>("LEZARAS_PDF_MENTESIUTVONAL", string.Empty);
                                FolderBrowserDialog fbd = new FolderBrowserDialog();
                                fbd.Description = Lokalizacio.Instance.GetUIString("CEL_MAPPA");
                                fbd.SelectedPath = dir;
                                App.Current.SharedDialogService.ShowFolderDialog(fbd, (dlg, res) =>
                                {
                                    if (res == System.Windows.Forms.DialogResult.OK)
                                    {
                                        selectedPath = dlg.SelectedPath;
                                    }

                                });
                                // The chosen folder is remembered for next time. A cancelled
                                // dialog stores nothing.
                                if (!string.IsNullOrEmpty(selectedPath) && !dir.Equals(selectedPath))
                                {
                                    reps.InsertOrUpdate("LEZARAS_PDF_MENTESIUTVONAL", selectedPath);
                                    uow.Commit();
                                }
                            }

                            DateTime cimDateTime = DateTime.Now;
                            if (Kuldemenyek.Any(k => !k.IsInverz))
                            {
                                // With a chosen folder, the file goes into a yyyyMMdd_HHmmss
                                // subfolder of that folder, named Nemzetközi_Jegyzék_ plus the
                                // feladoJegyzek Id with a .pdf extension. With no folder, null
                                // makes JegyzekNyomtatasa use its default path.
                                JegyzekNyomtatasa(true, string.IsNullOrEmpty(selectedPath) ? null : string.Format("{0}\\{1}\\Nemzetközi_Jegyzék_{2}.pdf", selectedPath, cimDateTime.ToString("yyyyMMdd_HHmmss"), feladoJegyzek.Id));
                            }

                            EfjGenerator gen = new NemzetkoziGenerator(feladoJegyzek);
                            gen.WizardRequested += efjGenerator_WizardRequested;
                            gen.Completed += efjGenerator_Completed;
                            gen.Canceled += efjGenerator_Completed;
                            gen.Start();

                            if (mAlapbeallitasok.AutoJegyzekExport && !string.IsNullOrEmpty(mAlapbeallitasok.AutoJegyzekExportMappa))
                            {
                                GlobalStatic.KivalaszthatoTipus type = GlobalStatic.KivalaszthatoTipus.XLS;
                                if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".xls", true, System.Globalization.CultureInfo.InvariantCulture))
                                {
                                    type = GlobalStatic.KivalaszthatoTipus.XLS;
                                }
                                else if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".xlsx", true, System.Globalization.CultureInfo.InvariantCulture))
                                {
                                    type = GlobalStatic.KivalaszthatoTipus.XLSX;
                                }
                                else if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".xml", true, System.Globalization.CultureInfo.InvariantCulture))
                                {
                                    type = GlobalStatic.KivalaszthatoTipus.XML;
                                }
                                else if (mAlapbeallitasok.AutoJegyzekExportMappa.EndsWith(".csv", true, System.Globalization.CultureInfo.InvariantCulture))
                                {
                                    type = GlobalStatic.KivalaszthatoTipus.CSV;
                                }
                                else
                                {
                                    type = GlobalStatic.KivalaszthatoTipus.UNKNOW;
                                }

                                string fn = mAlapbeallitasok.AutoJegyzekExportMappa;
                                string desc = feladoJegyzek.Megallapodas.Azonosito + "_" + DateTime.Now.ToString("yyyyMMdd_HHmmss");
                                fn = fn.Replace("[auto]", desc);
                                KuldemenyekMentese(type, fn);
                            }
                        }
                    }
                    else
                    {
                        ShowErrorWindow(Lokalizacio.Instance.GetUIString("NINCS_KINYOMTATVA_AZ_OSSZES_CIMIRAT"));
                    }
                }
                catch (Exception ex)
                {
                    if (_jegyzekZarasLock.isLocked())
                    {
                        _jegyzekZarasLock.release();
                    }
                    if (ex is NemzetkoziFeladojegyzek.JegyzekZarasException)
                    {
                        ShowErrorWindow(Lokalizacio.Instance.GetUIString(ex.Message));
                    }
                    else
                    {
                        throw ex;
                    }
                }
            }
        }

        /// <summary>
        /// Looks message up through GetUIString again and shows the result under the HIBA header.
        /// </summary>
        private void ShowErrorWindow(string message)
        {
            DialogParameters dp= new DialogParameters();
            dp.Header = Lokalizacio.Instance.GetUIString("HIBA");
            dp.Content = Lokalizacio.Instance.GetUIString(message);
            MainWindow.Alert(dp);
        }

        /// <summary>
        /// Sends the information e-mail for all current Kuldemenyek, only when the setting from
        /// GetTajekoztatoEmailBeallitas is Aktiv.
        /// </summary>
        private void TajekoztatoEmailKuldes(BeallitasokManager beallitasokMgr)
        {
            if (beallitasokMgr.GetTajekoztatoEmailBeallitas().Aktiv)
            {
                new NemzetkoziTajekoztatoEmail(Kuldemenyek.ToList(), App.Current.EmailManager).EmailKuldes();
            }
        }

        /// <summary>
        /// Handles both Completed and Canceled of the EfjGenerator.
        /// </summary>
        private void efjGenerator_Completed(object sender, EventArgs e)
        {
            OnJegyzekZarasCompletedRequested();
        }

        /// <summary>
        /// Forwards the generator, cast to NemzetkoziGenerator, to EfjVarazsloRequested
        /// subscribers; a generator of another type arrives as null.
        /// </summary>
        private void efjGenerator_WizardRequested(object sender, WizardRequestedEventArgs e)
        {
            OnEfjVarazsloRequested(e.Generator as NemzetkoziGenerator);
        }

        public event EventHandler<WizardRequestedEventArgs> EfjVarazsloRequested;
        private void OnEfjVarazsloRequested(NemzetkoziGenerator gen)
        {
            if (EfjVarazsloRequested != null)
                EfjVarazsloRequested(this, new WizardRequestedEventArgs(gen));
        }

        private bool JegyzekLezarasCanExecute()
        {
            return true;
        }

        public event EventHandler JegyzekZarasCompletedRequested;

        private void OnJegyzekZarasCompletedRequested()
        {
            if (JegyzekZarasCompletedRequested != null)
                JegyzekZarasCompletedRequested(this, EventArgs.Empty);
        }

        /// <summary>
        /// Built without a CanExecute delegate.
        /// </summary>
        public RelayCommand RefreshCommand
        {
            get
            {
                if (refreshCommand == null)
                {
                    refreshCommand = new RelayCommand(Refresh);
                }

                return refreshCommand;
            }
        }

        public bool RefreshEnabled
        {
            get
            {
                return refreshEnabled;
            }
            set
            {
                refreshEnabled = value;
                OnPropertyChanged("RefreshEnabled");
            }
        }

        /// <summary>
        /// Reloads through LoadKuldemenyek and ignores its result; a changed feladoJegyzek is
        /// reported by LoadKuldemenyek itself.
        /// </summary>
        private void Refresh()
        {
            LoadKuldemenyek();
        }

        #endregion

        #endregion Metódusok
    }
}
