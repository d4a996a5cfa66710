using System;
using Telerik.Windows.Documents.FormatProviders.Html;
using Telerik.Windows.Documents.FormatProviders.Txt;
using Xunit;

namespace Cimiratkitolto.Tests.Telerik
{
    // The notice e-mail settings (ucTajekoztatoEmailBeallitasViewModel.HtmlCustom) keep the plain text of the edited HTML
    // and treat the text as empty when it is blank.
    public class HtmlToTextTests
    {
        private static string ToText(string html)
        {
            return new TxtFormatProvider().Export(new HtmlFormatProvider().Import(html)).Trim();
        }

        [Fact]
        public void KeepsTheTextOfEachBlockOnItsOwnLine()
        {
            string html = "<html><head><title>x</title><style>p { color: red; }</style></head><body>"
                + "<p>Kedves   &amp; tisztelt\r\n Partnerünk,</p><div>a küldemény <b>azonosítója</b>:<br/>RL123</div></body></html>";

            Assert.Equal("Kedves & tisztelt Partnerünk," + Environment.NewLine + "a küldemény azonosítója:"
                + Environment.NewLine + "RL123", ToText(html));
        }

        [Fact]
        public void BlankMarkupGivesNoText()
        {
            Assert.Equal("", ToText("<p>&nbsp;</p><div> <br> </div><img src=\"logo.png\">"));
        }
    }
}
