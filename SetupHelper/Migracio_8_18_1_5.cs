/*
 * Replaces the stored value of the TEBEALLPOSTA_TEMPLATE setting in Beallitasok with a fixed HTML
 * e-mail body. The body keeps the pipe-delimited markers |CIMZETT|, |TEXT| and |TABLE| as literal
 * text, and this code does not substitute them.
 */
using System;
using System.Data.SQLite;

namespace SetupHelper
{
    class Migracio_8_18_1_5 : Migracio
    {
        public Migracio_8_18_1_5(string globalDbFilePath) : base(globalDbFilePath) { }
        public override string CelVerzio => "8.18.1.5";


        protected override string Migralj()
        {
            // In this verbatim string each doubled quote becomes one double quote in the stored
            // HTML. The text has no single quotes, and any single quote added later would end the
            // SQL literal on the next line early, so it would have to be doubled.
            string emailBodyText = @"<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.1//EN"" ""http://www.w3.org/TR/xhtml11/DTD/xhtml11.dtd""><html xmlns=""http://www.w3.org/1999/xhtml"" ><head><meta content=""text/html; charset=utf-8"" http-equiv=""Content-Type"">   <style type=""text/css"">p.MsoNormal	{margin-bottom:.0001pt;	font-size:11.0pt;	font-family:""Calibri"",""sans-serif"";	        margin-left: 0cm;            margin-right: 0cm;            margin-top: 0cm;        }        .style1        {              width: 152px;          }          .style4          {              width: 193px;          }          .style5          {              width: 130px;          }          .style6          {              width: 142px;          }    </style></head><body> <div style=""width:100%;"">    <div  style="" text-align:left;width:90%;white-space:pre-line; float:left;vertical-align:top ;"" >    <span style=""min-height:40px;width:80%;max-width:40px; white-space:pre-line; vertical-align:top;"">        Tisztelt&nbsp; |CIMZETT|!        <br />          |TEXT|    </span>      <br />    <div>     Az Ön küldeményeit a feladást követően az DALVORIX szállítja.<br />Küldeménye(i) felől – szükség esetén – a Magyar Posta<a href=""https://www.posta.hu/ugyfelszolgalat""> ügyfélszolgálatán</a> érdeklődhet.<br />A küldemény a feladás után  nyomonkövethető a <a href=""https://posta.hu/ugyfelszolgalat/nyomkovetes"">https://posta.hu/ugyfelszolgalat/nyomkovetes</a> oldalon és a lenti küldeményazonosító(k)ra kattintva.<br/><div>         |TABLE|    </div>   </div>          </div></body></html>";
            // This is an UPDATE only, so if no row has this kulcs, nothing changes and no row is
            // created.
            execSqliteCommand($@"update Beallitasok set ertek='{emailBodyText}' where kulcs = 'TEBEALLPOSTA_TEMPLATE'");
            // The empty string is returned once the single update has run.
            return "";
        }
    }
}
