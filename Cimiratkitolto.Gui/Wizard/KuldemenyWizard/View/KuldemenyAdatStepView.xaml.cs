/*
 * Code-behind for KuldemenyAdatStepView. Once a KuldemenyAdatStepViewModel arrives as DataContext,
 * a timer keeps trying to focus txbTomeg, and each text change handled by
 * DelayedBindingTextBox_TextChanged calls the view model's UserDataChanged.
 */
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Controls;
using Timer = System.Windows.Forms.Timer;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Gui.Wizard.KuldemenyWizard.View
{
    /// <summary>
    /// Interaction logic for KuldemenyAdatStepView.xaml
    /// </summary>
    public partial class KuldemenyAdatStepView : UserControl
    {
        #region fields

        private bool _needFocus = true;

        #endregion

        #region constructors

        public KuldemenyAdatStepView()
        {
            InitializeComponent();
        }

        #endregion

		#region event handlers

		private void UserControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
		{
			if ((DataContext is KuldemenyAdatStepViewModel) && this.DataContext != null)
			{
				// Focus is retried every 100 ms until txbTomeg reports IsFocused, and only then is
				// the WinForms timer stopped; after that success _needFocus stays false, so timers
				// started by later DataContext changes no longer move focus.
				var focus = new Timer { Interval = 100 };
				focus.Tick += delegate
				{
					if (txbTomeg.Focusable && _needFocus)
					{
						txbTomeg.Focus();
						if (txbTomeg.IsFocused)
						{
							this._needFocus = false;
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
            if (this.DataContext is KuldemenyAdatStepViewModel && this.DataContext != null)
                ((KuldemenyAdatStepViewModel)this.DataContext).UserDataChanged();
        }
        #endregion
    }
}
