/*
 * Builds international address labels shipment by shipment: a label manager is chosen from the
 * shipment's type, and pages are added according to its base service and, for some services,
 * whether the destination country is Schengen. PDFKeszites writes one PDF per shipment, and
 * CimiratNyomtatas prints each one with the stored print settings. EmailKuldes saves each
 * shipment's label through a fresh manager, groups shipments by the feladójegyzék's sender address
 * and queues one e-mail per address. A nested callback records each shipment's e-mail result in
 * the local database.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using ceTe.BelleTor;
using ClsStr1;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic.Cimirat.Nemzetkozi;
using Cimiratkitolto.Logic.PdfTools;
using Cimiratkitolto.Model;
using PageElements = ceTe.BelleTor.PageElements;
using Rectangle = ceTe.BelleTor.PageElements.Rectangle;

namespace Cimiratkitolto.Logic.Cimirat
{
    namespace Nemzetkozi
    {
        public class NemzetkoziCimiratManager
        {
            /// <summary>
            /// Konstruktor
            /// </summary>
            /// <param name="qrKodManager"></param>
            /// <param name="beallitasok">Ha nincs megadva, akkor a BeallitasokManager-ből töltődik be, ha van, akkor azt használja.</param>
            public NemzetkoziCimiratManager(QrKodManager qrKodManager, Model.CimiratNyomtatasBeallitas beallitasok = null)
            {
                _qrKodGenerator = qrKodManager;
                if (beallitasok == null)
                {
                    using (var mng = new BeallitasokManager())
                        _nyomtatsiBeallitasok = mng.GetCimiratNyomtatasBeallitas();
                }

                else
                {
                    _nyomtatsiBeallitasok = beallitasok;
                }
            }


            public IList<NemzetkoziKuldemeny> Kuldemenyek { get; set; }

            private readonly Model.CimiratNyomtatasBeallitas _nyomtatsiBeallitasok;

            private readonly QrKodManager _qrKodGenerator;

            public Model.CimiratNyomtatasBeallitas NyomtatasiBeallitasok
            {
                get { return _nyomtatsiBeallitasok; }
            }

            /// <summary>
            /// Opens the global database on every call and scans the full country list; an unknown
            /// code gives null, which callers count as non-Schengen.
            /// </summary>
            private sclsOrszag GetOrszagByOrszagKod(string orszagKod)
            {
                using (var ctx = new UnitOfWorkGlobalDb())
                {
                    return ctx.Alapadatok.ListsclsOrszagok().FirstOrDefault(o => o.sOrszId == orszagKod);
                }
            }

            /// <summary>
            /// Writes one PDF per shipment. A timestamp down to the millisecond in the name keeps
            /// files in the same folder apart, for example
            /// gallatra_&lt;VevoKod&gt;_20240131142501123_nemzetkozi.pdf.
            /// </summary>
            public void PDFKeszites(string path, string VevoKod, IEnumerable<NemzetkoziKuldemeny> nyomtatandoKuldemenyek)
            {
                //path a mentési útvonal, a további útvonalat a kódból generáljuk
                if (nyomtatandoKuldemenyek == null)
                {
                    throw new ArgumentNullException("nyomtatandoKuldemenyek");
                }

                // Each shipment gets its own manager and therefore its own output file, even when
                // several share a type.
                foreach (var nyomtatandoKuldemeny in nyomtatandoKuldemenyek)
                {
                    NemzetkoziManagerBase manager = CimiratManagerLetrehozasa(nyomtatandoKuldemeny);

                    
                    // The manager is chosen by Tipus, but the pages depend on Alapszolgaltatas.
                    // For A_125_HAR and A_125_HAI only the page added with true is produced, and
                    // no supplementary pages are added.
                    if (nyomtatandoKuldemeny.Alapszolgaltatas == "A_125_HAR" || nyomtatandoKuldemeny.Alapszolgaltatas == "A_125_HAI")
                    {
                        manager.KuldemenyHozzadasa(nyomtatandoKuldemeny, true);
                    }
                    else
                    {
                        // Every other service gets a page with false and then one with true, in
                        // that order, before the optional non-Schengen page and the supplementary
                        // pages.
                        manager.KuldemenyHozzadasa(nyomtatandoKuldemeny, false);
                        manager.KuldemenyHozzadasa(nyomtatandoKuldemeny, true);
                        //A nem shegeni csomag és nyomtatvány címirathoz nem tartozik unkcsr tájékoztató

                        var desztinacio = GetOrszagByOrszagKod(nyomtatandoKuldemeny.CimzettOrszag);
                        // For a non-Schengen destination, or one missing from the country list
                        // (counted as non-Schengen, as on the shipment), the three listed services
                        // get a second page added with false. Other services get no extra page.
                        if (desztinacio == null || !desztinacio.bShengeni)
                        {
                            switch (nyomtatandoKuldemeny.Alapszolgaltatas)
                            {
                                case "A_122_ECS":
                                case "A_121_CSG":
                                case "A_123_EUP":
                                    manager.KuldemenyHozzadasa(nyomtatandoKuldemeny, false);
                                    break;
                            }
                        }
                        manager.PotlapokHozzadas(nyomtatandoKuldemeny);
                    }

                    // Each name carries VevoKod and a timestamp of the form yyyyMMddHHmmssfff
                    // under path, joined with a backslash.
                    manager.PDFKeszites(string.Format(@"{0}\mplcimirat_{1}_{2}_nemzetkozi.pdf", path,VevoKod, DateTime.Now.ToString("yyyyMMddHHmmssfff")));
                }
            }

            /// <summary>
            /// Both arguments must be non-null. Pages are built exactly as in PDFKeszites, and then
            /// each shipment is printed separately.
            /// </summary>
            public void CimiratNyomtatas(PrinterSettings nyomtatoBeallitasok, IEnumerable<NemzetkoziKuldemeny> nyomtatandoKuldemenyek)
            {
                if (nyomtatoBeallitasok == null)
                {
                    throw new ArgumentNullException("nyomtatoBeallitasok");
                }
                if (nyomtatandoKuldemenyek == null)
                {
                    throw new ArgumentNullException("nyomtatandoKuldemenyek");
                }

                foreach (var nyomtatandoKuldemeny in nyomtatandoKuldemenyek)
                {
                    NemzetkoziManagerBase manager = CimiratManagerLetrehozasa(nyomtatandoKuldemeny);

                    
                    if (nyomtatandoKuldemeny.Alapszolgaltatas == "A_125_HAR" || nyomtatandoKuldemeny.Alapszolgaltatas == "A_125_HAI")
                    {
                        manager.KuldemenyHozzadasa(nyomtatandoKuldemeny, true);
                    }
                    else
                    {
                        manager.KuldemenyHozzadasa(nyomtatandoKuldemeny, false);
                        manager.KuldemenyHozzadasa(nyomtatandoKuldemeny, true);
                        //A nem shegeni csomag és nyomtatvány címirathoz nem tartozik unkcsr tájékoztató
                        var desztinacio = GetOrszagByOrszagKod(nyomtatandoKuldemeny.CimzettOrszag);
                        // Same Schengen rule as in PDFKeszites: a missing country or a
                        // non-Schengen one adds a third page for the three listed services.
                        if (desztinacio == null || !desztinacio.bShengeni)
                        {
                            switch (nyomtatandoKuldemeny.Alapszolgaltatas)
                            {
                                case "A_122_ECS":
                                case "A_121_CSG":
                                case "A_123_EUP":
                                    manager.KuldemenyHozzadasa(nyomtatandoKuldemeny, false);
                                    break;
                            }
                        }
                        manager.PotlapokHozzadas(nyomtatandoKuldemeny);
                    }

                    // Print layout comes from the settings loaded in the constructor, and the
                    // printer from nyomtatoBeallitasok.
                    manager.Nyomtatas(nyomtatoBeallitasok, NyomtatasiBeallitasok);
                }
            }

            /// <summary>
            /// Maps the shipment type to a label manager, and every manager gets the shared QR code
            /// generator. For example, both A_122_ECS and A_121_CSG use
            /// NemzetkoziPostacsomagManager.
            /// </summary>
            private NemzetkoziManagerBase CimiratManagerLetrehozasa(NemzetkoziKuldemeny nemzetkoziKuldemeny)
            {
                NemzetkoziManagerBase nemzetkoziManager = null;
                switch (nemzetkoziKuldemeny.Tipus)
                {
                    case "A_13_EMS":
                        nemzetkoziManager = new NemzetkoziEMSManager { QrKodGenerator = _qrKodGenerator };
                        break;
                    case "A_123_EUP":
                        nemzetkoziManager = new EuropaPlusszCsomagManager { QrKodGenerator = _qrKodGenerator };
                        break;
                    case "A_122_ECS":
                    case "A_121_CSG":
                        nemzetkoziManager = new NemzetkoziPostacsomagManager { QrKodGenerator = _qrKodGenerator };
                        break;
                    case "A_125_HAR":
                    case "A_125_HAI":
                        nemzetkoziManager = new NemzetkoziTalvotorManager { QrKodGenerator = _qrKodGenerator };
                        break;
                    default:
                        // An unsupported type stops the whole loop in the caller; files already
                        // written or pages already printed for earlier shipments remain.
                        throw new NotSupportedException(string.Format("Nem támogatott nemzetközi küldemény típus. Típus: {0}", nemzetkoziKuldemeny.Tipus));
                }

                return nemzetkoziManager;
            }




            /// <summary>
            ///     Megrendelésnél akkor generál kép cimirato(ka)t, ha ez az idő
            ///     az "email érkezett az ügyfélnél"
            /// </summary>
            /// <param name="pJegyzek">megrendeléshez tartalmazó feladójegyzék</param>
            /// <returns></returns>
            public string CimiratKepekGeneralasMegrendeleshez(NemzetkoziFeladojegyzek pJegyzek)
            {
                //nem vezetek tovabbra se be a kuldemeny tablaba a nemzetkoziak mar nem ezzel mennek.
                return string.Empty;
            }

            /// <summary>
            /// A null list throws and an empty list does nothing. Only shipments with EmailStatusz
            /// above zero are handled, each through its own newly created manager.
            /// </summary>
            public void EmailKuldes(IList<NemzetkoziKuldemeny> nyomtatandoKuldemenyek)
            {
                if (nyomtatandoKuldemenyek == null)
                {
                    throw new ArgumentNullException("nyomtatandoKuldemenyek");
                }

                if (nyomtatandoKuldemenyek.Count > 0)
                {
                    var emailekByCimzett = new Dictionary<string, Email>();
                    foreach (var nyomtatandoKuldemeny in nyomtatandoKuldemenyek.Where(i => i.EmailStatusz > 0))
                    {
                        NemzetkoziManagerBase manager = CimiratManagerLetrehozasa(nyomtatandoKuldemeny);
                        // Mentes runs before the manager is asked for this shipment's document
                        // further down.
                        manager.Mentes();

                        // The sender address is read again for each shipment; if either it or the
                        // recipient is blank or whitespace, the shipment is skipped and its status
                        // is left as it was.
                        string feladoEmailCim = new EmailCimManager().GetTajekoztatoEmailCimek().Felado;
                        // Labels go back to the address of whoever submitted the feladójegyzék,
                        // and that address is added as one To entry without splitting.
                        string cimzettCim = nyomtatandoKuldemeny.Feladojegyzek.FeladoEmail;

                        if (!(string.IsNullOrWhiteSpace(feladoEmailCim) || string.IsNullOrWhiteSpace(cimzettCim)))
                        {
                            Email email = null;
                            // Shipments whose feladójegyzék has the same sender address share one
                            // e-mail and one callback.
                            if (!emailekByCimzett.ContainsKey(cimzettCim))
                            {
                                email = new Email(null) { Azonosito = Guid.NewGuid() };
                                var msg = new EmailMessage();

                                msg.Sender = new EmailAddress(feladoEmailCim);
                                msg.To.Add(cimzettCim);
                                email.Tipus = EmailTipus.Cimirat;
                                email.KuldesBefejezodott = new NemzetkoziCimiratKuldes(
                                    new List<NemzetkoziKuldemenyEntity>());

                                msg.Subject = "Címiratok";
                                email.Message = msg;

                                emailekByCimzett.Add(cimzettCim, email);
                            }

                            if (email == null)
                                email = emailekByCimzett[cimzettCim];

                            var dokumentum = manager.GetPdfDokumentumByKuldemeny(nyomtatandoKuldemeny);

                            // Only a shipment with a document file is registered with the
                            // callback, attached and marked in progress.
                            if (dokumentum != null && !string.IsNullOrEmpty(dokumentum.FileName))
                            {
                                var callback = email.KuldesBefejezodott as NemzetkoziCimiratKuldes;
                                if (callback != null)
                                {
                                    callback.AddKuldemeny(nyomtatandoKuldemeny);
                                }
                                email.Message.Attachments.Add(new EmailAttachment(dokumentum.FileName));
                                nyomtatandoKuldemeny.EmailStatusz = NemzetkoziKuldemeny.CimiratEmailStatus.Folyamatban;
                            }
                        }
                    }
                    // E-mails are queued after the loop, so each one already holds every
                    // attachment for its address.
                    foreach (var item in emailekByCimzett)
                    {
                        EmailManager.Instance.AddEmail(item.Value);
                    }
                }
            }

            /// <summary>
            /// Completion callback for an international label e-mail. Once the send finishes, it
            /// writes Elkuldve or Sikertelen to every collected shipment's stored row.
            /// </summary>
            private class NemzetkoziCimiratKuldes : IKuldesBefejezve
            {
                private readonly IList<NemzetkoziKuldemenyEntity> _kuldemenyek;

                public NemzetkoziCimiratKuldes(List<NemzetkoziKuldemenyEntity> kuldemenyek)
                {
                    _kuldemenyek = kuldemenyek;
                }

                /// <summary>
                /// Uses one local unit of work for all collected shipments: each entity and its
                /// stored row get Elkuldve or Sikertelen, and a single Commit saves them. The
                /// Aggregate seed is returned unchanged and serves only as a loop.
                /// </summary>
                void IKuldesBefejezve.KuldesVege(bool bSikeres)
                {
                    using (var ctx = new UnitOfWorkLocalDb())
                    {
                        _kuldemenyek.Aggregate(
                            1, (current, item) =>
                            {
                                item.CimiratEmailStatusz = bSikeres
                                    ? (int)NemzetkoziKuldemeny.CimiratEmailStatus.Elkuldve
                                    : (int)NemzetkoziKuldemeny.CimiratEmailStatus.Sikertelen;
                                var k = ctx.NemzetkoziKuldemenyRepo.GetKuldemenyById(item.Id);
                                k.CimiratEmailStatusz = item.CimiratEmailStatusz;
                                return current;
                            });
                        ctx.Commit();
                    }
                }

                /// <summary>
                /// Stores the shipment's entity, whose Id later locates the database row to update.
                /// </summary>
                public void AddKuldemeny(NemzetkoziKuldemeny pKuldemeny)
                {
                    _kuldemenyek.Add(pKuldemeny.GetEntity());
                }
            }
        }
    }
}
