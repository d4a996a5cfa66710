/*
 * Builds informational HTML emails for a list of shipments and queues them on a supplied
 * EmailManager, one email for each distinct recipient email string. The constructor loads the
 * email settings, the template and the sender, CC, BCC and subject data once. EmailKuldes then
 * groups the shipments, renders a body for each group through BeallitasokManager and adds the
 * message to the manager. Errors are returned as an exception object rather than thrown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic
{
    public class TajekoztatoEmail
    {
        readonly EmailCimzesAdatok _emailcimAdat;
        readonly EmailManager _emailManager;
        readonly TajekoztatoEmailBeallitas _tajekoztatoEmailBeallitas;
        readonly List<Kuldemeny> _eredetiKuldemenyek;
        readonly TajekoztatoEmailBeallitasPostaTemplate _tajekoztatoEmailSablon;

        /// <summary>
        /// Its message is a short code (HIANYZOFELADOEMAIL, NEMAKTIVEMAIL, EMAILERROR) rather than
        /// readable text.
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

        /// <summary>
        /// Settings and address data are read only here, so EmailKuldes does not see changes made
        /// after construction; the shipment list is stored by reference, not copied.
        /// </summary>
        public TajekoztatoEmail(List<Kuldemeny> kuldemenyek, EmailManager emailManager)
        {
            EmailCimManager emailCimManager = new EmailCimManager();

            _emailManager = emailManager;
            _eredetiKuldemenyek = kuldemenyek;

            using (BeallitasokManager manager = new BeallitasokManager())
            {
                _tajekoztatoEmailBeallitas = manager.GetTajekoztatoEmailBeallitas();
                _tajekoztatoEmailSablon = manager.GetTajekoztatoEmailBeallitasPostaTemplate();
            }

            _emailcimAdat = emailCimManager.GetTajekoztatoEmailCimek();

        }

        /// <summary>
        /// Returns exception if any or null
        /// </summary>
        /// <returns></returns>
        public Exception EmailKuldes()
        {
            Exception exception = null;
            try
            {
                // Sending needs both an active setting and a non-empty sender; if either is
                // missing, the else branch throws a code that the catch below wraps.
                if (_tajekoztatoEmailBeallitas.Aktiv && !string.IsNullOrEmpty(_emailcimAdat.Felado))
                {
                    // Inverse shipments and shipments without a recipient email are dropped, and
                    // the rest are grouped by the exact email string. For example, two shipments
                    // to "A" and one to "A;B" give two emails, and strings that differ only in
                    // case also give separate emails.
                    var grouping = from x in _eredetiKuldemenyek
                                   where x.IsInverz == false
                                   where string.IsNullOrEmpty(x.CimzettEmail) == false
                                   group x by x.CimzettEmail
                                   into csoport
                                   select csoport;
                    foreach (var csoport in grouping)
                    {
                        string email = csoport.Key;
                        var kuldemenyeklist = csoport.ToList();
                        if (kuldemenyeklist.Count > 0)
                        {
                            string body;
                            // A new manager is opened for each group to render the body from the
                            // settings, the template and that group's shipments.
                            using (BeallitasokManager manager = new BeallitasokManager())
                                body = manager.TajekoztatoEmailLegeneralasa(_tajekoztatoEmailBeallitas, _tajekoztatoEmailSablon, kuldemenyeklist);

                            Email ujEmail = new Email(null);

                            EmailMessage emailmsg = new EmailMessage();

                            // One grouping key can hold several addresses separated by ';' or ',';
                            // each trimmed, non-empty part becomes a To recipient.
                            var lista = from i in email.Split(new char[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries)
                                        select i.Trim();
                            foreach (var item in lista)
                                emailmsg.To.Add((EmailAddress)item);

                            emailmsg.Sender = new EmailAddress(_emailcimAdat.Felado);
                            //cc
                            if (!string.IsNullOrEmpty(_emailcimAdat.CC))
                            {
                                var lista1 = from i in _emailcimAdat.CC.Split(new char[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries)
                                             select i.Trim();
                                foreach (var item in lista1)
                                    emailmsg.Cc.Add((EmailAddress)item);
                            }

                            //bcc
                            if (!string.IsNullOrEmpty(_emailcimAdat.BCC))
                            {
                                var lista1 = from i in _emailcimAdat.BCC.Split(new char[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries)
                                             select i.Trim();
                                foreach (var item in lista1)
                                    emailmsg.Bcc.Add((EmailAddress)item);
                            }

                            emailmsg.Subject = _emailcimAdat.Targy;
                            emailmsg.Body = body;
                            emailmsg.IsBodyHtml = true;

                            ujEmail.Tipus = EmailTipus.Tajekoztato;
                            ujEmail.Message = emailmsg;
                            ujEmail.Uzenet = "";

                            // Each message is queued as soon as it is built, so if a later group
                            // fails, the earlier messages stay queued while the method still
                            // returns an error.
                            _emailManager.AddEmail(ujEmail);
                        }
                    }
                }
                else
                {
                    // A missing sender is checked first, so it is the code reported even when the
                    // setting is also inactive.
                    if (string.IsNullOrEmpty(_emailcimAdat.Felado))
                    {
                        throw new TajekoztatoEmailException("HIANYZOFELADOEMAIL");
                    }
                    else
                    {
                        throw new TajekoztatoEmailException("NEMAKTIVEMAIL");
                    }
                }
            }
            catch (Exception ex)
            {
                // Every exception, including the two codes thrown above and any failure in the
                // managers or address casts, becomes the inner exception of an EMAILERROR
                // exception; a null return means every group was queued.
                exception = new TajekoztatoEmailException("EMAILERROR", ex);
            }
            return exception;
        }
    }
}
