/*
 * Reads item lists for the ImportTetelekTipusa types from XML, semicolon-separated CSV, XLS or
 * XLSX files into a DataTable, and offers checks of whether a file's first row is a header. Each
 * Load method builds the table and decides its columns. When a header is known, it runs
 * checkMandatoryFields before copying rows and raises ProgressRefresh as it goes. Errors are
 * returned, not thrown: the validation IOException as built, anything else wrapped with the
 * mDocHiba and mHiba texts, and dtAdatok is then null. The HeaderCheck methods swallow errors and
 * answer false.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Data;
using System.Xml;
using Cimiratkitolto.Logic.Common;
using System.IO;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic
{
    public class ImportHelper : INotifyPropertyChanged
    {
        /// <summary>
        /// Selects the header words and mandatory columns that apply. The two partner values share
        /// the "nev" header word and have no mandatory columns.
        /// </summary>
        public enum ImportTetelekTipusa
        {
            Partner = 0,
            NemzetkoziPartner,
            Kuldemeny,
            NemzetkoziKuldemeny
        }

        #region PropertyChaged
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            // Copying the delegate first means a subscriber removed between the null check and the
            // call cannot cause a NullReferenceException.
            PropertyChangedEventHandler handler = PropertyChanged;

            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }
        #endregion
        #region ProgressFrissitEvent

        /// <summary>
        /// Has the same signature as ExportHelper's delegate and reuses its
        /// ProgressFrissitEventArgs, so one handler method can subscribe to both helpers.
        /// </summary>
        public delegate void ProgressFrissitEventHandler(object source, ProgressFrissitEventArgs e);

        public event ProgressFrissitEventHandler ProgressRefresh;

        protected void OnProgressFrissit(int percent)
        {
            ProgressFrissitEventArgs e = new ProgressFrissitEventArgs(percent);

            // Event will be null if there are no subscribers
            if (ProgressRefresh != null)
            {
                // Use the () operator to raise the event.
                ProgressRefresh(this, e);
            }
        }

        #endregion

        /// <summary>
        /// These texts only feed the wrapped error message, which reads "{mDocHiba}!
        /// ({mHiba}:{inner message}; file-&gt;{filename})".
        /// </summary>
        private readonly string mDocHiba = "";
        private readonly string mHiba = "";
        /// <summary>
        /// When false, checkMandatoryFields returns null for every item type, so any column set is
        /// accepted.
        /// </summary>
        private readonly bool _checkMandatoryFields;

        public ImportHelper(string docError, string error, bool checkMandatoryFields)
        {
            mHiba = error;
            mDocHiba = docError;
            _checkMandatoryFields = checkMandatoryFields;

        }



        /// <summary>
        /// Each Mailitem element anywhere in the document becomes a row. Each key of oszlopok
        /// becomes a column and is also the relative path of the child element read for that
        /// column. The mandatory-column check therefore tests the keys of oszlopok, not the file,
        /// and it runs before any node is read.
        /// </summary>
        public Exception LoadfromWCIKImportXML(string filename, Dictionary<string, string> oszlopok, out DataTable dtAdatok, ImportTetelekTipusa importTetelekTipusa)
        {
            Exception result = null;

            try
            {
                List<string> elemLista = oszlopok.Keys.ToList();

                OnProgressFrissit(0);

                dtAdatok = new DataTable("import");
                // FEJLEC is always true for the XML loaders. The CSV and Excel loaders set it to
                // whether a header row was detected, and they tag XLSX tables "XLS" just like XLS
                // ones.
                dtAdatok.ExtendedProperties.Add("FEJLEC", true);
                dtAdatok.ExtendedProperties.Add("TIPUS", "XML");

                //load the document
                XmlDocument doc = new XmlDocument { PreserveWhitespace = true, XmlResolver = null };
                doc.Load(filename);

                //get the rows
                XmlNodeList lhXmlNode_Item = doc.SelectNodes("//Mailitem");

                // A document without any Mailitem element is rejected as a wrong format and
                // wrapped by the catch below.
                if (lhXmlNode_Item != null && lhXmlNode_Item.Count > 0)
                {
                    XmlNodeList nodeList = doc.SelectNodes("//Mailitem");

                    if (nodeList != null)
                    {
                        // Count is already positive here, so databaseNum equals it. The integer
                        // division gives 4 items a step of 25 and 250 items a step of 0, in which
                        // case only the final 100 moves the bar.
                        int databaseNum = (nodeList.Count == 0 ? 1 : nodeList.Count);
                        double step = 100 / databaseNum;
                        double percent = 0;

                        //DataTable columns will be the values for each row - as strings; they never should be increased
                        foreach (string col in elemLista)
                        {
                            dtAdatok.Columns.Add(col);
                        }



                        // A non-null result is thrown into the catch, which returns it unchanged
                        // because result is already set.
                        result = checkMandatoryFields(dtAdatok, importTetelekTipusa);

                        if (result != null)
                        {
                            throw result;
                        }

                        // DataRows

                        foreach (XmlElement node in nodeList)
                        {
                            DataRow dr = dtAdatok.NewRow();
                            foreach (DataColumn column in dtAdatok.Columns)
                            {
                                // A missing child element yields an empty string, so no cell of an
                                // XML import is DBNull.
                                dr[column.ColumnName] = GetXMLNodeValue(node, column.ColumnName);
                            }

                            dtAdatok.Rows.Add(dr);
                            percent += step;
                            OnProgressFrissit((int)percent);
                        }
                    }
                }
                else
                {
                    throw new Exception("Nem megfelelő file formátum!");
                }

                OnProgressFrissit(100);
            }
            catch (Exception exception)
            {
                dtAdatok = null;
                // Only errors other than the validation result are wrapped, and the original is
                // kept as InnerException.
                if (result == null)
                {
                    result = new Exception($"{mDocHiba}! ({mHiba}:{exception.Message}; file->{filename})", exception);
                }
            }

            // Resets the bar to 0 on both paths, right after the 100 of a successful run.
            OnProgressFrissit(0);
            return result;
        }

        /// <summary>
        /// nodeName is evaluated as XPath relative to the element, and an invalid expression ends
        /// in the catch with an empty string, just like a missing node. Line breaks are trimmed
        /// from both ends before spaces. "\n  abc \n" gives "abc", but in "abc\n  " the trailing
        /// spaces shield the newline, so "abc\n" remains. Tabs are never trimmed.
        /// </summary>
        private string GetXMLNodeValue(XmlElement xmlElement, string nodeName, bool trimWhiteSpace = true)
        {
            string result = String.Empty;
            try
            {
                var node = xmlElement.SelectSingleNode(nodeName);

                if (node != null)
                {
                    var val = node.InnerText.Trim('\n', '\r');
                    return trimWhiteSpace ? val.Trim(' ') : val;
                }
            }
            catch
            {
                result = String.Empty;
            }

            return result;
        }

        /// <summary>
        /// Follows the same flow as LoadfromWCIKImportXML, except that the rows are the sor
        /// elements anywhere in the document.
        /// </summary>
        public Exception LoadfromXML(string filename, Dictionary<string, string> oszlopok, out DataTable dtAdatok, ImportTetelekTipusa importTetelekTipusa)
        {
            Exception result = null;

            try
            {
                List<string> elemLista = oszlopok.Keys.ToList();

                OnProgressFrissit(0);

                dtAdatok = new DataTable("import");
                dtAdatok.ExtendedProperties.Add("FEJLEC", true);
                dtAdatok.ExtendedProperties.Add("TIPUS", "XML");

                //load the document
                XmlDocument doc = new XmlDocument { PreserveWhitespace = true, XmlResolver = null };
                doc.Load(filename);

                //get the rows
                XmlNodeList lhXmlNode_Item = doc.SelectNodes("//sor");

                if (lhXmlNode_Item != null && lhXmlNode_Item.Count > 0)
                {
                    XmlNodeList nodeList = doc.SelectNodes("//sor");

                    if (nodeList != null)
                    {
                        int databaseNum = (nodeList.Count == 0 ? 1 : nodeList.Count);
                        double step = 100 / databaseNum;
                        double percent = 0;

                        //DataTable columns will be the values for each row - as strings; they never should be increased
                        foreach (string col in elemLista)
                        {
                            dtAdatok.Columns.Add(col);
                        }



                        result = checkMandatoryFields(dtAdatok, importTetelekTipusa);

                        if (result != null)
                        {
                            throw result;
                        }

                        // DataRows

                        foreach (XmlElement node in nodeList)
                        {
                            DataRow dr = dtAdatok.NewRow();
                            foreach (DataColumn column in dtAdatok.Columns)
                            {
                                dr[column.ColumnName] = GetXMLNodeValue(node, column.ColumnName);
                            }

                            dtAdatok.Rows.Add(dr);
                            percent += step;
                            OnProgressFrissit((int)percent);
                        }
                    }
                }
                else
                {
                    throw new Exception("Nem megfelelő file formátum!");
                }

                OnProgressFrissit(100);
            }
            catch (Exception exception)
            {
                dtAdatok = null;
                if (result == null)
                {
                    result = new Exception($"{mDocHiba}! ({mHiba}:{exception.Message}; file->{filename})", exception);
                }
            }

            OnProgressFrissit(0);
            return result;
        }


        /// <summary>
        /// Reads only the first line, strips apostrophes, commas and double quotes, splits it on
        /// ';' and looks for an exact, case-sensitive field. It wants "tomeg" for Kuldemeny,
        /// "orszag" for NemzetkoziKuldemeny and "nev" for both partner types. For example,
        /// "nev";"iranyitoszam" becomes the fields nev and iranyitoszam and passes for Partner. A
        /// missing file, an empty first line or any read error gives false.
        /// </summary>
        public bool HeaderCheckfromCSV(string filename, ImportTetelekTipusa importTetelekTipusa)
        {
            bool result = false;

            // Reports the fixed points 10, 90 and 100, then resets to 0 whatever the outcome.
            OnProgressFrissit(10);

            try
            {
                //Get the first line of the file
                string lines;
                // Uses the same encoding as LoadfromCSV, so the header and the data are decoded
                // alike.
                using (StreamReader sr = new StreamReader(filename, Encoding.Default))
                {
                    lines = sr.ReadLine();
                    sr.Close();
                }

                OnProgressFrissit(90);

                if (!String.IsNullOrEmpty(lines))
                {
                    lines = lines.Replace("'", "");
                    lines = lines.Replace(",", "");
                    lines = lines.Replace("\"", "");

                    //now split it into columns using the column delimiter
                    string[] firstCols = lines.Split(';');

                    if (importTetelekTipusa == ImportTetelekTipusa.Kuldemeny)
                        result = firstCols.Contains("tomeg");
                    else if (importTetelekTipusa == ImportTetelekTipusa.NemzetkoziKuldemeny)
                        result = firstCols.Contains("orszag");
                    else
                        result = firstCols.Contains("nev");

                }

                OnProgressFrissit(100);
            }
            catch { }

            OnProgressFrissit(0);
            return result;
        }

        /// <summary>
        /// The first line is a header only if one of its fields is "tomeg" or "telepules", whatever
        /// importTetelekTipusa is. So a partner file headed only by "nev" is read as headerless,
        /// and its header line becomes the first data row. With a header, its fields name the
        /// columns and the line is dropped. Without one, each field of the first line gets a
        /// generated column name and every line is data.
        /// </summary>
        public Exception LoadfromCSV(string filename, Dictionary<string, string> oszlopok, out DataTable dtAdatok, ImportTetelekTipusa importTetelekTipusa)
        {
            Exception result = null;
            dtAdatok = new DataTable("import");

            dtAdatok.ExtendedProperties.Add("TIPUS", "CSV");
            try
            {
                OnProgressFrissit(10);

                // An empty file gives an empty list, so ElementAt(0) below throws and the call
                // returns the wrapped error.
                List<String> lineList = File.ReadAllLines(filename, Encoding.Default).ToList();
                double step = 0;
                if (lineList.Count > 0 )
                {
                    // Integer division by the line count, header included. 30 lines give a step of
                    // 3, so 29 data rows move the bar from 10 to 97 before the explicit 100.
                    step = 90 / lineList.Count;
                }
                
                double percent = 10;

                // The header loses apostrophes, commas and double quotes. Data lines lose only
                // apostrophes and double quotes, so commas survive inside values.
                string[] firstCols = lineList.ElementAt<String>(0).Replace("'", "").Replace(",", "").Replace("\"", "").Split(';');
                if (firstCols.Contains("tomeg") || firstCols.Contains("telepules"))
                {
                    dtAdatok.ExtendedProperties.Add("FEJLEC", true);
                    foreach (string col in firstCols)
                    {
                        // A repeated field name makes Columns.Add throw, which ends the import
                        // with the wrapped error.
                        dtAdatok.Columns.Add(col);
                    }

                    // elsö sor kitörlése
                    lineList.Remove(lineList.ElementAt<String>(0));

                    // Validation happens only on this branch, so a headerless file is never
                    // checked for mandatory columns.
                    result = checkMandatoryFields(dtAdatok, importTetelekTipusa);

                    if (result != null)
                    {
                        throw result;
                    }
                }
                else
                {
                    dtAdatok.ExtendedProperties.Add("FEJLEC", false);

                    OszlopnevHelper oszlopnev = new OszlopnevHelper();
                    // The first line fixes the width of a headerless table, and extra fields on
                    // later lines are ignored.
                    for (int i = 0; i < firstCols.Count(); i++)
                    {
                        dtAdatok.Columns.Add(oszlopnev.KovetkezoOszlopNev());
                    }
                }

                foreach (string l in lineList)
                {
                    DataRow dr = dtAdatok.NewRow();
                    // Quotes are removed before splitting, so every ';' separates fields,
                    // including one that stood inside quotes.
                    List<string> rowcols = l.Replace("'", "").Replace("\"", "").Split(";".ToArray()).ToList();

                    for (int col = 0; col < dtAdatok.Columns.Count; col++)
                    {
                        // When a line has fewer fields than there are columns, rowcols[col] throws
                        // for each missing position. The error is logged with the line and column
                        // index, the cell stays DBNull and the row is still added. In a
                        // five-column table, "a;b;c" logs columns 3 and 4. A blank line splits
                        // into one empty field and logs every column after the first.
                        try
                        {
                            String tartalom = rowcols[col];
                            dr[dtAdatok.Columns[col]] = tartalom;
                        }
                        catch (Exception ex)
                        {
                            Logolas.Instance.Error($"Import hiba a következő sornál:\n{l}\nHiba oszlopa: {col}", ex);
                        }

                    }
                    dtAdatok.Rows.Add(dr);
                    percent += step;
                    OnProgressFrissit((int)percent);
                }

                OnProgressFrissit(100);
            }
            catch (Exception exception)
            {
                dtAdatok = null;
                if (result == null)
                {
                    result = new Exception($"{mDocHiba}! ({mHiba}:{exception.Message}; file->{filename})", exception);
                }
            }

            OnProgressFrissit(0);
            return result;
        }

        /// <summary>
        /// Reads the header through ExcelXLSXManager.ReadHeader and scans the cells of its first
        /// row, stopping at the first match. Kuldemeny accepts "tomeg" or "telepules",
        /// NemzetkoziKuldemeny "orszag", and both partner types "nev". Any error, including a
        /// header table without rows, gives false, and the ReadProgress handler is detached on
        /// every path.
        /// </summary>
        public bool HeaderCheckfromXLSX(string filename, ImportTetelekTipusa ImportTetelekTipusa)
        {
            bool result = false;
            ExcelXLSXManager excel = null;
            try
            {
                excel = new ExcelXLSXManager(filename);
                excel.ReadProgress += oexcel_ReadProgress;
                excel.SetHeader(result);

                //Lekérjük a tartalmat
                DataTable dtContent = excel.ReadHeader();

                if (dtContent != null)
                {
                    DataRow drCurrent = dtContent.Rows[0];
                    foreach (DataColumn column in dtContent.Columns)
                    {
                        if (ImportTetelekTipusa == ImportTetelekTipusa.Kuldemeny)
                        {
                            if (drCurrent[column.ColumnName].ToString() == "tomeg" || drCurrent[column.ColumnName].ToString() == "telepules")
                            {
                                result = true;
                            }
                        }
                        else if (ImportTetelekTipusa == ImportTetelekTipusa.NemzetkoziKuldemeny)
                        {
                            if (drCurrent[column.ColumnName].ToString() == "orszag")
                            {
                                result = true;
                            }
                        }
                        else if (ImportTetelekTipusa == ImportTetelekTipusa.Partner)
                        {
                            if (drCurrent[column.ColumnName].ToString() == "nev")
                            {
                                result = true;
                            }
                        }
                        else if (ImportTetelekTipusa == ImportTetelekTipusa.NemzetkoziPartner)
                        {
                            if (drCurrent[column.ColumnName].ToString() == "nev")
                            {
                                result = true;
                            }
                        }

                        if (result)
                            break;
                    }
                }

            }
            catch { }
            finally
            {
                if (excel != null)
                {
                    excel.ReadProgress -= oexcel_ReadProgress;
                }
            }

            OnProgressFrissit(0);
            return result;
        }

        /// <summary>
        /// Reads the whole table through ReadTable with SetHeader(false), then decides on its own
        /// whether the first row is a header. It is one only if a cell equals "tomeg" or
        /// "telepules", for any item type. When ReadTable returns null, both dtAdatok and the
        /// result are null, so callers must test the table as well as the returned exception.
        /// </summary>
        public Exception LoadfromXLSX(string filename, Dictionary<string, string> oszlopok, out DataTable dtAdatok, ImportTetelekTipusa importTetelekTipusa)
        {
            Exception result = null;
            ExcelXLSXManager excel = null;

            dtAdatok = null;
            try
            {
                bool hasHeader = false;
                DataRow drCurrent;

                OnProgressFrissit(0);
                excel = new ExcelXLSXManager(filename);
                excel.ReadProgress += oexcel_ReadProgress;
                excel.SetHeader(hasHeader);

                dtAdatok = null;

                //Lekérjük a tartalmat
                DataTable dtContent = excel.ReadTable();
                if (dtContent != null)
                {
                    // Rows[0] throws on a table without rows, which ends in the wrapped error.
                    drCurrent = dtContent.Rows[0];

                    foreach (DataColumn column in dtContent.Columns)
                    {
                        if (drCurrent[column.ColumnName].ToString() == "tomeg" || drCurrent[column.ColumnName].ToString() == "telepules")
                        {
                            hasHeader = true;
                            break;
                        }

                        if (hasHeader)
                        {
                            break;
                        }
                    }

                    dtAdatok = new DataTable("export");
                    dtAdatok.ExtendedProperties.Add("FEJLEC", hasHeader);
                    dtAdatok.ExtendedProperties.Add("TIPUS", "XLS");

                    if (hasHeader)
                    {
                        // Maps each new column name to its source index, and copying below goes
                        // through this map. Two equal header cells make Columns.Add throw and fail
                        // the import.
                        Dictionary<string, int> columnLink = new Dictionary<string, int>();
                        // végigmegyünk az oszlopokon
                        for (int col = 0; col < dtContent.Columns.Count; col++)
                        {
                            // beszúrjuk az oszlopot a cimkeneve alapján
                            DataColumn ujOszlop = dtAdatok.Columns.Add(drCurrent[col].ToString());
                            columnLink.Add(ujOszlop.ColumnName, col);
                        }

                        result = checkMandatoryFields(dtAdatok, importTetelekTipusa);

                        if (result != null)
                        {
                            throw result;
                        }

                        // Row 0 is the header itself, so copying starts at row 1.
                        for (int row = 1; row < dtContent.Rows.Count; row++)
                        {
                            drCurrent = dtAdatok.NewRow();
                            var drTemp = dtContent.Rows[row];

                            foreach (DataColumn column in dtAdatok.Columns)
                            {
                                drCurrent[column.ColumnName] = drTemp[columnLink[column.ColumnName]];
                            }

                            dtAdatok.Rows.Add(drCurrent);
                        }
                    }
                    else
                    {
                        // ha valamelyik oszlopnevre nem lehetseges hozareferalni, akkor azt kihagyja
                        string mezo = string.Empty;

                        // Without a header, source columns keep the names the reader gave them.
                        // For each one, generated names are added as empty columns until the
                        // generator returns that same name, an empty name or one longer than two
                        // characters, and then the source column is added and linked. For source
                        // columns named with the first and third generated names, the result holds
                        // the first, an empty second and the third.
                        Dictionary<string, int> columnLink = new Dictionary<string, int>();

                        OszlopnevHelper oszlopnev = new OszlopnevHelper();
                        // végigmegyünk az oszlopokon
                        for (int colDT = 0; colDT < dtContent.Columns.Count; colDT++)
                        {
                            mezo = dtContent.Columns[colDT].ColumnName;

                            string elem = null;
                            do
                            {
                                if (!string.IsNullOrEmpty(elem))
                                {
                                    dtAdatok.Columns.Add(elem);
                                }

                                elem = oszlopnev.KovetkezoOszlopNev();
                            }
                            while (!elem.Equals(string.Empty) && elem.Length <= 2 && !elem.Equals(mezo));

                            dtAdatok.Columns.Add(mezo);
                            columnLink.Add(mezo, colDT);
                        }

                        // Every source row is copied, the first one included. Gap columns missing
                        // from columnLink stay DBNull, and this path runs no mandatory-column
                        // check.
                        foreach (DataRow drContent in dtContent.Rows)
                        {
                            drCurrent = dtAdatok.NewRow();

                            foreach (DataColumn column in dtAdatok.Columns)
                            {
                                if (columnLink.ContainsKey(column.ColumnName))
                                {
                                    drCurrent[column.ColumnName] = drContent[columnLink[column.ColumnName]];
                                }
                            }

                            dtAdatok.Rows.Add(drCurrent);
                        }
                    }
                }
                OnProgressFrissit(100);

            }
            catch (Exception exception)
            {
                dtAdatok = null;
                if (result == null)
                {
                    result = new Exception($"{mDocHiba}! ({mHiba}:{exception.Message}; file->{filename})", exception);
                }
            }
            finally
            {
                if (excel != null)
                {
                    // Detaching in finally, whether or not the import succeeded, leaves this
                    // reader holding no reference to the helper.
                    excel.ReadProgress -= oexcel_ReadProgress;
                }
            }
            return result;
        }

        /// <summary>
        /// Lists the workbook's tables through GetSchema and reads only the first one with
        /// HasHeader off. It then scans that table's first row, skipping null and blank cells, for
        /// the same header words as HeaderCheckfromXLSX. Errors give false, and the reader's
        /// connection is closed and disposed in finally.
        /// </summary>
        public bool HeaderCheckfromXLS(string filename, ImportTetelekTipusa ImportTetelekTipusa)
        {
            bool result = false;
            ExcelObjektum oexcel = null;

            try
            {
                DataTable dtHeader = null;
                string tablenev = "";

                oexcel = new ExcelObjektum(filename);
                oexcel.ReadProgress += oexcel_ReadProgress;

                // meg kell keresni a table-t
                dtHeader = oexcel.GetSchema();

                if (dtHeader.Rows.Count > 0)
                {
                    String[] tableneve = new String[dtHeader.Rows.Count];
                    int grow = 0;

                    // csak egyetlen tábla van az Excel Workbookban, annak kell lekérdezni a tartalmát
                    foreach (DataRow row in dtHeader.Rows)
                    {
                        tablenev = row["TABLE_NAME"].ToString();
                        tableneve[grow] = tablenev;
                        grow++;
                    }

                    // Every TABLE_NAME is collected, but only the one the schema lists first is
                    // examined.
                    tablenev = tableneve[0];

                    // beállítjuk, hogy nincs fejléc, hadd olvassa be azt is
                    oexcel.HasHeader = false;

                    //Lekérjük a tartalmat
                    DataTable dtContent = oexcel.ReadTable(tablenev);

                    if (dtContent != null)
                    {
                        // ezzel vizsgálom, hogy valóban van-e fejléc
                        DataRow drCurrent = dtContent.Rows[0];
                        foreach (DataColumn column in dtContent.Columns)
                        {
                            // csak akkor vizsgáljuk, ha letezik olyan objektum
                            if (!drCurrent.IsNull(column))
                            {
                                object lhObject = drCurrent[column.ColumnName];

                                if (lhObject != null)
                                {
                                    string val = lhObject.ToString();

                                    if (!string.IsNullOrWhiteSpace(val))
                                    {
                                        if (ImportTetelekTipusa == ImportTetelekTipusa.Kuldemeny)
                                        {
                                            if (val == "tomeg" || val == "telepules")
                                            {
                                                result = true;
                                            }
                                        }
                                        else if (ImportTetelekTipusa == ImportTetelekTipusa.NemzetkoziKuldemeny)
                                        {
                                            if (val == "orszag")
                                            {
                                                result = true;
                                            }
                                        }
                                        else if (ImportTetelekTipusa == ImportTetelekTipusa.Partner)
                                        {
                                            if (val == "nev")
                                            {
                                                result = true;
                                            }
                                        }
                                        else if (ImportTetelekTipusa == ImportTetelekTipusa.NemzetkoziPartner)
                                        {
                                            if (val == "nev")
                                            {
                                                result = true;
                                            }
                                        }

                                        if (result)
                                            break;
                                    }
                                }
                            }
                        }
                    }
                }

            }
            catch { }
            finally
            {
                if (oexcel != null)
                {
                    oexcel.ReadProgress -= oexcel_ReadProgress;

                    if (oexcel.Connection != null)
                    {
                        oexcel.Connection.Close();
                        oexcel.Connection.Dispose();
                    }
                }
            }

            OnProgressFrissit(0);
            return result;
        }

        /// <summary>
        /// Works like LoadfromXLSX but reads the first schema table through ExcelObjektum, and its
        /// header words depend on the item type. Kuldemeny looks for "tomeg" or "telepules",
        /// NemzetkoziKuldemeny for "tomeg" or "orszag". The result table is named after that table,
        /// and both branches copy cells by position.
        /// </summary>
        public Exception LoadfromXLS(string filename, Dictionary<string, string> oszlopok, out DataTable dtAdatok, ImportTetelekTipusa importTetelekTipusa)
        {
            Exception result = null;
            ExcelObjektum oexcel = null;

            dtAdatok = null;
            try
            {
                OnProgressFrissit(0);

                oexcel = new ExcelObjektum(filename);
                oexcel.ReadProgress += oexcel_ReadProgress;

                bool hasHeader = false;
                string tablenev = "";
                DataRow drCurrent;

                // meg kell keresni a table-t
                dtAdatok = oexcel.GetSchema();

                if (dtAdatok.Rows.Count > 0)
                {
                    String[] tableneve = new String[dtAdatok.Rows.Count];
                    int grow = 0;

                    // csak egyetlen tábla van az Excel Workbookban, annak kell lekérdezni a tartalmát
                    foreach (DataRow row in dtAdatok.Rows)
                    {
                        tablenev = row["TABLE_NAME"].ToString();
                        tableneve[grow] = tablenev;
                        grow++;
                    }

                    tablenev = tableneve[0];

                    // beállítjuk, hogy nincs fejléc, hadd olvassa be azt is
                    hasHeader = false;
                    oexcel.HasHeader = hasHeader;
                    dtAdatok = null;

                    //Lekérjük a tartalmat
                    DataTable dtContent = oexcel.ReadTable(tablenev);

                    if (dtContent != null)
                    {
                        // ezzel vizsgálom, hogy valóban van-e fejléc
                        drCurrent = dtContent.Rows[0];

                        // Partner types match neither branch, so hasHeader stays false and their
                        // first row is always loaded as data.
                        if (importTetelekTipusa == ImportTetelekTipusa.Kuldemeny)
                        {
                            foreach (DataColumn column in dtContent.Columns)
                            {
                                if (drCurrent[column.ColumnName].ToString() == "tomeg" || drCurrent[column.ColumnName].ToString() == "telepules")
                                {
                                    hasHeader = true;
                                    break;
                                }
                            }
                        }
                        else if (importTetelekTipusa == ImportTetelekTipusa.NemzetkoziKuldemeny)
                        {
                            foreach (DataColumn column in dtContent.Columns)
                            {
                                if (drCurrent[column.ColumnName].ToString() == "tomeg" || drCurrent[column.ColumnName].ToString() == "orszag")
                                {
                                    hasHeader = true;
                                    break;
                                }
                            }
                        }

                        dtAdatok = new DataTable(tablenev);
                        dtAdatok.ExtendedProperties.Add("FEJLEC", hasHeader);
                        dtAdatok.ExtendedProperties.Add("TIPUS", "XLS");

                        if (hasHeader)
                        {
                            // végigmegyünk az oszlopokon
                            for (int col = 0; col < dtContent.Columns.Count; col++)
                            {
                                // beszúrjuk az oszlopot a cimkeneve alapján
                                dtAdatok.Columns.Add(drCurrent[col].ToString());
                            }

                            result = checkMandatoryFields(dtAdatok, importTetelekTipusa);

                            if (result != null)
                            {
                                throw result;
                            }

                            // Row 0 is the header, so copying starts at row 1 and column i of the
                            // result takes source column i.
                            for (int row = 1; row < dtContent.Rows.Count; row++)
                            {
                                drCurrent = dtAdatok.NewRow();
                                var drTemp = dtContent.Rows[row];
                                int col = 0;
                                foreach (DataColumn column in dtAdatok.Columns)
                                {
                                    drCurrent[column.ColumnName] = drTemp[col];
                                    col++;
                                }

                                dtAdatok.Rows.Add(drCurrent);
                            }
                        }
                        else
                        {
                            // Each source column gets the next generated name in order, and all
                            // rows, the first included, are copied without validation.
                            OszlopnevHelper oszlopnev = new OszlopnevHelper();
                            // végigmegyünk az oszlopokon
                            for (int col = 0; col < dtContent.Columns.Count; col++)
                            {
                                // beszúrjuk az oszlopot a létezo oszlopnevek alapján
                                dtAdatok.Columns.Add(oszlopnev.KovetkezoOszlopNev());
                            }

                            int currentCol;

                            foreach (DataRow drContent in dtContent.Rows)
                            {
                                drCurrent = dtAdatok.NewRow();
                                currentCol = 0;

                                foreach (DataColumn column in dtAdatok.Columns)
                                {
                                    drCurrent[column.ColumnName] = drContent[currentCol];
                                    currentCol++;
                                }

                                dtAdatok.Rows.Add(drCurrent);
                            }
                        }
                    }
                }
                OnProgressFrissit(100);
            }
            catch (Exception exception)
            {
                dtAdatok = null;
                if (result == null)
                {
                    result = new Exception($"{mDocHiba}! ({mHiba}:{exception.Message}; file->{filename})", exception);
                }
            }
            finally
            {
                if (oexcel != null)
                {
                    // Runs on every path, including validation failures thrown above, so the
                    // connection is always closed here.
                    oexcel.ReadProgress -= oexcel_ReadProgress;
                    if (oexcel.Connection != null)
                    {
                        oexcel.Connection.Close();
                        oexcel.Connection.Dispose();
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Collects the names of missing mandatory columns into a comma-separated list. Kuldemeny
        /// needs tomeg, nev, iranyitoszam and szolgaltatasok. NemzetkoziKuldemeny needs tomeg, nev,
        /// orszag, telepules and kulonszolgaltatasok, and other types need nothing. A Kuldemeny
        /// table holding only nev and tomeg yields "iranyitoszam,szolgaltatasok". Only column names
        /// are checked, never cell contents, and null is returned when nothing is missing.
        /// </summary>
        private Exception checkMandatoryFields(DataTable dt, ImportTetelekTipusa importTetelekTipusa)
        {
            string localizedColumns = string.Empty;

            switch (importTetelekTipusa)
            {
                case ImportTetelekTipusa.Kuldemeny:
                    if (_checkMandatoryFields)
                    {
                        if (!dt.Columns.Contains("tomeg"))
                        {
                            // The first missing name is added bare and later ones with a leading
                            // comma, so the list never starts with a comma.
                            localizedColumns += string.IsNullOrEmpty(localizedColumns) ? "tomeg" : ",tomeg";
                        }

                        if (!dt.Columns.Contains("nev"))
                        {
                            localizedColumns += string.IsNullOrEmpty(localizedColumns) ? "nev" : ",nev";
                        }

                        if (!dt.Columns.Contains("iranyitoszam"))
                        {
                            localizedColumns += string.IsNullOrEmpty(localizedColumns) ? "iranyitoszam" : ",iranyitoszam";
                        }

                        if (!dt.Columns.Contains("szolgaltatasok"))
                        {
                            localizedColumns += string.IsNullOrEmpty(localizedColumns) ? "szolgaltatasok" : ",szolgaltatasok";
                        }
                    }
                    break;

                case ImportTetelekTipusa.NemzetkoziKuldemeny:
                    if (_checkMandatoryFields)
                    {
                        if (!dt.Columns.Contains("tomeg"))
                        {
                            localizedColumns += string.IsNullOrEmpty(localizedColumns) ? "tomeg" : ",tomeg";
                        }

                        if (!dt.Columns.Contains("nev"))
                        {
                            localizedColumns += string.IsNullOrEmpty(localizedColumns) ? "nev" : ",nev";
                        }

                        if (!dt.Columns.Contains("orszag"))
                        {
                            localizedColumns += string.IsNullOrEmpty(localizedColumns) ? "orszag" : ",orszag";
                        }

                        if (!dt.Columns.Contains("telepules"))
                        {
                            localizedColumns += string.IsNullOrEmpty(localizedColumns) ? "telepules" : ",telepules";
                        }

                        if (!dt.Columns.Contains("kulonszolgaltatasok"))
                        {
                            localizedColumns += string.IsNullOrEmpty(localizedColumns) ? "kulonszolgaltatasok" : ",kulonszolgaltatasok";
                        }

                    }
                    break;
            }

            if (string.IsNullOrEmpty(localizedColumns))
            {
                return null;
            }

            // The localized ERVENYTELEN_ADATSZERKEZET text is used as a format string with the
            // list as argument {0}. Callers throw the returned IOException themselves.
            return new IOException(String.Format(Lokalizacio.Instance.GetUIString("ERVENYTELEN_ADATSZERKEZET"), localizedColumns));
        }

        /// <summary>
        /// Excel readers report float percentages, and the cast truncates, so 49.9 is forwarded as
        /// 49.
        /// </summary>
        private void oexcel_ReadProgress(float percentage)
        {
            OnProgressFrissit((int)percentage);
        }
    }
}
