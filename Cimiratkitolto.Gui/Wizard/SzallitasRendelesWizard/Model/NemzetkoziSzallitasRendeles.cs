/*
 * Collects the data for one pickup request tied to a shipment list (NemzetkoziFeladojegyzek),
 * turns it into an HTML e-mail with attachments, and queues that e-mail. The constructor prefills
 * the contact, supplier post office and CC from saved settings and sets a default pickup window.
 * FeladojegyzekAdatainakBeallitasa then copies sender and quantity data from the list. SetMuvelet
 * chooses between a forecast, an order and a standalone order, and loads the matching sender,
 * recipients, subject and CC. Lezar saves the contact settings, builds the body, adds the
 * attachments and queues the message. The list must be set before SetMuvelet and Lezar, because
 * both read it.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Cimirat.Nemzetkozi;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Utils;
using Cimiratkitolto.Model;
using log4net.Util;
using static Cimiratkitolto.Gui.GlobalStatic;

namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.Model
{
    /// <summary>
    /// State of one pickup forecast or order: sender, contact, quantities and the e-mail built from
    /// them.
    /// </summary>
    public class NemzetkoziSzallitasRendeles
    {
        /// <summary>
        /// Created once in the constructor and exposed only through getters, so callers edit their
        /// contents but never replace the instances.
        /// </summary>
        private readonly SzallitasRendelesEmail _szallitasRendelesEmail;
        private readonly Felado _felado;
        private readonly Kapcsolattarto _kapcsolattarto;
        /// <summary>
        /// The meaning of each value is given here: 1 regular, 2 differing forecast, 3 one-off
        /// order.
        /// </summary>
        private int _akcio; //1: Rendszeres, 2: eltérő előrejelzés, 3: eseti megrendelés
        /// <summary>
        /// Set only by FeladojegyzekAdatainakBeallitasa, and read by LevelGeneralas for the
        /// cost-bearer line.
        /// </summary>
        private FelhasznaloEntity _aktualisFelhasznalo;
        private int _alapMeretMeghaladoRaklap;
        private int _egyediKezelesu;
        private int _ejszakaiKezb;
        private int _extraKezb;
        /// <summary>
        /// Chooses the e-mail type in Lezar, the heading word in the body, "E" or "M" in the XML,
        /// and whether label files are attached.
        /// </summary>
        private bool _elorejelzes;
        /// <summary>
        /// Result of the last address lookup in SetMuvelet. It is kept between calls, so an
        /// operation not in that switch reuses the previous result.
        /// </summary>
        private EmailCimzesAdatok _emailCimAdatok;
        private bool _isCimiratIgeny;
        private string _megjegyzes;
        private int _raklapcsere;
        private bool _editalhatoMennyiseg;
        private bool _lathatoMegrendeles;
        /// <summary>
        /// Copied from the list, and decides which branch of TemaSzoveg supplies the topic text.
        /// </summary>
        private bool _lehivasos;
        /// <summary>
        /// Only the date part is printed, as yyyy.MM.dd.
        /// </summary>
        private DateTime _atvetel;
        private DateTime _atvetelidoIg;
        private DateTime _atvetelidoTol;
        /// <summary>
        /// Null until FeladojegyzekAdatainakBeallitasa runs. SetMuvelet, LevelGeneralas and the
        /// order branch of Lezar all read it.
        /// </summary>
        private NemzetkoziFeladojegyzek mfeladojegyzek;
        private int _varhatoMenny40Alatt;
        private int _varhatoMenny40Felett;
        /// <summary>
        /// Together with the over-40 kg count, this value can add the "RAK " subject prefix in
        /// Lezar.
        /// </summary>
        private int _varhatoMennyisegRaklapos;

        public NemzetkoziSzallitasRendeles()
        {
            // These three objects must exist before the settings below are copied into them.
            _felado = new Felado();
            _kapcsolattarto = new Kapcsolattarto();
            _szallitasRendelesEmail = new SzallitasRendelesEmail();

            // Defaults: today, with the window start clamped to 8..18 and its end two hours later
            // clamped to 10..20. For example, at 19:40 the window is 18:00-20:00, and at 06:10 it
            // is 08:00-10:00.
            Atvetel = DateTime.Now.Date;

            // Example of the end time: a start of 14:00 gives an end of 16:00.
            var ora = DateTime.Now.Hour;
            if (ora < 8)
                ora = 8;
            if (ora > 18)
                ora = 18;

            // AtvetelidoTol is still default(DateTime) at this point, so its year, month and day
            // come out as 0001-01-01. Only the hour is meaningful, and only HH:mm is printed
            // later.
            AtvetelidoTol = new DateTime(AtvetelidoTol.Year, AtvetelidoTol.Month, AtvetelidoTol.Day, ora, 0, 0);

            // AddHours(2) on the 0001-01-01 start keeps the same date, because the start hour is
            // at most 18.
            ora = AtvetelidoTol.AddHours(2).Hour;
            if (ora < 10)
                ora = 10;
            if (ora > 20)
                ora = 20;
            AtvetelidoIg = new DateTime(AtvetelidoIg.Year, AtvetelidoIg.Month, AtvetelidoIg.Day, ora, 0, 0);

            // Contact, supplier post office and CC are prefilled from the values the last Lezar
            // saved.
            MegrendelesBeallitasok megrendelesBeallitasok;
            // The settings are read once, and the manager is disposed straight after reading.
            using (var m = new BeallitasokManager())
            {
                megrendelesBeallitasok = m.GetMegrendelesBeallitasok();
            }
            _kapcsolattarto.Nev = megrendelesBeallitasok.KapcsolattartoNev;
            _kapcsolattarto.Telefon = megrendelesBeallitasok.KapcsolattartoTelefon;
            _kapcsolattarto.Mobiltelefon = megrendelesBeallitasok.KapcsolattartoMobiltelefon;
            _felado.BeszallitoPostahely = megrendelesBeallitasok.BeszallitoPostahely;
            // The label-print request starts as false. FeladojegyzekAdatainakBeallitasa sets it to
            // false again.
            _isCimiratIgeny = false;
            _szallitasRendelesEmail.Masolat = megrendelesBeallitasok.MasolatEmail;
        }

        /// <summary>
        /// Sender, recipients, subject and CC for Lezar. SetMuvelet overwrites these fields
        /// whenever its lookup returns data.
        /// </summary>
        public SzallitasRendelesEmail EMail
        {
            get { return _szallitasRendelesEmail; }
        }

        public Felado Felado
        {
            get { return _felado; }
        }

        public Kapcsolattarto Kapcsolattarto
        {
            get { return _kapcsolattarto; }
        }

        /// <summary>
        /// Set by SetMuvelet together with the other visibility flags.
        /// </summary>
        public bool FelveohelyComboLathato { get; set; }
        public bool IsLathatoEloreJelzes { get; set; }

        public bool IsLathatoMegrendeles
        {
            get { return _lathatoMegrendeles; }
            set { _lathatoMegrendeles = value; }
        }

        public bool IsEditalhatoMennyiseg
        {
            get { return _editalhatoMennyiseg; }
            set { _editalhatoMennyiseg = value; }
        }

        /// <summary>
        /// Set only from the shipment list, in FeladojegyzekAdatainakBeallitasa.
        /// </summary>
        public bool IsLehivasos
        {
            get { return _lehivasos; }
            private set { _lehivasos = value; }
        }

        public bool EloreJelzes
        {
            get { return _elorejelzes; }
            set { _elorejelzes = value; }
        }

        /// <summary>
        /// Starts as today, and FeladojegyzekAdatainakBeallitasa replaces it with the list's
        /// posting date.
        /// </summary>
        public DateTime Atvetel
        {
            get { return _atvetel; }
            set { _atvetel = value; }
        }

        /// <summary>
        /// Only HH:mm of this value is read, in LevelGeneralas and CsatolmanyEloallitas.
        /// </summary>
        public DateTime AtvetelidoTol
        {
            get { return _atvetelidoTol; }
            set { _atvetelidoTol = value; }
        }

        public DateTime AtvetelidoIg
        {
            get { return _atvetelidoIg; }
            set { _atvetelidoIg = value; }
        }

        /// <summary>
        /// The quantity properties below are overwritten from the list's counts by
        /// FeladojegyzekAdatainakBeallitasa.
        /// </summary>
        public int VarhatoMennyiseg_40_alatt
        {
            get { return _varhatoMenny40Alatt; }
            set { _varhatoMenny40Alatt = value; }
        }

        public int VarhatoMennyiseg_40_felett
        {
            get { return _varhatoMenny40Felett; }
            set { _varhatoMenny40Felett = value; }
        }

        public int VarhatoMennyiseg_raklapos
        {
            get { return _varhatoMennyisegRaklapos; }
            set { _varhatoMennyisegRaklapos = value; }
        }

        public int AlapMeretMeghaladoRaklap
        {
            get { return _alapMeretMeghaladoRaklap; }
            set { _alapMeretMeghaladoRaklap = value; }
        }

        public int Raklapcsere
        {
            get { return _raklapcsere; }
            set { _raklapcsere = value; }
        }

        public int EgyediKezelesu
        {
            get { return _egyediKezelesu; }
            set { _egyediKezelesu = value; }
        }

        public int EjszakaiKezb
        {
            get { return _ejszakaiKezb; }
            set { _ejszakaiKezb = value; }
        }

        public int ExtraKezb
        {
            get { return _extraKezb; }
            set { _extraKezb = value; }
        }

        public bool IsCimiratIgeny
        {
            get { return _isCimiratIgeny; }
            set { _isCimiratIgeny = value; }
        }

        public string Megjegyzes
        {
            get { return _megjegyzes; }
            set { _megjegyzes = value; }
        }

        /// <summary>
        /// Read-only view of the list set by FeladojegyzekAdatainakBeallitasa. It stays null until
        /// then.
        /// </summary>
        public NemzetkoziFeladojegyzek Mfeladojegyzek => mfeladojegyzek;

        /// <summary>
        /// Saves the contact settings first, then builds and queues the e-mail. A failure at any
        /// step is wrapped with a localized message and returned. The settings may already be saved
        /// even when queuing fails.
        /// </summary>
        public Exception Lezar()
        {
            // A null return means the e-mail was queued.
            Exception res = null;
            try
            {
                // The saved values are read back by the constructor the next time this class is
                // created.
                var megrendelesBeallitasok = new MegrendelesBeallitasok
                {
                    KapcsolattartoNev = _kapcsolattarto.Nev,
                    KapcsolattartoTelefon = _kapcsolattarto.Telefon,
                    KapcsolattartoMobiltelefon = _kapcsolattarto.Mobiltelefon,
                    MasolatEmail = _szallitasRendelesEmail.Masolat,
                    BeszallitoPostahely = _felado.BeszallitoPostahely
                };
                using (var m = new BeallitasokManager())
                {
                    m.SaveMegrendelesek(megrendelesBeallitasok);
                }

                // Only a wrapper: its type, text and message are filled in further down.
                var email = new Email(null);

                // The sender address comes from the lookup in SetMuvelet, and the display name
                // from the sender's name.
                var mailMessage = new EmailMessage() {Sender = new EmailAddress(EMail.Felado, Felado.Nev)};
                // Recipients are separated by ';'. Empty segments, such as those left by a
                // trailing ';', are skipped, and each address is trimmed.
                var tmp = EMail.Email.Split(';');
                foreach (var s in tmp)
                {
                    // For the input "x; y;" the split gives "x", " y" and "", so two recipients
                    // are added: "x" and "y".
                    if (!string.IsNullOrEmpty(s))
                        mailMessage.To.Add(s.Trim());
                }

                // The CC is optional. A null or empty value adds no copy recipients.
                if (!string.IsNullOrEmpty(EMail.Masolat))
                {
                    var masolat = EMail.Masolat.Split(';');
                    foreach (var s in masolat)
                    {
                        if (!string.IsNullOrEmpty(s))
                            mailMessage.Cc.Add(s.Trim());
                    }
                }

                // Uses the same flag as the body heading and the XML Muvelet field, so all three
                // agree.
                email.Tipus = _elorejelzes ? EmailTipus.Szallitas_elorejelzes : EmailTipus.Szallitas_megrendeles;

                // The subject comes from the last SetMuvelet lookup, or from whatever a caller set
                // on EMail.
                string targy = EMail.Targy;

                // Any pallet, over-40 kg, special-handling or night-delivery item adds the "RAK "
                // prefix to the subject. The ?. makes a null list count as no pallets.
                if (VarhatoMennyiseg_raklapos > 0 || mfeladojegyzek?.RaklaposKuldemenyekSzama > 0 || VarhatoMennyiseg_40_felett > 0 ||
                    EgyediKezelesu > 0 || EjszakaiKezb > 0)
                {
                    // Example: subject "T" with one night-delivery item becomes "RAK T".
                    // Raklapcsere, ExtraKezb and AlapMeretMeghaladoRaklap do not add the prefix.
                    targy = "RAK " + targy;
                }

                mailMessage.Subject = targy;
                // The body must be sent as HTML, because LevelGeneralas emits <br/>, &nbsp; and
                // <b>.
                mailMessage.IsBodyHtml = true;
                mailMessage.Body = LevelGeneralas();

                // Only an order, not a forecast, carries the label images and the files from the
                // list's folder.
                if (!EloreJelzes)
                {
                    // The label manager receives the application's QR-code generator function.
                    var cimiratGeneralas = new NemzetkoziCimiratManager(new QrKodManager(App.Current.QrCodeGenerateFunc));
                    // A null or empty path means no image file, and the attachment is skipped.
                    var file = cimiratGeneralas.CimiratKepekGeneralasMegrendeleshez(mfeladojegyzek);
                    if (!String.IsNullOrEmpty(file))
                    {
                        CsatomanyHozzadasa(mailMessage, file);
                    }

                    // A null shipment list throws here; the catch then turns it into the returned
                    // error.
                    mfeladojegyzek.GetFilesFromEfjFolder().ForEach((efjFile) => { CsatomanyHozzadasa(mailMessage, efjFile); });
                }

                // The XML summary is built from the same fields as the body, so the two match.
                var csatomany = CsatolmanyEloallitas();

                // The XML summary is always attached, for forecasts and orders alike.
                var serializeCsatomany = SerializationHelper.XmlSerializeToByteArray(csatomany);
                // The attachment name is fixed, so every queued message carries the same file name
                // for the summary.
                CsatomanyHozzadasa(mailMessage, "szallitas_rendeles.xml", serializeCsatomany);

                // The text field is left empty, and the content travels in Message.
                email.Uzenet = "";

                email.Message = mailMessage;

                // The message is only queued here. Lezar returns once the message is in the queue,
                // not after it has been sent.
                App.Current.EmailManager.AddEmail(email);
            }
            catch (Exception ex)
            {
                // The message reads "<EMAILERROR text> (<ERROR text>:<original message>)". The
                // original exception is kept as the inner exception.
                res = new Exception(
                    string.Format("{0} ({1}:{2})", Lokalizacio.Instance.GetUIString("EMAILERROR"), Lokalizacio.Instance.GetUIString("ERROR"), ex.Message),
                    ex);
            }
            return res;
        }

        /// <summary>
        /// Returns an empty string for unlisted codes, including 2 for a call-off list.
        /// </summary>
        private string TemaSzoveg(int akcio)
        {
            //Szállítás téma:
            //rendszeres, eltérő előrejelzés, eseti megrendelés
            if (IsLehivasos)
            {
                // A call-off list has no case for code 2.
                switch (akcio)
                {
                    case 1:
                        return "Rendszeres lehívás megállapodás szerint";
                    case 3:
                        // Example: code 3 on a forecast gives "Eseti lehívás előrejelzése".
                        return $"Eseti lehívás {(EloreJelzes ? "előrejelzése" : "megrendelése")}";
                }
            }
            else
            {
                // Codes 1, 2 and 3 are handled here. Any other code falls through to the empty
                // string.
                switch (akcio)
                {
                    case 1:
                        return "Rendszeres beszállítás megállapodás szerint";
                    case 2:
                        return "Rendszeres beszállítás eltérő mennyiség előrejelzése";
                    case 3:
                        return $"Eseti beszállítás {(EloreJelzes ? "előrejelzése" : "megrendelése")}";
                }
            }

            // LevelGeneralas then prints the "Téma" line with no topic text after it.
            return string.Empty;
        }

        /// <summary>
        /// Builds the body as plain lines with AppendLine, then turns it into HTML in one step at
        /// the end.
        /// </summary>
        private string LevelGeneralas()
        {
            var sb = new StringBuilder();
            sb.AppendLine($"{"Tisztelt Címzett!"}");
            sb.AppendLine();
            // The topic comes from the code stored by SetMuvelet. Before that method runs, the
            // code is 0 and the topic is empty.
            sb.AppendLine($"{"Téma"}: {TemaSzoveg(_akcio)}");
            sb.AppendLine();

            // Only a one-off order gets the explanatory paragraph about estimated versus final
            // quantities.
            if (_akcio == 3) //eseti megrendelés esetén = foglalás
            {
                if (EloreJelzes)
                {
                    sb.AppendLine(
                        "Az üzenetben szereplő mennyiségek becsült adatok. A feladójegyzék lezárásakor újabb üzenet küld az ügyfél, melyben a végleges adatok lesznek láthatók. A szállításszervezést az előrejelzés alapján kell indítani. A szállítási igény teljesíthetőségéről e-mailben, vagy telefonon értesíteni kell a kapcsolattartót.");
                }
                else
                {
                    sb.AppendLine("Az üzenetben szereplő adatok végleges mennyiségek. A szállítás szervezés az ügyfél által küldött előrejelzés alapján történt.");
                }

                sb.AppendLine();
            }

            // Spaces become &nbsp; so the HTML body keeps the alignment of the leading-space
            // lines. A literal space inside a value is converted too.
            sb.AppendLine($"{"Rendszeres beszállítást végző postahely neve"}: {Felado.BeszallitoPostahely}".Replace(" ", "&nbsp;"));
            // The heading word switches between forecast and order on the same flag as the e-mail
            // type.
            sb.AppendLine($"Szállítás {(_elorejelzes ? "előrejelzés" : "megrendelés")} adatai:".Replace(" ", "&nbsp;"));
            sb.AppendLine();

            sb.AppendLine($"{"Felvevőhely"}:".Replace(" ", "&nbsp;"));
            // Felvevohely holds "postcode name", as built in FeladojegyzekAdatainakBeallitasa.
            sb.AppendLine($"{Felado.Felvevohely}".Replace(" ", "&nbsp;"));
            sb.AppendLine();

            sb.AppendLine($"{"Feladó adatok"}:".Replace(" ", "&nbsp;"));
            // Example: " Név: X" becomes "&nbsp;Név:&nbsp;X", so the leading space survives as an
            // indent in the HTML.
            sb.AppendLine($" {"Név"}: {Felado.Nev}".Replace(" ", "&nbsp;"));
            sb.AppendLine($" {"Cím"}: {Felado.Cim}".Replace(" ", "&nbsp;"));
            sb.AppendLine($" {"E-mail cím"}: {Felado.Email}".Replace(" ", "&nbsp;"));
            sb.AppendLine();

            sb.AppendLine($"{"Kapcsolattartói adatok"}:".Replace(" ", "&nbsp;"));
            sb.AppendLine($" {"Név"}: {Kapcsolattarto.Nev}".Replace(" ", "&nbsp;"));
            // Only the landline number is printed. The mobile number is saved in Lezar but does
            // not appear in the body.
            sb.AppendLine($" {"Telefon"}: {Kapcsolattarto.Telefon}".Replace(" ", "&nbsp;"));
            sb.AppendLine();

            sb.AppendLine($"{"Küldeményre vonatkozó adatok"}:".Replace(" ", "&nbsp;"));
            sb.AppendLine($" {"Átvétel dátuma"}: {Atvetel.ToString("yyyy.MM.dd")}".Replace(" ", "&nbsp;"));
            // Example: with the defaults the line shows "08:00 - 10:00" in 24-hour form.
            sb.AppendLine($" {"Átvétel időpontja"}: {AtvetelidoTol.ToString("HH:mm")} - {AtvetelidoIg.ToString("HH:mm")}".Replace(" ", "&nbsp;"));
            sb.AppendLine($" {"Várható mennyiség (40 kg alatti)"}: {_varhatoMenny40Alatt}".Replace(" ", "&nbsp;"));
            sb.AppendLine($" {"Várható mennyiség (40 kg feletti)"}: {_varhatoMenny40Felett}".Replace(" ", "&nbsp;"));
            sb.AppendLine($" {"Várható mennyiség (raklapos áruk)"}: {_varhatoMennyisegRaklapos}".Replace(" ", "&nbsp;"));
            sb.AppendLine($" {"Raklap alapméretét meghaladó raklapok száma"}: {_alapMeretMeghaladoRaklap}".Replace(" ", "&nbsp;"));
            sb.AppendLine($" {"Raklapcserére vonatkozó igény"}: {_raklapcsere}".Replace(" ", "&nbsp;"));
            sb.AppendLine();

            // The replace leaves the tags intact because "<b>" and "</b>" contain no spaces. Only
            // the text inside them gets &nbsp;.
            sb.AppendLine(
                $"<b> {"Címirat nyomtatásra vonatkozó igény"}: {(_isCimiratIgeny ? "IGEN (A felvevő posta nyomtassa ki a címiratot és vigye ki feladó részére)" : "NEM (a csomag feladója kinyomtatja a címiratot)")}</b>".Replace(" ", "&nbsp;"));
            sb.AppendLine();

            sb.AppendLine($" {"Egyedi kezelésű küldemény"}: {_egyediKezelesu}".Replace(" ", "&nbsp;"));
            sb.AppendLine($" {"Éjszakai kézbesítésű küldemény"}: {_ejszakaiKezb}".Replace(" ", "&nbsp;"));
            sb.AppendLine($" {"Extra kézbesítésű küldemény"}: {_extraKezb}".Replace(" ", "&nbsp;"));
            // A null comment prints as nothing after the colon.
            sb.AppendLine($" {"Megjegyzés"}: {_megjegyzes}".Replace(" ", "&nbsp;"));
            // Both _aktualisFelhasznalo and mfeladojegyzek must already be set by
            // FeladojegyzekAdatainakBeallitasa, otherwise this throws.
            sb.AppendLine($" {"Költségviselő neve"}: {_aktualisFelhasznalo.FelhasznaloNev}".Replace(" ", "&nbsp;"));
            // The pickup place is read straight from the list here, while the Felvevőhely line
            // above uses the copy in Felado.
            sb.AppendLine($" {"Informatikai felvétel helye"}: {mfeladojegyzek.FelvevoHelyIrsz} {mfeladojegyzek.FelvevoHelyMegnevezes}".Replace(" ", "&nbsp;"));

            sb.AppendLine();
            sb.AppendLine();
            sb.AppendLine($"{"Üdvözlettel"}:".Replace(" ", "&nbsp;"));
            // The closing name is the same sender name as in the From display name.
            sb.AppendLine($"{Felado.Nev}".Replace(" ", "&nbsp;"));


            // Line breaks are converted last, so that every AppendLine ends up as an HTML <br/>.
            return sb.ToString().Replace(Environment.NewLine, "<br/>");
        }

        /// <summary>
        /// Builds a flat summary for the XML attachment. Every string taken from a property is
        /// coalesced to empty, so no field in the summary is null.
        /// </summary>
        private ElorejelzesMegrendelesCsatolmany CsatolmanyEloallitas()
        {
            // The time range has no spaces around the dash, for example "08:00-10:00". Yes/no
            // values are coded as "I"/"N", and the operation as "E" or "M".
            return new ElorejelzesMegrendelesCsatolmany()
            {
                Muvelet = _elorejelzes ? "E" : "M",
                FelvevoHely = $"{Felado.Felvevohely}",
                AtvetelDatum = Atvetel.ToString("yyyy.MM.dd"),
                AtvetelIdopont = $"{AtvetelidoTol.ToString("HH:mm")}-{AtvetelidoIg.ToString("HH:mm")}",
                Szallitas = TemaSzoveg(_akcio) ?? string.Empty,
                Kg40Alatt = _varhatoMenny40Alatt,
                Kg40Felett = _varhatoMenny40Felett,
                Raklapos = _varhatoMennyisegRaklapos,
                RaklapTulmeret = _alapMeretMeghaladoRaklap,
                Raklapcsere = _raklapcsere,
                EgyediKez = _egyediKezelesu,
                ExtraKez = _extraKezb,
                Ejszaka = _ejszakaiKezb,
                Megjegyzes = _megjegyzes ?? string.Empty,
                FeladoNev = Felado.Nev ?? string.Empty,
                FeladoCim = Felado.Cim ?? string.Empty,
                BeszPosta = Felado.BeszallitoPostahely ?? string.Empty,
                FeladoEmail = Felado.Email ?? string.Empty,
                KapcsolattartoNev = Kapcsolattarto.Nev ?? string.Empty,
                KapcsolattartoTel = Kapcsolattarto.Telefon ?? string.Empty,
                SzallitasEmail = EMail.Email ?? string.Empty,
                CimiratNyomtat = _isCimiratIgeny ? "I" : "N",
            };
        }

        /// <summary>
        /// Call after FeladojegyzekAdatainakBeallitasa, because the address lookup receives
        /// mfeladojegyzek. An unknown operation leaves the previous flags and addresses unchanged.
        /// </summary>
        public void SetMuvelet(SzallitasRendelesMuvelet muvelet, int akcio)
        {
            // Errors are logged, not returned. After a failure the state may be partly updated.
            try
            {
                // The topic code is stored before the lookup, so it takes effect even if the
                // lookup throws.
                _akcio = akcio;

                // The manager is created on every call. Each case then asks it for the addresses
                // that match the operation.
                var manager = new EmailCimManager();

                switch (muvelet)
                {
                    // A forecast makes the quantities editable and hides the order section.
                    case SzallitasRendelesMuvelet.EloreJelzes:
                        _elorejelzes = true;
                        IsLathatoEloreJelzes = true;
                        _lathatoMegrendeles = false;
                        _editalhatoMennyiseg = true;
                        FelveohelyComboLathato = false;
                        _emailCimAdatok = manager.GetSzallitasElorejelzesEmailCimek(mfeladojegyzek);
                        break;
                    // A list-based order locks the quantities to the values copied from the list.
                    case SzallitasRendelesMuvelet.Megrendeles:
                        _elorejelzes = false;
                        IsLathatoEloreJelzes = false;
                        _lathatoMegrendeles = true;
                        _editalhatoMennyiseg = false;
                        FelveohelyComboLathato = false;
                        _emailCimAdatok = manager.GetSzallitasMegendelesEmailCimek(mfeladojegyzek);
                        break;
                    // Behaves like an order, but the quantities stay editable and the pickup-place
                    // combo is shown. It uses the same address lookup as an order.
                    case SzallitasRendelesMuvelet.KulonalloMegrendeles:
                        _elorejelzes = false;
                        IsLathatoEloreJelzes = false;
                        _lathatoMegrendeles = true;
                        _editalhatoMennyiseg = true;
                        FelveohelyComboLathato = true;
                        _emailCimAdatok = manager.GetSzallitasMegendelesEmailCimek(mfeladojegyzek);
                        break;
                }

                // When the lookup returns null, the sender, recipients, subject and CC stay as
                // they were. This includes the CC loaded from the saved settings.
                if (_emailCimAdatok != null)
                {
                    // Every field is replaced, CC included, so hand-edited values and the saved CC
                    // are lost whenever the lookup returns data.
                    _szallitasRendelesEmail.Felado = _emailCimAdatok.Felado;
                    _szallitasRendelesEmail.Email = _emailCimAdatok.Cimzett;
                    _szallitasRendelesEmail.Targy = _emailCimAdatok.Targy;
                    _szallitasRendelesEmail.Masolat = _emailCimAdatok.CC;
                }
            }
            catch (Exception e)
            {
                // The caller receives no error, so the UI cannot tell that the lookup failed.
                Logolas.Instance.ErrorExt("Szállítás rendelés.", e);
            }
        }

        /// <summary>
        /// Overwrites the quantities with the list's counts and resets the comment, the
        /// oversize-pallet count and the label-print request. Any earlier edits are lost.
        /// </summary>
        public void FeladojegyzekAdatainakBeallitasa(NemzetkoziFeladojegyzek jegyzek, FelhasznaloEntity aktualisFelhasznalo)
        {
            // The list is stored before it is used, so a null list is kept and then throws on the
            // next line.
            mfeladojegyzek = jegyzek;
            _aktualisFelhasznalo = aktualisFelhasznalo;

            //Feladó adatainak beállítása
            _felado.Nev = mfeladojegyzek.FeladoNev;
            _felado.Cim = mfeladojegyzek.FeladoTeljesCime;
            _felado.Email = mfeladojegyzek.FeladoEmail;
            _felado.Irsz = mfeladojegyzek.FeladoIranyitoszam;
            // Example: postcode "1234" and place "X" give "1234 X".
            _felado.Felvevohely = $"{mfeladojegyzek.FelvevoHelyIrsz} {mfeladojegyzek.FelvevoHelyMegnevezes}";

            //Küldemény adatainak beállítása
            Atvetel = mfeladojegyzek.Feladas;
            _varhatoMenny40Alatt = mfeladojegyzek.KuldemenyekSzama40KgAlatt;
            _varhatoMenny40Felett = mfeladojegyzek.KuldemenyekSzama40KgFelett;
            _varhatoMennyisegRaklapos = mfeladojegyzek.RaklaposKuldemenyekSzama;
            _alapMeretMeghaladoRaklap = 0;
            // Each count is the number of items that have that extra-service code.
            Raklapcsere = mfeladojegyzek.GetAzonositokKulonSzolgAlapjan("K_RLC").ToArray().Length;
            // The private setter of IsLehivasos means this method is the only place that can
            // change the flag.
            _lehivasos = mfeladojegyzek.IsLehivasos;
            _isCimiratIgeny = false;
            _egyediKezelesu = mfeladojegyzek.GetAzonositokKulonSzolgAlapjan("K_EKE").ToArray().Length;
            _ejszakaiKezb = mfeladojegyzek.GetAzonositokKulonSzolgAlapjan("K_ESZ").ToArray().Length;
            _extraKezb = mfeladojegyzek.GetAzonositokKulonSzolgAlapjan("K_EXT").ToArray().Length;
            _megjegyzes = "";
        }

        /// <summary>
        /// Missing or empty paths are skipped silently. The full path becomes the attachment name.
        /// </summary>
        private void CsatomanyHozzadasa(EmailMessage mailMessage, string filepath)
        {
            // Both checks must pass before the file is read. The whole file is then read into
            // memory.
            if (!string.IsNullOrEmpty(filepath) && File.Exists(filepath))
            {
                byte[] fileContents = File.ReadAllBytes(filepath);
                CsatomanyHozzadasa(mailMessage, filepath, fileContents);
            }
        }

        private void CsatomanyHozzadasa(EmailMessage mailMessage, string csatolmanyNeve, byte[] adat)
        {
            // MemoryStream.ToArray returns a copy of the bytes, and the attachment receives that
            // copy.
            MemoryStream stream = new MemoryStream(adat);
            var attachment = new EmailAttachment(csatolmanyNeve, stream.ToArray());
            mailMessage.Attachments.Add(attachment);
        }
    }
}
