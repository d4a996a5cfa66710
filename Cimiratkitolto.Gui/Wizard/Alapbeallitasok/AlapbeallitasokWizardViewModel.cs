/*
 * Builds the basic-settings wizard. It creates the wizard view model, then hands it two steps that
 * each wrap the wizard's own BusinessObject, so both steps edit the same settings instance. The
 * finished wizard is exposed through AlapbeallitasokWizVM for binding.
 */
using System.Collections.Generic;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.Wizard.Alapbeallitasok.Model;
using Cimiratkitolto.Gui.Wizard.Alapbeallitasok.View;
using Cimiratkitolto.Gui.Wizard.WizardControl;
using Cimiratkitolto.Gui.Wizard.WizardControl.Models;

namespace Cimiratkitolto.Gui.Wizard.Alapbeallitasok
{
    /// <summary>
    /// Az alapbeállítások varázsló megjelenítés-logikáját megvalósító csomópont.
    /// </summary>
    internal class AlapbeallitasokWizardViewModel : ViewModelBase
    {



        public AlapbeallitasokWizardViewModel()
            : base(false)
        {
            _alapbeallitasokWizVM = new AlapbeallitasokWizardVM();
            _alapbeallitasokWizVM.ProvideSteps(CreateSteps(_alapbeallitasokWizVM.BusinessObject));
            // The property has no setter that could raise this notification, so bindings are told
            // here that the wizard is ready.
            OnPropertyChanged("AlapbeallitasokWizVM");
        }

        AlapbeallitasokWizardVM _alapbeallitasokWizVM = null;
        public AlapbeallitasokWizardVM AlapbeallitasokWizVM
        {
            get { return _alapbeallitasokWizVM; }
        }
        /// <summary>
        /// The order of the list is the order of the steps. Only the first step starts marked as
        /// visited.
        /// </summary>
        private static List<CompleteStep<AlapbeallitasokWizardModel>> CreateSteps(AlapbeallitasokWizardModel alapbeallitasokModel)
        {

            var step1 = new _1StepViewModel(alapbeallitasokModel);
            var step2 = new _2StepViewModel(alapbeallitasokModel);
           
            return new List<CompleteStep<AlapbeallitasokWizardModel>> 
                                                     {
                                                         new CompleteStep<AlapbeallitasokWizardModel> { ViewModel = step1 , ViewType = typeof(_1StepView), Visited = true },    
                                                         new CompleteStep<AlapbeallitasokWizardModel> { ViewModel = step2, ViewType = typeof(_2StepView),  Visited = false },  
                                                     };
        }
    }
}
