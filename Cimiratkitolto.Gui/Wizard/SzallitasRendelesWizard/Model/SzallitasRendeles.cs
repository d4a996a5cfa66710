/*
 * Collects the data for a delivery forecast or order and sends it as an e-mail. The wizard model
 * first calls FeladojegyzekAdatainakBeallitasa, which copies sender, pickup place, date and parcel
 * counts from a Feladojegyzek. SetMuvelet then picks forecast or order mode, sets the visibility
 * flags and loads the e-mail addresses. Lezar runs last. It saves the contact and copy-address
 * settings back through BeallitasokManager. It then builds an HTML body and attaches the
 * address-label image, the folder files and an XML summary. Finally it hands the e-mail to
 * App.Current.EmailManager. The constructor fills default pickup times and the stored contact
 * settings before any of these calls.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.Utils;
using Cimiratkitolto.Logic.Cimirat;
using Cimiratkitolto.Model;
using log4net.Util;
using System;
using System.IO;
using System.Linq;
using System.Text;

namespace Cimiratkitolto.Gui.Wizard.SzallitasRendelesWizard.Model
{
    /// <summary>
    /// Mutable state behind the delivery-order wizard pages; every public method reads and writes
    /// the same private fields, so the order of calls decides the result.
    /// </summary>
    public class SzallitasRendeles
    {
        private readonly SzallitasRendelesEmail _szallitasRendelesEmail;
        private readonly Felado _felado;
        private readonly Kapcsolattarto _kapcsolattarto;

        /// <summary>
        /// Action code from SetMuvelet. TemaSzoveg maps it to the subject text, and LevelGeneralas
        /// adds the explanatory paragraph only when it is 3.
        /// </summary>
        private int _akcio;
        /// <summary>
        /// Set only by FeladojegyzekAdatainakBeallitasa. LevelGeneralas reads FelhasznaloNev from
        /// it, so it must be set before Lezar.
        /// </summary>
        private FelhasznaloEntity _aktualisFelhasznalo;
        private int _alapMeretMeghaladoRaklap;
        private int _egyediKezelesu;
        private int _ejszakaiKezb;
        private int _extraKezb;
        private bool _elorejelzes;
        private EmailCimzesAdatok _emailCimAdatok;
        private bool _isCimiratIgeny;
        private string _megjegyzes;
        private int _raklapcsere;
        /// <summary>
        /// The editable-quantity and order-visibility flags are only set by SetMuvelet and read by
        /// the views; the class logic itself ignores them.
        /// </summary>
        private bool _editalhatoMennyiseg;
        private bool _lathatoMegrendeles;
        /// <summary>
        /// Copied from the Feladojegyzek. It selects the "lehívás" texts in TemaSzoveg instead of
        /// the "beszállítás" ones.
        /// </summary>
        private bool _lehivasos;

        /// <summary>
        /// Only the date part of _atvetel and only the hour and minute of the two time fields ever
        /// reach the e-mail and the XML.
        /// </summary>
        private DateTime _atvetel;
        private DateTime _atvetelidoIg;
        private DateTime _atvetelidoTol;
        private int _varhatoMenny40Alatt;
        private int _varhatoMenny40Felett;
        private int _varhatoMennyisegRaklapos;
        /// <summary>
        /// The Feladojegyzek this order belongs to. SetMuvelet, LevelGeneralas and the attachment
        /// step in Lezar all read it, so FeladojegyzekAdatainakBeallitasa has to run first.
        /// </summary>
        private Feladojegyzek mfeladojegyzek;

        /// <summary>
        /// Presets a pickup window and loads the contact, supplier post office and copy e-mail that
        /// Lezar saved last time.
        /// </summary>
        public SzallitasRendeles()
        {
            _felado = new Felado();
            _kapcsolattarto = new Kapcsolattarto();
            _szallitasRendelesEmail = new SzallitasRendelesEmail();

            MegrendelesBeallitasok megrendelesBeallitasok;

            // Today's date at midnight; FeladojegyzekAdatainakBeallitasa replaces it with the
            // list's Feladas date.
            Atvetel = DateTime.Now.Date;
            // Start hour is the current hour clamped to 8..18. At 06:40 it is 08:00, at 14:10 it
            // is 14:00, at 21:00 it is 18:00. The date part comes from the default field value,
            // which is year 1, and is never shown.
            var hour = DateTime.Now.Hour;
            if (hour < 8) { hour = 8; }
            if (hour > 18) { hour = 18; }
            AtvetelidoTol = new DateTime(AtvetelidoTol.Year, AtvetelidoTol.Month, AtvetelidoTol.Day, hour, 0, 0);

            // End hour is start plus two, clamped to 10..20. A start of 08:00 gives 10:00, and
            // 18:00 gives 20:00.
            hour = AtvetelidoTol.AddHours(2).Hour;
            if (hour < 10) { hour = 10; }
            if (hour > 20) { hour = 20; }
            AtvetelidoIg = new DateTime(AtvetelidoIg.Year, AtvetelidoIg.Month, AtvetelidoIg.Day, hour, 0, 0);

            // The manager is disposed right after the read; only the returned settings object is
            // kept.
            using (var beallitasokManager = new BeallitasokManager())
            {
                megrendelesBeallitasok = beallitasokManager.GetMegrendelesBeallitasok();
            }
            _kapcsolattarto.Nev = megrendelesBeallitasok.KapcsolattartoNev;
            _kapcsolattarto.Telefon = megrendelesBeallitasok.KapcsolattartoTelefon;
            _kapcsolattarto.Mobiltelefon = megrendelesBeallitasok.KapcsolattartoMobiltelefon;

            _felado.BeszallitoPostahely = megrendelesBeallitasok.BeszallitoPostahely;

            _isCimiratIgeny = false;
            // This stored copy address stays in effect unless SetMuvelet later gets address data
            // and overwrites Masolat with its CC value.
            _szallitasRendelesEmail.Masolat = megrendelesBeallitasok.MasolatEmail;
        }

        #region Public fileds
        public SzallitasRendelesEmail EMail => _szallitasRendelesEmail;

        public Felado Felado => _felado;

        public Kapcsolattarto Kapcsolattarto => _kapcsolattarto;

        /// <summary>
        /// Set only by SetMuvelet; only the standalone-order mode shows the pickup-place combo.
        /// </summary>
        public bool FelveohelyComboLathato { get; set; }

        public bool IsLathatoEloreJelzes { get; set; }

        public bool IsLathatoMegrendeles
        {
            get => _lathatoMegrendeles;
            set => _lathatoMegrendeles = value;
        }

        public bool IsEditalhatoMennyiseg
        {
            get => _editalhatoMennyiseg;
            set => _editalhatoMennyiseg = value;
        }

        /// <summary>
        /// Read-only from outside; the value comes from the Feladojegyzek in
        /// FeladojegyzekAdatainakBeallitasa.
        /// </summary>
        public bool IsLehivasos
        {
            get => _lehivasos;
            private set => _lehivasos = value;
        }

        public bool EloreJelzes
        {
            get => _elorejelzes;
            set => _elorejelzes = value;
        }

        public DateTime Atvetel
        {
            get => _atvetel;
            set => _atvetel = value;
        }

        public DateTime AtvetelidoTol
        {
            get => _atvetelidoTol;
            set => _atvetelidoTol = value;
        }

        public DateTime AtvetelidoIg
        {
            get => _atvetelidoIg;
            set => _atvetelidoIg = value;
        }

        public int VarhatoMennyiseg_40_alatt
        {
            get => _varhatoMenny40Alatt;
            set => _varhatoMenny40Alatt = value;
        }

        public int VarhatoMennyiseg_40_felett
        {
            get => _varhatoMenny40Felett;
            set => _varhatoMenny40Felett = value;
        }

        public int VarhatoMennyiseg_raklapos
        {
            get => _varhatoMennyisegRaklapos;
            set => _varhatoMennyisegRaklapos = value;
        }

        public int AlapMeretMeghaladoRaklap
        {
            get => _alapMeretMeghaladoRaklap;
            set => _alapMeretMeghaladoRaklap = value;
        }

        public int Raklapcsere
        {
            get => _raklapcsere;
            set => _raklapcsere = value;
        }

        public int EgyediKezelesu
        {
            get => _egyediKezelesu;
            set => _egyediKezelesu = value;
        }

        public int EjszakaiKezb
        {
            get => _ejszakaiKezb;
            set => _ejszakaiKezb = value;
        }

        public int ExtraKezb
        {
            get => _extraKezb;
            set => _extraKezb = value;
        }

        /// <summary>
        /// Reset to false by the constructor and by FeladojegyzekAdatainakBeallitasa. In the body
        /// it picks the IGEN/NEN sentence, and in the XML it becomes "I" or "N".
        /// </summary>
        public bool IsCimiratIgeny
        {
            get => _isCimiratIgeny;
            set => _isCimiratIgeny = value;
        }

        public string Megjegyzes
        {
            get => _megjegyzes;
            set => _megjegyzes = value;
        }

        /// <summary>
        /// The list last passed to FeladojegyzekAdatainakBeallitasa, or null before that call.
        /// </summary>
        public Feladojegyzek Mfeladojegyzek => mfeladojegyzek;

        /// <summary>
        /// Saves the settings, builds the e-mail and passes it to the application's EmailManager.
        /// It returns null on success. On any exception it returns a new exception whose message
        /// joins the localized EMAILERROR and ERROR texts with the original message, and keeps the
        /// original as the inner exception.
        /// </summary>
        public Exception Lezar()
        {
            Exception result = null;
            try
            {

                // Saving happens before the e-mail is built, so the contact data and copy address
                // are stored even if a later step throws.
                var beallitas = new MegrendelesBeallitasok()
                {
                    KapcsolattartoNev = _kapcsolattarto.Nev,
                    KapcsolattartoTelefon = _kapcsolattarto.Telefon,
                    KapcsolattartoMobiltelefon = _kapcsolattarto.Mobiltelefon,
                    MasolatEmail = _szallitasRendelesEmail.Masolat,
                    BeszallitoPostahely = _felado.BeszallitoPostahely,
                };

                using (var beallitasokManager = new BeallitasokManager())
                {
                    beallitasokManager.SaveMegrendelesek(beallitas);
                }

                var email = new Email();
                // The sender address comes from the loaded e-mail data, and the display name is
                // the sender's name from the list.
                var mailMessage = new EmailMessage { Sender = new EmailAddress(EMail.Felado, Felado.Nev) };
                foreach (var to in EMail.Email.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    if (!string.IsNullOrEmpty(to)) mailMessage.To.Add(to.Trim());
                }

                // Copy addresses are split the same way, but only when the copy string is
                // non-empty.
                if (!string.IsNullOrEmpty(EMail.Masolat))
                {
                    foreach (var cc in EMail.Masolat.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
                    {
                        if (!string.IsNullOrEmpty(cc)) mailMessage.Cc.Add(cc.Trim());
                    }
                }

                // The type follows the forecast flag from SetMuvelet: forecast or order.
                email.Tipus = this._elorejelzes ? EmailTipus.Szallitas_elorejelzes : EmailTipus.Szallitas_megrendeles;

                var temaSzoveg = EMail.Targy;
                // The subject gets a "RAK " prefix when any of these is positive: expected pallet
                // count, the list's pallet parcel count, parcels over 40 kg, individually handled
                // or night-delivery parcels. For example, subject "Rendelés" with one parcel over
                // 40 kg becomes "RAK Rendelés".
                if (_varhatoMennyisegRaklapos > 0 || (mfeladojegyzek != null && mfeladojegyzek.RaklaposKuldemenyekSzama > 0) ||
                    _varhatoMenny40Felett > 0 ||
                    EgyediKezelesu > 0 || EjszakaiKezb > 0)
                {
                    temaSzoveg = $"RAK {temaSzoveg}";
                }

                mailMessage.Subject = temaSzoveg;
                // The body is HTML because LevelGeneralas turns line breaks into <br/> and spaces
                // into &nbsp;.
                mailMessage.IsBodyHtml = true;
                mailMessage.Body = LevelGeneralas();

                // Only an order, not a forecast, carries the generated address-label images and
                // the files from the list's EFJ folder.
                if (!EloreJelzes)
                {
                    // The QR generator is the application-wide function, passed in through
                    // QrKodManager.
                    var cimiratGen = new CimiratManager(new QrKodManager(App.Current.QrCodeGenerateFunc));
                    string cimiratFile = cimiratGen.CimiratKepekGeneralasMegrendeleshez(mfeladojegyzek);
                    if (!string.IsNullOrEmpty(cimiratFile))
                    {
                        CsatomanyHozzadasa(mailMessage, cimiratFile);
                    }
                    // Each file goes through the path overload, which skips paths that do not
                    // exist.
                    mfeladojegyzek.GetFilesFromEfjFolder().ForEach((file) => { CsatomanyHozzadasa(mailMessage, file); });
                }

                // Every e-mail, forecast or order, carries the XML-serialized summary from
                // CsatolmanyEloallitas under the fixed name szallitas_rendeles.xml.
                var serializedElo = SerializationHelper.XmlSerializeToByteArray(CsatolmanyEloallitas());
                CsatomanyHozzadasa(mailMessage, "szallitas_rendeles.xml", serializedElo);

                // Uzenet is left empty; the content travels in Message.
                email.Uzenet = "";
                email.Message = mailMessage;
                App.Current.EmailManager.AddEmail(email);
            }
            catch (Exception exc)
            {
                // Exceptions are not rethrown; the caller must check the returned value.
                result = new Exception(string.Format("{0} ({1}:{2})", Lokalizacio.Instance.GetUIString("EMAILERROR"), Lokalizacio.Instance.GetUIString("ERROR"), exc.Message), exc);
            }

            return result;
        }
        #endregion

        #region Private methods

        /// <summary>
        /// Maps the action code to the subject line. For list-based pickups only 1 and 3 have a
        /// text, for other deliveries 1, 2 and 3. Any other pair, such as 2 with IsLehivasos, gives
        /// an empty string.
        /// </summary>
        private string TemaSzoveg(int akcio)
        {
            if (IsLehivasos)
            {
                switch (akcio)
                {
                    case 1:
                        return "Rendszeres lehívás megállapodás szerint";
                    // Code 3 names a forecast or an order depending on EloreJelzes.
                    case 3: return string.Format("Eseti lehívás {0}", EloreJelzes ? "előrejelzése" : "megrendelése");
                }
            }
            else
            {
                switch (akcio)
                {
                    case 1:
                        return "Rendszeres beszállítás megállapodás szerint";
                    case 2:
                        return "Rendszeres beszállítás eltérő mennyiség előrejelzése";
                    case 3: return string.Format("Eseti beszállítás {0}", EloreJelzes ? "előrejelzése" : "megrendelése");
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Builds the body line by line as plain text. On data lines spaces become &amp;nbsp;,
        /// which keeps labels and values together and turns the leading space into an indent. At
        /// the end every newline becomes &lt;br/&gt;.
        /// </summary>
        private string LevelGeneralas()
        {
            StringBuilder builder = new StringBuilder();
            builder.AppendLine(string.Format("{0}", "Tisztelt Címzett!"));
            builder.AppendLine();
            builder.AppendLine(string.Format("{0}: {1}", "Téma", TemaSzoveg(_akcio)));
            builder.AppendLine();


            // The explanatory paragraph appears only for ad hoc actions. It is not passed through
            // the &nbsp; replacement, so it wraps normally.
            if (_akcio == 3)
            {
                if (EloreJelzes)
                {
                    builder.AppendLine("Az üzenetben szereplő mennyiségek becsült adatok. A feladójegyzék lezárásakor újabb üzenet küld az ügyfél, melyben a végleges adatok lesznek láthatók. A szállításszervezést az előrejelzés alapján kell indítani. A szállítási igény teljesíthetőségéről e-mailben, vagy telefonon értesíteni kell a kapcsolattartót.");
                }
                else
                {
                    builder.AppendLine("Az üzenetben szereplő adatok végleges mennyiségek. A szállítás szervezés az ügyfél által küldött előrejelzés alapján történt.");
                }
                builder.AppendLine();
            }


            // All labels are fixed Hungarian texts. The values are inserted as they are, without
            // HTML encoding.
            builder.AppendLine(string.Format("{0}: {1}", "Rendszeres beszállítást végző postahely neve", Felado.BeszallitoPostahely).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format("Szállítás {0} adatai:", this._elorejelzes ? "előrejelzés" : "megrendelés").Replace(" ", "&nbsp;"));
            builder.AppendLine();

            builder.AppendLine(string.Format("{0}:", "Felvevőhely").Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format("{0}", Felado.Felvevohely).Replace(" ", "&nbsp;"));
            builder.AppendLine();

            builder.AppendLine(string.Format("{0}:", "Feladó adatok").Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "Név", Felado.Nev).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "Cím", Felado.Cim).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "E-mail cím", Felado.Email).Replace(" ", "&nbsp;"));
            builder.AppendLine();

            builder.AppendLine(string.Format("{0}:", "Kapcsolattartói adatok").Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "Név", Kapcsolattarto.Nev).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "Telefon", Kapcsolattarto.Telefon).Replace(" ", "&nbsp;"));
            builder.AppendLine();

            builder.AppendLine(string.Format("{0}:", "Küldeményre vonatkozó adatok").Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "Átvétel dátuma", Atvetel.ToString("yyyy.MM.dd")).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1} - {2}", "Átvétel időpontja", AtvetelidoTol.ToString("HH:mm"), AtvetelidoIg.ToString("HH:mm")).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "Várható mennyiség (40 kg alatti)", _varhatoMenny40Alatt).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "Várható mennyiség (40 kg feletti)", _varhatoMenny40Felett).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "Várható mennyiség (raklapos áruk)", _varhatoMennyisegRaklapos).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "Raklap alapméretét meghaladó raklapok száma", _alapMeretMeghaladoRaklap).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "Raklapcserére vonatkozó igény", _raklapcsere).Replace(" ", "&nbsp;"));
            builder.AppendLine();
            // This line alone is wrapped in <b>. The Replace only touches spaces, so the tags stay
            // valid.
            builder.AppendLine(string.Format("<b> {0}: {1}</b>", "Címirat nyomtatásra vonatkozó igény", _isCimiratIgeny ? "IGEN (A felvevő posta nyomtassa ki a címiratot és vigye ki feladó részére)" : "NEM (a csomag feladója kinyomtatja a címiratot)").Replace(" ", "&nbsp;"));
            builder.AppendLine();
            builder.AppendLine(string.Format(" {0}: {1}", "Egyedi kezelésű küldemény", _egyediKezelesu).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "Éjszakai kézbesítésű küldemény", _ejszakaiKezb).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "Extra kézbesítésű küldemény", _extraKezb).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1}", "Megjegyzés", this._megjegyzes).Replace(" ", "&nbsp;"));
            // This line dereferences the stored user, and the next line dereferences the stored
            // list. If FeladojegyzekAdatainakBeallitasa has not run, building the body throws, and
            // Lezar turns that into its error result.
            builder.AppendLine(string.Format(" {0}: {1}", "Költségviselő neve", this._aktualisFelhasznalo.FelhasznaloNev).Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format(" {0}: {1} {2}", "Informatikai felvétel helye", mfeladojegyzek.FelvevoHelyIrsz, mfeladojegyzek.FelvevoHelyMegnevezes).Replace(" ", "&nbsp;"));
            builder.AppendLine(); builder.AppendLine();

            builder.AppendLine(string.Format("{0}:", "Üdvözlettel").Replace(" ", "&nbsp;"));
            builder.AppendLine(string.Format("{0}", this.Felado.Nev).Replace(" ", "&nbsp;"));

            // The newline replacement runs last, so it also converts the blank lines added with
            // AppendLine() and the unreplaced explanatory paragraph.
            var result = builder.ToString().Replace(Environment.NewLine, "<br/>");
            return result;
        }

        /// <summary>
        /// Builds the object serialized into the XML attachment. It uses the same dates, formats
        /// and counts as the body, and turns null strings into empty strings.
        /// </summary>
        private ElorejelzesMegrendelesCsatolmany CsatolmanyEloallitas()
        {
            return new ElorejelzesMegrendelesCsatolmany()
            {
                //E Előrejelzés, M Megrendelés
                Muvelet = _elorejelzes ? "E" : "M",
                FelvevoHely = $"{Felado.Felvevohely}",
                AtvetelDatum = Atvetel.ToString("yyyy.MM.dd"),
                AtvetelIdopont = $"{AtvetelidoTol.ToString("HH:mm")}-{AtvetelidoIg.ToString("HH:mm")}",
                Szallitas = TemaSzoveg(this._akcio) ?? string.Empty,
                Kg40Alatt = _varhatoMenny40Alatt,
                Kg40Felett = _varhatoMenny40Felett,
                Raklapos = _varhatoMennyisegRaklapos,
                RaklapTulmeret = _alapMeretMeghaladoRaklap,
                Raklapcsere = _raklapcsere,
                EgyediKez = _egyediKezelesu,
                ExtraKez = _extraKezb,
                Ejszaka = _ejszakaiKezb,
                Megjegyzes = _megjegyzes ?? string.Empty,
                FeladoNev = this.Felado.Nev ?? string.Empty,
                FeladoCim = this.Felado.Cim ?? string.Empty,
                BeszPosta = this.Felado.BeszallitoPostahely ?? string.Empty,
                FeladoEmail = this.Felado.Email ?? string.Empty,
                KapcsolattartoNev = this.Kapcsolattarto.Nev ?? string.Empty,
                KapcsolattartoTel = this.Kapcsolattarto.Telefon ?? string.Empty,
                SzallitasEmail = EMail.Email ?? string.Empty,
                CimiratNyomtat = (_isCimiratIgeny ? "I" : "N")
            };
        }

        #endregion

        /// <summary>
        /// Sets the action code and the mode. Each of the three modes sets the forecast flag, the
        /// visibility flags and the e-mail addresses. Forecast mode uses the forecast addresses,
        /// and both order modes use the order addresses. Any exception is logged and swallowed, so
        /// the state may be partly updated.
        /// </summary>
        public void SetMuvelet(GlobalStatic.SzallitasRendelesMuvelet muvelet, int akcio)
        {
            try
            {
                // Stored first, so the code is kept even if the address lookup below throws.
                this._akcio = akcio;

                // The address lookup receives the current mfeladojegyzek, so
                // FeladojegyzekAdatainakBeallitasa should already have run.
                EmailCimManager emailManager = new EmailCimManager();
                switch (muvelet)
                {
                    // Only forecast mode sets _elorejelzes to true, and Lezar then skips the label
                    // and folder attachments.
                    case GlobalStatic.SzallitasRendelesMuvelet.EloreJelzes:
                        _elorejelzes = true;
                        IsLathatoEloreJelzes = true;
                        IsLathatoMegrendeles = false;
                        IsEditalhatoMennyiseg = true;
                        FelveohelyComboLathato = false;
                        _emailCimAdatok = emailManager.GetSzallitasElorejelzesEmailCimek(mfeladojegyzek);
                        break;
                    case GlobalStatic.SzallitasRendelesMuvelet.Megrendeles:
                        _elorejelzes = false;
                        IsLathatoEloreJelzes = false;
                        IsLathatoMegrendeles = true;
                        IsEditalhatoMennyiseg = false;
                        FelveohelyComboLathato = false;
                        _emailCimAdatok = emailManager.GetSzallitasMegendelesEmailCimek(mfeladojegyzek);
                        break;
                    // Differs from a plain order only in editable quantities and the visible
                    // pickup-place combo.
                    case GlobalStatic.SzallitasRendelesMuvelet.KulonalloMegrendeles:
                        _elorejelzes = false;
                        IsLathatoEloreJelzes = false;
                        IsLathatoMegrendeles = true;
                        IsEditalhatoMennyiseg = true;
                        FelveohelyComboLathato = true;
                        _emailCimAdatok = emailManager.GetSzallitasMegendelesEmailCimek(mfeladojegyzek);
                        break;
                }

                // For a mode not listed above, or when the lookup returns null, the earlier e-mail
                // data is kept. With a non-null result, all four fields are overwritten, including
                // the copy address loaded in the constructor.
                if (_emailCimAdatok != null)
                {
                    _szallitasRendelesEmail.Felado = _emailCimAdatok.Felado;
                    _szallitasRendelesEmail.Email = _emailCimAdatok.Cimzett;
                    _szallitasRendelesEmail.Targy = _emailCimAdatok.Targy;
                    _szallitasRendelesEmail.Masolat = _emailCimAdatok.CC;
                }
            }
            catch (Exception ex)
            {
                Logolas.Instance.ErrorExt("Szállítás rendelés.", ex);
            }
        }

        /// <summary>
        /// Copies the list's data into the order and resets the fields that the list does not
        /// supply. It must run before SetMuvelet and Lezar, which both read the stored list.
        /// </summary>
        public void FeladojegyzekAdatainakBeallitasa(Feladojegyzek jegyzek, FelhasznaloEntity aktualisFelhasznalo)
        {
            mfeladojegyzek = jegyzek;
            this._aktualisFelhasznalo = aktualisFelhasznalo;
            this._felado.Nev = mfeladojegyzek.FeladoNev;
            this._felado.Cim = mfeladojegyzek.FeladoTeljesCime;
            this._felado.Email = mfeladojegyzek.FeladoEmail;
            this._felado.Irsz = mfeladojegyzek.FeladoIranyitoszam;
            // The pickup place is "postcode name", the same pair LevelGeneralas prints again under
            // the IT pickup place line.
            this._felado.Felvevohely = string.Format("{0} {1}", mfeladojegyzek.FelvevoHelyIrsz, mfeladojegyzek.FelvevoHelyMegnevezes);

            // Replaces the constructor's default of today with the list's posting date; the time
            // window is left as preset.
            this.Atvetel = mfeladojegyzek.Feladas;
            this._varhatoMenny40Alatt = mfeladojegyzek.KuldemenyekSzama40KgAlatt;
            this._varhatoMenny40Felett = mfeladojegyzek.KuldemenyekSzama40KgFelett;
            this._varhatoMennyisegRaklapos = mfeladojegyzek.RaklaposKuldemenyekSzama;
            // Oversized pallets are not derived from the list and always start at 0.
            this._alapMeretMeghaladoRaklap = 0;
            // Pallet exchange is the number of identifiers that have the K_RLC extra service. For
            // example, three such parcels give 3.
            this.Raklapcsere = mfeladojegyzek.GetAzonositokKulonSzolgAlapjan("K_RLC").ToArray().Length;

            // Written to the field directly, because the property setter is private.
            this._lehivasos = mfeladojegyzek.IsLehivasos;
            this._isCimiratIgeny = false;

            // The individual-handling, night-delivery and extra-delivery counts are the numbers of
            // identifiers with K_EKE, K_ESZ and K_EXT respectively.
            this._egyediKezelesu = mfeladojegyzek.GetAzonositokKulonSzolgAlapjan("K_EKE").ToArray().Length;
            this._ejszakaiKezb = mfeladojegyzek.GetAzonositokKulonSzolgAlapjan("K_ESZ").ToArray().Length;
            this._extraKezb = mfeladojegyzek.GetAzonositokKulonSzolgAlapjan("K_EXT").ToArray().Length;
            this._megjegyzes = "";
        }

        /// <summary>
        /// Attaches a file from disk when the path is non-empty and the file exists; otherwise it
        /// does nothing. The full path is passed on as the attachment name.
        /// </summary>
        private void CsatomanyHozzadasa(EmailMessage mailMessage, string filepath)
        {
            if (!string.IsNullOrEmpty(filepath) && File.Exists(filepath))
            {
                var dataToCompress = File.ReadAllBytes(filepath);
                CsatomanyHozzadasa(mailMessage, filepath, dataToCompress);
            }
        }
        
        /// <summary>
        /// Attaches the given bytes under the given name. The bytes are not compressed; they pass
        /// through a MemoryStream and are copied back out with ToArray.
        /// </summary>
        private void CsatomanyHozzadasa(EmailMessage mailMessage, string csatolmanyNeve, byte[] adat)
        {
            var compressedData = new MemoryStream(adat);
            var attachment = new EmailAttachment(csatolmanyNeve, compressedData.ToArray());
            mailMessage.Attachments.Add(attachment);
        }
    }
}
