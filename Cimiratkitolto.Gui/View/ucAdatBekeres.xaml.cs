/*
 * On the first text change, focuses the input box and selects all its text if the
 * AdatBekeresViewModel data context sets IsSelectText.
 */
using Cimiratkitolto.Gui.ViewModel;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucAdatBekeres.xaml
    /// </summary>
	public partial class ucAdatBekeres : UserControl
	{
        private bool _firstTextChage = true;

        public ucAdatBekeres()
		{
			InitializeComponent();
		}

        private void txtInput_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (DataContext != null && (DataContext as AdatBekeresViewModel).IsSelectText && _firstTextChage)
            {
                txtInput.Focus();
                txtInput.SelectAll();
                // Clearing the flag limits the select-all to the first change, so later edits
                // never reselect the text being typed.
                _firstTextChage = false;
            }
        }
    }
}
