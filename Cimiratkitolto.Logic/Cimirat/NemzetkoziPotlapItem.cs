/*
 * Defines a supplement sheet item that lists customs rows beyond the first three as a six-column
 * table, together with the row type that carries each line's preformatted strings.
 * PotlapokHozzadas fills the rows and then calls TartalomBeallitas.
 */
using Cimiratkitolto.Logic.PdfTools;
using System;
using System.Collections.Generic;
using System.Data;

namespace Cimiratkitolto.Logic.Cimirat
{
    class NemzetkoziPotlapItem:PdfItemBase
    {
        public NemzetkoziPotlapItem(string pConfigXml ) : base(pConfigXml)
        {

        }


        /// <summary>
        /// Holds the shipment identifier that the supplement belongs to.
        /// </summary>
        public string KuldAzon
        {
            get
            {
                return GetProperty("KuldAzon") as string;
            }
            set
            {
                SetProperty("KuldAzon", value);
            }
        }

        public string SheetNumber
        {
            get
            {
                return GetProperty("SheetNumber") as string;
            }
            set
            {
                SetProperty("SheetNumber", value);
            }
        }
        /// <summary>
        /// Builds a fresh table with six unnamed columns and stores it under
        /// "TartalomReszletesLeirasaTable". Columns are filled by position: description, quantity,
        /// net weight, value, tariff code, then country of origin. An empty list stores a table
        /// with no rows.
        /// </summary>
        public void TartalomBeallitas(List<NemzetkoziPotlapSorItem> tablazatTartalma)
        {
            if (tablazatTartalma == null)
                throw new ArgumentNullException("tablazatTartalma");

            DataTable tartalom = new DataTable();

            for (int i = 0; i < 6; i++)
            {
                tartalom.Columns.Add();
            }

            tartalom.Rows.Clear();

            foreach (NemzetkoziPotlapSorItem tartalomSor in tablazatTartalma)
            {
                DataRow row = tartalom.NewRow();

                row[0] = tartalomSor.Leiras;
                row[1] = tartalomSor.Mennyiseg;
                row[2] = tartalomSor.NettoTomeg;
                row[3] = tartalomSor.Ertek;
                row[4] = tartalomSor.HSTarifa;
                row[5] = tartalomSor.SzarmazasiOrszag;

                tartalom.Rows.Add(row);

            }

            SetProperty("TartalomReszletesLeirasaTable", tartalom);
        }

    }

    /// <summary>
    /// All fields are already formatted strings; TartalomBeallitas copies them into the table
    /// unchanged.
    /// </summary>
    class NemzetkoziPotlapSorItem
    {
        public string Leiras { get; set; }
        public string Mennyiseg { get; set; }
        public string NettoTomeg { get; set; }
        public string Ertek { get; set; }
        public string HSTarifa { get; set; }
        public string SzarmazasiOrszag { get; set; }

    }
}
