/*
 * Builds the domestic shipment wizard. The constructor creates the generic wizard, has its
 * business object fill the model through InitWizard from the list, mode, optional entity and
 * partner import, then hands the wizard two steps built over that same model. The view binds to
 * KuldWizViewModel. Jegyzek and KuldWizViewModel raise a change notice only when the new value
 * differs from the stored one.
 */
using System.Collections.Generic;
using Cimiratkitolto.Gui.ViewModel;
using Cimiratkitolto.Gui.Wizard.WizardControl;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard
{
    /// <summary>
    /// The domestic item wizard (the twin of NemzetkoziKuldemenyWizardViewModel): address step, then
    /// item data step.
    /// </summary>
    internal class KuldemenyWizardViewModel : ViewModelBase
    {
        private Feladojegyzek _jegyzek;
        private KuldemenyWizardVM _kuldWizWM;

        /// <summary>
        /// InitWizard runs before CreateSteps, because the step view models are built from the model
        /// it fills in.
        /// </summary>
        public KuldemenyWizardViewModel(Feladojegyzek jegyzek, KuldemenyWizardMode pType, KuldemenyEntity pEntity = null, PartnerEntity pPartnerImport = null, bool bImportProcess = false)
            : base(false)
        {
            _jegyzek = jegyzek;
            // The generic wizard creates its KuldemenyWizardModel with new T() in its own
            // constructor, so BusinessObject already exists when InitWizard is called on the next
            // line.
            _kuldWizWM = new KuldemenyWizardVM();
            _kuldWizWM.BusinessObject.InitWizard(_jegyzek, pType, pEntity, pPartnerImport, bImportProcess);
            // ProvideSteps makes the first step current at once, so the address step's BeforeShow
            // runs inside this constructor and sees the model InitWizard filled.
            _kuldWizWM.ProvideSteps(CreateSteps(_kuldWizWM.BusinessObject));
        }

        public Feladojegyzek Jegyzek
        {
            get { return _jegyzek; }
            set
            {
                // Setting Jegyzek only stores the reference and notifies. It does not call
                // InitWizard again or rebuild the steps, so the wizard keeps the model built from
                // the constructor's list.
                if (_jegyzek != value)
                {
                    _jegyzek = value;
                    OnPropertyChanged("Jegyzek");
                }
            }
        }

        public KuldemenyWizardVM KuldWizViewModel
        {
            get { return _kuldWizWM; }
            set
            {
                if (_kuldWizWM != value)
                {
                    _kuldWizWM = value;
                    OnPropertyChanged(nameof(KuldWizViewModel));
                }
            }
        }

        /// <summary>
        /// Both step view models wrap the same model instance, so data entered on the address step
        /// is there on the item data step. The list order is the order Next and Previous move
        /// through.
        /// </summary>
        private static List<CompleteStep<KuldemenyWizardModel>> CreateSteps(KuldemenyWizardModel model)
        {
            var cimadatStepViewModel = new CimadatWizardStepViewModel(model);
            var kuldemenyAdatStepViewModel = new KuldemenyAdatStepViewModel(model);

            // Only the address step starts as visited. The wizard sets Visited on the item data
            // step itself when that step is first shown.
            return new List<CompleteStep<KuldemenyWizardModel>>()
            {
                new CompleteStep<KuldemenyWizardModel>() { ViewModel = cimadatStepViewModel, ViewType = typeof(View.CimadatWizardStepView), Visited = true },
                new CompleteStep<KuldemenyWizardModel>() { ViewModel = kuldemenyAdatStepViewModel, ViewType = typeof(View.KuldemenyAdatStepView) },
            };
        }
    }

    /// <summary>
    /// Closes the generic wizard over KuldemenyWizardModel and adds no members.
    /// </summary>
    internal class KuldemenyWizardVM : Cimiratkitolto.Gui.Wizard.WizardControl.Models.WizardViewModel<KuldemenyWizardModel>
    {
    }
}
