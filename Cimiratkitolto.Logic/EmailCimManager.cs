/*
 * Builds sender, recipient, copy and subject data for the program's outgoing e-mail types. Fixed
 * recipient addresses come from a static key-to-address table that GetEmailCim loads once per
 * process from the XML file at Database.EmailConfigPath, or fills with built-in defaults when that
 * file is absent. Sender and copy addresses are read fresh from BeallitasokManager on every call,
 * so settings changes apply to the next message. The domestic and international shipment-list
 * overloads differ only in the list type they take.
 */
using static Cimiratkitolto.DataRepository.Config;
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;

namespace Cimiratkitolto.Logic
{
    public class EmailCimManager
    {
        /// <summary>
        /// Null until the first GetEmailCim call; it is assigned only after the table is fully
        /// built, so a load error leaves it null and the next lookup retries.
        /// </summary>
        private static Dictionary<string, string> _dicEmailCimek;

        /// <summary>
        /// Each property name is also its lookup key, so a property whose name has no matching XML
        /// element returns an empty string.
        /// </summary>
        public static string EMAIL_CIMZETT_POSTAUGYFELRENDELKEZES => GetEmailCim("EMAIL_CIMZETT_POSTAUGYFELRENDELKEZES");

        public static string EMAIL_CIMZETT_POSTAUGYFELSZOLGALAT => GetEmailCim("EMAIL_CIMZETT_POSTAUGYFELSZOLGALAT");

        public static string EMAIL_CIMZETT_POSTAHIBAJELZES => GetEmailCim("EMAIL_CIMZETT_POSTAHIBAJELZES");

        public static string EMAIL_CIMZETT_POSTAEFJ => GetEmailCim("EMAIL_CIMZETT_POSTAEFJ");

        public static string EMAIL_CIMZETT_POSTASZALLITASRENDELES => GetEmailCim("EMAIL_CIMZETT_POSTASZALLITASRENDELES");

        public static string EMAIL_CIMZETT_TESZTEMAIL => GetEmailCim("EMAIL_CIMZETT_TESZTEMAIL");

        /// <summary>
        /// Takes the From address from the shipment list itself, unlike the other builders, which
        /// take the sender from settings.
        /// </summary>
        public EmailCimzesAdatok GetUgyfelRendelkezesEmailCimek(Feladojegyzek jegyzek)
        {
            BeallitasokManager beallitasokManager = new BeallitasokManager();
            EmailCimBeallitasok eb = beallitasokManager.GetEmailCimBeallitasok();

            return new EmailCimzesAdatok()
            {
                Felado = jegyzek.FeladoEmail,
                Cimzett = EmailCimManager.EMAIL_CIMZETT_POSTAUGYFELRENDELKEZES,
                CC = eb.cimzettUgyfelRendelkezesCc,
                Targy = "Ügyfélrendelkezés",
            };
        }

        public EmailCimzesAdatok GetUgyfelRendelkezesEmailCimek(NemzetkoziFeladojegyzek jegyzek)
        {
            BeallitasokManager beallitasokManager = new BeallitasokManager();
            EmailCimBeallitasok eb = beallitasokManager.GetEmailCimBeallitasok();

            return new EmailCimzesAdatok()
            {
                Felado = jegyzek.FeladoEmail,
                Cimzett = EmailCimManager.EMAIL_CIMZETT_POSTAUGYFELRENDELKEZES,
                CC = eb.cimzettUgyfelRendelkezesCc,
                Targy = "Ügyfélrendelkezés",
            };
        }

        public EmailCimzesAdatok GetUgyfelszolgalatEmailCimek()
        {
            BeallitasokManager beallitasokManager = new BeallitasokManager();
            EmailCimBeallitasok eb = beallitasokManager.GetEmailCimBeallitasok();

            return new EmailCimzesAdatok()
            {
                Felado = eb.feladoUgyfelszolgalat,
                Cimzett = EmailCimManager.EMAIL_CIMZETT_POSTAUGYFELSZOLGALAT,
                CC = eb.cimzettUgyfelszolgalatCc,
                Targy = "Ügyfélszolgálati megkeresés",
            };
        }

        private static string GetEmailCim(string kulcs)
        {
            if (_dicEmailCimek == null)
            {
                // Database is a member of the statically imported DataRepository.Config.
                string emailConfigPath = Database.EmailConfigPath;
                Dictionary<string, string> dicEmailCimek = new Dictionary<string, string>();
                // An empty path and a path to a missing file both fall back to the built-in
                // defaults below.
                if (!string.IsNullOrEmpty(emailConfigPath) && File.Exists(emailConfigPath))
                {
                    XmlDocument emailConfig = new XmlDocument();
                    // With no resolver, external DTDs or entities referenced by the file are not
                    // loaded.
                    emailConfig.XmlResolver = null;
                    emailConfig.Load(emailConfigPath);

                    if (emailConfig.DocumentElement != null)
                    {
                        // Each child node of the root becomes one entry keyed by its name; a
                        // repeated name makes Add throw ArgumentException out of the calling
                        // property getter.
                        foreach (XmlNode node in emailConfig.DocumentElement)
                        {
                            // Trimming drops surrounding line breaks and spaces, so an address
                            // placed on its own indented line is stored without them.
                            dicEmailCimek.Add(node.LocalName, node.InnerText.Trim('\n', '\r', ' '));
                        }
                    }
                }
                else
                {
                    dicEmailCimek.Add("EMAIL_CIMZETT_POSTAUGYFELRENDELKEZES", "ugyfelszolgalat@shipping.example");
                    dicEmailCimek.Add("EMAIL_CIMZETT_POSTAUGYFELSZOLGALAT", "ugyfelszolgalat@shipping.example");
                    dicEmailCimek.Add("EMAIL_CIMZETT_POSTAHIBAJELZES", "ugyfelszolgalat@shipping.example");
                    dicEmailCimek.Add("EMAIL_CIMZETT_POSTAEFJ", "feladas@shipping.example");
                    dicEmailCimek.Add("EMAIL_CIMZETT_POSTASZALLITASRENDELES", "rendeles@shipping.example");
                    dicEmailCimek.Add("EMAIL_CIMZETT_TESZTEMAIL", "feladas@shipping.example");
                }
                _dicEmailCimek = dicEmailCimek;
            }

            // A key missing from the loaded file returns an empty string instead of throwing.
            if (!_dicEmailCimek.ContainsKey(kulcs))
            {
                return string.Empty;
            }

            return _dicEmailCimek[kulcs];
        }

        /// <summary>
        /// Always addresses the fixed ordering recipient; the flag only picks the subject wording.
        /// For example a forecast for sender name N at postcode 1234 gives "Csomagbeszállítás
        /// előrejelzése (N) - IRSZ:1234".
        /// </summary>
        private EmailCimzesAdatok GetSzallitasRendelesEmailCimek(Feladojegyzek jegyzek, bool elorejelzes)
        {
            BeallitasokManager beallitasokManager = new BeallitasokManager();
            EmailCimBeallitasok eb = beallitasokManager.GetEmailCimBeallitasok();

            return new EmailCimzesAdatok()
            {
                Felado = eb.feladoSzallitasRendeles,
                Cimzett = EmailCimManager.EMAIL_CIMZETT_POSTASZALLITASRENDELES,
                CC = eb.cimzettSzallitasRendelesCc,
                Targy = string.Format("Csomagbeszállítás {0} ({1}) - IRSZ:{2}",
                           elorejelzes ? "előrejelzése" : "megrendelése", jegyzek.FeladoNev, jegyzek.FeladoIranyitoszam)
            };
        }

        private EmailCimzesAdatok GetSzallitasRendelesEmailCimek(NemzetkoziFeladojegyzek jegyzek, bool elorejelzes)
        {
            BeallitasokManager beallitasokManager = new BeallitasokManager();
            EmailCimBeallitasok eb = beallitasokManager.GetEmailCimBeallitasok();

            return new EmailCimzesAdatok()
            {
                Felado = eb.feladoSzallitasRendeles,
                Cimzett = EmailCimManager.EMAIL_CIMZETT_POSTASZALLITASRENDELES,
                CC = eb.cimzettSzallitasRendelesCc,
                Targy = string.Format("Csomagbeszállítás {0} ({1}) - IRSZ:{2}",
                           elorejelzes ? "előrejelzése" : "megrendelése", jegyzek.FeladoNev, jegyzek.FeladoIranyitoszam)
            };
        }

        /// <summary>
        /// The order and forecast wrappers below differ only in the flag passed to the private
        /// builder: false for order, true for forecast.
        /// </summary>
        public EmailCimzesAdatok GetSzallitasMegendelesEmailCimek(Feladojegyzek jegyzek)
        {
            return GetSzallitasRendelesEmailCimek(jegyzek, false);
        }

        public EmailCimzesAdatok GetSzallitasMegendelesEmailCimek(NemzetkoziFeladojegyzek jegyzek)
        {
            return GetSzallitasRendelesEmailCimek(jegyzek, false);
        }

        public EmailCimzesAdatok GetSzallitasElorejelzesEmailCimek(Feladojegyzek jegyzek)
        {
            return GetSzallitasRendelesEmailCimek(jegyzek, true);
        }

        public EmailCimzesAdatok GetSzallitasElorejelzesEmailCimek(NemzetkoziFeladojegyzek jegyzek)
        {
            return GetSzallitasRendelesEmailCimek(jegyzek, true);
        }

        /// <summary>
        /// Cimzett is left empty; BCC carries the informational sender address when
        /// cimzettTajekoztatoMasolatFeladonak is set and an empty string otherwise.
        /// </summary>
        public EmailCimzesAdatok GetTajekoztatoEmailCimek()
        {
            BeallitasokManager beallitasokManager = new BeallitasokManager();
            EmailCimBeallitasok eb = beallitasokManager.GetEmailCimBeallitasok();

            return new EmailCimzesAdatok()
            {
                Felado = eb.feladoTajekoztato,
                Cimzett = "",
                BCC = eb.cimzettTajekoztatoMasolatFeladonak ? eb.feladoTajekoztato : "",
                Targy = "DALVORIX csomag szállítási információ",
            };
        }

        public EmailCimzesAdatok GetHibajelzesEmailCimek()
        {
            BeallitasokManager beallitasokManager = new BeallitasokManager();
            EmailCimBeallitasok eb = beallitasokManager.GetEmailCimBeallitasok();

            return new EmailCimzesAdatok()
            {
                Felado = eb.feladoHibajelzes,
                Cimzett = EmailCimManager.EMAIL_CIMZETT_POSTAHIBAJELZES,
                CC = eb.cimzettHibajelzesCc,
                Targy = "Hibajelzés"
            };
        }

        public EmailCimzesAdatok GetEFJEmailCimek(Feladojegyzek jegyzek)
        {
            BeallitasokManager beallitasokManager = new BeallitasokManager();
            EmailCimBeallitasok eb = beallitasokManager.GetEmailCimBeallitasok();
            // If the "version" key is missing, Get returns null and string.Format renders it as
            // nothing, giving "verzió: )".
            string version = System.Configuration.ConfigurationManager.AppSettings.Get("version");

            // This string becomes the subject: sender name, pickup location and version, for
            // example "N (P, verzió: V)".
            string datumString = string.Format("{0} ({1}, verzió: {2})",
                jegyzek.FeladoNev, jegyzek.FelvevoHelyMegnevezes, version);

            return new EmailCimzesAdatok()
            {
                Felado = eb.feladoEFJ,
                Cimzett = EmailCimManager.EMAIL_CIMZETT_POSTAEFJ,
                CC = eb.cimzettEFJCc,
                Targy = datumString
            };
        }
    }
}
