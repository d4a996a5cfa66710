/*
 * A window whose SetGenerator hands the XAML element named generator to its TertivevenyDialogModel
 * data context, so the call needs that data context already set.
 */
using Cimiratkitolto.Gui.ViewModel;
using System.Windows;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for TertivevenyDialog.xaml
    /// </summary>
    public partial class TertivevenyDialog : RadWindow
    {
        public TertivevenyDialog()
        {
            InitializeComponent();
        }

        public void SetGenerator()
        {
            (DataContext as TertivevenyDialogModel).SetGenerator(generator);
        }
    }
}
