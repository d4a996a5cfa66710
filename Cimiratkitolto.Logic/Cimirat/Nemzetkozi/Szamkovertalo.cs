/*
 * Spells a decimal amount out in Hungarian words. OsszegToSzoveg reads the invariant-culture text
 * of the value and returns early for zero, for a fourth-from-last "E" and for more than two
 * decimals. Otherwise it turns one or two decimal digits into an "egész … század" suffix, strips
 * them, and cuts the integer digits into three-digit groups from the right. Each group goes
 * through Kiolvas3, which calls Kiolvas1 once per digit with that digit's place in the group and
 * the digit after it. The groups then get ezer, millió and milliárd endings joined by hyphens.
 */
using System;
using System.Globalization;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;

namespace Cimiratkitolto.Logic.Cimirat.Nemzetkozi
{
    public static class Szamkovertalo
    {
        /// <summary>
        /// Reads a group of up to three digits by walking 1-based positions left to right, giving
        /// Kiolvas1 each digit, its place in the group (2 hundreds, 1 tens, 0 ones) and the next
        /// digit. For example, "123" gives egyszáz + húszon (the next digit is 3) + három, that is
        /// egyszázhúszonhárom, while "120" gives egyszázhúsz because the tens digit sees a
        /// following 0.
        /// </summary>
        private static string Kiolvas3(string osszeg)
        {

            int helyiertek;
            string kiolvasandoombol = "";
            // Lengths other than 1, 2 or 3, including an empty string, match no case and give an
            // empty reading.
            switch (Strings.Len(osszeg))
            {

                case 3:
                    // At the last position Strings.Mid starts past the end and returns an empty
                    // string, so the ones digit gets no following digit.
                    for (helyiertek = Strings.Len(osszeg) - 2; helyiertek <= Strings.Len(osszeg); helyiertek++)
                        kiolvasandoombol = string.Format("{0}{1}", kiolvasandoombol, Kiolvas1(Strings.Mid(osszeg, helyiertek, 1), Strings.Len(osszeg) - helyiertek, Strings.Mid(osszeg, helyiertek + 1, 1)));
                    break;
                case 2:
                    for (helyiertek = Strings.Len(osszeg) - 1; helyiertek <= Strings.Len(osszeg); helyiertek++)
                        kiolvasandoombol = string.Format("{0}{1}", kiolvasandoombol, Kiolvas1(Strings.Mid(osszeg, helyiertek, 1), Strings.Len(osszeg) - helyiertek, Strings.Mid(osszeg, helyiertek + 1, 1)));
                    break;

                // A lone digit is read in the ones place with no following digit.
                case 1:
                    kiolvasandoombol = kiolvasandoombol + Kiolvas1(osszeg, 0, "");
                    break;
            }
            return kiolvasandoombol;
        }

        /// <summary>
        /// Maps one digit and its place (0 ones, 1 tens, 2 hundreds) to its Hungarian word. Zero,
        /// any other place or any non-digit text reads as empty, which lets zero digits drop out of
        /// a group. The third argument only matters for 1 and 2 in the tens place.
        /// </summary>
        private static string Kiolvas1(string szam, int helyiertek, string elotte = "")
        {
            string olvasat = null;
            olvasat = "";
            switch (szam)
            {

                case "0":
                    olvasat = "";
                    break;

                case "1":
                    switch (helyiertek)
                    {
                        case 0:
                            olvasat = "egy";
                            break;
                        case 1:
                            // Tens followed by 0 take the standalone form tíz. Followed by any
                            // other text, including the empty string, they take the joining form
                            // tízen, so "15" reads tízenöt and "10" reads tíz.
                            olvasat = elotte == "0" ? "tíz" : "tízen";
                            break;
                        case 2:
                            olvasat = "egyszáz";
                            break;
                    }
                    break;
                case "2":
                    switch (helyiertek)
                    {
                        case 0:
                            olvasat = "kettő";
                            break;
                        case 1:
                            olvasat = elotte == "0" ? "húsz" : "húszon";
                            break;
                        case 2:
                            olvasat = "kettőszáz";
                            break;
                    }
                    break;
                case "3":
                    switch (helyiertek)
                    {
                        case 0:
                            olvasat = "három";
                            break;
                        case 1:
                            olvasat = "harminc";
                            break;
                        case 2:
                            olvasat = "háromszáz";
                            break;
                    }
                    break;
                case "4":
                    switch (helyiertek)
                    {
                        case 0:
                            olvasat = "négy";
                            break;
                        case 1:
                            olvasat = "negyven";
                            break;
                        case 2:
                            olvasat = "négyszáz";
                            break;
                    }
                    break;
                case "5":
                    switch (helyiertek)
                    {
                        case 0:
                            olvasat = "öt";
                            break;
                        case 1:
                            olvasat = "ötven";
                            break;
                        case 2:
                            olvasat = "ötszáz";
                            break;
                    }
                    break;
                case "6":
                    switch (helyiertek)
                    {
                        case 0:
                            olvasat = "hat";
                            break;
                        case 1:
                            olvasat = "hatvan";
                            break;
                        case 2:
                            olvasat = "hatszáz";
                            break;
                    }
                    break;
                case "7":
                    switch (helyiertek)
                    {
                        case 0:
                            olvasat = "hét";
                            break;
                        case 1:
                            olvasat = "hetven";
                            break;
                        case 2:
                            olvasat = "hétszáz";
                            break;
                    }
                    break;
                case "8":
                    switch (helyiertek)
                    {
                        case 0:
                            olvasat = "nyolc";
                            break;
                        case 1:
                            olvasat = "nyolcvan";
                            break;
                        case 2:
                            olvasat = "nyolcszáz";
                            break;
                    }
                    break;
                case "9":
                    switch (helyiertek)
                    {
                        case 0:
                            olvasat = "kilenc";
                            break;
                        case 1:
                            olvasat = "kilencven";
                            break;
                        case 2:
                            olvasat = "kilencszáz";
                            break;
                    }
                    break;
            }
            return olvasat;
        }

        /// <summary>
        /// Works entirely on Convert.ToString(kiolvasando, InvariantCulture), so the decimal's own
        /// scale matters: 12.00 keeps its two zero decimals in the text. The result is either the
        /// spelled amount or one of the message strings returned early.
        /// </summary>
        public static string OsszegToSzoveg(decimal kiolvasando)
        {
            string eloteg = null;
            string tagolas1000;
            string masodik3szam;
            string harmadik3szam;
            string negyedik3szam;
            string ötödik3szam;

            tagolas1000 = "";
            masodik3szam = "";
            harmadik3szam = "";
            negyedik3szam = "";
            ötödik3szam = "";
            // A negative value differs from its absolute value and gets the "mínusz " prefix. The
            // minus sign itself stays in the text that later steps measure.
            eloteg = kiolvasando == Math.Abs(kiolvasando) ? "" : "mínusz ";

            // Only the plain text "0" returns here; 0.00 still has its decimals in the text and
            // continues.
            if (Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) == 1 & Convert.ToString(kiolvasando, CultureInfo.InvariantCulture) == "0")
                return "nulla";
            if (Strings.Left(Strings.Right(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), 4), 1) == "E")
                return string.Format("A bevitt érték csak normálalakon értelmezhető: {0}", kiolvasando);

            string decimalSeparator = CultureInfo.InvariantCulture.NumberFormat.CurrencyDecimalSeparator;
            // More than two decimals is detected by the separator's position. For "1.234" the
            // separator is at 1-based index 2 and length minus 3 is 2, so the message is returned;
            // for "1.23" the limit is 1 and the check passes. InStr gives 0 when there is no
            // separator, and the first condition excludes that case.
            if (Strings.InStr(1, Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), decimalSeparator, Constants.vbTextCompare) != 0 & Strings.InStr(1, Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), decimalSeparator, Constants.vbTextCompare) <= Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) - 3)
                return "A modul csak két tizedes pontosságig dolgozik!";


            if (Strings.Right(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), 1) == "#")
                kiolvasando = Convert.ToDecimal(Strings.Left(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), Strings.Len(kiolvasando) - 1));

            // Two decimals: the tenths digit is read as a tens word with the hundredths digit as
            // its follower, then the hundredths digit is read as ones. "12.25" yields " egész
            // húszonöt század" and leaves 12, while "12.00" gives two empty readings, so no suffix
            // is added.
            if (Strings.Left(Strings.Right(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), 3), 1) == decimalSeparator)
            {
                tagolas1000 = Kiolvas1(Strings.Left(Strings.Right(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), 2), 1), 1, Strings.Right(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), 1)) + Kiolvas1(Strings.Right(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), 1), 0, "");
                if (!string.IsNullOrEmpty(tagolas1000))
                    tagolas1000 = string.Format(" egész {0} század", tagolas1000);
                // Cutting the last three characters and reparsing leaves only the integer part for
                // the grouping steps below.
                kiolvasando = Convert.ToDecimal(Strings.Left(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) - 3));
            }
            else if (Strings.Left(Strings.Right(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), 2), 1) == decimalSeparator)
            {
                // An empty follower makes Kiolvas1 return the joining forms tízen and húszon for 1
                // and 2, which the next two checks turn back into tíz and húsz.
                tagolas1000 = Kiolvas1(Strings.Right(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), 1), 1, "");
                if (tagolas1000 == "tízen")
                    tagolas1000 = "tíz";
                if (tagolas1000 == "húszon")
                    tagolas1000 = "húsz";
                if (!string.IsNullOrEmpty(tagolas1000))
                    tagolas1000 = string.Format(" egész {0} század", tagolas1000);
                kiolvasando = Convert.ToDecimal(Strings.Left(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) - 2));

            }

            // Up to three characters: the single group is read after the prefix; a zero integer part reads as "nulla".
            if (Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) <= 3)
                return string.Format("{0}{1}{2}", eloteg, kiolvasando == 0 ? "nulla" : Kiolvas3(Strings.Left(Strings.Right(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), 3), 3)), tagolas1000);
            // Four to six characters: the last three digits form the lowest group and everything
            // before them forms the thousands group. "12345" gives tízenkettő and
            // háromszáznegyvenöt, joined below as tízenkettőezer-háromszáznegyvenöt.
            if (Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) <= 6)
            {
                harmadik3szam = Kiolvas3(Strings.Left(Strings.Right(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), 3), 3));
                negyedik3szam = Kiolvas3(Strings.Left(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) - 3));
            }
            else if (Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) <= 9)
            {

                harmadik3szam = Kiolvas3(Strings.Left(Strings.Right(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), 3), 3));
                negyedik3szam = Kiolvas3(Strings.Right(Strings.Left(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) - 3), 3));
                masodik3szam = Kiolvas3(Strings.Right(Strings.Left(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) - 6), 3));
            }

            else if (Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) > 9)
            {
                // Ten to twelve characters leave one group above the lowest nine; for 1000000000
                // it reads egy.
                if ((Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) <= 12))
                {
                    harmadik3szam = Kiolvas3(Strings.Right(Strings.Left(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) - 9), 3));
                }

                else if ((Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) <= 15))
                {
                    harmadik3szam = Kiolvas3(Strings.Right(Strings.Left(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) - 9), 3));
                    negyedik3szam = Kiolvas3(Strings.Right(Strings.Left(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) - 12), 3));
                }


                if (!string.IsNullOrEmpty(negyedik3szam))
                    negyedik3szam = string.Format("{0}ezer", negyedik3szam);

                // masodik3szam is still empty at this point, so ötödik3szam is the ezer part plus
                // the group, followed by "milliárd-". When both upper groups are zero, the
                // milliárd part stays empty.
                if (!string.IsNullOrEmpty(negyedik3szam + harmadik3szam))
                    ötödik3szam = string.Format("{0}{1}{2}milliárd-", masodik3szam, negyedik3szam, harmadik3szam);
                // The lowest nine digits are now read in the same way as in the seven-to-nine
                // case.
                harmadik3szam = Kiolvas3(Strings.Right(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), 3));
                negyedik3szam = Kiolvas3(Strings.Right(Strings.Left(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) - 3), 3));
                masodik3szam = Kiolvas3(Strings.Right(Strings.Left(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture), Strings.Len(Convert.ToString(kiolvasando, CultureInfo.InvariantCulture)) - 6), 3));
            }



            // From here each ending carries a trailing hyphen as the joiner to the next non-empty
            // part.
            if (!string.IsNullOrEmpty(negyedik3szam))
                negyedik3szam = string.Format("{0}ezer-", negyedik3szam);
            if (!string.IsNullOrEmpty(masodik3szam))
                masodik3szam = string.Format("{0}millió-", masodik3szam);
            // When the lowest group is zero, the thousands part comes last, so its hyphen is
            // removed: 12000 gives tízenkettőezer.
            if ((string.IsNullOrEmpty(harmadik3szam)) & !string.IsNullOrEmpty(negyedik3szam))
                negyedik3szam = Strings.Left(negyedik3szam, Strings.Len(negyedik3szam) - 1);
            // When the thousands group is zero, the hyphen after millió is removed, so 1000000
            // gives egymillió.
            if ((string.IsNullOrEmpty(negyedik3szam)) & !string.IsNullOrEmpty(masodik3szam))
                masodik3szam = Strings.Left(masodik3szam, Strings.Len(masodik3szam) - 1);
            // If every lower part is empty, the milliárd part ends the text and loses its hyphen,
            // so 1000000000 gives egymilliárd.
            if (string.IsNullOrEmpty(string.Format("{0}{1}{2}", masodik3szam, negyedik3szam, harmadik3szam)))
                ötödik3szam = Strings.Left(ötödik3szam, Strings.Len(ötödik3szam) - 1);
            // The parts are joined in this order: sign, milliárd, millió, ezer, lowest group,
            // decimal suffix.
            return string.Format("{0}{1}{2}{3}{4}{5}", eloteg, ötödik3szam, masodik3szam, negyedik3szam, harmadik3szam, tagolas1000);
        }
    }
}
