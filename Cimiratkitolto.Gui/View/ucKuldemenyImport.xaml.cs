/*
 * This code-behind keeps the importKuldemenyek grid in step with a ucKuldemenyImportViewModel.
 * When the DataContext changes, it moves its MoveToPostionEvent subscription from the old view
 * model to the new one and scrolls to the new view model's KivalasztottKuldemeny if one is set.
 * Scroll requests go through ScrollIntoViewAsync, which selects the realized row or logs an error.
 * After the user sorts the grid, each Kuldemeny's new position is reported back through
 * OrderKuldemenyList. A double click on the grid runs btnModosit's command.
 */
namespace Cimiratkitolto.Gui.View
{
    using System.Collections.Generic;
    using System.Windows.Controls;
    using System.Windows.Input;
    using Cimiratkitolto.Gui.ViewModel;
    using Cimiratkitolto.Logic;
    using Cimiratkitolto.Logic.Common;

    /// <summary>
    /// Interaction logic for ucKuldemenyImport.xaml
    /// </summary>
    public partial class ucKuldemenyImport : UserControl
    {
        public ucKuldemenyImport()
        {
            InitializeComponent();

            // The handler is detached from the old view model before it is attached to the new
            // one, so a replaced view model can no longer move this grid.
            this.DataContextChanged += (o, a) =>
            {
                ucKuldemenyImportViewModel oldViewModel = a.OldValue as ucKuldemenyImportViewModel;
                if (oldViewModel != null)
                {
                    oldViewModel.MoveToPostionEvent -= ImportalandoKuldemenyek_MoveToItem;
                }

                ucKuldemenyImportViewModel newViewModel = a.NewValue as ucKuldemenyImportViewModel;
                if (newViewModel != null)
                {
                    newViewModel.MoveToPostionEvent += ImportalandoKuldemenyek_MoveToItem;
                    if (newViewModel.KivalasztottKuldemeny != null)
                    {
                        this.MoveToItem(newViewModel.KivalasztottKuldemeny);
                    }
                }
            };
        }

        private void ImportalandoKuldemenyek_MoveToItem(object sender, MoveToPostionEventArgs e)
        {
            this.MoveToItem(e.MoveToItem);
        }

        private void MoveToItem(object item)
        {
            if (this.importKuldemenyek != null && this.importKuldemenyek.Columns != null)
            {
                // The grid scrolls to the item in the first column. The first callback gets the
                // realized row element and selects it; the second runs only when the scroll cannot
                // be completed.
                this.importKuldemenyek.ScrollIntoViewAsync(item, this.importKuldemenyek.Columns[0], f =>
                {
                    Telerik.Windows.Controls.GridView.GridViewRow row = f as Telerik.Windows.Controls.GridView.GridViewRow;
                    if (row != null)
                    {
                        row.IsSelected = true;
                    }
                }, () =>
                {
                    Logolas.Instance.Error("Nem sikerült a scroll!");
                });
            }
        }

        private void importKuldemenyek_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            // The double click reuses btnModosit's bound command with no parameter, so it does the
            // same as clicking that button.
            this.btnModosit.Command.Execute(null);
        }

        private void importKuldemenyek_Sorted(object sender, Telerik.Windows.Controls.GridViewSortedEventArgs e)
        {
            // Keys are each item's Sorszam and values are its index in the grid's sorted order.
            // For example, if items with Sorszam 3, 1 and 2 show in that order, the map is {3:0,
            // 1:1, 2:2}. Add throws on a repeated key, so each Sorszam must be distinct.
            Dictionary<int, int> orderIndexMapping = new Dictionary<int, int>();
            foreach (var item in this.importKuldemenyek.Items)
            {
                Kuldemeny kuldemeny = item as Kuldemeny;
                if (kuldemeny != null)
                {
                    orderIndexMapping.Add(kuldemeny.Sorszam, this.importKuldemenyek.Items.IndexOf(item));
                }
            }

            ucKuldemenyImportViewModel dc = this.DataContext as ucKuldemenyImportViewModel;
            if (dc != null)
            {
                dc.OrderKuldemenyList(orderIndexMapping);
            }
        }
    }
}
