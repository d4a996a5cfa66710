// Stand-in for ActiveUp.Net.Mail.Codec: the two encodings ActiveUpEmailSenderService uses for headers.
using System;
using System.Text;

namespace ActiveUp.Net.Mail
{
    public static class Codec
    {
        /// <summary>An RFC 2047 "B" encoded word, e.g. "=?utf-8?B?w4FydsOtenTFsXLFkQ==?=".</summary>
        public static string RFC2047Encode(string input, string charset)
        {
            var bytes = Encoding.GetEncoding(charset).GetBytes(input ?? string.Empty);
            return "=?" + charset + "?B?" + Convert.ToBase64String(bytes) + "?=";
        }

        /// <summary>
        /// Quoted-printable text of the string's bytes in the charset: letters, digits and plain punctuation stay, all
        /// else (space, '=', '?', '_' and 8-bit bytes) become =XX, so the result also fits inside a "Q" encoded word.
        /// </summary>
        public static string ToQuotedPrintable(string input, string charset)
        {
            var result = new StringBuilder();
            foreach (var b in Encoding.GetEncoding(charset).GetBytes(input ?? string.Empty))
            {
                if (b > 32 && b < 127 && b != '=' && b != '?' && b != '_')
                {
                    result.Append((char)b);
                }
                else
                {
                    result.Append('=').Append(b.ToString("X2"));
                }
            }
            return result.ToString();
        }
    }
}
