/*
 * Code-behind for VamadatokView whose constructor loads its XAML through InitializeComponent; its
 * IsVisibleChanged handler takes no action in code.
 */
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard.View
{
    /// <summary>
    /// Interaction logic for VamadatokView.xaml
    /// </summary>
    public partial class VamadatokView : UserControl
    {
        #region constructor

        public VamadatokView()
        {
            InitializeComponent();
        }
		#endregion

		#region event handlers

		private void UserControl_IsVisibleChanged(object sender, System.Windows.DependencyPropertyChangedEventArgs e)
		{
		}

		#endregion
	}

}
