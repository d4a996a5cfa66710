// Stand-in for Telerik.Windows.Documents.FormatProviders.Txt.TxtFormatProvider: Export writes a document's paragraphs
// as plain text, one line each.
using System;
using Telerik.Windows.Documents.Model;

namespace Telerik.Windows.Documents.FormatProviders.Txt
{
    public class TxtFormatProvider
    {
        public string Export(RadDocument document)
        {
            return string.Join(Environment.NewLine, document.Paragraphs);
        }
    }
}
