using Cimiratkitolto.Gui.ViewModel.Nemzetkozi;
using Telerik.Windows.Controls;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;

namespace Cimiratkitolto.Gui.View
{
	public partial class ucNemzetkoziPartnerAdatokControl : UserControl
	{
		public Button fromButton { get; set; }
		/// <summary>
		/// -1 means no dropdown is open. The value is captured on open and reset on close.
		/// </summary>
		private int _selectedIndex = -1;

		public ucNemzetkoziPartnerAdatokControl()
		{
			InitializeComponent();
			cbCalaszthatoCimadatok.DropDownOpened += combobox_DropDownOpened;
			cbCalaszthatoCimadatok.DropDownClosed += comboBox_DropDownClosed;
		}

		/// <summary>
		/// Amikor legörül a címek választása. 
		/// Ha csak click-kal rámászunk a dropdownra, akkor a selectedindex változatlan. De, ha a dropdownon belül másik item-re akarunk kattintani, akkor változik.
		/// DropDownOpened-nál lementjük a selectedindex-et. 
		/// Ha a dropdownon belül másik item-et választunk, akkor a selectedindex változik. 
		/// DropDownClosed-nál lementjük selectedindex-et. 
		/// A mentett selectedindex-ek alapján azt lehet vizsgálni, hogy csak kiléptünk-e a dropdownból vagy item-et is választottunk.
		/// </summary>
		private void combobox_DropDownOpened(object sender, EventArgs e)
		{
			RadComboBox combobox = sender as RadComboBox;
			if (combobox != null)
			{
				_selectedIndex = combobox.SelectedIndex;
			}

			var viewModel = this.DataContext as ucNemzetkoziPartnerAdatokViewModel;
			if (viewModel != null)
			{
				viewModel.PartnerVM.IsDropDownOpened = true;
			}
		}

		/// <summary>
		/// A legörülésnél lementett selectedindexet hasonlíthatajuk a DropDownClosed-nál ellenörizhejtük, hogy csak kiléptünk-e a dropdownból vagy item-et is választottunk.
		/// </summary>
		private void comboBox_DropDownClosed(object sender, EventArgs e)
		{
			RadComboBox combobox = sender as RadComboBox;
			// IsDropDownOpened is cleared only when the selection did not change. After a new
			// choice the flag stays set, so the view model can tell a real pick from simply
			// closing the list.
			if (combobox != null && _selectedIndex == combobox.SelectedIndex) // ha nem változott a selectedindex, akkor csak kiléptünk a dropdownból, a combobox értéke változatlan volt
			{
				var viewModel = this.DataContext as ucNemzetkoziPartnerAdatokViewModel;
				if (viewModel != null)
				{
					viewModel.PartnerVM.IsDropDownOpened = false;
				}
			}

			_selectedIndex = -1;
		}

		private void RadAutoCompleteBox_PartnerKereses_LostFocus(object sender, RoutedEventArgs e)
		{
			var viewModel = this.DataContext as ucNemzetkoziPartnerAdatokViewModel;
			if (viewModel != null)
			{
				viewModel.PartnerKeresesLostFocus();
			}
		}

		private void UserControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
		{
			var viewModel = this.DataContext as ucNemzetkoziPartnerAdatokViewModel;
			if (viewModel != null)
			{
				// Handlers are added every time the context becomes this view model type, and they
				// are never removed here, so repeated assignments add duplicate subscriptions.
				viewModel.PartnerVM.NeedRevalidation += ((o, args) => { RevalidatePartnerKod(); });
				viewModel.PartnerVM.PartnerChanged += (o, args) => { CommandManager.InvalidateRequerySuggested(); };
				viewModel.PartnerVM.NeedRevalidationOnImport += ((o, args) => { });
				// The partner code is revalidated straight away so that the fields reflect the
				// newly bound partner.
				RevalidatePartnerKod();
			}
		}

		private void txbPartnerKereso_GotFocus(object sender, RoutedEventArgs e)
		{
			// The search text is cleared only when the list is closed, so focus returning from an
			// open dropdown keeps what was typed.
			if (!txbPartnerKereso.IsDropDownOpen)
			{
				txbPartnerKereso.SearchText = "";
			}
		}

		private void RevalidatePartnerKod()
		{
			var viewModel = this.DataContext as ucNemzetkoziPartnerAdatokViewModel;
			if (viewModel != null)
			{
				// The view model flag is set before the bindings are refreshed, so the validation
				// triggered by UpdateTarget already sees it.
				viewModel.IsPartnerkodBlocked = true;
			}

			if (this.PartnerKodMezo != null && TextBox.TextProperty != null)
			{
				BindingExpression cimBinding = this.PartnerKodMezo.GetBindingExpression(TextBox.TextProperty);
				if (cimBinding != null)
				{
					// Old errors are removed first, then the target is reloaded from the source,
					// so the field shows the current value without any stale error mark.
					Validation.ClearInvalid(cimBinding);
					cimBinding.UpdateTarget();
				}
			}

			if (this.acbPartnerKod != null && RadAutoCompleteBox.SearchTextProperty != null)
			{
				BindingExpression cimBinding = this.acbPartnerKod.GetBindingExpression(RadAutoCompleteBox.SearchTextProperty);
				if (cimBinding != null)
				{
					Validation.ClearInvalid(cimBinding);
					cimBinding.UpdateTarget();
				}
			}
		}

		private void PartnerKodMezo_LostFocus(object sender, RoutedEventArgs e)
		{
			var viewModel = this.DataContext as ucNemzetkoziPartnerAdatokViewModel;
			if (viewModel != null)
			{
				viewModel.PartnerVM.PartnerKodLostFocus();
			}

			// The layout is refreshed after the view model handles the lost focus, so changes it
			// makes appear immediately.
			this.UpdateLayout();
		}
	}
}
