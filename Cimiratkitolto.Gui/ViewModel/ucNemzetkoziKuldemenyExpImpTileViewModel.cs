/*
 * Acts as a tile-level host that swaps CurrentView between child view models for international
 * shipment export and import: the export-import panel, an import structure chooser, the import
 * processing view, the shipment wizard and an export-only panel. Control moves between them only
 * through events. The panel's Szerkezet opens the chooser, and its KuldemenyImportProcessEnd
 * creates the import view model and starts ImportFeldolgozas. That view model can then open the
 * wizard or an export-only panel, and report its end back to the panel for printing. Children are
 * created on demand and kept in fields, then detached, disposed and nulled when they close, while
 * Visszalepes and NyomtatasKesz are passed on to this object's own subscribers.
 */
using Cimiratkitolto.Gui.ViewModel.Kereses;
using Cimiratkitolto.Logic;
using System.Collections.Generic;
using System.Threading;
using System.Linq;
using Cimiratkitolto.Gui.Wizard.KuldemenyWizard;
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    ///Nemzetközi küldeményök import controljának VM-e
    /// </summary>
    internal class ucNemzetkoziKuldemenyExpImpTileViewModel : MenuViewModelBase
    {
        /// <summary>
        /// Raised through OnVisszalepes when the export-import panel or the import view model
        /// reports a step back.
        /// </summary>
        public event System.EventHandler Visszalepes;
        /// <summary>
        /// Assigned only by the constructor that takes shipments and a feladojegyzek, and passed to
        /// every import, wizard and export-only view model created later.
        /// </summary>
        private readonly NemzetkoziFeladojegyzek mFeladoJegyzek;

        /// <summary>Küldeményimport+export ViewModel</summary>
        private ucNemzetkoziKuldemenyExpImp KuldemenyExpImpVM;
        /// <summary>Küldeményimport szerkezet kiválasztása ViewModel</summary>
        private ucNemzetkoziKuldemenyImpSzerkezet KuldemenyImpSzerkezetVM;
        /// <summary>Küldeményimport ViewModel</summary>
        private ucNemzetkoziKuldemenyImportViewModel KuldemenyImportVM;
        /// <summary>Küldeményexport ViewModel</summary>
        private ucNemzetkoziKuldemenyExpImp KuldemenyOnlyExpVM;
        /// <summary>Küldemény varázsló ViewModelje</summary>
        private NemzetkoziKuldemenyWizardViewModel _kuldWizView;

        #region Konstruktor
        /// <summary>
        ///Konstruktor
        /// </summary>
        /// <param name="kuldemenyek">Küldemények</param>
        /// <param name="feladojegyzek">Feladójegyzék</param>
        public ucNemzetkoziKuldemenyExpImpTileViewModel(IList<NemzetkoziKuldemeny> kuldemenyek, NemzetkoziFeladojegyzek feladojegyzek)
            : this(kuldemenyek, feladojegyzek, false)
        { }

        /// <summary>
        /// Konstruktor. Automatikus export+import tud elindulni a paraméter hatására
        /// </summary>
        /// <param name="kuldemenyek">Küldemények</param>
        /// <param name="feladojegyzek">Feladójegyzék</param>
        /// <param name="exportImport">Automatikus export+import</param>
        public ucNemzetkoziKuldemenyExpImpTileViewModel(IList<NemzetkoziKuldemeny> kuldemenyek, NemzetkoziFeladojegyzek feladojegyzek, bool exportImport)
        {
            mFeladoJegyzek = feladojegyzek;
            // The exportImport flag is handed to the panel unchanged; the panel decides whether an
            // automatic export and import starts.
            KuldemenyExpImpVM = new ucNemzetkoziKuldemenyExpImp(kuldemenyek, feladojegyzek, exportImport);
            // Every panel event is wired before CurrentView is set, so the panel can report back
            // from the moment it is shown.
            KuldemenyExpImpVM.Szerkezet += new ucNemzetkoziKuldemenyExpImp.KuldemenyImportSzerkezetEventHandler(KuldemenyExpImpVM_Szerkezet);
            KuldemenyExpImpVM.NyomtatasKesz += KuldemenyExpImpVM_NyomtatasFinish;
            KuldemenyExpImpVM.Visszalepes += new System.EventHandler(KuldemenyExpImpVM_Visszalepes);
            KuldemenyExpImpVM.KuldemenyImportProcessEnd += new ucNemzetkoziKuldemenyExpImp.KuldemenyImportProcessEndEventHandler(KuldemenyExpImpVM_KuldemenyImportProcessEnd);

            // Megsem is subscribed only here; cancelling the panel then stops a running automatic
            // import in the import view model, if one exists.
            KuldemenyExpImpVM.Megsem += KuldemenyExpImpVM_Megsem;
            CurrentView = KuldemenyExpImpVM;
        }

        /// <summary>
        /// Konstruktor Kuldemenykereso elotti allapot visszaallitasahoz
        /// </summary>
        /// <param name="kuldemenyek">Küldeménytalálatok</param>
        public ucNemzetkoziKuldemenyExpImpTileViewModel(IList<NemzetkoziKuldemenyTalalat> kuldemenyek)
        {
            // Builds the panel from search hits; only Szerkezet, Visszalepes and
            // KuldemenyImportProcessEnd are subscribed in this constructor.
            KuldemenyExpImpVM = new ucNemzetkoziKuldemenyExpImp(kuldemenyek);
            KuldemenyExpImpVM.Szerkezet += KuldemenyExpImpVM_Szerkezet;
            KuldemenyExpImpVM.Visszalepes += KuldemenyExpImpVM_Visszalepes;
            KuldemenyExpImpVM.KuldemenyImportProcessEnd += KuldemenyExpImpVM_KuldemenyImportProcessEnd;
            CurrentView = KuldemenyExpImpVM;
        }
        #endregion

        /// <summary>
        /// Küldeményexport&import befejező eseménye.
        /// </summary>
        private void KuldemenyExpImpVM_NyomtatasFinish(object sender, System.EventArgs e)
        {
            // Forwards the panel's completion to this object's own NyomtatasKesz subscribers.
            OnNyomtatasKesz();
        }

        /// <summary>
        /// Megsem gomb lenyomása küldeményexport&import ablakon.
        /// </summary>
        private void KuldemenyExpImpVM_Megsem(object sender, System.EventArgs e)
        {
            // The import view model exists only after a KuldemenyImportProcessEnd that carried
            // data, so a cancel before that does nothing here.
            if (KuldemenyImportVM != null)
            {
                KuldemenyImportVM.StopAutoImport();
            }
        }

        #region Küldemény export és import

        /// <summary>
        /// Küldemény import szerkezet event
        /// </summary>
        /// <param name="sender">The sender object</param>
        /// <param name="e">Custom event argument which contains the import structure object.</param>
        private void KuldemenyExpImpVM_Szerkezet(object sender, ucNemzetkoziKuldemenyExpImp.KuldImpSzerkezetEventArgs e)
        {
            // A new chooser is created for every Szerkezet event, built from the structure object
            // carried in the event arguments.
            KuldemenyImpSzerkezetVM = new ucNemzetkoziKuldemenyImpSzerkezet(e.KuldemenyImportSzerkezet);
            KuldemenyImpSzerkezetVM.Rendben += KuldemenyImpSzerkezetVM_Rendben;
            CurrentView = KuldemenyImpSzerkezetVM;
        }

        /// <summary>
        /// Küldemény import szerkezet kiválasztórendben event
        /// </summary>
        private void KuldemenyImpSzerkezetVM_Rendben(object sender, System.EventArgs e)
        {
            // The handler is detached and the chooser disposed before the panel rereads the chosen
            // structure, and the panel is shown again afterwards.
            KuldemenyImpSzerkezetVM.Rendben -= KuldemenyImpSzerkezetVM_Rendben;
            KuldemenyImpSzerkezetVM.Dispose();
            KuldemenyImpSzerkezetVM = null;
            KuldemenyExpImpVM.KuldemenyImportSzerkezetFelolvasasa();
            CurrentView = KuldemenyExpImpVM;
        }

        /// <summary>
        /// Küldemény import folyamat vége event
        /// </summary>
        /// <param name="source">The sender object.</param>
        /// <param name="e">Custom event argument which contains the shipment data.</param>
        private void KuldemenyExpImpVM_KuldemenyImportProcessEnd(object source, ucNemzetkoziKuldemenyExpImp.KuldImpProcessEndEventArgs e)
        {
            // An event without shipment data is ignored, leaving the current view unchanged.
            if (e.dtKuldemenyAdatok != null)
            {
                // The AutoImport and WCIKImport flags are read from the panel; if the panel is
                // null both are passed as false.
                KuldemenyImportVM = new ucNemzetkoziKuldemenyImportViewModel(e.dtKuldemenyAdatok, mFeladoJegyzek,
                    (KuldemenyExpImpVM != null && KuldemenyExpImpVM.AutoImport), (KuldemenyExpImpVM != null ? KuldemenyExpImpVM.WCIKImport : false));    
                KuldemenyImportVM.Visszalepes += new System.EventHandler(KuldemenyImportVM_Visszalepes);
                KuldemenyImportVM.ImportVege += new ucNemzetkoziKuldemenyImportViewModel.ImportVegeHandler(KuldemenyImportVM_ImportVege);
                KuldemenyImportVM.HibasImport += KuldemenyImportVM_HibasImport;
                KuldemenyImportVM.KuldemenyVarazslo += KuldemenyImportVM_KuldemenyVarazslo;
                KuldemenyImportVM.ExportInditas += KuldemenyImportVM_ExportInditas;
                // In automatic mode the import view is not shown here; it is brought forward later
                // only by HibasImport.
                if (!KuldemenyExpImpVM.AutoImport)
                {
                    CurrentView = KuldemenyImportVM;
                }
                // Processing is started only after all handlers are attached, so ImportVege,
                // HibasImport and the wizard and export requests raised during processing are
                // caught.
                KuldemenyImportVM.ImportFeldolgozas();
            }
        }

        /// <summary>
        /// Küldemény import hibajelzés eseménye
        /// </summary>
        private void KuldemenyImportVM_HibasImport(object sender, System.EventArgs e)
        {
            // Brings the main window forward and shows the import view, which during an automatic
            // import was hidden behind the panel.
            App.Current.ActivateMainWindow();
            CurrentView = KuldemenyImportVM;
        }

        /// <summary>Küldeményvarázsló indítása</summary>
        /// <param name="ptype">Ablak típusa</param>
        /// <param name="pEntity">Küldeményentitás</param>
        /// <param name="pPartnerImport">Import partner</param>
        /// <param name="infoMessages">Információs üzenetek a varázsló ablakra</param>
        private void InitKuldemenyVarazslo(KuldemenyWizardMode ptype, NemzetkoziKuldemenyEntity pEntity = null,
            NemzetkoziPartnerEntity pPartnerImport = null, Dictionary<string, string> infoMessages = null)
        {
            // The wizard is stored in a field so the finish and cancel handlers can read its mode
            // and later detach and dispose it.
            _kuldWizView = new NemzetkoziKuldemenyWizardViewModel(mFeladoJegyzek, ptype, pEntity, pPartnerImport, true, infoMessages);
            _kuldWizView.KuldWizViewModel.CancelEvent += KuldWizViewModel_CancelEvent;
            _kuldWizView.KuldWizViewModel.FinishEvent += KuldWizViewModel_FinishEvent;
            CurrentView = _kuldWizView;
        }

        /// <summary>Küldeményimport kérése küldeményvarázslóra esemény</summary>
        private void KuldemenyImportVM_KuldemenyVarazslo(object sender, NemzetkoziKuldemenyWizardModel.NemzetkoziKuldemenyWizardRequestArgs args)
        {
            // Passes the request's type, item, import partner and info messages straight to the
            // wizard setup.
            InitKuldemenyVarazslo(args.Type, args.Item, args.ImportPartner, args.InfoMessages);
        }

        /// <summary>
        /// Befejező metódus. Importált küldemények felvétele és kidolgozása
        /// </summary>
        private void KuldWizViewModel_FinishEvent(object o, System.EventArgs e)
        {
            // The mode is read before the wizard is disposed further down, because it cannot be
            // read afterwards.
            KuldemenyWizardMode mode = _kuldWizView.KuldWizViewModel.BusinessObject.VarazsloMod;

            // Passes true only for Javitas mode; any other mode, for example a new shipment,
            // passes false.
            KuldemenyImportVM.ImportKuldemenyekUpdate(mode == KuldemenyWizardMode.Javitas);
            CurrentView = KuldemenyImportVM;
            // Thread.Sleep(0) gives up the rest of the time slice to any other ready thread.
            Thread.Sleep(0);
            // Both wizard handlers are detached before Dispose so the disposed wizard can no
            // longer call back into this object.
            _kuldWizView.KuldWizViewModel.FinishEvent -= KuldWizViewModel_FinishEvent;
            _kuldWizView.KuldWizViewModel.CancelEvent -= KuldWizViewModel_CancelEvent;
            _kuldWizView.Dispose();
            _kuldWizView = null;
            Thread.Sleep(0);
            // Nulling the field first leaves the wizard unreachable from here, and then two forced
            // collections of all generations run, separated by yields.
            System.GC.Collect(System.GC.MaxGeneration, System.GCCollectionMode.Forced);
            Thread.Sleep(0);
            System.GC.Collect(System.GC.MaxGeneration, System.GCCollectionMode.Forced);
            Thread.Sleep(0);
        }

        /// <summary>Küldeményvarázsló CancelEventje.</summary>
        private void KuldWizViewModel_CancelEvent(object o, System.EventArgs e)
        {
            // Cancel follows the same teardown as finish, but the import view model is told to
            // drop the change instead of updating its shipments.
            KuldemenyImportVM.ModositasCancel();
            CurrentView = KuldemenyImportVM;
            Thread.Sleep(0);
            _kuldWizView.KuldWizViewModel.FinishEvent -= KuldWizViewModel_FinishEvent;
            _kuldWizView.KuldWizViewModel.CancelEvent -= KuldWizViewModel_CancelEvent;
            _kuldWizView.Dispose();
            _kuldWizView = null;
            Thread.Sleep(0);
            System.GC.Collect(System.GC.MaxGeneration, System.GCCollectionMode.Forced);
            Thread.Sleep(0);
            System.GC.Collect(System.GC.MaxGeneration, System.GCCollectionMode.Forced);
            Thread.Sleep(0);
        }

        /// <summary>Visszalépés eseménye ablakon.</summary>
        private void KuldemenyImportVM_Visszalepes(object sender, System.EventArgs e)
        {
            // The import view model's handlers are detached before Dispose and the field is
            // cleared, so a later Megsem finds no import view model to stop.
            KuldemenyImportVM.Visszalepes -= KuldemenyImportVM_Visszalepes;
            KuldemenyImportVM.ImportVege -= KuldemenyImportVM_ImportVege;
            KuldemenyImportVM.KuldemenyVarazslo -= KuldemenyImportVM_KuldemenyVarazslo;
            KuldemenyImportVM.ExportInditas -= KuldemenyImportVM_ExportInditas;
            KuldemenyImportVM.Dispose();
            KuldemenyImportVM = null;
            OnVisszalepes();
        }

        /// <summary>
        /// Küldemény import kész esemény
        /// </summary>
        /// <param name="sender">The sender object</param>
        /// <param name="args">Custom event argument which contains import result.</param>
        private void KuldemenyImportVM_ImportVege(object sender, ucNemzetkoziKuldemenyImportViewModel.NemzetkoziImportVegeEventArgs args)
        {
            // Without a panel, the import result is dropped.
            if (KuldemenyExpImpVM != null)
            {
                // The imported shipments are always handed to the panel for printing, whether or
                // not the import was automatic.
                KuldemenyExpImpVM.ImportCimiratNyomtatas(args.Kuldemenyek);
                if (KuldemenyExpImpVM.AutoImport)
                {
                    CurrentView = KuldemenyExpImpVM;
                    // A null shipment list is reported as zero; for example, 5 imported shipments
                    // report 5, together with the success flag and the corrected and deleted
                    // values.
                    KuldemenyExpImpVM.AutomatikusImportVege(args.Sikeres, (args.Kuldemenyek != null ? args.Kuldemenyek.Count : 0), args.Javitott, args.Torolt);
                }
            }
        }

        /// <summary>Import export controll visszalepes metodusa</summary>
        private void KuldemenyExpImpVM_Visszalepes(object sender, System.EventArgs e)
        {
            // The panel's handlers are detached and the panel is disposed before the step back is
            // passed on to the owner.
            KuldemenyExpImpVM.Visszalepes -= KuldemenyExpImpVM_Visszalepes;
            KuldemenyExpImpVM.KuldemenyImportProcessEnd -= KuldemenyExpImpVM_KuldemenyImportProcessEnd;
            KuldemenyExpImpVM.Dispose();
            KuldemenyExpImpVM = null;
            OnVisszalepes();
        }
        #endregion

        #region Küldemény csak exportból

        /// <summary>Csak exportra inditâs event</summary>
        private void KuldemenyImportVM_ExportInditas(object sender, ucNemzetkoziKuldemenyImportViewModel.OnlyExportArgs e)
        {
            // ToList copies the requested shipments into a new list, which is passed together with
            // the feladojegyzek and true to a separate panel instance that is independent of the
            // main panel.
            KuldemenyOnlyExpVM = new ucNemzetkoziKuldemenyExpImp(e.KuldemenyLista.ToList(), mFeladoJegyzek, true);
            KuldemenyOnlyExpVM.Visszalepes += KuldemenyOnlyExpVM_Visszalepes;
            // The export-only panel replaces the import view until it raises Visszalepes.
            CurrentView = KuldemenyOnlyExpVM;
        }

        /// <summary>KuldemenyOnlyExpVM controll visszalepes metodusa</summary>
        private void KuldemenyOnlyExpVM_Visszalepes(object sender, System.EventArgs e)
        {
            // Closing the export-only panel returns to the import view model, which stays alive
            // the whole time.
            KuldemenyOnlyExpVM.Visszalepes -= KuldemenyOnlyExpVM_Visszalepes;
            KuldemenyOnlyExpVM.Dispose();
            KuldemenyOnlyExpVM = null;
            CurrentView = KuldemenyImportVM;
        }
        #endregion

        /// <summary>
        /// Visszalepest jelzo event kiváltása
        /// </summary>
        protected void OnVisszalepes()
        {
            // Without subscribers, nothing is raised.
            if (Visszalepes != null)
            {
                Visszalepes(this, System.EventArgs.Empty);
            }
        }

        /// <summary>
        /// Raised when the panel reports NyomtatasKesz, which is subscribed only by the constructor
        /// that takes shipments.
        /// </summary>
        public event System.EventHandler NyomtatasKesz;
        /// <summary>
        /// Export végén meghívódó metódus
        /// </summary>
        protected void OnNyomtatasKesz()
        {
            // Like OnVisszalepes, it raises the event with empty arguments and this object as the
            // sender.
            if (NyomtatasKesz != null)
            {
                NyomtatasKesz(this, System.EventArgs.Empty);
            }
        }
    }
}
