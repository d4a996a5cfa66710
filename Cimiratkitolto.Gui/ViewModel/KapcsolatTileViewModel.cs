/*
 * Navigates the contact tile between its menu and one sub-view at a time. The constructor builds
 * the menu once and subscribes to its five selection events. Each selection handler creates a new
 * sub-view, subscribes to its return event, usually sets App.Current.ActiveTileHeader, and makes
 * it CurrentView. The matching return handler puts the menu back and releases that sub-view.
 * CurrentView and the tile header are the shared state every handler writes.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using System;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// Hosts the contact menu and swaps in one sub-view at a time. Each back or finish handler
    /// returns to _menuView, unsubscribes, disposes the sub-view and clears its field.
    /// </summary>
    class KapcsolatTileViewModel : MenuViewModelBase
    {
        /// <summary>
        /// Built once and kept for the tile's lifetime, so menu state survives trips into
        /// sub-views. The sub-view fields below are set by a selection handler and are null again
        /// once its return handler has run.
        /// </summary>
        private readonly KapcsolatMenuViewModel _menuView;
        private Dijlekerdezes1ViewModel _dijlekView;
        private NemzetkoziDijlekerdezesViewModel _nemzetkozidijlekView;
        private UgyfelFajlBetoltesViewModel _ugyfFajlBetoltesView;
        private UfSzolgMegkeresesViewModel _ugyfSzolgView;
        private SzallitasRendelesWizardViewModel _szallitasMegrendelesView;

        /// <summary>
        /// Captions are looked up once, when the tile is created.
        /// </summary>
        private readonly string sDijtablazat = Lokalizacio.Instance.GetUIString("DIJTABLAZAT");
        private readonly string sNemzetkoziDijtablazat = Lokalizacio.Instance.GetUIString("NEMZETKOZIDIJTABLAZAT");
        private readonly string sKapcsolat = Lokalizacio.Instance.GetUIString("KAPCSOLAT");
        private readonly string sUgyfSzolgMegkereses = Lokalizacio.Instance.GetUIString("UGYFELSZOLGALATI_MEGKERESES");
        /// <summary>
        /// This is placed between the contact caption and a sub-view caption in the tile header.
        /// </summary>
        private string sSzeparator = " / ";
        public KapcsolatTileViewModel()
        {
            // All menu events are wired before the menu becomes CurrentView, so the first
            // selection the user makes already reaches these handlers.
            _menuView = new KapcsolatMenuViewModel();
            _menuView.UgyfelFajlokBetolteseSelected += _menuView_UgyfelFajlokBetolteseSelected;
            _menuView.UgyfelSzolgSelected += _menuView_UgyfelSzolgSelected;
            _menuView.DijtablazatSelected += _menuView_DijtablazatSelected;
            _menuView.NemzetkoziDijtablazatSelected += _menuView_NemzetkoziDijtablazatSelected;
            _menuView.SzallitasRendelesSelected += _menuView_SzallitasRendelesSelected;
            CurrentView = _menuView;
        }

        private void _menuView_SzallitasRendelesSelected(object sender, EventArgs e)
        {
            // Shipment ordering needs at least one agreement active at the current time. Otherwise
            // an alert is shown and the menu stays.
            if (new UnitOfWorkLocalDb().JegyzekRepo.ListAktivMegallapodasok(DateTime.Now).Count == 0)
            {
                // The handler returns before touching any field, so CurrentView and
                // _szallitasMegrendelesView keep their previous values.
                MainWindow.Alert(new DialogParameters() { Content = Lokalizacio.Instance.GetUIString("NINCS_AKTIV_MEGALLAPODAS") });
                return;
            }

            // The wizard starts from a new, empty Feladojegyzek. Its events live on the inner
            // SzallitasMegrendelesWizViewModel rather than on the wrapper, so subscribing and
            // unsubscribing must both go through that property.
            Feladojegyzek fjegyzek = new Feladojegyzek();
            _szallitasMegrendelesView = new SzallitasRendelesWizardViewModel(fjegyzek, GlobalStatic.SzallitasRendelesMuvelet.KulonalloMegrendeles, 3);
            _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.CancelEvent += SzallitasMegrendelesWizViewModel_CancelEvent;
            // Finish and Cancel share one handler, because both simply return to the menu.
            _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.FinishEvent += SzallitasMegrendelesWizViewModel_CancelEvent;
            CurrentView = _szallitasMegrendelesView;
        }

        private void SzallitasMegrendelesWizViewModel_CancelEvent(object o, EventArgs e)
        {
            // The shipment selection handler does not set the header itself, but returning still
            // resets it to the plain contact caption.
            App.Current.ActiveTileHeader = sKapcsolat;
            CurrentView = _menuView;
            // Both subscriptions are removed before Dispose, so the disposed wizard cannot call
            // back into this tile.
            _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.CancelEvent -= SzallitasMegrendelesWizViewModel_CancelEvent;
            _szallitasMegrendelesView.SzallitasMegrendelesWizViewModel.FinishEvent -= SzallitasMegrendelesWizViewModel_CancelEvent;
            _szallitasMegrendelesView.Dispose();
            // Clearing the field drops the tile's reference to the disposed wizard until a new
            // shipment selection creates another one.
            _szallitasMegrendelesView = null;
        }

        private void _menuView_DijtablazatSelected(object sender, EventArgs e)
        {
            _dijlekView = new Dijlekerdezes1ViewModel();
            _dijlekView.BackSelected += _dijlekView_BackSelected;
            // The header reads "<KAPCSOLAT> / <DIJTABLAZAT>". Returning to the menu resets it to
            // the plain contact caption.
            App.Current.ActiveTileHeader = sKapcsolat + sSzeparator + sDijtablazat;
            CurrentView = _dijlekView;
        }

        private void _menuView_NemzetkoziDijtablazatSelected(object sender, EventArgs e)
        {
            _nemzetkozidijlekView = new NemzetkoziDijlekerdezesViewModel();
            _nemzetkozidijlekView.BackSelected += _nemzetkozidijlekView_BackSelected;
            App.Current.ActiveTileHeader = sKapcsolat + sSzeparator + sNemzetkoziDijtablazat;
            CurrentView = _nemzetkozidijlekView;
        }

        /// <summary>
        /// The menu becomes CurrentView before Dispose runs, so the view on screen is never a
        /// disposed one.
        /// </summary>
        private void _dijlekView_BackSelected(object sender, EventArgs e)
        {
            App.Current.ActiveTileHeader = sKapcsolat;
            CurrentView = _menuView;
            _dijlekView.BackSelected -= _dijlekView_BackSelected;
            _dijlekView.Dispose();
            _dijlekView = null;
        }

        /// <summary>
        /// This handler follows the same release order as the domestic rate table: header, view,
        /// unsubscribe, dispose, clear.
        /// </summary>
        private void _nemzetkozidijlekView_BackSelected(object sender, EventArgs e)
        {
            App.Current.ActiveTileHeader = sKapcsolat;
            CurrentView = _menuView;
            _nemzetkozidijlekView.BackSelected -= _nemzetkozidijlekView_BackSelected;
            _nemzetkozidijlekView.Dispose();
            _nemzetkozidijlekView = null;
        }

        /// <summary>
        /// Unlike the other sub-views, file loading leaves the tile header as it was when the menu
        /// was shown.
        /// </summary>
        private void _menuView_UgyfelFajlokBetolteseSelected(object sender, EventArgs e)
        {
            _ugyfFajlBetoltesView = new UgyfelFajlBetoltesViewModel();
            _ugyfFajlBetoltesView.VisszalepesRequested += _ugyfFajlBetoltesView_VisszalepesRequested;
            CurrentView = _ugyfFajlBetoltesView;
        }

        private void _ugyfFajlBetoltesView_VisszalepesRequested(object sender, EventArgs e)
        {
            // Here the handler unsubscribes before switching the view. The other handlers do it
            // after, and both orders end with the same state.
            _ugyfFajlBetoltesView.VisszalepesRequested -= _ugyfFajlBetoltesView_VisszalepesRequested;
            CurrentView = _menuView;
            _ugyfFajlBetoltesView.Dispose();
            _ugyfFajlBetoltesView = null;
        }

        private void _menuView_UgyfelSzolgSelected(object sender, EventArgs e)
        {
            // The customer-service view signals return through Visszalepes, not BackSelected or
            // VisszalepesRequested, so each sub-view type needs its own handler.
            _ugyfSzolgView = new UfSzolgMegkeresesViewModel();
            _ugyfSzolgView.Visszalepes += _ugyfSzolgView_Visszalepes;
            App.Current.ActiveTileHeader = sKapcsolat + sSzeparator + sUgyfSzolgMegkereses;
            CurrentView = _ugyfSzolgView;
        }

        private void _ugyfSzolgView_Visszalepes(object sender, EventArgs e)
        {
            _ugyfSzolgView.Visszalepes -= _ugyfSzolgView_Visszalepes;
            App.Current.ActiveTileHeader = sKapcsolat;
            CurrentView = _menuView;
            // Dispose comes after the unsubscribe and the view switch, so nothing still bound or
            // subscribed uses the view once it is released.
            _ugyfSzolgView.Dispose();
            _ugyfSzolgView = null;
        }
    }
}
