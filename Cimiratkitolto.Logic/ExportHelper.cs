/*
 * Writes the rows of a DataTable to a semicolon-separated CSV file, an XML file, an XLS workbook
 * through ExcelObjektum, or an XLSX workbook through ExcelXLSXManager. Each Save method takes its
 * column names from the keys of oszlopok and walks the rows in order. After every row it raises
 * ProgressRefresh with a whole percentage, and it sends a final 100. The XLS and XLSX savers
 * report failure through an out Exception, while the CSV and XML savers let exceptions propagate
 * to the caller. ProgressFrissitEventArgs carries the percentage to subscribers.
 */
using Cimiratkitolto.Logic.Common;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.IO;
using System.Text;
using System.Xml;
using System.ServiceModel;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic
{
    #region TulajdonsagValtozasEreje

    public class ExportHelper
    {
        public delegate void ProgressFrissitEventHandler(object source, ProgressFrissitEventArgs e);

        public event ProgressFrissitEventHandler ProgressRefresh;

        /// <summary>
        /// Subscribers run synchronously on the calling thread, and the percentage is dropped when
        /// no one listens.
        /// </summary>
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

        /// <summary>
        /// Creates or overwrites filenev even when dtAdatok is null or empty, and in that case the
        /// file stays empty. Otherwise the first line lists every key of oszlopok in double quotes
        /// joined by ';', and each row follows with the value under each key in the same order,
        /// encoded as UTF-8.
        /// </summary>
        public void SaveToCSV(DataTable dtAdatok, string filenev, Dictionary<string, string> oszlopok)
        {

            using (FileStream fs = new FileStream(filenev, FileMode.Create))   //overwrite file
            {

                StreamWriter sw = new StreamWriter(fs, Encoding.UTF8);

                if (dtAdatok != null)
                {
                    if (dtAdatok.Rows.Count != 0)
                    {
                        // 100 / Rows.Count is integer division. With 3 rows the step is 33, so the
                        // loop reports 33, 66 and 99, and the explicit 100 after the loop
                        // completes the bar. Above 100 rows the step is 0, so only the first 0 and
                        // the last 100 are reported.
                        double step = 100 / dtAdatok.Rows.Count;
                        double percent = 0;
                        OnProgressFrissit((int)percent);

                        string separator = "";
                        StringBuilder sb = new StringBuilder();

                        // The separator is empty for the first key and becomes ';' once the
                        // builder holds text, so no line starts or ends with a separator.
                        foreach (KeyValuePair<string, string> cellPair in oszlopok)
                        {
                            if (sb.Length > 0)
                            {
                                if (separator != ";")
                                {
                                    separator = ";";
                                }
                            }
                            sb.AppendFormat("{0}\"{1}\"", separator, cellPair.Key);
                        }

                        // With no keys in oszlopok the header is empty and no data rows are
                        // written either.
                        if (sb.Length > 0)
                        {
                            sw.WriteLine(sb.ToString());

                            // Now write all the rows.
                            foreach (DataRow dr in dtAdatok.Rows)
                            {
                                // The separator must go back to empty here, or every data line
                                // after the header would begin with ';'.
                                sb.Clear();
                                separator = "";
                                foreach (KeyValuePair<string, string> cellPair in oszlopok)
                                {
                                    if (sb.Length > 0)
                                    {
                                        if (separator != ";")
                                        {
                                            separator = ";";
                                        }
                                    }
                                    // A DBNull cell is formatted as an empty string, so it appears
                                    // as a pair of quotes.
                                    sb.AppendFormat("{0}\"{1}\"", separator, dr[cellPair.Key]);
                                }
                                sw.WriteLine(sb.ToString());
                                percent += step;
                                OnProgressFrissit((int)percent);
                            }

                            OnProgressFrissit(100);
                        }
                    }
                }

                sw.Flush();
                sw.Close();
                fs.Close();
            }
        }

        /// <summary>
        /// gyoker must be complete markup for the root element, for example "&lt;adatok/&gt;",
        /// because it is appended to the declaration and parsed by LoadXml. Each row becomes a
        /// child named element, holding one child per key of oszlopok with the cell text. filenev
        /// is not written at all when dtAdatok is null or has no rows.
        /// </summary>
        public void SaveToXML(DataTable dtAdatok, string filenev, Dictionary<string, string> oszlopok, string gyoker, string element)
        {
            //create the xml document containe
            XmlDocument doc = new XmlDocument();
            doc.LoadXml("<?xml version=\"1.0\" encoding=\"utf-8\"?>" + gyoker);

            //load the the document
            XmlElement root = doc.DocumentElement;

            if (dtAdatok != null)
            {
                if (dtAdatok.Rows.Count != 0)
                {
                    double step = 100 / dtAdatok.Rows.Count;
                    string tartalom = "";
                    double percent = 0;
                    OnProgressFrissit((int)percent);

                    foreach (DataRow dr in dtAdatok.Rows)
                    {
                        XmlElement elem = doc.CreateElement(element);
                        root.AppendChild(elem);

                        foreach (KeyValuePair<string, string> col in oszlopok)
                        {
                            XmlElement cellelement = doc.CreateElement(col.Key);

                            // Any value other than DBNull is cast to string, so the listed columns
                            // must hold strings or an InvalidCastException leaves this method.
                            if (dr[col.Key].GetType() == typeof(System.DBNull))
                            {
                                tartalom = "";
                            }
                            else
                            {
                                tartalom = (string)dr[col.Key];
                            }

                            cellelement.InnerText = tartalom;
                            elem.AppendChild(cellelement);

                        }

                        percent += step;
                        OnProgressFrissit((int)percent);
                    }

                    doc.Save(filenev);
                    OnProgressFrissit(100);
                }
            }

        }

        /// <summary>
        /// Removes every table that the workbook schema lists, then creates one named after
        /// dtAdatok.TableName with the oszlopok columns and adds the rows one by one. A false
        /// result from WriteTable or AddNewRow stops the method at once, with that call's error
        /// left in ex.
        /// </summary>
        public void SaveToXLS(DataTable dtAdatok, string filenev, Dictionary<string, string> oszlopok, out Exception ex)
        {
            ex = null;

            // töröljük a létezö munkalapokat
            DataTable dt = null;
            ExcelObjektum oexcel = new ExcelObjektum(filenev);
            dt = oexcel.GetSchema();
            if (dt.Rows.Count > 0)
            {
                String tablenev = "";

                foreach (DataRow row in dt.Rows)
                {
                    tablenev = row["TABLE_NAME"].ToString();
                    oexcel.DropTable(tablenev);
                }
            }

            // létrehozzuk az új munkalapot
            if (oexcel.WriteTable(dtAdatok.TableName, oszlopok, out ex))
            {
                if (dtAdatok != null)
                {
                    if (dtAdatok.Rows.Count != 0)
                    {
                        double step = 100 / dtAdatok.Rows.Count;
                        double percent = 0;
                        OnProgressFrissit((int)percent);

                        foreach (DataRow dr in dtAdatok.Rows)
                        {
                            if (oexcel.AddNewRow(dr, out ex))
                            {
                                percent += step;
                                OnProgressFrissit((int)percent);

                                continue;
                            }
                            else
                            {
                                return;
                            }
                        }

                        OnProgressFrissit(100);
                    }
                }
            }
            else
            {
                return;
            }

            //disconnect from the woorkbook
            oexcel.Connection.Close();
        }

        /// <summary>
        /// ExcelXLSXManager.WriteTable does all the work, and its WriteProgress events are relayed
        /// as ProgressRefresh.
        /// </summary>
        public void SaveToXLSX(DataTable dtAdatok, string filenev, Dictionary<string, string> oszlopok, out Exception ex)
        {
            ex = null;

            // létrehozzuk az új munkalapot
            ExcelXLSXManager oexcel = new ExcelXLSXManager(filenev);
            oexcel.WriteProgress += oexcel_WriteProgress;
            oexcel.WriteTable(dtAdatok, oszlopok, out ex);
        }

        /// <summary>
        /// The cast truncates, so 99.9 is reported as 99.
        /// </summary>
        private void oexcel_WriteProgress(float percentage)
        {
            OnProgressFrissit((int)percentage);
        }

    }

    public class ProgressFrissitEventArgs : EventArgs
    {
        public int iPercent;
        public ProgressFrissitEventArgs(int percent)
        {
            iPercent = percent;
        }
    }

    #endregion
}
