/*
 * Backs a list of Feladojegyzek records loaded through GetLezartJegyzekek. The Jegyzekek
 * collection is filled lazily, and KivalasztottJegyzek holds the view's current choice, which
 * every command except Vissza reads. Each command is created on first access and pairs an execute
 * method with a can-execute check, and most of these checks require a selection. Kuldemenyek,
 * SzallitasMegrendeles and Vissza only raise events for a host to handle. The two EFJ commands
 * start a Generator whose wizard request is re-raised as EfjWizardRequested. The printing commands
 * either ask about each form and print the confirmed ones, or write every applicable form as a PDF
 * into one timestamped folder.
 */
using System;
using System.Collections.ObjectModel;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Input;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Efj;
using Cimiratkitolto.Logic.Nyomtatvanyok;
using Cimiratkitolto.Model;
using log4net;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    class LezartFeladoJegyzekListaViewModel : ViewModelBase
    {
        #region Commands

        /// <summary>
        /// Command fields stay null until their getter first runs. Each getter then creates its
        /// command once and returns the same instance on every later read.
        /// </summary>
        private ParameterizedRelayCommand eFeladoJegyzekEmailCommand;
        private ParameterizedRelayCommand eFeladoJegyzekWSCommand;
        private ICommand jegyzekNyomtatasaCommand;
        private ICommand jegyzekNyomtatasaPDFCommand;

        private RelayCommand kuldemenyekCommand;
        private RelayCommand szallitasCommand;
        private RelayCommand tajekoztatoEmailCommand;
        private RelayCommand visszaCommand;

        /// <summary>
        /// Passes false to the ViewModelBase constructor. The list is not loaded here but on the
        /// first read of Jegyzekek.
        /// </summary>
        public LezartFeladoJegyzekListaViewModel()
            : base(false)
        {
        }
        #region Getters

        public RelayCommand KuldemenyekCommand
        {
            get
            {
                if (kuldemenyekCommand == null)
                {
                    kuldemenyekCommand = new RelayCommand(KuldemenyekCommandExecute, KuldemenyekCommandCanExecute);
                }

                return kuldemenyekCommand;
            }
        }

        public ParameterizedRelayCommand EFeladoJegyzekEmailCommand
        {
            get
            {
                if (eFeladoJegyzekEmailCommand == null)
                {
                    eFeladoJegyzekEmailCommand = new ParameterizedRelayCommand(EFeladoJegyzekEmailCommandExecute, EFeladoJegyzekEmailCommandCanExecute);
                }

                return eFeladoJegyzekEmailCommand;
            }
        }

        public ParameterizedRelayCommand EFeladoJegyzekWSCommand
        {
            get
            {
                if (eFeladoJegyzekWSCommand == null)
                {
                    eFeladoJegyzekWSCommand = new ParameterizedRelayCommand(EFeladoJegyzekWSCommandExecute, EFeladoJegyzekWSCommandCanExecute);
                }

                return eFeladoJegyzekWSCommand;
            }
        }

        public RelayCommand TajekoztatoEmailCommand
        {
            get
            {
                if (tajekoztatoEmailCommand == null)
                {
                    tajekoztatoEmailCommand = new RelayCommand(TajekoztatoEmailCommandExecute, TajekoztatoEmailCommandCanExecute);
                }

                return tajekoztatoEmailCommand;
            }
        }

        public RelayCommand SzallitasMegrendelesCommand
        {
            get
            {
                if (szallitasCommand == null)
                {
                    szallitasCommand = new RelayCommand(SzallitasCommandExecute, SzallitasCommandCanExecute);
                }

                return szallitasCommand;
            }
        }

        public RelayCommand VisszaCommand
        {
            get
            {
                if (visszaCommand == null)
                {
                    visszaCommand = new RelayCommand(VisszaCommandExecute, VisszaCommandCanExecute);
                }

                return visszaCommand;
            }
        }

        public ICommand JegyzekNyomtatasaCommand
        {
            get
            {
                if (jegyzekNyomtatasaCommand == null)
                {
                    // Enabled only when there is a selection holding at least one item whose
                    // IsInverz is false. JegyzekUtolagosNyomtatas reads kivalasztottJegyzek
                    // without a null check and depends on this guard.
                    jegyzekNyomtatasaCommand = new RelayCommand(
                        JegyzekUtolagosNyomtatas, () => kivalasztottJegyzek != null && kivalasztottJegyzek.Kuldemenyek.Any(k => !k.IsInverz));
                }

                return jegyzekNyomtatasaCommand;
            }
        }
        public ICommand JegyzekNyomtatasaPDFCommand
        {
            get
            {
                if (jegyzekNyomtatasaPDFCommand == null)
                {
                    // Uses the same guard as the print command, because the PDF method also reads
                    // kivalasztottJegyzek directly once a folder is chosen.
                    jegyzekNyomtatasaPDFCommand = new RelayCommand(
                        JegyzekUtolagosNyomtatasPDF, () => kivalasztottJegyzek != null && kivalasztottJegyzek.Kuldemenyek.Any(k => !k.IsInverz));
                }

                return jegyzekNyomtatasaPDFCommand;
            }
        }

        public Feladojegyzek KivalasztottJegyzek
        {
            get { return kivalasztottJegyzek; }
            set
            {
                // The reference check stops a repeated assignment of the same value from raising
                // PropertyChanged again.
                if (kivalasztottJegyzek != value)
                {
                    kivalasztottJegyzek = value;
                    OnPropertyChanged("KivalasztottJegyzek");
                }
            }
        }
        
        public ObservableCollection<Feladojegyzek> Jegyzekek
        {
            get
            {
                // The list loads on the first read only. Later reads return the same collection
                // until Populate replaces the field.
                if (jegyzekek == null)
                {
                    this.Populate();
                }

                return jegyzekek;
            }
        }


        #endregion Getters

        #region Commands Implementation

        private void KuldemenyekCommandExecute()
        {
            this.OnKuldemenyListaRequested();
        }

        private bool KuldemenyekCommandCanExecute()
        {
            return kivalasztottJegyzek != null;
        }

        /// <summary>
        /// The command parameter only gates CanExecute, while the Generator is built from
        /// kivalasztottJegyzek. Each run creates a new Generator and subscribes a new handler to
        /// it. The only difference from the WS command is the EfjCsatorna.Email channel instead of
        /// Kozvetlen.
        /// </summary>
        private void EFeladoJegyzekEmailCommandExecute(object parameter)
        {
            var generator = new Generator(kivalasztottJegyzek);
            generator.WizardRequested += efjGenerator_WizardRequested;
            generator.Start(EfjCsatorna.Email);
        }

        private void EFeladoJegyzekWSCommandExecute(object parameter)
        {
            var generator = new Generator(kivalasztottJegyzek);
            generator.WizardRequested += efjGenerator_WizardRequested;
            generator.Start(EfjCsatorna.Kozvetlen);
        }

        /// <summary>
        /// Forwards the generator's wizard request to this view model's listeners. The as cast
        /// yields null if e.Generator is some other type.
        /// </summary>
        private void efjGenerator_WizardRequested(object sender, WizardRequestedEventArgs e)
        {
            OnEfjWizardRequested(e.Generator as Generator);
        }

        /// <summary>
        /// Enabled whenever the view passes a non-null parameter, regardless of whether
        /// kivalasztottJegyzek is set.
        /// </summary>
        private bool EFeladoJegyzekEmailCommandCanExecute(object parameter)
        {
            return parameter != null;
        }

        private bool EFeladoJegyzekWSCommandCanExecute(object parameter)
        {
            return parameter != null;
        }

        private void TajekoztatoEmailCommandExecute()
        {
            // A fresh BeallitasokManager is created on each run, so its settings are queried again
            // every time the command executes.
            BeallitasokManager beallitasokMgr = new BeallitasokManager();
            this.TajekoztatoEmailKuldes(beallitasokMgr);
        }

        private bool TajekoztatoEmailCommandCanExecute()
        {
            // Needs at least one item with IsInverz false and a non-empty CimzettEmail. For
            // example, if the only item with IsInverz false has an empty address, the command
            // stays disabled.
            return kivalasztottJegyzek != null && kivalasztottJegyzek.Kuldemenyek.Any(x => !x.IsInverz && !string.IsNullOrEmpty(x.CimzettEmail));
        }
        public event EventHandler SzallitasMegrendelesRequested;

        /// <summary>
        /// Carries no data. If there is no subscriber, the call does nothing.
        /// </summary>
        private void OnSzallitasMegrendelesRequested()
        {
            if (SzallitasMegrendelesRequested != null)
            {
                SzallitasMegrendelesRequested(this, EventArgs.Empty);
            }
        }

        private void SzallitasCommandExecute()
        {
            this.OnSzallitasMegrendelesRequested();
        }

        private bool SzallitasCommandCanExecute()
        {
            return kivalasztottJegyzek != null;
        }

        private void VisszaCommandExecute()
        {
            this.OnVisszaLepesRequested();
        }

        /// <summary>
        /// Always enabled, because going back needs no selection.
        /// </summary>
        private bool VisszaCommandCanExecute()
        {
            return true;
        }

        /// <summary>
        /// Asks up to three separate yes/no questions, in the order OsszesitoJegyzekNyomtatasa,
        /// JegyzekNyomtatasa, RaklaposJegyzekNyomtatasa. Each dialog's Closed callback prints its
        /// own form only when DialogResult has the value true. A null or false result prints
        /// nothing for that form.
        /// </summary>
        private void JegyzekUtolagosNyomtatas()
        {
            if (kivalasztottJegyzek.Kuldemenyek.Any(k => !k.IsInverz))
            {
                MainWindow.Confirm(new DialogParameters()
                {
                    Header = Lokalizacio.Instance.GetUIString("KERDES"),
                    Content = Lokalizacio.Instance.GetUIString("JEGYZEK_OSSZESITO_NYOMTATAS_KERDES"),
                    OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
                    CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM"),
                    Closed = delegate (object s, WindowClosedEventArgs args)
                    {
                        if (args.DialogResult.HasValue && args.DialogResult.Value)
                        {
                            OsszesitoJegyzekNyomtatasa();
                        }
                    }
                });
            }

            if (kivalasztottJegyzek.Kuldemenyek.Any(k => !k.IsInverz))
            {
                MainWindow.Confirm(new DialogParameters()
                {
                    Header = Lokalizacio.Instance.GetUIString("KERDES"),
                    Content = Lokalizacio.Instance.GetUIString("JEGYZEK_NYOMTATAS_KERDES"),
                    OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
                    CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM"),
                    Closed = delegate (object s, WindowClosedEventArgs args)
                    {
                        if (args.DialogResult.HasValue && args.DialogResult.Value)
                        {
                            JegyzekNyomtatasa();
                        }
                    }
                });
            }

            // The third form applies only to items with IsInverz false whose KezbHely is "RA" or
            // whose Kulonszolgaltatasok contains "K_EKE" or "K_EXT". The same filter is repeated
            // in the PDF method and in RaklaposJegyzekNyomtatasa, so all three must change
            // together.
            if (kivalasztottJegyzek.Kuldemenyek.Any(k => !k.IsInverz && (k.KezbHely == "RA" || k.Kulonszolgaltatasok.Contains("K_EKE") || k.Kulonszolgaltatasok.Contains("K_EXT"))))
            {
                MainWindow.Confirm(new DialogParameters()
                {
                    Header = Lokalizacio.Instance.GetUIString("KERDES"),
                    Content = Lokalizacio.Instance.GetUIString("JEGYZEK_EXTRA_NYOMTATAS_KERDES"),
                    OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
                    CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM"),
                    Closed = delegate (object s, WindowClosedEventArgs args)
                    {
                        if (args.DialogResult.HasValue && args.DialogResult.Value)
                        {
                            RaklaposJegyzekNyomtatasa();
                        }
                    }
                });
            }
        }

        private void JegyzekUtolagosNyomtatasPDF()
        {

                // selectedPath stays empty unless the dialog callback reports OK. An empty value
                // afterwards counts as a cancel and ends the method.
                string selectedPath = String.Empty;
                string cachedPath;
                using (var uow = new UnitOfWorkLocalDb())
                {
                    var iBeallitasokRepository = uow.Beallitasok;
                    // Reads the last used folder from the local settings store, defaulting to an
                    // empty string, and preselects it in the dialog.
                    cachedPath = iBeallitasokRepository.GetErtek<string>("LEZARAS_PDF_MENTESIUTVONAL", string.Empty);

                    FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog();
                    folderBrowserDialog.Description = Lokalizacio.Instance.GetUIString("CEL_MAPPA");
                    folderBrowserDialog.SelectedPath = cachedPath;

                    App.Current.SharedDialogService.ShowFolderDialog(folderBrowserDialog, (dlg, res) =>
                    {
                        if (res == DialogResult.OK)
                        {
                            selectedPath = dlg.SelectedPath;
                        }

                    });

                    // Stores the new choice only when one was made and it differs, so a cancel or an
                    // unchanged folder causes no write or commit.
                    if (!string.IsNullOrEmpty(selectedPath) && !cachedPath.Equals(selectedPath))
                    {
                        iBeallitasokRepository.InsertOrUpdate("LEZARAS_PDF_MENTESIUTVONAL", selectedPath);
                        uow.Commit();
                    }
                }

                // When no folder was chosen, no file is written. The settings unit of work has
                // already been disposed at this point.
                if (string.IsNullOrEmpty(selectedPath))
                {
                    return;
                }

                // The timestamp is taken once, so all PDFs of this run share one subfolder. For
                // example, with selectedPath Out and Id 42 the list goes to
                // Out\<stamp>\Jegyzék_42.pdf. This stamp comes from DateTime.Now, whereas the
                // fallback paths in the printing methods use Nyitas.
                var nyitas = DateTime.Now;
            if (kivalasztottJegyzek.Kuldemenyek.Any(k => !k.IsInverz))
            {
                // Each form is checked against the items again, mirroring
                // JegyzekUtolagosNyomtatas, and written to its own file. The Raklapos file is
                // produced only when the extra filter matches.
                OsszesitoJegyzekNyomtatasa(true, $"{selectedPath}\\{nyitas.ToString("yyyyMMdd_HHmmss")}\\Összesítő_{kivalasztottJegyzek.Id}.pdf");
            }

            if (kivalasztottJegyzek.Kuldemenyek.Any(k => !k.IsInverz))
            {
                JegyzekNyomtatasa(true, $"{selectedPath}\\{nyitas.ToString("yyyyMMdd_HHmmss")}\\Jegyzék_{kivalasztottJegyzek.Id}.pdf");
            }

            if (kivalasztottJegyzek.Kuldemenyek.Any(k => !k.IsInverz && (k.KezbHely == "RA" || k.Kulonszolgaltatasok.Contains("K_EKE") || k.Kulonszolgaltatasok.Contains("K_EXT"))))
            {
                RaklaposJegyzekNyomtatasa(true, $"{selectedPath}\\{nyitas.ToString("yyyyMMdd_HHmmss")}\\Raklapos_{kivalasztottJegyzek.Id}.pdf");
            }
        }

        #endregion Commands Implementation

        #region Nyomtatvany Printing

        /// <summary>
        /// Builds the header fields from KivalasztottJegyzek, then prints or saves the filtered
        /// items. Zaras must have a value, because Zaras.Value throws InvalidOperationException
        /// when it is null. FizMod is "Banki átutalás" only when UvKezMod is "UV_AT", and
        /// "Készpénzes" for any other value.
        /// </summary>
        private void RaklaposJegyzekNyomtatasa(bool toPDF = false, string filename = null)
        {
            var nyomtatvany = new RaklaposJegyzekNyomtatvanyManager
            {
                Felado = KivalasztottJegyzek.FeladoNev,
                FeladoTeljesCim = string.Format("{0} {1} {2}", KivalasztottJegyzek.FeladoIranyitoszam, KivalasztottJegyzek.FeladoTelepules, KivalasztottJegyzek.FeladoTeljeKozelebbiCim),
                FelvevoPostahelyNev = KivalasztottJegyzek.FelvevoHelyMegnevezes,
                FizMod = KivalasztottJegyzek.UvKezMod.Equals("UV_AT") ? "Banki átutalás" : "Készpénzes",
                Idoszak = string.Format("{0} - {1}", KivalasztottJegyzek.Nyitas.ToString("yyyy.MM.dd HH:mm"), KivalasztottJegyzek.Zaras.Value.ToString("yyyy.MM.dd HH:mm")),
                MegallapodasAzonosito = KivalasztottJegyzek.Megallapodas.Azonosito,
                VevoKod = App.Current.AktualisFelhasznalo.Azonosito,
                Datum = KivalasztottJegyzek.Feladas.ToString("yyyy.MM.dd")
            };
            // Passes a materialized list filtered the same way as the callers' guard. If no item
            // matches, the list is empty.
            nyomtatvany.Setkuldemenyek(KivalasztottJegyzek.Kuldemenyek.Where(k => !k.IsInverz && (k.KezbHely == "RA" || k.Kulonszolgaltatasok.Contains("K_EKE") || k.Kulonszolgaltatasok.Contains("K_EXT"))).ToList());

            if (toPDF == true)
            {
                // A null or whitespace filename falls back to a path built from the list's Nyitas
                // time and Id. The PDF command always supplies a non-blank path, so this fallback
                // applies only when toPDF is true and no filename is given.
                nyomtatvany.MentesEgyPdfbe(!string.IsNullOrWhiteSpace(filename) ? filename : (@"C:\Jegyzékzárás\" + KivalasztottJegyzek.Nyitas.ToString("yyyyMMdd_HHmmss") + @"\Raklapos_" + KivalasztottJegyzek.Id.ToString() + ".pdf"));
            }
            else
            {
                // Uses the printer settings stored for the Feladojegyzek form type. If none are
                // returned, nothing is printed and no message is shown. Landscape is copied from
                // the default page settings before Nyomtatas, so the layout follows the configured
                // page.
                var printerSettings = App.Current.GetPrinterSettings(Model.CimiratNyomtatasBeallitas.NyomtatvanyTipusok.Feladojegyzek);
                if (printerSettings != null)
                {
                    nyomtatvany.Landscape = printerSettings.DefaultPageSettings.Landscape;
                    nyomtatvany.Nyomtatas(printerSettings);
                }
            }
        }

        /// <summary>
        /// Uses the same header as the other two printing methods. It differs in its manager type,
        /// in taking every item with IsInverz false, and in the Összesítő_ fallback file prefix.
        /// </summary>
        private void OsszesitoJegyzekNyomtatasa(bool toPDF = false, string filename = null)
        {
            var nyomtatvany = new JegyzekOsszesitoNyomtatvanyManager
            {
                Felado = KivalasztottJegyzek.FeladoNev,
                FeladoTeljesCim = string.Format("{0} {1} {2}", KivalasztottJegyzek.FeladoIranyitoszam, KivalasztottJegyzek.FeladoTelepules, KivalasztottJegyzek.FeladoTeljeKozelebbiCim),
                FelvevoPostahelyNev = KivalasztottJegyzek.FelvevoHelyMegnevezes,
                FizMod = KivalasztottJegyzek.UvKezMod.Equals("UV_AT") ? "Banki átutalás" : "Készpénzes",
                Idoszak = string.Format("{0} - {1}", KivalasztottJegyzek.Nyitas.ToString("yyyy.MM.dd HH:mm"), KivalasztottJegyzek.Zaras.Value.ToString("yyyy.MM.dd HH:mm")),
                MegallapodasAzonosito = KivalasztottJegyzek.Megallapodas.Azonosito,
                VevoKod = App.Current.AktualisFelhasznalo.Azonosito,
                Datum = KivalasztottJegyzek.Feladas.ToString("yyyy.MM.dd")
            };
            nyomtatvany.Setkuldemenyek(KivalasztottJegyzek.Kuldemenyek.Where(k => !k.IsInverz).ToList());

            if (toPDF == true)
            {
                nyomtatvany.MentesEgyPdfbe(!string.IsNullOrWhiteSpace(filename) ? filename : (@"C:\Jegyzékzárás\" + KivalasztottJegyzek.Nyitas.ToString("yyyyMMdd_HHmmss") + @"\Összesítő_" + KivalasztottJegyzek.Id.ToString() + ".pdf"));
            }
            else
            {
                var printerSettings = App.Current.GetPrinterSettings(Model.CimiratNyomtatasBeallitas.NyomtatvanyTipusok.Feladojegyzek);
                if (printerSettings != null)
                {
                    nyomtatvany.Landscape = printerSettings.DefaultPageSettings.Landscape;
                    nyomtatvany.Nyomtatas(printerSettings);
                }
            }
    		}

        /// <summary>
        /// Has the same shape as OsszesitoJegyzekNyomtatasa and the same item filter, but uses
        /// JegyzekNyomtatvanyManager and the Jegyzék_ fallback prefix.
        /// </summary>
        private void JegyzekNyomtatasa(bool toPDF = false, string filename = null)
        {
            var nyomtatvany = new JegyzekNyomtatvanyManager
            {
                Felado = KivalasztottJegyzek.FeladoNev,
                FeladoTeljesCim = string.Format("{0} {1} {2}", KivalasztottJegyzek.FeladoIranyitoszam, KivalasztottJegyzek.FeladoTelepules, KivalasztottJegyzek.FeladoTeljeKozelebbiCim),
                FelvevoPostahelyNev = KivalasztottJegyzek.FelvevoHelyMegnevezes,
                FizMod = KivalasztottJegyzek.UvKezMod.Equals("UV_AT") ? "Banki átutalás" : "Készpénzes",
                Idoszak = string.Format("{0} - {1}", KivalasztottJegyzek.Nyitas.ToString("yyyy.MM.dd HH:mm"), KivalasztottJegyzek.Zaras.Value.ToString("yyyy.MM.dd HH:mm")),
                MegallapodasAzonosito = KivalasztottJegyzek.Megallapodas.Azonosito,
                VevoKod = App.Current.AktualisFelhasznalo.Azonosito,
                Datum = KivalasztottJegyzek.Feladas.ToString("yyyy.MM.dd")
            };
            nyomtatvany.Setkuldemenyek(KivalasztottJegyzek.Kuldemenyek.Where(k => !k.IsInverz).ToList());

            if (toPDF == true)
            {
                nyomtatvany.MentesEgyPdfbe(!string.IsNullOrWhiteSpace(filename) ? filename : (@"C:\Jegyzékzárás\" + KivalasztottJegyzek.Nyitas.ToString("yyyyMMdd_HHmmss") + @"\Jegyzék_" + KivalasztottJegyzek.Id.ToString() + ".pdf"));
            }
            else
            {
                var printerSettings = App.Current.GetPrinterSettings(Model.CimiratNyomtatasBeallitas.NyomtatvanyTipusok.Feladojegyzek);
                if (printerSettings != null)
                {
                    nyomtatvany.Landscape = printerSettings.DefaultPageSettings.Landscape;
                    nyomtatvany.Nyomtatas(printerSettings);
                }
            }
        }
        #endregion Nyomtatvany Printing

        #endregion Commands

        #region Events

        public event EventHandler<FeladojegyzekEventArgs> KuldemenyListaRequested;

        /// <summary>
        /// Passes the current selection in FeladojegyzekEventArgs. KuldemenyekCommand runs only
        /// with a selection, so the argument is non-null on that path.
        /// </summary>
        protected void OnKuldemenyListaRequested()
        {
            if (KuldemenyListaRequested != null)
            {
                KuldemenyListaRequested(this, new FeladojegyzekEventArgs(KivalasztottJegyzek));
            }
        }

        public event EventHandler VisszaLepesRequested;
        protected void OnVisszaLepesRequested()
        {
            if (VisszaLepesRequested != null)
            {
                VisszaLepesRequested(this, EventArgs.Empty);
            }
        }

        public event EventHandler<WizardRequestedEventArgs> EfjWizardRequested;
        /// <summary>
        /// Wraps the generator in a new WizardRequestedEventArgs with this view model as sender.
        /// Listeners therefore subscribe here instead of to each Generator created per command run.
        /// </summary>
        protected void OnEfjWizardRequested(Generator generator)
        {
            if (EfjWizardRequested != null)
            {
                EfjWizardRequested(this, new WizardRequestedEventArgs(generator));
            }
        }

        #endregion Events


        #region Private Fields

        private ObservableCollection<Feladojegyzek> jegyzekek;
        private Feladojegyzek kivalasztottJegyzek;

        #endregion Private Fields

        #region Private Methods

        /// <summary>
        /// Calls ReloadUow before GetLezartJegyzekek, so the query runs after the reload. It
        /// replaces the jegyzekek field with a new collection but raises no PropertyChanged for
        /// Jegyzekek.
        /// </summary>
        public void Populate()
        {
            FeladojegyzekManager.Instance.ReloadUow();
            jegyzekek = new ObservableCollection<Feladojegyzek>(FeladojegyzekManager.Instance.GetLezartJegyzekek());
        }

        private void TajekoztatoEmailKuldes(BeallitasokManager beallitasokMgr)
        {
            // Sends only when the stored setting is Aktiv. Otherwise the command returns without
            // sending anything.
            if (beallitasokMgr.GetTajekoztatoEmailBeallitas().Aktiv)
            {
                // Hands every item of the list to TajekoztatoEmail, including IsInverz items and
                // those without a CimzettEmail. The can-execute filter only decides whether the
                // command is enabled.
                var kuldemenyek = KivalasztottJegyzek.Kuldemenyek.ToList();
                TajekoztatoEmail tajEmail = new TajekoztatoEmail(kuldemenyek, App.Current.EmailManager);
                tajEmail.EmailKuldes();
            }
        }
        #endregion Private Methods

    }

}
