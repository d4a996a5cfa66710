using Telerik.Windows.Controls;
using Cimiratkitolto.Gui.ViewModel;

namespace Cimiratkitolto.Gui.Services.DialogService
{
    /// <summary>
    /// Dialógus ablakok kezelésére szolgáló osztály.
    /// </summary>
    class DialogService
    {
        /// <summary>
        /// Hívásra létrehozza vagy visszaadja a példányt.
        /// </summary>
        /// <value>
        ///Hívásra létrehozza vagy visszaadja a példányt.
        /// </value>
        private static DialogService _instance = null;
        /// <summary>
        /// The constructor is private so instances come only through Current, which makes every
        /// event subscription land on the one shared object.
        /// </summary>
        private DialogService()
        {
        }

        public static DialogService Current
        {
            get {
                // The instance is created lazily on first access with no locking; the check and
                // assignment are not atomic, so it relies on being reached from one thread.
                if (_instance == null)
                {
                    _instance = new DialogService();
                }
                return _instance;
            }
        }
        /// <summary>
        /// Dialógus ablak megnyitása.
        /// </summary>
        /// <typeparam name="T">Paraméter típus.</typeparam>
        /// <param name="parameters">Paraméterek.</param>
        /// <param name="callback">Visszatérési értékként az ablakon beállított művelet.</param>
        public void DisplayDialog<T>(T parameters, DialogCallback<T> callback) where T : DialogParameters
        {
            // Only the three file and folder parameter types raise an event; any other
            // DialogParameters subtype is passed straight to the callback with nothing shown.
            if (parameters is OpenFileDialogParameters)
            {
                OnOpenFileDialogRequested(parameters as OpenFileDialogParameters);
            }
            else if (parameters is SaveFileDialogParameters)
            {
                OnSaveFileDialogRequested(parameters as SaveFileDialogParameters);
            }
            else if (parameters is BrowseFolderDialogParameters)
            {
                OnBrowseFolderDialogRequested(parameters as BrowseFolderDialogParameters);
            }

            // The callback runs after the event handlers return, so it sees whatever the handler
            // wrote into the parameters, such as FileName or SelectionConfirmed. With no
            // subscriber it still runs, on untouched parameters.
            callback(parameters);
        }

        /// <summary>
        /// Fájl megnyitása.
        /// </summary>
        public event DialogEventHandler<OpenFileDialogParameters> OpenFileDialogRequested;

        /// <summary>
        /// Fájl megnyitás.
        /// </summary>
        /// <remarks>
        /// Notifies listeners that a new dialog has been requested.
        /// </remarks>
        protected void OnOpenFileDialogRequested(OpenFileDialogParameters parameters)
        {
            // Raising with no subscribers would throw, so the request is silently dropped when no
            // view has attached a handler.
            if (OpenFileDialogRequested != null)
            {
                OpenFileDialogRequested(this, new DialogEventArgs<OpenFileDialogParameters>(parameters));
            }
        }
        /// <summary>
        /// Fájl mentése.
        /// </summary>
        public event DialogEventHandler<SaveFileDialogParameters> SaveFileDialogRequested;
        /// <summary>
        /// Fájl mentés.
        /// </summary>
        /// <remarks>
        /// Notifies listeners that a new dialog has been requested.
        /// </remarks> 
        protected void OnSaveFileDialogRequested(SaveFileDialogParameters parameters)
        {
            if (SaveFileDialogRequested != null)
            {
                SaveFileDialogRequested(this, new DialogEventArgs<SaveFileDialogParameters>(parameters));
            }
        }
        /// <summary>
        /// Dialógus ablak megnyitása révis modell alapján.
        /// </summary>
        /// <typeparam name="VM">Megnyitandó ablakhoz kényszerített nézetmodell referencia.</typeparam>
        /// <param name="viewmodel">A megnyitandó ablak nézetmodellje.</param>
        public void DisplayDialog<VM>(VM viewmodel) where VM : ViewModelBase
        {
            // This overload only raises ViewModelDialogRequested; the view model type decides
            // nothing here, the subscribing view chooses the window.
            OnViewModelDialogRequested(viewmodel);
        }
        /// <summary>
        /// Dijtablazat dialógus ablak.
        /// </summary>
        public event CustomDialogEventHandler ViewModelDialogRequested;
        /// <summary>
        /// Dijtablazat ablak.
        /// </summary>
        /// <remarks>
        /// Notifies listeners that a new dialog has been requested.
        /// </remarks> 
        protected void OnViewModelDialogRequested(ViewModelBase viewmodel)
        {
            if (ViewModelDialogRequested != null)
            {
                ViewModelDialogRequested(this, new CustomDialogEventArgs(viewmodel));
            }
        }
        /// <summary>
        /// Mappatallózó dialógus ablak megnyítását kérő esemény.
        /// </summary>
        public event DialogEventHandler<BrowseFolderDialogParameters> BrowseFolderDialogRequested;

        protected void OnBrowseFolderDialogRequested(BrowseFolderDialogParameters parameters)
        {
            if (BrowseFolderDialogRequested != null)
            {
                BrowseFolderDialogRequested(this, new DialogEventArgs<BrowseFolderDialogParameters>(parameters));
            }
        }

        /// <summary>
        /// Dijtablazat felüet nézetének megnyítását kérő esemény.
        /// </summary>
        public event CustomWindowEventHandler ViewDijtablazatWindowRequested;
        /// <summary>
        /// Dijtablazat felüet nézetének megnyítása.
        /// </summary>
        protected void OnViewDijtablazatWindowRequested(ViewModelBase viewmodel)
        {
            // Uses the same event args type as the view model dialog, so a single handler
            // signature can serve both window requests.
            if (ViewDijtablazatWindowRequested != null)
            {
                ViewDijtablazatWindowRequested(this, new CustomDialogEventArgs(viewmodel));
            }
        }
        /// <summary>
        /// Dijtablazat felüet nézetének megnyítása.
        /// </summary>
        /// <param name="viewmodel">A megnyitandó ablak nézetmodellje.</param>
        public void DisplayDijtablazatWindow(ViewModelBase viewmodel)
        {
            OnViewDijtablazatWindowRequested(viewmodel);
        }

        /// <summary>
        /// Nemzetközi dijtablazat felülete nézetének megnyítását kérő esemény.
        /// </summary>
        public event CustomWindowEventHandler ViewNemzetkoziDijtablazatWindowRequested;
        /// <summary>
        /// Nemzetközi dijtablazat felülete nézetének megnyítása.
        /// </summary>
        protected void OnViewNemzetkoziDijtablazatWindowRequested(ViewModelBase viewmodel)
        {
            if (ViewNemzetkoziDijtablazatWindowRequested != null)
            {
                ViewNemzetkoziDijtablazatWindowRequested(this, new CustomDialogEventArgs(viewmodel));
            }
        }
        /// <summary>
        /// Nemzetközi dijtablazat felülete nézetének megnyítása.
        /// </summary>
        /// <param name="viewmodel">A megnyitandó ablak nézetmodellje.</param>
        internal void DisplayNemzetkoziDijtablazatWindow(ViewModelBase viewmodel)
        {
            OnViewNemzetkoziDijtablazatWindowRequested(viewmodel);
        }
    }
}
