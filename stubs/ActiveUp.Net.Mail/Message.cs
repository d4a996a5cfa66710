// Stand-in for ActiveUp.Net.Mail.Message and its parts (MimeBody, MimePart, BodyFormat, ContentTransferEncoding, the
// attachment and embedded-object collections): the message is built as a MimeKit message and written as MIME text.
using System.Collections.Generic;
using System.IO;
using System.Text;
using MimeKit;
using MimeKit.Utils;

namespace ActiveUp.Net.Mail
{
    public enum BodyFormat
    {
        Text,
        Html
    }

    public enum ContentTransferEncoding
    {
        QuotedPrintable,
        Base64
    }

    public class MimeBody
    {
        public MimeBody(BodyFormat format)
        {
            Format = format;
            Text = string.Empty;
            Charset = "utf-8";
            ContentTransferEncoding = ContentTransferEncoding.QuotedPrintable;
        }

        public string Text { get; set; }

        public string Charset { get; set; }

        public ContentTransferEncoding ContentTransferEncoding { get; set; }

        public BodyFormat Format { get; set; }
    }

    /// <summary>An embedded part (an inline image of an HTML body), referred to by its content id.</summary>
    public class MimePart
    {
        public MimePart(byte[] content, string contentId, string fileName, string contentType, string charset)
        {
            Content = content;
            ContentId = contentId;
            FileName = fileName;
            ContentType = contentType;
            Charset = charset;
        }

        public byte[] Content { get; private set; }

        public string ContentId { get; private set; }

        public string FileName { get; private set; }

        public string ContentType { get; private set; }

        public string Charset { get; private set; }
    }

    public class AttachmentCollection : List<MimePart>
    {
        public void Add(byte[] data, string filename)
        {
            Add(new MimePart(data, null, filename, MimeTypes.GetMimeType(filename ?? string.Empty), null));
        }
    }

    public class EmbeddedObjectCollection : List<MimePart>
    {
    }

    public class Message
    {
        private MimeMessage _mimeMessage;

        public Message()
        {
            Subject = string.Empty;
            From = new Address(string.Empty);
            Sender = new Address(string.Empty);
            To = new AddressCollection();
            Cc = new AddressCollection();
            Bcc = new AddressCollection();
            BodyText = new MimeBody(BodyFormat.Text);
            BodyHtml = new MimeBody(BodyFormat.Html);
            Attachments = new AttachmentCollection();
            EmbeddedObjects = new EmbeddedObjectCollection();
        }

        /// <summary>The subject; it may be RFC 2047 encoded (Codec.RFC2047Encode).</summary>
        public string Subject { get; set; }

        public Address From { get; set; }

        public Address Sender { get; set; }

        public AddressCollection To { get; private set; }

        public AddressCollection Cc { get; private set; }

        public AddressCollection Bcc { get; private set; }

        public MimeBody BodyText { get; set; }

        public MimeBody BodyHtml { get; set; }

        public bool IsHtml { get; set; }

        public AttachmentCollection Attachments { get; private set; }

        public EmbeddedObjectCollection EmbeddedObjects { get; private set; }

        /// <summary>Builds the MIME tree (body, embedded objects, attachments) from the message's current content.</summary>
        public void CheckBuiltMimePartTree()
        {
            var mimeMessage = new MimeMessage();
            mimeMessage.From.Add(ToMailbox(From));
            AddMailboxes(mimeMessage.To, To);
            AddMailboxes(mimeMessage.Cc, Cc);
            mimeMessage.Subject = Decode(Subject);

            var body = IsHtml ? ToTextPart("html", BodyHtml) : ToTextPart("plain", BodyText);
            MimeEntity root = body;
            if (IsHtml && EmbeddedObjects.Count > 0)
            {
                var related = new MultipartRelated { body };
                foreach (var embedded in EmbeddedObjects)
                {
                    related.Add(ToMimeKitPart(embedded, ContentDisposition.Inline));
                }
                root = related;
            }
            if (Attachments.Count > 0)
            {
                var mixed = new Multipart("mixed") { root };
                foreach (var attachment in Attachments)
                {
                    mixed.Add(ToMimeKitPart(attachment, ContentDisposition.Attachment));
                }
                root = mixed;
            }
            mimeMessage.Body = root;
            _mimeMessage = mimeMessage;
        }

        public string ToMimeString()
        {
            return ToMimeString(true);
        }

        internal string ToMimeString(bool makeLinesCrlf)
        {
            CheckBuiltMimePartTree();
            var options = FormatOptions.Default.Clone();
            options.NewLineFormat = makeLinesCrlf ? NewLineFormat.Dos : NewLineFormat.Unix;
            using (var stream = new MemoryStream())
            {
                _mimeMessage.WriteTo(options, stream);
                return Encoding.UTF8.GetString(stream.ToArray());
            }
        }

        internal static MailboxAddress ToMailbox(Address address)
        {
            return new MailboxAddress(Decode(address.Name), address.Email);
        }

        private static void AddMailboxes(InternetAddressList list, IEnumerable<Address> addresses)
        {
            foreach (var address in addresses)
            {
                list.Add(ToMailbox(address));
            }
        }

        /// <summary>Decodes RFC 2047 encoded words, so that MimeKit encodes the plain text once.</summary>
        private static string Decode(string text)
        {
            return string.IsNullOrEmpty(text) ? text : Rfc2047.DecodeText(Encoding.UTF8.GetBytes(text));
        }

        private static TextPart ToTextPart(string subtype, MimeBody body)
        {
            var part = new TextPart(subtype);
            part.SetText(body.Charset ?? "utf-8", body.Text ?? string.Empty);
            part.ContentTransferEncoding = body.ContentTransferEncoding == ContentTransferEncoding.Base64
                ? ContentEncoding.Base64
                : ContentEncoding.QuotedPrintable;
            return part;
        }

        private static MimeKit.MimePart ToMimeKitPart(MimePart part, string disposition)
        {
            var mimeKitPart = new MimeKit.MimePart(ContentType.Parse(part.ContentType ?? "application/octet-stream"))
            {
                Content = new MimeContent(new MemoryStream(part.Content ?? new byte[0])),
                ContentDisposition = new ContentDisposition(disposition),
                ContentTransferEncoding = ContentEncoding.Base64,
            };
            if (!string.IsNullOrEmpty(part.FileName))
            {
                mimeKitPart.FileName = part.FileName;
            }
            if (!string.IsNullOrEmpty(part.ContentId))
            {
                mimeKitPart.ContentId = part.ContentId;
            }
            return mimeKitPart;
        }
    }
}
