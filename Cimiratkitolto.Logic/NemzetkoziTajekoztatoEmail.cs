/*
 * Turns a batch of shipments into queued HTML information emails. The constructor reads the
 * information-email settings, the body template and the sender and copy address data once.
 * EmailKuldes then filters and groups the shipments, has BeallitasokManager render one body per
 * group, builds the message with recipients, copies and subject, and hands it to the EmailManager.
 * Failures are returned to the caller as an exception value rather than thrown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Queues HTML information emails to shipment recipients, one message per distinct recipient
    /// email value.
    /// </summary>
    public class NemzetkoziTajekoztatoEmail
    {
        /// <summary>
        /// Fetched once in the constructor, its sender, CC, BCC and subject are reused for every
        /// message. Its recipient is not used, because To comes from the shipments.
        /// </summary>
        private readonly EmailCimzesAdatok _emailcimAdat;
        private readonly EmailManager _emailManager;
        private readonly TajekoztatoEmailBeallitas _tajekoztatoEmailBeallitas;
        /// <summary>
        /// Holds the caller's list itself, not a copy, so changes made to it before EmailKuldes
        /// runs affect what is sent.
        /// </summary>
        private readonly List<NemzetkoziKuldemeny> _eredetiKuldemenyek;
        private readonly TajekoztatoEmailBeallitasPostaTemplate _tajekoztatoEmailSablon;
        #region Inner classes(exceptions)

        /// <summary>
        /// Carries a short code as its message, such as "NEMAKTIVEMAIL", rather than display text.
        /// </summary>
        public class TajekoztatoEmailException : ApplicationException
        {
            public TajekoztatoEmailException(string message) : base(message)
            {
            }

            public TajekoztatoEmailException(string message, Exception ex) : base(message, ex)
            {
            }
        }

        #endregion Inner classes(exceptions)

        /// <summary>
        /// Settings and address reads happen here, outside the try block of EmailKuldes, so their
        /// failures propagate from the constructor instead of being wrapped.
        /// </summary>
        public NemzetkoziTajekoztatoEmail(List<NemzetkoziKuldemeny> kuldemenyek, EmailManager emailManager)
        {
            EmailCimManager emailcimManager = new EmailCimManager();
            _emailManager = emailManager;
            _eredetiKuldemenyek = kuldemenyek;
            using (BeallitasokManager manager = new BeallitasokManager())
            {
                _tajekoztatoEmailBeallitas = manager.GetTajekoztatoEmailBeallitas();
                _tajekoztatoEmailSablon = manager.GetTajekoztatoEmailBeallitasPostaTemplate();
            }
            _emailcimAdat = emailcimManager.GetTajekoztatoEmailCimek();
        }

        /// <summary>
        /// Never throws: any failure, including inactive settings or a missing sender, comes back
        /// wrapped in a TajekoztatoEmailException with message "EMAILERROR".
        /// </summary>
        public Exception EmailKuldes()
        {
            Exception result = null;
            try
            {
                // Both conditions must hold for anything to be queued. Otherwise one of the two
                // codes below is thrown and immediately caught.
                if (_tajekoztatoEmailBeallitas.Aktiv && !String.IsNullOrEmpty(_emailcimAdat.Felado))
                {
                    // Inverse shipments and shipments without an email address are skipped;
                    // grouping is on the exact email text, so differing case or spacing gives
                    // separate messages.
                    var csoportositott = _eredetiKuldemenyek.Where(x => (!x.IsInverz) && (!String.IsNullOrEmpty(x.CimzettEmail)))
                        .GroupBy(x => x.CimzettEmail, y => y);
                    foreach (var item in csoportositott)
                    {
                        string cimzett = item.Key;
                        var kuldemenyek = item.ToList();
                        if (kuldemenyek.Count > 0)
                        {
                            string uzenet;
                            // A fresh BeallitasokManager renders each group's body from the same
                            // settings and template and is disposed right after.
                            using (BeallitasokManager manager = new BeallitasokManager())
                                uzenet = manager.NemzetkoziTajekoztatoEmailLegeneralasa(_tajekoztatoEmailBeallitas, _tajekoztatoEmailSablon, kuldemenyek);


                            Email emailMessage = new Email();
                            EmailMessage message = new EmailMessage();
                            // One email field may hold several addresses separated by ';'; empty
                            // parts are dropped and the rest are trimmed.
                            foreach (var cim in cimzett.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Select(i => i.Trim()))
                            {
                                message.To.Add(cim);
                            }

                            // Every message uses the same configured sender, whatever shipments it
                            // covers.
                            message.Sender = new EmailAddress(_emailcimAdat.Felado);

                            if (!string.IsNullOrEmpty(_emailcimAdat.CC))
                            {
                                foreach (var cim in _emailcimAdat.CC.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Select(i => i.Trim()))
                                {
                                    message.Cc.Add(cim);
                                }
                            }

                            if (!string.IsNullOrEmpty(_emailcimAdat.BCC))
                            {
                                foreach (var cim in _emailcimAdat.BCC.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Select(i => i.Trim()))
                                {
                                    message.Bcc.Add(cim);
                                }
                            }

                            message.Subject = _emailcimAdat.Targy;
                            message.Body = uzenet;
                            message.IsBodyHtml = true;
                            // Tipus marks the queued item as an information email, and Uzenet
                            // starts empty.
                            emailMessage.Tipus = EmailTipus.Tajekoztato;
                            emailMessage.Message = message;
                            emailMessage.Uzenet = "";
                            // Only queues the message; it is sent by the EmailManager.
                            _emailManager.AddEmail(emailMessage);
                        }
                    }
                }
                else
                {
                    // The missing sender is reported before the inactive setting when both apply.
                    if (String.IsNullOrEmpty(_emailcimAdat.Felado))
                    {
                        // Caught by the handler below, so callers see this only as the
                        // InnerException of an "EMAILERROR" exception. They must read that inner
                        // message to tell this case from an inactive setting.
                        throw new TajekoztatoEmailException("HIANYZOFELADOEMAIL");
                    }
                    else
                    {
                        throw new TajekoztatoEmailException("NEMAKTIVEMAIL");
                    }
                }
            }
            catch (Exception exc)
            {
                // Messages queued for earlier groups stay queued when a later group fails; only
                // the remaining groups are skipped.
                result = new TajekoztatoEmailException("EMAILERROR", exc);
            }
            // Null means no error occurred, including when no shipment passed the filter and
            // nothing was queued.
            return result;
        }
    }
}
