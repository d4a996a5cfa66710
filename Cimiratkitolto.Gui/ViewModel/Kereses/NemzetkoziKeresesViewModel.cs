/*
 * Sets up the international search screen: it holds the date range, the selectable search panels,
 * the result list and the selected result, and exposes them for data binding. The back, export and
 * customer-instruction actions become commands that raise events (Visszalepes, ExportRequested,
 * UgyfelRendelkezesRequested), so the view or its owner does the actual work. KeresesCommand wraps
 * the Kereses method, and TalalatiLista and KivalasztottKuldemeny drive whether export and the
 * customer-instruction action are enabled.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows.Input;
using Cimiratkitolto.Logic;

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    /// <summary>
    /// Nemzetközi Keresés képernyő
    /// </summary>
    internal partial class NemzetkoziKeresesViewModel : ViewModelBase
    {
        // consts
        // readonly privates
        private readonly ObservableCollection<NemzetkoziKeresesPanelViewModelBase> _keresesiModok;
        // privates
        private NemzetkoziKeresesPanelViewModelBase _currentSearchViewModel;
        /// <summary>
        /// The four ICommand fields stay null until their property getter is first read, and then
        /// cache one RelayCommand for every later read.
        /// </summary>
        private ICommand _exportCommand;
        private DateTime _fromDate;
        private ICommand _keresesCommand;
        private NemzetkoziKuldemenyTalalat _kivalasztott;
        /// <summary>
        /// Stays null until TalalatiLista is first set; ExportCommand treats null the same as an
        /// empty list.
        /// </summary>
        private ObservableCollection<NemzetkoziKuldemenyTalalat> _talalatok;
        private DateTime _toDate;
        private ICommand _ugyfRendCommand;
        private ICommand _visszaCommand;

        /// <summary>
        /// Passes false to ViewModelBase and builds the fixed list of two search panels.
        /// </summary>
        public NemzetkoziKeresesViewModel()
            : base(false)
        {
            // Start of the default range: midnight 14 days before today, e.g. 00:00 on the 1st
            // when today is the 15th.
            _fromDate = DateTime.Now.Date.AddDays(-14);
            // Adding 0.999 of a day to today's midnight gives 23:58:33.6, so the default range
            // covers almost all of today.
            _toDate = DateTime.Now.Date.AddDays(0.999);
            _keresesiModok = new ObservableCollection<NemzetkoziKeresesPanelViewModelBase>
            {
				// ha több keresési panel kell, a listához add hozzá ezt
                new NemzetkoziKeresesPanelEgyszeruViewModel(),
                new NemzetkoziKeresesPanelOsszetettViewModel()
            };

            // The first panel in KeresesiModok, the simple one, is shown first.
            _currentSearchViewModel = _keresesiModok[0];
        }

        /// <summary>
        /// Visszalépés parancs
        /// </summary>
        public ICommand VisszaCommand
        {
            get
            {
                // Built once on first read; later reads return the cached command.
                return _visszaCommand != null ? _visszaCommand : _visszaCommand = new RelayCommand(OnVisszalepes);
            }
        }

        /// <summary>
        /// Keresés parancs
        /// </summary>
        public ICommand KeresesCommand
        {
            get
            {
                return _keresesCommand != null ? _keresesCommand : _keresesCommand = new RelayCommand(Kereses);
            }
        }

        /// <summary>
        /// Exportálás parancs
        /// </summary>
        public ICommand ExportCommand
        {
            get
            {
                // Enabled only when there is at least one result, so export is never requested for
                // a null or empty list.
                return _exportCommand != null ? _exportCommand
                    : _exportCommand = new RelayCommand(Export, () => TalalatiLista != null && TalalatiLista.Count > 0);
            }
        }

        public ICommand UgyfelRendelkezesCommand
        {
            get
            {
                // Enabled only when a result is selected and its dispatch list is closed
                // (IsLezartJegyzek).
                return _ugyfRendCommand != null ? _ugyfRendCommand
                    : _ugyfRendCommand = new RelayCommand(Ugyfelrendelkezes, () => KivalasztottKuldemeny != null && KivalasztottKuldemeny.IsLezartJegyzek);
            }
        }

        /// <summary>
        /// Az aktuális kereső panel a GUI-ban
        /// </summary>
        /// <remarks>Set, get</remarks>
        public NemzetkoziKeresesPanelViewModelBase CurrentSearchViewModel
        {
            get
            {
                return _currentSearchViewModel;
            }
            set
            {
                // A null value or the panel already shown is ignored, so no change notification is
                // raised for them.
                if (ReferenceEquals(_currentSearchViewModel, value)
                    || value == null)
                {
                    return;
                }
                _currentSearchViewModel = value;
                OnPropertyChanged("CurrentSearchViewModel");
            }
        }

        /// <summary>
        /// a választható keresési panelek
        /// </summary>
        /// <remarks>Get</remarks>
        public ObservableCollection<NemzetkoziKeresesPanelViewModelBase> KeresesiModok
        {
            get
            {
                return _keresesiModok;
            }
        }

        /// <summary>
        /// The results of the last search, which are passed on for export.
        /// </summary>
        public ObservableCollection<NemzetkoziKuldemenyTalalat> TalalatiLista
        {
            get { return _talalatok; }
            set
            {
                // Setting the same instance again raises no notification; changes inside the
                // collection are reported by ObservableCollection itself.
                if (ReferenceEquals(_talalatok, value))
                    return;
                _talalatok = value;
                OnPropertyChanged("TalalatiLista");
            }
        }

        public DateTime FromDate
        {
            get { return _fromDate; }
            // Every set raises a notification, even for an equal value, and neither setter
            // compares FromDate with ToDate.
            set
            {
                _fromDate = value;
                OnPropertyChanged("FromDate");
            }
        }

        public DateTime ToDate
        {
            get
            {
                return _toDate;
            }

            set
            {
                _toDate = value;
                OnPropertyChanged("ToDate");
            }
        }

        /// <summary>
        /// a kiválasztott küldemény
        /// </summary>
        public NemzetkoziKuldemenyTalalat KivalasztottKuldemeny
        {
            get
            {
                return _kivalasztott;
            }
            set
            {
                if (ReferenceEquals(_kivalasztott, value))
                    return;
                _kivalasztott = value;
                OnPropertyChanged("KivalasztottKuldemeny");
            }
        }

        public event EventHandler Visszalepes;

        /// <summary>
        /// Raises Visszalepes with no data; nothing happens if no handler is attached.
        /// </summary>
        protected void OnVisszalepes()
        {
            if (Visszalepes != null)
                Visszalepes(this, EventArgs.Empty);
        }

        /// <summary>
        /// exportálás belülről (gui-ból)
        /// </summary>
        private void Export()
        {
            // Hands the live TalalatiLista collection itself to the handlers, not a snapshot of
            // it.
            var e = new TalalatiListaEventArgs(TalalatiLista);
            OnExportRequested(e);
        }

        public event EventHandler<TalalatiListaEventArgs> ExportRequested;

        protected virtual void OnExportRequested(TalalatiListaEventArgs e)
        {
            if (ExportRequested != null)
                ExportRequested(this, e);
        }

        private void Ugyfelrendelkezes()
        {
            // Reads KivalasztottKuldemeny without a null check, so it depends on the CanExecute
            // condition of UgyfelRendelkezesCommand.
            OnUgyfelRendelkezesRequested(KivalasztottKuldemeny.Kuldemeny);
        }

        public event EventHandler<UgyfelRendelkezesEventArgs> UgyfelRendelkezesRequested;

        protected virtual void OnUgyfelRendelkezesRequested(NemzetkoziKuldemeny k)
        {
            if (UgyfelRendelkezesRequested != null)
                UgyfelRendelkezesRequested(this, new UgyfelRendelkezesEventArgs(k));
        }

        /// <summary>
        /// Carries the result list to ExportRequested handlers; the list can only be set through
        /// the constructor.
        /// </summary>
        public class TalalatiListaEventArgs : EventArgs
        {
            public TalalatiListaEventArgs(IList<NemzetkoziKuldemenyTalalat> kuldemenyek)
            {
                Kuldemenyek = kuldemenyek;
            }

            public IList<NemzetkoziKuldemenyTalalat> Kuldemenyek { get; private set; }
        }

        /// <summary>
        /// Carries the underlying NemzetkoziKuldemeny of the selected result to
        /// UgyfelRendelkezesRequested handlers.
        /// </summary>
        public class UgyfelRendelkezesEventArgs : EventArgs
        {
            public UgyfelRendelkezesEventArgs(NemzetkoziKuldemeny kuldemeny)
            {
                KivalasztottKuldemeny = kuldemeny;
            }

            public NemzetkoziKuldemeny KivalasztottKuldemeny { get; private set; }
        }
    }
}//ns
