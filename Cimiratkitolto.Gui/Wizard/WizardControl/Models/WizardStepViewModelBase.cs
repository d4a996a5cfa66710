using System;
using Cimiratkitolto.Gui.ViewModel;

namespace Cimiratkitolto.Gui.Wizard.WizardControl.Models
{
    /// <summary>
    /// Base of a wizard step. The wizard (WizardViewModel) asks the step through these members
    /// whether it may go on, back or finish, and tells it when it is shown or left.
    /// </summary>
    public abstract class WizardStepViewModelBase<T> : ViewModelBase<T>
        where T : IWizardBusinessObject
    {
        private bool _isCurrentStep;

        protected WizardStepViewModelBase(T businessObject)
            : base(businessObject)
        {
        }

        /// <summary>
        /// Raised by ClickFinish; the wizard then finishes as if its Finish button were pressed.
        /// </summary>
        public event EventHandler FinishRequested;

        public virtual string DisplayName
        {
            get { return string.Empty; }
        }

        public bool IsCurrentStep
        {
            get { return _isCurrentStep; }
            set
            {
                if (_isCurrentStep != value)
                {
                    _isCurrentStep = value;
                    OnPropertyChanged("IsCurrentStep");
                }
            }
        }

        public virtual bool IsValid()
        {
            return true;
        }

        public virtual bool CanUsePrev()
        {
            return true;
        }

        public virtual bool WizardCanFinish()
        {
            return false;
        }

        /// <summary>
        /// Null: the wizard shows the Finish button on its last step.
        /// </summary>
        public virtual bool? IsFinishButtonVisible()
        {
            return null;
        }

        /// <summary>
        /// Null: the wizard's own text.
        /// </summary>
        public virtual string GetFinishButtonText()
        {
            return null;
        }

        public virtual bool IsFunction1Valid()
        {
            return false;
        }

        public virtual bool? IsFunction1ButtonVisible()
        {
            return false;
        }

        public virtual string GetFunction1ButtonText()
        {
            return string.Empty;
        }

        public virtual void OnFunction1()
        {
        }

        /// <summary>
        /// Runs each time the wizard shows this step.
        /// </summary>
        public new virtual void BeforeShow()
        {
        }

        public virtual void WizardOnNext()
        {
        }

        public virtual void OnPrev()
        {
        }

        /// <summary>
        /// False keeps the wizard open.
        /// </summary>
        public virtual bool OnFinish()
        {
            return true;
        }

        /// <summary>
        /// False keeps the wizard open.
        /// </summary>
        public virtual bool OnCancel()
        {
            return true;
        }

        protected void ClickFinish()
        {
            var handler = FinishRequested;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }
    }
}
