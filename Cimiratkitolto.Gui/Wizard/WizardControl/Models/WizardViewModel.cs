/*
 * Drives a step-by-step wizard over one business object created in its constructor. Every move
 * between steps goes through the private CurrentStep setter. That setter clears the old step's
 * flag, marks the new step visited and current, calls its BeforeShow, and then raises change
 * notices for every property derived from the current step. The commands are created on first
 * read. Each asks the current step whether it may run, so until ProvideSteps has set a step, only
 * Cancel can execute. A step's FinishRequested event leads into the same Finish path as the Finish
 * button.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Cimiratkitolto.Gui.ViewModel;

namespace Cimiratkitolto.Gui.Wizard.WizardControl.Models
{
    /// <summary>
    /// Runs a wizard over one business object: the steps come in order through ProvideSteps; Next,
    /// Previous, Finish, Cancel and the step's own Function1 move between them. Finish and Cancel
    /// end the business object and raise FinishEvent / CancelEvent with the wizard as sender.
    /// </summary>
    public class WizardViewModel<T> : ViewModelBase
        where T : IWizardBusinessObject, new()
    {
        /// <summary>
        /// Created once with new T() and never replaced. The steps and every caller share this
        /// instance.
        /// </summary>
        private readonly T _businessObject;
        /// <summary>
        /// Null until ProvideSteps is called.
        /// </summary>
        private ReadOnlyCollection<CompleteStep<T>> _steps;
        private CompleteStep<T> _currentStep;
        private RelayCommand _nextCommand;
        private RelayCommand _previousCommand;
        private RelayCommand _finishCommand;
        private RelayCommand _cancelCommand;
        private RelayCommand _function1Command;

        public WizardViewModel()
            : base(false)
        {
            _businessObject = new T();
        }

        public event FinishEventHandler FinishEvent;

        public event CancelEventHandler CancelEvent;

        public T BusinessObject
        {
            get { return _businessObject; }
        }

        public ReadOnlyCollection<CompleteStep<T>> Steps
        {
            get { return _steps; }
        }

        public CompleteStep<T> CurrentStep
        {
            get { return _currentStep; }
            // Setting the step that is already current returns early, so BeforeShow does not run
            // again.
            private set
            {
                if (_currentStep == value)
                {
                    return;
                }
                // The old step's flag is cleared before the new one is set, so moving through this
                // setter leaves just the new step marked current.
                if (_currentStep != null)
                {
                    _currentStep.ViewModel.IsCurrentStep = false;
                }
                _currentStep = value;
                if (_currentStep != null)
                {
                    _currentStep.Visited = true;
                    _currentStep.ViewModel.IsCurrentStep = true;
                    // BeforeShow runs after Visited and IsCurrentStep are set and before the
                    // notices below. Anything it changes is therefore read fresh by bindings to
                    // the button properties.
                    _currentStep.ViewModel.BeforeShow();
                }
                // The derived properties have no setters and are refreshed only by these names. A
                // new property that depends on the current step must be added here too.
                OnPropertyChanged("CurrentStep");
                OnPropertyChanged("CurrentHeader");
                OnPropertyChanged("IsOnLastStep");
                OnPropertyChanged("IsFinishButtonVisible");
                OnPropertyChanged("FinishButtonText");
                OnPropertyChanged("IsFunction1ButtonVisible");
                OnPropertyChanged("Function1ButtonText");
            }
        }

        /// <summary>
        /// The title of the step shown.
        /// </summary>
        public string CurrentHeader
        {
            get { return _currentStep == null ? null : _currentStep.ViewModel.DisplayName; }
        }

        public bool IsOnLastStep
        {
            get { return _steps != null && _currentStep == _steps.Last(); }
        }

        public bool IsFinishButtonVisible
        {
            // A step returning true or false decides the Finish button's visibility; null falls
            // back to IsOnLastStep. For example, with two steps and null from both, the button is
            // hidden on the first step and shown on the second.
            get { return _currentStep != null && (_currentStep.ViewModel.IsFinishButtonVisible() ?? IsOnLastStep); }
        }

        public string FinishButtonText
        {
            get { return _currentStep == null ? null : _currentStep.ViewModel.GetFinishButtonText(); }
        }

        public bool IsFunction1ButtonVisible
        {
            // Null from the step counts as hidden. The base step returns false.
            get { return _currentStep != null && (_currentStep.ViewModel.IsFunction1ButtonVisible() ?? false); }
        }

        public string Function1ButtonText
        {
            get { return _currentStep == null ? null : _currentStep.ViewModel.GetFunction1ButtonText(); }
        }

        public RelayCommand NextCommand
        {
            // Next is disabled on the last step and whenever the current step's IsValid returns
            // false.
            get { return _nextCommand ?? (_nextCommand = new RelayCommand(MoveNext, () => _currentStep != null && !IsOnLastStep && _currentStep.ViewModel.IsValid())); }
        }

        public RelayCommand PreviousCommand
        {
            // Previous is disabled on the first step (index 0) and whenever the step's CanUsePrev
            // returns false.
            get { return _previousCommand ?? (_previousCommand = new RelayCommand(MovePrevious, () => _currentStep != null && _steps.IndexOf(_currentStep) > 0 && _currentStep.ViewModel.CanUsePrev())); }
        }

        public RelayCommand FinishCommand
        {
            // Enabling Finish depends only on the step's WizardCanFinish, not on being on the last
            // step. The base step returns false, so a step must override it to allow finishing.
            get { return _finishCommand ?? (_finishCommand = new RelayCommand(Finish, () => _currentStep != null && _currentStep.ViewModel.WizardCanFinish())); }
        }

        public RelayCommand CancelCommand
        {
            // Cancel has no can-execute check, so it is always available.
            get { return _cancelCommand ?? (_cancelCommand = new RelayCommand(Cancel)); }
        }

        public RelayCommand Function1Command
        {
            // The execute action does not check for a null step. It relies on the can-execute
            // check to keep it disabled while there is none.
            get { return _function1Command ?? (_function1Command = new RelayCommand(() => _currentStep.ViewModel.OnFunction1(), () => _currentStep != null && _currentStep.ViewModel.IsFunction1Valid())); }
        }

        /// <summary>
        /// The steps in order; the wizard opens on the first one.
        /// </summary>
        public void ProvideSteps(List<CompleteStep<T>> steps)
        {
            // ReadOnlyCollection wraps the given list rather than copying it.
            _steps = new ReadOnlyCollection<CompleteStep<T>>(steps);
            foreach (var step in steps)
            {
                // Routing ClickFinish to Finish means the current step's OnFinish can still veto a
                // finish that a step requests itself.
                step.ViewModel.FinishRequested += (s, e) => Finish();
            }
            OnPropertyChanged("Steps");
            // FirstOrDefault leaves CurrentStep null for an empty list.
            CurrentStep = steps.FirstOrDefault();
        }

        private void MoveNext()
        {
            // WizardOnNext runs while the old step is still current, before the index moves on by
            // one.
            _currentStep.ViewModel.WizardOnNext();
            CurrentStep = _steps[_steps.IndexOf(_currentStep) + 1];
        }

        private void MovePrevious()
        {
            // OnPrev runs on the step being left, before the index moves back by one.
            _currentStep.ViewModel.OnPrev();
            CurrentStep = _steps[_steps.IndexOf(_currentStep) - 1];
        }

        private void Finish()
        {
            // A false result from the step stops here. The business object is not finished and
            // FinishEvent is not raised.
            if (!_currentStep.ViewModel.OnFinish())
            {
                return;
            }
            // The business object finishes before FinishEvent is raised, so handlers see the
            // completed object.
            _businessObject.Finish();
            var handler = FinishEvent;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }

        private void Cancel()
        {
            // With no current step there is nothing to ask, so the wizard cancels directly.
            if (_currentStep != null && !_currentStep.ViewModel.OnCancel())
            {
                return;
            }
            _businessObject.Cancel();
            var handler = CancelEvent;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }
    }
}
