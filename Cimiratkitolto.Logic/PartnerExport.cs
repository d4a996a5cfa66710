using System;
using System.Collections.Generic;
using System.Data;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Saves partner tables to files; each method returns the error as an Exception instead of
    /// throwing, null on success.
    /// </summary>
    public class PartnerExport
    {
        // Delegates value
        public delegate void ProgressFrissitEventHandler(object source, ProgressFrissitEventArgs e);

        /// <summary>
        /// Progress from the helper is forwarded to ProgressFrissit.
        /// </summary>
        private readonly ExportHelper exportHelper;
        private readonly string mDocHiba = "";
        private readonly string mHiba = "";

        /// <summary>
        /// Status bar progress változását lehet vele kezelni
        /// </summary>
        public event ProgressFrissitEventHandler ProgressFrissit;


        public PartnerExport(string docError, string error)
        {
            this.mHiba = error;
            this.mDocHiba = docError;

            exportHelper = new ExportHelper();
            exportHelper.ProgressRefresh += ExportHelperProgressRefresh;
        }

        private void ExportHelperProgressRefresh(object source, ProgressFrissitEventArgs e)
        {
            this.OnProgressFrissit(e.iPercent);
        }

        /// <summary>
        /// Unsubscribes from the helper's progress event; call when done so the helper no longer
        /// holds this instance.
        /// </summary>
        public void Felszabadit()
        {
            exportHelper.ProgressRefresh -= ExportHelperProgressRefresh;
        }

        /// <summary>
        /// Status bar ProgressBar-jának változása
        /// </summary>
        /// <param name="percent"></param>
        protected void OnProgressFrissit(int percent)
        {
            ProgressFrissitEventArgs e = new ProgressFrissitEventArgs(percent);
            ProgressFrissit?.Invoke(this, e);
        }

        /// <summary>
        /// Csv mentés partner exporthoz, ebben az esetben a gyökérelemet egyes részegységek hozzáadják igény szerint
        /// </summary>
        /// <param name="adatok">Mentendő adat</param>
        /// <param name="filenev">Teljes elérési út, kiterjesztéssel</param>
        /// <param name="oszlopok">Megjelenítendő mezők Dictionary-ben, belső név és listázási név</param>
        public Exception PartnerMentesCSV(DataTable adatok, string filenev, Dictionary<string, string> oszlopok)
        {
            Exception vException = null;
            try
            {
                exportHelper.SaveToCSV(adatok, filenev, oszlopok);
            }
            catch (Exception ex)
            {
                // Wraps the error as "docError! (error:message)" and keeps the original as the
                // inner exception.
                vException = new Exception(string.Format("{0}! ({1}:{2})", mDocHiba, mHiba, ex.Message), ex);
            }
            return vException;
        }

        /// <summary>
        /// XML mentés partner exporthoz, ebben az esetben a gyökérelemet egyes részegységek hozzáadják igény szerint
        /// </summary>
        /// <param name="adatok">Mentendő adat</param>
        /// <param name="filenev">Teljes elérési út, kiterjesztéssel</param>
        /// <param name="oszlopok">Megjelenítendő mezők Dictionary-ben, belső név és listázási név</param>
        public Exception PartnerMentesXML(DataTable adatok, string filenev, Dictionary<string, string> oszlopok)
        {
            Exception vRetval = null;
            try
            {
                exportHelper.SaveToXML(adatok, filenev, oszlopok, "<adatok/>", "partner");
            }
            catch (Exception ex)
            {
                vRetval = new Exception(string.Format("{0}! ({1}:{2})", mDocHiba, mHiba, ex.Message), ex); ;
            }

            return vRetval;
        }

        /// <summary>
        /// XLS mentés partner exporthoz, ebben az esetben 2007 utáni xls megjeleníthető adatok
        /// </summary>
        /// <param name="adatok">Mentendő adat</param>
        /// <param name="filenev">Teljes elérési út, kiterjesztéssel</param>
        /// <param name="oszlopok">Megjelenítendő mezők Dictionary-ben, belső név és listázási név</param>
        public Exception PartnerMentesXLS(DataTable adatok, string filenev, Dictionary<string, string> oszlopok)
        {
            Exception vRetValue = null;
            try
            {
                // The helper reports its failure through the out parameter; it is wrapped the same
                // way, and the catch stores the wrapped one.
                exportHelper.SaveToXLS(adatok, filenev, oszlopok, out vRetValue);
                if (vRetValue != null)
                    throw new Exception(string.Format("{0}! ({1}:{2})", mDocHiba, mHiba, vRetValue.Message), vRetValue);
            }
            catch (Exception ex)
            {
                vRetValue = ex;
            }

            return vRetValue;
        }

        /// <summary>
        /// XLS mentés partner exporthoz, ebben az esetben 2007 utáni xls megjeleníthető adatok
        /// </summary>
        /// <param name="adatok">Mentendő adat</param>
        /// <param name="filenev">Teljes elérési út, kiterjesztéssel</param>
        /// <param name="oszlopok">Megjelenítendő mezők Dictionary-ben, belső név és listázási név</param>
        public Exception PartnerMentesXLSX(DataTable adatok, string filenev, Dictionary<string, string> oszlopok)
        {
            Exception vRetValue = null;
            try
            {
                // Same as XLS: an error from the out parameter is wrapped, thrown and caught so
                // one Exception comes back.
                exportHelper.SaveToXLSX(adatok, filenev, oszlopok, out vRetValue);
                if (vRetValue != null)
                    throw new Exception(string.Format("{0}! ({1}:{2})", mDocHiba, mHiba, vRetValue.Message), vRetValue);
            }
            catch (Exception ex)
            {
                vRetValue = ex;
            }

            return vRetValue;
        }
    }
}
