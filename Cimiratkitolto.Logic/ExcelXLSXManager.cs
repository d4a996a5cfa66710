using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Reads the first sheet of an Excel 2007+ (.xlsx) workbook into a DataTable and writes a
    /// DataTable into a new workbook, through the Open XML SDK. Values are read and written as text.
    /// </summary>
    public class ExcelXLSXManager
    {
        private readonly string _fileName;
        private bool _hasHeader;

        public event ExcelProgressEventHandler ReadProgress;
        public event ExcelProgressEventHandler WriteProgress;

        public ExcelXLSXManager(string fileName)
        {
            _fileName = fileName;
        }

        /// <summary>
        /// When true, the first row gives the column names; otherwise the columns are named by
        /// their Excel letters (A, B, …, AA, …) and the first row is data.
        /// </summary>
        public void SetHeader(bool hasHeader)
        {
            _hasHeader = hasHeader;
        }

        /// <summary>
        /// The first row only.
        /// </summary>
        public DataTable ReadHeader()
        {
            return Read(1);
        }

        public DataTable ReadTable()
        {
            return Read(int.MaxValue);
        }

        private DataTable Read(int maxSor)
        {
            using (var document = SpreadsheetDocument.Open(_fileName, false))
            {
                WorkbookPart workbookPart = document.WorkbookPart;
                Sheet sheet = workbookPart.Workbook.Descendants<Sheet>().FirstOrDefault();
                if (sheet == null)
                    return null;

                var worksheetPart = (WorksheetPart)workbookPart.GetPartById(sheet.Id);
                SharedStringTable sharedStrings = workbookPart.SharedStringTablePart?.SharedStringTable;
                List<Row> rows = worksheetPart.Worksheet.Descendants<Row>().Take(maxSor).ToList();

                // Cells by row and column index; the widest row sets the number of columns.
                var sorok = new List<Dictionary<int, string>>();
                int oszlopSzam = 0;
                foreach (Row row in rows)
                {
                    var cellak = new Dictionary<int, string>();
                    int kovetkezo = 0;
                    foreach (Cell cell in row.Elements<Cell>())
                    {
                        int index = cell.CellReference != null ? OszlopIndex(cell.CellReference.Value) : kovetkezo;
                        cellak[index] = GetCellaSzoveg(cell, sharedStrings);
                        kovetkezo = index + 1;
                        oszlopSzam = Math.Max(oszlopSzam, kovetkezo);
                    }
                    sorok.Add(cellak);
                }

                var table = new DataTable(sheet.Name);
                var oszlopnev = new OszlopnevHelper();
                for (int c = 0; c < oszlopSzam; c++)
                {
                    string nev = oszlopnev.KovetkezoOszlopNev();
                    string fejlec;
                    if (_hasHeader && sorok.Count > 0 && sorok[0].TryGetValue(c, out fejlec) && !string.IsNullOrEmpty(fejlec) && !table.Columns.Contains(fejlec))
                        nev = fejlec;
                    table.Columns.Add(nev);
                }

                for (int r = _hasHeader ? 1 : 0; r < sorok.Count; r++)
                {
                    if (sorok[r].Values.All(string.IsNullOrEmpty))
                        continue;
                    DataRow dr = table.NewRow();
                    foreach (var cella in sorok[r])
                        dr[cella.Key] = cella.Value;
                    table.Rows.Add(dr);
                    ReadProgress?.Invoke((r + 1) * 100f / sorok.Count);
                }
                return table;
            }
        }

        /// <summary>
        /// Writes a new workbook with one sheet named after the table: a first row with the
        /// column names (the keys of oszlopok, in their order) and then every row's values of those
        /// columns. Failures come back through ex.
        /// </summary>
        public void WriteTable(DataTable dtAdatok, Dictionary<string, string> oszlopok, out Exception ex)
        {
            ex = null;
            try
            {
                using (var document = SpreadsheetDocument.Create(_fileName, SpreadsheetDocumentType.Workbook))
                {
                    WorkbookPart workbookPart = document.AddWorkbookPart();
                    workbookPart.Workbook = new Workbook();
                    WorksheetPart worksheetPart = workbookPart.AddNewPart<WorksheetPart>();
                    var sheetData = new SheetData();
                    worksheetPart.Worksheet = new Worksheet(sheetData);
                    workbookPart.Workbook.AppendChild(new Sheets()).AppendChild(new Sheet
                    {
                        Id = workbookPart.GetIdOfPart(worksheetPart),
                        SheetId = 1,
                        Name = string.IsNullOrEmpty(dtAdatok.TableName) ? "export" : dtAdatok.TableName
                    });

                    List<string> kulcsok = oszlopok.Keys.ToList();
                    sheetData.AppendChild(UjSor(kulcsok));
                    int i = 0;
                    foreach (DataRow dr in dtAdatok.Rows)
                    {
                        sheetData.AppendChild(UjSor(kulcsok.Select(k => dr[k] == DBNull.Value ? string.Empty : dr[k].ToString())));
                        WriteProgress?.Invoke(++i * 100f / dtAdatok.Rows.Count);
                    }
                    workbookPart.Workbook.Save();
                }
                WriteProgress?.Invoke(100);
            }
            catch (Exception e)
            {
                ex = e;
            }
        }

        private static Row UjSor(IEnumerable<string> ertekek)
        {
            var row = new Row();
            foreach (string ertek in ertekek)
            {
                row.AppendChild(new Cell
                {
                    DataType = CellValues.InlineString,
                    InlineString = new InlineString(new Text(ertek ?? string.Empty) { Space = SpaceProcessingModeValues.Preserve })
                });
            }
            return row;
        }

        private static string GetCellaSzoveg(Cell cell, SharedStringTable sharedStrings)
        {
            if (cell.DataType != null && cell.DataType.Value == CellValues.SharedString && sharedStrings != null && cell.CellValue != null)
                return sharedStrings.ElementAt(int.Parse(cell.CellValue.Text)).InnerText;
            return cell.GetText();
        }

        /// <summary>
        /// Zero-based column index of a cell reference, e.g. "C7" gives 2 and "AA1" gives 26.
        /// </summary>
        private static int OszlopIndex(string cellReference)
        {
            int index = 0;
            foreach (char c in cellReference.TakeWhile(char.IsLetter))
                index = index * 26 + (char.ToUpperInvariant(c) - 'A' + 1);
            return index - 1;
        }
    }
}
