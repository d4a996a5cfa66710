/*
 * Lets the user pick a date, lists the international agreements active on that date, and requires
 * an agreement to be chosen before its fee table can be shown. Setting SelectedDate reloads
 * MegallapodasokLista from the repository. Replacing the list clears the selection, auto-selects a
 * lone entry, and revalidates. IsValid mirrors the single validation rule, which fails while no
 * agreement is selected. SaveCommand opens the fee table window when the agreement has fee data
 * and shows an alert otherwise. BackCommand raises BackSelected.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Gui.Services.DialogService;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using MvvmValidation;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.ViewModel
{
    class NemzetkoziDijlekerdezesViewModel : ViewModelBase
    {
        #region Fields
        RelayCommand _backCommand;
        RelayCommand _saveCommand;
        readonly INemzetkoziFeladojegyzekRepository _repo;
        bool _isValid;
        UnitOfWorkLocalDb _uow;
        #endregion

        public NemzetkoziDijlekerdezesViewModel()
            :  base(false)
        {
            // The unit of work lives as long as the view model, because its repository is reused
            // by every reload that SelectedDate triggers.
            _uow = new UnitOfWorkLocalDb();
            _repo = _uow.NemzetkoziJegyzekRepo;
            // Assigning through the property runs UpdateMegallapodasLista, so the list already
            // holds today's agreements. The rule below is registered afterwards, so the explicit
            // Validate call is the first to evaluate it.
            SelectedDate = DateTime.Today;
            Validator.AddRule(() => this.SelectedMegallapodas, () =>
            {
                var result = new RuleResult();
                if (SelectedMegallapodas == null)
                    result.AddError(Lokalizacio.Instance.GetUIString("VALASSZON_MEGALLAPODAST"));
                return result;
            });
            Validate();
        }
        /// <summary>
        /// Returns the command that, when invoked, attempts
        /// to cancel everything.
        /// </summary>
        public RelayCommand BackCommand
        {
            get
            {
                if (_backCommand == null)
                {
                    _backCommand = new RelayCommand(BackExecute);
                }

                return _backCommand;
            }
        }
        /// <summary>
        /// Returns the command that, when invoked, attempts
        /// to display the fee table of the selected agreement.
        /// </summary>
        public RelayCommand SaveCommand
        {
            get
            {
                if (_saveCommand == null)
                {
                    _saveCommand = new RelayCommand(SaveExecute);
                }

                return _saveCommand;
            }
        }
        void BackExecute()
        {
            OnBackSelected();
        }
        DateTime selectedDate;
        void SaveExecute()
        {
            try
            {
                // VanDijAdat picks the branch: the fee table window or an alert. An exception from
                // either branch, including building the window view model, ends in the generic
                // alert in the catch block.
                if (SelectedMegallapodas.VanDijAdat)
                {
                    var dtwvm = new ViewModel.Nemzetkozi.NemzetkoziDijtablazatWindowViewModel(SelectedMegallapodas);
                    Services.DialogService.DialogService.Current.DisplayNemzetkoziDijtablazatWindow(dtwvm);
                }
                else
                {
                    // The NINCS_DIJADAT text is formatted with the selected date as a short date
                    // string.
                    var p = new DialogParameters
                    {
                        Content = string.Format(Lokalizacio.Instance.GetUIString("NINCS_DIJADAT"),selectedDate.ToShortDateString()),
                    };
                    App.Current.SharedDialogService.ShowWindow(p, DialogWindowType.Alert, null);
                }
            }
            catch (Exception)
            {
                var p = new DialogParameters
                {
                    Content = Lokalizacio.Instance.GetUIString("ALAPBEALL_NEM_MENTVE"),
                };
                App.Current.SharedDialogService.ShowWindow(p, DialogWindowType.Alert, null);
            }
        }

        public event EventHandler BackSelected;

        protected void OnBackSelected()
        {
            BackSelected?.Invoke(this, EventArgs.Empty);
        }

        public event EventHandler SaveSelected;
        protected void OnSaveSelected()
        {
            SaveSelected?.Invoke(this, EventArgs.Empty);
        } 


        public bool IsValid
        {
            get => _isValid;
            set
            {
                // The equality check stops redundant change notifications when validation gives
                // the same result again.
                if (_isValid == value)
                    return;
                _isValid = value;
                OnPropertyChanged("IsValid");
            }
        }

        public DateTime SelectedDate
        {
            get => selectedDate;
            // There is no equality check here, so even reassigning the same date reloads the
            // agreements from the repository and revalidates.
            set
            {
                selectedDate = value;
                OnPropertyChanged("SelectedDate");
                UpdateMegallapodasLista();
                Validate();
            }
        }

        List<NemzetkoziMegallapodas> megallapodasokLista;
        public List<NemzetkoziMegallapodas> MegallapodasokLista
        {
            get => megallapodasokLista;
            set
            {
                // A new list reference clears the selection. The count check runs even when the
                // reference is unchanged. Example: a date with exactly one active agreement gives
                // a one-element list, the selection is cleared, then set to that element, and the
                // rule passes.
                if (megallapodasokLista != value)
                {
                    megallapodasokLista = value;
                    OnPropertyChanged("MegallapodasokLista");
                    SelectedMegallapodas = null;
                    Validate();
                }
                if (megallapodasokLista != null && megallapodasokLista.Count == 1)
                    SelectedMegallapodas = megallapodasokLista[0];
            }
        }

        NemzetkoziMegallapodas selectedMegallapodas;
        ObservableCollection<RagszamTartomany> ragszamTartomanyok;
        public NemzetkoziMegallapodas SelectedMegallapodas
        {
            get => selectedMegallapodas;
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

        public ObservableCollection<RagszamTartomany> RagszamTartomanyok
        {
            get
            {                
                // The list is loaded lazily, once, from a short-lived unit of work that is
                // disposed after the read. Later reads return the same collection.
                if (ragszamTartomanyok == null)
                {
                    using (var uow = new UnitOfWorkLocalDb())
                    {
                        var dbLista = uow.Ragszamok.GetRagszamHistory((int)RagszamTartomany.TipusaEnum.NemzetkoziKuldemeny);
                        ragszamTartomanyok = new ObservableCollection<RagszamTartomany>(dbLista);
                    }
                }
                return ragszamTartomanyok;
            }
        }
        void UpdateMegallapodasLista()
        {
            // Each active agreement is wrapped with the selected date and given the shared
            // repository.
            var list = _repo.ListAktivMegallapodasok(SelectedDate)
                .Select(m => new NemzetkoziMegallapodas(m, SelectedDate) { Repo = _repo })
                .ToList();
            MegallapodasokLista = list;
        }
        public void ProcessTheAnswer(WindowClosedEventArgs result)
        {
            var ok = result.DialogResult;
            // DialogResult is a nullable bool, so only an explicit true navigates back. False or
            // null does nothing.
            if (ok == true)
            {
                OnBackSelected();
            }
        }
        void Validate()
        {
            IsValid = Validator.ValidateAll().IsValid;
        }
    }
}
