/*
 * Drives navigation for one tile, moving between a menu and a chain of child screens. A domestic
 * branch and an international (Nemzetkozi) branch mirror each other but keep separate fields.
 * Every forward handler builds a new child view model, subscribes to its navigation events, and
 * then assigns it to CurrentView. Back handlers mostly unsubscribe, point CurrentView at the
 * parent, then Dispose and null the child. The fields are the shared state: later handlers read
 * parent data from them, such as KivalasztottJegyzek or FeladoJegyzek, so a parent field must
 * still hold its instance while its child is showing.
 */
using System;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Efj;
using Cimiratkitolto.Model;
using Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard;

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    class KeresesTileViewModel : MenuViewModelBase
    {
        /// <summary>
        /// The root screen, created once in the constructor. It is readonly because every back path
        /// to the menu returns to this same instance, and it is never disposed here.
        /// </summary>
        private readonly KeresesMenuViewModel _menuViewModel;
        /// <summary>
        /// Each field below holds the instance that is alive for one screen, or null before it is
        /// opened and after its back handler has run. The ExpImp, UfRendelkezes and
        /// SzallitasRendelesWizard fields are each filled from two entry paths, so which back or
        /// finish handler runs depends on where the screen was opened from.
        /// </summary>
        private EfjGeneratorViewModel _efjGeneratorViewModel;
        private NemzetkoziEfjGeneratorViewModel _nemzetkoziEfjGeneratorViewModel;
        private KeresesViewModel _keresesViewModel;
        private NemzetkoziKeresesViewModel _nemzetkoziKeresesViewModel;
        private ucKuldemenyExpImpTileViewModel _kuldemenyExpImpTileViewModel;
        private ucNemzetkoziKuldemenyExpImpTileViewModel _NemzetkozikuldemenyExpImpTileViewModel;
        private KuldemenyListaViewModel _kuldemenyListaViewModel;
        private NemzetkoziKuldemenyListaViewModel _nemzetkoziKuldemenyListaViewModel;
        private LezartFeladoJegyzekListaViewModel _lezartFeladoJegyzekListaViewModel;
        private NemzetkoziLezartFeladoJegyzekListaViewModel _nemzetkoziLezartFeladoJegyzekListaViewModel;
        private SzallitasRendelesWizardViewModel _szallitasRendelesWizardViewModel;
        private NemzetkoziSzallitasRendelesWizardViewModel _nemzetkoziSzallitasRendelesWizardViewModel;
        private UfRendelkezesViewModel _ufRendelkezesViewModel;
        private NemzetkoziUfRendelkezesViewModel _nemzetkoziUfRendelkezesViewModel;

        public KeresesTileViewModel()
        {
            _menuViewModel = new KeresesMenuViewModel();
            // In design mode the menu events are left unwired, so selecting a menu item changes
            // nothing; the menu still becomes CurrentView in both cases.
            if (!DesignMode)
            {
                _menuViewModel.KeresesSelected += _menuview_KeresesSelected;
                _menuViewModel.NemzetkoziKeresesSelected += _menuview_NemzetkoziKeresesSelected;
                _menuViewModel.LezartFeladoJegyzekSelected += _menuview_LezartFeladoJegyzekSelected;
                _menuViewModel.NemzetkoziLezartFeladoJegyzekSelected += _menuview_NemzetkoziLezartFeladoJegyzekSelected;
            }       
            
            // Assigned after wiring, so the menu is current only once its handlers are attached.
            CurrentView = _menuViewModel;
        }

        /// <summary>
        /// Each selection builds a fresh list view model, so nothing from an earlier visit is
        /// carried over. The four subscriptions route its back, EFJ wizard, KuldemenyLista and
        /// SzallitasMegrendeles requests to the handlers further down.
        /// </summary>
        void _menuview_LezartFeladoJegyzekSelected(object sender, EventArgs e)
        {
            _lezartFeladoJegyzekListaViewModel = new LezartFeladoJegyzekListaViewModel();
            _lezartFeladoJegyzekListaViewModel.VisszaLepesRequested += LezartFeladoJegyzekListaViewModelVisszaLepesRequested;
            _lezartFeladoJegyzekListaViewModel.EfjWizardRequested += LezartFeladoJegyzekListaViewModelEfjWizardRequested;
            _lezartFeladoJegyzekListaViewModel.KuldemenyListaRequested += LezartFeladoJegyzekListaViewModelKuldemenyListaRequested;
            _lezartFeladoJegyzekListaViewModel.SzallitasMegrendelesRequested += LezartFeladoJegyzekListaViewModelSzallitasMegrendelesRequested;
            CurrentView = _lezartFeladoJegyzekListaViewModel;
        }

        /// <summary>
        /// International twin of the handler above, with the same four subscriptions on the
        /// Nemzetkozi list.
        /// </summary>
        void _menuview_NemzetkoziLezartFeladoJegyzekSelected(object sender, EventArgs e)
        {
            _nemzetkoziLezartFeladoJegyzekListaViewModel = new NemzetkoziLezartFeladoJegyzekListaViewModel();
            _nemzetkoziLezartFeladoJegyzekListaViewModel.VisszaLepesRequested += NemzetkoziLezartFeladoJegyzekListaViewModelVisszaLepesRequested;
            _nemzetkoziLezartFeladoJegyzekListaViewModel.EfjWizardRequested += NemzetkoziLezartFeladoJegyzekListaViewModelEfjWizardRequested;
            _nemzetkoziLezartFeladoJegyzekListaViewModel.KuldemenyListaRequested += NemzetkoziLezartFeladoJegyzekListaViewModelKuldemenyListaRequested;
            _nemzetkoziLezartFeladoJegyzekListaViewModel.SzallitasMegrendelesRequested += NemzetkoziLezartFeladoJegyzekListaViewModelSzallitasMegrendelesRequested;
            CurrentView = _nemzetkoziLezartFeladoJegyzekListaViewModel;
        }

        /// <summary>
        /// Opens the SzallitasRendeles wizard for the entry currently selected in
        /// _lezartFeladoJegyzekListaViewModel, so that field must be non-null when the event fires.
        /// </summary>
        private void LezartFeladoJegyzekListaViewModelSzallitasMegrendelesRequested(object sender, EventArgs e)
        {
            _szallitasRendelesWizardViewModel = new SzallitasRendelesWizardViewModel(_lezartFeladoJegyzekListaViewModel.KivalasztottJegyzek, GlobalStatic.SzallitasRendelesMuvelet.Megrendeles, 3);
            _szallitasRendelesWizardViewModel.SzallitasMegrendelesWizViewModel.FinishEvent += SzallitasMegrendelesWizViewModel_Lfj_FinishEvent;
            // Cancel and finish share one handler, so either outcome lands back on the same list
            // instance.
            _szallitasRendelesWizardViewModel.SzallitasMegrendelesWizViewModel.CancelEvent += SzallitasMegrendelesWizViewModel_Lfj_FinishEvent;
            CurrentView = _szallitasRendelesWizardViewModel;
        }

        /// <summary>
        /// International twin; it reads KivalasztottJegyzek from the Nemzetkozi list, and finish
        /// and cancel both return to that list.
        /// </summary>
        private void NemzetkoziLezartFeladoJegyzekListaViewModelSzallitasMegrendelesRequested(object sender, EventArgs e)
        {
            _nemzetkoziSzallitasRendelesWizardViewModel = new NemzetkoziSzallitasRendelesWizardViewModel(_nemzetkoziLezartFeladoJegyzekListaViewModel.KivalasztottJegyzek, GlobalStatic.SzallitasRendelesMuvelet.Megrendeles, 3);
            _nemzetkoziSzallitasRendelesWizardViewModel.NemzetkoziSzallitasMegrendelesWizViewModel.FinishEvent += NemzetkoziSzallitasMegrendelesWizViewModel_Lfj_FinishEvent;
            _nemzetkoziSzallitasRendelesWizardViewModel.NemzetkoziSzallitasMegrendelesWizViewModel.CancelEvent += NemzetkoziSzallitasMegrendelesWizViewModel_Lfj_FinishEvent;
            CurrentView = _nemzetkoziSzallitasRendelesWizardViewModel;
        }

        /// <summary>
        /// Returns to the list instance that opened the wizard without rebuilding it. The path from
        /// KuldemenyLista differs: its finish handler builds a new KuldemenyListaViewModel instead.
        /// </summary>
        private void SzallitasMegrendelesWizViewModel_Lfj_FinishEvent(object o, EventArgs e)
        {
            CurrentView = _lezartFeladoJegyzekListaViewModel;            
        }

        /// <summary>
        /// International twin; reached on both finish and cancel.
        /// </summary>
        private void NemzetkoziSzallitasMegrendelesWizViewModel_Lfj_FinishEvent(object o, EventArgs e)
        {
            CurrentView = _nemzetkoziLezartFeladoJegyzekListaViewModel;
        }

        /// <summary>
        /// A new KeresesViewModel is built on each selection; its three events lead to
        /// UfRendelkezes, to export, or back to the menu.
        /// </summary>
        void _menuview_KeresesSelected(object sender, EventArgs e)
        {
            _keresesViewModel = new KeresesViewModel();
            _keresesViewModel.UgyfelRendelkezesRequested += KeresesViewModelUgyfelRendelkezesRequested;
            _keresesViewModel.ExportRequested += KeresesViewModelExportRequested;
            _keresesViewModel.Visszalepes += KeresesViewModelVisszalepes;
            CurrentView = _keresesViewModel;
        }

        /// <summary>
        /// International twin of the search entry, with the same three subscriptions.
        /// </summary>
        void _menuview_NemzetkoziKeresesSelected(object sender, EventArgs e)
        {
            _nemzetkoziKeresesViewModel = new NemzetkoziKeresesViewModel();            
            _nemzetkoziKeresesViewModel.UgyfelRendelkezesRequested += NemzetkoziKeresesViewModelUgyfelRendelkezesRequested;            
            _nemzetkoziKeresesViewModel.ExportRequested += NemzetkoziKeresesViewModelExportRequested;
            _nemzetkoziKeresesViewModel.Visszalepes += NemzetkoziKeresesViewModelVisszalepes;
            CurrentView = _nemzetkoziKeresesViewModel;
        }

        /// <summary>
        /// Only the found Kuldemenyek go to the export tile here. The entry from KuldemenyLista
        /// also passes FeladoJegyzek and true, and it subscribes a different back handler.
        /// </summary>
        private void KeresesViewModelExportRequested(object sender, KeresesViewModel.TalalatiListaEventArgs e)
        {
            _kuldemenyExpImpTileViewModel = new ucKuldemenyExpImpTileViewModel(e.Kuldemenyek);            
            // This back handler returns to the search screen. The same field filled from
            // KuldemenyLista gets KuldemenyExpImpTileViewModelVisszalepes instead, which reloads
            // the list.
            _kuldemenyExpImpTileViewModel.Visszalepes += KuldemenyExpImpTileViewModelVisszalepesKereses;
            CurrentView = _kuldemenyExpImpTileViewModel;
        }

        /// <summary>
        /// International twin; the tile goes into _NemzetkozikuldemenyExpImpTileViewModel.
        /// </summary>
        private void NemzetkoziKeresesViewModelExportRequested(object sender, NemzetkoziKeresesViewModel.TalalatiListaEventArgs e)
        {
            _NemzetkozikuldemenyExpImpTileViewModel = new ucNemzetkoziKuldemenyExpImpTileViewModel(e.Kuldemenyek);
            _NemzetkozikuldemenyExpImpTileViewModel.Visszalepes += NemzetkoziKuldemenyExpImpTileViewModelVisszalepesKereses;
            CurrentView = _NemzetkozikuldemenyExpImpTileViewModel;
        }

        /// <summary>
        /// Unsubscribes first, so the released tile's event no longer points back at this class. It
        /// then returns to the search view still held in _keresesViewModel.
        /// </summary>
        private void KuldemenyExpImpTileViewModelVisszalepesKereses(object sender, EventArgs e)
        {
            _kuldemenyExpImpTileViewModel.Visszalepes -= KuldemenyExpImpTileViewModelVisszalepesKereses;            
            CurrentView = _keresesViewModel;
            // Cleared without Dispose; the next export request creates a new tile.
            _kuldemenyExpImpTileViewModel = null;
        }

        /// <summary>
        /// International twin, returning to _nemzetkoziKeresesViewModel.
        /// </summary>
        private void NemzetkoziKuldemenyExpImpTileViewModelVisszalepesKereses(object sender, EventArgs e)
        {
            _NemzetkozikuldemenyExpImpTileViewModel.Visszalepes -= NemzetkoziKuldemenyExpImpTileViewModelVisszalepesKereses;
            CurrentView = _nemzetkoziKeresesViewModel;
            _NemzetkozikuldemenyExpImpTileViewModel = null;
        }

        /// <summary>
        /// Opens UfRendelkezes for the single shipment selected in the search results.
        /// </summary>
        private void KeresesViewModelUgyfelRendelkezesRequested(object sender, KeresesViewModel.UgyfelRendelkezesEventArgs e)
        {
            _ufRendelkezesViewModel = new UfRendelkezesViewModel(e.KivalasztottKuldemeny);
            _ufRendelkezesViewModel.Visszalepes += UfRendelkezesViewModelVisszalepes;
            CurrentView = _ufRendelkezesViewModel;
        }

        /// <summary>
        /// International twin, taking the selected shipment from the Nemzetkozi search args.
        /// </summary>
        private void NemzetkoziKeresesViewModelUgyfelRendelkezesRequested(object sender, NemzetkoziKeresesViewModel.UgyfelRendelkezesEventArgs e)
        {
            _nemzetkoziUfRendelkezesViewModel = new NemzetkoziUfRendelkezesViewModel(e.KivalasztottKuldemeny);
            _nemzetkoziUfRendelkezesViewModel.Visszalepes += NemzetkoziUfRendelkezesViewModelVisszalepes;
            CurrentView = _nemzetkoziUfRendelkezesViewModel;
        }

        /// <summary>
        /// Back from UfRendelkezes when it was opened from search: unsubscribe, return to search,
        /// then dispose.
        /// </summary>
        private void UfRendelkezesViewModelVisszalepes(object sender, EventArgs e)
        {
            _ufRendelkezesViewModel.Visszalepes -= UfRendelkezesViewModelVisszalepes;
            CurrentView = _keresesViewModel;
            // Dispose runs after CurrentView has moved to the search view, so the current view is
            // never the disposed instance.
            _ufRendelkezesViewModel.Dispose();
            _ufRendelkezesViewModel = null;
        }

        /// <summary>
        /// International twin of the back step above, with the same order of unsubscribe, view
        /// switch, Dispose and null.
        /// </summary>
        private void NemzetkoziUfRendelkezesViewModelVisszalepes(object sender, EventArgs e)
        {
            _nemzetkoziUfRendelkezesViewModel.Visszalepes -= NemzetkoziUfRendelkezesViewModelVisszalepes;
            CurrentView = _nemzetkoziKeresesViewModel;
            _nemzetkoziUfRendelkezesViewModel.Dispose();
            _nemzetkoziUfRendelkezesViewModel = null;
        }

        /// <summary>
        /// Leaving search for the menu disposes the search view model; the next menu selection
        /// builds a new one in _menuview_KeresesSelected.
        /// </summary>
        private void KeresesViewModelVisszalepes(object sender, EventArgs e)
        {
            _keresesViewModel.Visszalepes -= KeresesViewModelVisszalepes;            
            CurrentView = _menuViewModel;
            _keresesViewModel.Dispose();
            _keresesViewModel = null;
        }

        /// <summary>
        /// International twin; returns to the shared menu instance.
        /// </summary>
        private void NemzetkoziKeresesViewModelVisszalepes(object sender, EventArgs e)
        {
            _nemzetkoziKeresesViewModel.Visszalepes -= NemzetkoziKeresesViewModelVisszalepes;
            CurrentView = _menuViewModel;
            _nemzetkoziKeresesViewModel.Dispose();
            _nemzetkoziKeresesViewModel = null;
        }

        /// <summary>
        /// International EFJ wizard for the entry selected in the Nemzetkozi list. `as` yields null
        /// when e.Generator is not a NemzetkoziGenerator, and that null is passed on unchanged.
        /// </summary>
        void NemzetkoziLezartFeladoJegyzekListaViewModelEfjWizardRequested(object sender, WizardRequestedEventArgs e)
        {
            // The cast gives the null first argument a compile-time type, so overload resolution
            // uses the constructor parameter of type EfjKuldesBeallitas.
            _nemzetkoziEfjGeneratorViewModel = new NemzetkoziEfjGeneratorViewModel((EfjKuldesBeallitas)null, _nemzetkoziLezartFeladoJegyzekListaViewModel.KivalasztottJegyzek, e.Generator as NemzetkoziGenerator);
            _nemzetkoziEfjGeneratorViewModel.FinishEvent += NemzetkoziEfjGeneratorViewModelFinishEvent;
            _nemzetkoziEfjGeneratorViewModel.CancelEvent += NemzetkoziEfjGeneratorViewModelCancelEvent;
            CurrentView = _nemzetkoziEfjGeneratorViewModel;
        }

        /// <summary>
        /// Domestic EFJ wizard for the entry selected in _lezartFeladoJegyzekListaViewModel; `as
        /// Generator` passes null when the generator has another type.
        /// </summary>
        void LezartFeladoJegyzekListaViewModelEfjWizardRequested(object sender, WizardRequestedEventArgs e)
        {
            _efjGeneratorViewModel = new EfjGeneratorViewModel((EfjKuldesBeallitas)null, _lezartFeladoJegyzekListaViewModel.KivalasztottJegyzek, e.Generator as Generator);
            _efjGeneratorViewModel.FinishEvent += EfjGeneratorViewModelFinishEvent;
            _efjGeneratorViewModel.CancelEvent += EfjGeneratorViewModelCancelEvent;
            CurrentView = _efjGeneratorViewModel;
        }

        /// <summary>
        /// Cancel and finish act the same: both handlers are detached so neither fires again for
        /// this wizard instance, and the list that opened it becomes current again.
        /// </summary>
        void EfjGeneratorViewModelCancelEvent(object o, EventArgs e)
        {
            _efjGeneratorViewModel.FinishEvent -= EfjGeneratorViewModelFinishEvent;
            _efjGeneratorViewModel.CancelEvent -= EfjGeneratorViewModelCancelEvent;
            CurrentView = _lezartFeladoJegyzekListaViewModel;

        }

        /// <summary>
        /// Same steps as the cancel handler. The wizard instance stays in _efjGeneratorViewModel
        /// until the next request replaces it.
        /// </summary>
        void EfjGeneratorViewModelFinishEvent(object o, EventArgs e)
        {
            _efjGeneratorViewModel.FinishEvent -= EfjGeneratorViewModelFinishEvent;
            _efjGeneratorViewModel.CancelEvent -= EfjGeneratorViewModelCancelEvent;
            CurrentView = _lezartFeladoJegyzekListaViewModel;

        }

        /// <summary>
        /// International twin of the cancel step, returning to the Nemzetkozi list.
        /// </summary>
        void NemzetkoziEfjGeneratorViewModelCancelEvent(object o, EventArgs e)
        {
            _nemzetkoziEfjGeneratorViewModel.FinishEvent -= NemzetkoziEfjGeneratorViewModelFinishEvent;
            _nemzetkoziEfjGeneratorViewModel.CancelEvent -= NemzetkoziEfjGeneratorViewModelCancelEvent;
            CurrentView = _nemzetkoziLezartFeladoJegyzekListaViewModel;

        }

        /// <summary>
        /// International twin of the finish step; it detaches both handlers before switching the
        /// view.
        /// </summary>
        void NemzetkoziEfjGeneratorViewModelFinishEvent(object o, EventArgs e)
        {
            _nemzetkoziEfjGeneratorViewModel.FinishEvent -= NemzetkoziEfjGeneratorViewModelFinishEvent;
            _nemzetkoziEfjGeneratorViewModel.CancelEvent -= NemzetkoziEfjGeneratorViewModelCancelEvent;
            CurrentView = _nemzetkoziLezartFeladoJegyzekListaViewModel;
        }

        /// <summary>
        /// Detaches the back, KuldemenyLista and EFJ wizard handlers, returns to the menu and
        /// disposes the list. A new list is created on the next menu selection.
        /// </summary>
        void LezartFeladoJegyzekListaViewModelVisszaLepesRequested(object sender, EventArgs e)
        {
            _lezartFeladoJegyzekListaViewModel.VisszaLepesRequested -= LezartFeladoJegyzekListaViewModelVisszaLepesRequested;
            _lezartFeladoJegyzekListaViewModel.KuldemenyListaRequested -= LezartFeladoJegyzekListaViewModelKuldemenyListaRequested;
            _lezartFeladoJegyzekListaViewModel.EfjWizardRequested -= LezartFeladoJegyzekListaViewModelEfjWizardRequested;
            CurrentView = _menuViewModel;
            // Disposed after the view switch, as in the other back handlers, so CurrentView never
            // holds a disposed list.
            _lezartFeladoJegyzekListaViewModel.Dispose();
            _lezartFeladoJegyzekListaViewModel = null;
        }

        /// <summary>
        /// International twin; the same three handlers are detached before the Dispose.
        /// </summary>
        void NemzetkoziLezartFeladoJegyzekListaViewModelVisszaLepesRequested(object sender, EventArgs e)
        {
            _nemzetkoziLezartFeladoJegyzekListaViewModel.VisszaLepesRequested -= NemzetkoziLezartFeladoJegyzekListaViewModelVisszaLepesRequested;
            _nemzetkoziLezartFeladoJegyzekListaViewModel.KuldemenyListaRequested -= NemzetkoziLezartFeladoJegyzekListaViewModelKuldemenyListaRequested;
            _nemzetkoziLezartFeladoJegyzekListaViewModel.EfjWizardRequested -= NemzetkoziLezartFeladoJegyzekListaViewModelEfjWizardRequested;
            CurrentView = _menuViewModel;
            _nemzetkoziLezartFeladoJegyzekListaViewModel.Dispose();
            _nemzetkoziLezartFeladoJegyzekListaViewModel = null;
        }

        /// <summary>
        /// Opens KuldemenyLista for the Feladojegyzek carried in the event args, not for the list's
        /// KivalasztottJegyzek. Its four events lead back, to the SzallitasRendeles wizard, to
        /// UfRendelkezes, or to export/import.
        /// </summary>
        void LezartFeladoJegyzekListaViewModelKuldemenyListaRequested(object sender, FeladojegyzekEventArgs e)
        {
            _kuldemenyListaViewModel = new KuldemenyListaViewModel(e.Feladojegyzek, true);
            _kuldemenyListaViewModel.ExitRequested += KuldemenyListaViewModelExitRequested;
            _kuldemenyListaViewModel.SzallitasMegrendelesRequested += KuldemenyListaViewModelSzallitasMegrendelesRequested;
            _kuldemenyListaViewModel.UgyfelRendelkezesRequested += KuldemenyListaViewModelUgyfelRendelkezesRequested;
            _kuldemenyListaViewModel.ExportImportRequested += KuldemenyListaViewModelExportImportRequested;
            CurrentView = _kuldemenyListaViewModel;
        }

        /// <summary>
        /// International twin; its event args type is NemzetkoziFeladojegyzekEventArgs.
        /// </summary>
        void NemzetkoziLezartFeladoJegyzekListaViewModelKuldemenyListaRequested(object sender, NemzetkoziFeladojegyzekEventArgs e)
        {
            _nemzetkoziKuldemenyListaViewModel = new NemzetkoziKuldemenyListaViewModel(e.Feladojegyzek, true);
            _nemzetkoziKuldemenyListaViewModel.ExitRequested += NemzetkoziKuldemenyListaViewModelExitRequested;
            _nemzetkoziKuldemenyListaViewModel.SzallitasMegrendelesRequested += NemzetkoziKuldemenyListaViewModelSzallitasMegrendelesRequested;
            _nemzetkoziKuldemenyListaViewModel.UgyfelRendelkezesRequested += NemzetkoziKuldemenyListaViewModelUgyfelRendelkezesRequested;
            _nemzetkoziKuldemenyListaViewModel.ExportImportRequested += NemzetkoziKuldemenyListaViewModelExportImportRequested;
            CurrentView = _nemzetkoziKuldemenyListaViewModel;
        }

        /// <summary>
        /// Opens the export tile with both Kuldemenyek and FeladoJegyzek from the event. Its back
        /// handler reloads KuldemenyLista afterwards.
        /// </summary>
        void KuldemenyListaViewModelExportImportRequested(object sender, KuldemenyListaViewModel.KuldemenyListaEventArgs e)
        {
            _kuldemenyExpImpTileViewModel = new ucKuldemenyExpImpTileViewModel(e.Kuldemenyek, e.FeladoJegyzek, true);
            _kuldemenyExpImpTileViewModel.Visszalepes += KuldemenyExpImpTileViewModelVisszalepes; 
            CurrentView = _kuldemenyExpImpTileViewModel;
        }

        /// <summary>
        /// International twin; the tile goes into the same _NemzetkozikuldemenyExpImpTileViewModel
        /// field used by the Nemzetkozi search path.
        /// </summary>
        void NemzetkoziKuldemenyListaViewModelExportImportRequested(object sender, NemzetkoziKuldemenyListaViewModel.KuldemenyListaEventArgs e)
        {
            _NemzetkozikuldemenyExpImpTileViewModel = new ucNemzetkoziKuldemenyExpImpTileViewModel(e.Kuldemenyek, e.FeladoJegyzek, true);
            _NemzetkozikuldemenyExpImpTileViewModel.Visszalepes += NemzetkoziKuldemenyExpImpTileViewModelVisszalepes;
            CurrentView = _NemzetkozikuldemenyExpImpTileViewModel;
        }


        /// <summary>
        /// Calls LoadKuldemenyek(true) on the list before showing it again, so the list shows the
        /// data after export/import. This needs _kuldemenyListaViewModel to still be the instance
        /// that opened the tile.
        /// </summary>
        private void KuldemenyExpImpTileViewModelVisszalepes(object sender, EventArgs e)
        {
            _kuldemenyExpImpTileViewModel.Visszalepes -= KuldemenyExpImpTileViewModelVisszalepes;
            _kuldemenyListaViewModel.LoadKuldemenyek(true);
            CurrentView = _kuldemenyListaViewModel;
            _kuldemenyExpImpTileViewModel = null;
        }

        /// <summary>
        /// International twin; it reloads the Nemzetkozi list before making it current.
        /// </summary>
        private void NemzetkoziKuldemenyExpImpTileViewModelVisszalepes(object sender, EventArgs e)
        {
            _NemzetkozikuldemenyExpImpTileViewModel.Visszalepes -= NemzetkoziKuldemenyExpImpTileViewModelVisszalepes;
            _nemzetkoziKuldemenyListaViewModel.LoadKuldemenyek(true);
            CurrentView = _nemzetkoziKuldemenyListaViewModel;
            _NemzetkozikuldemenyExpImpTileViewModel = null;
        }

        /// <summary>
        /// A wizard opened from KuldemenyLista uses the list's FeladoJegyzek. Finish and cancel
        /// both go to SzallitasMegrendelesWizViewModel_FinishEvent, which builds a new list rather
        /// than returning to this one.
        /// </summary>
        void KuldemenyListaViewModelSzallitasMegrendelesRequested(object sender, EventArgs e)
        {
            _szallitasRendelesWizardViewModel = new SzallitasRendelesWizardViewModel(_kuldemenyListaViewModel.FeladoJegyzek, GlobalStatic.SzallitasRendelesMuvelet.Megrendeles, 3);
            _szallitasRendelesWizardViewModel.SzallitasMegrendelesWizViewModel.FinishEvent += SzallitasMegrendelesWizViewModel_FinishEvent;
            _szallitasRendelesWizardViewModel.SzallitasMegrendelesWizViewModel.CancelEvent += SzallitasMegrendelesWizViewModel_FinishEvent;
            CurrentView = _szallitasRendelesWizardViewModel;
        }

        /// <summary>
        /// International twin; both wizard events go to
        /// NemzetkoziSzallitasMegrendelesWizViewModel_FinishEvent.
        /// </summary>
        void NemzetkoziKuldemenyListaViewModelSzallitasMegrendelesRequested(object sender, EventArgs e)
        {
            _nemzetkoziSzallitasRendelesWizardViewModel = new NemzetkoziSzallitasRendelesWizardViewModel(_nemzetkoziKuldemenyListaViewModel.FeladoJegyzek, GlobalStatic.SzallitasRendelesMuvelet.Megrendeles, 3);
            _nemzetkoziSzallitasRendelesWizardViewModel.NemzetkoziSzallitasMegrendelesWizViewModel.FinishEvent += NemzetkoziSzallitasMegrendelesWizViewModel_FinishEvent;
            _nemzetkoziSzallitasRendelesWizardViewModel.NemzetkoziSzallitasMegrendelesWizViewModel.CancelEvent += NemzetkoziSzallitasMegrendelesWizViewModel_FinishEvent;
            CurrentView = _nemzetkoziSzallitasRendelesWizardViewModel;
        }

        /// <summary>
        /// Runs on both finish and cancel. It wires the same four events as
        /// LezartFeladoJegyzekListaViewModelKuldemenyListaRequested, so the new list behaves like
        /// one opened from LezartFeladoJegyzekListaViewModel, and its exit returns there.
        /// </summary>
        private void SzallitasMegrendelesWizViewModel_FinishEvent(object o, EventArgs e)
        {
            // The previous shipment list instance is overwritten here. Exit, ordering, export/import
            // and customer-instruction navigation are attached to the new instance.
            _kuldemenyListaViewModel = new KuldemenyListaViewModel(_szallitasRendelesWizardViewModel.Jegyzek, true);
            _kuldemenyListaViewModel.ExitRequested += KuldemenyListaViewModelExitRequested;
            _kuldemenyListaViewModel.SzallitasMegrendelesRequested += KuldemenyListaViewModelSzallitasMegrendelesRequested;
            _kuldemenyListaViewModel.UgyfelRendelkezesRequested += KuldemenyListaViewModelUgyfelRendelkezesRequested;
            _kuldemenyListaViewModel.ExportImportRequested += KuldemenyListaViewModelExportImportRequested;
            CurrentView = _kuldemenyListaViewModel;
        }

        /// <summary>
        /// Also reached on cancel, since both wizard events are bound to this handler.
        /// </summary>
        private void NemzetkoziSzallitasMegrendelesWizViewModel_FinishEvent(object o, EventArgs e)
        {
            // This overwrites the earlier international shipment list with a new one built from
            // the wizard's list. Exit, ordering, export/import and customer-instruction navigation
            // are attached to it.
            _nemzetkoziKuldemenyListaViewModel = new NemzetkoziKuldemenyListaViewModel(_nemzetkoziSzallitasRendelesWizardViewModel.Jegyzek, true);
            _nemzetkoziKuldemenyListaViewModel.ExitRequested += NemzetkoziKuldemenyListaViewModelExitRequested;
            _nemzetkoziKuldemenyListaViewModel.SzallitasMegrendelesRequested += NemzetkoziKuldemenyListaViewModelSzallitasMegrendelesRequested;
            _nemzetkoziKuldemenyListaViewModel.UgyfelRendelkezesRequested += NemzetkoziKuldemenyListaViewModelUgyfelRendelkezesRequested;
            _nemzetkoziKuldemenyListaViewModel.ExportImportRequested += NemzetkoziKuldemenyListaViewModelExportImportRequested;
            CurrentView = _nemzetkoziKuldemenyListaViewModel;
        }

        /// <summary>
        /// The list raises the same KeresesViewModel.UgyfelRendelkezesEventArgs type as the search
        /// screen. The back handler bound here returns to the list instead of the search.
        /// </summary>
        void KuldemenyListaViewModelUgyfelRendelkezesRequested(object sender, KeresesViewModel.UgyfelRendelkezesEventArgs e)
        {
            _ufRendelkezesViewModel = new UfRendelkezesViewModel(e.KivalasztottKuldemeny);
            _ufRendelkezesViewModel.Visszalepes += UfRendelkezesViewModelVisszalepesKuldemenylistarol;
            CurrentView = _ufRendelkezesViewModel;
        }

        /// <summary>
        /// International twin, using NemzetkoziKeresesViewModel.UgyfelRendelkezesEventArgs.
        /// </summary>
        void NemzetkoziKuldemenyListaViewModelUgyfelRendelkezesRequested(object sender, NemzetkoziKeresesViewModel.UgyfelRendelkezesEventArgs e)
        {
            _nemzetkoziUfRendelkezesViewModel = new NemzetkoziUfRendelkezesViewModel(e.KivalasztottKuldemeny);
            _nemzetkoziUfRendelkezesViewModel.Visszalepes += NemzetkoziUfRendelkezesViewModelVisszalepesKuldemenylistarol;
            CurrentView = _nemzetkoziUfRendelkezesViewModel;
        }

        /// <summary>
        /// Returns to whichever KuldemenyLista instance the field holds at that moment, then clears
        /// the UfRendelkezes reference.
        /// </summary>
        private void UfRendelkezesViewModelVisszalepesKuldemenylistarol(object sender, EventArgs e)
        {
            CurrentView = _kuldemenyListaViewModel;
            _ufRendelkezesViewModel = null;
        }

        /// <summary>
        /// International twin, returning to _nemzetkoziKuldemenyListaViewModel.
        /// </summary>
        private void NemzetkoziUfRendelkezesViewModelVisszalepesKuldemenylistarol(object sender, EventArgs e)
        {
            CurrentView = _nemzetkoziKuldemenyListaViewModel;
            _nemzetkoziUfRendelkezesViewModel = null;
        }

        /// <summary>
        /// Back from KuldemenyLista goes to the LezartFeladoJegyzek list held in its field.
        /// ExitRequested is detached before the list is disposed and cleared.
        /// </summary>
        void KuldemenyListaViewModelExitRequested(object sender, EventArgs e)
        {
            _kuldemenyListaViewModel.ExitRequested -= KuldemenyListaViewModelExitRequested;
            CurrentView = _lezartFeladoJegyzekListaViewModel;
            _kuldemenyListaViewModel.Dispose();
            _kuldemenyListaViewModel = null;
        }

        /// <summary>
        /// International twin; returns to _nemzetkoziLezartFeladoJegyzekListaViewModel before
        /// disposing the Nemzetkozi list.
        /// </summary>
        void NemzetkoziKuldemenyListaViewModelExitRequested(object sender, EventArgs e)
        {
            _nemzetkoziKuldemenyListaViewModel.ExitRequested -= NemzetkoziKuldemenyListaViewModelExitRequested;
            CurrentView = _nemzetkoziLezartFeladoJegyzekListaViewModel;
            _nemzetkoziKuldemenyListaViewModel.Dispose();
            _nemzetkoziKuldemenyListaViewModel = null;
        }




    }
}
