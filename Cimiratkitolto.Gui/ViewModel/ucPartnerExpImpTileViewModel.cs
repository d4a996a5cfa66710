/*
 * Switches its CurrentView between the partner export/import view model and a structure-editing
 * view model. It subscribes to three events of the export/import model at construction. On a
 * structure request it unsubscribes, shows a new structure model and waits for Rendben; then it
 * disposes that model, makes the export/import model reread the structure, resubscribes and
 * switches back. On ProcessEnd or Visszalepes it unsubscribes and raises its own matching event to
 * its owner.
 */
using System;

namespace Cimiratkitolto.Gui.ViewModel
{
    internal class ucPartnerExpImpTileViewModel : MenuViewModelBase
    {
        private readonly ucPartnerTorzsExpImpViewModel PartnerExportImportViewModel;
        private ucPartnerImportSzerkezetViewModel PartnerImportSzerkezetViewModel;


        public ucPartnerExpImpTileViewModel()
        {
            PartnerExportImportViewModel = new ucPartnerTorzsExpImpViewModel();
            AddEventHandlers_PartnerExportImportViewModel();
            CurrentView = PartnerExportImportViewModel;
        }

        /// <summary>
        /// Megszünteti az aktuális nézettel kapcsolatos esemény kezelőt
        /// </summary>
        public void RemoveEventHandlers_PartnerExportImportViewModel()
        {
            try
            {
                // Removing with a new delegate instance still works, because delegate removal
                // matches on target and method rather than on the instance.
                PartnerExportImportViewModel.Szerkezet -= new ucPartnerTorzsExpImpViewModel.PartnerImportSzerkezetEventHandler(PartnerExportImportViewModel_Szerkezet_EventHandler);
                PartnerExportImportViewModel.Visszalepes -= new EventHandler(PartnerExportImportViewModelVisszalepes_EventHandler);
                PartnerExportImportViewModel.ProcessEnd -= new ucPartnerTorzsExpImpViewModel.ProcessEndEventHandler(PartnerExportImportViewModelProcessEnd_EventHandler);
            }
            catch
            { }
        }

        /// <summary>
        /// Eseménykezelő hozzárendelése az aktuális nézethez
        /// </summary>
        public void AddEventHandlers_PartnerExportImportViewModel()
        {
            // Each += adds another subscription, so this must only be called while the handlers
            // are detached; otherwise every event would run its handler twice. Every handler below
            // detaches before leaving this view, which keeps the calls paired.
            PartnerExportImportViewModel.Szerkezet += new ucPartnerTorzsExpImpViewModel.PartnerImportSzerkezetEventHandler(PartnerExportImportViewModel_Szerkezet_EventHandler);
            PartnerExportImportViewModel.Visszalepes += new EventHandler(PartnerExportImportViewModelVisszalepes_EventHandler);
            PartnerExportImportViewModel.ProcessEnd += new ucPartnerTorzsExpImpViewModel.ProcessEndEventHandler(PartnerExportImportViewModelProcessEnd_EventHandler);
        }


        private void PartnerExportImportViewModelProcessEnd_EventHandler(object source, ucPartnerTorzsExpImpViewModel.ProcessEndEventArgs e)
        {
            RemoveEventHandlers_PartnerExportImportViewModel();
            // The export/import model's arguments are passed on unchanged, with this tile as the
            // sender.
            OnImportalasParameterekOsszeallitasaMegtortent(e);
        }

        private void PartnerExportImportViewModelVisszalepes_EventHandler(object sender, EventArgs e)
        {
            RemoveEventHandlers_PartnerExportImportViewModel();
            OnVisszalepes();
        }

        private void PartnerExportImportViewModel_Szerkezet_EventHandler(object sender, ucPartnerTorzsExpImpViewModel.PartnerImportSzerkezetEventArgs e)
        {
            PartnerImportSzerkezetViewModel = new ucPartnerImportSzerkezetViewModel();
            PartnerImportSzerkezetViewModel = new ucPartnerImportSzerkezetViewModel(e.PartnerImportSzerkezet);
            // Rendben is subscribed before the view is shown, so confirming in the structure view
            // always returns here.
            PartnerImportSzerkezetViewModel.Rendben += new EventHandler(PartnerImportSzerkezetViewModel_Rendben_EventHandler);
            // While the structure view is active, events from the export/import model are not
            // handled until Rendben reattaches them.
            RemoveEventHandlers_PartnerExportImportViewModel();
            CurrentView = PartnerImportSzerkezetViewModel;
        }

        private void PartnerImportSzerkezetViewModel_Rendben_EventHandler(object sender, EventArgs e)
        {
            // Detaching before Dispose and nulling the field means the discarded model no longer
            // references this tile.
            PartnerImportSzerkezetViewModel.Rendben -= new EventHandler(PartnerImportSzerkezetViewModel_Rendben_EventHandler);
            PartnerImportSzerkezetViewModel.Dispose();
            PartnerImportSzerkezetViewModel = null;
            // The structure is reread before the handlers are reattached, so any event the model
            // raises during this call does not reach this tile.
            PartnerExportImportViewModel.PartnerImportSzerkezetFelolvasasa();
            AddEventHandlers_PartnerExportImportViewModel();
            CurrentView = PartnerExportImportViewModel;
        }


        #region Események
        public event EventHandler Visszalepes;
        protected void OnVisszalepes()
        {
            // With no subscriber nothing happens. The same null check guards
            // ImportalasParameterekOsszeallitasaMegtortent below.
            if (Visszalepes != null)
                Visszalepes(this, EventArgs.Empty);
        }

        public event ucPartnerTorzsExpImpViewModel.ProcessEndEventHandler ImportalasParameterekOsszeallitasaMegtortent;
        protected void OnImportalasParameterekOsszeallitasaMegtortent(ucPartnerTorzsExpImpViewModel.ProcessEndEventArgs e)
        {
            if (ImportalasParameterekOsszeallitasaMegtortent != null)
                ImportalasParameterekOsszeallitasaMegtortent(this, e);
        }
        #endregion
    }
}
