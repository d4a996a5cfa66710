/*
 * Persists the international search grid's column order and widths under a key of its own, so its
 * layout stays separate from the domestic search grid. The saved layout is restored on load and
 * written back after each column move or resize.
 */
using Cimiratkitolto.Gui.Controls;
using Cimiratkitolto.Gui.ViewModel.Kereses;
using Cimiratkitolto.Logic.Common;
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;

namespace Cimiratkitolto.Gui.View.Kereses
{
    public partial class ucNemzetkoziKereses : UserControl
    {
        public ucNemzetkoziKereses()
        {
            InitializeComponent();
            RadGridView.Loaded += (o, e) =>
            {
                RadGridView.LoadState("NEMZETKOZI_KERESES_GRID_OSSZLOP_SORREND");

                // These handlers are attached inside Loaded, after the restore, so applying the
                // saved state does not immediately overwrite it.
                RadGridView.ColumnReordered += (o2, e2) =>
                {
                    RadGridView.SaveState("NEMZETKOZI_KERESES_GRID_OSSZLOP_SORREND");
                };

                RadGridView.ColumnWidthChanged += (o2, e2) =>
                {
                    RadGridView.SaveState("NEMZETKOZI_KERESES_GRID_OSSZLOP_SORREND");
                };
            };

            if (DesignerProperties.GetIsInDesignMode(this))
            {
                DataContext = new KeresesViewModel();
            }
        }

        private void Hyperlink_navigate(object sender, RequestNavigateEventArgs e)
        {
            // A link with no Uri is ignored. OriginalString passes on the address exactly as the
            // link holds it.
            if (e.Uri != null)
            {
                var b = new Browser();
                b.OpenNyomkovetesLink(e.Uri.OriginalString);
            }
        }
    }
}
