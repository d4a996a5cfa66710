/*
 * Does the same job as the domestic form, for ucNemzetkoziJegyzekNyitasViewModel. Each time such a
 * model becomes the DataContext, it receives a Reset callback. The callback calls ResetModel and
 * replaces the partner-data content with a new ucPartnerAdatokControl. The button invokes the
 * callback with false.
 */
using System.Windows;
using System.Windows.Controls;
using Cimiratkitolto.Gui.ViewModel.JegyzekNyitas;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.View.JegyzekNyitas
{
    /// <summary>
    /// Interaction logic for ucNemzetkoziJegyzekNyitas.xaml
    /// </summary>
    public partial class ucNemzetkoziJegyzekNyitas : UserControl
    {
        public ucNemzetkoziJegyzekNyitas()
        {
            InitializeComponent();
            this.DataContextChanged += ucNemzetkoziJegyzekNyitas_DataContextChanged;
        }
        private void ucNemzetkoziJegyzekNyitas_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            var model = this.DataContext as ucNemzetkoziJegyzekNyitasViewModel;
            if (model != null)
            {
                // The closure captures this model, and the first argument is not used.
                model.Reset = (x, y)=> 
                {
                    model.ResetModel(y);

                    var ctr = new View.ucPartnerAdatokControl();
                    ctr.Loaded += (o, a) =>
                    {
                        // The control is bound only once it has loaded, so it picks up the
                        // PartnerAdatokView the model has after ResetModel.
                        ctr.DataContext = model.PartnerAdatokView;
                    };
                    ContPartnerAdatokView.Content = ctr;
                };
            }
        }
        private void RadButton_Click(object sender, RoutedEventArgs e)
        {
            var model = this.DataContext as ucNemzetkoziJegyzekNyitasViewModel;
            model.Reset(model, false);
        }
    }
}
