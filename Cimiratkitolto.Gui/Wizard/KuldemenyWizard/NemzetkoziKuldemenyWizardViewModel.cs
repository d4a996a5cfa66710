/*
 * Builds a two-step wizard for one international item. The constructor creates the wizard view
 * model and has its business object load the list, mode, optional entity and import partner. It
 * then hands the wizard step view models built from that same business object, so both steps work
 * on one model. The Jegyzek and KuldWizViewModel properties raise change notification only when a
 * different value is assigned.
 */
using System.Collections.Generic;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.Wizard.KuldemenyWizard.Model;
using Cimiratkitolto.Gui.Wizard.WizardControl;
using Cimiratkitolto.Model;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Model.Nemzetkozi;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard
{
    internal class NemzetkoziKuldemenyWizardViewModel : ViewModelBase
    {
        #region fields

        private NemzetkoziFeladojegyzek _jegyzek;
        private NemzetkoziKuldemenyWizardVM _kuldWizWM;

        #endregion

        #region constructor

        /// <summary>
        /// InitWizard has to run before CreateSteps, because the step view models are built from
        /// the model it fills in.
        /// </summary>
        public NemzetkoziKuldemenyWizardViewModel(NemzetkoziFeladojegyzek jegyzek, KuldemenyWizardMode pType,			NemzetkoziKuldemenyEntity pEntity = null, NemzetkoziPartnerEntity pPartnerImport = null, bool bImportProcess = false, Dictionary<string, string> infoMessages = null) : base(false)
        {
			_jegyzek = jegyzek;
            _kuldWizWM = new NemzetkoziKuldemenyWizardVM();
            // pType decides how pEntity is copied into the new item, while the list, import
            // partner and import flag are stored on the business object as given.
            _kuldWizWM.BusinessObject.InitWizard(_jegyzek, pType, pEntity, pPartnerImport, bImportProcess);
            // infoMessages goes only to the item-data step and is null when the caller leaves it
            // out.
            _kuldWizWM.ProvideSteps(CreateSteps(_kuldWizWM.BusinessObject, infoMessages));
        }

        #endregion

        #region public properties

        #region Feladojegyzek

        public NemzetkoziFeladojegyzek Jegyzek
        {
            get => _jegyzek;
            set 
            {
				// Assigning a new list here only notifies bindings; the business object keeps the
				// list it was given by InitWizard in the constructor.
				if (_jegyzek != value)
                {
                    _jegyzek = value;
                    OnPropertyChanged("Jegyzek");
                }
            }
        }

        public NemzetkoziKuldemenyWizardVM KuldWizViewModel
        {
            get => _kuldWizWM;
            set
            {
                if (_kuldWizWM != value)
                {
                    _kuldWizWM = value;
                    OnPropertyChanged(nameof(KuldWizViewModel));
                }
            }
        }

        #endregion

        #region methods

        /// <summary>
        /// Step order sets the order of the wizard: address first, already marked visited, then
        /// item data.
        /// </summary>
        private static List<CompleteStep<NemzetkoziKuldemenyWizardModel>> CreateSteps(NemzetkoziKuldemenyWizardModel model ,Dictionary<string,string> infoMessages)
        {
            var cimadatStepViewModel = new NemzetkoziCimadatWizardStepViewModel(model);
            var kuldemenyAdatStepViewModel = new NemzetkoziKuldemenyAdatStepViewModel(model, infoMessages);

			// Each step pairs a view model with the type of view shown for it.
			return new List<CompleteStep<NemzetkoziKuldemenyWizardModel>>()
            {
                new CompleteStep<NemzetkoziKuldemenyWizardModel>() { ViewModel = cimadatStepViewModel, ViewType = typeof(View.NemzetkoziCimadatWizardStepView), Visited = true },
                new CompleteStep<NemzetkoziKuldemenyWizardModel>() { ViewModel = kuldemenyAdatStepViewModel, ViewType = typeof(View.NemzetkoziKuldemenyAdatStepView) },
			};
        }

        #endregion
    }
    #endregion

    /// <summary>
    /// Declares no members of its own; it only fixes the generic wizard view model to
    /// NemzetkoziKuldemenyWizardModel, the type that CreateSteps builds its steps for.
    /// </summary>
    internal class NemzetkoziKuldemenyWizardVM : Cimiratkitolto.Gui.Wizard.WizardControl.Models.WizardViewModel<NemzetkoziKuldemenyWizardModel>
    {
    }
}
