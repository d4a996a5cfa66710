/*
 * Backs a shipment search screen. It holds the date range, the two search panels the user can
 * choose between, the result list and the selected hit, and turns user commands into events for
 * the hosting view to handle. The export and customer-disposition commands stay disabled until
 * their data exists, and their handlers only raise events, leaving the work to subscribers. Each
 * result row is a KuldemenyTalalat that wraps one Kuldemeny and reads every shown value from it on
 * demand. The same wrapper also writes itself into a DataRow for export.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows.Input;

using Cimiratkitolto.Logic;

namespace Cimiratkitolto.Gui.ViewModel.Kereses {
    internal partial class KeresesViewModel : ViewModelBase {
        /// <summary>
        /// Both panel modes are created once in the constructor. The collection is readonly, and
        /// its first entry is the default selection.
        /// </summary>
        private readonly ObservableCollection<KeresesPanelViewModelBase> _keresesiModok;

        private KeresesPanelViewModelBase _currentSearchViewModel;
        private ICommand _exportCommand;
        private DateTime _fromDate;
        private ICommand _keresesCommand;
        private KuldemenyTalalat _kivalasztott;
        private ObservableCollection<KuldemenyTalalat> _talalatok;
        private DateTime _toDate;
        private ICommand _ugyfRendCommand;
        private ICommand _visszaCommand;

        public KeresesViewModel()
            : base(designMode: false) {
            // The default range covers the last 14 days. It runs from midnight 14 days ago to
            // 0.999 of a day past today's midnight, which is 23:58:33.6 today, so almost all of
            // today falls inside.
            _fromDate = DateTime.Now.Date.AddDays(-14);
            _toDate = DateTime.Now.Date.AddDays(0.999);
            _keresesiModok = new ObservableCollection<KeresesPanelViewModelBase> {new KeresesPanelEgyszeruViewModel(), new KeresesPanelOsszetettViewModel()};
            _currentSearchViewModel = _keresesiModok[0];
        }

        public ICommand VisszaCommand {
            // Each command is created on first access and then cached, so every binding gets the
            // same instance.
            get { return _visszaCommand ?? (_visszaCommand = new RelayCommand(OnVisszalepes)); }
        }

        public ICommand KeresesCommand {
            get { return _keresesCommand ?? (_keresesCommand = new RelayCommand(Kereses)); }
        }

        public ICommand ExportCommand {
            // Export is enabled only when a result list exists and has at least one item. With
            // null or empty results the command cannot execute.
            get { return _exportCommand ?? (_exportCommand = new RelayCommand(Export, () => TalalatiLista != null && TalalatiLista.Count > 0)); }
        }

        public ICommand UgyfelRendelkezesCommand {
            // Needs a selected hit whose Feladojegyzek is closed. Ugyfelrendelkezes depends on
            // this guard, because it dereferences the selection without a null check.
            get { return _ugyfRendCommand ?? (_ugyfRendCommand = new RelayCommand(Ugyfelrendelkezes, () => KivalasztottKuldemeny != null && KivalasztottKuldemeny.IsLezartJegyzek)); }
        }

        public KeresesPanelViewModelBase CurrentSearchViewModel {
            get => _currentSearchViewModel;
            set {
                // Null and the panel already shown are both ignored. This way the view never
                // switches to no panel, and no needless change notification is raised.
                if (_currentSearchViewModel != value && value != null) {
                    _currentSearchViewModel = value;
                    OnPropertyChanged(nameof(CurrentSearchViewModel));
                }
            }
        }

        public ObservableCollection<KeresesPanelViewModelBase> KeresesiModok => _keresesiModok;


        public ObservableCollection<KuldemenyTalalat> TalalatiLista {
            get => _talalatok;
            set {
                if (_talalatok != value) {
                    _talalatok = value;
                    OnPropertyChanged("TalalatiLista");
                }
            }
        }


        public DateTime FromDate {
            get => _fromDate;
            set {
                // Unlike the other setters, FromDate and ToDate raise a notification on every
                // assignment, even when the value is unchanged.
                _fromDate = value;
                OnPropertyChanged("FromDate");
            }
        }


        public DateTime ToDate {
            get => _toDate;
            set {
                _toDate = value;
                OnPropertyChanged("ToDate");
            }
        }


        public KuldemenyTalalat KivalasztottKuldemeny {
            get => _kivalasztott;
            set {
                if (_kivalasztott != value) {
                    _kivalasztott = value;
                    OnPropertyChanged(nameof(KivalasztottKuldemeny));
                }
            }
        }


        public event EventHandler Visszalepes;

        protected void OnVisszalepes() {
            Visszalepes?.Invoke(this, EventArgs.Empty);
        }

        private void Export() {
            // The event args hold the TalalatiLista reference itself, so subscribers see the live
            // collection.
            var args = new TalalatiListaEventArgs(TalalatiLista);
            OnExportRequested(args);
        }

        public event EventHandler<TalalatiListaEventArgs> ExportRequested;

        protected virtual void OnExportRequested(TalalatiListaEventArgs e) {
            ExportRequested?.Invoke(this, e);
        }

        private void Ugyfelrendelkezes() {
            // Only reached after the command's canExecute check has passed, so
            // KivalasztottKuldemeny is non-null here.
            OnUgyfelRendelkezesRequested(KivalasztottKuldemeny.Kuldemeny);
        }

        public event EventHandler<UgyfelRendelkezesEventArgs> UgyfelRendelkezesRequested;

        protected virtual void OnUgyfelRendelkezesRequested(Kuldemeny k) {
            UgyfelRendelkezesRequested?.Invoke(this, new UgyfelRendelkezesEventArgs(k));
        }

        public class TalalatiListaEventArgs : EventArgs {
            public TalalatiListaEventArgs(IList<KuldemenyTalalat> kuldemenyek) {
                Kuldemenyek = kuldemenyek;
            }

            public IList<KuldemenyTalalat> Kuldemenyek { get; private set; }
        }

        public class UgyfelRendelkezesEventArgs : EventArgs {
            public UgyfelRendelkezesEventArgs(Kuldemeny kuldemeny) {
                KivalasztottKuldemeny = kuldemeny;
            }

            public Kuldemeny KivalasztottKuldemeny { get; private set; }
        }
    }

    /// <summary>
    /// Read-only row adapter over one Kuldemeny. The constructor accepts null, but every getter
    /// reads through the wrapped shipment, so with null each one throws NullReferenceException.
    /// </summary>
    internal class KuldemenyTalalat {
        private readonly Kuldemeny _kuldemeny;

        public KuldemenyTalalat(Kuldemeny kuld) {
            _kuldemeny = kuld;
        }

        public Kuldemeny Kuldemeny {
            get { return _kuldemeny; }
        }

        public bool IsLezartJegyzek {
            // This getter, along with FeladasDatuma and FeladojegyzekNev, goes through
            // Feladojegyzek, so a shipment without one throws in all three.
            get { return _kuldemeny.Feladojegyzek.IsLezart; }
        }

        #region Sorok

        public DateTime FeladasDatuma {
            get { return _kuldemeny.Feladojegyzek.Feladas; }
        }

        public string FeladojegyzekNev {
            get { return _kuldemeny.Feladojegyzek.Nev; }
        }

        public string PartnerKod {
            get { return _kuldemeny.Partnerkod; }
        }

        public string Nev {
            get { return _kuldemeny.CimzettNev; }
        }

        public string Iranyitoszam {
            get { return _kuldemeny.CimzettIranyitoszam; }
        }

        public string Telepules {
            get { return _kuldemeny.CimzettTelepules; }
        }

        public string CimKoztNev {
            get { return _kuldemeny.CimzettKozteruletNev; }
        }

        public string CimKoztJelleg {
            get { return _kuldemeny.CimzettKozteruletJelleg; }
        }

        public string CimKoztHazszam {
            get { return _kuldemeny.CimzettKozteruletHazszam; }
        }

        public string CimMegjegyzes {
            get { return _kuldemeny.CimzettCimadatMegjegyzes; }
        }

        public string CimMegnevezes {
            get { return _kuldemeny.CimadatMegnevezes; }
        }

        public decimal Tomeg {
            get { return _kuldemeny.Tomeg; }
        }

        public decimal Alapdij {
            get { return _kuldemeny.AlapDij; }
        }

        public decimal ErtekNyilvanitas {
            get { return _kuldemeny.Ertek; }
        }

        public decimal Arufizetes {
            // When the flag is set, the fee is added to the cash-on-delivery amount. For example,
            // Utanvetel 5000 and FizDij 800 give 5800. When the flag is not set, the result is
            // just 5000.
            get { return _kuldemeny.IsFizDijalNoveltUv ? _kuldemeny.Utanvetel + _kuldemeny.FizDij : _kuldemeny.Utanvetel; }
        }

        public string TobbletSzolg {
            get { return _kuldemeny.Kulonszolgstring; }
        }

        public decimal Dij {
            get { return _kuldemeny.FizDij; }
        }

        public string Ragszam {
            get { return _kuldemeny.Azonosito; }
        }

        public string RagszamRovid {
            // Takes the first 13 characters of Azonosito. An identifier shorter than 13 characters
            // throws ArgumentOutOfRangeException, and a null one throws NullReferenceException.
            get { return _kuldemeny.Azonosito.Substring(0, 13); }
        }

        public string Ugyfeladat1 {
            get { return _kuldemeny.UgyfelAdat1; }
        }

        public string Ugyfeladat2 {
            get { return _kuldemeny.UgyfelAdat2; }
        }

        public string Email {
            get { return _kuldemeny.CimzettEmail; }
        }

        public string Telefonszam {
            get { return _kuldemeny.Telefonszam; }
        }

        public string KezbHely { get { return _kuldemeny.KezbHely; } }
        public int MeretX { get { return _kuldemeny.MeretX; } }
        public int MeretY { get { return _kuldemeny.MeretY; } }
        public int MeretZ { get { return _kuldemeny.MeretZ; } }
        public decimal FizDijjalNoveltUv { get { return _kuldemeny.FizDijjalNoveltUv; } }
        public string FixnapText { get { return _kuldemeny.FixnapText; } }
        public string Hulladek { get { return _kuldemeny.Hulladek; } }
        #endregion Sorok

        /// <summary>
        /// Fills one export row, with iInd becoming the sorszam column. Every column named below
        /// must exist in the row's table, because the DataRow indexer throws ArgumentException for
        /// an unknown name. dr is only written through and never reassigned.
        /// </summary>
        public void FillExportDataRow(ref System.Data.DataRow dr, int iInd) {
            dr["sorszam"] = iInd;
            dr["nev"] = Nev;
            dr["iranyitoszam"] = Iranyitoszam;
            dr["telepules"] = Telepules;
            dr["tomeg"] = Tomeg;
            dr["alapdij"] = Alapdij;
            dr["erteknyilvanitas"] = ErtekNyilvanitas;
            dr["arufizetes"] = Arufizetes;
            dr["szolgaltatasok"] = TobbletSzolg;
            dr["dij"] = Dij;
            dr["ragszam"] = Ragszam;
            dr["ugyfeladat1"] = Ugyfeladat1;
            dr["ugyfeladat2"] = Ugyfeladat2;
            dr["email"] = Email;
            dr["telefon"] = Telefonszam;
            dr["partnerkod"] = PartnerKod;
            dr["jegyzeknev"] = FeladojegyzekNev;
            dr["cimzett_kozterulet_nev"] = CimKoztNev;
            dr["cimzett_kozterulet_jelleg"] = CimKoztJelleg;
            dr["cimzett_kozterulet_hsz"] = CimKoztHazszam;
            dr["megjegyzes"] = CimMegjegyzes;
            // Column names do not map one to one onto property names. kezbesito_mod takes
            // KezbHely, while kezbesito_hely takes CimMegnevezes.
            dr["kezbesito_mod"] = KezbHely;
            dr["kezbesito_hely"] = CimMegnevezes;
            dr["meretX"] = MeretX;
            dr["meretY"] = MeretY;
            dr["meretZ"] = MeretZ;
            // The custom format gives a four-digit year, month and day separated by dots, plus a
            // trailing dot. Dots are literal in custom formats, so the text does not depend on the
            // current culture.
            dr["feladas_datuma"] = FeladasDatuma.ToString("yyyy.MM.dd.");
            // The two copy-related columns are always written as empty strings.
            dr["masolatok_szama"] = "";
            dr["inverz_masolat"] = "";
            dr["fix_kezbesitesi_nap"] = FixnapText;
            dr["hulladek"] = Hulladek;
        }
    }
}
