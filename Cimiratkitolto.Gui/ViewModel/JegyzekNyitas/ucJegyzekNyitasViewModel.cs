/*
 * Builds a new Feladojegyzek in the open state for one of two modes, chosen by the constructor
 * flag. It preselects an action, an agreement, an account and a partner from the
 * FeladojegyzekBeallitas saved for that mode. An agreement change clears the cached account list,
 * and the next read of ValaszthatoSzamlaszamok rebuilds it and may pick an account itself. A
 * partner view model supplies the sender; its PartnerChanged event and InitPartenerAdatViewModel
 * keep _isValid and _partner in step. RogzitCommand saves the choices back as settings, saves and
 * resets the document, then raises JegyzekNyitasFinish.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using DialogParameters = Telerik.Windows.Controls.DialogParameters;

namespace Cimiratkitolto.Gui.ViewModel.JegyzekNyitas
{
    class ucJegyzekNyitasViewModel : ViewModelBase
    {
        /// <summary>
        /// One selectable action: the status value stored in settings and the event, with a
        /// localized short label and a longer detail text built in Akciok.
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

        /// <summary>
        /// Signature of JegyzekNyitasFinish, which carries the chosen action and the saved
        /// document.
        /// </summary>
        public delegate void FeladoJegyzekNyitasFinishEventHandler(object sender, FeladojegyzekNyitasFinishEventArgs e);

        private MegallapodasSelector _megallapodasSelector;

        private readonly Feladojegyzek _feladojegyzek;
        private readonly bool _isLehivasosMode;
        /// <summary>
        /// True only after a non-null partner reached SetPartner, which also sets _partner.
        /// RogzitExecute relies on this through RogzitCommand's can-execute check.
        /// </summary>
        private bool _isValid = false;
        private Partner _partner;

        private ucPartnerAdatokViewModel _partnerAdatokView;

        private List<MegallapodasComboItem> _valaszthatoMegallapodasok;

        private Tajekoztato[] _akciok;
        private Tajekoztato _kivalasztottAkcio;
        private SzamlaszamokComboItem _kivalasztottSzamlaszam;

        private RelayCommand _clearCommand;
        private RelayCommand _rogzitCommand;
        /// <summary>
        /// Account items for the current agreement, rebuilt by ValaszthatoSzamlaszamok while null
        /// or empty and cleared by the KivalasztottMegallapodas setter.
        /// </summary>
        private List<SzamlaszamokComboItem> _valszthatoSzamlaszamok;
        private bool _isSzamlaszamEnabled;

        public event FeladoJegyzekNyitasFinishEventHandler JegyzekNyitasFinish;


        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="pIsLehivas"></param>
        public ucJegyzekNyitasViewModel(bool pIsLehivas) : base(false)
        {
            // Selects the tile name. The document's own IsLehivasos flag is kept separately, and
            // the action list and ResetModel read that flag instead.
            _isLehivasosMode = pIsLehivas;

            BeallitasokManager beauk = new BeallitasokManager();

            // On a new instance the readonly field is still null, so this block runs and creates
            // the document. IsLehivasos must be set before Akciok is first read below, because the
            // list length depends on it.
            if (this._feladojegyzek == null)
            {
                _feladojegyzek = new Feladojegyzek();
                // Set through the property so the value lands in the document. The date rule is
                // added only at the end of the constructor.
                FeladasDatum = DateTime.Now;

                _feladojegyzek.Allapot = FeladojegyzekAllapot.Nyitott;
                _feladojegyzek.EfjStatus = EfjAllapot.Nincs;
                _feladojegyzek.IsLehivasos = pIsLehivas;
                _feladojegyzek.Nyitas = DateTime.Now;

                _feladojegyzek.Entity.Szallitmanyok = new List<SzallitmanyEntity>();
            }

            FeladojegyzekBeallitas feladojegyzekBeallitas = beauk.GetFeladojegyzekBeallitas(pIsLehivas);

            // Picks the action whose numeric status equals the saved one. With no match it falls
            // back to the first item, which is always the Nincs action.
            this.KivalasztottAkcio = Akciok.FirstOrDefault(k => (int)k.Akcio == feladojegyzekBeallitas.Akcio) ?? Akciok.First();

            // The selector must exist before KivalasztottMegallapodas or ValaszthatoMegallapodasok
            // is touched, because both read it.
            _megallapodasSelector = new MegallapodasSelector(_feladojegyzek);

            if (!String.IsNullOrEmpty(feladojegyzekBeallitas.MegallapodasAzonosito))
            {
                // Without a saved pickup place, only the agreement id is matched. With one, an
                // item also matches if it has no pickup place or one with the same name.
                if(string.IsNullOrEmpty(feladojegyzekBeallitas.Felvevohely)) 
                    this.KivalasztottMegallapodas = ValaszthatoMegallapodasok.FirstOrDefault(x=>x.Megallapodas.Azonosito == feladojegyzekBeallitas.MegallapodasAzonosito);
                else
                    this.KivalasztottMegallapodas = ValaszthatoMegallapodasok.FirstOrDefault(x => x.Megallapodas.Azonosito == feladojegyzekBeallitas.MegallapodasAzonosito && (x.Felvevohely == null || x.Felvevohely.Nev == feladojegyzekBeallitas.Felvevohely));
            }
            else
            {
                // With no saved agreement the first offered one is used. Each
                // KivalasztottMegallapodas set clears the account selection, so the account steps
                // below start fresh.
                this.KivalasztottMegallapodas = ValaszthatoMegallapodasok.FirstOrDefault();
            }

            //biztosan van valasztott megallapodas
            if (this.KivalasztottMegallapodas == null)
                this.KivalasztottMegallapodas = ValaszthatoMegallapodasok.FirstOrDefault();

            if (!String.IsNullOrEmpty(feladojegyzekBeallitas.Szamlaszam))
            {
                // "Készpénzes" is the marker RogzitExecute saves when no account is chosen. It
                // maps to the cash item, whose Szamlaszam is null.
                if (feladojegyzekBeallitas.Szamlaszam == "Készpénzes")
                    this.KivalasztottSzamlaszam = ValaszthatoSzamlaszamok.FirstOrDefault(x => x.Szamlaszam == null);
                else
                    this.KivalasztottSzamlaszam = ValaszthatoSzamlaszamok.FirstOrDefault(x => x.Szamlaszam != null && x.Szamlaszam.Szamlaszam == feladojegyzekBeallitas.Szamlaszam);
            }

            //biztosan van valasztott szamlaszam
            if (this.KivalasztottSzamlaszam == null || String.IsNullOrEmpty(feladojegyzekBeallitas.Szamlaszam))
            {
                // The fallback also runs whenever no account was saved. It prefers the first real
                // account and uses the cash item only when none exists. Example: items [acct A,
                // cash] give acct A; [cash] gives cash; an empty list gives null.
                var selectedItem = ValaszthatoSzamlaszamok.FirstOrDefault(x => x.Szamlaszam != null);
                if (selectedItem == null) selectedItem = ValaszthatoSzamlaszamok.FirstOrDefault(x => x.Szamlaszam == null);
                this.KivalasztottSzamlaszam = selectedItem;
            }

            // Restores the saved sender. Ids of 0 give an empty partner view and leave _isValid
            // false.
            InitPartenerAdatViewModel(feladojegyzekBeallitas.PartnerId, feladojegyzekBeallitas.CimId);

            // The posting date may carry any time but must not fall before today. Yesterday fails,
            // and today at any hour passes.
            this.Validator.AddRule(() => FeladasDatum
                                    , () => RuleResult.Assert(FeladasDatum.Date >= DateTime.Now.Date, Lokalizacio.Instance.GetUIString("FELADAS_DATUM_KISEBB_HIBA")));
        }

        public System.Action<ucJegyzekNyitasViewModel, bool> Reset { get; set; }

        /// <summary>
        /// Name of the tile this view belongs to, one per mode.
        /// </summary>
        public override string TargetTileName
        {
            get
            {
                if (_isLehivasosMode)
                    return "tileLehivas";
                else
                    return "tileRogzites";
            }
        }

        public ucPartnerAdatokViewModel PartnerAdatokView
        {
            get { return _partnerAdatokView; }
            set
            {
                if (_partnerAdatokView != value)
                {
                    _partnerAdatokView = value;
                    OnPropertyChanged(nameof(PartnerAdatokView));
                }
            }
        }

        protected override void BeforeShow()
        {
        }

        /// <summary>
        /// With true, the saved partner and address are reloaded for the document's current mode.
        /// With false, the partner form is emptied and saving is disabled until a partner is chosen
        /// again.
        /// </summary>
        public void ResetModel(bool PartnerBetoltes)
        {
            if (PartnerBetoltes)
            {
                BeallitasokManager beauk = new BeallitasokManager();
                FeladojegyzekBeallitas feladojegyzekBeallitas = beauk.GetFeladojegyzekBeallitas(IsLehivasos);
                InitPartenerAdatViewModel(feladojegyzekBeallitas.PartnerId, feladojegyzekBeallitas.CimId);
            }
            else
            {
                InitPartenerAdatViewModel();
                _isValid = false;
            }
        }

        /// <summary>
        /// Returns false only in the one mode when no agreement is offered. In that case it also
        /// shows an alert and sets the application-wide IsLehivasosTiltva flag. In every other case
        /// it returns true with no side effects.
        /// </summary>
        public bool CheckMegallapodas()
        {
            bool result = (ValaszthatoMegallapodasok.Count == 0 && _isLehivasosMode);

            if (result)
            {
                MainWindow.Alert(new DialogParameters()
                {
                    Content = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("NINCS_LEHIVAS_DIJ"),
                    OkButtonContent = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("RENDBEN"),
                    Header = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("HIBATITLE")
                });
                App.Current.IsLehivasosTiltva = true;
            }

            return !result;
        }



        /// <summary>
        /// Keeps the document's partner and the save gate in step with the partner form. A null
        /// partner only clears _isValid and leaves the previous _partner in place.
        /// </summary>
        private void PartnerAdatokView_PartnerChanged(object source, ucPartnerAdatokViewModel.PartnerChangedEventArgs e)
        {
            if (e.Partner != null)
            {
                SetPartner(e.Partner);
                _isValid = true;
            }
            else
                _isValid = false;
        }

        /// <summary>
        /// Stores the partner in the document and keeps a local copy that RogzitExecute uses for
        /// the saved ids.
        /// </summary>
        private void SetPartner(Partner partner)
        {
            _feladojegyzek.SetPartner(partner);
            _partner = partner;
        }

        public MegallapodasComboItem KivalasztottMegallapodas
        {
            get { return _megallapodasSelector.KivalasztottMegallapodas; }
            set
            {
                _megallapodasSelector.KivalasztottMegallapodas = value;
                // The account list is cached and rebuilt only while it is null or empty. It is
                // cleared here, with the selection, so the next read uses the new agreement.
                _valszthatoSzamlaszamok = null;
                _kivalasztottSzamlaszam = null;
                // Only the list change is raised. Binding then re-reads the list, which rebuilds
                // it and selects its first item because the selection is now null.
                OnPropertyChanged(nameof(ValaszthatoSzamlaszamok));
            }
        }

        public SzamlaszamokComboItem KivalasztottSzamlaszam
        {
            get { return _kivalasztottSzamlaszam; }
            set
            {
                _kivalasztottSzamlaszam = value;

                // An item with a null Szamlaszam stands for cash: payment mode UV_KP and an empty
                // account. Any other item gives UV_AT and its account number. Setting null leaves
                // the document's payment fields as they were.
                if (value != null)
                {
                    _feladojegyzek.UvKezMod = _kivalasztottSzamlaszam.Szamlaszam == null ? "UV_KP" : "UV_AT";
                    _feladojegyzek.Szamlaszam = _kivalasztottSzamlaszam.Szamlaszam == null ? string.Empty : _kivalasztottSzamlaszam.Szamlaszam.Szamlaszam;
                }
                OnPropertyChanged(nameof(KivalasztottSzamlaszam));
            }
        }

        public RelayCommand RogzitCommand
        {
            get
            {
                if (_rogzitCommand == null)
                    _rogzitCommand = new RelayCommand(RogzitExecute, () => (Validator.ValidateAll().IsValid && _isValid && KivalasztottMegallapodas != null));
                return _rogzitCommand;
            }
        }

        public RelayCommand ClearCommand
        {
            get
            {
                // Clearing is offered only while the partner form holds a partner.
                return _clearCommand ?? (_clearCommand = new RelayCommand(ClearExecute, () => PartnerAdatokView.GetPartner() != null));
            }
        }

        public Tajekoztato[] Akciok
        {
            get
            {
                // Built once. One mode gets 3 actions without Elorejelzes, the other gets 4. Later
                // changes to IsLehivasos do not rebuild the list.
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
            get { return _kivalasztottAkcio; }
            set
            {
                _kivalasztottAkcio = value;
                OnPropertyChanged(nameof(KivalasztottAkcio));
            }
        }


        /// <summary>
        /// Rögzítés gomb megnyomására automatikusan lefut
        /// </summary>
        private void RogzitExecute()
        {
            // Nothing is saved unless the selected agreement has fee data. Otherwise only an alert
            // with today's date is shown. The command runs only with an agreement selected.
            if (this.KivalasztottMegallapodas.Megallapodas.VanDijAdat)
            {
                // Dijszamitas is fixed to "0". The partner and its address are saved first, so the
                // ids written to the settings below refer to stored records.
                BeallitasokManager beauk = new BeallitasokManager();
                Alapbeallitasok ab = beauk.GetAlapbeallitasok();
                _feladojegyzek.Dijszamitas = "0";
                string uj_Partner = this.PartnerAdatokView.SavePartnerEsCimadat(ab.Ugyfeladat1, ab.Ugyfeladat2, true).PartnerKod;
                // Saving may assign a different partner code, so it is copied back into the form.
                if (uj_Partner != this.PartnerAdatokView.PartnerVM.PartnerKod)
                    this.PartnerAdatokView.PartnerVM.PartnerKod = uj_Partner;
                // _partner is non-null here because the command requires _isValid. A new partner
                // (Id 0) or a different one is replaced by the form's saved partner, so real ids
                // are stored.
                if (_partner.Id == 0 || this.PartnerAdatokView.GetPartner().Id != _partner.Id)
                    this._partner = this.PartnerAdatokView.GetPartner();

                // Cash is saved as the marker the constructor recognises. An account item with an
                // empty number is also saved as cash.
                String szamlaszam = "Készpénzes";
                if (this.KivalasztottSzamlaszam != null && this.KivalasztottSzamlaszam.Szamlaszam != null && !String.IsNullOrEmpty(this.KivalasztottSzamlaszam.Szamlaszam.Szamlaszam))
                    szamlaszam = this.KivalasztottSzamlaszam.Szamlaszam.Szamlaszam;

                // Stores the current choices for this mode, so the next opening preselects them. A
                // missing pickup place is saved as an empty string, which the constructor treats
                // as none.
                FeladojegyzekBeallitas feladojegyzekBeallitas = new FeladojegyzekBeallitas()
                {
                    Akcio = (int)this.KivalasztottAkcio.Akcio,
                    MegallapodasAzonosito = this.KivalasztottMegallapodas.Megallapodas.Azonosito,
                    Felvevohely = (this.KivalasztottMegallapodas.Felvevohely != null ? this.KivalasztottMegallapodas.Felvevohely.Nev : ""),
                    Szamlaszam = szamlaszam,
                    PartnerId = _partner.Id,
                    CimId = _partner.KivalasztottCim.Id
                };
                beauk.SaveFeladojegyzekBeallitas(feladojegyzekBeallitas, _feladojegyzek.IsLehivasos);
                _feladojegyzek.Save();
                // The document is saved and reset before the event, and the handler receives that
                // same instance after the reset.
                _feladojegyzek.Reset();
                OnFinish();
            }
            else
            {
                DialogParameters dp = new DialogParameters
                {
                    Content = string.Format(Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("NINCS_DIJADAT"), System.DateTime.Now.ToShortDateString())
                };
                App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert);
            }
        }

        private void ClearExecute()
        {
            InitPartenerAdatViewModel();
        }

        private void OnFinish()
        {
            // The event is raised only if someone subscribed.
            if (JegyzekNyitasFinish != null)
                JegyzekNyitasFinish(this, new FeladojegyzekNyitasFinishEventArgs(this.KivalasztottAkcio.Akcio, this._feladojegyzek));
        }

        /// <summary>
        /// A positive pId loads that partner and looks up address pcId among its addresses. A
        /// missing partner or address is replaced by an empty entity. Example: pId 5, pcId 9, and
        /// partner 5 without address 9, gives partner 5 with a blank address. With the default 0 an
        /// empty form is built and _isValid is not changed here.
        /// </summary>
        public void InitPartenerAdatViewModel(long pId = 0, long pcId=0)
        {
            if (pId > 0)
            {
                PartnerEntity partner = new PartnerAdatokManager().GetPartner_By_Id(pId);
                CimekEntity cimEnt = null;
                if (partner != null)
                {
                    cimEnt = partner.Cimek.FirstOrDefault(c => c.Id == pcId);
                }
                else
                {
                    partner = new PartnerEntity();
                }
                if (cimEnt == null)
                    cimEnt = new CimekEntity();

                PartnerAdatokView = new ucPartnerAdatokViewModel(ucPartnerAdatokViewModel.Partner.CimadatTipus.Felado, ucPartnerAdatokViewModel.Uzemmod.Altalanos, partner, cimEnt, false, false, false, false);
                _partnerAdatokView.SzukitValaszthatoSzallitasiModok(ucPartnerAdatokViewModel.Partner.SzallitasiModok.Hazhozkezbesites, ucPartnerAdatokViewModel.Partner.SzallitasiModok.Raklapos);
                
                // A partner from the form is stored at once and marks the form valid, so a
                // restored partner can be saved without edits.
                if (PartnerAdatokView.GetPartner() != null)
                {
                    SetPartner(PartnerAdatokView.GetPartner());
                    _isValid = true;
                }
            }
            else
            {
                PartnerAdatokView = new ucPartnerAdatokViewModel(ucPartnerAdatokViewModel.Partner.CimadatTipus.Felado, ucPartnerAdatokViewModel.Uzemmod.Altalanos, null, null, false, false, false, false);
            }
            // The handler is attached to each new form, so later partner edits update _isValid.
            PartnerAdatokView.PartnerChanged += PartnerAdatokView_PartnerChanged;
        }

        public System.Collections.ObjectModel.ObservableCollection<MegallapodasComboItem> ValaszthatoMegallapodasok
        {
            get
            {
                // The selector's list is read once. Each get returns a new ObservableCollection
                // copy, so changes to the returned collection do not reach the cache.
                if (_valaszthatoMegallapodasok == null)
                {
                    _valaszthatoMegallapodasok = _megallapodasSelector.ValaszthatoMegallapodasok;
                }
                return new System.Collections.ObjectModel.ObservableCollection<MegallapodasComboItem>(_valaszthatoMegallapodasok);
            }
        }

        public System.Collections.ObjectModel.ObservableCollection<SzamlaszamokComboItem> ValaszthatoSzamlaszamok
        {
            get
            {
                // Rebuilds when the list is missing or empty. An empty result, for example with no
                // agreement selected, is therefore retried on every read.
                if (_valszthatoSzamlaszamok == null || (_valszthatoSzamlaszamok != null && _valszthatoSzamlaszamok.Count <= 0))
                {
                    _valszthatoSzamlaszamok = new List<SzamlaszamokComboItem>();
                    if (this.KivalasztottMegallapodas != null)
                    {
                        if (this.KivalasztottMegallapodas.Megallapodas.Szamlaszamok != null)
                        {
                            foreach (SzamlaszamEntity szamlaszam in this.KivalasztottMegallapodas.Megallapodas.Szamlaszamok)
                            {
                                _valszthatoSzamlaszamok.Add(new SzamlaszamokComboItem() { Szamlaszam = szamlaszam });
                            }
                        }
                        // When cash on delivery is allowed, an item without an account is added
                        // last. Example: two accounts plus cash allowed give three items, with
                        // cash third.
                        if (this.KivalasztottMegallapodas.Megallapodas.IsKezpenzesUtanvetelEngedelyzve)
                        {
                            _valszthatoSzamlaszamok.Add(new SzamlaszamokComboItem());
                        }
                        // Picks the first item only when nothing is selected yet, and enables the
                        // account choice only in that case. An empty list, or a list rebuilt while
                        // a selection already exists, disables it.
                        if (_valszthatoSzamlaszamok.Count > 0 && this._kivalasztottSzamlaszam == null)
                        {
                            this.KivalasztottSzamlaszam = _valszthatoSzamlaszamok[0];
                            IsSzamlaszamEnabled = true;
                        }
                        else
                        {
                            IsSzamlaszamEnabled = false;
                        }
                    }
                    else
                    {
                        // No agreement selected: an empty collection is returned, but the cached
                        // list stays an empty list, so the next read rebuilds.
                        return new System.Collections.ObjectModel.ObservableCollection<SzamlaszamokComboItem>();
                    }
                }
                return new System.Collections.ObjectModel.ObservableCollection<SzamlaszamokComboItem>(_valszthatoSzamlaszamok);
            }
        }

        public string JegyzekNev
        {
            get { return _feladojegyzek.Nev; }
            set
            {
                _feladojegyzek.Nev = value;
                OnPropertyChanged(nameof(JegyzekNev));
            }
        }

        public DateTime FeladasDatum
        {
            get { return _feladojegyzek.Feladas; }
            set
            {
                _feladojegyzek.Feladas = value;
                OnPropertyChanged(nameof(FeladasDatum));
                // Re-runs all rules so the date error and RogzitCommand's state follow the new
                // value.
                Validator.ValidateAll();
            }
        }

        public bool IsLehivasos
        {
            get { return _feladojegyzek.IsLehivasos; }
            set
            {
                _feladojegyzek.IsLehivasos = value;
                OnPropertyChanged(nameof(IsLehivasos));
                // IsFeladoEnabled is derived from this flag, so its change is raised too.
                OnPropertyChanged(nameof(IsFeladoEnabled));
            }
        }

        public bool IsFeladoEnabled { get => !IsLehivasos; }

        public bool IsSzamlaszamEnabled
        {
            get { return _isSzamlaszamEnabled; }
            set
            {
                _isSzamlaszamEnabled = value;
                OnPropertyChanged(nameof(IsSzamlaszamEnabled));
            }
        }
    }


}
