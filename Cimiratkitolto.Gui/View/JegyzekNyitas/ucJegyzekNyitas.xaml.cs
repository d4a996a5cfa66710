/*
 * Lets the view model rebuild the embedded partner-data view. When a ucJegyzekNyitasViewModel
 * becomes the DataContext, it is given a Reset callback. That callback resets the model and puts a
 * fresh partner control into the content host. The button runs the callback with false.
 */
using System.Windows;
using System.Windows.Controls;
using Cimiratkitolto.Gui.ViewModel.JegyzekNyitas;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.View.JegyzekNyitas
{
    /// <summary>
    /// Interaction logic for ucJegyzekNyitas.xaml
    /// </summary>
    public partial class ucJegyzekNyitas : UserControl
    {
        public ucJegyzekNyitas()
        {
            InitializeComponent();
            this.DataContextChanged += ucJegyzekNyitas_DataContextChanged;
        }

        private void ucJegyzekNyitas_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            var model = this.DataContext as ucJegyzekNyitasViewModel;
            if (model != null)
            {
                // The first argument is ignored, because the closure already captures this model.
                model.Reset = (x, y) =>
                {
                    model.ResetModel(y);

                    var ctr = new View.ucPartnerAdatokControl();
                    ctr.Loaded += (o, a) =>
                    {
                        // The DataContext is assigned on Loaded, after ResetModel, so the new
                        // control binds to the PartnerAdatokView the model holds at that time.
                        ctr.DataContext = model.PartnerAdatokView;
                    };
                    ContPartnerAdatokView.Content = ctr;
                };
            }
        }

        private void RadButton_Click(object sender, RoutedEventArgs e)
        {
            var model = this.DataContext as ucJegyzekNyitasViewModel;
            // This requires the DataContext to be the view model whose Reset was set above.
            model.Reset(model, false);
        }

    }
}
