// Stand-in for Telerik's HtmlDataProvider: binds a RadRichTextBox's content to an HTML string in XAML. HTML coming in is
// read by HtmlFormatProvider into paragraphs of text; the box's paragraphs go out as <p> elements.
using System;
using System.Linq;
using System.Net;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using Telerik.Windows.Controls;
using Telerik.Windows.Documents.FormatProviders.Txt;

namespace Telerik.Windows.Documents.FormatProviders.Html
{
    public class HtmlDataProvider : FrameworkElement
    {
        public static readonly DependencyProperty HtmlProperty = DependencyProperty.Register(
            "Html", typeof(string), typeof(HtmlDataProvider),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((HtmlDataProvider)d).UpdateDocument()));

        public static readonly DependencyProperty RichTextBoxProperty = DependencyProperty.Register(
            "RichTextBox", typeof(RadRichTextBox), typeof(HtmlDataProvider), new PropertyMetadata(null, OnRichTextBoxChanged));

        private bool _updating;

        public string Html
        {
            get { return (string)GetValue(HtmlProperty); }
            set { SetValue(HtmlProperty, value); }
        }

        public RadRichTextBox RichTextBox
        {
            get { return (RadRichTextBox)GetValue(RichTextBoxProperty); }
            set { SetValue(RichTextBoxProperty, value); }
        }

        private static void OnRichTextBoxChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var provider = (HtmlDataProvider)d;
            if (e.OldValue is RadRichTextBox oldBox)
                oldBox.TextChanged -= provider.OnTextChanged;
            if (e.NewValue is RadRichTextBox newBox)
                newBox.TextChanged += provider.OnTextChanged;
            provider.UpdateDocument();
        }

        private void UpdateDocument()
        {
            if (_updating || RichTextBox == null)
                return;
            _updating = true;
            var document = new FlowDocument();
            string text = new TxtFormatProvider().Export(new HtmlFormatProvider().Import(Html));
            foreach (string line in text.Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries))
                document.Blocks.Add(new Paragraph(new Run(line)));
            RichTextBox.Document = document;
            _updating = false;
        }

        private void OnTextChanged(object sender, TextChangedEventArgs e)
        {
            if (_updating)
                return;
            _updating = true;
            var html = new StringBuilder();
            foreach (Paragraph paragraph in RichTextBox.Document.Blocks.OfType<Paragraph>())
                html.Append("<p>").Append(WebUtility.HtmlEncode(new TextRange(paragraph.ContentStart, paragraph.ContentEnd).Text)).Append("</p>");
            Html = html.ToString();
            _updating = false;
        }
    }
}
