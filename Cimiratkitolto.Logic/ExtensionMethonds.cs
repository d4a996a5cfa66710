/*
 * String extensions that test and convert numeric text. IsDouble accepts digits with at most one
 * inner '.' or ',' separator. GetDouble and GetInteger parse only strings those checks accept and
 * throw FormatException otherwise. IsDecimalWithMaxDecimalDigits instead parses with the current
 * culture and counts decimal places.
 */
using System;

public static class ExtensionMethonds
{
    public static bool IsDouble(this string expression)
    {
        if (string.IsNullOrEmpty(expression))
        {
            return false;
        }

        bool containsDot = false;
        expression = expression.Replace(',', '.');

        for (int i = 0; i < expression.Length; i++)
        {
            // A separator counts only at an inner position, so ".5" and "5." fail the digit check
            // below while "0,5" passes. A minus sign is never accepted.
            if (i != 0 && i != expression.Length - 1)
            {
                if (expression[i].Equals('.'))
                {
                    if (containsDot)
                    {
                        return false;
                    }

                    containsDot = true;
                    continue;
                }
            }

            if (!char.IsNumber(expression[i]))
            {
                return false;
            }
        }

        return true;
    }

    public static double GetDouble(this string expression)
    {
        if (string.IsNullOrEmpty(expression))
        {
            throw new FormatException();
        }

        if (!expression.IsDouble())
        {
            throw new FormatException();
        }

        // Commas become dots and the invariant culture is used, so "3,25" gives 3.25 whatever the
        // current culture.
        return double.Parse(expression.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
    }

    public static bool IsInteger(this string expression)
    {
        // "4.0" passes because 4 % 1 == 0, while "4.5" fails.
        return expression.IsDouble() && expression.GetDouble() % 1 == 0;
    }

    public static int GetInteger(this string expression)
    {
        if (string.IsNullOrEmpty(expression))
        {
            throw new FormatException();
        }

        if (!expression.IsInteger())
        {
            throw new FormatException();
        }

        return (int)expression.GetDouble();
    }

    public static bool IsDecimalWithMaxDecimalDigits(this string expression, int maxDecimalDigits)
    {
        // decimal parse
        decimal decimalMoney;
        if (decimal.TryParse(expression, out decimalMoney) == false)
        {
            return false;
        }

        // remove trailing zeros
        decimal decimalMoneyTrimed;
        // Formatting with "G29" and parsing again drops trailing zeros, so 1.500 becomes 1.5 with
        // scale 1.
        if (decimal.TryParse(decimalMoney.ToString("G29"), out decimalMoneyTrimed) == false)
        {
            return false;
        }

        var decimalBits = decimal.GetBits(decimalMoneyTrimed);

        var bytes = BitConverter.GetBytes(decimalBits[3]);

        // Byte 2 of the flags word holds the scale. For example, 1.25 has scale 2, so a limit of 1
        // returns false.
        if ((int)bytes[2] > maxDecimalDigits)
        {
            return false;
        }

        return true;
    }
}
