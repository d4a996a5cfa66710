using System;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;

namespace Cimiratkitolto.Gui.Wizard.WizardControl
{
    /// <summary>
    /// One step of a wizard: its view model, the type of the view that shows it, and whether the
    /// user has reached it yet.
    /// </summary>
    public class CompleteStep<T> : IProvideViewType
        where T : IWizardBusinessObject
    {
        public WizardStepViewModelBase<T> ViewModel { get; set; }

        public Type ViewType { get; set; }

        public bool Visited { get; set; }
    }
}
