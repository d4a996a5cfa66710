/*
 * Code-behind for the first wizard step's view; it only loads its markup.
 */
using System.Windows.Controls;
using System.Windows;

namespace Cimiratkitolto.Gui.Wizard.Alapbeallitasok.View
{
    public partial class _1StepView 
    {
        public _1StepView()
        {
            InitializeComponent();
        }

    }
}
