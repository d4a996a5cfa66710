/*
 * Restores the search grid's saved column order and widths when it loads, then saves the layout
 * under the same key whenever a column is reordered or resized. Hyperlinks in the grid open their
 * tracking address through the Browser helper.
 */
using Cimiratkitolto.Gui.Controls;
using Cimiratkitolto.Gui.ViewModel.Kereses;
using Cimiratkitolto.Logic.Common;
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using Telerik.Windows.Controls;

namespace Cimiratkitolto.Gui.View.Kereses
{
    public partial class ucKereses : UserControl
    {
        public ucKereses()
        {
            InitializeComponent();
            RadGridView.Loaded += (o, e) =>
            {
                RadGridView.LoadState("KERESES_GRID_OSSZLOP_SORREND");

                // These handlers are attached only after LoadState runs, so restoring the layout
                // does not trigger a save.
                RadGridView.ColumnReordered += (o2, e2) =>
                {
                    RadGridView.SaveState("KERESES_GRID_OSSZLOP_SORREND");
                };

                RadGridView.ColumnWidthChanged += (o2, e2) =>
                {
                    RadGridView.SaveState("KERESES_GRID_OSSZLOP_SORREND");
                };
            };

            // The designer gets its own view model here. At runtime the DataContext is not set
            // here.
            if (DesignerProperties.GetIsInDesignMode(this))
            {
                DataContext = new KeresesViewModel();
            }
        }

        private void Hyperlink_navigate(object sender, RequestNavigateEventArgs e)
        {
            if (e.Uri != null)
            {
                var b = new Browser();
                b.OpenNyomkovetesLink(e.Uri.OriginalString);
            }
        }
    }
}
