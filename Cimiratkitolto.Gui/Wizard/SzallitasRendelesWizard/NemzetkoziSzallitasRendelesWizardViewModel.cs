/*
 * Builds the international transport-order wizard. The constructor creates the generic wizard,
 * whose own constructor makes a fresh model. It then passes that model the list and the current
 * user from App.Current, then the operation and akcio. Only after that does it hand ProvideSteps
 * two page view models over the same model. Jegyzek and the wizard property notify only on a real
 * change of value.
 */
namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard
{
	/// <summary>
	/// The transport order / pre-advice wizard for an international list (the twin of
	/// SzallitasRendelesWizardViewModel).
	/// </summary>
	internal class NemzetkoziSzallitasRendelesWizardViewModel : Gui.ViewModel.ViewModelBase
	{
		private Logic.NemzetkoziFeladojegyzek _jegyzek;
		private NemzetkoziSzallitamegrendelesWizardVM _szallitaMegrendelesWizWM;
		/// <summary>
		/// akcio defaults to 3 and is passed unchanged to SetMuvelet.
		/// </summary>
		public NemzetkoziSzallitasRendelesWizardViewModel(Logic.NemzetkoziFeladojegyzek jegyzek, GlobalStatic.SzallitasRendelesMuvelet muvelet, int akcio = 3)
			: base(false)
		{
			_jegyzek = jegyzek;
			_szallitaMegrendelesWizWM = new NemzetkoziSzallitamegrendelesWizardVM();
			// The business object gets the list, user, operation and akcio before ProvideSteps, so
			// the steps are handed an already populated model.
			_szallitaMegrendelesWizWM.BusinessObject.FeladojegyzekAdatainakBeallitasa(jegyzek, App.Current.AktualisFelhasznalo);
			_szallitaMegrendelesWizWM.BusinessObject.SetMuvelet(muvelet, akcio);
			// ProvideSteps makes page 1 current immediately, so page 1's BeforeShow runs before
			// this constructor returns and reads the values set on the two lines above.
			_szallitaMegrendelesWizWM.ProvideSteps(CreateSteps(_szallitaMegrendelesWizWM.BusinessObject));
		}

		public Logic.NemzetkoziFeladojegyzek Jegyzek
		{
			get { return _jegyzek; }
			set
			{
				// Replacing Jegyzek does not pass the new list to the business object. The model
				// keeps the data from the list given to the constructor.
				if (_jegyzek != value)
				{
					_jegyzek = value;
					OnPropertyChanged(nameof(Jegyzek));
				}
			}
		}

		public NemzetkoziSzallitamegrendelesWizardVM NemzetkoziSzallitasMegrendelesWizViewModel
		{
			get { return _szallitaMegrendelesWizWM; }
			set
			{
				if (_szallitaMegrendelesWizWM != value)
				{
					_szallitaMegrendelesWizWM = value;
					OnPropertyChanged(nameof(NemzetkoziSzallitasMegrendelesWizViewModel));
				}
			}
		}

		private static System.Collections.Generic.List<WizardControl.CompleteStep<Model.NemzetkoziSzallitasRendelesWizardModel>> CreateSteps(Model.NemzetkoziSzallitasRendelesWizardModel szallitasRendelesModel)
		{
			// Both pages wrap the same model instance; only the first page starts out visited.
			var step1 = new Model.NemzetkoziSzallitasRendelesStepPage1ViewModel(szallitasRendelesModel);
			var step2 = new Model.NemzetkoziSzallitasRendelesStepPage2ViewModel(szallitasRendelesModel);
			// List order is step order: Next goes from index 0 to 1 and Previous back. Page 2's
			// Visited becomes true when the wizard first shows it.
			return new System.Collections.Generic.List<WizardControl.CompleteStep<Model.NemzetkoziSzallitasRendelesWizardModel>>()
			{
				new WizardControl.CompleteStep<Model.NemzetkoziSzallitasRendelesWizardModel>()
				{
					ViewModel = step1,
					ViewType = typeof(View.NemzetkoziSzallitasRendelesStepPage1View),
					Visited = true
				},
				new WizardControl.CompleteStep<Model.NemzetkoziSzallitasRendelesWizardModel>()
				{
					ViewModel = step2,
					ViewType = typeof(View.NemzetkoziSzallitasRendelesStepPage2View),
					Visited = false
				}
			};
		}
	}
	internal class NemzetkoziSzallitamegrendelesWizardVM : Gui.Wizard.WizardControl.Models.WizardViewModel<Model.NemzetkoziSzallitasRendelesWizardModel>
	{
		/// <summary>
		/// The base constructor creates the NemzetkoziSzallitasRendelesWizardModel with new(), so
		/// BusinessObject is ready before the outer constructor configures it.
		/// </summary>
		public NemzetkoziSzallitamegrendelesWizardVM() : base() { }
	}
}
