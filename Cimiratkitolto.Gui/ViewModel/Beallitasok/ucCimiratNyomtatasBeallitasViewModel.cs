/*
 * Backs a settings screen for address-label printing. The constructor reads the stored label
 * settings and QR-code settings through BeallitasokManager, copies them into bindable properties
 * and registers length rules with Validator. Property setters keep the dependent state current:
 * free-text visibility, QR budget counters, printer display names and IsValid. SaveExecute writes
 * both settings objects back. BackExecute compares a fresh snapshot with the stored label settings
 * and asks for confirmation before raising BackSelected. Printer choices are held as strings
 * produced by PrinterSettingsSerializer. The inverse-image text is edited on a separate view that
 * the parent view model switches to and back from.
 */
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Forms;
using DialogParameters = Telerik.Windows.Controls.DialogParameters;
using WindowClosedEventArgs = Telerik.Windows.Controls.WindowClosedEventArgs;

namespace Cimiratkitolto.Gui.ViewModel.Beallitasok
{
    /// <summary>
    /// Holds one screen's editable copy of the settings. Nothing reaches storage until SaveExecute
    /// runs, so any property change stays local to this instance until then.
    /// </summary>
    internal class ucCimiratNyomtatasBeallitasViewModel : ViewModelBase
    {
        /// <summary>
        /// Raised by OnBackSelected once the screen may be left: directly when nothing changed,
        /// after a confirmed discard, or after the save alert closes.
        /// </summary>
        public event EventHandler BackSelected;
        /// <summary>
        /// Used only through a cast to ucBeallitasokNagyVezerloViewModel when switching views. If
        /// the parent is of another type, the cast yields null and the view switch throws.
        /// </summary>
        private readonly ViewModelBase _parrent;
        /// <summary>
        /// The three localized strings below are read once, at construction, and are later joined
        /// with sSzeparator to build the tile header for the inverse editor and for this screen.
        /// </summary>
        private readonly string sInverzCimiratTajekoztatoBeallitasa = Lokalizacio.Instance.GetUIString("INVERZ_CIMIRAT_TAJEKOZTATO_BEALLITASA");
        private readonly string sBeallitasok = Lokalizacio.Instance.GetUIString("BEALLITASOK");
        private readonly string sCimiratNyomtatas = Lokalizacio.Instance.GetUIString("CIMIRAT_NYOMTATAS_BEALLITASOK");
        /// <summary>
        /// Placed between the section name and the page name in App.Current.ActiveTileHeader.
        /// </summary>
        private readonly string sSzeparator = " / ";
        /// <summary>
        /// The inverse-image text as loaded, or an empty string when the stored value was null.
        /// BNormalInverzCimiartkep falls back to it when switched off. Because it is readonly, text
        /// saved from the inverse editor never updates it.
        /// </summary>
        private readonly string sNormalInverzCimiartkep_original;

        private bool _BAutomatikusNyomtatasFeladasOsszesito;
        private bool _BAutomatikusNyomtatasFeladojegyzek;
        private bool _BAutomatikusNyomtatasRaklapos;
        /// <summary>
        /// Built lazily by EtikettBeallitasokLista. The same dictionary instance serves every
        /// lookup that matches a stored key to its display pair.
        /// </summary>
        private Dictionary<EtikettTipus, string> _EtikettBeallitasokLista;
        /// <summary>
        /// Built lazily by EtikettElhelyezkedeseLista, with three layout entries.
        /// </summary>
        private Dictionary<NyomtatvanyFormatuma, string> _EtikettElhelyezkedeseLista;
        private int _FeladasOsszesitoPeldany;
        private int _FeladojegyzekPeldany;
        private int _RaklaposPeldany;
        private bool _isValid;
        private bool bAutomatikusNyomtatas;
        private bool bAutomatikusNyomtatasBCR;
        private bool bEmail;
        private bool bEmailCimzett;
        private bool bEmailKuldes;
        /// <summary>
        /// True when no custom inverse image is kept. The stored model signals this by a null
        /// sInverzCimiratkep.
        /// </summary>
        private bool bNormalInverzCimiartkep;
        private bool bPDFFajlKeszitese;
        private bool bTelefon;
        private bool bTelefonCimzett;
        private bool bUgyfeladat1;
        private bool bUgyfeladat2;
        private bool isJobbBalEnabled;
        private bool isQrKodAktiv;
        private bool isSzabadSzovegVisibleBal;
        private bool isSzabadSzovegVisibleJobb;
        private bool isSzabadSzovegVisibleQrKod;
        private string mappa;
        /// <summary>
        /// Working QR content list. The reorder commands replace it with a sorted copy, and
        /// QrKodTartalomLista wraps it in a new collection on every read.
        /// </summary>
        private List<QrKodTartalomListaElemViewModel> qrKodTartalomLista;
        private string sEtikettBeallitasok_SzabadszovegBal;
        private string sEtikettBeallitasok_SzabadszovegJobb;
        /// <summary>
        /// Current inverse-image text. It is null while BNormalInverzCimiartkep is true, and it is
        /// sent as null on save and back in that case.
        /// </summary>
        private string sNormalInverzCimiartkep;
        private string sQrKodBeallitas_Szabadszoveg;
        private KeyValuePair<EtikettTipus, string> selectedEtikettBeallitasBal;
        private KeyValuePair<EtikettTipus, string> selectedEtikettBeallitasJobb;
        private KeyValuePair<NyomtatvanyFormatuma, string> selectedEtikettElhelyezkedese;
        /// <summary>
        /// Drives the up/down commands' CanExecute and the free-text QR box visibility.
        /// </summary>
        private QrKodTartalomListaElemViewModel selectedQrKodElem;
        private int uzletiEltolas;
        private int uzletiX;
        private int uzletiY;
        private string alapertelmezettNyomtatoCimiratA4;
        private bool alapertelmezettNyomtatoEngedelyezveCimiratA4;
        private string alapertelmezettNyomtatoCimiratA5;
        private bool alapertelmezettNyomtatoEngedelyezveCimiratA5;
        private bool alapertelmezettNyomtatoEngedelyezveFeladojegyzek;
        private string alapertelmezettNyomtatoFeladojegyzek;
        private bool alapertelmezettNyomtatoEngedelyezveTertiveveny;
        private string alapertelmezettNyomtatoTertiveveny;

        /// <summary>
        /// Loads the stored settings and applies them through the property setters, so every
        /// dependent flag and counter is computed as if the user had entered the values. The order
        /// of the steps matters, as noted below.
        /// </summary>
        public ucCimiratNyomtatasBeallitasViewModel(ViewModelBase parrent) : base(false)
        {
            this._parrent = parrent;

            CimiratNyomtatasBeallitas oCim;
            QrKodBeallitasok bQortKod = null;

            // Both settings objects are read inside one manager scope. The manager is disposed
            // before any property is touched.
            using (BeallitasokManager m = new BeallitasokManager())
            {

                oCim = m.GetCimiratNyomtatasBeallitas();
                bQortKod = m.GetQrKodBeallitasok();
            }

            {
                // Each assignment goes through a setter, so PropertyChanged fires and any
                // dependent state is updated immediately.
                this.Mappa = oCim.sCimiratMentesiUtvonal;
                this.BEmail = oCim.bEmail;
                this.BEmailKuldes = oCim.bEmailKuldes;
                this.BTelefon = oCim.bTelefon;
                this.BEmailCimzett = oCim.bEmailCimzett;
                this.BTelefonCimzett = oCim.bTelefonCimzett;
                this.BUgyfeladat1 = oCim.bUgyfeladat1;
                this.BUgyfeladat2 = oCim.bUgyfeladat2;
                this.BPDFFajlKeszitese = oCim.bPDFFajlKeszitese;

                // The free-text setters also build the byte counter through SetHossz. A null
                // stored text would throw inside CalculateTextByte.
                this.SEtikettBeallitasok_SzabadszovegBal = oCim.sEtikettBeallitasok_SzabadszovegBal;
                this.SEtikettBeallitasok_SzabadszovegJobb = oCim.sEtikettBeallitasok_SzabadszovegJobb;
                // Finds the stored layout in the lazily built dictionary. If the key is not
                // present, the default pair is returned. The setter runs FormatumValtozott and
                // Validate before any rule is registered.
                this.SelectedEtikettElhelyezkedese = EtikettElhelyezkedeseLista
                    .Where(e => e.Key == oCim.sEtikettElhelyezkedese).FirstOrDefault();
                this.UzletiEltolas = oCim.iNormalUzletiEltolas;
                this.UzletiX = oCim.iNormalUzletiX;
                this.UzletiY = oCim.iNormalUzletiY;
                this.AlapertelmezettNyomtatoEngedelyezveCimiratA4 = oCim.bAlapertelmezettNyomtatoEngedelyezveCimiratA4;
                this.AlapertelmezettNyomtatoEngedelyezveCimiratA5 = oCim.bAlapertelmezettNyomtatoEngedelyezveCimiratA5;
                this.AlapertelmezettNyomtatoEngedelyezveFeladojegyzek = oCim.bAlapertelmezettNyomtatoEngedelyezveFeladojegyzek;
                this.AlapertelmezettNyomtatoEngedelyezveTertiveveny = oCim.bAlapertelmezettNyomtatoEngedelyezveTertiveveny;
                this.AlapertelmezettNyomtatoCimiratA4 = oCim.sAlapertelmezettNyomtatoCimiratA4;
                this.AlapertelmezettNyomtatoCimiratA5 = oCim.sAlapertelmezettNyomtatoCimiratA5;
                this.AlapertelmezettNyomtatoFeladojegyzek = oCim.sAlapertelmezettNyomtatoFeladojegyzek;
                this.AlapertelmezettNyomtatoTertiveveny = oCim.sAlapertelmezettNyomtatoTertiveveny;
                this.BAutomatikusNyomtatas = oCim.bAutomatikusNyomtatas;
                this.BAutomatikusNyomtatasBCR = oCim.bAutomatikusNyomtatasBCR;

                // Setting this flag runs the setter, which overwrites sNormalInverzCimiartkep from
                // the readonly original. That original is still unassigned at this point, so the
                // next line must restore the loaded text.
                this.BNormalInverzCimiartkep = oCim.sInverzCimiratkep == null;
                // Written to the field directly rather than through a setter, so that it undoes
                // the overwrite made by the previous setter call.
                this.sNormalInverzCimiartkep = oCim.sInverzCimiratkep;
                // Example: if the stored value is null, this becomes an empty string. If the
                // stored value is "x", it becomes "x".
                this.sNormalInverzCimiartkep_original = BNormalInverzCimiartkep ? String.Empty : oCim.sInverzCimiratkep;
                this.BAutomatikusNyomtatasFeladasOsszesito = oCim.bAutomatikusNyomtatasOsszesito;
                this.BAutomatikusNyomtatasFeladojegyzek = oCim.bAutomatikusNyomtatasFeladojegyzek;
                this.BAutomatikusNyomtatasRaklapos = oCim.bAutomatikusNyomtatasRaklapos;
                this.FeladasOsszesitoPeldany = oCim.iFeladasOsszesitoPeldany;
                this.FeladojegyzekPeldany = oCim.iFeladojegyzekPeldany;
                this.RaklaposPeldany = oCim.iRaklaposPeldany;

                // Set before the list exists. This setter only reads the selected element and the
                // two side selections, and both are still unset here.
                this.IsQrKodAktiv = bQortKod.IsAktiv;
                // Must exist before QrKodBeallitas_Szabadszoveg is assigned, because that setter
                // calls RefreshQrKodState, which queries this list. On that first call the list is
                // empty, so the refresh does nothing.
                this.qrKodTartalomLista = new List<QrKodTartalomListaElemViewModel>();
                this.QrKodBeallitas_Szabadszoveg = bQortKod.SzabadSzoveg;
                foreach (var item in bQortKod.Tartalom)
                {
                    // Wraps each stored content item. Each item's SelectedChange triggers a
                    // recalculation of the QR byte budget, so ticking or unticking an item updates
                    // the enabled states and the counters at once.
                    QrKodTartalomListaElemViewModel q = new QrKodTartalomListaElemViewModel(bQortKod, item);
                    q.SelectedChange += new EventHandler((o, s) => RefreshQrKodState());
                    qrKodTartalomLista.Add(q);
                }

                // Both free-text rules apply only while the matching side shows its free-text box.
                // A hidden text never blocks saving.
                this.Validator.AddRule(() => this.SEtikettBeallitasok_SzabadszovegBal, () =>
                {
                    RuleResult result = new RuleResult();
                    if (this.IsSzabadSzovegVisibleBal)
                    {
                        // The limit is 275 UTF-16 characters, checked through Length. The visible
                        // counter counts UTF-8 bytes instead. For example, "ő" counts 1 here but 2
                        // on the counter.
                        if (!String.IsNullOrEmpty(this.SEtikettBeallitasok_SzabadszovegBal)
                            && this.SEtikettBeallitasok_SzabadszovegBal.Length > 275)
                        {
                            result.AddError(Lokalizacio.Instance.GetUIString("CIM_NYOM1"));
                        }
                    }

                    return result;
                });
                // Same rule as the left side, applied to the right-side free text.
                this.Validator.AddRule(() => this.SEtikettBeallitasok_SzabadszovegJobb, () =>
                {
                    RuleResult result = new RuleResult();
                    if (this.IsSzabadSzovegVisibleJobb)
                    {
                        if (!String.IsNullOrEmpty(this.SEtikettBeallitasok_SzabadszovegJobb)
                            && this.SEtikettBeallitasok_SzabadszovegJobb.Length > 275)
                        {
                            result.AddError(Lokalizacio.Instance.GetUIString("CIM_NYOM1"));
                        }
                    }

                    return result;
                });
                // Runs after the rules exist. For the TekercsEgymasAlatt layout it resets both
                // sides to Ures and disables them. The next two assignments then apply the stored
                // selections on top of that reset.
                this.FormatumValtozott();
                // Selecting a side runs ChangeEtikettBeallitas and Validate, which sets the
                // free-text visibility that the rules depend on.
                this.SelectedEtikettBeallitasBal = EtikettBeallitasokLista
                                .Where(e => e.Key == oCim.sEtikettBeallitasokBal).FirstOrDefault();

                this.SelectedEtikettBeallitasJobb = EtikettBeallitasokLista
                                .Where(e => e.Key == oCim.sEtikettBeallitasokJobb).FirstOrDefault();
            }
            // Final validation once all rules and selections are in place, so IsValid reflects the
            // loaded state.
            this.Validate();
            // Computes the QR byte budget now that the content list is filled and the free text is
            // known.
            this.RefreshQrKodState();
        }
        /// <summary>
        /// Invokes BackSelected only when at least one handler is attached.
        /// </summary>
        protected void OnBackSelected()
        {
            this.BackSelected?.Invoke(this, EventArgs.Empty);
        }


        private RelayCommand _backCommand;
        private RelayCommand _saveCommand;
        private RelayCommand _folderCommand;
        private RelayCommand _qrKodListUpCommand;
        private RelayCommand _qrKodListDownCommand;
        private RelayCommand _alapertelmezettNyomtatoCommand;
        private RelayCommand _alapertelmezettNyomtatoCimiratA4Command;
        private RelayCommand _alapertelmezettNyomtatoCimiratA5Command;
        private RelayCommand _alapertelmezettNyomtatoFeladojegyzekCommand;
        private RelayCommand _alapertelmezettNyomtatoTertivevenyCommand;
        private RelayCommand _inverzSzerkesztesCommand;

        /// <summary>
        /// Commands are created on first access and cached, so bindings always receive the same
        /// instance.
        /// </summary>
        public RelayCommand BackCommand
        {
            get
            {
                if (this._backCommand == null)
                {
                    this._backCommand = new RelayCommand(this.BackExecute);
                }
                return _backCommand;
            }
        }
        public RelayCommand SaveCommand
        {
            get
            {
                if (this._saveCommand == null)
                {
                    this._saveCommand = new RelayCommand(this.SaveExecute);
                }
                return _saveCommand;
            }
        }
        public RelayCommand FolderCommand {
            get {
                if (_folderCommand == null) {
                    _folderCommand = new RelayCommand( FolderExecute);
                }
                return _folderCommand;
            }
        }
        /// <summary>
        /// Moves the selected QR item one place earlier. It is enabled only while the QR panel is
        /// enabled, an item is selected, and that item does not already hold the smallest Sorszam.
        /// </summary>
        public RelayCommand QrKodListUpCommand
        {
            get
            {
                return _qrKodListUpCommand ?? (_qrKodListUpCommand = new RelayCommand(
                    QrKodUpExecute, () =>
                    {
                        // Min is evaluated only after the null check succeeds, so the list is
                        // scanned only when an item is selected.
                        return this.IsQrKodPanelEnabled && this.selectedQrKodElem != null 
                                && this.selectedQrKodElem.Sorszam != this.qrKodTartalomLista.Min(d => d.Sorszam);
                    }));
            }
        }
        /// <summary>
        /// Mirror of QrKodListUpCommand. It is blocked when the selected item already holds the
        /// largest Sorszam.
        /// </summary>
        public RelayCommand QrKodListDownCommand
        {

            get
            {
                return _qrKodListDownCommand ?? (_qrKodListDownCommand = new RelayCommand(
                    QrKodDownExecute, () =>
                    {
                        return this.IsQrKodPanelEnabled && this.selectedQrKodElem != null
                                && this.selectedQrKodElem.Sorszam != this.qrKodTartalomLista.Max(d => d.Sorszam);
                    }));
            }
        }
        /// <summary>
        /// Picks one printer for all four document kinds at once. The dialog starts with no stored
        /// printer, and a cancel leaves the empty string in place, so nothing is changed.
        /// </summary>
        public RelayCommand AlapertelmezettNyomtatoCommand {
            get {
                return _alapertelmezettNyomtatoCommand ?? (_alapertelmezettNyomtatoCommand = new RelayCommand(() => {
                    string nyomtato = string.Empty;
                    // The ref argument receives the serialized settings of the chosen printer, or
                    // stays empty.
                    PrinterExecute(ref nyomtato);

                    if (!string.IsNullOrEmpty(nyomtato)) {
                        // Deserializes the choice again so that the Feladojegyzek copy can be
                        // adjusted without changing the other three.
                        var cfg = PrinterSettingsSerializer.Instance.ToPrinterSettings(nyomtato);
                        // Raises the copy count to at least two. Example: with 1 copy chosen,
                        // Feladojegyzek stores 2; with 3 copies chosen, it stores 3.
                        if (cfg != null && cfg.Copies < 2) 
                            cfg.Copies = 2;

                        // The other three kinds store the string exactly as the dialog returned
                        // it. Each setter refreshes its display name.
                        this.AlapertelmezettNyomtatoCimiratA4 = nyomtato;
                        this.AlapertelmezettNyomtatoCimiratA5 = nyomtato;
                        // Re-serializes the adjusted settings, so only this kind carries the
                        // raised copy count.
                        this.AlapertelmezettNyomtatoFeladojegyzek = PrinterSettingsSerializer.Instance.ToString(cfg);
                        this.AlapertelmezettNyomtatoTertiveveny = nyomtato;

                        // Choosing a shared printer also turns on default-printer use for every
                        // document kind.
                        this.AlapertelmezettNyomtatoEngedelyezveCimiratA4 = true;
                        this.AlapertelmezettNyomtatoEngedelyezveCimiratA5 = true;
                        this.AlapertelmezettNyomtatoEngedelyezveFeladojegyzek = true;
                        this.AlapertelmezettNyomtatoEngedelyezveTertiveveny = true;
                    }
                }));
            }
        }
        /// <summary>
        /// The per-kind commands below start the dialog from the current serialized value. After
        /// the call they write back whatever PrinterExecute left in the variable, which is the
        /// previous value when the dialog was cancelled.
        /// </summary>
        public RelayCommand AlapertelmezettNyomtatoCimiratA4Command {
            get {
                return _alapertelmezettNyomtatoCimiratA4Command ?? (_alapertelmezettNyomtatoCimiratA4Command = new RelayCommand(() => {
                    string nyomtato = this.AlapertelmezettNyomtatoCimiratA4;
                    PrinterExecute(ref nyomtato);
                    this.AlapertelmezettNyomtatoCimiratA4 = nyomtato;
                }));
            }
        }
        public RelayCommand AlapertelmezettNyomtatoCimiratA5Command {
            get {
                return _alapertelmezettNyomtatoCimiratA5Command ?? (_alapertelmezettNyomtatoCimiratA5Command = new RelayCommand(() => {
                    string nyomtato = this.AlapertelmezettNyomtatoCimiratA5;
                    PrinterExecute(ref nyomtato);
                    this.AlapertelmezettNyomtatoCimiratA5 = nyomtato;
                }));
            }
        }
        /// <summary>
        /// Passes 2 as the default copy count. That default applies only when no stored printer
        /// replaces the dialog's settings.
        /// </summary>
        public RelayCommand AlapertelmezettNyomtatoFeladojegyzekCommand {
            get {
                return _alapertelmezettNyomtatoFeladojegyzekCommand ?? (_alapertelmezettNyomtatoFeladojegyzekCommand = new RelayCommand(() => {
                    string nyomtato = this.AlapertelmezettNyomtatoFeladojegyzek;
                    // If a stored value is present, its own copy count wins over the passed
                    // default of 2.
                    PrinterExecute(ref nyomtato, 2);
                    this.AlapertelmezettNyomtatoFeladojegyzek = nyomtato;
                }));
            }
        }
        public RelayCommand AlapertelmezettNyomtatoTertivevenyCommand {
            get {
                return _alapertelmezettNyomtatoTertivevenyCommand ?? (_alapertelmezettNyomtatoTertivevenyCommand = new RelayCommand(() => {
                    string nyomtato = this.AlapertelmezettNyomtatoTertiveveny;
                    PrinterExecute(ref nyomtato);
                    this.AlapertelmezettNyomtatoTertiveveny = nyomtato;
                }));
            }
        }
        /// <summary>
        /// Opens the inverse-image text in the shared email/notice editor view.
        /// </summary>
        public RelayCommand InverzSzerkesztesCommand {
            get {
                return _inverzSzerkesztesCommand ?? (_inverzSzerkesztesCommand = new RelayCommand(InverzSzerkesztesExecute));
            }
        }

        /// <summary>
        /// Leaves the screen, asking first if the current values differ from the stored label
        /// settings.
        /// </summary>
        private void BackExecute()
        {
            // Snapshot of the current label settings. The QR settings are not part of it. Unlike
            // SaveExecute, the free texts are copied as they stand even when their boxes are
            // hidden.
            CimiratNyomtatasBeallitas cimirat = new CimiratNyomtatasBeallitas()
            {
                bEmail = this.BEmail,
                bEmailKuldes = this.BEmailKuldes,
                bEmailCimzett = this.BEmailCimzett,
                bPDFFajlKeszitese = this.BPDFFajlKeszitese,
                bTelefon = this.BTelefon,
                bTelefonCimzett = this.BTelefonCimzett,
                bUgyfeladat1 = this.BUgyfeladat1,
                bUgyfeladat2 = this.BUgyfeladat2,
                iNormalUzletiX = this.UzletiX,
                iNormalUzletiY = this.UzletiY,
                iNormalUzletiEltolas = this.UzletiEltolas,
                sCimiratMentesiUtvonal = this.Mappa,
                sEtikettBeallitasokBal = this.SelectedEtikettBeallitasBal.Key,
                sEtikettBeallitasokJobb = this.SelectedEtikettBeallitasJobb.Key,
                sEtikettBeallitasok_SzabadszovegBal = this.SEtikettBeallitasok_SzabadszovegBal,
                sEtikettBeallitasok_SzabadszovegJobb = this.SEtikettBeallitasok_SzabadszovegJobb,
                sEtikettElhelyezkedese = this.SelectedEtikettElhelyezkedese.Key,
                bAlapertelmezettNyomtatoEngedelyezveCimiratA4 = this.AlapertelmezettNyomtatoEngedelyezveCimiratA4,
                bAlapertelmezettNyomtatoEngedelyezveCimiratA5 = this.AlapertelmezettNyomtatoEngedelyezveCimiratA5,
                bAlapertelmezettNyomtatoEngedelyezveFeladojegyzek = this.AlapertelmezettNyomtatoEngedelyezveFeladojegyzek,
                bAlapertelmezettNyomtatoEngedelyezveTertiveveny = this.AlapertelmezettNyomtatoEngedelyezveTertiveveny,
                sAlapertelmezettNyomtatoCimiratA4 = this.AlapertelmezettNyomtatoCimiratA4,
                sAlapertelmezettNyomtatoCimiratA5 = this.AlapertelmezettNyomtatoCimiratA5,
                sAlapertelmezettNyomtatoFeladojegyzek = this.AlapertelmezettNyomtatoFeladojegyzek,
                sAlapertelmezettNyomtatoTertiveveny = this.AlapertelmezettNyomtatoTertiveveny,
                bAutomatikusNyomtatas = this.BAutomatikusNyomtatas,
                bAutomatikusNyomtatasBCR = this.BAutomatikusNyomtatasBCR,
                sInverzCimiratkep = this.BNormalInverzCimiartkep ? null : this.sNormalInverzCimiartkep,
                bAutomatikusNyomtatasOsszesito = this.BAutomatikusNyomtatasFeladasOsszesito,
                bAutomatikusNyomtatasFeladojegyzek = this.BAutomatikusNyomtatasFeladojegyzek,
                bAutomatikusNyomtatasRaklapos = this.BAutomatikusNyomtatasRaklapos,
                iFeladasOsszesitoPeldany = this.FeladasOsszesitoPeldany,
                iFeladojegyzekPeldany = this.FeladojegyzekPeldany,
                iRaklaposPeldany = this.RaklaposPeldany
            };
            // Re-reads the stored settings, so the comparison is made against what is currently
            // persisted rather than the values loaded at construction.
            using (BeallitasokManager m = new BeallitasokManager())
            {
                var db1 = m.GetCimiratNyomtatasBeallitas();
                // Equal settings mean nothing to lose, so the screen closes without a prompt.
                if (m.CimiratNyomtatasBeallitasEgyezik(cimirat, db1))
                {
                    this.OnBackSelected();
                }
                else
                {
                    // Otherwise a confirm dialog appears. ProcessTheAnswer raises BackSelected
                    // only on a positive answer.
                    DialogParameters dw = new DialogParameters
                    {
                        Content = Lokalizacio.Instance.GetUIString("BEALL_RAKERDEZES")
                    };

                    // The callback runs when the window closes. This method returns before that
                    // happens.
                    App.Current.SharedDialogService.ShowWindow(dw, DialogWindowType.Confirm, ProcessTheAnswer);
                }
            }
        }
        /// <summary>
        /// Saves both settings objects. It returns early with an alert when the target folder
        /// cannot be created or when validation fails, in that order.
        /// </summary>
        private void SaveExecute()
        {
            // A null or missing folder path makes this check false and leads to the creation
            // attempt.
            if (!Directory.Exists(this.Mappa))
            {
                try
                {
                    // Any failure, including a null path, is caught below. The user is told, and
                    // nothing is saved, before validity is even checked.
                    Directory.CreateDirectory(this.Mappa);
                }
                catch
                {
                    // Nothing has been written at this point, so the screen stays open with the
                    // user's edits intact.
                    DialogParameters dw = new DialogParameters();
                    dw.Content = Lokalizacio.Instance.GetUIString("EFJ_NEM_SIKERULT_LETREHOZNI");

                    App.Current.SharedDialogService.ShowWindow(dw, DialogWindowType.Alert, null);
                    return;
                }
            }
            // IsValid is kept current by Validate, which every relevant setter calls.
            if (!this.IsValid)
            {
                DialogParameters dw0 = new DialogParameters
                {
                    Content = Lokalizacio.Instance.GetUIString("BEALL_ROSSZ")
                };
                App.Current.SharedDialogService.ShowWindow(dw0, DialogWindowType.Alert, null);
                return;
            }

            // Any exception while building or saving shows a failure alert, and the screen stays
            // open.
            try
            {
                CimiratNyomtatasBeallitas cimirat = new CimiratNyomtatasBeallitas()
                {
                    bEmail = this.BEmail,
                    bEmailCimzett = this.BEmailCimzett,
                    bTelefonCimzett = this.BTelefonCimzett,
                    bEmailKuldes = this.BEmailKuldes,
                    bPDFFajlKeszitese = this.BPDFFajlKeszitese,
                    bTelefon = this.BTelefon,
                    bUgyfeladat1 = this.BUgyfeladat1,
                    bUgyfeladat2 = this.BUgyfeladat2,
                    sCimiratMentesiUtvonal = this.Mappa,
                    iNormalUzletiX = this.UzletiX,
                    iNormalUzletiY = this.UzletiY,
                    iNormalUzletiEltolas = this.UzletiEltolas,
                    sEtikettBeallitasokBal = this.SelectedEtikettBeallitasBal.Key,
                    sEtikettElhelyezkedese = this.SelectedEtikettElhelyezkedese.Key,
                    bAlapertelmezettNyomtatoEngedelyezveCimiratA4 = this.AlapertelmezettNyomtatoEngedelyezveCimiratA4,
                    bAlapertelmezettNyomtatoEngedelyezveCimiratA5 = this.AlapertelmezettNyomtatoEngedelyezveCimiratA5,
                    bAlapertelmezettNyomtatoEngedelyezveFeladojegyzek = this.AlapertelmezettNyomtatoEngedelyezveFeladojegyzek,
                    bAlapertelmezettNyomtatoEngedelyezveTertiveveny = this.AlapertelmezettNyomtatoEngedelyezveTertiveveny,
                    sAlapertelmezettNyomtatoCimiratA4 = this.AlapertelmezettNyomtatoCimiratA4,
                    sAlapertelmezettNyomtatoCimiratA5 = this.AlapertelmezettNyomtatoCimiratA5,
                    sAlapertelmezettNyomtatoFeladojegyzek = this.AlapertelmezettNyomtatoFeladojegyzek,
                    sAlapertelmezettNyomtatoTertiveveny = this.AlapertelmezettNyomtatoTertiveveny,
                    bAutomatikusNyomtatas = this.BAutomatikusNyomtatas,
                    bAutomatikusNyomtatasBCR = this.BAutomatikusNyomtatasBCR,
                    sInverzCimiratkep = this.BNormalInverzCimiartkep ? null : this.sNormalInverzCimiartkep,
                    bAutomatikusNyomtatasOsszesito = this.BAutomatikusNyomtatasFeladasOsszesito,
                    bAutomatikusNyomtatasFeladojegyzek = this.BAutomatikusNyomtatasFeladojegyzek,
                    bAutomatikusNyomtatasRaklapos = this.BAutomatikusNyomtatasRaklapos,
                    iFeladasOsszesitoPeldany = this.FeladasOsszesitoPeldany,
                    iFeladojegyzekPeldany = this.FeladojegyzekPeldany,
                    iRaklaposPeldany = this.RaklaposPeldany
                };

                // A hidden free-text box is saved as an empty string, so a side that no longer
                // uses free text does not keep stale text.
                cimirat.sEtikettBeallitasok_SzabadszovegBal = this.IsSzabadSzovegVisibleBal
                                    ? this.SEtikettBeallitasok_SzabadszovegBal
                                    : "";

                // The right side is filled in after the initializer, with the same blanking rule
                // as the left side.
                cimirat.sEtikettBeallitasokJobb = this.SelectedEtikettBeallitasJobb.Key;
                cimirat.sEtikettBeallitasok_SzabadszovegJobb = this.IsSzabadSzovegVisibleJobb
                                    ? this.SEtikettBeallitasok_SzabadszovegJobb
                                    : "";

                // The QR content is saved in the working list's current order, which the up/down
                // commands keep sorted by Sorszam.
                QrKodBeallitasok qrBeallitas = new QrKodBeallitasok() {
                    IsAktiv = this.isQrKodAktiv,
                    SzabadSzoveg = this.QrKodBeallitas_Szabadszoveg,
                    Tartalom = this.QrKodTartalomLista.Select(t => t.Item).ToList()
                };

                // One manager writes both objects in sequence. If the QR save throws, the label
                // save call has already run before the failure alert appears.
                using (BeallitasokManager m = new BeallitasokManager())
                {
                    m.SaveCimiratNyomtatasBeallitas(cimirat);
                    m.SaveQrKodBeallitas(qrBeallitas);
                    DialogParameters dw2 = new DialogParameters
                    {
                        Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_MENTVE")
                    };
                    // ProcessTheAnswerSaved raises BackSelected when this alert closes, so a
                    // successful save also leaves the screen.
                    App.Current.SharedDialogService.ShowWindow(dw2, DialogWindowType.Alert, ProcessTheAnswerSaved);
                }
            }
            catch
            {
                // Shown for any exception from the try block. No error detail is displayed.
                DialogParameters dw3 = new DialogParameters
                {
                    Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_NEM_MENTVE")
                };
                App.Current.SharedDialogService.ShowWindow(dw3, DialogWindowType.Alert, null);
            }
        }
        /// <summary>
        /// Opens a folder picker preset to the current path. The result arrives asynchronously in
        /// ProcessFolder.
        /// </summary>
        private void FolderExecute() {
            System.Windows.Forms.FolderBrowserDialog fb = new FolderBrowserDialog() { Description = Lokalizacio.Instance.GetUIString("CEL_MAPPA"), SelectedPath = Mappa };
            App.Current.SharedDialogService.ShowFolderDialog(fb, ProcessFolder);
        }

        /// <summary>
        /// Swaps the selected item with the one whose Sorszam is one lower. Example: with numbers
        /// 1, 2, 3 and the item numbered 2 selected, the item numbered 1 becomes 2 and the selected
        /// item becomes 1.
        /// </summary>
        private void QrKodUpExecute()
        {
            if (this.selectedQrKodElem != null)
            {
                // Finds the neighbour to swap with. If the numbering has a gap, none is found and
                // only the selected item moves, which can leave two items with the same number.
                QrKodTartalomListaElemViewModel elso = this.qrKodTartalomLista.Where(qc => qc.Sorszam == this.selectedQrKodElem.Sorszam - 1).FirstOrDefault();
                if (elso != null)
                    elso.Sorszam += 1;

                this.selectedQrKodElem.Sorszam -= 1;
                // Replaces the field with a new sorted list. The notification makes bindings read
                // a fresh collection from QrKodTartalomLista.
                this.qrKodTartalomLista = this.qrKodTartalomLista.OrderBy(q => q.Sorszam).ToList();
                this.OnPropertyChanged("QrKodTartalomLista");
            }
        }
        /// <summary>
        /// Mirror of QrKodUpExecute, swapping with the item whose Sorszam is one higher.
        /// </summary>
        private void QrKodDownExecute()
        {
            if (this.selectedQrKodElem != null)
            {
                // If no item holds the next number, the selected item still moves by one.
                QrKodTartalomListaElemViewModel elso = this.qrKodTartalomLista.Where(qc => qc.Sorszam == this.selectedQrKodElem.Sorszam + 1).FirstOrDefault();
                if (elso != null)
                    elso.Sorszam -= 1;

                this.selectedQrKodElem.Sorszam += 1;
                this.qrKodTartalomLista = this.qrKodTartalomLista.OrderBy(q => q.Sorszam).ToList();
                this.OnPropertyChanged("QrKodTartalomLista");
            }
        }
        /// <summary>
        /// Shows the Windows Forms print dialog and returns the chosen printer through printer as a
        /// serialized settings string. It keeps the previous value on cancel and reopens the dialog
        /// while the chosen printer's name contains "dopdf".
        /// </summary>
        private void PrinterExecute(ref string printer, short Copies = 1)
        {
            PrintDialog printDialog = new PrintDialog();

            // Page-range selection and print-to-file are turned off in the dialog.
            printDialog.AllowSomePages = false;
            printDialog.AllowPrintToFile = false;
            // Used only when no stored value replaces PrinterSettings below.
            printDialog.PrinterSettings.Copies = Copies;

            // Starts the dialog from the stored settings when there are any.
            if (!string.IsNullOrEmpty(printer)) {
                try {
                    // Replaces the whole PrinterSettings object, so its copy count overrides the
                    // Copies argument.
                    printDialog.PrinterSettings = PrinterSettingsSerializer.Instance.ToPrinterSettings(printer);
                }
                catch {
                    // A stored value that cannot be deserialized is dropped, so a cancel then
                    // returns an empty string.
                    printer = string.Empty;
                }
            }

            // The value to restore on cancel. It is taken after a failed deserialization has
            // already cleared the printer.
            string p = printer;
            bool tryAgain = false;
            // Repeats until the selected printer passes the name check.
            do {
                tryAgain = false;
                // Only an OK result replaces the value, using the dialog's current settings.
                if (printDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK) {
                    printer = PrinterSettingsSerializer.Instance.ToString(printDialog.PrinterSettings);
                }
                else {
                    // A cancel restores the previous value. The dialog settings are reloaded from
                    // it so that the name check below inspects that printer. If that printer also
                    // fails the check, the dialog reopens.
                    printer = p;
                    if (!string.IsNullOrEmpty(printer))
                        printDialog.PrinterSettings = PrinterSettingsSerializer.Instance.ToPrinterSettings(printer);
                }

                // Case-insensitive substring test. An empty value skips it, so cancelling with no
                // previous printer ends the loop.
                if (!string.IsNullOrEmpty(printer) && printDialog.PrinterSettings.PrinterName.ToLower().Contains("dopdf")) {
                    System.Windows.MessageBox.Show(Lokalizacio.Instance.GetUIString("NEM_TAMOGATOTT_NYOMTATO"), Lokalizacio.Instance.GetUIString("HIBA"), MessageBoxButton.OK, MessageBoxImage.Error);
                    tryAgain = true;
                }
            } while (tryAgain);
        }
        /// <summary>
        /// Switches the parent view to the shared inverse-image editor and subscribes to its back
        /// and save events. InverzSzerkesztes_Back undoes both steps.
        /// </summary>
        private void InverzSzerkesztesExecute()
        {
            // One editor instance per TajekoztatoBeallitasTipus is kept through
            // GetInstance/SetInstance and reused across openings.
            var instance = ucTajekoztatoEmailBeallitasViewModel.GetInstance(ucTajekoztatoEmailBeallitasViewModel.TajekoztatoBeallitasTipus.InverzCimirat);
            if (instance == null)
            {
                // First opening: the instance is created with a PDF viewer and without email
                // fields, then registered.
                instance = new ucTajekoztatoEmailBeallitasViewModel(ucTajekoztatoEmailBeallitasViewModel.TajekoztatoBeallitasTipus.InverzCimirat) {
                    ShowPdfViewer = true,
                    ShowEmail = false,
                    HtmlCustom = this.sNormalInverzCimiartkep
                };
                ucTajekoztatoEmailBeallitasViewModel.SetInstance(instance);
            }

            // Reassigned on every opening, so a reused instance always starts from this screen's
            // current text.
            instance.HtmlCustom = this.sNormalInverzCimiartkep;
            (_parrent as ucBeallitasokNagyVezerloViewModel).STransition = "MotionBlurredZoom";
            // Header shows the section and the inverse editor page, joined by sSzeparator.
            App.Current.ActiveTileHeader = this.sBeallitasok + this.sSzeparator + this.sInverzCimiratTajekoztatoBeallitasa;
            (_parrent as ucBeallitasokNagyVezerloViewModel).CurrentView = instance;
            // Subscribed on each opening and removed in InverzSzerkesztes_Back, so each return is
            // handled only once.
            instance.BackSelected += this.InverzSzerkesztes_BackSelected;
            instance.SaveSelected += this.InverzSzerkesztes_SaveSelected;
        }
        /// <summary>
        /// Editor back button: return without taking over the edited text.
        /// </summary>
        private void InverzSzerkesztes_BackSelected(object sender, EventArgs e)
        {
            this.InverzSzerkesztes_Back(false);
        }
        /// <summary>
        /// Editor save button: return and take over the edited text.
        /// </summary>
        private void InverzSzerkesztes_SaveSelected(object sender, EventArgs e)
        {
            this.InverzSzerkesztes_Back(true);
        }

        /// <summary>
        /// Restores this screen as the parent's current view and its header. On save it adopts the
        /// editor's text, then resets the editor and unsubscribes.
        /// </summary>
        private void InverzSzerkesztes_Back(bool save)
        {
            App.Current.ActiveTileHeader = this.sBeallitasok + this.sSzeparator + this.sCimiratNyomtatas;
            (_parrent as ucBeallitasokNagyVezerloViewModel).CurrentView = this;
            // Fetches the shared instance again. Its presence is assumed, since this handler runs
            // only after InverzSzerkesztesExecute registered it.
            var instance = ucTajekoztatoEmailBeallitasViewModel.GetInstance(ucTajekoztatoEmailBeallitasViewModel.TajekoztatoBeallitasTipus.InverzCimirat);
            // Only the working field changes. The readonly original stays as loaded, and nothing
            // is persisted until SaveExecute.
            if (save)
            {
                this.sNormalInverzCimiartkep = instance.HtmlCustom;
            }
            // Called after the text has been read, so saving still sees the edited text.
            instance.Restore();
            // Detaches both handlers, so a later opening does not fire this screen's handlers
            // twice.
            instance.BackSelected -= InverzSzerkesztes_BackSelected;
            instance.SaveSelected -= InverzSzerkesztes_SaveSelected;
        }

        /// <summary>
        /// Target folder. It is set from storage and from ProcessFolder, and it is created if
        /// missing when saving.
        /// </summary>
        public string Mappa
        {
            get
            {
                return this.mappa;
            }
            set
            {
                this.mappa = value;
                this.OnPropertyChanged("Mappa");
            }
        }
        /// <summary>
        /// Reflects the last Validate result. The equality guard avoids redundant notifications.
        /// </summary>
        public bool IsValid {
            get {
                return this._isValid;
            }
            set {
                if (this._isValid == value)
                {
                    return;
                }
                this._isValid = value;
                this.OnPropertyChanged("IsValid");
            }
        }
        /// <summary>
        /// True only while the left side's selected type is SzabadSzoveg. It is set by
        /// ChangeEtikettBeallitas and consulted by the left validation rule and when saving.
        /// </summary>
        public bool IsSzabadSzovegVisibleBal {
            get {
                return this.isSzabadSzovegVisibleBal;
            }
            set {
                if (this.isSzabadSzovegVisibleBal == value)
                {
                    return;
                }
                this.isSzabadSzovegVisibleBal = value;
                this.OnPropertyChanged("IsSzabadSzovegVisibleBal");
            }
        }
        public bool IsSzabadSzovegVisibleJobb {
            get {
                return this.isSzabadSzovegVisibleJobb;
            }
            set {
                if (this.isSzabadSzovegVisibleJobb == value)
                {
                    return;
                }
                this.isSzabadSzovegVisibleJobb = value;
                this.OnPropertyChanged("IsSzabadSzovegVisibleJobb");
            }
        }
        public bool IsJobbBalEnabled {
            get {
                return this.isJobbBalEnabled;
            }
            set {
                if (this.isJobbBalEnabled == value)
                {
                    return;
                }
                this.isJobbBalEnabled = value;
                this.OnPropertyChanged("IsJobbBalEnabled");
            }
        }

        /// <summary>
        /// Built on first access with five label types in a fixed order. Later lookups by key
        /// return the pair from this same dictionary.
        /// </summary>
        public Dictionary<EtikettTipus, string> EtikettBeallitasokLista {
            get {
                if (this._EtikettBeallitasokLista == null)
                {
                    this._EtikettBeallitasokLista = new Dictionary<EtikettTipus, string>();
                    this._EtikettBeallitasokLista.Add(EtikettTipus.Ures, Lokalizacio.Instance.GetUIString("URES"));
                    this._EtikettBeallitasokLista.Add(EtikettTipus.Kuldemenyazonosito, Lokalizacio.Instance.GetUIString("KULDEMENYAZONOSITO"));
                    this._EtikettBeallitasokLista.Add(EtikettTipus.SzabadSzoveg, Lokalizacio.Instance.GetUIString("SZABAD_SZOVEG"));
                    this._EtikettBeallitasokLista.Add(EtikettTipus.KiseroDokumentumAzonosito, Lokalizacio.Instance.GetUIString("KISERO_DOKUMENTUM_AZONOSITO"));
                    this._EtikettBeallitasokLista.Add(EtikettTipus.QrKod, Lokalizacio.Instance.GetUIString("QR_KOD"));
                }
                return this._EtikettBeallitasokLista;
            }
        }
        /// <summary>
        /// No equality guard: every assignment re-runs the dependent updates, even when the same
        /// pair is set again.
        /// </summary>
        public KeyValuePair<EtikettTipus, string> SelectedEtikettBeallitasBal {
            get {
                return this.selectedEtikettBeallitasBal;
            }
            set {
                this.selectedEtikettBeallitasBal = value;
                this.OnPropertyChanged("SelectedEtikettBeallitasBal");
                // A side switching to or from QrKod changes IsQrKodPanelEnabled, so its binding is
                // refreshed.
                this.OnPropertyChanged("IsQrKodPanelEnabled");
                // Updates the left free-text visibility before validating, because the rule
                // depends on it.
                this.ChangeEtikettBeallitas(EtikettOldal.Bal);
                // Revalidates, so a long left text stops blocking the save once its box is hidden.
                this.Validate();
            }
        }
        public KeyValuePair<EtikettTipus, string> SelectedEtikettBeallitasJobb {
            get {
                return this.selectedEtikettBeallitasJobb;
            }
            set {
                this.selectedEtikettBeallitasJobb = value;
                this.OnPropertyChanged("SelectedEtikettBeallitasJobb");
                this.OnPropertyChanged("IsQrKodPanelEnabled");
                this.ChangeEtikettBeallitas(EtikettOldal.Jobb);
                this.Validate();
            }
        }

        /// <summary>
        /// The setters from here to BEmailKuldes only store the value and notify, skipping the
        /// notification when the value is unchanged.
        /// </summary>
        public int UzletiX {
            get {
                return this.uzletiX;
            }
            set {
                if (this.uzletiX == value)
                {
                    return;
                }
                this.uzletiX = value;
                this.OnPropertyChanged("UzletiX");
            }
        }
        public int UzletiY {
            get {
                return this.uzletiY;
            }
            set {
                if (this.uzletiY == value)
                {
                    return;
                }
                this.uzletiY = value;
                this.OnPropertyChanged("UzletiY");
            }
        }
        public int UzletiEltolas {
            get {
                return this.uzletiEltolas;
            }
            set {
                if (this.uzletiEltolas == value)
                {
                    return;
                }
                this.uzletiEltolas = value;
                this.OnPropertyChanged("UzletiEltolas");
            }
        }
        public int FeladasOsszesitoPeldany {
            get {
                return this._FeladasOsszesitoPeldany;
            }
            set {
                if (this._FeladasOsszesitoPeldany == value)
                {
                    return;
                }
                this._FeladasOsszesitoPeldany = value;
                this.OnPropertyChanged("FeladasOsszesitoPeldany");
            }
        }
        public int FeladojegyzekPeldany {
            get {
                return this._FeladojegyzekPeldany;
            }
            set {
                if (this._FeladojegyzekPeldany == value)
                {
                    return;
                }
                this._FeladojegyzekPeldany = value;
                this.OnPropertyChanged("FeladojegyzekPeldany");
            }
        }
        public int RaklaposPeldany {
            get {
                return this._RaklaposPeldany;
            }
            set {
                if (this._RaklaposPeldany == value)
                {
                    return;
                }
                this._RaklaposPeldany = value;
                this.OnPropertyChanged("RaklaposPeldany");
            }
        }
        public bool BEmail {
            get {
                return this.bEmail;
            }
            set {
                if (this.bEmail == value)
                {
                    return;
                }
                this.bEmail = value;
                this.OnPropertyChanged("BEmail");
            }
        }
        public bool BTelefon {
            get {
                return this.bTelefon;
            }
            set {
                if (this.bTelefon == value)
                {
                    return;
                }
                this.bTelefon = value;
                this.OnPropertyChanged("BTelefon");
            }
        }
        public bool BEmailCimzett {
            get {
                return this.bEmailCimzett;
            }
            set {
                if (this.bEmailCimzett == value)
                {
                    return;
                }
                this.bEmailCimzett = value;
                this.OnPropertyChanged("BEmailCimzett");
            }
        }
        public bool BTelefonCimzett {
            get {
                return this.bTelefonCimzett;
            }
            set {
                if (this.bTelefonCimzett == value)
                {
                    return;
                }
                this.bTelefonCimzett = value;
                this.OnPropertyChanged("BTelefonCimzett");
            }
        }
        public bool BUgyfeladat1 {
            get {
                return this.bUgyfeladat1;
            }
            set {
                if (this.bUgyfeladat1 == value)
                {
                    return;
                }
                this.bUgyfeladat1 = value;
                this.OnPropertyChanged("BUgyfeladat1");
            }
        }
        public bool BUgyfeladat2 {
            get {
                return this.bUgyfeladat2;
            }
            set {
                if (this.bUgyfeladat2 == value)
                {
                    return;
                }
                this.bUgyfeladat2 = value;
                this.OnPropertyChanged("BUgyfeladat2");
            }
        }
        public bool BPDFFajlKeszitese {
            get {
                return this.bPDFFajlKeszitese;
            }
            set {
                if (this.bPDFFajlKeszitese == value)
                {
                    return;
                }
                this.bPDFFajlKeszitese = value;
                this.OnPropertyChanged("BPDFFajlKeszitese");
            }
        }
        public bool BEmailKuldes {
            get {
                return this.bEmailKuldes;
            }
            set {
                if (this.bEmailKuldes == value)
                {
                    return;
                }
                this.bEmailKuldes = value;
                this.OnPropertyChanged("BEmailKuldes");
            }
        }
        /// <summary>
        /// Left free text. Each change refreshes the byte counter and revalidates.
        /// </summary>
        public string SEtikettBeallitasok_SzabadszovegBal
        {
            get
            {
                return this.sEtikettBeallitasok_SzabadszovegBal;
            }
            set
            {
                // The ordinal string comparison skips recomputation when the text is unchanged.
                if (this.sEtikettBeallitasok_SzabadszovegBal == value)
                {
                    return;
                }
                this.sEtikettBeallitasok_SzabadszovegBal = value;
                // Counter text in the form "bytes/275". Example: "ab" gives "2/275".
                this.BalSzovegHossz = this.SetHossz(this.SEtikettBeallitasok_SzabadszovegBal, 275);
                this.OnPropertyChanged("SEtikettBeallitasok_SzabadszovegBal");
                // Runs after the field is stored, so the rule sees the new text.
                this.Validate();
            }
        }

        /// <summary>
        /// Display string built by SetHossz. It stays empty until the left text is first set.
        /// </summary>
        private string balSzovegHossz = "";
        public string BalSzovegHossz {
            get {
                return balSzovegHossz;
            }
            set {
                if (this.balSzovegHossz == value)
                {
                    return;
                }

                this.balSzovegHossz = value;
                this.OnPropertyChanged("BalSzovegHossz");
            }
        }

        private string jobbSzovegHossz = "";
        public string JobbSzovegHossz {
            get {
                return jobbSzovegHossz;
            }
            set {
                if (this.jobbSzovegHossz == value)
                {
                    return;
                }

                this.jobbSzovegHossz = value;
                this.OnPropertyChanged("JobbSzovegHossz");
            }
        }
        private string qrKodSzovegHossz = "";
        public string QrKodSzovegHossz {
            get {
                return qrKodSzovegHossz;
            }
            set {
                if (this.qrKodSzovegHossz == value)
                {
                    return;
                }

                this.qrKodSzovegHossz = value;
                this.OnPropertyChanged("QrKodSzovegHossz");
            }
        }


        private string qrKodSzovegHosszOsszes = "";
        public string QrKodSzovegHosszOsszes {
            get {
                return qrKodSzovegHosszOsszes;
            }
            set {
                if (this.qrKodSzovegHosszOsszes == value)
                {
                    return;
                }

                this.qrKodSzovegHosszOsszes = value;
                this.OnPropertyChanged("QrKodSzovegHosszOsszes");
            }
        }

        /// <summary>
        /// Byte budget for the QR free text. It stays 100 until RefreshQrKodState recomputes it.
        /// </summary>
        private int _maxQrKodFreeTextLength = 100;
        /// <summary>
        /// Read-only for bindings. RefreshQrKodState raises the change notification by hand after
        /// updating the field.
        /// </summary>
        public int QrCodeFreeTextMaxLength {
            get {
                return _maxQrKodFreeTextLength;
            }
        }

        public string SEtikettBeallitasok_SzabadszovegJobb
        {
            get
            {
                return this.sEtikettBeallitasok_SzabadszovegJobb;
            }
            set
            {
                if (this.sEtikettBeallitasok_SzabadszovegJobb == value)
                {
                    return;
                }
                this.sEtikettBeallitasok_SzabadszovegJobb = value;
                this.JobbSzovegHossz = this.SetHossz(this.SEtikettBeallitasok_SzabadszovegJobb, 275);
                this.OnPropertyChanged("SEtikettBeallitasok_SzabadszovegJobb");
                this.Validate();
            }
        }

        /// <summary>
        /// Built on first access. The selected layout decides whether the left and right settings
        /// are editable.
        /// </summary>
        public Dictionary<NyomtatvanyFormatuma, string> EtikettElhelyezkedeseLista {
            get {
                if (this._EtikettElhelyezkedeseLista == null)
                {
                    this._EtikettElhelyezkedeseLista = new Dictionary<NyomtatvanyFormatuma, string>();
                    this._EtikettElhelyezkedeseLista.Add(NyomtatvanyFormatuma.Normal, Lokalizacio.Instance.GetUIString("NORMAL_PAPIR"));
                    this._EtikettElhelyezkedeseLista.Add(NyomtatvanyFormatuma.TekercsEgymasAlatt, Lokalizacio.Instance.GetUIString("TEKERCS_EGYMAS_ALATT"));
                    this._EtikettElhelyezkedeseLista.Add(NyomtatvanyFormatuma.TekercsEgymasMellett, Lokalizacio.Instance.GetUIString("TEKERCS_EGYMAS_MELLETT"));
                }
                return this._EtikettElhelyezkedeseLista;
            }
        }
        /// <summary>
        /// Every assignment runs FormatumValtozott, which may reset both sides, before the
        /// selection's own change is announced.
        /// </summary>
        public KeyValuePair<NyomtatvanyFormatuma, string> SelectedEtikettElhelyezkedese {
            get {
                return this.selectedEtikettElhelyezkedese;
            }
            set {
                this.selectedEtikettElhelyezkedese = value;
                // Choosing TekercsEgymasAlatt resets both sides to Ures. Choosing another layout
                // enables the sides again but does not restore earlier choices.
                this.FormatumValtozott();
                this.OnPropertyChanged("SelectedEtikettElhelyezkedese");
                this.Validate();
            }
        }

        /// <summary>
        /// Each read wraps the working list in a new ObservableCollection. Changes made to the
        /// returned collection do not reach the list.
        /// </summary>
        public ObservableCollection<QrKodTartalomListaElemViewModel> QrKodTartalomLista {
            get {
                // The reorder commands replace the field and raise this property's change, so
                // bindings pick up a fresh copy.
                return new ObservableCollection<QrKodTartalomListaElemViewModel>(this.qrKodTartalomLista);
            }
        }
        /// <summary>
        /// Selected QR content item. Selecting a SzabadSzoveg item shows the QR free-text box.
        /// </summary>
        public QrKodTartalomListaElemViewModel SelectedQrKodElem {
            get {
                return this.selectedQrKodElem;
            }
            set {
                if (this.selectedQrKodElem != value) {
                    this.selectedQrKodElem = value;
                    // Null or any other content type hides the free-text box.
                    this.IsSzabadSzovegVisibleQrKod = this.selectedQrKodElem != null && this.selectedQrKodElem.Tipus == QrKodTartalomTipus.SzabadSzoveg;
                    this.OnPropertyChanged("SelectedQrKodElem");
                }
            }
        }
        /// <summary>
        /// Turning QR printing on or off changes the panel state, so the free-text visibility is
        /// recomputed with it.
        /// </summary>
        public bool IsQrKodAktiv {
            get {
                return this.isQrKodAktiv;
            }
            set {
                if (this.isQrKodAktiv != value) {
                    this.isQrKodAktiv = value;
                    // Uses the panel state, which also counts the sides set to QrKod. The box can
                    // therefore stay visible when QR is off but a side still uses QrKod.
                    this.IsSzabadSzovegVisibleQrKod = this.IsQrKodPanelEnabled 
                        && this.selectedQrKodElem != null 
                        && this.selectedQrKodElem.Tipus == QrKodTartalomTipus.SzabadSzoveg;
                    this.OnPropertyChanged("IsQrKodAktiv");
                    this.OnPropertyChanged("IsQrKodPanelEnabled");
                }
            }
        }

        /// <summary>
        /// Enabled when QR is active, or when either side prints a QrKod, because those cases need
        /// the content list.
        /// </summary>
        public bool IsQrKodPanelEnabled {
            get {
                // Reads the backing fields directly. The side setters notify this property
                // themselves.
                return this.isQrKodAktiv
                        || selectedEtikettBeallitasBal.Key == EtikettTipus.QrKod
                        || selectedEtikettBeallitasJobb.Key == EtikettTipus.QrKod;
            }
        }

        /// <summary>
        /// Set only from SelectedQrKodElem and IsQrKodAktiv.
        /// </summary>
        public bool IsSzabadSzovegVisibleQrKod {
            get {
                return this.isSzabadSzovegVisibleQrKod;
            }
            set {
                if (this.isSzabadSzovegVisibleQrKod == value)
                {
                    return;
                }
                this.isSzabadSzovegVisibleQrKod = value;
                this.OnPropertyChanged("IsSzabadSzovegVisibleQrKod");
            }
        }
        /// <summary>
        /// Mirrors the Kivalasztva state of the SzabadSzoveg content item. It is set in
        /// RefreshQrKodState.
        /// </summary>
        private bool _isSzabadSzovegEnabledQrKod = false;
        public bool IsSzabadSzovegEnabledQrKod {
            get {
                return this._isSzabadSzovegEnabledQrKod;
            }
            set {
                if (this._isSzabadSzovegEnabledQrKod == value)
                {
                    return;
                }
                this._isSzabadSzovegEnabledQrKod = value;
                this.OnPropertyChanged("IsSzabadSzovegEnabledQrKod");
            }
        }
        /// <summary>
        /// QR free text. Each change recomputes the QR byte budget before notifying and validating.
        /// </summary>
        public string QrKodBeallitas_Szabadszoveg {
            get {
                return this.sQrKodBeallitas_Szabadszoveg;
            }
            set {
                if (this.sQrKodBeallitas_Szabadszoveg == value)
                {
                    return;
                }
                this.sQrKodBeallitas_Szabadszoveg = value;
                // Must run before the notification, so the counters shown with the new text are
                // already up to date.
                this.RefreshQrKodState();
                this.OnPropertyChanged("QrKodBeallitas_Szabadszoveg");
                this.Validate();
            }
        }
        public bool BAutomatikusNyomtatasFeladasOsszesito {
            get {
                return this._BAutomatikusNyomtatasFeladasOsszesito;
            }
            set {
                if (this._BAutomatikusNyomtatasFeladasOsszesito == value) {
                    return;
                }
                this._BAutomatikusNyomtatasFeladasOsszesito = value;
                this.OnPropertyChanged("BAutomatikusNyomtatasFeladasOsszesito");
            }
        }
        public bool BAutomatikusNyomtatasFeladojegyzek {
            get {
                return this._BAutomatikusNyomtatasFeladojegyzek;
            }
            set {
                if (this._BAutomatikusNyomtatasFeladojegyzek == value) {
                    return;
                }
                this._BAutomatikusNyomtatasFeladojegyzek = value;
                this.OnPropertyChanged("BAutomatikusNyomtatasFeladojegyzek");
            }
        }
        public bool BAutomatikusNyomtatasRaklapos {
            get {
                return this._BAutomatikusNyomtatasRaklapos;
            }
            set {
                if (this._BAutomatikusNyomtatasRaklapos == value) {
                    return;
                }
                this._BAutomatikusNyomtatasRaklapos = value;
                this.OnPropertyChanged("BAutomatikusNyomtatasRaklapos");
            }
        }

        public bool BAutomatikusNyomtatas {
            get {
                return this.bAutomatikusNyomtatas;
            }
            set {
                if (this.bAutomatikusNyomtatas == value)
                {
                    return;
                }
                this.bAutomatikusNyomtatas = value;
                this.OnPropertyChanged("BAutomatikusNyomtatas");
            }
        }
        public bool BAutomatikusNyomtatasBCR {
            get {
                return this.bAutomatikusNyomtatasBCR;
            }
            set {
                if (this.bAutomatikusNyomtatasBCR == value)
                {
                    return;
                }
                this.bAutomatikusNyomtatasBCR = value;
                this.OnPropertyChanged("BAutomatikusNyomtatasBCR");
            }
        }
        /// <summary>
        /// Switching to normal clears the working inverse text. Switching back restores the
        /// load-time text, which is an empty string if none was stored.
        /// </summary>
        public bool BNormalInverzCimiartkep {
            get {
                return this.bNormalInverzCimiartkep;
            }
            set {
                if (this.bNormalInverzCimiartkep == value)
                {
                    return;
                }
                this.bNormalInverzCimiartkep = value;
                // Example: loaded with text "x", then switched to normal and back, the working
                // text becomes "x" again. Any text adopted from the editor in between is dropped.
                this.sNormalInverzCimiartkep = value ? null : this.sNormalInverzCimiartkep_original;
                this.OnPropertyChanged("BNormalInverzCimiartkep");
            }
        }
        public bool AlapertelmezettNyomtatoEngedelyezveCimiratA4 {
            get {
                return this.alapertelmezettNyomtatoEngedelyezveCimiratA4;
            }
            set {
                if (this.alapertelmezettNyomtatoEngedelyezveCimiratA4 == value)
                {
                    return;
                }
                this.alapertelmezettNyomtatoEngedelyezveCimiratA4 = value;
                this.OnPropertyChanged("AlapertelmezettNyomtatoEngedelyezveCimiratA4");
            }
        }
        /// <summary>
        /// Display name derived in the setter below. Because the setter is private, the owning
        /// property raises this change.
        /// </summary>
        public string AlapertelmezettNyomtatoNevCimiratA4 {
            get;
            private set;
        }
        /// <summary>
        /// Serialized printer settings for this document kind. Each change also derives the printer
        /// name to display.
        /// </summary>
        public string AlapertelmezettNyomtatoCimiratA4 {
            get {
                return this.alapertelmezettNyomtatoCimiratA4;
            }
            set {
                if (this.alapertelmezettNyomtatoCimiratA4 == value) {
                    return;
                }
                this.alapertelmezettNyomtatoCimiratA4 = value;
                // Deserializes only to read the name. A null result shows the not-selected text.
                var s = PrinterSettingsSerializer.Instance.ToPrinterSettings(this.alapertelmezettNyomtatoCimiratA4);
                // The three setters below follow the same pattern for A5, Feladojegyzek and
                // Tertiveveny.
                this.AlapertelmezettNyomtatoNevCimiratA4 = s != null ? s.PrinterName : Strings.NINCS_KIVALASZTVA_NYOMTATO;
                this.OnPropertyChanged("AlapertelmezettNyomtatoCimiratA4");
                this.OnPropertyChanged("AlapertelmezettNyomtatoNevCimiratA4");
            }
        }

        public bool AlapertelmezettNyomtatoEngedelyezveCimiratA5 {
            get {
                return this.alapertelmezettNyomtatoEngedelyezveCimiratA5;
            }
            set {
                if (this.alapertelmezettNyomtatoEngedelyezveCimiratA5 == value)
                {
                    return;
                }
                this.alapertelmezettNyomtatoEngedelyezveCimiratA5 = value;
                this.OnPropertyChanged("AlapertelmezettNyomtatoEngedelyezveCimiratA5");
            }
        }
        public string AlapertelmezettNyomtatoNevCimiratA5 {
            get;
            private set;
        }
        public string AlapertelmezettNyomtatoCimiratA5 {
            get {
                return this.alapertelmezettNyomtatoCimiratA5;
            }
            set {
                if (this.alapertelmezettNyomtatoCimiratA5 == value) {
                    return;
                }
                this.alapertelmezettNyomtatoCimiratA5 = value;
                var s = PrinterSettingsSerializer.Instance.ToPrinterSettings(this.alapertelmezettNyomtatoCimiratA5);
                this.AlapertelmezettNyomtatoNevCimiratA5 = s != null ? s.PrinterName : Strings.NINCS_KIVALASZTVA_NYOMTATO;
                this.OnPropertyChanged("AlapertelmezettNyomtatoCimiratA5");
                this.OnPropertyChanged("AlapertelmezettNyomtatoNevCimiratA5");
            }
        }

        public bool AlapertelmezettNyomtatoEngedelyezveFeladojegyzek {
            get {
                return this.alapertelmezettNyomtatoEngedelyezveFeladojegyzek;
            }
            set {
                if (this.alapertelmezettNyomtatoEngedelyezveFeladojegyzek == value)
                {
                    return;
                }
                this.alapertelmezettNyomtatoEngedelyezveFeladojegyzek = value;
                this.OnPropertyChanged("AlapertelmezettNyomtatoEngedelyezveFeladojegyzek");
            }
        }
        public string AlapertelmezettNyomtatoNevFeladojegyzek {
            get;
            private set;
        }
        /// <summary>
        /// Unlike the other kinds, this value may carry a copy count raised by
        /// AlapertelmezettNyomtatoCommand.
        /// </summary>
        public string AlapertelmezettNyomtatoFeladojegyzek {
            get {
                return this.alapertelmezettNyomtatoFeladojegyzek;
            }
            set {
                if (this.alapertelmezettNyomtatoFeladojegyzek == value) {
                    return;
                }
                this.alapertelmezettNyomtatoFeladojegyzek = value;
                var s = PrinterSettingsSerializer.Instance.ToPrinterSettings(this.alapertelmezettNyomtatoFeladojegyzek);
                this.AlapertelmezettNyomtatoNevFeladojegyzek = s != null ? s.PrinterName : Strings.NINCS_KIVALASZTVA_NYOMTATO;
                this.OnPropertyChanged("AlapertelmezettNyomtatoFeladojegyzek");
                this.OnPropertyChanged("AlapertelmezettNyomtatoNevFeladojegyzek");
            }
        }

        public bool AlapertelmezettNyomtatoEngedelyezveTertiveveny {
            get {
                return this.alapertelmezettNyomtatoEngedelyezveTertiveveny;
            }
            set {
                if (this.alapertelmezettNyomtatoEngedelyezveTertiveveny == value)
                {
                    return;
                }
                this.alapertelmezettNyomtatoEngedelyezveTertiveveny = value;
                this.OnPropertyChanged("AlapertelmezettNyomtatoEngedelyezveTertiveveny");
            }
        }
        public string AlapertelmezettNyomtatoNevTertiveveny {
            get;
            private set;
        }
        public string AlapertelmezettNyomtatoTertiveveny {
            get {
                return this.alapertelmezettNyomtatoTertiveveny;
            }
            set {
                if (this.alapertelmezettNyomtatoTertiveveny == value) {
                    return;
                }
                this.alapertelmezettNyomtatoTertiveveny = value;
                var s = PrinterSettingsSerializer.Instance.ToPrinterSettings(this.alapertelmezettNyomtatoTertiveveny);
                this.AlapertelmezettNyomtatoNevTertiveveny = s != null ? s.PrinterName : Strings.NINCS_KIVALASZTVA_NYOMTATO;
                this.OnPropertyChanged("AlapertelmezettNyomtatoTertiveveny");
                this.OnPropertyChanged("AlapertelmezettNyomtatoNevTertiveveny");
            }
        }

        /// <summary>
        /// Recomputes the 100-byte QR content budget. It does nothing when the list has no
        /// SzabadSzoveg item. A null free text would throw inside CalculateTextByte.
        /// </summary>
        private void RefreshQrKodState()
        {
            // Takes the first free-text item. The free text's length is stored on it so that it
            // counts like the other content items.
            QrKodTartalomListaElemViewModel szabadSzoveg = this.qrKodTartalomLista.Where(i => i.Tipus == QrKodTartalomTipus.SzabadSzoveg).FirstOrDefault();
            if (szabadSzoveg != null) {
                // The byte count is calculated twice: once for the label text and once for Length.
                szabadSzoveg.LengthText = string.Format(Lokalizacio.Instance.GetUIString("QR_KOD_CONTENT_LENGTH"), this.CalculateTextByte(this.sQrKodBeallitas_Szabadszoveg));
                szabadSzoveg.Length = this.CalculateTextByte(this.sQrKodBeallitas_Szabadszoveg);
                // The QR free-text box is editable only while its content item is ticked.
                this.IsSzabadSzovegEnabledQrKod = szabadSzoveg.Kivalasztva;
                // Bytes used by the ticked items, including the free text when it is ticked.
                // Example: ticked items of 30 and 40 give 70.
                int hasznalt = this.qrKodTartalomLista.Where(i => i.Kivalasztva).Sum(i => i.Length);
                // An unticked item is enabled only if it still fits. With 70 bytes used, an item
                // of 25 is enabled and an item of 35 is disabled.
                foreach (var item in this.qrKodTartalomLista.Where(i => !i.Kivalasztva)) {
                    item.IsEnabled = item.Length <= 100 - hasznalt;
                }

                // Free-text room is 100 minus the other ticked items, whether or not the free text
                // itself is ticked. Example: other ticked items totalling 60 leave 40.
                this._maxQrKodFreeTextLength = 100 
                                                - this.qrKodTartalomLista.Where(i => i.Kivalasztva && i.Tipus != QrKodTartalomTipus.SzabadSzoveg).Sum(i => i.Length);
                // Counter text in the form "bytes/room", computed before the room is turned into a
                // character limit.
                this.QrKodSzovegHossz = this.SetHossz(this.sQrKodBeallitas_Szabadszoveg, this._maxQrKodFreeTextLength);
                // Converts the byte room into a character limit by subtracting the extra bytes of
                // multi-byte characters. Example: room 40 and text "őz" (3 bytes, 2 characters)
                // give 39.
                this._maxQrKodFreeTextLength -= szabadSzoveg.Length - this.sQrKodBeallitas_Szabadszoveg.Length;
                
                // The property has no setter, so the change is announced here.
                this.OnPropertyChanged("QrCodeFreeTextMaxLength");
                // Summary in the form "used/100", based on the ticked total computed above.
                this.QrKodSzovegHosszOsszes = string.Format(Lokalizacio.Instance.GetUIString("QR_FELHASZNALHATO_KARAKTEREK_OSSZES"), $"{hasznalt}/{100}");
            }
        }

        
        /// <summary>
        /// Chooses which side ChangeEtikettBeallitas updates.
        /// </summary>
        public enum EtikettOldal
        {
            Jobb,
            Bal
        }
        /// <summary>
        /// Sets the chosen side's free-text visibility from its selected type: true only for
        /// SzabadSzoveg, false for every other type, including Ures and QrKod.
        /// </summary>
        private void ChangeEtikettBeallitas(EtikettOldal Oldal)
        {
            switch (Oldal)
            {
                case EtikettOldal.Jobb:

                    switch (SelectedEtikettBeallitasJobb.Key)
                    {
                        case EtikettTipus.Kuldemenyazonosito:
                            this.IsSzabadSzovegVisibleJobb = false;
                            break;
                        case EtikettTipus.SzabadSzoveg:
                            this.IsSzabadSzovegVisibleJobb = true;
                            break;
                        case EtikettTipus.KiseroDokumentumAzonosito:
                            this.IsSzabadSzovegVisibleJobb = false;
                            break;
                        default:
                            this.IsSzabadSzovegVisibleJobb = false;
                            break;
                    }
                    break;
                case EtikettOldal.Bal:
                    switch (SelectedEtikettBeallitasBal.Key)
                    {
                        case EtikettTipus.Kuldemenyazonosito:
                            this.IsSzabadSzovegVisibleBal = false;
                            break;
                        case EtikettTipus.SzabadSzoveg:
                            this.IsSzabadSzovegVisibleBal = true;
                            break;
                        case EtikettTipus.KiseroDokumentumAzonosito:
                            this.IsSzabadSzovegVisibleBal = false;
                            break;
                        default:
                            this.IsSzabadSzovegVisibleBal = false;
                            break;
                    }
                    break;
            }
        }

        /// <summary>
        /// Runs every registered rule and stores the combined outcome in IsValid.
        /// </summary>
        private void Validate()
        {
            this.IsValid =  this.Validator.ValidateAll().IsValid;
        }

        /// <summary>
        /// Callback from the folder dialog. Only OK changes the folder, but validation runs either
        /// way.
        /// </summary>
        public void ProcessFolder(FolderBrowserDialog dialog, DialogResult res) {

            if (res == DialogResult.OK) {
                this.Mappa = dialog.SelectedPath;
            }
            // Revalidates even when the dialog was cancelled.
            this.Validate();
        }


        /// <summary>
        /// Result of the discard-changes confirm. Only an explicit true leaves the screen, so null
        /// or false keep it open.
        /// </summary>
        public void ProcessTheAnswer(WindowClosedEventArgs result)
        {
            if (result.DialogResult == true)
            {
                this.OnBackSelected();
            }
        }
        /// <summary>
        /// Runs when the save confirmation closes. It leaves the screen whatever the window result
        /// is.
        /// </summary>
        public void ProcessTheAnswerSaved(WindowClosedEventArgs result)
        {
            this.OnBackSelected();
        }


        //---------------------------------------------------------
        //--  Funkciók         ------------------------------------
        //---------------------------------------------------------
        public string SetHossz(string szoveg, int max)
        {
            // Formats "bytes/max" using UTF-8 byte counts. Example: ("ő", 275) gives "2/275". The
            // text must not be null.
            return (CalculateTextByte(szoveg)).ToString() + "/" + max.ToString();
        }

        /// <summary>
        /// Counts UTF-8 bytes one char at a time. Example: "abc" gives 3 and "ő" gives 2. A
        /// surrogate pair is encoded as two lone halves, each counted separately. Iterating over
        /// null throws.
        /// </summary>
        public int CalculateTextByte(string text)
        {
            int iResult = 0;
            // Each char is encoded on its own, so the result is the sum of the per-character byte
            // counts.
            foreach (char ch in text)
                iResult += Encoding.UTF8.GetByteCount(ch.ToString());

            return iResult;
        }

        /// <summary>
        /// Applies the layout rule for the label sides. It is called from the constructor and from
        /// the layout setter.
        /// </summary>
        public void FormatumValtozott()
        {
            // Reads the backing field, so the check uses the layout already stored by the setter.
            if (this.selectedEtikettElhelyezkedese.Key == NyomtatvanyFormatuma.TekercsEgymasAlatt)
            {
                // Each reset goes through the side setters, which hide the free-text box and
                // revalidate.
                this.SelectedEtikettBeallitasBal = this.EtikettBeallitasokLista.Where(e => e.Key == EtikettTipus.Ures).FirstOrDefault();
                this.SelectedEtikettBeallitasJobb = this.EtikettBeallitasokLista.Where(e => e.Key == EtikettTipus.Ures).FirstOrDefault();

                this.IsJobbBalEnabled = false;
            }
            else
            {
                // Other layouts only re-enable the side selectors. The current selections are
                // kept.
                this.IsJobbBalEnabled = true;
            }
        }
    }
}
