/*
 * Adds a WriteLine to StringBuilder that appends a composite-format string followed by
 * Environment.NewLine.
 */
using System;
using System.Text;

namespace SetupHelper
{
    public static class StringBuilderExtension
    {
        public static void WriteLine(this StringBuilder sb, String format, params Object[] args)
        {
            sb.AppendFormat(format, args);
            sb.Append(Environment.NewLine);
        }
    }
}
