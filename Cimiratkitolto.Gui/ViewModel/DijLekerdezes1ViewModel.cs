/*
 * Backs the fee-query screen. Each change of SelectedDate reloads the agreements active on that
 * date from the local-database repository. Each one is wrapped as a Megallapodas that carries the
 * date and the repository, and the only entry is selected automatically when there is exactly one.
 * A validation rule requires a selected agreement, and IsValid mirrors the rule. SaveCommand opens
 * the fee-table window when the selected agreement has fee data, or shows an alert naming the
 * date. BackCommand and a true dialog answer raise BackSelected.
 */
using log4net;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Gui.Services.DialogService;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using MvvmValidation;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel
{
    internal class Dijlekerdezes1ViewModel : ViewModelBase
    {
        private RelayCommand _backCommand;
        private RelayCommand _saveCommand;
        private readonly IFeladojegyzekRepository _repo;
        private bool _isValid;
        /// <summary>
        /// This unit of work supplies the repository that both the agreement list and every wrapped
        /// Megallapodas use.
        /// </summary>
        private UnitOfWorkLocalDb _uow;

        public Dijlekerdezes1ViewModel()
            : base(false)
        {
            _uow = new UnitOfWorkLocalDb();
            _repo = _uow.JegyzekRepo;
            // Setting the date fills the agreement list for today, so _repo must already be
            // assigned here.
            SelectedDate = DateTime.Today;
            Validator.AddRule(() => this.SelectedMegallapodas, () =>
            {
                RuleResult ruleResult = new RuleResult();
                if (this.SelectedMegallapodas == null) { ruleResult.AddError(Lokalizacio.Instance.GetUIString("VALASSZON_MEGALLAPODAST")); }
                return ruleResult;
            });
            // The date setter's Validate ran before the rule was added, so this call makes IsValid
            // reflect the rule from the start.
            Validate();
        }

        public RelayCommand BackCommand
        {
            get { return _backCommand ?? (_backCommand = new RelayCommand(() => BackExecute())); }
        }

        public RelayCommand SaveCommand
        {
            get { return _saveCommand ?? (_saveCommand = new RelayCommand(() => SaveExecute())); }
        }

        private void BackExecute()
        {
            OnBackSelected();
        }

        private void SaveExecute()
        {
            try
            {
                // When nothing is selected, the null access goes to the catch below and the
                // generic alert is shown.
                if (SelectedMegallapodas.VanDijAdat)
                {
                    DijtablazatWindowViewModel dtwvm = new DijtablazatWindowViewModel(SelectedMegallapodas);
                    Services.DialogService.DialogService.Current.DisplayDijtablazatWindow(dtwvm);
                }
                else
                {
                    DialogParameters dp = new DialogParameters();
                    // The localized text takes the chosen date, in short date format, as its {0}
                    // placeholder.
                    dp.Content = String.Format(Lokalizacio.Instance.GetUIString("NINCS_DIJADAT"), selectedDate.ToShortDateString());
                    App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, null);
                }
            }
            catch
            {
                // Any exception from either branch, including one from opening the window, ends up
                // showing this alert.
                DialogParameters dp = new DialogParameters();
                dp.Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_NEM_MENTVE");
                App.Current.SharedDialogService.ShowWindow(dp, DialogWindowType.Alert, null);
            }
        }

        public event EventHandler BackSelected;

        protected void OnBackSelected()
        {
            if (BackSelected != null) BackSelected(this, EventArgs.Empty);
        }

        public event EventHandler SaveSelected;

        protected void OnSaveSelected()
        {
            if (SaveSelected != null) SaveSelected(this, EventArgs.Empty);
        }

        public bool IsValid
        {
            get { return _isValid; }
            set
            {
                // Change notification is raised only when the value really changes.
                if (_isValid == value)
                    return;

                _isValid = value;
                OnPropertyChanged("IsValid");
            }
        }

        private DateTime selectedDate;

        public DateTime SelectedDate
        {
            get { return selectedDate; }
            set
            {
                // There is no equality check, so assigning the same date again still reloads the
                // list and revalidates.
                selectedDate = value;
                OnPropertyChanged("SelectedDate");
                UpdateMegallapodasLista();
                Validate();
            }
        }

        private List<Megallapodas> megallapodasokLista;

        public List<Megallapodas> MegallapodasokLista
        {
            get { return megallapodasokLista; }
            set
            {
                // A different list clears the selection and revalidates, so a stale agreement
                // never stays selected.
                if (megallapodasokLista != value)
                {
                    megallapodasokLista = value;
                    OnPropertyChanged("MegallapodasokLista");
                    SelectedMegallapodas = null;
                    Validate();
                }
                // This runs even when the same list is assigned again. Example: a date with
                // exactly one active agreement selects it, and SelectedMegallapodas revalidates,
                // so IsValid becomes true.
                if (megallapodasokLista != null && megallapodasokLista.Count == 1)
                    SelectedMegallapodas = megallapodasokLista[0];
            }
        }

        private Megallapodas selectedMegallapodas;

        public Megallapodas SelectedMegallapodas
        {
            get { return selectedMegallapodas; }
            set
            {
                if (selectedMegallapodas != value)
                {
                    selectedMegallapodas = value;
                    OnPropertyChanged("SelectedMegallapodas");
                    Validate();
                }
            }
        }

        private ObservableCollection<RagszamTartomany> ragszamTartomanyok;

        public ObservableCollection<RagszamTartomany> RagszamTartomanyok
        {
            get
            {
                // The history is loaded only once, on first read, through a separate unit of work
                // that is disposed straight away; later reads return the cached collection.
                if (ragszamTartomanyok == null)
                    using (UnitOfWorkLocalDb uow = new UnitOfWorkLocalDb())
                    {
                        IEnumerable<RagszamTartomany> rel = uow.Ragszamok.GetRagszamHistory(1);
                        ragszamTartomanyok = new ObservableCollection<RagszamTartomany>(rel);
                    }
                return ragszamTartomanyok;
            }
        }

        private void UpdateMegallapodasLista()
        {
            // Each wrapper gets the current date and the shared repository, so it can look up its
            // own fee data.
            List<Megallapodas> lista = _repo.ListAktivMegallapodasok(SelectedDate)
                .Select(m => new Megallapodas(m, selectedDate) { Repo = _repo }).ToList();
            MegallapodasokLista = lista;
        }

        public void ProcessTheAnswer(WindowClosedEventArgs result)
        {
            // DialogResult is nullable; only an explicit true raises BackSelected, while false or
            // null are ignored.
            if (result.DialogResult == true)
            {
                OnBackSelected();
            }
        }

        private void Validate()
        {
            IsValid = Validator.ValidateAll().IsValid;
        }
    }
}
