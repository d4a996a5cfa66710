/*
 * Drives navigation inside the directory tile. It starts on the menu view model and subscribes to
 * its two selection events. On a selection it builds a new wrapper, reloads its address data, sets
 * the application's tile header from a localized string and shows the wrapper. When the wrapper's
 * inner view model raises Vissza, the handler unsubscribes, disposes the wrapper, clears the field
 * and shows the menu again. The menu lives as long as this tile; a wrapper lives for one visit.
 */
using System;
using Cimiratkitolto.Gui.View;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Gui.ViewModel
{
    class CimtarTileViewModel : MenuViewModelBase
    {
        /// <summary>
        /// Created once and reused whenever the user comes back from a partner list.
        /// </summary>
        private readonly CimtarMenuViewModel _menuView;
        /// <summary>
        /// Holds a value only while the partner list is shown; the Vissza handler sets it back to
        /// null.
        /// </summary>
        private PartnerekWrapperViewModel _partnerekView;
        private NemzetkoziPartnerekWrapperViewModel _nemzetkoziPartnerekView;

        public CimtarTileViewModel()
        {
            this._menuView = new CimtarMenuViewModel();
            this._menuView.PartnerekSelected += _menuView_PartnerekSelected;
            this._menuView.NemzetkoziPartnerekSelected += _menuView_NemzetkoziPartnerekSelected;
            // The menu is the first view the tile shows.
            this.CurrentView = this._menuView;
        }

        void _menuView_NemzetkoziPartnerekSelected(object sender, EventArgs e)
        {
            // A fresh wrapper is built on every selection, so the list always starts from reloaded
            // data.
            this._nemzetkoziPartnerekView = new NemzetkoziPartnerekWrapperViewModel();
            this._nemzetkoziPartnerekView.PartnerekViewModel.ReloadCimadatok();
            // The Vissza subscription is removed in the handler below before the wrapper is
            // disposed.
            this._nemzetkoziPartnerekView.PartnerekViewModel.Vissza += NemzetkoziPartnerekViewModel_Vissza;
            App.Current.ActiveTileHeader = Lokalizacio.Instance.GetUIString("NEMZETKOZI_PARTNEREK");
            this.CurrentView = this._nemzetkoziPartnerekView;
        }

        void _menuView_PartnerekSelected(object sender, EventArgs e)
        {
            this._partnerekView = new PartnerekWrapperViewModel();
            this._partnerekView.PartnerekViewModel.ReloadCimadatok();
            this._partnerekView.PartnerekViewModel.Vissza += PartnerekViewModel_Vissza;
            // The header is set before the view switches, so the new list appears under its own
            // title.
            App.Current.ActiveTileHeader = Lokalizacio.Instance.GetUIString("PARTNEREK");
            this.CurrentView = this._partnerekView;
        }

        private void PartnerekViewModel_Vissza(object sender, EventArgs e)
        {
            // Unsubscribing first means the disposed wrapper holds no reference back to this tile.
            this._partnerekView.PartnerekViewModel.Vissza -= this.PartnerekViewModel_Vissza;
            this._partnerekView.Dispose();
            this._partnerekView = null;
            this.CurrentView = this._menuView;
        }

        private void NemzetkoziPartnerekViewModel_Vissza(object sender, EventArgs e)
        {
            this._nemzetkoziPartnerekView.PartnerekViewModel.Vissza -= this.NemzetkoziPartnerekViewModel_Vissza;
            this._nemzetkoziPartnerekView.Dispose();
            this._nemzetkoziPartnerekView = null;
            this.CurrentView = this._menuView;
        }
    }
}
