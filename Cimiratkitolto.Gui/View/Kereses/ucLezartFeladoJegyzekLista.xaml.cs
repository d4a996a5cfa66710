/*
 * Keeps the column layout of the closed list grid across sessions. When the grid loads, the layout
 * stored under a fixed key is restored. After that, every column reorder or width change saves the
 * layout again under the same key.
 */
using System.Windows.Controls;
using System.Windows;
using Cimiratkitolto.Logic.Common;
using Telerik.Windows.Controls.GridView;
using telerik = Telerik.Windows.Controls;
using Cimiratkitolto.Gui.Controls;
using Telerik.Windows.Controls.ChartView;

namespace Cimiratkitolto.Gui.View.Kereses
{
    /// <summary>
    /// Interaction logic for ucLezartFeladoJegyzekLista.xaml
    /// </summary>
    public partial class ucLezartFeladoJegyzekLista : UserControl
    {
        public ucLezartFeladoJegyzekLista()
        {
            InitializeComponent();
            RadGridView.Loaded += (o, e) =>
            {
                RadGridView.LoadState("FELADOJEGYZEK_GRID_OSSZLOP_SORREND");

                // The save handlers are attached only after LoadState, so saving begins once the
                // stored layout has been applied. The key must match the one used for loading.
                RadGridView.ColumnReordered += (o2, e2) =>
                {
                    RadGridView.SaveState("FELADOJEGYZEK_GRID_OSSZLOP_SORREND");
                };
                RadGridView.ColumnWidthChanged += (o2, e2) =>
                {
                    RadGridView.SaveState("FELADOJEGYZEK_GRID_OSSZLOP_SORREND");
                };
            };
        }
    }
}
