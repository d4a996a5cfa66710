/*
 * Saves a DataTable to CSV, XML, XLS or XLSX through a shared ExportHelper, and reports any
 * failure as a returned Exception instead of letting it propagate. The constructor subscribes to
 * the helper's progress event and re-raises each percentage through this class's own
 * ProgressFrissit event. Felszabadit removes that subscription. Failures are reported as "docError
 * (error:message)", built from the two strings given to the constructor, with the original
 * exception kept as the inner exception. A null return means the helper neither threw nor reported
 * an error.
 */
using Cimiratkitolto.DataRepository;
using System;
using System.Collections.Generic;

namespace Cimiratkitolto.Logic
{

    public class KuldemenyExp
    {
        #region Adatok

        #endregion

        #region Member variables

        /// <summary>
        /// One helper is created per instance and used by all four save methods, so their progress
        /// reports all arrive through the same handler.
        /// </summary>
        private readonly ExportHelper mExport;

        /// <summary>
        /// Both strings start empty and are replaced in the constructor; they only serve as the
        /// prefix of error messages.
        /// </summary>
        private readonly string mDocHiba = "";
        private readonly string mHiba = "";

        #endregion

        #region Properties
        #endregion

        #region Constructors
        public KuldemenyExp(string docError, string error)
        {
            mHiba = error;
            mDocHiba = docError;

            mExport = new ExportHelper();
            // The helper holds a reference back to this object through this subscription until
            // Felszabadit is called.
            mExport.ProgressRefresh += new ExportHelper.ProgressFrissitEventHandler(mExport_ProgressRefresh);
        }
        #endregion

        void mExport_ProgressRefresh(object source, ProgressFrissitEventArgs e)
        {
            // Only the percentage is passed on; a new event args object is built for this class's
            // listeners rather than forwarding e.
            OnProgressFrissit(e.iPercent);
        }

        /// <summary>
        /// Objektum felszabadítása
        /// </summary>
        public void Felszabadit()
        {
            mExport.ProgressRefresh -= mExport_ProgressRefresh;
        }

        public delegate void ProgressFrissitEventHandler(object source, ProgressFrissitEventArgs e);
        public event ProgressFrissitEventHandler ProgressFrissit;

        protected void OnProgressFrissit(int percent)
        {
            ProgressFrissitEventArgs tmp = new ProgressFrissitEventArgs(percent);
            // Without listeners, the progress update is simply dropped.
            if (ProgressFrissit != null)
            {
                ProgressFrissit(this, tmp);
            }
        }

        
        /// <summary>
        /// CSV-be mentés eljárás
        /// </summary>
        /// <param name="filenev">Fájl útvonala és neve</param>
        /// <param name="dtAdatok">Adatok datatableben</param>
        /// <param name="oszlopok">Elemek (oszlopok) - oszlopnév, mező név a datatable-ben</param>
        /// <returns></returns>
        public Exception MentesCSV(System.Data.DataTable dtAdatok, string filenev, Dictionary<string, string> oszlopok)
        {
            Exception exc = null;

            try
            {
                mExport.SaveToCSV(dtAdatok, filenev, oszlopok);
            }
            catch (Exception ex)
            {
                // For example, docError "Export failed", error "CSV" and ex.Message "Access
                // denied" give "Export failed (CSV:Access denied)".
                exc = new Exception(string.Format("{0} ({1}:{2})", mDocHiba, mHiba, ex.Message), ex);
            }

            return exc;
        }

        /// <summary>
        /// XML-be mentés eljárás
        /// </summary>
        /// <param name="filenev">Fájl útvonala és neve</param>
        /// <param name="dtAdatok">Adatok datatableben</param>
        /// <param name="oszlopok">Elemek (oszlopok) - oszlopnév, mező név a datatable-ben</param>
        /// <returns></returns>
        public Exception MentesXML(System.Data.DataTable dtAdatok, string filenev, System.Collections.Generic.Dictionary<string, string> oszlopok)
        {
            Exception exc = null;

            try
            {
                // The two string literals are passed unchanged to SaveToXML; how it uses them is
                // decided by ExportHelper.
                mExport.SaveToXML(dtAdatok, filenev, oszlopok, "<export/>", "sor");
            }
            catch (Exception ex)
            {
                exc = new Exception(string.Format("{0} ({1}:{2})", mDocHiba, mHiba, ex.Message), ex);
            }

            return exc;
        }

        /// <summary>
        /// Mentés XLS-be
        /// </summary>
        /// <param name="filenev">Fájl útvonala és neve</param>
        /// <param name="dtAdatok">Adatok datatableben</param>
        /// <param name="oszlopok">Elemek (oszlopok) - oszlopnév, mező név a datatable-ben</param>
        /// <returns></returns>
        public Exception MentesXLS(System.Data.DataTable dtAdatok, string filenev, System.Collections.Generic.Dictionary<string, string> oszlopok)
        {
            Exception exc = null;

            try
            {
                // SaveToXLS can report an error through its out parameter. Such an error is
                // wrapped with the prefix and thrown, so the catch below stores it in exc and
                // returns it.
                mExport.SaveToXLS(dtAdatok, filenev, oszlopok, out exc);
                if (exc != null)
                {
                    throw new Exception(string.Format("{0} ({1}:{2})", mDocHiba, mHiba, exc.Message), exc);
                }
            }
            catch (Exception ex)
            {
                // An exception thrown directly by SaveToXLS is returned as it is, without the
                // prefix added above.
                exc = ex;
            }

            return exc;
        }

        /// <summary>
        /// Mentés XLSX-be
        /// </summary>
        /// <param name="filenev">Fájl útvonala és neve</param>
        /// <param name="dtAdatok">Adatok datatableben</param>
        /// <param name="oszlopok">Elemek (oszlopok) - oszlopnév, mező név a datatable-ben</param>
        /// <returns></returns>
        public Exception MentesXLSX(System.Data.DataTable dtAdatok, string filenev, System.Collections.Generic.Dictionary<string, string> oszlopok)
        {
            Exception exc = null;

            try
            {
                // This follows the XLS pattern: an error from the out parameter gets the prefix,
                // while an exception thrown by SaveToXLSX is returned unchanged.
                mExport.SaveToXLSX(dtAdatok, filenev, oszlopok, out exc);
                if (exc != null)
                {
                    throw new Exception(string.Format("{0} ({1}:{2})", mDocHiba, mHiba, exc.Message), exc);
                }
            }
            catch (Exception ex)
            {
                exc = ex;
            }

            return exc;
        }
    }
}
