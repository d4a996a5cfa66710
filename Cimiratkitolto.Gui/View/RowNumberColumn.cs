/*
 * Grid column that shows each row's one-based position in the grid's item source instead of a
 * bound value, reusing the cell's TextBlock when it already has one.
 */
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace Cimiratkitolto.Gui.View
{
    public class RowNumberColumn : GridViewDataColumn
    {
        public override FrameworkElement CreateCellElement(GridViewCell cell, object dataItem)
        {
            TextBlock textBlock = cell.Content as TextBlock;
            if (textBlock == null)
            {
                textBlock = new TextBlock();
            }

            // IndexOf is zero-based, so the third item (index 2) is shown as 3.
            textBlock.Text = ((this.DataControl.ItemsSource as System.Collections.IList).IndexOf(dataItem) + 1).ToString();
            return textBlock;
        }
    }

}
