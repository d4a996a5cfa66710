/*
 * Turns objects into XML with XmlSerializer, using Windows-1250 when no encoding is given. The
 * output is indented and has no namespace declarations. XmlSerializeToString builds the bytes and
 * decodes them with the same encoding. XmlEscapedTextWriter changes how text is written: it drops
 * text that is blank and escapes the rest itself.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic.Utils
{
    public static class SerializationHelper
    {
        public static byte[] XmlSerializeToByteArray(object source, Encoding encoding = null)
        {
            if (encoding == null)
            {
                encoding = Encoding.GetEncoding("Windows-1250");
            }
            XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
            // An empty prefix mapped to an empty namespace stops the xsi and xsd declarations from
            // being added to the root element.
            ns.Add("", "");
            using (var ms = new MemoryStream())
            {
                XmlSerializer xs = new XmlSerializer(source.GetType());
                XmlEscapedTextWriter writer = new XmlEscapedTextWriter(ms, encoding);
                writer.Formatting = Formatting.Indented;
                xs.Serialize(writer, source, ns);
                return ms.ToArray();
            }
        }

        public static string XmlSerializeToString(this object source, Encoding encoding = null)
        {
            if (encoding == null)
            {
                encoding = Encoding.GetEncoding("Windows-1250");
            }
            var data = XmlSerializeToByteArray(source, encoding);
            // Decoding with the encoding used for writing keeps characters from being garbled.
            return encoding.GetString(data);
        }
    }

    public class XmlEscapedTextWriter : XmlTextWriter
    {
        public XmlEscapedTextWriter(TextWriter w) : base(w) { }
        public XmlEscapedTextWriter(Stream w, Encoding encoding) : base(w, encoding) { }
        public XmlEscapedTextWriter(String filename, Encoding encoding) : base(filename, encoding) { }

        public override void WriteString(string value)
        {
            // Null or whitespace-only text is skipped, so such elements and attributes come out
            // with no content.
            if (String.IsNullOrWhiteSpace(value))
            {
                return;
            }

            // WriteRaw skips the writer's own escaping, so the text is escaped only once, here;
            // for example "a&b" is written as "a&amp;b".
            base.WriteRaw(System.Security.SecurityElement.Escape(value));
        }
    }
}
