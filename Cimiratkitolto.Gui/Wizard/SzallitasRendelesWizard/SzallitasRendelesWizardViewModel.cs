/*
 * Builds a two-step wizard for a Feladojegyzek. The constructor creates the inner wizard view
 * model and loads the jegyzek and the current user into its business object. It then sets the
 * operation and action code and hands the wizard the step list from CreateSteps. Both step view
 * models receive that same model instance, so what one page changes the other sees. The property
 * setters raise change notification only when the new value differs from the stored one.
 */
namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard
{
	internal class SzallitasRendelesWizardViewModel : Gui.ViewModel.ViewModelBase
	{
		private Logic.Feladojegyzek _jegyzek;
		private SzallitamegrendelesWizardVM _szallitaMegrendelesWizWM;
		/// <summary>
		/// akcio defaults to 3 and is passed unchanged to SetMuvelet together with muvelet.
		/// </summary>
		public SzallitasRendelesWizardViewModel(Logic.Feladojegyzek jegyzek, GlobalStatic.SzallitasRendelesMuvelet muvelet, int akcio = 3)
			: base(false)
		{
			_jegyzek = jegyzek;
			_szallitaMegrendelesWizWM = new SzallitamegrendelesWizardVM();
			// The business object is filled before CreateSteps runs, so the step view models are
			// built against an already configured model.
			_szallitaMegrendelesWizWM.BusinessObject.FeladojegyzekAdatainakBeallitasa(jegyzek,App.Current.AktualisFelhasznalo);
			_szallitaMegrendelesWizWM.BusinessObject.SetMuvelet(muvelet,akcio);
			_szallitaMegrendelesWizWM.ProvideSteps(CreateSteps(_szallitaMegrendelesWizWM.BusinessObject));
		}

		public Logic.Feladojegyzek Jegyzek
		{
			get { return _jegyzek; }
			set
			{
				if (_jegyzek != value)
				{
					_jegyzek = value;
					OnPropertyChanged(nameof(Jegyzek));
				}
			}
		}
		public SzallitamegrendelesWizardVM SzallitasMegrendelesWizViewModel
		{
			get { return _szallitaMegrendelesWizWM; }
			set
			{
				if (_szallitaMegrendelesWizWM != value)
				{
					_szallitaMegrendelesWizWM = value;
					OnPropertyChanged(nameof(SzallitasMegrendelesWizViewModel));
				}
			}
		}

		/// <summary>
		/// Only the first step starts as Visited, and the list order sets the page order.
		/// </summary>
		private static System.Collections.Generic.List<WizardControl.CompleteStep<Model.SzallitasRendelesWizardModel>> CreateSteps(Model.SzallitasRendelesWizardModel szallitasRendelesModel)
		{
			var step1 = new Model.SzallitasRendelesStepPage1ViewModel(szallitasRendelesModel);
			var step2 = new Model.SzallitasRendelesStepPage2ViewModel(szallitasRendelesModel);
			return new System.Collections.Generic.List<WizardControl.CompleteStep<Model.SzallitasRendelesWizardModel>>()
			{
				new WizardControl.CompleteStep<Model.SzallitasRendelesWizardModel>()
				{
					ViewModel = step1,
					ViewType = typeof(View.SzallitasRendelesStepPage1View),
						Visited = true
				},
				new WizardControl.CompleteStep<Model.SzallitasRendelesWizardModel>()
				{
					ViewModel = step2,
					ViewType = typeof(View.SzallitasRendelesStepPage2View),
								Visited = false
				}
			};
		}
	}
	/// <summary>
	/// Adds no members of its own; it only fixes the wizard's model type.
	/// </summary>
	internal class SzallitamegrendelesWizardVM : Gui.Wizard.WizardControl.Models.WizardViewModel<Model.SzallitasRendelesWizardModel>
	{
		public SzallitamegrendelesWizardVM() : base() { }
	}
}
