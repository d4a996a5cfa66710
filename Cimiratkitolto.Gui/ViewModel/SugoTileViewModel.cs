/*
 * Exposes two commands for a help tile. One opens the user manual PDF and the other opens the
 * folder of sample import files, both located under the application's install path. Each command
 * is created on first access and then reused. Any exception while opening is reported as a
 * localized alert instead of propagating.
 */
using System.Windows.Input;
using Cimiratkitolto.Logic.Common;
using WPFLocalizeExtension.Engine;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Gui.ViewModel
{
    public class SugoTileViewModel : ViewModelBase
    {
        public SugoTileViewModel()
            : base(false)
        {

        }

        private ICommand _kezikonyvCommand;
        public ICommand KezikonyvCommand
        {
            get
            {
                // The command is created on the first read, and later reads return the same
                // instance.
                if (_kezikonyvCommand == null)
                    _kezikonyvCommand = new RelayCommand(OpenKezikonyv);

                return _kezikonyvCommand;
            }
        }

        private ICommand _mintafajlCommand;
        public ICommand MintafajlokCommand
        {
            get
            {
                if (_mintafajlCommand == null)
                    _mintafajlCommand = new RelayCommand(OpenMintafajlok);

                return _mintafajlCommand;
            }
        }

        private void OpenKezikonyv()
        {
            Browser browser = new Browser();
            try
            {
                // The path is the install folder followed by dokumentacio\kezelesi_utmutato.pdf,
                // joined with a literal backslash.
                string fileName = string.Format("{0}\\dokumentacio\\kezelesi_utmutato.pdf", Infrastructure.ApplicationInstallPath);
                browser.Open(fileName);
            }
            catch
            {
                // Any failure while opening is reported only through this alert; the exception is
                // neither shown nor rethrown.
                Telerik.Windows.Controls.DialogParameters dp = new Telerik.Windows.Controls.DialogParameters
                {
                    Content = Lokalizacio.Instance.GetUIString("KEZIKONYV_HIBA")
                };
                App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert);
            }
        }

        private void OpenMintafajlok()
        {
            try
            {
                Browser browser = new Browser();
                // This opens the import folder itself rather than a file, again relative to the
                // install path.
                string fileName = string.Format("{0}\\import", Infrastructure.ApplicationInstallPath);
                browser.Open(fileName);

            }
            catch
            {
                Telerik.Windows.Controls.DialogParameters dp = new Telerik.Windows.Controls.DialogParameters();
                dp.Content = Lokalizacio.Instance.GetUIString("MINTAFAJLOK_HIBA");
                App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert);
            }
        }
    }
}
