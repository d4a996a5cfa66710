/*
 * Code-behind for the partner list view. It saves the partner grid's column order and widths,
 * gives the view model a delegate that rebuilds the embedded partner-details control, and scrolls
 * the import grid to an item when the view model asks. Selections in both grids are passed to
 * ucPartnerekViewModel from their SelectionChanged handlers. On a DataContext change, the scroll
 * handler is removed from the old view model before being added to the new one, so an old model no
 * longer drives this view.
 */
using Cimiratkitolto.Gui.Controls;
using Cimiratkitolto.Gui.ViewModel;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace Cimiratkitolto.Gui.View
{
    /// <summary>
    /// Interaction logic for ucPartnerekControl.xaml
    /// </summary>
    
    public partial class ucPartnerekControl : UserControl
    {
        public ucPartnerekControl()
        {
            InitializeComponent();
            PartnerekGridView.Loaded += (o, e) => 
            { 
                // Saved state is loaded under the same fixed key it is saved to, and the save
                // handlers are attached only after loading, so the load itself does not trigger a
                // save.
                PartnerekGridView.LoadState("PARTNER_GRID_OSSZLOP_SORREND");
                PartnerekGridView.ColumnReordered += (o2, e2) => { PartnerekGridView.SaveState("PARTNER_GRID_OSSZLOP_SORREND"); };
                PartnerekGridView.ColumnWidthChanged += (o2, e2) => { PartnerekGridView.SaveState("PARTNER_GRID_OSSZLOP_SORREND"); };
            };
            DataContextChanged += (o, a) =>
            {
                if(a.OldValue is ucPartnerekViewModel)
                {
                    ((ucPartnerekViewModel)(a.OldValue)).MoveToPostionEvent -= ImportalandoPartnerek_MoveToItem;
                }
                if (a.NewValue is ucPartnerekViewModel)
                {
                    ((ucPartnerekViewModel)(a.NewValue)).ReloadPartnerAdatokControl = model =>
                    {
                        // Each reload creates a new control and replaces the old one in
                        // ContPartnerAdatokView; the model is assigned as its DataContext only
                        // once the control has loaded.
                        ucPartnerAdatokControl ctr = new ucPartnerAdatokControl();
                        ctr.Loaded += (o2, a2) => 
                        {
                            ctr.DataContext = model;
                        };
                        ContPartnerAdatokView.Content = ctr;
                    };
                    ((ucPartnerekViewModel)(a.NewValue)).MoveToPostionEvent += ImportalandoPartnerek_MoveToItem;
                }
            };
        }

        private void ImportalandoPartnerek_MoveToItem(object sender, MoveToPostionEventArgs e)
        {
            MoveToItem(e.MoveToItem);
        }

        private void MoveToItem(object item)
        {
            // Columns[0] is used as the scroll target column, so the import grid needs at least
            // one column for this call.
            if (ImportalandoPartnerek != null && ImportalandoPartnerek.Columns != null)
            {
                // When the scroll succeeds, the realized row is selected and the item alone is
                // passed as the import selection; when it fails, an error is logged.
                ImportalandoPartnerek.ScrollIntoViewAsync(item, ImportalandoPartnerek.Columns[0],
                        f =>
                        {
                            (f as GridViewRow).IsSelected = true;
                            (this.DataContext as ucPartnerekViewModel).SetKivalasztottImportalandoCimadatok(new ObservableCollection<object> { item });
                        }, 
                        () =>
                        {
                            Logic.Common.Logolas.Instance.Error("Nem sikerült a scroll!");
                        });
            }
        }

        /// <summary>
        /// The grid's full SelectedItems collection is passed, so multi-selection reaches the view
        /// model as it is.
        /// </summary>
        private void RadGridView_SelectionChanged(object sender, SelectionChangeEventArgs e)
        {
            ((ucPartnerekViewModel)DataContext).SetKivalasztottCimadatok(PartnerekGridView.SelectedItems);
        }

        private void ImportalandoPartnerek_SelectionChanged(object sender, SelectionChangeEventArgs e)
        {
            ((ucPartnerekViewModel)DataContext).SetKivalasztottImportalandoCimadatok(ImportalandoPartnerek.SelectedItems);
        }
    }
}
