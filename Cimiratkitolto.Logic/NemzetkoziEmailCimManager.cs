/*
 * Supplies the sender, recipient, copy and subject data for each kind of outgoing email. The
 * static recipient properties all resolve through GetEmailCim. On first use it fills a shared
 * dictionary from an XML file whose path comes from Config.Database, or from built-in defaults
 * when no such file exists. Each Get...EmailCimek method reads the remaining addresses from
 * BeallitasokManager and pairs them with one of those recipients and a subject. Only the
 * information email gets an empty recipient.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Xml;

namespace Cimiratkitolto.Logic
{
    public class NemzetkoziEmailCimManager
    {
        /// <summary>
        /// Filled once, on first lookup, and kept for the rest of the process.
        /// </summary>
        static Dictionary<string, string> _dicEmailCimek;

        /// <summary>
        /// Each property passes its own name as the lookup key, so that text must match both the
        /// XML element name and the default key. A mismatch yields an empty address rather than an
        /// error.
        /// </summary>
        public static string EMAIL_CIMZETT_POSTAUGYFELRENDELKEZES
        {
            get { return GetEmailCim("EMAIL_CIMZETT_POSTAUGYFELRENDELKEZES"); }
        }

        public static string EMAIL_CIMZETT_POSTAUGYFELSZOLGALAT
        {
            get { return GetEmailCim("EMAIL_CIMZETT_POSTAUGYFELSZOLGALAT"); }
        }

        public static string EMAIL_CIMZETT_POSTAHIBAJELZES
        {
            get { return GetEmailCim("EMAIL_CIMZETT_POSTAHIBAJELZES"); }
        }

        public static string EMAIL_CIMZETT_POSTAEFJ
        {
            get { return GetEmailCim("EMAIL_CIMZETT_POSTAEFJ"); }
        }

        public static string EMAIL_CIMZETT_TESZTEMAIL
        {
            get { return GetEmailCim("EMAIL_CIMZETT_TESZTEMAIL"); }
        }


        /// <summary>
        /// The sender here is the email stored on jegyzek itself rather than a configured sender,
        /// and a null jegyzek throws when its property is read.
        /// </summary>
        public EmailCimzesAdatok GetUgyfelRendelkezesEmailCimek(NemzetkoziFeladojegyzek jegyzek)
        {
            BeallitasokManager manager = new BeallitasokManager();
            EmailCimBeallitasok beallitasok = manager.GetEmailCimBeallitasok();
            return new EmailCimzesAdatok()
            {
                Felado = jegyzek.FeladoEmail,
                Cimzett = EMAIL_CIMZETT_POSTAUGYFELRENDELKEZES,
                CC = beallitasok.cimzettUgyfelRendelkezesCc,
                Targy = "Ügyfélrendelkezés"
            };
        }

        /// <summary>
        /// Unlike GetUgyfelRendelkezesEmailCimek, the sender comes from the settings and no
        /// shipment list is needed.
        /// </summary>
        public EmailCimzesAdatok GetUgyfelszolgalatEmailCimek()
        {
            BeallitasokManager manager = new BeallitasokManager();
            EmailCimBeallitasok beallitasok = manager.GetEmailCimBeallitasok();
            return new EmailCimzesAdatok()
            {
                Felado = beallitasok.feladoUgyfelszolgalat,
                Cimzett = EMAIL_CIMZETT_POSTAUGYFELSZOLGALAT,
                CC = beallitasok.cimzettUgyfelszolgalatCc,
                Targy = "Ügyfélszolgálati megkeresés"
            };
        }

        /// <summary>
        /// Loads the dictionary only while it is null and answers every later call from memory, so
        /// edits to the XML file are not picked up once any key has been read.
        /// </summary>
        private static string GetEmailCim(string kulcs)
        {
            if (_dicEmailCimek == null)
            {
                // Without a readable config file the built-in defaults are used; an existing file
                // replaces all of them, so keys absent from it come back empty.
                var cfgPath = Config.Database.NemzetkoziEmailConfigPath;
                _dicEmailCimek = new Dictionary<string, string>();
                try
                {
                // An empty path and a path to a missing file both fall through to the defaults. A
                // file that exists but cannot be parsed throws from Load instead.
                if (!string.IsNullOrEmpty(cfgPath) && File.Exists(cfgPath))
                {
                    var fileName = cfgPath;
                    var doc = new XmlDocument();
                    doc.Load(fileName);

                    if (doc.DocumentElement != null)
                        foreach (XmlNode node in doc.DocumentElement)
                        {
                            // Each child element name is a key; a repeated element name makes Add
                            // throw.
                            _dicEmailCimek.Add(node.LocalName, node.InnerText.Trim('\n', '\r', ' '));
                        }
                }
                else
                {
                    _dicEmailCimek.Add("EMAIL_CIMZETT_POSTAUGYFELRENDELKEZES", "business.desk@carrier.example");
                    _dicEmailCimek.Add("EMAIL_CIMZETT_POSTAUGYFELSZOLGALAT", "business.desk@carrier.example");
                    _dicEmailCimek.Add("EMAIL_CIMZETT_POSTAHIBAJELZES", "business.desk@carrier.example");
                    _dicEmailCimek.Add("EMAIL_CIMZETT_POSTAEFJ", "intl.parcels@carrier.example");
                    _dicEmailCimek.Add("EMAIL_CIMZETT_TESZTEMAIL", "parcel.dispatch@carrier.example");
                }
                }
                catch
                {
                    // Resetting to null discards any partly filled dictionary, so the next lookup
                    // retries the whole load. The exception still reaches whoever read the
                    // property.
                    _dicEmailCimek = null;
                    throw;
                }
            }


            // Unknown keys return an empty string rather than throwing.
            if (!_dicEmailCimek.ContainsKey(kulcs))
            {
                return string.Empty;
            }

            return _dicEmailCimek[kulcs];
        }

        /// <summary>
        /// The recipient is left empty. The sender receives a blind copy only when
        /// cimzettTajekoztatoMasolatFeladonak is true; otherwise BCC is an empty string.
        /// </summary>
        public EmailCimzesAdatok GetTajekoztatoEmailCimek()
        {
            BeallitasokManager manager = new BeallitasokManager();
            EmailCimBeallitasok beallitasok = manager.GetEmailCimBeallitasok();
            return new EmailCimzesAdatok()
            {
                Felado = beallitasok.feladoTajekoztato,
                Cimzett = "",
                BCC = beallitasok.cimzettTajekoztatoMasolatFeladonak ? beallitasok.feladoTajekoztato : ""
                , Targy = "Parcelo csomag szállítási információ"
            };
        }

        public EmailCimzesAdatok GetHibajelzesEmailCimek()
        {
            BeallitasokManager manager = new BeallitasokManager();
            EmailCimBeallitasok beallitasok = manager.GetEmailCimBeallitasok();
            return new EmailCimzesAdatok()
            {
                Felado = beallitasok.feladoHibajelzes,
                Cimzett = EMAIL_CIMZETT_POSTAHIBAJELZES,
                CC = beallitasok.cimzettHibajelzesCc,
                Targy = "Hibajelzés"
            };
        }

        /// <summary>
        /// The subject is built from jegyzek.FeladoNev, jegyzek.FelvevoHelyMegnevezes and the
        /// "version" app setting rather than a fixed text.
        /// </summary>
        public EmailCimzesAdatok GetEFJEmailCimek(NemzetkoziFeladojegyzek jegyzek)
        {
            BeallitasokManager manager = new BeallitasokManager();
            EmailCimBeallitasok beallitasok = manager.GetEmailCimBeallitasok();
            var version = ConfigurationManager.AppSettings.Get("version");
            // Subject example: "Sender (Site, verzió: 1.2)"; a missing "version" setting leaves
            // that part empty.
            var tmpTargy = $"{jegyzek.FeladoNev} ({jegyzek.FelvevoHelyMegnevezes}, verzió: {version})";
            return new EmailCimzesAdatok()
            {
                Felado = beallitasok.feladoEFJ,
                Cimzett = EMAIL_CIMZETT_POSTAEFJ,
                CC = beallitasok.cimzettNemzetkoziEFJCc,
                Targy = tmpTargy
            };
        }
    }
}
