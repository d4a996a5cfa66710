using System;

namespace SetupHelper
{
    internal class Migracio_7_14_1_9 : Migracio
    {
        /// <summary>
        /// The tokens |CIMZETT|, |TEXT| and |TABLE| are kept as literal text in the stored value,
        /// and nothing here substitutes them.
        /// </summary>
        private const string emailBodyText =
            "<!DOCTYPE html PUBLIC \"-//W3C//DTD XHTML 1.1//EN\" \"http://www.w3.org/TR/xhtml11/DTD/xhtml11.dtd\"><html xmlns=\"http://www.w3.org/1999/xhtml\" ><head><meta content=\"text/html; charset=utf-8\" http-equiv=\"Content-Type\">" +
            "   <style type=\"text/css\">" +
            "p.MsoNormal" +
            "\t{margin-bottom:.0001pt;" +
            "\tfont-size:11.0pt;" +
            "\tfont-family:\"Calibri\",\"sans-serif\";" +
            "\t        margin-left: 0cm;" +
            "            margin-right: 0cm;" +
            "            margin-top: 0cm;" +
            "        }" +
            "        .style1" +
            "        {" +
            "              width: 152px;" +
            "          }" +
            "          .style4" +
            "          {" +
            "              width: 193px;" +
            "          }" +
            "          .style5" +
            "          {" +
            "              width: 130px;" +
            "          }" +
            "          .style6" +
            "          {" +
            "              width: 142px;" +
            "          }" +
            "    </style></head><body> " +
            "<div style=\"width:100%;\">" +
            "    <div  style=\" text-align:left;width:90%;white-space:pre-line; float:left;vertical-align:top ;\" >" +
            "    <span style=\"min-height:40px;width:80%;max-width:40px; white-space:pre-line; vertical-align:top;\">" +
            "        Tisztelt&nbsp; |CIMZETT|!" +
            "        <br />          |TEXT|    </span>      <br />    <div>     Az Ön küldeményeit a feladást követően az DALVORIX szállítja.<br /><br />Küldeménye(i) felől – szükség esetén - az alábbi elérhetőségeken érdeklődhet:<br /><br /><div >Telefonon: +36-40-31-32-33 (munkanapokon 08:00 – 19:00 között)<br /><br />E-mailben: ugyfelszolgalat@posta.hu<br /><br /></div>A küldemény a feladás után  nyomonkövethető a <a href=\"http://posta.hu/ugyfelszolgalat/nyomkovetes\">http://posta.hu/ugyfelszolgalat/nyomkovetes</a>oldalon és a lenti küldeményazonosító(k)ra kattintva." +
            "    </div>" +
            "    <div>" +
            "         |TABLE|    </div>   </div>          </div></body></html>";

        public Migracio_7_14_1_9(string globalDbFilePath) : base(globalDbFilePath)
        {
        }

        public override string CelVerzio => "7.14.1.9";

        protected override string Migralj()
        {
            // Putting the constant inside a quoted SQL literal only works while it holds no single
            // quote character. An UPDATE that matches no row raises no error, so Migralj returns
            // an empty string and the base class logs success either way.
            base.execSqliteCommand($"update Beallitasok set ertek='{emailBodyText}' where kulcs = 'TEBEALLPOSTA_TEMPLATE'");
            return "";
        }
    }
}
