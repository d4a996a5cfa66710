/*
 * Builds one outgoing e-mail of three kinds (error report, customer service, customer instruction
 * about a domestic or international shipment) and queues it on an EmailManager. The constructor
 * fixes the kind and, for Hiba and Ugyfelszolgalat, fills recipient, CC, subject and sender from
 * EmailCimManager. For Ugyfelrendelkezes these come later from SetKuldemeny or
 * SetNemzetkoziKuldemeny, which also set the attachments and body text. SetHibaSzoveg fills the
 * body for Hiba only, and UpdateRequired tells listeners after these setters change state.
 * EmailKuld then reads the shared fields to compose the message, with the HTML body supplied by
 * the caller.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Text;
using System.Windows;
using System.Windows.Threading;
using Cimiratkitolto.Model;
using static System.Environment;
using Cimiratkitolto.Logic.Common;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Composes one outgoing e-mail of three kinds; the kind is fixed at construction and decides
    /// which setters fill in addresses, subject and body.
    /// </summary>
    public class Hibajelzes
    {
        /// <summary>
        /// The byte values 0–2 select which address lookup runs in the constructor and which
        /// setters act on later calls.
        /// </summary>
        public enum JelzesMuvelet : byte { Hiba = 0, Ugyfelszolgalat = 1, Ugyfelrendelkezes = 2 }
        /// <summary>
        /// Set once in the constructor; every setter and EmailKuld branch on it, so the kind of an
        /// instance never changes.
        /// </summary>
        private readonly JelzesMuvelet mjelzestipus;
        /// <summary>
        /// Never null after construction; Email is overwritten by each address lookup, while Nev
        /// and Id come only from the user passed to the constructor.
        /// </summary>
        private readonly _Ugyfel moUgyfel;
        /// <summary>
        /// May hold several addresses separated by ';' or ','; EmailKuld splits them into separate
        /// recipients.
        /// </summary>
        private string mCimzettEmail;
        /// <summary>
        /// Holds the body text built by SetHibaSzoveg or one of the three builders; each call
        /// replaces it completely, so the last call wins.
        /// </summary>
        private string mHibaleiro;
        private Kuldemeny mKuldemeny;
        private NemzetkoziKuldemeny mNemzetkoziKuldemeny;
        private IFeladojegyzek mFeladojegyzek;
      /// <summary>
      /// Starts empty, so Hiba and Ugyfelszolgalat mails carry no attachments; only the shipment
      /// setters put file paths here.
      /// </summary>
      private List<String> mAttachments = new  List<String>();
        /// <summary>
        /// Read once per instance from the "version" appSettings key; a missing key gives null,
        /// which string.Format prints as empty text.
        /// </summary>
        readonly string version = ConfigurationManager.AppSettings.Get("version");
        private string mMasolat;
        private string mTargy;
        OperatingSystem osInfo = Environment.OSVersion;
        /// <summary>
        /// Raised by SetKuldemeny, SetNemzetkoziKuldemeny and SetHibaSzoveg for the Hiba kind,
        /// never from the constructor.
        /// </summary>
        public event EventHandler UpdateRequired;

        protected void OnUpdateRequired()
        {
            // With no subscribers this is a no-op.
            if (UpdateRequired != null)
                UpdateRequired(this, EventArgs.Empty);
        }

        public void SetKuldemeny(Kuldemeny kuldemeny)
        {
            // Calls for any other kind are ignored silently, with no update event.
            if (mjelzestipus == JelzesMuvelet.Ugyfelrendelkezes)
            {
                EmailCimManager _emailCimManager = new EmailCimManager();
                mKuldemeny = kuldemeny;
                // The lookup is keyed by the shipment's dispatch register, so a null kuldemeny or
                // Feladojegyzek throws here before any field changes.
                var cimek = _emailCimManager.GetUgyfelRendelkezesEmailCimek(kuldemeny.Feladojegyzek);
                mCimzettEmail = cimek.Cimzett;
                mMasolat = cimek.CC;
                mTargy = cimek.Targy;
                // The sender comes from the address lookup, so an empty Felado here makes
                // EmailKuld refuse to send for this kind.
                moUgyfel.Email = cimek.Felado;
                // Replaces any earlier attachment list with the files of this shipment's dispatch
                // folder.
                mAttachments = kuldemeny.Feladojegyzek.GetFilesFromEfjFolder();
                mFeladojegyzek = kuldemeny.Feladojegyzek;
                // Runs after mKuldemeny is set, because the builder reads every value from that
                // field.
                UgyfelrendelkezesHibaleiroba();
                // Raised last so listeners see the addresses, attachments and body already updated
                // together.
                OnUpdateRequired();
            }
        }

        /// <summary>
        /// Same flow as SetKuldemeny, but builds the body from the international shipment.
        /// </summary>
        public void SetNemzetkoziKuldemeny(NemzetkoziKuldemeny kuldemeny)
        {
            if (mjelzestipus == JelzesMuvelet.Ugyfelrendelkezes)
            {
                EmailCimManager _emailCimManager = new EmailCimManager();
                mNemzetkoziKuldemeny = kuldemeny;
                var cimek= _emailCimManager.GetUgyfelRendelkezesEmailCimek(kuldemeny.Feladojegyzek);
                mCimzettEmail = cimek.Cimzett;
                mMasolat =cimek.CC;
                mTargy = cimek.Targy;
                moUgyfel.Email = cimek.Felado;
                mAttachments = kuldemeny.Feladojegyzek.GetFilesFromEfjFolder();
                mFeladojegyzek = kuldemeny.Feladojegyzek;
                // The only step that differs from SetKuldemeny; it reads mNemzetkoziKuldemeny,
                // which is assigned above.
                NemzetkoziUgyfelrendelkezesHibaleiroba();
                OnUpdateRequired();
            }
        }

        /// <summary>
        /// Maps the Windows version number to a display name; anything newer than 6.1, including
        /// Windows 8 and 10, falls through to "Unknown".
        /// </summary>
        private string GetOpertatingSystemName()
        {
            OperatingSystem os = Environment.OSVersion;
            String osName = "Unknown";

            // Platforms other than the two Windows families, such as Unix, keep "Unknown".
            switch (os.Platform)
            {
                case PlatformID.Win32Windows:

                    // On the Win9x platform only the minor version tells the releases apart: 0, 10
                    // and 90.
                    switch (os.Version.Minor)
                    {
                        case 0:
                            osName = "Windows 95";
                            break;
                        case 10:
                            osName = "Windows 98";
                            break;
                        case 90:
                            osName = "Windows ME";
                            break;

                    }
                    break;
                case PlatformID.Win32NT:
                    // Major versions 3 and 4 map directly, while 5 and 6 are split by minor
                    // version; for example 6.1 gives "Windows 7" and 6.2 matches no case and stays
                    // "Unknown".
                    switch (os.Version.Major)
                    {
                        case 3:
                            osName = "Windws NT 3.51";
                            break;
                        case 4:
                            osName = "Windows NT 4";
                            break;
                        case 5:
                            // Minor 0, 1 and 2 give 2000, XP and Server 2003; any other minor
                            // keeps "Unknown".
                            switch (os.Version.Minor)
                            {
                                case 0:
                                    osName = "Windows 2000";
                                    break;

                                case 1:
                                    osName = "Windows XP";
                                    break;
                                case 2:
                                    osName = "Windows Server 2003";
                                    break;
                            }
                            break;
                        case 6:
                            switch (os.Version.Minor)
                            {
                                case 0:
                                    osName = "Windows Vista";
                                    break;

                                case 1:
                                    osName = "Windows 7";
                                    break;


                            }
                            break;
                    }
                    break;
            }
            return osName;
        }


        /// <summary>
        /// For Ugyfelrendelkezes the addresses and body stay unset here; SetKuldemeny or
        /// SetNemzetkoziKuldemeny must be called before sending, or CimzettEmail is null in
        /// EmailKuld.
        /// </summary>
        public Hibajelzes(JelzesMuvelet jelzestipus, FelhasznaloEntity aktualisfelhasznalo)
        {
            // Starting empty rather than null lets EmailKuld skip the CC step cleanly when no
            // lookup has run.
            mMasolat = "";
            Megjegyzes = "";

            EmailCimManager _emailCimManager = new EmailCimManager();
            // Email starts empty so a missing user or address lookup still leaves a non-null
            // sender address.
            moUgyfel = new _Ugyfel() { Email = "" };
            // With a null user, Nev and Id stay null; the sender then has no display name and
            // UgyfelHibaleiroba writes empty lines for them.
            if (aktualisfelhasznalo != null)
            {
                moUgyfel.Nev = aktualisfelhasznalo.FelhasznaloNev;
                moUgyfel.Id = aktualisfelhasznalo.Azonosito;
            }
            mjelzestipus = jelzestipus;

            Cimiratkitolto.Model.EmailCimzesAdatok cimek;
            // Hiba gets only its addresses here and its body later from SetHibaSzoveg;
            // Ugyfelszolgalat gets its body at once.
            switch (mjelzestipus)
            {
                case JelzesMuvelet.Hiba:
                    cimek = _emailCimManager.GetHibajelzesEmailCimek();
                    mCimzettEmail = cimek.Cimzett;
                    mMasolat = cimek.CC;
                    mTargy = cimek.Targy;
                    moUgyfel.Email = cimek.Felado;

                    break;

                case JelzesMuvelet.Ugyfelszolgalat:

                    cimek = _emailCimManager.GetUgyfelszolgalatEmailCimek();
                    mCimzettEmail = cimek.Cimzett;
                    mMasolat = cimek.CC;
                    mTargy = cimek.Targy;
                    moUgyfel.Email = cimek.Felado;
                    // Runs after the sender address is set, because the body includes
                    // Ugyfel.Email.
                    UgyfelHibaleiroba();
                    break;

                case JelzesMuvelet.Ugyfelrendelkezes:
                    //Ide nem szabad eljutni (setKuldemenynél kell beállítani)
                    break;
                 default:
                    break;

                   
            }
        }

        public _Ugyfel Ugyfel
        {
            get { return moUgyfel; }
        }

        public string CimzettEmail
        {
            get { return mCimzettEmail; }
        }

        public string Masolat
        {
            get { return mMasolat; }
            // Settable so a caller can change the CC list after the lookup; EmailKuld reads this
            // property, not the lookup.
            set { mMasolat = value; }
        }

        public string Megjegyzes
        {
            get;
            set;
        }

        public string Hibaleiro
        {
            get { return mHibaleiro; }
        }

        /// <summary>
        /// Only the Hiba kind takes free text; it is prefixed with OS, service pack, bitness and
        /// the configured version. Other kinds ignore the call.
        /// </summary>
        public void SetHibaSzoveg(string hibaleiras)
        {
            switch (mjelzestipus)
            {
                case JelzesMuvelet.Hiba:
                    // For example, 64-bit Windows 7 with "Service Pack 1" and the text "x" gives
                    // "Operációs rendszer: Windows 7 Service Pack 1 64 bites; Címiratkitöltő
                    // verzió: <version>; x".
                    mHibaleiro = string.Format("Operációs rendszer: {0} {1} {2}; Címiratkitöltő verzió: {3}; {4}",
                        GetOpertatingSystemName(),
                        Environment.OSVersion.ServicePack,
                        Environment.Is64BitOperatingSystem ? "64 bites" : "32 bites",
                        version,
                        hibaleiras);
                    OnUpdateRequired();
                    break;
                case JelzesMuvelet.Ugyfelszolgalat:                    
                    break;
                case JelzesMuvelet.Ugyfelrendelkezes:                    
                    break;
            }
        }


        /// <summary>
        /// Writes name, id and sender address as three lines, each ending in a newline; a null
        /// value yields an empty line.
        /// </summary>
        private void UgyfelHibaleiroba()
        {
            var sb = new StringBuilder();
            sb.AppendLine(string.Format("{0}", Ugyfel.Nev));
            sb.AppendLine(string.Format("{0}", Ugyfel.Id));
            sb.AppendLine(string.Format("{0}", Ugyfel.Email));
            mHibaleiro = sb.ToString();
        }


        /// <summary>
        /// A küldemény adataival bővíti az E-mail szövegét
        /// </summary>
        private void UgyfelrendelkezesHibaleiroba()
        {
            var sb = new StringBuilder();
            sb.AppendLine(string.Format("Azonosító: {0}", mKuldemeny.Azonosito));
            sb.AppendLine(string.Format("Feladás: {0}", mKuldemeny.Feladojegyzek.Feladas.ToString("yyyy-MM-dd HH:mm")));
            sb.AppendLine(string.Format("{0}: {1}", Lokalizacio.Instance.GetUIStringMagyar("UTANVETEL"), mKuldemeny.Utanvetel));
            sb.AppendLine(String.Format("Címadatok:"));            
            if (!string.IsNullOrEmpty(mKuldemeny.CimzettNev))
            {
                sb.AppendLine(string.Format("{0}", mKuldemeny.CimzettNev));
            }

            // A null or empty street name selects the free-form address line.
            if (string.IsNullOrEmpty(mKuldemeny.CimzettKozteruletNev))
            {
                // Both branches write postcode and settlement first; only the second line differs.
                sb.AppendLine(string.Format("{0} {1}", mKuldemeny.CimzettIranyitoszam, mKuldemeny.CimzettTelepules));
                sb.AppendLine(string.Format("{0}", mKuldemeny.CimzettCim));
            }
            else
            {
                sb.AppendLine(string.Format("{0} {1}", mKuldemeny.CimzettIranyitoszam, mKuldemeny.CimzettTelepules));
                // The structured line joins name, type and house number with spaces, e.g. "Fő",
                // "utca", "1" gives "Fő utca 1"; null parts leave extra spaces.
                sb.AppendLine(string.Format("{0} {1} {2}", mKuldemeny.CimzettKozteruletNev, mKuldemeny.CimzettKozteruletJelleg, mKuldemeny.CimzettKozteruletHazszam));
            }

            // Written unconditionally, so an empty remark still adds a blank line.
            sb.AppendLine(string.Format("{0}", mKuldemeny.Megjegyzes));
            // Phone and e-mail are added only when non-empty, so no bare "tel:" or "email:" labels
            // appear.
            if (!string.IsNullOrEmpty(mKuldemeny.CimzettTelefon))
            {
                sb.AppendLine(string.Format("tel: {0}", mKuldemeny.CimzettTelefon));
            }

            if (!string.IsNullOrEmpty(mKuldemeny.CimzettEmail))
            {
                sb.AppendLine(string.Format("email: {0}", mKuldemeny.CimzettEmail));
            }
            mHibaleiro = sb.ToString();
        }

      private void  NemzetkoziUgyfelrendelkezesHibaleiroba()
        {
            var sb = new StringBuilder();
            sb.AppendLine(string.Format("Azonosító: {0}", mNemzetkoziKuldemeny.Azonosito));
            sb.AppendLine(string.Format("Feladás: {0}", mNemzetkoziKuldemeny.Feladojegyzek.Feladas.ToString("yyyy-MM-dd HH:mm")));
            sb.AppendLine(string.Format("{0}: {1}",Lokalizacio.Instance.GetUIStringMagyar("UTANVETEL"),mNemzetkoziKuldemeny.Utanvetel));
            sb.AppendLine(String.Format("Címadatok:"));
            if (!string.IsNullOrEmpty(mNemzetkoziKuldemeny.CimzettNev))
            {
                sb.AppendLine(string.Format("{0}", mNemzetkoziKuldemeny.CimzettNev));
            }
            
                // Unlike the domestic builder there is no street-name branch; the free-form
                // CimzettCim line is always used.
                sb.AppendLine(string.Format("{0} {1}", mNemzetkoziKuldemeny.CimzettIranyitoszam, mNemzetkoziKuldemeny.CimzettTelepules));
                sb.AppendLine(string.Format("{0}", mNemzetkoziKuldemeny.CimzettCim));
            
            sb.AppendLine(string.Format("{0}", mNemzetkoziKuldemeny.Megjegyzes));
            if (!string.IsNullOrEmpty(mNemzetkoziKuldemeny.CimzettTelefon))
            {
                sb.AppendLine(string.Format("tel: {0}", mNemzetkoziKuldemeny.CimzettTelefon));
            }

            if (!string.IsNullOrEmpty(mNemzetkoziKuldemeny.CimzettEmail))
            {
                sb.AppendLine(string.Format("email: {0}", mNemzetkoziKuldemeny.CimzettEmail));
            }
            mHibaleiro = sb.ToString();
        }

       /// <summary>
       /// Returns an empty string on success, otherwise emailerror followed by the exception
       /// message; nothing is thrown to the caller. The mail is only queued on the manager, not
       /// sent here.
       /// </summary>
       public string EmailKuld(EmailManager emailManager, string emailerror, string leveltartalma)
        {
            // Stays empty unless the catch below runs, so an empty result means the mail was
            // queued.
            string ret = "";
            try
            {
                var msg = new EmailMessage();
                // Built before the check below, so for Hiba and Ugyfelszolgalat an empty sender
                // address passes through unchanged.
                msg.Sender = new EmailAddress(Ugyfel.Email, Ugyfel.Nev);


                // The customer-instruction mail needs a sender address from the lookup; the other
                // kinds may go out with an empty one.
                if (mjelzestipus == JelzesMuvelet.Ugyfelrendelkezes && string.IsNullOrWhiteSpace(msg.Sender.Address))
                {
                    throw new Exception(Lokalizacio.Instance.GetUIString("UgyfelrendelkezesHianyzoFelado"));
                }

                //Címzett
                foreach (var cim in CimzettEmail.Split(new char[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    if (!string.IsNullOrEmpty(cim))
                        msg.To.Add(cim.Trim());
                }

                //Másolat
                if (!string.IsNullOrEmpty(Masolat))
                {
                    foreach (var cim in Masolat.Split(new char[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
                    {
                        if (!string.IsNullOrEmpty(cim))
                            msg.Cc.Add(cim.Trim());
                    }
                }

                // mTargy is null for Ugyfelrendelkezes until a shipment setter runs; string.Format
                // then gives an empty subject.
                msg.Subject =
            string.Format("{0}", mTargy);
                msg.IsBodyHtml = true;
                // The caller's content is sent as HTML; mHibaleiro is not used here.
                msg.Body = leveltartalma;

               
                if (mAttachments != null && mAttachments.Count > 0)
                {
                    foreach (var item in mAttachments)
                    {
                        // Each stored path becomes one attachment, in list order.
                        var file = new EmailAttachment(item);
                        msg.Attachments.Add(file);
                    }
                }
                // Every kind is queued with the same type, HibajelzesAFeladonak, and an empty
                // Uzenet.
                var email = new Email(null)
                {
                    Message = msg,
                    Tipus = EmailTipus.HibajelzesAFeladonak,
                    Uzenet = ""
                };
                // The last step in the try, so any earlier exception leaves nothing queued.
                emailManager.AddEmail(email);
      
            }
            catch (Exception ex)
            {
                // For example, emailerror "Küldés sikertelen" and message "X" give "Küldés
                // sikertelen (Hiba:X)".
                ret = String.Format("{0} (Hiba:{1})", emailerror, ex.Message);
            }
            return ret;
        }

       
    }
}
