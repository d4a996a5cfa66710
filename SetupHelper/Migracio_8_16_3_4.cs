/*
 * Overwrites one stored setting, the HTML e-mail template under key TEBEALLPOSTA_TEMPLATE in the
 * Beallitasok table, as the migration step whose target version is 8.16.3.4. The class passes the
 * global database path to the base Migracio constructor and supplies only the version string and
 * the body of Migralj, which builds one UPDATE statement from the constant template and runs it
 * through execSqliteCommand.
 */
using System.Data.OleDb;
using System.Data.SqlServerCe;
using System.Data.SqlClient;
using System;


namespace SetupHelper
{
    class Migracio_8_16_3_4 : Migracio
    {
        public Migracio_8_16_3_4(string globalDbFilePath)
            : base(globalDbFilePath)
        {
        }

        public override string CelVerzio
        {
            get
            {
                return "8.16.3.4";
            }
        }

        /// <summary>
        /// Full XHTML page stored verbatim as the setting value, with the pipe-delimited markers
        /// |CIMZETT|, |TEXT| and |TABLE| kept as literal text. It is spliced between single quotes
        /// in the SQL, so it must contain no apostrophe, or the statement would end early.
        /// </summary>
        private const string emailBodyText = "<!DOCTYPE html PUBLIC \"-//W3C//DTD XHTML 1.1//EN\" \"http://www.w3.org/TR/xhtml11/DTD/xhtml11.dtd\"><html xmlns=\"http://www.w3.org/1999/xhtml\" ><head><meta content=\"text/html; charset=utf-8\" http-equiv=\"Content-Type\">   <style type=\"text/css\">p.MsoNormal\t{margin-bottom:.0001pt;\tfont-size:11.0pt;\tfont-family:\"Calibri\",\"sans-serif\";\t        margin-left: 0cm;            margin-right: 0cm;            margin-top: 0cm;        }        .style1        {              width: 152px;          }          .style4          {              width: 193px;          }          .style5          {              width: 130px;          }          .style6          {              width: 142px;          }    </style></head><body> <div style=\"width:100%;\">    <div  style=\" text-align:left;width:90%;white-space:pre-line; float:left;vertical-align:top ;\" >    <span style=\"min-height:40px;width:80%;max-width:40px; white-space:pre-line; vertical-align:top;\">        Tisztelt&nbsp; |CIMZETT|!        <br />          |TEXT|    </span>      <br />    <div>     Az Ön küldeményeit a feladást követően az DALVORIX szállítja.<br /><br />Küldeménye(i) felől – szükség esetén - az alábbi elérhetőségeken érdeklődhet:<br /><br /><div >Telefonon: +36 (1) 767-8272 / 1. menüpont (munkanapokon 08:00 – 19:00 között)<br /><br />E-mailben: ugyfelszolgalat@posta.hu<br /><br /></div>A küldemény a feladás után  nyomonkövethető a <a href=\"http://posta.hu/ugyfelszolgalat/nyomkovetes\">http://posta.hu/ugyfelszolgalat/nyomkovetes</a>oldalon és a lenti küldeményazonosító(k)ra kattintva.    </div>    <div>         |TABLE|    </div>   </div>          </div></body></html>";
        
        protected override string Migralj()
        {
            // The WHERE clause only changes an existing row: if no Beallitasok row has this key,
            // zero rows are updated and none is created.
            execSqliteCommand("update Beallitasok set ertek='" + emailBodyText + "' where kulcs = 'TEBEALLPOSTA_TEMPLATE'");
            return "";
        }
    }
}
