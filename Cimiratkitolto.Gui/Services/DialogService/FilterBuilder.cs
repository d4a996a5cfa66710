using Cimiratkitolto.Logic.Common;
using System;
using System.Linq;
using System.Text;

namespace Cimiratkitolto.Gui.Services.DialogService
{
    /// <summary>
    /// Fájl szűrő felépítése.
    /// Ez lesz majd a fájl mentése ablakban a "Mentés típusa" ID leírásnál a listán lévő opció.
    /// </summary>
    class FilterBuilder
    {
        /// <summary>
        /// A szövegrészek összeépítése.
        /// </summary>
        /// <value>
        /// The filter string.
        /// </value>
        private readonly StringBuilder sb = new StringBuilder();

        /// <summary>
        /// Hozzáadja a paraméterként megadott fájtípus kiterjesztést a szűréshez.
        /// </summary>
        /// <param name="descriptionId">Szöveges leírás.</param>
        /// <param name="pattern">A kiterjesztés.</param>
        /// <returns></returns>
        public FilterBuilder Add(string descriptionId, string pattern)
        {
            // Entries are joined with a pipe, so no separator is written before the first entry.
            if (sb.Length >  0)
            {
                sb.Append("|");
            }

            //Paraméterként megkapva a lokalizációs azonosító a Fájltípus megjelenítéséhez       
            String description = Lokalizacio.Instance.GetUIString(descriptionId);
            //A kiterjesztések pontosvesszővel elválasztva érkeznek
            String[] extensions = pattern.Split(';');
            // The shown label lists the extensions with ", " while the pattern after the pipe
            // keeps the original semicolon list, e.g. pattern "*.csv; *.txt" gives "CSV (*.csv,
            // *.txt)|*.csv; *.txt".
            StringBuilder sb2 = new StringBuilder(description);
            sb2.Append(" (");
            for (int i = 0; i < extensions.Length; i++)
            {
                if (i > 0)
                {
                    sb2.Append(", ");
                }
                // Trimming applies only to the displayed label; the raw pattern is appended
                // untrimmed.
                string extension = extensions[i].Trim();
                sb2.Append(extension);
            }
            sb2.Append(')');

            // Each entry is a label and pattern pair in the "label|pattern" form that file dialogs
            // expect for their Filter string.
            sb.AppendFormat("{0}|{1}", sb2, pattern);
            return this;
        }

        /// <summary>Returns a <see cref="T:System.String" /> that represents this instance.</summary>
        /// <returns>A <see cref="T:System.String" /> that represents this instance.</returns>
        public override string ToString()
        {
            return sb.ToString();
        }
    }
}
