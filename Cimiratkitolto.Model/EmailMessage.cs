using System;
using System.Collections.Generic;
using System.Linq;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// A mail to send, independent of the sending library: the e-mail sender services turn it into
    /// their own message type. The address and attachment lists are never null.
    /// </summary>
    public class EmailMessage
    {
        public EmailMessage()
        {
            To = new List<EmailAddress>();
            Cc = new List<EmailAddress>();
            Bcc = new List<EmailAddress>();
            Attachments = new List<EmailAttachment>();
        }

        public EmailAddress Sender { get; set; }
        public List<EmailAddress> To { get; set; }
        public List<EmailAddress> Cc { get; set; }
        public List<EmailAddress> Bcc { get; set; }
        public string Subject { get; set; }
        public string Body { get; set; }
        public bool IsBodyHtml { get; set; }
        public List<EmailAttachment> Attachments { get; set; }

        /// <summary>
        /// The recipients' addresses joined with "; ", for lists and logs.
        /// </summary>
        public string PrintToAddress()
        {
            return String.Join("; ", To.Select(a => a.Address));
        }
    }
}
