/*
 * Switches the tile between a screen for opening a Feladojegyzek and the küldemény list for the
 * currently open one, and from that list opens sub-views: the küldemény wizard, the szállítás
 * rendelés wizard, the export/import view and the EFJ generator. Each sub-view is created with
 * handlers attached, set as CurrentView, and on its cancel or finish event usually has those
 * handlers detached before the tile returns to the list or the main screen. BeforeShow picks the
 * starting view, loading the open jegyzek on a background task and building the list on the UI
 * thread. Two ILock instances chosen by the lehívásos flag must be acquired before the import view
 * or the küldemény wizard opens and are released on their return paths. The sub-views share the
 * nyitottJegyzek field.
 */
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using System;
using System.Linq;
using System.Windows;
using Cimiratkitolto.DataRepository;

using Cimiratkitolto.Logic;

using Cimiratkitolto.Gui.ViewModel.JegyzekNyitas;
using Cimiratkitolto.Gui.Wizard.KuldemenyWizard;
using System.Threading.Tasks;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.Docking;
using Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard;
using Cimiratkitolto.Gui.Wizard.WizardControl;
using Cimiratkitolto.Logic.Efj;

namespace Cimiratkitolto.Gui.ViewModel.Rogzites
{
    internal class RogzitesTileViewModel : MenuViewModelBase
    { 
        /// <summary>
        /// Chosen once in the constructor; it selects the target tile name, the lock pair from
        /// LockManager and the App-level jegyzek nyitás lock that gets released, and it is passed
        /// on to the opening and list view models.
        /// </summary>
        private readonly bool _isLehivasos;
        /// <summary>
        /// Acquired through App.Current.TryAquireLock when the export/import view opens, and
        /// released only in _kuldExpImpView_Visszalepes.
        /// </summary>
        private readonly ILock _kuldemenyImportLock;
        /// <summary>
        /// Held while a küldemény wizard is open; InitKuldemenyVarazslo acquires it, and the
        /// wizard's finish, cancel and error paths release it.
        /// </summary>
        private readonly ILock _rogzitesLock; 
        public RogzitesTileViewModel(bool pIsLehivasos)
        {
            _isLehivasos = pIsLehivasos;
            _kuldemenyImportLock = LockManager.createKuldemenyImportLock(pIsLehivasos);
            _rogzitesLock = LockManager.createRogzitesLock(pIsLehivasos);
        }


        public override string TargetTileName => _isLehivasos ? "tileLehivas" : "tileRogzites";


        protected override void BeforeShow()
        {
            // The first branch starts the tile from scratch: there is no view yet, or the list is
            // showing and is rebuilt from a freshly looked-up open jegyzek.
            if (this.CurrentView == null || this.CurrentView is KuldemenyListaViewModel)
            {
                // A load is already running, so this call returns at once and base.BeforeShow is
                // not called for it.
                if (this.JegyzekLoadTask != null)
                {
                    return;
                }

                FeladojegyzekManager.Instance.ReloadUow();
                nyitottJegyzek = FeladojegyzekManager.Instance.GetNyitottFeladojegyzek(_isLehivasos);
                if (nyitottJegyzek != null)
                {
                    // IsBusy is cleared in the continuation whether or not the load failed.
                    App.Current.IsBusy = true;
                    nyitottJegyzek.Megallapodas.IsKulfoldiAdoalany = App.Current.AktualisFelhasznalo.KulfoldiAdoAlany;
                    // LoadDalvorixJegyzek runs on a pool thread, and the continuation runs on the
                    // UI thread's synchronization context, where the list view is built and
                    // CurrentView is set; this requires BeforeShow to be called from the UI
                    // thread.
                    this.JegyzekLoadTask = Task.Factory.StartNew(() =>
                    {
                        nyitottJegyzek.LoadDalvorixJegyzek();
                    })
                    .ContinueWith((res) =>
                    {
                        // On failure the error is logged and shown and CurrentView is left as it
                        // was. JegyzekLoadTask is reset in both cases, so a later BeforeShow can
                        // start a new load.
                        if (res.IsFaulted)
                        {
                            Logolas.Instance.Error(res.Exception);
                            MainWindow.Alert(res.Exception.GetBaseException().Message);
                        }
                        else
                        {
                            InitKuldListaView();
                            CurrentView = _kuldListaView;
                        }
                        JegyzekLoadTask = null;
                        App.Current.IsBusy = false;
                    }, TaskScheduler.FromCurrentSynchronizationContext());
                }
                else
                {
                    // With no open jegyzek the opening view is shown; when it finishes,
                    // FeladojegyzekWizardVM_FinishEvent builds the following view.
                    _feladoJegyzView = new ucJegyzekNyitasViewModel(_isLehivasos);
                    _feladoJegyzView.JegyzekNyitasFinish += new ucJegyzekNyitasViewModel.FeladoJegyzekNyitasFinishEventHandler(FeladojegyzekWizardVM_FinishEvent);
                    CurrentView = _feladoJegyzView;
                }
                // This applies only to the lehívásos tile and whenever _feladoJegyzView is
                // non-null. If CheckMegallapodas returns false, the opening view is dropped and
                // the tile shows nothing.
                if(TargetTileName == "tileLehivas" && _feladoJegyzView != null && !_feladoJegyzView.CheckMegallapodas())
                {
                    _feladoJegyzView = null;
                    CurrentView = null;
                }
            }
            else if (!(this.CurrentView is ucJegyzekNyitasViewModel))
            {
                // Any other sub-view (wizard, export, EFJ) is showing, so the jegyzek nyitás lock
                // for this variant is released if it is held.
                if (!_isLehivasos)
                {
                    if (App.Current.JegyzekNyitasLock.isLocked())
                        App.Current.JegyzekNyitasLock.release();
                    }
                else
                {
                    if (App.Current.LehivasosJegyzekNyitasLock.isLocked())
                        App.Current.LehivasosJegyzekNyitasLock.release();
                }

                if (this.CurrentView is KuldemenyWizardViewModel)
                {
                    // While the küldemény wizard is active, the tile header follows the wizard's
                    // current step header.
                    App.Current.ActiveTileHeader = _kuldWizView.KuldWizViewModel.CurrentHeader;
                }
            }
            else if (this.CurrentView is ucJegyzekNyitasViewModel)
            {
                // When the tile returns to the opening view, its Reset delegate, if set, is called
                // with true.
                var venv = this.CurrentView as ucJegyzekNyitasViewModel;
                if (venv != null && venv.Reset != null)
                {
                    venv.Reset(venv, true);
                }
            }
            base.BeforeShow();
        }

        /// <summary>
        /// At most one of these sub-views is CurrentView at a time. The fields keep the references
        /// so that handlers can be detached and the views disposed later.
        /// </summary>
        private EfjGeneratorViewModel _efjGenView = null;
        private ucJegyzekNyitasViewModel _feladoJegyzView = null;
        private ucKuldemenyExpImpTileViewModel _kuldExpImpView = null;
        private KuldemenyListaViewModel _kuldListaView = null;
        private KuldemenyWizardViewModel _kuldWizView = null;
        private SzallitasRendelesWizardViewModel _szallitasMegrendelesView = null;

        /// <summary>
        /// This is the jegyzek every sub-view is created for. It is set by BeforeShow or by the
        /// opening view's finish event, and it must be set before InitKuldListaView or any wizard
        /// is created.
        /// </summary>
        private Feladojegyzek nyitottJegyzek = null;

        /// <summary>
        /// This is non-null only while the background load started by BeforeShow is in progress.
        /// </summary>
        private Task JegyzekLoadTask;
        
        /// <summary>
        /// This is the action chosen when the jegyzek was opened.
        /// _kuldListaView_JegyzekZarasCompletedRequested reads it to decide whether a megrendelés
        /// wizard follows closing the jegyzek.
        /// </summary>
        private AkcioStatusz akcio;

        /// <summary>
        /// Replaces the list view with a new one for nyitottJegyzek. The old instance has its
        /// handlers detached and is disposed first, so it no longer calls back into this class.
        /// </summary>
        private void InitKuldListaView()
        {
            if (_kuldListaView != null)
            {
                _kuldListaView.KuldemenyVarazsloRequested -= _kuldListaView_KuldemenyVarazsloRequested;
                _kuldListaView.SzallitasMegrendelesRequested -= _kuldListaView_SzallitasMegrendelesRequested;
                _kuldListaView.JegyzekZarasCompletedRequested -= _kuldListaView_JegyzekZarasCompletedRequested;
                _kuldListaView.SzallitasElorejelzesRequested -= _kuldListaView_SzallitasElorejelzesRequested;
                _kuldListaView.SzallitasMegrendelesRequested -= _kuldListaView_SzallitasMegrendelesRequested;
                _kuldListaView.EfjVarazsloRequested -= _kuldListaView_EfjVarazsloRequested;
                _kuldListaView.ExportImportRequested -= _kuldListaView_ExportImportRequested;
                _kuldListaView.ExitRequested -= _kuldListaView_ExitRequested;

                _kuldListaView.Dispose();
            }


            _kuldListaView = new KuldemenyListaViewModel(this.nyitottJegyzek, _isLehivasos);
            _kuldListaView.KuldemenyVarazsloRequested += _kuldListaView_KuldemenyVarazsloRequested;
            _kuldListaView.SzallitasMegrendelesRequested += _kuldListaView_SzallitasMegrendelesRequested;
            _kuldListaView.JegyzekZarasCompletedRequested += _kuldListaView_JegyzekZarasCompletedRequested;
            _kuldListaView.SzallitasElorejelzesRequested += _kuldListaView_SzallitasElorejelzesRequested;
            _kuldListaView.SzallitasMegrendelesRequested += _kuldListaView_SzallitasMegrendelesRequested;
            _kuldListaView.EfjVarazsloRequested += _kuldListaView_EfjVarazsloRequested;
            _kuldListaView.ExportImportRequested += _kuldListaView_ExportImportRequested;
            _kuldListaView.ExitRequested += _kuldListaView_ExitRequested;
        }

        private void _kuldListaView_SzallitasElorejelzesRequested(object sender, EventArgs e)
        {
            // Both cancel and finish of the előrejelzés wizard lead back to the list through
            // SzallitasMegrendelesWizViewModel_CancelEvent. The fixed 3 is passed as the wizard's
            // int argument.
            this._szallitasMegrendelesView = new SzallitasRendelesWizardViewModel(nyitottJegyzek, GlobalStatic.SzallitasRendelesMuvelet.EloreJelzes, 3);
            _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.CancelEvent += SzallitasMegrendelesWizViewModel_CancelEvent;
            _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.FinishEvent += SzallitasMegrendelesWizViewModel_CancelEvent;
            CurrentView = _szallitasMegrendelesView;
        }

        private void _kuldListaView_ExportImportRequested(object sender, KuldemenyListaViewModel.KuldemenyListaEventArgs e)
        {
            // If another holder has the import lock, the request is ignored and the list stays in
            // view.
            if (!App.Current.TryAquireLock(this._kuldemenyImportLock))
            {
                return;
            }
            _kuldExpImpView = new ucKuldemenyExpImpTileViewModel(e.Kuldemenyek, e.FeladoJegyzek, e.ExportImport);
            _kuldExpImpView.Visszalepes += _kuldExpImpView_Visszalepes;
            // A finished print refreshes the list behind the export view but leaves the export
            // view showing.
            _kuldExpImpView.NyomtatasKesz += (o, a) =>
            {
                this._kuldListaView.LoadKuldemenyek(true);
            };
            CurrentView = _kuldExpImpView;
        }

        private void _kuldExpImpView_Visszalepes(object sender, EventArgs e)
        {
            // This returns from export/import: detach, refresh the list, release the import lock
            // taken when the view opened, and show the list again.
            _kuldExpImpView.Visszalepes -= _kuldExpImpView_Visszalepes;
            this._kuldListaView.LoadKuldemenyek(true);
            this._kuldemenyImportLock.release();
            CurrentView = _kuldListaView;
            _kuldExpImpView = null;
        }

        private void _kuldListaView_ExitRequested(object sender, EventArgs e)
        {
            // The tile is emptied and the main screen (Fokepernyo) tile is maximized.
            this.CurrentView = null;
            App.Current.MaximizeTile(App.TileTipusok.Fokepernyo);
        }

        private void FeladojegyzekWizardVM_FinishEvent(object o, FeladojegyzekNyitasFinishEventArgs e)
        {
            // The opening flow is done, so the jegyzek nyitás lock for this variant is released if
            // held.
            if (_isLehivasos)
            {
                if (App.Current.LehivasosJegyzekNyitasLock.isLocked())
                {
                    App.Current.LehivasosJegyzekNyitasLock.release();
                }
            }
            else
            {
                if (App.Current.JegyzekNyitasLock.isLocked())
                    App.Current.JegyzekNyitasLock.release();
            }

                nyitottJegyzek = e.Feladojegyzek;
            // Unlike in BeforeShow, the jegyzek is loaded synchronously on the calling thread
            // here.
            nyitottJegyzek.LoadDalvorixJegyzek();

            akcio = e.Akcio;
            // For Elorejelzes or ElorejelzesEsMegrendeles an előrejelzés wizard comes first, with
            // the action's numeric value as its int argument. Its cancel and finish both go to
            // SzallitasElorejelzesCompleted, which builds the list. In this branch
            // _feladoJegyzView is kept.
            if (e.Akcio == AkcioStatusz.Elorejelzes || e.Akcio == AkcioStatusz.ElorejelzesEsMegrendeles)
            {
                this._szallitasMegrendelesView = new SzallitasRendelesWizardViewModel(nyitottJegyzek, GlobalStatic.SzallitasRendelesMuvelet.EloreJelzes, (int)e.Akcio);
                _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.CancelEvent += SzallitasElorejelzesCompleted;
                _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.FinishEvent += SzallitasElorejelzesCompleted;
                CurrentView = _szallitasMegrendelesView;
            }
            else
            {
                //Wizard után is listát dobjon
                InitKuldListaView();
                CurrentView = _kuldListaView;
                // The opening view is disposed and cleared only in this branch.
                _feladoJegyzView.Dispose();
                _feladoJegyzView = null;
            }
        }

        /// <summary>
        /// The list for the newly opened jegyzek is built only now, after the előrejelzés wizard
        /// ends either way.
        /// </summary>
        private void SzallitasElorejelzesCompleted(object sender, EventArgs e)
        {
            InitKuldListaView();
            CurrentView = _kuldListaView;
        }


        private void _kuldListaView_SzallitasMegrendelesRequested(object sender, EventArgs e)
        {
            this._szallitasMegrendelesView = new SzallitasRendelesWizardViewModel(nyitottJegyzek, GlobalStatic.SzallitasRendelesMuvelet.Megrendeles, 3);
            _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.CancelEvent += SzallitasMegrendelesWizViewModel_CancelEvent;
            _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.FinishEvent += SzallitasMegrendelesWizViewModel_CancelEvent;
            CurrentView = _szallitasMegrendelesView;
        }

        /// <summary>
        /// This handles both cancel and finish of the szállítás wizards started from the list. Both
        /// handlers are detached, and the existing list is shown again without a reload.
        /// </summary>
        private void SzallitasMegrendelesWizViewModel_CancelEvent(object o, EventArgs e)
        {
            _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.CancelEvent -= SzallitasMegrendelesWizViewModel_CancelEvent;
            _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.FinishEvent -= SzallitasMegrendelesWizViewModel_CancelEvent;
            this._szallitasMegrendelesView = null;
            CurrentView = _kuldListaView;
        }

        private void _kuldListaView_KuldemenyVarazsloRequested(object sender, KuldemenyWizardModel.KuldemenyWizardRequestArgs args)
        {
            InitKuldemenyVarazslo(args.Type, args.Item);
        }


        /// <summary>
        /// The recording lock is released first because InitKuldemenyVarazslo acquires it again for
        /// any follow-up wizard. The list is reloaded, the saved küldemény is printed in every
        /// branch, and ValasztottAkcio picks the next step: UjRogzites opens an empty wizard;
        /// TovabbiCsomag, TovabbiCsereCsomag and Inverz (mode PlusInverz) open a wizard seeded with
        /// the saved küldemény's entity; any other action closes the wizard and shows the list.
        /// </summary>
        private void KuldWizViewModel_FinishEvent(object o, EventArgs e)
        {
            if (_rogzitesLock.isLocked())
                _rogzitesLock.release();
            try
            {
                _kuldListaView.LoadKuldemenyek(true);
                if (_kuldWizView.KuldWizViewModel.BusinessObject.ValasztottAkcio == Akcio.UjRogzites)
                {
                    _kuldListaView.KuldemenyAutomatikusNyomtatasa(_kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny);

                    InitKuldemenyVarazslo(KuldemenyWizardMode.Uj);
                }
                else if (_kuldWizView.KuldWizViewModel.BusinessObject.ValasztottAkcio == Akcio.TovabbiCsomag)
                {
                    _kuldListaView.KuldemenyAutomatikusNyomtatasa(_kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny);

                    InitKuldemenyVarazslo(
                        KuldemenyWizardMode.TovabbiCsomag,
                        _kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny.GetEntity());
                }
                else if (_kuldWizView.KuldWizViewModel.BusinessObject.ValasztottAkcio == Akcio.TovabbiCsereCsomag)
                {
                    _kuldListaView.KuldemenyAutomatikusNyomtatasa(_kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny);

                    InitKuldemenyVarazslo(
                        KuldemenyWizardMode.TovabbiCsereCsomag,
                        _kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny.GetEntity());
                }
                else if (_kuldWizView.KuldWizViewModel.BusinessObject.ValasztottAkcio == Akcio.Inverz)
                {
                    _kuldListaView.KuldemenyAutomatikusNyomtatasa(_kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny);
                    InitKuldemenyVarazslo(
                        KuldemenyWizardMode.PlusInverz,
                        _kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny.GetEntity());
                }
                else
                {
                    // No follow-up wizard is opened here, so this wizard's handlers are detached
                    // and it is disposed before the list returns.
                    _kuldListaView.KuldemenyAutomatikusNyomtatasa(_kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny);
                    _kuldWizView.KuldWizViewModel.CancelEvent -= KuldWizViewModel_CancelEvent;
                    _kuldWizView.KuldWizViewModel.FinishEvent -= KuldWizViewModel_FinishEvent;
                    _kuldWizView.Dispose();
                    _kuldWizView = null;

                    CurrentView = _kuldListaView;
                }
            }
            catch (Exception ex)
            {
                // On any error the lock is released if held and the exception is rethrown after
                // logging.
                Logolas.Instance.Error(ex);
                if (_rogzitesLock.isLocked())
                    _rogzitesLock.release();
                throw;
            }
        }

        /// <summary>
        /// Opens a küldemény wizard in the given mode. If the recording lock cannot be acquired, it
        /// returns with nothing changed. Failures after the lock is taken release it:
        /// LockFeloldoException silently, any other exception after logging and rethrowing.
        /// </summary>
        private void InitKuldemenyVarazslo(KuldemenyWizardMode ptype, KuldemenyEntity pEntity = null)
        {
            KuldemenyEntity tmpEntity = null;
            try
            {
                if (!App.Current.TryAquireLock(this._rogzitesLock))
                {
                    return;
                }
                // The list is reloaded before the entity lookup below.
                _kuldListaView.LoadKuldemenyek(true);
                if (pEntity != null)
                {
                    // The entity given to the wizard is the one found by Id in nyitottJegyzek, not
                    // pEntity itself. If no küldemény has that Id, tmpEntity stays null.
                    var targy = nyitottJegyzek.Kuldemenyek.FirstOrDefault(k => k.Id == pEntity.Id);
                    if (targy != null)
                    {
                        tmpEntity = targy.GetEntity();
                    }
                    // If the jegyzek is already closed (Lezart), an alert is shown, the main
                    // screen is maximized once the alert closes, and the throw unwinds to the lock
                    // release below.
                    if (nyitottJegyzek.Allapot == FeladojegyzekAllapot.Lezart)
                    {
                        var dialogParameters = new Telerik.Windows.Controls.DialogParameters
                        {
                            Content = Logic.Common.Lokalizacio.Instance.GetUIString("CONCURR_JEGYZEK_LEZARVA")
                        };
                        App.Current.SharedDialogService.ShowWindow(dialogParameters, DialogWindowType.Alert, o =>
                        {
                            App.Current.MaximizeTile(App.TileTipusok.Fokepernyo);
                        });

                        throw new LockFeloldoException();
                    }
                    else
                    {
                        var targyk = nyitottJegyzek.Kuldemenyek.FirstOrDefault(k => k.Id == pEntity.Id);
                        // The küldemény with that Id is no longer in the jegyzek, so an alert is
                        // shown and the wizard is not opened.
                        if (targyk == null)
                        {
                            var dialogParameters = new Telerik.Windows.Controls.DialogParameters
                            {
                                Content = Logic.Common.Lokalizacio.Instance.GetUIString("CONCURR_MARTOROLTEK")
                            };
                            App.Current.SharedDialogService.ShowWindow(dialogParameters, DialogWindowType.Alert, o =>
                            {
                            });

                            throw new LockFeloldoException();
                        }
                    }
                }
                // A previous wizard, for example the one whose finish triggered this follow-up, is
                // detached and disposed before it is replaced.
                if (this._kuldWizView != null)
                {
                    if (this._kuldWizView.KuldWizViewModel != null)
                    {
                        _kuldWizView.KuldWizViewModel.CancelEvent -= KuldWizViewModel_CancelEvent;
                        _kuldWizView.KuldWizViewModel.FinishEvent -= KuldWizViewModel_FinishEvent;
                    }

                    _kuldWizView.Dispose();
                    _kuldWizView = null;
                }
                this._kuldWizView = new KuldemenyWizardViewModel(nyitottJegyzek, ptype, tmpEntity);
                _kuldWizView.KuldWizViewModel.CancelEvent += KuldWizViewModel_CancelEvent;
                _kuldWizView.KuldWizViewModel.FinishEvent += KuldWizViewModel_FinishEvent;
                this.CurrentView = _kuldWizView;
            }
            catch (LockFeloldoException)
            {
                // LockFeloldoException only ends the attempt: the lock is released, and nothing is
                // logged or rethrown.
                if (_rogzitesLock.isLocked())
                {
                    _rogzitesLock.release();
                }
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error(ex);
                if (_rogzitesLock.isLocked())
                    _rogzitesLock.release();
                throw;
            }
        }

        private void KuldWizViewModel_CancelEvent(object o, EventArgs e)
        {
            // If the sender is a KuldemenyWizardVM, its küldemény becomes the selected item in the
            // list.
            var ujKuldKijelol = o as KuldemenyWizardVM;

            CurrentView = _kuldListaView;
            if (ujKuldKijelol != null)
            {
                _kuldListaView.KivalasztottKuldemeny = ujKuldKijelol.BusinessObject.Kuldemeny;
            }
            // The lock is released here without the isLocked check used on the other paths.
            this._rogzitesLock.release();
            _kuldListaView.LoadKuldemenyek(true);
            _kuldWizView.KuldWizViewModel.CancelEvent -= KuldWizViewModel_CancelEvent;
            _kuldWizView.KuldWizViewModel.FinishEvent -= KuldWizViewModel_FinishEvent;

            _kuldWizView.Dispose();
            _kuldWizView = null;
        }

        private void _kuldListaView_JegyzekZarasCompletedRequested(object sender, EventArgs e)
        {
            // Only ElorejelzesEsMegrendeles adds a megrendelés wizard after closing, with the
            // action's numeric value as its int argument. For any other action the completion runs
            // at once.
            if (this.akcio == AkcioStatusz.ElorejelzesEsMegrendeles)
            {
                this._szallitasMegrendelesView = new SzallitasRendelesWizardViewModel(nyitottJegyzek, GlobalStatic.SzallitasRendelesMuvelet.Megrendeles, (int)akcio);
                _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.CancelEvent += JegyzekZarasMegrendelesCompleted;
                _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.FinishEvent += JegyzekZarasMegrendelesCompleted;
                CurrentView = _szallitasMegrendelesView;
            }
            else
            {
                JegyzekZarasMegrendelesCompleted(null, EventArgs.Empty);
            }
        }

        private void JegyzekZarasMegrendelesCompleted(object sender, EventArgs e)
        {
            // A null sender means a direct call from
            // _kuldListaView_JegyzekZarasCompletedRequested, where no wizard handlers were
            // attached, so detaching is skipped.
            if (sender != null)
            {
                _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.CancelEvent -= JegyzekZarasMegrendelesCompleted;
                _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.FinishEvent -= JegyzekZarasMegrendelesCompleted;
            }

            // After the success alert the tile is emptied and the main screen is maximized.
            MainWindow.Alert(Logic.Common.Lokalizacio.Instance.GetUIString("JEGYZEK_ZARASA_SIKERESEN_MEGTORTENT"));

            this.CurrentView = null;
            App.Current.MaximizeTile(App.TileTipusok.Fokepernyo);
        }

        private void _kuldListaView_EfjVarazsloRequested(object sender, WizardRequestedEventArgs e)
        {
            // The null is cast to EfjKuldesBeallitas to pass an empty setting. e.Generator goes
            // through an as-cast, so anything that is not a Generator arrives as null.
            this._efjGenView = new EfjGeneratorViewModel((EfjKuldesBeallitas)null, _kuldListaView.FeladoJegyzek, e.Generator as Generator);
            this._efjGenView.CancelEvent += EfjGeneratorVM_CancelEvent;
            this.CurrentView = _efjGenView;
        }

        private void EfjGeneratorVM_CancelEvent(object o, EventArgs e)
        {
        }
    }
}
