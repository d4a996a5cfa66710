/*
 * A grid column that shows each row's 1-based position in the grid's item list instead of a data
 * property, and refreshes when items are removed so the numbers that follow close the gap.
 */
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace Cimiratkitolto.Gui.View
{
    class RadGridViewRowNumberColumn : Telerik.Windows.Controls.GridViewColumn
    {
        public override FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            TextBlock txtBlock = cell.Content as TextBlock;

            if (txtBlock == null)
            {
                txtBlock = new TextBlock();
            }
            // IndexOf is zero-based, so the third item (index 2) displays 3.
            txtBlock.Text = string.Format("{0}", this.DataControl.Items.IndexOf(dataItem)+1);

            return txtBlock;
        }

        protected override void OnPropertyChanged(PropertyChangedEventArgs args)
        {
            base.OnPropertyChanged(args);

            if (args.PropertyName == "DataControl")
            {
                if (DataControl != null && DataControl.Items != null)
                {
                    // Only Remove triggers Refresh, since removing an item shifts every later
                    // row's number down by one.
                    DataControl.Items.CollectionChanged += (s, e) => {
                        if (e.Action == NotifyCollectionChangedAction.Remove)
                            Refresh();
                    };

                }
            }
        }
    }
}
