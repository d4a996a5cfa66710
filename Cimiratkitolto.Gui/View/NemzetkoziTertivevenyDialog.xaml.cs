/*
 * Dialog for international return receipts. SetGenerator hands the XAML-named element generator to
 * the view model.
 */
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for NemzetkoziTertivevenyDialog.xaml
    /// </summary>
    public partial class NemzetkoziTertivevenyDialog : RadWindow
    {
        public NemzetkoziTertivevenyDialog()
        {
            InitializeComponent();
        }
        /// <summary>
        /// The DataContext must be a NemzetkoziTertivevenyDialogModel. Otherwise the cast yields
        /// null and the call throws.
        /// </summary>
        public void SetGenerator()
        {
            (DataContext as Gui.ViewModel.NemzetkoziTertivevenyDialogModel).SetGenerator(generator);
        }
    }
}
