/*
 * Backs the panel that opens a NemzetkoziFeladojegyzek, in normal or Lehivasos mode as fixed at
 * construction. The constructor creates the list and restores the last settings saved for that
 * mode: action, agreement with pickup place, account, and sender partner with address. When a
 * saved value is no longer offered, it falls back to first entries. The agreement selector and the
 * account list work on the same list object: changing the agreement clears the accounts, and
 * choosing an account writes the payment mode onto the list. RogzitCommand saves the partner, the
 * settings and the list, then raises JegyzekNyitasFinish.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using ClsStr1;
#region Using
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using Telerik.Windows.Controls;
#endregion
namespace Cimiratkitolto.Gui.ViewModel.JegyzekNyitas
{
    internal class ucNemzetkoziJegyzekNyitasViewModel : ViewModelBase
    {
        public delegate void FeladoJegyzekNyitasFinishEventHandler(object sender, NemzetkoziFeladojegyzekNyitasFinishEventArgs e);

        /// <summary>
        /// Handlers receive the chosen action and the list object after it has been saved.
        /// </summary>
        public event FeladoJegyzekNyitasFinishEventHandler JegyzekNyitasFinish;

        #region Public properties

        public Action<ucNemzetkoziJegyzekNyitasViewModel, bool> Reset { get; set; }

        /// <summary>
        /// Chooses the tile by the mode given to the constructor, not by IsLehivasos, which can be
        /// changed later.
        /// </summary>
        public override string TargetTileName
        {
            get
            {
                if (_isLehivasosMode)
                {
                    return "tileLehivas";
                }
                return "tileNemzetkoziRogzites";
            }
        }
        private NemzetkoziMegallapodasSelector _megallapodasSelector;
        private readonly NemzetkoziFeladojegyzek _feladojegyzek;

        /// <summary>
        /// Fixed by the constructor argument and never changed afterwards.
        /// </summary>
        private readonly bool _isLehivasosMode;

        /// <summary>
        /// True once a sender partner has been bound to the list. RogzitesCanExecute needs it, and
        /// ResetModel(false) and a null PartnerChanged clear it.
        /// </summary>
        private bool _isValid;
        /// <summary>
        /// Last partner written onto the list; RogzitExecute reads its Id and KivalasztottCim, so
        /// it must be set before saving.
        /// </summary>
        private Cimiratkitolto.Logic.Partner _partner;
        private ucPartnerAdatokViewModel _partnerAdatokView;
        /// <summary>
        /// Agreement entries fetched once from the selector and then kept.
        /// </summary>
        private List<NemzetkoziMegallapodasComboItem> _valaszthatoMegallapodasok;
        private Tajekoztato[] _akciok;
        private Tajekoztato _kivalasztottAkcio;
        
        private SzamlaszamokComboItem _kivalasztottSzamlaszam;

        private RelayCommand _clearCommand;
        private RelayCommand _rogzitCommand;

        /// <summary>
        /// Account entries of the current agreement; null or empty means they are rebuilt on the
        /// next read.
        /// </summary>
        private List<SzamlaszamokComboItem> _valszthatoSzamlaszamok;
        private bool _isSzamlaszamEnabled;

        public ucPartnerAdatokViewModel PartnerAdatokView
        {
            get
            { return _partnerAdatokView; }
            set
            {
                if (_partnerAdatokView != value)
                {
                    _partnerAdatokView = value;
                    OnPropertyChanged("PartnerAdatokView");
                }
            }
        }
        #endregion
        /// <summary>
        /// Pairs an AkcioStatusz with a short label and a longer description for the action picker.
        /// </summary>
        public class Tajekoztato
        {
            public Tajekoztato(AkcioStatusz akcio, string text, string detail)
            {
                this.Akcio = akcio;
                this.Text = text;
                this.Detail = detail;
            }

            public AkcioStatusz Akcio { get; set; }

            public string Text { get; set; }

            public string Detail { get; set; }
        }

        public ucNemzetkoziJegyzekNyitasViewModel(bool pIsLehivas)
            : base(false)
        {
            this._isLehivasosMode = pIsLehivas;
            BeallitasokManager bm = new BeallitasokManager();
            // A new list is set up as open, with EfjStatus Nincs, the given mode, and the current
            // time as both opening and posting time.
            if (_feladojegyzek == null)
            {
                _feladojegyzek = new NemzetkoziFeladojegyzek();
                this.FeladasDatum = DateTime.Now;
                _feladojegyzek.Allapot = FeladojegyzekAllapot.Nyitott;
                _feladojegyzek.EfjStatus = EfjAllapot.Nincs;
                _feladojegyzek.IsLehivasos = pIsLehivas;
                _feladojegyzek.Nyitas = DateTime.Now;
            }
            // These are the settings RogzitExecute stored for this mode; each following step falls
            // back when a saved value is not offered.
            FeladojegyzekBeallitas jegyzekBeallitasok = bm.GetFeladojegyzekBeallitas(pIsLehivas);

            // Akciok must be read after IsLehivasos is set, because it sizes itself from it. A
            // saved code no entry has falls back to entry 0, the AkcioStatusz.Nincs item.
            this.KivalasztottAkcio = Akciok.FirstOrDefault(k => (int)k.Akcio == jegyzekBeallitasok.Akcio) ?? Akciok.First();

            // The selector must exist before any agreement property is touched, since both
            // agreement properties read through it.
            _megallapodasSelector = new NemzetkoziMegallapodasSelector(this._feladojegyzek);
            if (!string.IsNullOrEmpty(jegyzekBeallitasok.MegallapodasAzonosito))
            {
                // The first read of ValaszthatoMegallapodasok also makes the selector pick its
                // first entry. The match then needs the same Azonosito and, for entries with a
                // place, the saved place name; no match sets null, which is handled below.
                this.KivalasztottMegallapodas = this.ValaszthatoMegallapodasok.FirstOrDefault((x) => x.Megallapodas.Azonosito == jegyzekBeallitasok.MegallapodasAzonosito && (x.Felvevohely == null || x.Felvevohely.Nev == jegyzekBeallitasok.Felvevohely));
            }

            if (this.KivalasztottMegallapodas == null)
            {
                // With no saved agreement or no match, the first entry is taken. With no entries
                // at all the selection stays null, which CheckMegallapodas reports in Lehivasos
                // mode.
                this.KivalasztottMegallapodas = this.ValaszthatoMegallapodasok.FirstOrDefault();
            }

            if (!string.IsNullOrEmpty(jegyzekBeallitasok.Szamlaszam))
            {
                // Reading ValaszthatoSzamlaszamok builds the list and may already select its first
                // entry; the assignment then replaces that with the saved account, or with null.
                this.KivalasztottSzamlaszam = this.ValaszthatoSzamlaszamok.FirstOrDefault((x) => x.Szamlaszam != null && x.Szamlaszam.Szamlaszam == jegyzekBeallitasok.Szamlaszam);

            }
            // Fallback order is the first real account, then the cash entry; if neither exists the
            // selection stays null.
            if (this.KivalasztottSzamlaszam == null || string.IsNullOrEmpty(jegyzekBeallitasok.Szamlaszam))
            {
                SzamlaszamokComboItem szamlaszamLoginhozKapcsolodo = this.ValaszthatoSzamlaszamok.FirstOrDefault((x) => x.Szamlaszam != null);
                if (szamlaszamLoginhozKapcsolodo == null)
                {
                    szamlaszamLoginhozKapcsolodo = this.ValaszthatoSzamlaszamok.FirstOrDefault((x) => x.Szamlaszam == null);
                }

                this.KivalasztottSzamlaszam = szamlaszamLoginhozKapcsolodo;
            }

            // Ids of 0 mean no saved sender, which opens an empty partner form.
            InitPartenerAdatViewModel(jegyzekBeallitasok.PartnerId, jegyzekBeallitasok.CimId);
            
            // FeladasDatum may not be before today. Only the date part is compared, so any time
            // today passes.
            this.Validator.AddRule(() => FeladasDatum, () => RuleResult.Assert(FeladasDatum.Date >= DateTime.Now.Date, Lokalizacio.Instance.GetUIString("FELADAS_DATUM_KISEBB_HIBA")));
        }

        protected override void BeforeShow()
        {
        }

        #region Reset

        public void ResetModel(bool PartnerBetoltes)
        {
            // True reloads the saved sender for the current IsLehivasos value. False opens a blank
            // form and blocks saving until a partner is chosen.
            if (PartnerBetoltes)
            {
                FeladojegyzekBeallitas jegyzekBeallitasok = new BeallitasokManager().GetFeladojegyzekBeallitas(this.IsLehivasos);
                InitPartenerAdatViewModel(jegyzekBeallitasok.PartnerId, jegyzekBeallitasok.CimId);
            }
            else
            {
                InitPartenerAdatViewModel();
                _isValid = false;
            }
        }

        #endregion

        public bool CheckMegallapodas()
        {
            // Only Lehivasos mode with no offered agreement fails. That case warns the user and
            // sets IsLehivasosTiltva on the app. A true return means the panel can be used.
            bool result = this.ValaszthatoMegallapodasok.Count == 0 && _isLehivasosMode;

            if (result)
            {
                MainWindow.Alert(new global::Telerik.Windows.Controls.DialogParameters() { Content = Lokalizacio.Instance.GetUIString("NINCS_LEHIVAS_DIJ"), OkButtonContent = Lokalizacio.Instance.GetUIString("RENDBEN"), Header = Lokalizacio.Instance.GetUIString("HIBATITLE") });
                App.Current.IsLehivasosTiltva = true;
            }
            return !result;

            
        }

        #region EventHandlers

        private void PartnerAdatokView_PartnerChanged(object source, ucPartnerAdatokViewModel.PartnerChangedEventArgs e)
        {
            // A non-null partner is written onto the list at once; a null one blocks saving again.
            if (e.Partner != null)
            {
                this.SetPartner(e.Partner);
                _isValid = true;
            }
            else
            {
                _isValid = false;
            }
        }



        #endregion

        #region Private methods
        /// <summary>
        /// Keeps the list and _partner in step, because RogzitExecute reads _partner.
        /// </summary>
        private void SetPartner(Cimiratkitolto.Logic.Partner partner)
        {
            this._feladojegyzek.SetPartner(partner);
            this._partner = partner;
        }

        #endregion

        public NemzetkoziMegallapodasComboItem KivalasztottMegallapodas
        {
            get
            { return _megallapodasSelector.KivalasztottMegallapodas; }
            set
            {
                // The account list depends on the agreement, so it is cleared with the selection
                // and the view is told to read it again.
                _megallapodasSelector.KivalasztottMegallapodas = value;
                _valszthatoSzamlaszamok = null;
                _kivalasztottSzamlaszam = null;
                OnPropertyChanged("ValaszthatoSzamlaszamok");
            }
        }

        public SzamlaszamokComboItem KivalasztottSzamlaszam
        {
            get
            { return _kivalasztottSzamlaszam; }
            set
            {
                _kivalasztottSzamlaszam = value;
                if (value != null)
                {
                    // Cash sets the transfer mode to "UV_KP", any other account to "UV_AT".
                    _feladojegyzek.UvKezMod = this._kivalasztottSzamlaszam.Szamlaszam == null ? "UV_KP" : "UV_AT";
                    // Cash stores an empty account number on the list.
                    _feladojegyzek.Szamlaszam = this._kivalasztottSzamlaszam.Szamlaszam == null ? string.Empty : this._kivalasztottSzamlaszam.Szamlaszam.Szamlaszam;
                }
                // Raised even for null; a null value leaves the list's payment fields as they
                // were.
                this.OnPropertyChanged("KivalasztottSzamlaszam");
            }
        }
      
        #region commands
        public RelayCommand RogzitCommand
        {
            get
            {
                if (_rogzitCommand == null)
                {
                    _rogzitCommand = new RelayCommand(RogzitExecute, RogzitesCanExecute);
                }
                return _rogzitCommand;
            }
        }



        /// <summary>
        /// Needs valid rules, a bound sender and a chosen agreement; RogzitExecute relies on these
        /// three holding.
        /// </summary>
        private bool RogzitesCanExecute()
        {
            // Needs valid fields, a chosen sender and a chosen agreement.
            return this.Validator.ValidateAll().IsValid && _isValid && this.KivalasztottMegallapodas != null;
        }

        public RelayCommand ClearCommand
        {
            get
            {
                if (_clearCommand == null)
                {
                    // Clear is offered only while the form holds a partner.
                    _clearCommand = new RelayCommand(ClearExecute, () => this.PartnerAdatokView.GetPartner() != null);
                }
                return _clearCommand;
            }
        }

        /// <summary>
        /// Built once, from the list's IsLehivasos value at the first read: 3 entries in Lehivasos
        /// mode and 4 otherwise. AkcioStatusz.Nincs is always entry 0 and ElorejelzesEsMegrendeles
        /// is always last.
        /// </summary>
        public Tajekoztato[] Akciok
        {
            get
            {
                if (_akciok == null)
                {
                    _akciok = new Tajekoztato[_feladojegyzek.IsLehivasos ? 3 : 4];
                    _akciok[0] = new Tajekoztato(AkcioStatusz.Nincs, Lokalizacio.Instance.GetUIString("NINCS"), Lokalizacio.Instance.GetUIString("NINCS_SZALLITASRENDELES"));
                    if (_feladojegyzek.IsLehivasos)
                    {
                        _akciok[1] = new Tajekoztato(AkcioStatusz.MegallapodasSzerint, Lokalizacio.Instance.GetUIString("RENDSZ_LEHIVAS_MEGALLAPODASSAL"), Lokalizacio.Instance.GetUIString("NINCS_SZALLITASRENDELES_POSTAI_MEGALLAPODAS_SZERINT"));

                        _akciok[2] = new Tajekoztato(AkcioStatusz.ElorejelzesEsMegrendeles, Lokalizacio.Instance.GetUIString("ESETI_LEHIVAS"), Lokalizacio.Instance.GetUIString("ESETI_MEGRENDELES_ES_ELOREJELZES"));
                    }
                    else
                    {
                        _akciok[1] = new Tajekoztato(AkcioStatusz.MegallapodasSzerint, Lokalizacio.Instance.GetUIString("RENDSZ_BESZ_MEGALLAPODASSAL"), Lokalizacio.Instance.GetUIString("NINCS_SZALLITASRENDELES_POSTAI_MEGALLAPODAS_SZERINT"));

                        _akciok[2] = new Tajekoztato(AkcioStatusz.Elorejelzes, Lokalizacio.Instance.GetUIString("RENDSZ_BESZ_ELTERO_MENNYISEG"), Lokalizacio.Instance.GetUIString("NAGYOBB_MENNYISEG"));

                        _akciok[3] = new Tajekoztato(AkcioStatusz.ElorejelzesEsMegrendeles, Lokalizacio.Instance.GetUIString("ESETI_BESZ"), Lokalizacio.Instance.GetUIString("ESETI_MEGRENDELES_ES_ELOREJELZES"));
                    }
                }
                return _akciok;
            }
        }

        public Tajekoztato KivalasztottAkcio
        {
            get
            {
                return _kivalasztottAkcio;
            }
            set
            {
                _kivalasztottAkcio = value;
                this.OnPropertyChanged("KivalasztottAkcio");
            }
        }

        private void RogzitExecute()
        {
            // Saving needs fee data on the agreement; without it only an alert with today's date
            // is shown and nothing is saved.
            if (this.KivalasztottMegallapodas.Megallapodas.VanDijAdat)
            {
                BeallitasokManager bm = new BeallitasokManager();
                Alapbeallitasok alapbeallitas = bm.GetAlapbeallitasok();

                // The sender and its address are stored first, with the default customer data, so
                // the partner has the code and Id used below.
                string partnerKod = this.PartnerAdatokView.SavePartnerEsCimadat(alapbeallitas.Ugyfeladat1, alapbeallitas.Ugyfeladat2, true).PartnerKod;

                // The store can hand back a different code, which is copied into the form.
                if (partnerKod != this.PartnerAdatokView.PartnerVM.PartnerKod)
                {
                    this.PartnerAdatokView.PartnerVM.PartnerKod = partnerKod;
                }

                // An Id of 0, or a different partner in the form, makes the form's partner the one
                // whose Id and address are stored.
                if (_partner.Id == 0 || this.PartnerAdatokView.GetPartner().Id != _partner.Id)
                {
                    _partner = this.PartnerAdatokView.GetPartner();
                }

               

                // The constructor restores these values the next time a list opens in this mode.
                // Felvevohely is empty for anywhere-pickup entries, and Szamlaszam is empty for
                // cash.
                FeladojegyzekBeallitas pi = new FeladojegyzekBeallitas
                {
                    Akcio = (int)this.KivalasztottAkcio.Akcio,
                    MegallapodasAzonosito = this.KivalasztottMegallapodas.Megallapodas.Azonosito,
                    Felvevohely = this.KivalasztottMegallapodas.Felvevohely != null ? this.KivalasztottMegallapodas.Felvevohely.Nev : "",
                    Szamlaszam = this._kivalasztottSzamlaszam != null && this._kivalasztottSzamlaszam.Szamlaszam != null ? this._kivalasztottSzamlaszam.Szamlaszam.Szamlaszam : string.Empty,
                    PartnerId = _partner.Id,
                    CimId = _partner.KivalasztottCim.Id
                };

                bm.SaveFeladojegyzekBeallitas(pi, this._feladojegyzek.IsLehivasos);

                // The list is saved before Reset, and the finish event still carries this same
                // object.
                this._feladojegyzek.Save();
                this._feladojegyzek.Reset();

                this.OnFinish();
            }
            else// Nincs ehhez a megállapodáshoz díjadat felvéve
            {
                DialogParameters dlgpr = new DialogParameters
                {
                    Content = string.Format(Lokalizacio.Instance.GetUIString("NINCS_DIJADAT"), DateTime.Now.ToShortDateString())
                };
                
                // The alert is shown through the shared dialog service, and the panel stays open.
                App.Current.SharedDialogService.ShowWindow(dlgpr, DialogWindowType.Alert);
            }
        }

        private void ClearExecute()
        {
            // Replaces the partner form with a blank one and subscribes to the new form.
            InitPartenerAdatViewModel();
        }

        #endregion

        #region Private methods

        private void OnFinish()
        {
            if (this.JegyzekNyitasFinish != null)
            {
                // The action passed is the one selected at the time of saving.
                this.JegyzekNyitasFinish(this, new NemzetkoziFeladojegyzekNyitasFinishEventArgs(this.KivalasztottAkcio.Akcio, this._feladojegyzek));
            }
        }
        /// <summary>
        /// pId and pcId are a partner Id and an address Id; 0 or less opens a blank form. A partner
        /// Id that is not found gives an empty partner, and an address Id not among its Cimek gives
        /// an empty address.
        /// </summary>
        public void InitPartenerAdatViewModel(long pId = 0, long pcId = 0)
        {
            if (pId > 0)
            {

                PartnerAdatokManager pam = new PartnerAdatokManager();
                var partner = pam.GetPartner_By_Id(pId);
                CimekEntity cim = null;
                if (partner != null)
                {
                    cim = partner.Cimek.FirstOrDefault((c) => c.Id == pcId);
                }
                else
                {
                    partner = new PartnerEntity();
                }
                if (cim == null)
                {
                    cim = new CimekEntity();
                }
                PartnerAdatokView = new ucPartnerAdatokViewModel(ucPartnerAdatokViewModel.Partner.CimadatTipus.Felado, ucPartnerAdatokViewModel.Uzemmod.Altalanos, partner, cim, false, false, false, true);
                // Only in this branch are the delivery choices limited to Hazhozkezbesites.
                this._partnerAdatokView.SzukitValaszthatoSzallitasiModok(new ucPartnerAdatokViewModel.Partner.SzallitasiModok[] { ucPartnerAdatokViewModel.Partner.SzallitasiModok.Hazhozkezbesites });
                // A loaded partner is bound to the list at once, so saving is possible without a
                // PartnerChanged event.
                if (this._partnerAdatokView.GetPartner() != null)
                {
                    this.SetPartner(this._partnerAdatokView.GetPartner());
                    _isValid = true;
                }
            }
            else
            {
                PartnerAdatokView = new ucPartnerAdatokViewModel(ucPartnerAdatokViewModel.Partner.CimadatTipus.Felado, ucPartnerAdatokViewModel.Uzemmod.Altalanos, null, null, false, false, false, true);
            }
            // Each call builds a new form, so the handler is attached to that new form.
            PartnerAdatokView.PartnerChanged += new ucPartnerAdatokViewModel.PartnerChangedEventHandler(PartnerAdatokView_PartnerChanged);
        }


        #endregion

        /// <summary>
        /// Each read returns a new collection copy; the entries inside are the same cached objects.
        /// </summary>
        public ObservableCollection<NemzetkoziMegallapodasComboItem> ValaszthatoMegallapodasok
        {
            get
            {
                if (_valaszthatoMegallapodasok == null)
                {
                    _valaszthatoMegallapodasok = this._megallapodasSelector.ValaszthatoMegallapodasok;
                }
                return new ObservableCollection<NemzetkoziMegallapodasComboItem>(_valaszthatoMegallapodasok);
            }
        }

        public ObservableCollection<SzamlaszamokComboItem> ValaszthatoSzamlaszamok
        {
            get
            {
                // Rebuilt only while empty; an agreement change clears it.
                if (_valszthatoSzamlaszamok == null || (_valszthatoSzamlaszamok != null && _valszthatoSzamlaszamok.Count <= 0))
                {
                    _valszthatoSzamlaszamok = new List<SzamlaszamokComboItem>();
                    // Without an agreement an empty collection is returned, and the empty cached
                    // list makes the next read try again.
                    if (this.KivalasztottMegallapodas != null)
                    {
                        if (this.KivalasztottMegallapodas.Megallapodas.Szamlaszamok != null)
                        {
                            // Accounts keep the agreement's order, so entry 0 is its first account
                            // when it has any.
                            foreach (var szlsz in this.KivalasztottMegallapodas.Megallapodas.Szamlaszamok)
                            {
                                _valszthatoSzamlaszamok.Add(new SzamlaszamokComboItem() { Szamlaszam = szlsz });
                            }
                        }
                        // The entry with no account stands for cash; it comes last, and only when
                        // the agreement allows cash.
                        if (this.KivalasztottMegallapodas.Megallapodas.IsKezpenzesUtanvetelEngedelyzve)
                        {
                            _valszthatoSzamlaszamok.Add(new SzamlaszamokComboItem());
                        }

                        // The first entry is selected, and the picker enabled, only when nothing
                        // is selected yet. An empty result, or a rebuild while a selection exists,
                        // disables the picker; for example, an agreement with no accounts and no
                        // cash gives zero entries and a disabled picker.
                        if (_valszthatoSzamlaszamok.Count > 0 && _kivalasztottSzamlaszam == null)
                        {
                            this.KivalasztottSzamlaszam = _valszthatoSzamlaszamok[0];
                            this.IsSzamlaszamEnabled = true;
                        }
                        else
                        {
                            this.IsSzamlaszamEnabled = false;
                        }

                    }
                    else
                    {
                        return new ObservableCollection<SzamlaszamokComboItem>();
                    }
                }

                // Each read hands out a new copy of the cached entries.
                return new ObservableCollection<SzamlaszamokComboItem>(_valszthatoSzamlaszamok);
            }
        }

        #region View properties

        public string JegyzekNev
        {
            get { return _feladojegyzek.Nev; }
            set
            {
                _feladojegyzek.Nev = value;
                OnPropertyChanged("JegyzekNev");
            }
        }

        public DateTime FeladasDatum
        {
            get { return _feladojegyzek.Feladas; }
            set
            {
                _feladojegyzek.Feladas = value;
                OnPropertyChanged("FeladasDatum");
                Validator.ValidateAll();
            }
        }

        /// <summary>
        /// Only the list's mode changes; Akciok and TargetTileName keep the mode they were built
        /// with.
        /// </summary>
        public bool IsLehivasos
        {
            get { return this._feladojegyzek.IsLehivasos; }
            set
            {
                this._feladojegyzek.IsLehivasos = value;
                this.OnPropertyChanged("IsLehivasos");
                this.OnPropertyChanged("IsFeladoEnabled");
            }
        }

        /// <summary>
        /// Sender fields are editable only for lists that are not Lehivasos.
        /// </summary>
        public bool IsFeladoEnabled
        {
            get { return !this.IsLehivasos; }
        }


        public bool IsSzamlaszamEnabled
        {
            get { return this._isSzamlaszamEnabled; }
            set
            {
                this._isSzamlaszamEnabled = value;
                this.OnPropertyChanged("IsSzamlaszamEnabled");
            }
        }
        #endregion
    }

}
