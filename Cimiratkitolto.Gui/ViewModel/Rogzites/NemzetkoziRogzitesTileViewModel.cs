/*
 * Drives the tile for recording international consignments, in a normal and a lehivas variant.
 * Each time it is shown, it either loads the open NemzetkoziFeladojegyzek in the background and
 * shows the consignment list, or shows the view for opening one. Request events from the list swap
 * CurrentView to the consignment wizard, the export/import view, the transport order wizard or the
 * EFJ generator. Their finish and cancel handlers bring the list back. Two locks from LockManager
 * guard the export/import view and the wizard; they are acquired through App.Current.TryAquireLock
 * and released on leaving, on cancel, or when an exception occurs.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Gui.ViewModel.JegyzekNyitas;
using Cimiratkitolto.Gui.Wizard.KuldemenyWizard;
using Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Efj;
using Cimiratkitolto.Model;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel.Rogzites
{
	internal class NemzetkoziRogzitesTileViewModel : MenuViewModelBase
	{
		/// <summary>
		/// Selects the tile variant: the target tile name, which lock pair LockManager creates, and
		/// which global opening lock is released.
		/// </summary>
		private readonly bool _isLehivasos;

		/// <summary>
		/// Held while the export/import view is current; acquired in
		/// _kuldListaView_ExportImportRequested and released in _kuldExpImpView_Visszalepes.
		/// </summary>
		private readonly ILock _kuldemenyImportLock;

		/// <summary>
		/// Held while the consignment wizard is open; acquired in InitKuldemenyVarazslo and
		/// released on cancel, on finish, or when setup fails.
		/// </summary>
		private readonly ILock _rogzitesLock;

		/// <summary>
		/// Non-null while the background load of the open jegyzek is running, so a repeated show
		/// does not start a second load.
		/// </summary>
		private Task JegyzekLoadTask;

		private NemzetkoziEfjGeneratorViewModel _efjGenView;

		private ucNemzetkoziJegyzekNyitasViewModel _feladoJegyzView;

		private ucNemzetkoziKuldemenyExpImpTileViewModel _kuldExpImpView;

		private NemzetkoziKuldemenyListaViewModel _kuldListaView;

		private NemzetkoziKuldemenyWizardViewModel _kuldWizView;

		private NemzetkoziSzallitasRendelesWizardViewModel _szallitasMegrendelesView;

		/// <summary>
		/// Shared by the list, the wizard and the order views; it is set either from the manager in
		/// BeforeShow or from the opening view's finish event.
		/// </summary>
		private NemzetkoziFeladojegyzek nyitottJegyzek;

		/// <summary>
		/// Copied from the opening view's finish event; JegyzekZarasCompletedRequested checks it
		/// against ElorejelzesEsMegrendeles.
		/// </summary>
		private AkcioStatusz akcio;

		/// <summary>
		/// For example, with _isLehivasos true this returns "tileLehivas", and BeforeShow compares
		/// against that value before calling CheckMegallapodas.
		/// </summary>
		public override string TargetTileName
		{
			get
			{
				if (_isLehivasos)
				{
					return "tileLehivas";
				}
				return "tileNemzetkoziRogzites";
			}
		}

		/// <summary>
		/// The locks are created once per instance, so every handler of this tile works on the same
		/// two lock objects.
		/// </summary>
		public NemzetkoziRogzitesTileViewModel(bool pIsLehivasos)
		{
			_isLehivasos = pIsLehivasos;
			_kuldemenyImportLock = LockManager.createKuldemenyImportLock(pIsLehivasos);
			_rogzitesLock = LockManager.createRogzitesLock(pIsLehivasos);
		}

		/// <summary>
		/// Branches on CurrentView. With nothing or the list shown, it reloads. With another view
		/// that is not an opening view, it releases the global opening lock. With an opening view,
		/// it resets that view.
		/// </summary>
		protected override void BeforeShow()
		{
			if (CurrentView == null || CurrentView is NemzetkoziKuldemenyListaViewModel)
			{
				if (JegyzekLoadTask != null)
				{
					// This early return also skips base.BeforeShow below.
					return;
				}
				NemzetkoziFeladojegyzekManager.Instance.ReloadUow();
				nyitottJegyzek = NemzetkoziFeladojegyzekManager.Instance.GetNyitottFeladojegyzek(_isLehivasos);
				if (nyitottJegyzek != null)
				{
					// IsBusy is cleared again in both outcomes of the continuation.
					App.Current.IsBusy = true;
					nyitottJegyzek.Megallapodas.IsKulfoldiAdoalany = App.Current.AktualisFelhasznalo.KulfoldiAdoAlany;
					// The load runs on the thread pool. The continuation is scheduled on the
					// synchronization context captured here, so view-model properties are set on
					// that context.
					JegyzekLoadTask = Task.Factory.StartNew(delegate
					{
						nyitottJegyzek.LoadDalvorixJegyzek();
					}).ContinueWith(delegate(Task t)
					{
						// On failure, the error is logged and shown and the task field is cleared
						// so a later show can retry; CurrentView is left as it was.
						if (t.IsFaulted)
						{
							Logolas.Instance.Error(t.Exception);
							MainWindow.Alert(t.Exception.GetBaseException().Message);
							JegyzekLoadTask = null;
							App.Current.IsBusy = false;
							return;
						}
						InitKuldListaView();
						CurrentView = _kuldListaView;
						JegyzekLoadTask = null;
						App.Current.IsBusy = false;
					}, TaskScheduler.FromCurrentSynchronizationContext());
				}
				else
				{
					// No open jegyzek exists, so the opening view is shown; when it completes,
					// control continues in FeladojegyzekWizardVM_FinishEvent.
					_feladoJegyzView = new ucNemzetkoziJegyzekNyitasViewModel(_isLehivasos);
					_feladoJegyzView.JegyzekNyitasFinish += FeladojegyzekWizardVM_FinishEvent;
					CurrentView = _feladoJegyzView;
				}
				// For the lehivas variant, if CheckMegallapodas returns false the opening view is
				// dropped and the tile shows nothing.
				if (TargetTileName == "tileLehivas" && _feladoJegyzView != null && !_feladoJegyzView.CheckMegallapodas())
				{
					_feladoJegyzView = null;
					CurrentView = null;
				}
			}
			else if (!(CurrentView is ucJegyzekNyitasViewModel))
			{
				// Each global opening lock is released only if it is currently held, and only the
				// one matching the variant.
				if (!_isLehivasos && App.Current.JegyzekNyitasLock.isLocked())
				{
					App.Current.JegyzekNyitasLock.release();
				}
				if (_isLehivasos && App.Current.LehivasosJegyzekNyitasLock.isLocked())
				{
					App.Current.LehivasosJegyzekNyitasLock.release();
				}
				if (CurrentView is NemzetkoziKuldemenyWizardViewModel)
				{
					// Restores the tile header from the wizard's current step.
					App.Current.ActiveTileHeader = _kuldWizView.KuldWizViewModel.CurrentHeader;
				}
			}
			else if (CurrentView is ucJegyzekNyitasViewModel)
			{
				ucJegyzekNyitasViewModel ucJegyzekNyitasViewModel = CurrentView as ucJegyzekNyitasViewModel;
				if (ucJegyzekNyitasViewModel != null && ucJegyzekNyitasViewModel.Reset != null)
				{
					ucJegyzekNyitasViewModel.Reset(ucJegyzekNyitasViewModel, true);
				}
			}
			base.BeforeShow();
		}

		private void InitKuldListaView()
		{
			// Each call builds a new list view over nyitottJegyzek and connects its request events
			// to the handlers that swap CurrentView.
			_kuldListaView = new NemzetkoziKuldemenyListaViewModel(nyitottJegyzek, _isLehivasos);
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
		}

		private void _kuldListaView_ExportImportRequested(object sender, NemzetkoziKuldemenyListaViewModel.KuldemenyListaEventArgs e)
		{
			// If the lock cannot be acquired, the list stays current and nothing is created.
			if (!App.Current.TryAquireLock(_kuldemenyImportLock))
			{
				return;
			}
			_kuldExpImpView = new ucNemzetkoziKuldemenyExpImpTileViewModel(e.Kuldemenyek, e.FeladoJegyzek, e.ExportImport);
			_kuldExpImpView.Visszalepes += _kuldExpImpView_Visszalepes;
			// After printing, the list is reloaded while the export/import view remains current.
			_kuldExpImpView.NyomtatasKesz += delegate
			{
				_kuldListaView.LoadKuldemenyek(true);
			};
			CurrentView = _kuldExpImpView;
		}

		/// <summary>
		/// Unsubscribes first, then refreshes the list, frees the import lock, and only then
		/// switches back and drops the view.
		/// </summary>
		private void _kuldExpImpView_Visszalepes(object sender, EventArgs e)
		{
			_kuldExpImpView.Visszalepes -= _kuldExpImpView_Visszalepes;
			_kuldListaView.LoadKuldemenyek(true);
			_kuldemenyImportLock.release();
			CurrentView = _kuldListaView;
			_kuldExpImpView = null;
		}

		private void _kuldListaView_ExitRequested(object sender, EventArgs e)
		{
			// Clearing CurrentView makes the next BeforeShow take the reload path.
			CurrentView = null;
			App.Current.MaximizeTile(App.TileTipusok.Fokepernyo, false);
		}

		/// <summary>
		/// Frees the global opening lock, then loads the new jegyzek synchronously on the calling
		/// thread, unlike the background load in BeforeShow.
		/// </summary>
		private void FeladojegyzekWizardVM_FinishEvent(object o, NemzetkoziFeladojegyzekNyitasFinishEventArgs e)
		{
			if (_isLehivasos && App.Current.LehivasosJegyzekNyitasLock.isLocked())
			{
				App.Current.LehivasosJegyzekNyitasLock.release();
			}
			if (!_isLehivasos && App.Current.JegyzekNyitasLock.isLocked())
			{
				App.Current.JegyzekNyitasLock.release();
			}
			nyitottJegyzek = e.Feladojegyzek;
			nyitottJegyzek.LoadDalvorixJegyzek();
			akcio = e.Akcio;
			// For Elorejelzes and ElorejelzesEsMegrendeles, the opening view stays current and is
			// not disposed.
			if (e.Akcio != AkcioStatusz.Elorejelzes && e.Akcio != AkcioStatusz.ElorejelzesEsMegrendeles)
			{
				InitKuldListaView();
				CurrentView = _kuldListaView;
				_feladoJegyzView.Dispose();
				_feladoJegyzView = null;
			}
		}

		private void SzallitasElorejelzesCompleted(object sender, EventArgs e)
		{
			InitKuldListaView();
			CurrentView = _kuldListaView;
		}

		private void _kuldListaView_SzallitasMegrendelesRequested(object sender, EventArgs e)
		{
			// Both cancel and finish of the order wizard are routed to the same handler, which
			// returns to the list.
			_szallitasMegrendelesView = new NemzetkoziSzallitasRendelesWizardViewModel(nyitottJegyzek, GlobalStatic.SzallitasRendelesMuvelet.Megrendeles, 3);
			_szallitasMegrendelesView.NemzetkoziSzallitasMegrendelesWizViewModel.CancelEvent += SzallitasMegrendelesWizViewModel_CancelEvent;
			_szallitasMegrendelesView.NemzetkoziSzallitasMegrendelesWizViewModel.FinishEvent += SzallitasMegrendelesWizViewModel_CancelEvent;
			CurrentView = _szallitasMegrendelesView;
		}

		private void SzallitasMegrendelesWizViewModel_CancelEvent(object o, EventArgs e)
		{
			// Both subscriptions are removed before the reference is dropped.
			_szallitasMegrendelesView.NemzetkoziSzallitasMegrendelesWizViewModel.CancelEvent -= SzallitasMegrendelesWizViewModel_CancelEvent;
			_szallitasMegrendelesView.NemzetkoziSzallitasMegrendelesWizViewModel.FinishEvent -= SzallitasMegrendelesWizViewModel_CancelEvent;
			_szallitasMegrendelesView = null;
			CurrentView = _kuldListaView;
		}

		private void _kuldListaView_KuldemenyVarazsloRequested(object sender, NemzetkoziKuldemenyWizardModel.NemzetkoziKuldemenyWizardRequestArgs args)
		{
			InitKuldemenyVarazslo(args.Type, args.Item);
		}

		/// <summary>
		/// The lock is released first, because the follow-up InitKuldemenyVarazslo calls below try
		/// to acquire it again.
		/// </summary>
		private void KuldWizViewModel_FinishEvent(object o, EventArgs e)
		{
			if (_rogzitesLock.isLocked())
			{
				_rogzitesLock.release();
			}
			try
			{
				_kuldListaView.LoadKuldemenyek(true);
				// With UjRogzites, the saved consignment is printed and an empty wizard opens.
				// With TovabbiCsomag or Inverz, a wizard opens in the matching mode, seeded with
				// the saved entity. Any other action returns to the list.
				if (_kuldWizView.KuldWizViewModel.BusinessObject.ValasztottAkcio == Akcio.UjRogzites)
				{
					_kuldListaView.KuldemenyAutomatikusNyomtatasa(_kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny);
					InitKuldemenyVarazslo(KuldemenyWizardMode.Uj);
				}
				else if (_kuldWizView.KuldWizViewModel.BusinessObject.ValasztottAkcio == Akcio.TovabbiCsomag)
				{
					_kuldListaView.KuldemenyAutomatikusNyomtatasa(_kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny);
					InitKuldemenyVarazslo(KuldemenyWizardMode.TovabbiCsomag, _kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny.GetEntity());
				}
				else if (_kuldWizView.KuldWizViewModel.BusinessObject.ValasztottAkcio == Akcio.Inverz)
				{
					_kuldListaView.KuldemenyAutomatikusNyomtatasa(_kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny);
					InitKuldemenyVarazslo(KuldemenyWizardMode.PlusInverz, _kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny.GetEntity());
				}
				else
				{
					CurrentView = _kuldListaView;
					_kuldListaView.KuldemenyAutomatikusNyomtatasa(_kuldWizView.KuldWizViewModel.BusinessObject.Kuldemeny);
					// The wizard is disposed only in this branch; in the others a new wizard
					// replaces it.
					_kuldWizView.Dispose();
					_kuldWizView = null;
				}
			}
			catch (Exception error)
			{
				Logolas.Instance.Error(error);
				if (_rogzitesLock.isLocked())
				{
					_rogzitesLock.release();
				}
				// The error is logged and the lock freed before rethrowing.
				throw;
			}
		}

		/// <summary>
		/// When pEntity is given, it is matched again by Id against freshly loaded data, to detect
		/// a jegyzek closed or a consignment deleted in the meantime.
		/// </summary>
		private void InitKuldemenyVarazslo(KuldemenyWizardMode ptype, NemzetkoziKuldemenyEntity pEntity = null)
		{
			NemzetkoziKuldemenyEntity tmpEntity = null;
			try
			{
				if (!App.Current.TryAquireLock(_rogzitesLock))
				{
					return;
				}
				// Reloaded so that the Id lookups below see current data.
				_kuldListaView.LoadKuldemenyek(true);
				if (pEntity != null)
				{
					NemzetkoziKuldemeny nemzetkoziKuldemeny = nyitottJegyzek.Kuldemenyek.FirstOrDefault((NemzetkoziKuldemeny k) => k.Id == pEntity.Id);
					if (nemzetkoziKuldemeny != null)
					{
						tmpEntity = nemzetkoziKuldemeny.GetEntity();
					}
					// A closed jegyzek shows an alert, returns to the main screen once the dialog
					// closes, and aborts the wizard.
					if (nyitottJegyzek.Allapot == FeladojegyzekAllapot.Lezart)
					{
						DialogParameters param = new DialogParameters
						{
							Content = Lokalizacio.Instance.GetUIString("CONCURR_JEGYZEK_LEZARVA")
						};
						App.Current.SharedDialogService.ShowWindow(param, DialogWindowType.Alert, delegate
						{
							App.Current.MaximizeTile(App.TileTipusok.Fokepernyo, false);
						});
						// Caught below, where it only releases the lock, with no logging and no
						// rethrow.
						throw new LockFeloldoException();
					}
					// tmpEntity stays null when no consignment with pEntity's Id was found, which
					// also leads here.
					if (tmpEntity == null || nyitottJegyzek.Kuldemenyek.FirstOrDefault((NemzetkoziKuldemeny k) => k.Id == tmpEntity.Id) == null)
					{
						DialogParameters param2 = new DialogParameters
						{
							Content = Lokalizacio.Instance.GetUIString("CONCURR_MARTOROLTEK")
						};
						App.Current.SharedDialogService.ShowWindow(param2, DialogWindowType.Alert, delegate
						{
						});
						throw new LockFeloldoException();
					}
				}
				// tmpEntity is null when no pEntity was passed, as with KuldemenyWizardMode.Uj.
				_kuldWizView = new NemzetkoziKuldemenyWizardViewModel(nyitottJegyzek, ptype, tmpEntity, null, false, null);
				_kuldWizView.KuldWizViewModel.CancelEvent += KuldWizViewModel_CancelEvent;
				_kuldWizView.KuldWizViewModel.FinishEvent += KuldWizViewModel_FinishEvent;
				CurrentView = _kuldWizView;
			}
			catch (LockFeloldoException)
			{
				if (_rogzitesLock.isLocked())
				{
					_rogzitesLock.release();
				}
			}
			catch (Exception error)
			{
				Logolas.Instance.Error(error);
				if (_rogzitesLock.isLocked())
				{
					_rogzitesLock.release();
				}
				throw;
			}
		}

		private void KuldWizViewModel_CancelEvent(object o, EventArgs e)
		{
			// When the sender is the wizard view model, its consignment becomes the list's
			// selection.
			NemzetkoziKuldemenyWizardVM nemzetkoziKuldemenyWizardVM = o as NemzetkoziKuldemenyWizardVM;
			_kuldWizView.KuldWizViewModel.CancelEvent -= KuldWizViewModel_CancelEvent;
			CurrentView = _kuldListaView;
			if (nemzetkoziKuldemenyWizardVM != null)
			{
				_kuldListaView.KivalasztottKuldemeny = nemzetkoziKuldemenyWizardVM.BusinessObject.Kuldemeny;
			}
			// The lock is released before the list reloads and the wizard is disposed.
			_rogzitesLock.release();
			_kuldListaView.LoadKuldemenyek(true);
			_kuldWizView.Dispose();
			_kuldWizView = null;
		}

		private void _kuldListaView_JegyzekZarasCompletedRequested(object sender, EventArgs e)
		{
			// With ElorejelzesEsMegrendeles nothing happens here.
			if (akcio != AkcioStatusz.ElorejelzesEsMegrendeles)
			{
				JegyzekZarasMegrendelesCompleted(null, EventArgs.Empty);
			}
		}

		private void JegyzekZarasMegrendelesCompleted(object sender, EventArgs e)
		{
			// sender is null when this is called directly from JegyzekZarasCompletedRequested, so
			// the unsubscription is skipped.
			if (sender != null)
			{
				_szallitasMegrendelesView.NemzetkoziSzallitasMegrendelesWizViewModel.CancelEvent -= JegyzekZarasMegrendelesCompleted;
				_szallitasMegrendelesView.NemzetkoziSzallitasMegrendelesWizViewModel.FinishEvent -= JegyzekZarasMegrendelesCompleted;
			}
			MainWindow.Alert(Lokalizacio.Instance.GetUIString("JEGYZEK_ZARASA_SIKERESEN_MEGTORTENT"));
			CurrentView = null;
			App.Current.MaximizeTile(App.TileTipusok.Fokepernyo, false);
		}

		private void _kuldListaView_EfjVarazsloRequested(object sender, WizardRequestedEventArgs e)
		{
			// The null argument is cast so a specific constructor overload is chosen; the as cast
			// passes null when the generator is not a NemzetkoziGenerator.
			_efjGenView = new NemzetkoziEfjGeneratorViewModel((EfjKuldesBeallitas)null, _kuldListaView.FeladoJegyzek, e.Generator as NemzetkoziGenerator);
			_efjGenView.CancelEvent += EfjGeneratorVM_CancelEvent;
			CurrentView = _efjGenView;
		}

		private void EfjGeneratorVM_CancelEvent(object o, EventArgs e)
		{
		}
	}
}
