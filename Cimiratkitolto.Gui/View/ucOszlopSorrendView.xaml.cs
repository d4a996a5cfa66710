namespace Cimiratkitolto.Gui.View
{
	using System.Windows;
	using System.Windows.Controls;

	/// <summary>
	/// Interaction logic for ucOszlopSorrendView.xaml.
	/// </summary>
	public partial class ucOszlopSorrendView : UserControl
    {
		/// <summary>
		/// Initializes a new instance of the <see cref="ucOszlopSorrendView"/> class.
		/// </summary>
		public ucOszlopSorrendView()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Handles the IsVisibleChanged event of the Alap control.
        /// </summary>
        /// <param name="sender">The object in which the event is occured.</param>
        /// <param name="e">The event of the IsVisibleChanged/></param>
        private void Alap_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // The event fires on both showing and hiding, so the selection and focus are reset
            // only when the list becomes visible.
            if (this.lstOszlopok.Visibility == Visibility.Visible)
            {
                // With an empty list, setting index 0 leaves nothing selected, though the list
                // still takes focus.
                this.lstOszlopok.SelectedIndex = 0;
                this.lstOszlopok.Focus();
            }
        }
    }
}
