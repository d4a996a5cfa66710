/*
 * Keeps the column order and widths of the closed international dispatch-list grid between
 * sessions: the saved layout is loaded on grid load, and every column reorder or width change
 * saves it again under one fixed key.
 */
using Cimiratkitolto.Gui.Controls;
using Cimiratkitolto.Gui.ViewModel.Kereses;
using System.Windows;
using System.Windows.Controls;

namespace Cimiratkitolto.Gui.View.Kereses
{
    public partial class ucNemzetkoziLezartFeladoJegyzekLista : UserControl
    {
        public ucNemzetkoziLezartFeladoJegyzekLista()
        {
            InitializeComponent();

            RadGridView.Loaded += (o, e) =>
            {
                RadGridView.LoadState("NEMZETKOZI_FELADOJEGYZEK_GRID_OSSZLOP_SORREND");

                // Subscribing here, after LoadState, keeps the restore itself from firing a save.
                RadGridView.ColumnReordered += (o2, e2) =>
                {
                    RadGridView.SaveState("NEMZETKOZI_FELADOJEGYZEK_GRID_OSSZLOP_SORREND");
                };

                RadGridView.ColumnWidthChanged += (o2, e2) =>
                {
                    RadGridView.SaveState("NEMZETKOZI_FELADOJEGYZEK_GRID_OSSZLOP_SORREND");
                };
            };
        }
    }
}
