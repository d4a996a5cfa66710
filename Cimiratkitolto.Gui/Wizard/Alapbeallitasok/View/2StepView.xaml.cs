/*
 * Code-behind for the second wizard step's view, a UserControl that only loads its markup.
 */
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.Wizard.Alapbeallitasok.View
{
    public partial class _2StepView : UserControl
    {
        public _2StepView()
        {
            InitializeComponent();
        }
    }
}
