/*
 * Hosts the international-partner export/import tile and switches its CurrentView between the
 * export/import view model and a structure editor. The export/import view model is created once
 * and shown first. Its Szerkezet event opens the editor, and the editor's Rendben event disposes
 * it, makes the export/import view model reread the structure and shows that view model again. Its
 * ProcessEnd and Visszalepes events are passed on as this tile's own events. Handlers on the
 * export/import view model stay attached only while it is the current view.
 */
namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
    class ucNemzetkoziPartnerExpImpTileViewModel : MenuViewModelBase
    {
        private readonly ucNemzetkoziPartnerTorzsExpImpViewModel _nemzetkoziPartnerExportImportViewModel;
        private ucNemzetkoziPartnerImportSzerkezetViewModel _nemzetkoziPartnerImportSzerkezetViewModel;

        public ucNemzetkoziPartnerExpImpTileViewModel()
        {
            _nemzetkoziPartnerExportImportViewModel = new ucNemzetkoziPartnerTorzsExpImpViewModel();
            AddEventHandlers_PartnerExportImportViewModel();
            CurrentView = _nemzetkoziPartnerExportImportViewModel;
        }

        /// <summary>
        /// Exceptions are swallowed, so this can be called from any handler without failing.
        /// Removing a handler that is not attached does nothing for C# events.
        /// </summary>
        public void RemoveEventHandlers_PartnerExportImportViewModel()
        {
            try
            {
                _nemzetkoziPartnerExportImportViewModel.Szerkezet -= NemzetkoziPartnerExportImportViewModelSzerkezetEventHandler;
                _nemzetkoziPartnerExportImportViewModel.Visszalepes -= NemzetkoziPartnerExportImportViewModelVisszalepesEventHandler;
                _nemzetkoziPartnerExportImportViewModel.ProcessEnd -= NemzetkoziPartnerExportImportViewModelProcessEndEventHandler;
            }
            catch { }
        }

        /// <summary>
        /// Must be paired with RemoveEventHandlers_PartnerExportImportViewModel, because adding the
        /// handlers twice without removing them would run each handler twice per event.
        /// </summary>
        public void AddEventHandlers_PartnerExportImportViewModel()
        {
            _nemzetkoziPartnerExportImportViewModel.Szerkezet += NemzetkoziPartnerExportImportViewModelSzerkezetEventHandler;
            _nemzetkoziPartnerExportImportViewModel.Visszalepes += NemzetkoziPartnerExportImportViewModelVisszalepesEventHandler;
            _nemzetkoziPartnerExportImportViewModel.ProcessEnd += NemzetkoziPartnerExportImportViewModelProcessEndEventHandler;
        }

        /// <summary>
        /// The handlers are removed before forwarding, so once the process ends, further events
        /// from the export/import view model no longer reach this tile.
        /// </summary>
        private void NemzetkoziPartnerExportImportViewModelProcessEndEventHandler(object source, ucNemzetkoziPartnerTorzsExpImpViewModel.ProcessEndEventArgs e)
        {
            // egyelőre nem csinálunk semmit, csak továbbadjuk

            RemoveEventHandlers_PartnerExportImportViewModel();

            OnImportalasParameterekOsszeallitasaMegtortent(e);
        }
        private void NemzetkoziPartnerExportImportViewModelVisszalepesEventHandler(object sender, System.EventArgs e)
        {
            // egyelőre nem csinálunk semmit, csak továbbadjuk

            RemoveEventHandlers_PartnerExportImportViewModel();

            OnVisszalepes();
        }
        /// <summary>
        /// The editor receives the structure carried by the event. The export/import handlers are
        /// detached while the editor is shown and are reattached in the Rendben handler.
        /// </summary>
        private void NemzetkoziPartnerExportImportViewModelSzerkezetEventHandler(object sender, ucNemzetkoziPartnerTorzsExpImpViewModel.PartnerImportSzerkezetEventArgs e)
        {
            _nemzetkoziPartnerImportSzerkezetViewModel = new ucNemzetkoziPartnerImportSzerkezetViewModel();

            _nemzetkoziPartnerImportSzerkezetViewModel = new ucNemzetkoziPartnerImportSzerkezetViewModel(e.PartnerImportSzerkezet);
            _nemzetkoziPartnerImportSzerkezetViewModel.Rendben += NemzetkoziPartnerImportSzerkezetViewModelRendbenEventHandler;
            RemoveEventHandlers_PartnerExportImportViewModel();
            CurrentView = _nemzetkoziPartnerImportSzerkezetViewModel;
        }

        /// <summary>
        /// The order matters here. The editor is unsubscribed and disposed before the export/import
        /// view model rereads the structure, and that view model's handlers are reattached before
        /// it becomes the current view again.
        /// </summary>
        private void NemzetkoziPartnerImportSzerkezetViewModelRendbenEventHandler(object sender, System.EventArgs e)
        {
            _nemzetkoziPartnerImportSzerkezetViewModel.Rendben -= NemzetkoziPartnerImportSzerkezetViewModelRendbenEventHandler;
            _nemzetkoziPartnerImportSzerkezetViewModel.Dispose();
            _nemzetkoziPartnerImportSzerkezetViewModel = null;
            _nemzetkoziPartnerExportImportViewModel.PartnerImportSzerkezetFelolvasasa();

            AddEventHandlers_PartnerExportImportViewModel();
            CurrentView = _nemzetkoziPartnerExportImportViewModel;
        }

        #region Események továbbadása
        public event System.EventHandler Visszalepes;
        /// <summary>
        /// Raises Visszalepes with this tile as the sender, and does nothing when no one has
        /// subscribed.
        /// </summary>
        protected void OnVisszalepes()
        {
            if (Visszalepes != null)
            {
                Visszalepes(this, System.EventArgs.Empty);
            }
        }

        public event ucNemzetkoziPartnerTorzsExpImpViewModel.ProcessEndEventHandler ImportalasParameterekOsszeallitasaMegtortent;
        protected void OnImportalasParameterekOsszeallitasaMegtortent(ucNemzetkoziPartnerTorzsExpImpViewModel.ProcessEndEventArgs e)
        {
            if (ImportalasParameterekOsszeallitasaMegtortent != null)
            {
                ImportalasParameterekOsszeallitasaMegtortent(this, e);
            }
        }
        #endregion
    }
}
