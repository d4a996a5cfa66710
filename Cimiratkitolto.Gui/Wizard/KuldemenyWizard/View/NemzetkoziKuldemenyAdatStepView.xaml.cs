/*
 * Code-behind for NemzetkoziKuldemenyAdatStepView, used with a
 * NemzetkoziKuldemenyAdatStepViewModel. After the view model arrives, a timer repeatedly focuses
 * txbTomeg, and each text change handled by DelayedBindingTextBox_TextChanged calls
 * UserDataChanged. Selecting AdatokTab in the Telerik tab control calls KepernyoFrissit.
 */
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using Timer = System.Windows.Forms.Timer;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard.View
{
    /// <summary>
    /// Interaction logic for NemzetkoziKuldemenyAdatStepView.xaml
    /// </summary>
    public partial class NemzetkoziKuldemenyAdatStepView : UserControl
    {
        #region fields

        private bool _needFocus = true;

        #endregion

        #region constructor

        public NemzetkoziKuldemenyAdatStepView()
        {
            InitializeComponent();
        }

        #endregion

        #region event handlers

        [System.Diagnostics.CodeAnalysis.SuppressMessage("ReSharper", "LocalVariableHidesMember")]

		private void UserControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
		{
			if ((DataContext is NemzetkoziKuldemenyAdatStepViewModel) && this.DataContext != null)
			{
				// Ticks every 100 ms; the timer is stopped once txbTomeg is focused, and
				// _needFocus then stays false, so focus is moved only the first time.
				var focus = new Timer { Interval = 100 };
				focus.Tick += delegate
				{
					if (txbTomeg.Focusable && _needFocus)
					{
						txbTomeg.Focus();
						if (txbTomeg.IsFocused)
						{
                            _needFocus = false;
							focus.Stop();
							focus = null;
						}
					}
				};
				focus.Start();
			}
		}

        private void DelayedBindingTextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (this.DataContext is NemzetkoziKuldemenyAdatStepViewModel && this.DataContext != null)
                ((NemzetkoziKuldemenyAdatStepViewModel)this.DataContext).UserDataChanged();
        }

        /// <summary>
        /// Runs on any tab selection change but refreshes only when AdatokTab ends up selected, so
        /// switching to another tab leaves the view model alone.
        /// </summary>
        private void RadTabControlBase_OnSelectionChanged(object sender, RadSelectionChangedEventArgs e)
        {
            if (AdatokTab.IsSelected && this.DataContext is NemzetkoziKuldemenyAdatStepViewModel && this.DataContext != null)
                ((NemzetkoziKuldemenyAdatStepViewModel)this.DataContext).KepernyoFrissit();
        }

        #endregion

    }
}
