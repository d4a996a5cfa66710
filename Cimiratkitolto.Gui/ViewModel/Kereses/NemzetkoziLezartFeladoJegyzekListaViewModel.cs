/*
 * Lists the NemzetkoziFeladojegyzek items returned by GetLezartJegyzekek, loaded on the first read
 * of Jegyzekek, and acts on the one held in KivalasztottJegyzek. The navigation commands only
 * raise events (KuldemenyListaRequested, SzallitasMegrendelesRequested, VisszaLepesRequested) for
 * a host to handle. The two electronic-list commands start a NemzetkoziGenerator on the Email or
 * Kozvetlen channel and pass its wizard request on as EfjWizardRequested. The print commands
 * either confirm and then print, or ask for a folder and write a PDF. The informational email is
 * sent only when its setting is active.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Efj;
using Cimiratkitolto.Logic.Nyomtatvanyok;
using Cimiratkitolto.Logic.PdfTools;
using Cimiratkitolto.Model;
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Input;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    internal class NemzetkoziLezartFeladoJegyzekListaViewModel : ViewModelBase
    {
        #region Fields

        /// <summary>
        /// Every command field stays null until its property is first read, and is then reused.
        /// </summary>
        private ParameterizedRelayCommand eFeladoJegyzekEmailCommand;
        private ParameterizedRelayCommand eFeladoJegyzekWSCommand;
        private ICommand jegyzekNyomtatasaCommand;
        private ICommand jegyzekNyomtatasaPDFCommand;
        /// <summary>
        /// Null until the first read of Jegyzekek, which calls Populate to fill it.
        /// </summary>
        private ObservableCollection<NemzetkoziFeladojegyzek> jegyzekek;
        private NemzetkoziFeladojegyzek kivalasztottJegyzek;
        private RelayCommand kuldemenyekCommand;
        private RelayCommand szallitasCommand;
        private RelayCommand tajekoztatoEmailCommand;
        private RelayCommand visszaCommand;

        #endregion Fields

        #region Constructors

        public NemzetkoziLezartFeladoJegyzekListaViewModel()
            :base(false)
        {
        }

        #endregion Constructors

        #region Properties

        public RelayCommand KuldemenyekCommand => kuldemenyekCommand ?? (kuldemenyekCommand = new RelayCommand(KuldemenyekCommandExecute, KuldemenyekCommandCanExecute));

        /// <summary>
        /// CanExecute for both electronic-list commands tests only the command parameter, while
        /// Execute ignores the parameter and works on kivalasztottJegyzek.
        /// </summary>
        public ParameterizedRelayCommand EFeladoJegyzekEmailCommand => eFeladoJegyzekEmailCommand ?? (eFeladoJegyzekEmailCommand = new ParameterizedRelayCommand(EFeladoJegyzekEmailCommandExecute, EFeladoJegyzekEmailCommandCanExecute));

        public ParameterizedRelayCommand EFeladoJegyzekWSCommand => eFeladoJegyzekWSCommand ?? (eFeladoJegyzekWSCommand = new ParameterizedRelayCommand(EFeladoJegyzekWSCommandExecute, EFeladoJegyzekWSCommandCanExecute));

        public RelayCommand TajekoztatoEmailCommand => tajekoztatoEmailCommand ?? (tajekoztatoEmailCommand = new RelayCommand(TajekoztatoEmailCommandExecute, TajekoztatoEmailCommandCanExecute));

        public RelayCommand SzallitasMegrendelesCommand => szallitasCommand ?? (szallitasCommand = new RelayCommand(SzallitasCommandExecute, SzallitasCommandCanExecute));

        public RelayCommand VisszaCommand => visszaCommand ?? (visszaCommand = new RelayCommand(VisszaCommandExecute, VisszaCommandCanExecute));

        /// <summary>
        /// Enabled only when a list is selected and it holds at least one non-inverz kuldemeny; a
        /// list with only inverz items leaves printing disabled, matching the filter in
        /// JegyzekNyomtatasa that prints only non-inverz items.
        /// </summary>
        public ICommand JegyzekNyomtatasaCommand => jegyzekNyomtatasaCommand ?? (jegyzekNyomtatasaCommand = new RelayCommand(JegyzekUtolagosNyomtatas,
                    () => kivalasztottJegyzek != null
                            && kivalasztottJegyzek.Kuldemenyek.Any(k => !k.IsInverz)));


        public ICommand JegyzekNyomtatasaPDFCommand => jegyzekNyomtatasaPDFCommand ?? (jegyzekNyomtatasaPDFCommand = new RelayCommand(JegyzekUtolagosNyomtatasPDF,
                    () => kivalasztottJegyzek != null
                            && kivalasztottJegyzek.Kuldemenyek.Any(k => !k.IsInverz)));


        public NemzetkoziFeladojegyzek KivalasztottJegyzek
        {
            get
            {
                return kivalasztottJegyzek;
            }

            set
            {
                if (kivalasztottJegyzek != value)
                {
                    kivalasztottJegyzek = value;
                    OnPropertyChanged("KivalasztottJegyzek");
                }
            }
        }

        /// <summary>
        /// The first read triggers Populate; later reads return the same collection until Populate
        /// is called again and reassigns the field.
        /// </summary>
        public ObservableCollection<NemzetkoziFeladojegyzek> Jegyzekek
        {
            get
            {
                if (jegyzekek == null)
                {
                    Populate();
                }

                return jegyzekek;
            }
        }

        #endregion Properties

        #region Methods

        private void KuldemenyekCommandExecute()
        {
            OnKuldemenyListaRequested();
        }

        private bool KuldemenyekCommandCanExecute()
        {
            return KivalasztottJegyzek != null;
        }

        private void EFeladoJegyzekEmailCommandExecute(object parameter)
        {
            // A new generator is made per execution, and the handler is attached before Start so
            // that a wizard request raised during Start is still caught and forwarded.
            var generator = new NemzetkoziGenerator(kivalasztottJegyzek);
            generator.WizardRequested += efjGenerator_WizardRequested;
            generator.Start(EfjCsatorna.Email);
        }

        private void EFeladoJegyzekWSCommandExecute(object parameter)
        {
            var generator = new NemzetkoziGenerator(kivalasztottJegyzek);
            generator.WizardRequested += efjGenerator_WizardRequested;
            generator.Start(EfjCsatorna.Kozvetlen);
        }

        private void efjGenerator_WizardRequested(object sender, WizardRequestedEventArgs e)
        {
            // The as-cast yields null if the generator is not a NemzetkoziGenerator, and that null
            // is forwarded unchanged.
            OnEfjWizardRequested(e.Generator as NemzetkoziGenerator);
        }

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
            var beallitasokMgr = new BeallitasokManager();
            TajekoztatoEmailKuldes(beallitasokMgr);
        }

        private bool TajekoztatoEmailCommandCanExecute()
        {
            if (KivalasztottJegyzek != null)
            {
                // Enabled when at least one non-inverz kuldemeny has an email address; the sending
                // step itself receives the whole kuldemeny list.
                return KivalasztottJegyzek.Kuldemenyek.Any(x => !x.IsInverz && !string.IsNullOrEmpty(x.CimzettEmail));
            }

            return false;
        }

        private void SzallitasCommandExecute()
        {
            OnSzallitasMegrendelesRequested();
        }

        public event EventHandler SzallitasMegrendelesRequested;

        private void OnSzallitasMegrendelesRequested()
        {
            if (SzallitasMegrendelesRequested != null)
            {
                SzallitasMegrendelesRequested(this, EventArgs.Empty);
            }
        }

        private bool SzallitasCommandCanExecute()
        {
            return KivalasztottJegyzek != null;
        }

        private void VisszaCommandExecute()
        {
            OnVisszaLepesRequested();
        }

        private bool VisszaCommandCanExecute()
        {
            return true;
        }

        /// <summary>
        /// Asks for confirmation and prints only when the dialog closes with a true result; a
        /// cancel or a null result does nothing. The Any() test counts inverz items too, although
        /// CanExecute already requires a non-inverz one.
        /// </summary>
        private void JegyzekUtolagosNyomtatas()
        {
            if(kivalasztottJegyzek.Kuldemenyek.Any())
            {
                var parameters = new DialogParameters
                {
                    Header = Lokalizacio.Instance.GetUIString("KERDES"),
                    Content = Lokalizacio.Instance.GetUIString("JEGYZEK_NYOMTATAS_KERDES"),
                    OkButtonContent = Lokalizacio.Instance.GetUIString("IGEN"),
                    CancelButtonContent = Lokalizacio.Instance.GetUIString("NEM"),
                    Closed = (s, args) =>
                    {
                        if (args.DialogResult.HasValue && args.DialogResult.Value)
                        {
                            this.JegyzekNyomtatasa(toPDF: false);
                        }
                    },
                };


                MainWindow.Confirm(parameters);
            }
        }

        private void JegyzekUtolagosNyomtatasPDF()
        {
            // Stays empty if the folder dialog is cancelled, and no PDF is then generated below.
            string selectedPath = string.Empty;

            // The unit of work spans both reading and saving the default folder; the saved path,
            // or an empty string if none is saved, becomes the dialog's starting folder.
            using (UnitOfWorkLocalDb uow = new UnitOfWorkLocalDb())
            {
                var repository = uow.Beallitasok;
                var pdfPath = repository.GetErtek<string>("LEZARAS_PDF_MENTESIUTVONAL", string.Empty);
                
                var folderDialog = new System.Windows.Forms.FolderBrowserDialog
                {
                    Description = Lokalizacio.Instance.GetUIString("CEL_MAPPA"),
                    SelectedPath = pdfPath,
                };

                // The code after this call reads selectedPath, so it depends on the callback
                // having run by the time ShowFolderDialog returns.
                App.Current.SharedDialogService.ShowFolderDialog(folderDialog, (dlg, res) =>
                {
                    if (res == System.Windows.Forms.DialogResult.OK)
                    {
                        selectedPath = dlg.SelectedPath;
                    }
                });

                // The chosen folder is stored as the next default only when one was chosen and it
                // differs from the saved one, so a cancel or an unchanged choice skips the commit.
                if (!string.IsNullOrEmpty(selectedPath) && !pdfPath.Equals(selectedPath))
                {
                    repository.InsertOrUpdate("LEZARAS_PDF_MENTESIUTVONAL", selectedPath);
                    uow.Commit();
                }
            }

            // The PDF goes into a subfolder named after the current time, so each export lands in
            // its own folder; for Id 42 the result is
            // <folder>\<yyyyMMdd_HHmmss>\Nemzetközi_Jegyzék_42.pdf.
            if (!string.IsNullOrEmpty(selectedPath) && kivalasztottJegyzek.Kuldemenyek.Any())
            {
                var filename = $@"{selectedPath}\{DateTime.Now.ToString("yyyyMMdd_HHmmss")}\Nemzetközi_Jegyzék_{kivalasztottJegyzek.Id}.pdf";
                this.JegyzekNyomtatasa(toPDF: true, filename: filename);
            }
        }

        /// <summary>
        /// Fills the form header from the selected list. This requires kivalasztottJegyzek and its
        /// Megallapodas to be non-null, and Zaras to have a value, because Zaras.Value throws when
        /// it is empty.
        /// </summary>
        private void JegyzekNyomtatasa(bool toPDF = false, string filename = null)
        {
            NemzetkoziJegyzekNyomtatvanyManager nyomtatvanyManager = new NemzetkoziJegyzekNyomtatvanyManager()
            {
                Felado = kivalasztottJegyzek.FeladoNev,
                FeladoTeljesCim = string.Format("{0} {1} {2}", kivalasztottJegyzek.FeladoIranyitoszam, kivalasztottJegyzek.FeladoTelepules, kivalasztottJegyzek.FeladoTeljeKozelebbiCim),
                FelvevoPostahelyNev = kivalasztottJegyzek.FelvevoHelyMegnevezes,
                Idoszak = string.Format("{0} - {1}", kivalasztottJegyzek.Nyitas.ToString("yyyy.MM.dd HH:mm"), kivalasztottJegyzek.Zaras.Value.ToString("yyyy.MM.dd HH:mm")),
                MegallapodasAzonosito = kivalasztottJegyzek.Megallapodas.Azonosito,
                VevoKod = App.Current.AktualisFelhasznalo.Azonosito,
                Datum = kivalasztottJegyzek.Feladas.ToString("yyyy.MM.dd")
            };

            // Only non-inverz kuldemenyek go on the form, the same rule the print commands'
            // CanExecute uses.
            nyomtatvanyManager.Setkuldemenyek(kivalasztottJegyzek.Kuldemenyek.Where(k => !k.IsInverz).ToList());

            if (toPDF)
            {
                // A blank or whitespace filename falls back to a fixed path built from the list's
                // Nyitas timestamp and Id.
                var pdfPath = !string.IsNullOrWhiteSpace(filename)
                    ? filename
                    : string.Format(@"C:\Jegyzékzárás\{0}\Nemzetközi_Jegyzék_{1}.pdf", kivalasztottJegyzek.Nyitas.ToString("yyyyMMdd_HHmmss"), kivalasztottJegyzek.Id);
                nyomtatvanyManager.MentesEgyPdfbe(pdfPath);
            }
            else
            {
                // A null result means no printer settings were obtained, and nothing is printed;
                // otherwise the page orientation is copied from the settings before printing.
                var printerSettings = App.Current.GetPrinterSettings(Model.CimiratNyomtatasBeallitas.NyomtatvanyTipusok.Feladojegyzek, null, true, 1);

                if (printerSettings != null)
                {
                    nyomtatvanyManager.Landscape = printerSettings.DefaultPageSettings.Landscape;

                    nyomtatvanyManager.Nyomtatas(printerSettings);
                }
            }
        }

        public event EventHandler<NemzetkoziFeladojegyzekEventArgs> KuldemenyListaRequested;

        protected void OnKuldemenyListaRequested()
        {
            if (KuldemenyListaRequested != null)
            {
                // The event args carry the currently selected list, so the handler knows which
                // list's kuldemenyek to show.
                KuldemenyListaRequested(this, new NemzetkoziFeladojegyzekEventArgs(KivalasztottJegyzek));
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

        protected void OnEfjWizardRequested(NemzetkoziGenerator generator)
        {
            if (EfjWizardRequested != null)
            {
                EfjWizardRequested(this, new WizardRequestedEventArgs(generator));
            }
        }

        public void Populate()
        {
            // The manager's unit of work is reloaded before the closed lists are read, and the
            // results are copied into a new collection.
            NemzetkoziFeladojegyzekManager.Instance.ReloadUow();
            jegyzekek = new ObservableCollection<NemzetkoziFeladojegyzek>(NemzetkoziFeladojegyzekManager.Instance.GetLezartJegyzekek());
        }

        private void TajekoztatoEmailKuldes(BeallitasokManager beallitasokMgr)
        {
            // When the informational email setting is inactive, the command finishes without
            // sending anything or telling the user.
            if (beallitasokMgr.GetTajekoztatoEmailBeallitas().Aktiv)
            {
                var tajekoztatoEmail = new NemzetkoziTajekoztatoEmail(KivalasztottJegyzek.Kuldemenyek.ToList(), App.Current.EmailManager);
                tajekoztatoEmail.EmailKuldes();
            }
        }

        #endregion Methods
    }
}
