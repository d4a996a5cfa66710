/*
 * Drives a tile whose CurrentView moves between child screens: the main shipment export/import
 * screen, an import-structure editor, the import processing screen, a shipment wizard and an
 * export-only screen. Each step works the same way: a child's event handler creates the next
 * child, subscribes to its events and makes it current. Leaving a child means unsubscribing,
 * disposing it and nulling its field before another view becomes current. The stored Feladojegyzek
 * is passed to every child created later. Visszalepes and NyomtatasKesz are re-raised to whoever
 * hosts the tile.
 */
using System;
using Cimiratkitolto.Gui.ViewModel.Kereses;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Model;
using Cimiratkitolto.Gui.Wizard.KuldemenyWizard;

namespace Cimiratkitolto.Gui.ViewModel
{
    internal class ucKuldemenyExpImpTileViewModel : MenuViewModelBase
    {
        /// <summary>
        /// Set only by the three-argument constructor. The search-result constructor leaves it
        /// null, and later children receive whatever it holds.
        /// </summary>
        private readonly Feladojegyzek mFeladoJegyzek;
        /// <summary>
        /// The main screen. It is shown again after structure editing and after an automatic import
        /// ends. It becomes null once its own Visszalepes has been handled.
        /// </summary>
        private ucKuldemenyExpImp KuldemenyExpImpVM;
        private ucKuldemenyImpSzerkezet KuldemenyImpSzerkezetVM;
        private ucKuldemenyImportViewModel KuldemenyImportVM;
        /// <summary>
        /// An export screen opened from the import screen. Leaving it returns to KuldemenyImportVM,
        /// not to the main screen.
        /// </summary>
        private ucKuldemenyExpImp KuldemenyOnlyExpVM;
        private KuldemenyWizardViewModel _kuldWizView;

        public event EventHandler Visszalepes;
        public event EventHandler NyomtatasKesz;

        /// <summary>
        /// Same as the three-argument constructor with exportImport set to false.
        /// </summary>
        public ucKuldemenyExpImpTileViewModel(IList<Kuldemeny> kuldemenyek, Feladojegyzek feladojegyzek) 
            : this(kuldemenyek, feladojegyzek, false)
        {
        }

        public ucKuldemenyExpImpTileViewModel(IList<Kuldemeny> kuldemenyek, Feladojegyzek feladojegyzek, bool exportImport)
        {
            mFeladoJegyzek = feladojegyzek;
            KuldemenyExpImpVM = new ucKuldemenyExpImp(kuldemenyek, feladojegyzek, exportImport);
            KuldemenyExpImpVM.Szerkezet += KuldemenyExpImpVM_Szerkezet;
            KuldemenyExpImpVM.NyomtatasKesz += KuldemenyExpImpVM_NyomtatasFinish;
            KuldemenyExpImpVM.Visszalepes += KuldemenyExpImpVM_Visszalepes;
            KuldemenyExpImpVM.KuldemenyImportProcessEnd += KuldemenyExpImpVM_KuldemenyImportProcessEnd;
            KuldemenyExpImpVM.Megsem += KuldemenyExpImpVM_Megsem;
            CurrentView = KuldemenyExpImpVM;
        }

        /// <summary>
        /// Builds the tile from search hits. Only Szerkezet, Visszalepes and import-end are
        /// subscribed, so the child's NyomtatasKesz and Megsem are not handled in this mode.
        /// </summary>
        public ucKuldemenyExpImpTileViewModel(IList<KuldemenyTalalat> kuldemenyek)
        {
            KuldemenyExpImpVM = new ucKuldemenyExpImp(kuldemenyek);
            KuldemenyExpImpVM.Szerkezet += KuldemenyExpImpVM_Szerkezet;
            KuldemenyExpImpVM.Visszalepes += KuldemenyExpImpVM_Visszalepes;
            KuldemenyExpImpVM.KuldemenyImportProcessEnd += KuldemenyExpImpVM_KuldemenyImportProcessEnd;
            CurrentView = KuldemenyExpImpVM;
        }

        private void KuldemenyExpImpVM_NyomtatasFinish(object sender, EventArgs e)
        {
            OnNyomtatasKesz();
        }

        private void KuldemenyExpImpVM_Megsem(object sender, EventArgs e)
        {
            // Cancelling on the main screen stops automatic import only if an import view model
            // already exists.
            if (KuldemenyImportVM != null) { KuldemenyImportVM.StopAutoImport(); }
        }

        private void KuldemenyExpImpVM_Szerkezet(object sender, ucKuldemenyExpImp.KuldImpSzerkezetEventArgs e)
        {
            KuldemenyImpSzerkezetVM = new ucKuldemenyImpSzerkezet(e.KuldemenyImportSzerkezet);
            KuldemenyImpSzerkezetVM.Rendben += KuldemenyImpSzerkezetVM_Rendben;
            CurrentView = KuldemenyImpSzerkezetVM;
        }

        private void KuldemenyImpSzerkezetVM_Rendben(object sender, EventArgs e)
        {
            KuldemenyImpSzerkezetVM.Rendben -= KuldemenyImpSzerkezetVM_Rendben;
            KuldemenyImpSzerkezetVM.Dispose();
            KuldemenyImpSzerkezetVM = null;
            // The main screen runs KuldemenyImportSzerkezetFelolvasasa before it becomes current
            // again, after the editor has been detached and disposed.
            KuldemenyExpImpVM.KuldemenyImportSzerkezetFelolvasasa();
            CurrentView = KuldemenyExpImpVM;
        }

        private void KuldemenyExpImpVM_KuldemenyImportProcessEnd(object source, ucKuldemenyExpImp.KuldImpProcessEndEventArgs e)
        {
            // A null data table creates no import screen and leaves the current view unchanged.
            if (e.dtKuldemenyAdatok != null)
            {
                // The auto-import flag is taken from the main screen. When it is set, CurrentView
                // is not switched, so processing runs while the main screen stays visible.
                // ImportFeldolgozas is called only after all handlers are attached, so the events
                // it raises reach this tile.
                KuldemenyImportVM = new ucKuldemenyImportViewModel(e.dtKuldemenyAdatok, mFeladoJegyzek, KuldemenyExpImpVM != null && KuldemenyExpImpVM.AutoImport);
                KuldemenyImportVM.Visszalepes += KuldemenyImportVM_Visszalepes;
                KuldemenyImportVM.ImportVege += KuldemenyImportVM_ImportVege;
                KuldemenyImportVM.HibasImport += KuldemenyImportVM_HibasImport;
                KuldemenyImportVM.KuldemenyVarazslo += KuldemenyImportVM_KuldemenyVarazslo;
                KuldemenyImportVM.ExportInditas += KuldemenyImportVM_ExportInditas;
                if (!KuldemenyExpImpVM.AutoImport)
                {
                    CurrentView = KuldemenyImportVM;
                }
                KuldemenyImportVM.ImportFeldolgozas();
            }
        }

        private void KuldemenyImportVM_HibasImport(object sender, EventArgs e)
        {
            // A failed import activates the main window and shows the import screen. During
            // automatic import, this is the point where that screen first becomes visible.
            App.Current.ActivateMainWindow();
            CurrentView = KuldemenyImportVM;
        }

        private void InitKuldemenyVarazslo(KuldemenyWizardMode ptype, KuldemenyEntity pEntity = null, PartnerEntity pPartnerImport = null)
        {
            // The final argument is always true for wizards opened from this tile.
            _kuldWizView = new KuldemenyWizardViewModel(mFeladoJegyzek, ptype, pEntity, pPartnerImport, true);

            _kuldWizView.KuldWizViewModel.CancelEvent += KuldWizViewModel_CancelEvent;
            _kuldWizView.KuldWizViewModel.FinishEvent += KuldWizViewModel_FinishEvent;
            CurrentView = _kuldWizView;
        }

        private void KuldemenyImportVM_KuldemenyVarazslo(object sender, KuldemenyWizardModel.KuldemenyWizardRequestArgs args)
        {
            InitKuldemenyVarazslo(args.Type, args.Item, args.ImportPartner);
        }

        private void KuldWizViewModel_FinishEvent(object o, EventArgs e)
        {
            // The mode is read before the wizard is disposed and nulled. Javitas mode makes
            // ImportKuldemenyekUpdate receive true; any other mode passes false.
            var type = _kuldWizView.KuldWizViewModel.BusinessObject.VarazsloMod;

            _kuldWizView.KuldWizViewModel.FinishEvent -= KuldWizViewModel_FinishEvent;
            _kuldWizView.KuldWizViewModel.CancelEvent -= KuldWizViewModel_CancelEvent;
            _kuldWizView.Dispose();
            _kuldWizView = null;

            KuldemenyImportVM.ImportKuldemenyekUpdate(type == KuldemenyWizardMode.Javitas);
            CurrentView = KuldemenyImportVM;
        }

        private void KuldWizViewModel_CancelEvent(object o, EventArgs e)
        {
            _kuldWizView.KuldWizViewModel.FinishEvent -= KuldWizViewModel_FinishEvent;
            _kuldWizView.KuldWizViewModel.CancelEvent -= KuldWizViewModel_CancelEvent;
            _kuldWizView.Dispose();
            _kuldWizView = null;

            // Cancelling the wizard tells the import screen through ModositasCancel, then shows
            // that screen again.
            KuldemenyImportVM.ModositasCancel();
            CurrentView = KuldemenyImportVM;
        }

        private void KuldemenyImportVM_Visszalepes(object sender, EventArgs e)
        {
            KuldemenyImportVM.Visszalepes -= KuldemenyImportVM_Visszalepes;
            KuldemenyImportVM.ImportVege -= KuldemenyImportVM_ImportVege;
            KuldemenyImportVM.KuldemenyVarazslo -= KuldemenyImportVM_KuldemenyVarazslo;
            KuldemenyImportVM.ExportInditas -= KuldemenyImportVM_ExportInditas;
            KuldemenyImportVM.Dispose();
            KuldemenyImportVM = null;
            OnVisszalepes();
        }

        private void KuldemenyImportVM_ImportVege(object sender, ucKuldemenyImportViewModel.ImportVegeEventArgs args)
        {            
            // KuldemenyExpImpVM may already be null after the main screen's Visszalepes, so
            // printing and the summary are skipped in that case.
            if (KuldemenyExpImpVM != null)
            {
                // Printing runs for the imported shipments in both manual and automatic mode. Only
                // automatic mode brings the main screen back and passes it the result. The count
                // is 0 when the list is null, for example, or 5 for five shipments.
                KuldemenyExpImpVM.ImportCimiratNyomtatas(args.Kuldemenyek);                
                if (KuldemenyExpImpVM.AutoImport)
                {
                    CurrentView = KuldemenyExpImpVM;
                    KuldemenyExpImpVM.AutomatikusImportVege(args.Sikeres, args.Kuldemenyek != null ? args.Kuldemenyek.Count : 0, args.Javitott, args.Torolt);
                }
            }
        }

        private void KuldemenyExpImpVM_Visszalepes(object sender, EventArgs e)
        {
            KuldemenyExpImpVM.Visszalepes -= KuldemenyExpImpVM_Visszalepes;
            KuldemenyExpImpVM.KuldemenyImportProcessEnd -= KuldemenyExpImpVM_KuldemenyImportProcessEnd;
            // After disposal the field is null, which the import-end and ImportVege handlers check
            // for.
            KuldemenyExpImpVM.Dispose();
            KuldemenyExpImpVM = null;
            OnVisszalepes();
        }

        private void KuldemenyImportVM_ExportInditas(object sender, ucKuldemenyImportViewModel.OnlyExportArgs e)
        {
            // ToList copies the sequence into a new list before it is passed in, with exportImport
            // true.
            KuldemenyOnlyExpVM = new ucKuldemenyExpImp(e.KuldemenyLista.ToList(), mFeladoJegyzek, true);
            KuldemenyOnlyExpVM.Visszalepes += KuldemenyOnlyExpVM_Visszalepes;
            CurrentView = KuldemenyOnlyExpVM;
        }

        private void KuldemenyOnlyExpVM_Visszalepes(object sender, EventArgs e)
        {
            KuldemenyOnlyExpVM.Visszalepes -= KuldemenyOnlyExpVM_Visszalepes;
            KuldemenyOnlyExpVM.Dispose();
            KuldemenyOnlyExpVM = null;
            CurrentView = KuldemenyImportVM;
        }

        #region protected events

        protected void OnVisszalepes()
        {
            // With no subscribers the null-conditional call does nothing.
            Visszalepes?.Invoke(this, EventArgs.Empty);
        }

        protected void OnNyomtatasKesz()
        {
            NyomtatasKesz?.Invoke(this, EventArgs.Empty);
        }

        #endregion protected events
    }
}
