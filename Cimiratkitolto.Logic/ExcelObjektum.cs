using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Progress of an Excel read or write, in percent (0 to 100).
    /// </summary>
    public delegate void ExcelProgressEventHandler(float percentage);

    /// <summary>
    /// Reads and writes Excel 97-2003 (.xls) workbooks through NPOI, shaped like a database
    /// connection: the sheets are the tables (GetSchema lists them in TABLE_NAME), ReadTable reads
    /// one, DropTable, WriteTable and AddNewRow change the workbook, and Connection.Close writes
    /// it back to the file.
    /// </summary>
    public class ExcelObjektum
    {
        private readonly string _fileName;
        private readonly HSSFWorkbook _workbook;
        private ISheet _sheet;
        private List<string> _oszlopok;
        private bool _modositva;

        public event ExcelProgressEventHandler ReadProgress;

        public ExcelObjektum(string fileName)
        {
            _fileName = fileName;
            if (File.Exists(fileName) && new FileInfo(fileName).Length > 0)
            {
                using (var stream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    _workbook = new HSSFWorkbook(stream);
                }
            }
            else
            {
                _workbook = new HSSFWorkbook();
            }
            Connection = new ExcelKapcsolat(this);
        }

        /// <summary>
        /// When true, the first row gives the column names and is not returned as data.
        /// </summary>
        public bool HasHeader { get; set; }

        public ExcelKapcsolat Connection { get; private set; }

        public void SetHeader(bool hasHeader)
        {
            HasHeader = hasHeader;
        }

        /// <summary>
        /// One row per sheet, in workbook order, with the sheet's name in TABLE_NAME.
        /// </summary>
        public DataTable GetSchema()
        {
            var schema = new DataTable("Tables");
            schema.Columns.Add("TABLE_NAME");
            for (int i = 0; i < _workbook.NumberOfSheets; i++)
            {
                schema.Rows.Add(_workbook.GetSheetName(i));
            }
            return schema;
        }

        /// <summary>
        /// Reads a sheet. Without a header the columns are named F1, F2, …; blank rows are
        /// skipped. Numbers come back as double, dates as DateTime, texts as string.
        /// </summary>
        public DataTable ReadTable(string tablenev)
        {
            ISheet sheet = _workbook.GetSheet(tablenev);
            if (sheet == null)
                return null;

            int oszlopSzam = 0;
            for (int r = sheet.FirstRowNum; r <= sheet.LastRowNum; r++)
            {
                IRow row = sheet.GetRow(r);
                if (row != null && row.LastCellNum > oszlopSzam)
                    oszlopSzam = row.LastCellNum;
            }

            var table = new DataTable(tablenev);
            int elsoAdatSor = sheet.FirstRowNum;
            IRow fejlec = sheet.GetRow(sheet.FirstRowNum);
            for (int c = 0; c < oszlopSzam; c++)
            {
                string nev = "F" + (c + 1);
                if (HasHeader && fejlec != null)
                {
                    object ertek = GetErtek(fejlec.GetCell(c));
                    if (ertek != null && ertek.ToString() != string.Empty && !table.Columns.Contains(ertek.ToString()))
                        nev = ertek.ToString();
                }
                table.Columns.Add(nev, typeof(object));
            }
            if (HasHeader)
                elsoAdatSor++;

            int sorokSzama = Math.Max(1, sheet.LastRowNum - elsoAdatSor + 1);
            for (int r = elsoAdatSor; r <= sheet.LastRowNum; r++)
            {
                IRow row = sheet.GetRow(r);
                if (row != null)
                {
                    var ertekek = new object[oszlopSzam];
                    bool ures = true;
                    for (int c = 0; c < oszlopSzam; c++)
                    {
                        ertekek[c] = GetErtek(row.GetCell(c)) ?? DBNull.Value;
                        if (ertekek[c] != DBNull.Value && ertekek[c].ToString() != string.Empty)
                            ures = false;
                    }
                    if (!ures)
                        table.Rows.Add(ertekek);
                }
                ReadProgress?.Invoke((r - elsoAdatSor + 1) * 100f / sorokSzama);
            }
            return table;
        }

        public void DropTable(string tablenev)
        {
            int index = _workbook.GetSheetIndex(tablenev);
            if (index >= 0)
            {
                _workbook.RemoveSheetAt(index);
                _modositva = true;
            }
        }

        /// <summary>
        /// Creates a sheet for the columns (the keys of oszlopok, in their order) and writes their
        /// names into its first row; AddNewRow then appends the rows.
        /// </summary>
        public bool WriteTable(string tablenev, Dictionary<string, string> oszlopok, out Exception ex)
        {
            ex = null;
            try
            {
                _sheet = _workbook.CreateSheet(string.IsNullOrEmpty(tablenev) ? "export" : tablenev);
                _oszlopok = new List<string>(oszlopok.Keys);
                IRow fejlec = _sheet.CreateRow(0);
                for (int c = 0; c < _oszlopok.Count; c++)
                {
                    fejlec.CreateCell(c).SetCellValue(_oszlopok[c]);
                }
                _modositva = true;
                return true;
            }
            catch (Exception e)
            {
                ex = e;
                return false;
            }
        }

        /// <summary>
        /// Appends the row's values of the columns given to WriteTable, as text.
        /// </summary>
        public bool AddNewRow(DataRow dr, out Exception ex)
        {
            ex = null;
            try
            {
                IRow row = _sheet.CreateRow(_sheet.LastRowNum + 1);
                for (int c = 0; c < _oszlopok.Count; c++)
                {
                    object ertek = dr[_oszlopok[c]];
                    row.CreateCell(c).SetCellValue(ertek == null || ertek == DBNull.Value ? string.Empty : ertek.ToString());
                }
                return true;
            }
            catch (Exception e)
            {
                ex = e;
                return false;
            }
        }

        private void Mentes()
        {
            if (!_modositva)
                return;
            using (var stream = new FileStream(_fileName, FileMode.Create, FileAccess.Write))
            {
                _workbook.Write(stream);
            }
            _modositva = false;
        }

        private static object GetErtek(ICell cell)
        {
            if (cell == null)
                return null;
            CellType tipus = cell.CellType == CellType.Formula ? cell.CachedFormulaResultType : cell.CellType;
            switch (tipus)
            {
                case CellType.String:
                    return cell.StringCellValue;
                case CellType.Numeric:
                    if (DateUtil.IsCellDateFormatted(cell))
                        return cell.DateCellValue;
                    return cell.NumericCellValue;
                case CellType.Boolean:
                    return cell.BooleanCellValue;
                default:
                    return null;
            }
        }

        /// <summary>
        /// The open workbook; closing it writes the changes made through WriteTable, AddNewRow and
        /// DropTable into the file.
        /// </summary>
        public class ExcelKapcsolat : IDisposable
        {
            private readonly ExcelObjektum _excel;

            internal ExcelKapcsolat(ExcelObjektum excel)
            {
                _excel = excel;
            }

            public void Close()
            {
                _excel.Mentes();
            }

            public void Dispose()
            {
                Close();
            }
        }
    }
}
