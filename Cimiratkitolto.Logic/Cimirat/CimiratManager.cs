/*
 * Prints, saves as PDF or e-mails domestic address labels for the shipment list in Kuldemenyek,
 * splitting it between a normal-label manager and an inverse-label manager. The first shipment's
 * feladójegyzék decides the mode for the whole list: in a lehívásos list every shipment goes to
 * the inverse manager, otherwise shipments are sorted by type and inverse flag. Both output
 * methods read per-item limits from the local database by posting date, rebuild the two managers
 * from scratch and then hand them to saving or printing. EmailKuldes saves inverse labels, groups
 * shipments by recipient address and queues one e-mail per recipient, whose completion callback
 * writes the send result back to each shipment's stored row.
 */
#region using directives

using System;
using System.Collections.Generic;
using System.Drawing.Printing;
using System.Linq;
using ceTe.BelleTor;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using ClsStr1;
using PdfPage = Cimiratkitolto.Logic.PdfTools.PdfPage;

#endregion

namespace Cimiratkitolto.Logic.Cimirat
{
    public class CimiratManager
    {
        /// <summary>
        /// Passed to PDFKeszites and Nyomtatas: Normal admits non-inverse A_175_UZL shipments,
        /// Inverz admits inverse shipments and Netcsomag admits A_176_NET shipments, or, in a
        /// lehívásos list, every shipment.
        /// </summary>
        public enum NyomtatandoCimiratTipus
        {
            Normal,
            Inverz,
            Lehivasos,
            Netcsomag
        }

        /// <summary>
        /// Settings handed to every label manager built by PDFKeszites and Nyomtatas; the two
        /// methods that build managers for e-mail or image output pass null instead.
        /// </summary>
        private readonly Model.CimiratNyomtatasBeallitas _nyomtatsiBeallitasok;
        private readonly QrKodManager _qrKodGenerator;

        /// <summary>
        ///     A normál csomagokat kezelő cimiratmanager.
        /// </summary>
        private UzletiCsomagNormalCimiratManager UzlNormalManager;

        /// <summary>
        ///     A visszkódos csomagokat kezelő cimiratmanager.
        /// </summary>
        private UzletiCsomagInverzCimiratManager UzlInverzManager;


        /// <summary>
        /// When no settings are given they are read once through a BeallitasokManager that is
        /// disposed right away. Kuldemenyek starts as an empty list so the Count checks in the
        /// output methods work on a new instance.
        /// </summary>
        public CimiratManager(QrKodManager qrKodManager, Model.CimiratNyomtatasBeallitas beallitasok = null)
        {
            Kuldemenyek = new List<Kuldemeny>();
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

        public IList<Kuldemeny> Kuldemenyek
        {
            get;
            set;
        }

        public Model.CimiratNyomtatasBeallitas NyomtatasiBeallitasok
        {
            get { return _nyomtatsiBeallitasok; }
        }

        /// <summary>
        /// Empty or null list gives false; a lehívásos list also gives false whatever it holds.
        /// Otherwise true if any shipment is neither inverse nor of type A_176_NET.
        /// </summary>
        public bool IsVanNormalKuldemeny
        {
            get
            {
                if (Kuldemenyek != null && Kuldemenyek.Count > 0)
                    if (!Kuldemenyek[0].Feladojegyzek.IsLehivasos)
                        return Kuldemenyek.Any(k => k.IsInverz == false && k.Tipus != "A_176_NET");
                    else
                        return false;
                return false;
            }
        }

        /// <summary>
        /// The counterpart of IsVanNormalKuldemeny: empty or null list gives false, a lehívásos
        /// list always gives true, otherwise true if any shipment is inverse or of type A_176_NET.
        /// </summary>
        public bool IsVanInverzNetKuldemeny
        {
            get
            {
                if (Kuldemenyek != null && Kuldemenyek.Count > 0)
                    if (!Kuldemenyek[0].Feladojegyzek.IsLehivasos)
                        return Kuldemenyek.Any(k => k.IsInverz || k.Tipus == "A_176_NET");
                    else
                        return true;
                return false;
            }
        }

        /// <summary>
        /// Reads the "erth_teteles" service parameters valid at the given time and returns them as
        /// (A_175 K_ENY, A_176 K_ENY, A_175 K_UVT, A_176 K_UVT). Group codes are matched by prefix,
        /// and the first matching row wins. The output methods pass Item1 and Item3 to the normal
        /// manager and all four to the inverse manager.
        /// </summary>
        private Tuple<int, int, int, int> getTetelesErtekhatar(DateTime mikor, string pMegallAzon)
        {
            using (var context = new UnitOfWorkLocalDb())
            {
                var alap = context.TorzsadatRepo.ListSzolgParam(mikor, "erth_teteles");
                var ertnorm =
                    alap.FirstOrDefault(
                        p =>
                            p.sSzolgCsopKod.StartsWith("A_175") &&
                            p.sSzolgId == "K_ENY");
                var ertralap =
                    alap.FirstOrDefault(
                        p =>
                            p.sSzolgCsopKod.StartsWith("A_176") &&
                            p.sSzolgId == "K_ENY");
                var utnorm = alap.FirstOrDefault(
                    p => p.sSzolgCsopKod.StartsWith("A_175") &&
                         p.sSzolgId == "K_UVT");
                var utralap = alap.FirstOrDefault(
                    p => p.sSzolgCsopKod.StartsWith("A_176") &&
                         p.sSzolgId == "K_UVT");
                // Each value stays 100000 when its row is missing, but TryParse sets its out
                // argument to 0 on failure, so a row whose sParErtek is not an integer yields 0
                // rather than 100000.
                int ertekhatarnormal = 100000, ertekhatarernet = 100000, utanvetnormal = 100000, utanvetnet = 100000;
                if (ertnorm != null)
                {
                    Int32.TryParse(ertnorm.sParErtek, out ertekhatarnormal);
                }
                if (utnorm != null)
                {
                    Int32.TryParse(utnorm.sParErtek, out utanvetnormal);
                }
                if (ertralap != null)
                {
                    Int32.TryParse(ertralap.sParErtek, out ertekhatarernet);
                }
                if (utralap != null)
                {
                    Int32.TryParse(utralap.sParErtek, out utanvetnet);
                }

                return Tuple.Create(ertekhatarnormal, ertekhatarernet, utanvetnormal, utanvetnet);
            }
        }

        public void PDFKeszites(string fileName, params NyomtatandoCimiratTipus[] pTipusok)
        {
            // Nothing happens on an empty list. Only the first shipment's feladójegyzék is checked
            // for lehívásos mode and posting date, so the list is expected to come from a single
            // feladójegyzék.
            if (Kuldemenyek.Count > 0)
            {
                Feladojegyzek fjegyzek = Kuldemenyek[0].Feladojegyzek;
                var e = getTetelesErtekhatar(fjegyzek.Feladas, null);
                // Uzleti csomagok
                UzlNormalManager = null;
                // Both managers are fields, so they are cleared first; a manager left from an
                // earlier call would otherwise be saved again even if no shipment qualified this
                // time.
                UzlInverzManager = null;
                if (!fjegyzek.IsLehivasos)
                {
                    foreach (Kuldemeny k in Kuldemenyek)
                    {
                        // Only A_175_UZL shipments get a normal label; a non-inverse shipment of
                        // any other type reaches output only through the A_176_NET test in the
                        // next loop.
                        if (k.Tipus == "A_175_UZL" && k.IsInverz == false &&
                            pTipusok.Contains(NyomtatandoCimiratTipus.Normal))
                        {
                            if (UzlNormalManager == null)
                            {
                                UzlNormalManager = new UzletiCsomagNormalCimiratManager(
                                    e.Item1,
                                    e.Item3,
                                    _nyomtatsiBeallitasok) { QrKodGenerator = _qrKodGenerator };
                            }

                            UzlNormalManager.AddKuldemeny(k);
                        }
                    }

                    foreach (Kuldemeny k in Kuldemenyek)
                    {
                        // An inverse A_176_NET shipment matches both tests but is added once,
                        // because the two tests are joined with OR inside a single check.
                        if ((k.IsInverz && pTipusok.Contains(NyomtatandoCimiratTipus.Inverz)) ||
                            ((k.Tipus == "A_176_NET" && pTipusok.Contains(NyomtatandoCimiratTipus.Netcsomag))))
                        {
                            if (UzlInverzManager == null)
                            {
                                UzlInverzManager = new UzletiCsomagInverzCimiratManager(
                                    e.Item1,
                                    e.Item2,
                                    e.Item3,
                                    e.Item4,
                                    _nyomtatsiBeallitasok) { QrKodGenerator = _qrKodGenerator };
                            }
                            UzlInverzManager.AddKuldemeny(k);
                        }
                    }
                }

                //ha lehivásos és be van jelölve a Netcsomag címirat
                else if (pTipusok.Contains(NyomtatandoCimiratTipus.Netcsomag))
                {
                    // In lehívásos mode the type and inverse flag are not checked: every shipment
                    // gets an inverse label. Without Netcsomag in pTipusok neither manager is
                    // created and no file is written.
                    foreach (Kuldemeny k in Kuldemenyek)
                    {
                        if (UzlInverzManager == null)
                        {
                            UzlInverzManager = new UzletiCsomagInverzCimiratManager(
                                e.Item1,
                                e.Item2,
                                e.Item3,
                                e.Item4,
                                _nyomtatsiBeallitasok) { QrKodGenerator = _qrKodGenerator };
                        }
                        UzlInverzManager.AddKuldemeny(k);
                    }
                }

                // The normal labels are saved under fileName, the inverse labels beside them with
                // "_inverz" before ".pdf" (under fileName when there are no normal labels).
                if (UzlNormalManager != null)
                {
                    UzlNormalManager.MentesEgyPdfbe(fileName);
                }

                if (UzlInverzManager != null)
                {
                    // For example, fileName "out\labels.pdf" with both managers present gives
                    // "out\labels_inverz.pdf", because ChangeExtension with null drops ".pdf"
                    // before the suffix is added.
                    UzlInverzManager.MentesEgyPdfbe(UzlNormalManager == null ? fileName : System.IO.Path.ChangeExtension(fileName, null) + "_inverz.pdf");
                }
            }
        }

        /// <summary>
        ///     Kiprintelendő címirat
        /// </summary>
        /// <param name="ps"></param>
        public void Nyomtatas(PrinterSettings ps, params NyomtatandoCimiratTipus[] pTipusok)
        {
            // Chooses shipments exactly as PDFKeszites does, then sends them to the printer given
            // by ps instead of to a file.
            if (Kuldemenyek.Count > 0)
            {
                Feladojegyzek fjegyzek = Kuldemenyek[0].Feladojegyzek;
                var e = getTetelesErtekhatar(fjegyzek.Feladas, null);

                UzlNormalManager = null;
                UzlInverzManager = null;
                if (!fjegyzek.IsLehivasos)
                {
                    foreach (Kuldemeny k in Kuldemenyek)
                    {
                        if (k.Tipus == "A_175_UZL" && k.IsInverz == false &&
                            pTipusok.Contains(NyomtatandoCimiratTipus.Normal))
                        {
                            if (UzlNormalManager == null)
                            {
                                UzlNormalManager = new UzletiCsomagNormalCimiratManager(
                                    e.Item1,
                                    e.Item3,
                                    _nyomtatsiBeallitasok) { QrKodGenerator = _qrKodGenerator };
                            }

                            UzlNormalManager.AddKuldemeny(k);
                        }
                    }

                    foreach (Kuldemeny k in Kuldemenyek)
                    {
                        if ((k.IsInverz && pTipusok.Contains(NyomtatandoCimiratTipus.Inverz)) ||
                            (k.Tipus == "A_176_NET" && pTipusok.Contains(NyomtatandoCimiratTipus.Netcsomag)))
                        {
                            if (UzlInverzManager == null)
                            {
                                UzlInverzManager = new UzletiCsomagInverzCimiratManager(
                                    e.Item1,
                                    e.Item2,
                                    e.Item3,
                                    e.Item4,
                                    _nyomtatsiBeallitasok) { QrKodGenerator = _qrKodGenerator };
                            }
                            UzlInverzManager.AddKuldemeny(k);
                        }
                    }
                }
                else if (pTipusok.Contains(NyomtatandoCimiratTipus.Netcsomag))
                {
                    foreach (Kuldemeny k in Kuldemenyek)
                    {
                        if (UzlInverzManager == null)
                        {
                            UzlInverzManager = new UzletiCsomagInverzCimiratManager(
                                e.Item1,
                                e.Item2,
                                e.Item3,
                                e.Item4,
                                _nyomtatsiBeallitasok) { QrKodGenerator = _qrKodGenerator };
                        }
                        UzlInverzManager.AddKuldemeny(k);
                    }
                }

                // Normal labels are printed before inverse labels, both with the same printer
                // settings.
                if (UzlNormalManager != null)
                {
                    UzlNormalManager.Nyomtatas(ps);
                }

                if (UzlInverzManager != null)
                {
                    UzlInverzManager.Nyomtatas(ps);
                }
            }
        }

        /// <summary>
        ///     Megrendelésnél akkor generál kép cimirato(ka)t, ha ez az idő
        ///     az "email érkezett az ügyfélnél"
        /// </summary>
        /// <param name="pJegyzek">megrendeléshez tartalmazó feladójegyzék</param>
        /// <returns></returns>
        public string CimiratKepekGeneralasMegrendeleshez(Feladojegyzek pJegyzek)
        {
	        // Replaces Kuldemenyek, so later calls to the properties and output methods see this
	        // list: every shipment of a lehívásos feladójegyzék, otherwise only the inverse ones.
	        Kuldemenyek = pJegyzek.IsLehivasos
                ? pJegyzek.Kuldemenyek.ToList()  
		        : pJegyzek.Kuldemenyek.Where(x => x.IsInverz).ToList();//Ezennel csak visszárus (net) kuldemenyekel foglalkozunk

	        string fileName = string.Empty;
	        var e = getTetelesErtekhatar(pJegyzek.Feladas, null);
	        if (Kuldemenyek != null && Kuldemenyek.Count > 0)
	        {
		        // Built with null settings, unlike the managers in PDFKeszites and Nyomtatas.
		        UzlInverzManager = new UzletiCsomagInverzCimiratManager(
			        e.Item1, e.Item2, e.Item3, e.Item4, null) { QrKodGenerator = _qrKodGenerator };

		        foreach (Kuldemeny k in Kuldemenyek)
		        {
			        UzlInverzManager.AddKuldemeny(k);
		        }

		        // kep leiro fajlok -> kep lepjunk ki az useingbol, mert vegul "consumeolja"
		        var beallitasManager = new BeallitasokManager();
		        // Saves to Cimiratok.pdf inside a new subfolder of the configured save path, named
		        // with the current time as yyyyMMdd_HHmmss. The path is read fresh from the
		        // database, not taken from the settings field. When there are no shipments, an
		        // empty string is returned.
		        fileName = string.Format(@"{0}\{1}\Cimiratok.pdf", beallitasManager.GetCimiratNyomtatasBeallitas().sCimiratMentesiUtvonal, DateTime.Now.ToString("yyyyMMdd_HHmmss"));
		        UzlInverzManager.MentesEgyPdfbe(fileName);
	        }
	        return fileName;
        }

        public void EmailKuldes(Feladojegyzek pJegyzek)
        {
            // Works on the current Kuldemenyek and uses pJegyzek only for its posting date.
            // Shipments with EmailStatusz above zero are saved through a new inverse manager,
            // which is then asked for each shipment's document while the e-mails are built.
            if (Kuldemenyek.Count > 0)
            {
                //Cimiratkit OP 63960
                var e = getTetelesErtekhatar(pJegyzek.Feladas, null);

                UzlInverzManager = new UzletiCsomagInverzCimiratManager(
                    e.Item1, e.Item2, e.Item3, e.Item4, null) { QrKodGenerator = _qrKodGenerator };
                foreach (var kuldemeny in Kuldemenyek.Where(k => k.EmailStatusz > 0))
                {
                    UzlInverzManager.AddKuldemeny(kuldemeny);
                }
                UzlInverzManager.Mentes();

                var emailekByCimzett = new Dictionary<string, Email>();
                // With no sender address configured, the labels are still saved but no e-mail is
                // built or queued.
                string feladoEmailCim = new EmailCimManager().GetTajekoztatoEmailCimek().Felado;

                if (!string.IsNullOrEmpty(feladoEmailCim))
                {
                    // csoportositas: kuldemeny -> cimzett email szerint
                    foreach (var kv in Kuldemenyek.Where(k => k.EmailStatusz > 0))
                    {
                        // An inverse shipment goes to its own recipient address. A non-inverse
                        // shipment in a lehívásos list goes to the feladójegyzék's sender address,
                        // and any other shipment gets an empty address and is skipped.
                        string cimzettCim = kv.IsInverz
                            ? kv.CimzettEmail
                            : (kv.Feladojegyzek.IsLehivasos ? kv.Feladojegyzek.FeladoEmail : string.Empty);

                        if (string.IsNullOrEmpty(cimzettCim))
                            continue;
                        Email email = null;
                        // E-mails are keyed by the raw address string, so shipments sharing the
                        // same string share one e-mail, while "a;b" and "b;a" produce two.
                        if (!emailekByCimzett.ContainsKey(cimzettCim))
                        {
                            email = new Email(null);
                            email.Azonosito = Guid.NewGuid();
                            var msg = new EmailMessage();

                            if (!string.IsNullOrEmpty(feladoEmailCim))
                            {
                                msg.Sender = new EmailAddress(feladoEmailCim);
                                // The address string may hold several addresses: "a;b,,c" splits
                                // into three To entries, and empty pieces are dropped.
                                string[] cimList = cimzettCim.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries);
                                foreach (var cim in cimList)
                                {
                                    if (!string.IsNullOrEmpty(cim))
                                        msg.To.Add(cim);
                                }
                                email.Tipus = EmailTipus.Cimirat;
                                email.KuldesBefejezodott = new CimiratKuldes(new List<KuldemenyEntity>());
                                msg.Subject = "Címiratok";
                                email.Message = msg;

                                emailekByCimzett.Add(cimzettCim, email);
                            }
                        }
                        if (email == null)
                            email = emailekByCimzett[cimzettCim];
                        var dokumentum = UzlInverzManager.GetPdfDokumentumByKuldemeny(kv);
                        if (dokumentum != null && !string.IsNullOrEmpty(dokumentum.FileName))
                        {
                            var callback = email.KuldesBefejezodott as CimiratKuldes;
                            if (callback != null)
                            {
                                callback.AddKuldemeny(kv);
                            }
                            // Several shipments can map to the same PDF file; the file is attached
                            // once, but every such shipment is still registered with the callback.
                            if (email.Message.Attachments.FirstOrDefault(x => x.FilePath == dokumentum.FileName) == null)
                                email.Message.Attachments.Add(new EmailAttachment(dokumentum.FileName));
                            // Only shipments whose document was found are marked in progress; the
                            // others keep their status.
                            kv.EmailStatusz = Kuldemeny.CimiratEmailStatus.Folyamatban;
                        }
                    }
                    // E-mails are queued only after all shipments are grouped, so each e-mail
                    // carries all attachments for its recipient.
                    foreach (var item in emailekByCimzett)
                    {
                        EmailManager.Instance.AddEmail(item.Value);
                    }
                }
            }
        }

        /// <summary>
        /// Completion callback for one label e-mail: it collects the entities of the shipments
        /// attached to that e-mail and writes the send result back to them.
        /// </summary>
        private class CimiratKuldes : IKuldesBefejezve
        {
            private readonly IList<KuldemenyEntity> _kuldemenyek;

            public CimiratKuldes(List<KuldemenyEntity> kuldemenyek)
            {
                _kuldemenyek = kuldemenyek;
            }

            void IKuldesBefejezve.KuldesVege(bool bSikeres)
            {
                using (var ctx = new UnitOfWorkLocalDb())
                {
                    // Aggregate is used as a loop: the seed is returned unchanged and the result
                    // is discarded. Each entity and its stored row get Elkuldve or Sikertelen, and
                    // one Commit saves them all together.
                    _kuldemenyek.Aggregate(
                        1, (current, item) =>
                        {
                            item.CimiratEmailStatusz = bSikeres
                                ? (int)Kuldemeny.CimiratEmailStatus.Elkuldve
                                : (int)Kuldemeny.CimiratEmailStatus.Sikertelen;
                            var k = ctx.KuldemenyRepo.GetKuldemenyById(item.Id);
                            k.CimiratEmailStatusz = item.CimiratEmailStatusz;
                            return current;
                        });
                    ctx.Commit();
                }
            }

            public void AddKuldemeny(Kuldemeny pKuldemeny)
            {
                _kuldemenyek.Add(pKuldemeny.GetEntity());
            }
        }
    }
}
