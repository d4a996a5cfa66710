/*
 * Saves and restores a RadGridView's column order and absolute widths through BeallitasokManager,
 * keyed by a grid name. SaveState writes each named column as "name=displayIndex" with an optional
 * ";width", joined by commas. LoadState parses that string back into ProxyColumn records and
 * applies them to columns whose UniqueName matches. Saved names that no longer exist in the grid
 * are ignored.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Cimiratkitolto.Logic;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace Cimiratkitolto.Gui.Controls
{
    public static class RadGridViewExtension
    {
        public static void SaveState(this RadGridView grid, string gridName)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < grid.Columns.Count; i++)
            {
                GridViewColumn column = grid.Columns[i];
                // Columns without a unique name are skipped, since loading matches columns by that
                // name.
                if (!string.IsNullOrEmpty(column.UniqueName))
                {
                    if(sb.Length > 0)
                        sb.Append(",");

                    // Produces entries like "Nev=0;120,Cim=1", where the width part appears only
                    // for absolute widths.
                    sb.Append(string.Format("{0}={1}", column.UniqueName, column.DisplayIndex));

                    // Only absolute widths are saved; others are left out so they keep their mode.
                    // Saved widths are truncated to whole units.
                    if(column.Width.IsAbsolute)
                        sb.Append(string.Format(";{0}", (int)column.Width.Value));
                }
            }

            using (BeallitasokManager manager = new BeallitasokManager())
            {
                manager.SaveRadGridOszlopSorrend(sb.ToString(), gridName);
            }
        }

        public static void LoadState(this RadGridView grid, string gridName)
        {
            string mentettOszlopSorrend = null;

            using (BeallitasokManager manager = new BeallitasokManager())
            {
                mentettOszlopSorrend = manager.GetRadGridOszlopSorrend(gridName);
            }

            // With nothing saved, the grid keeps its current layout.
            if (!string.IsNullOrEmpty(mentettOszlopSorrend))
            {
                List<ProxyColumn> proxyList = new List<ProxyColumn>();
                // Each entry splits at '=' into the name and "index[;width]"; int.Parse throws on
                // a non-numeric part.
                foreach (string oszlopAdatok in mentettOszlopSorrend.Split(','))
                {
                    string oszlopNev = oszlopAdatok.Split('=')[0];

                    string[] megjelenitesAdatok = oszlopAdatok.Split('=')[1].Split(';');

                    int displayIndex = int.Parse(megjelenitesAdatok[0]);
                    int? colWidth = megjelenitesAdatok.Length>1 ? int.Parse(megjelenitesAdatok[1]) : (int?)null;
                    proxyList.Add(new ProxyColumn { ColumnDisplayIndex = displayIndex, ColumnUniqueName = oszlopNev, ColumnWidth = colWidth});
                }

                // Positions are applied from the lowest saved display index upward.
                foreach (ProxyColumn proxyColumn in proxyList.OrderBy(x => x.ColumnDisplayIndex))
                {
                    GridViewColumn gridColumn =
                        grid.Columns.OfType<GridViewColumn>()
                            .FirstOrDefault(f => proxyColumn.ColumnUniqueName.Equals(f.UniqueName));
                    if (gridColumn != null)
                    {
                        gridColumn.DisplayIndex = proxyColumn.ColumnDisplayIndex;
                        if(proxyColumn.ColumnWidth.HasValue)
                            gridColumn.Width = new GridViewLength(proxyColumn.ColumnWidth.Value);
                    }
                }
            }
        }

        /// <summary>
        /// Holds one parsed entry; a null width means no absolute width was saved, so the column
        /// keeps its current width.
        /// </summary>
        private class ProxyColumn
        {
            public int ColumnDisplayIndex { get; set; }
            public string ColumnUniqueName { get; set; }
            public int? ColumnWidth { get; set; }
        }
    }
}
