using System.Collections.Generic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using Cimiratkitolto.DataRepository;
using WPFLocalizeExtension.Engine;

namespace Cimiratkitolto.Gui
{
    /// <summary>
    /// Partner modul ellenorzesei
    /// </summary>
    public static class PartnerEllenorzes
    {
        /// <summary>
        /// Cache of the error texts in the current UI language, keyed by fixed names; it is rebuilt
        /// whenever the culture changes.
        /// </summary>
        private static Dictionary<string, string> _hibastringek = null;

        /// <summary>
        /// Name of the culture the cache was built for; a mismatch with the current culture
        /// triggers a rebuild.
        /// </summary>
        private static string _loadedCulture;


        /// <summary>
        /// Konstruktor
        /// </summary>
        static PartnerEllenorzes()
        {
            // The first use of the class fills the cache, but Hibastringek still checks the
            // culture on every later call.
            Hibastringek();
        }

        /// <summary>
        /// Every validator below reads its messages through this method, not through the field, so
        /// a language switch takes effect on the next check without a restart.
        /// </summary>
        public static Dictionary<string, string> Hibastringek()
        {
            // The cache is rebuilt when it is empty or when the culture has changed since it was
            // built. For example, after a switch from hu-HU to en-US, the next call rebuilds it in
            // English.
            if (_hibastringek == null || _loadedCulture != LocalizeDictionary.Instance.Culture.Name)
            {
                // The new dictionary is built in full before it replaces the field, so no reader
                // ever sees a half-filled cache.
                System.Collections.Generic.Dictionary<string, string> res = new System.Collections.Generic.Dictionary<string, string>();
                // The culture is recorded before the texts are loaded. If a lookup throws, the
                // field still holds the old dictionary while the name already points to the new
                // culture.
                _loadedCulture = LocalizeDictionary.Instance.Culture.Name;
                // Every key must appear exactly once. Dictionary.Add throws on a duplicate key,
                // and the callers index with [] so a missing key throws KeyNotFoundException.
                res.Add("partnerkodhibastring", Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("PartnerKodNemEgyedi"));
                res.Add("partnerkodtulhosszuhibastring", Lokalizacio.Instance.GetUIString("PartnerKodMaximum64KarakterLehet"));
                res.Add("partnernevkotelezohibastring", Lokalizacio.Instance.GetUIString("PartnerNevenekMegadasaKotelezo"));
                res.Add("partnernevminimumhibastring", Lokalizacio.Instance.GetUIString("PartnerNevMinimum3KarakterLehet"));
                res.Add("partnernevmaximumhibastring", Lokalizacio.Instance.GetUIString("PartnerNevMaximumXKarakterLehet"));
                res.Add("emailregexp", "^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$");
                res.Add("emailmaximumhibastring", Lokalizacio.Instance.GetUIString("AzEmailCimMaximum128Lehet"));
                res.Add("hibasemailhibastring", Lokalizacio.Instance.GetUIString("NemMegfeleloEmailCim"));
                // Consumers look this pattern up by key, so the key name must not change. The
                // (?(?=...)) construct is a .NET regex conditional.
                res.Add("phoneregexp", "^\\+?((?:[03])6)?(?(?=([237]0|1))([237]0|1)(\\d{7})|(2[2-9]|3[2-7]|4[024-9]|5[234679]|6[23689]|7[2-9]|8[02-9]|9[92-69])(\\d{6}))$");
                // The two alternatives accept either a grouped form such as "(1) 234 5678" or a
                // plain run of 8 to 9 digits with no leading zero.
                res.Add("phoneHUregexp", "^\\(\\d{1,2}\\) \\d{3} \\d{3,4}$|^[1-9]\\d{7,8}$");
                res.Add("hibastelszamhibastring", Lokalizacio.Instance.GetUIString("NemMegfeleloTelefonszam"));
                res.Add("aszervezetnevmax120karakterlehethibastring", Lokalizacio.Instance.GetUIString("ASzervezetNevMaximum120KarakterLehet"));
                res.Add("ugyf1maximumhibastring", Lokalizacio.Instance.GetUIString("AzUgyfeladat1MAximum40KaraketerLehet"));
                res.Add("ugyf2maximumhibastring", Lokalizacio.Instance.GetUIString("AzUgyfeladat2MAximum40KaraketerLehet"));
                // Several validators share this one text for the special-character rule.
                res.Add("speccharhibastring", Lokalizacio.Instance.GetUIString("AzUgyfeladatNemTartalmazhatSpecialisKaraktereket"));
                res.Add("hazszammaximumhibastring", Lokalizacio.Instance.GetUIString("HazszamMaximum30KarakterLehet"));
                res.Add("hazszammegadasakotelezohibastring", Lokalizacio.Instance.GetUIString("HazszamMegadasaKotelezo"));
                res.Add("kozteruletnevmaximumhibastring", Lokalizacio.Instance.GetUIString("KozteruletNevMaximum80KarakterLehet"));
                res.Add("iranyitonincsmegadvaszamhibastring", Lokalizacio.Instance.GetUIString("AzIranyitoszamNincsMegadva"));
                res.Add("cimadatmegjegyzesmaximumhibastring", Lokalizacio.Instance.GetUIString("CimadatMegjegyzesMaximum50KarakterLehet"));
                res.Add("csomagautomataemailkotelezohibastring", Lokalizacio.Instance.GetUIString("CSOMAGAUTOMATA_EMAIL_KOTELEZO"));
                res.Add("PP_EMAILVAGYTELEFON_KOTELEZO", Lokalizacio.Instance.GetUIString("PP_EMAILVAGYTELEFON_KOTELEZO"));
                res.Add("PM_EMAILVAGYTELEFON_KOTELEZO", Lokalizacio.Instance.GetUIString("PM_EMAILVAGYTELEFON_KOTELEZO"));
                res.Add("CIMZETT_TELEFON_CSAK_MOBIL", Lokalizacio.Instance.GetUIString("CIMZETT_TELEFON_CSAK_MOBIL"));
                res.Add("kezbesitohelynincsmegadvahibastring", Lokalizacio.Instance.GetUIString("AKezbesitoHelyNincsMegadva"));
                // The finished dictionary is published only after all entries have been added.
                _hibastringek = res;
            }
            // Callers get the shared instance, so changes they make to it would affect every later
            // check.
            return _hibastringek;
        }

        /// <summary>
        /// A cimzetti cim adatai helyesek-e
        /// </summary>
        /// <param name="cimEntity">Cimadatok entity</param>
        public static bool ErvenyesCimadat(CimekEntity cimEntity, out string javitottTelepules, out string javitottKozteruletJelleg)
        {
            // Hibastringek() is called once per argument. A culture switch between two of these
            // calls could mix languages within a single call.
            return Logic.PartnerEllenorzes.ErvenyesCimadat(cimEntity,
                                        Hibastringek()["hazszammegadasakotelezohibastring"],
                                        Hibastringek()["hazszammaximumhibastring"],
                                        Hibastringek()["kozteruletnevmaximumhibastring"],
                                        Hibastringek()["cimadatmegjegyzesmaximumhibastring"],
                                        Hibastringek()["speccharhibastring"],
                                        out javitottTelepules,
                                        out javitottKozteruletJelleg);
        }


        /// <summary>
        /// A partnerhez megadott partnerkod eseten ha meg hossza hibas akkor visszaadott uzenet
        /// </summary>
        /// <param name="partnerKod">Partnerkod</param>
        public static string PartnerKodHosszEllenorzesErrorMessage(string partnerKod)
        {
            return Logic.PartnerEllenorzes.PartnerKodHosszEllenorzesErrorMessage(
                                                        partnerKod,
                                                        Hibastringek()["partnerkodtulhosszuhibastring"]);
        }


        /// <summary>
        /// Ellenorzi, hogy a megadott partnerkod egyedi-e.
        /// </summary>
        /// <param name="partnerKod">Partnerkod.</param>
        /// <param name="partnerId">Ha modositjuk akkor a partner Azonoisito [csak modosos eseten]</param>
        /// <param name="nev">Partner neve [csak importnal]</param>
        /// <param name="email">Partner email cime [csak importnal]</param>
        /// <param name="telefonszam">Partner telefonszama [csak importnal]</param>
        /// <param name="ellenorzesTipus">Ellenorzes tipusa</param>
        /// <param name="importSorszam">Import soriaza</param>
        public static bool EgyediPartnerKod(string partnerKod, long partnerId, string nev, string email, string telefonszam, Logic.PartnerEllenorzes.EllenorzesTipus ellenorzesTipus, int importSorszam)
        {
            // Uniqueness needs no message here, so this only forwards the call.
            return Logic.PartnerEllenorzes.EgyediPartnerKod(partnerKod, partnerId, nev, email, telefonszam, ellenorzesTipus, importSorszam);
        }


        /// <summary>
        /// Ellenorzi, hogy a megadott partnernev, email cim, telefonszam, partnerkod nem egyezik e meg
        /// valamely mar letezo partner ugyanezen adataival.
        /// A paraméterek közül legalább egynek nem szabad üresnek lennie.
        /// </summary>
        /// <remarks> Tovabba ha a partnerkod megegyezik akkor nem kell tovabb vizsgalni ezekrol tudunk az importnal</remarks>
        /// <param name="partnerId">Partner Azonosito (uj rekord felvitelek -1)</param>
        /// <param name="nev">Partner neve</param>
        /// <param name="email">Partner Email.</param>
        /// <param name="telefonszam">Partner telefonszama</param>
        /// <param name="partnerKod">Partner partnerkodja.Ha a partnerKod megegyezik akkor nem kell tovabb vizsgalni 
        ///                          ezekrol tudunk az importnal</param>
        /// <param name="ellenorzesTipus">Ellenorzes tipusa</param>
        public static bool EgyediPartnerNevEmailTelefonszamPartnerKodAlapjan(long partnerId, string nev, string email, string telefonszam, string partnerKod, Logic.PartnerEllenorzes.EllenorzesTipus ellenorzesTipus)
        {
            // The comment above requires that at least one of the name, e-mail, phone or code
            // arguments is non-empty.
            return Logic.PartnerEllenorzes.EgyediPartnerNevEmailTelefonszamPartnerKodAlapjan(partnerId, nev, email, telefonszam, partnerKod, ellenorzesTipus);
        }


        /// <summary>
        /// Visszaadja, hogy a megadott partnerkod letezik-e mar es ha letezik akkor a hibauzenetet
        /// </summary>
        /// <param name="partnerKod">Partnerkod.</param>
        /// <param name="partnerId">ha modositjuk akkor a Partner AzonositoR</param>
        /// <param name="nev">Partner neve [csak importnal]</param>
        /// <param name="email">Partner email cime [csak importnal]</param>
        /// <param name="telefonszam">Partner telefonszama [csak importnal]</param>
        /// <param name="ellenorzesTipus">Ellenorzes tipusa</param>
        /// <param name="importSorszam">Import soriaza</param>
        public static string EgyediPartnerKodErrorMessage(string partnerKod, long partnerId, string nev, string email, string telefonszam, Logic.PartnerEllenorzes.EllenorzesTipus ellenorzesTipus, int importSorszam)
        {
            // Only the not-unique text is passed; whether a message or an empty result comes back
            // is decided in the logic layer.
            return Logic.PartnerEllenorzes.EgyediPartnerKodErrorMessage(partnerKod,
                                                                        partnerId,
                                                                        nev,
                                                                        email,
                                                                        telefonszam,
                                                                        Hibastringek()["partnerkodhibastring"],
                                                                        ellenorzesTipus,
                                                                        importSorszam);
        }


        /// <summary>
        /// Partner nevenek ellenorzese
        /// </summary>
        /// <param name="partnerNev">A partner neve</param>
        /// <param name="partnerNevMaximumHossz">A partner neve max ennyi karakter lehet</param>
        public static string PartnerNev(string partnerNev, int partnerNevMaximumHossz)
        {
            // The maximum length comes from the caller, but the message text for it is a fixed
            // localized string.
            return Logic.PartnerEllenorzes.PartnerNev(partnerNev, Hibastringek()["partnernevkotelezohibastring"],
                                Hibastringek()["partnernevminimumhibastring"], partnerNevMaximumHossz,
                                Hibastringek()["partnernevmaximumhibastring"], Hibastringek()["speccharhibastring"]);
        }


        /// <summary>
        /// Az email cim ellenorzese
        /// </summary>
        /// <param name="email">Email cim</param>
        public static string Email(string email)
        {
            return Logic.PartnerEllenorzes.Email(email, Hibastringek()["emailregexp"],
                                 Hibastringek()["emailmaximumhibastring"], Hibastringek()["hibasemailhibastring"]);
        }

        /// <summary>
        /// Csomag automata telefon megadásának ellenőrzése
        /// </summary>
        /// <param name="telefon">Telefon szám</param>
        /// <param name="email">Email cím</param>
        /// <param name="kezbesitesiMod">Kézbesítési mód</param>
        public static string CsomagAutomataTelefon(string telefon, string email, string kezbesitesiMod)
        {
            // The telephone check receives one more text than the e-mail check, the mobile-only
            // rule for the recipient.
            return Logic.PartnerEllenorzes.CsomagAutomataTelefon(telefon, email, kezbesitesiMod,
                Hibastringek()["csomagautomataemailkotelezohibastring"],
                Hibastringek()["PM_EMAILVAGYTELEFON_KOTELEZO"],
                Hibastringek()["PP_EMAILVAGYTELEFON_KOTELEZO"],
                Hibastringek()["CIMZETT_TELEFON_CSAK_MOBIL"]);
        }

        /// <summary>
        /// Csomag automata Email megadásának ellenőrzése
        /// </summary>
        /// <param name="email">Email cím</param>
        /// <param name="telefon">Telefon szám</param>
        /// <param name="kezbesitesiMod">Kézbesítési mód</param>
        public static string CsomagAutomataEmail(string email, string telefon, string kezbesitesiMod)
        {
            // The e-mail and phone checks share the required-contact texts, so both fields report
            // the same rule.
            return Logic.PartnerEllenorzes.CsomagAutomataEmail(email, telefon, kezbesitesiMod,
                Hibastringek()["csomagautomataemailkotelezohibastring"],
                Hibastringek()["PM_EMAILVAGYTELEFON_KOTELEZO"],
                Hibastringek()["PP_EMAILVAGYTELEFON_KOTELEZO"]);
        }

        /// <summary>
        /// Inicializalja a partner kezbesitesi modokat tartalmazo ds valamint a kuldemenyEletutVissz partnerkodokat
        /// </summary>
        public static void Init()
        {
            // This must run before the checks that use the delivery modes or the return partner
            // codes.
            Logic.PartnerEllenorzes.Init();
        }

        /// <summary>
        /// A megadott string megfelel-e annak, hogy telefonszam
        /// </summary>
        /// <param name="telefonszam">Telefonszam</param>
        public static string Telefonszam(string telefonszam)
        {
            // Phone and fax share the same invalid-number text.
            return Logic.PartnerEllenorzes.Telefonszam(telefonszam, Hibastringek()["hibastelszamhibastring"]);
        }

        /// <summary>
        /// A megadott string megfelel-e annak, hogy fax szam
        /// </summary>
        /// <param name="fax">Fax szam</param>
        public static string Fax(string fax)
        {
            return Logic.PartnerEllenorzes.Fax(fax, Hibastringek()["hibastelszamhibastring"]);
        }

        /// <summary>
        /// Az szervezet nevenek ellenorzese
        /// </summary>
        /// <param name="szervezetNev">Szervezet Neve</param>
        public static string SzervezetNev(string szervezetNev)
        {
            return Logic.PartnerEllenorzes.SzervezetNev(szervezetNev,
                                        Hibastringek()["aszervezetnevmax120karakterlehethibastring"],
                                        Hibastringek()["speccharhibastring"]);
        }


        /// <summary>
        /// Telefonszam amennyiben helyes szinten visszadobja
        /// </summary>
        /// <param name="telefonszam">Telefonszam</param>
        public static string TelefonszamFormazas(string telefonszam)
        {
            // The formatting result holds both the original and the formatted value, so the caller
            // can choose between them.
            Logic.PartnerEllenorzes.FormazottTelefonszam res = Logic.PartnerEllenorzes.TelefonszamFormazas(telefonszam);

            // A valid number comes back in its formatted form.
            if (res.isValid) return res.FormazottErtek;

            // A null original becomes "", so this method never returns null.
            if (string.IsNullOrEmpty(res.EredetiErtek)) return "";

            // An invalid number is returned unchanged, so the user's input is not lost or altered.
            return res.EredetiErtek;
        }


        /// <summary>
        /// Az ugyfeladat ellenorzese
        /// </summary>
        /// <param name="ugyfeladat1">Ugyfeladat</param>
        public static string Ugyfeladat1(string ugyfeladat1)
        {
            return Logic.PartnerEllenorzes.Ugyfeladat1(ugyfeladat1,
                                    Hibastringek()["ugyf1maximumhibastring"],
                                     Hibastringek()["speccharhibastring"]);
        }


        /// <summary>
        /// Az ugyfeladat ellenorzese
        /// </summary>
        /// <param name="ugyfeladat2">Ugyfeladat</param>
        public static string Ugyfeladat2(string ugyfeladat2)
        {
            return Logic.PartnerEllenorzes.Ugyfeladat2(ugyfeladat2,
                                    Hibastringek()["ugyf2maximumhibastring"],
                                    Hibastringek()["speccharhibastring"]);
        }



        /// <summary>
        /// A hazszam ellenorzese
        /// </summary>
        /// <param name="hazszam">Hazszam</param>
        /// <param name="kezbesitesiMod">Kezbesitesi mod</param>
        public static string Hazszam(string hazszam, string kezbesitesiMod)
        {
            return Logic.PartnerEllenorzes.Hazszam(hazszam, kezbesitesiMod,
                                    Hibastringek()["hazszammaximumhibastring"],
                                    Hibastringek()["hazszammegadasakotelezohibastring"],
                                    Hibastringek()["speccharhibastring"]);
        }


        /// <summary>
        /// A cimadathoz kapcsolhato megjegyzes ellenorzese
        /// </summary>
        /// <param name="cimadatMegjegyzes">cimadatmegjegyzes</param>
        public static string CimadatMegjegyzes(string cimadatMegjegyzes)
        {
            return Logic.PartnerEllenorzes.CimadatMegjegyzes(cimadatMegjegyzes,
                                         Hibastringek()["cimadatmegjegyzesmaximumhibastring"],
                                         Hibastringek()["speccharhibastring"]);
        }

        /// <summary>
        /// A kozterulet nevenek ellenorzese
        /// </summary>
        /// <param name="kozteruletNev">Kozterulet neve</param>
        public static string KozteruletNev(string kozteruletNev)
        {
            return Logic.PartnerEllenorzes.KozteruletNev(kozteruletNev,
                                        Hibastringek()["kozteruletnevmaximumhibastring"],
                                        Hibastringek()["speccharhibastring"]);
        }

        /// <summary>
        /// Az iranyitoszam ellenorzese
        /// </summary>
        /// <param name="iranyitoszam">Iranyitoszam</param>
        public static string Iranyitoszam(string iranyitoszam)
        {
            return Logic.PartnerEllenorzes.Iranyitoszam(iranyitoszam,
                                     Hibastringek()["iranyitonincsmegadvaszamhibastring"]);
        }



        /// <summary>
        /// A megadott partner adat helyesek-e
        /// </summary>
        /// <param name="partnerEntity">Partner adatokat tartalmazo entity</param>
        /// <param name="ellenorzesTipus">Ellenorzes tipusa</param>
        /// <param name="partnerNevMaximumHossz">A partner nevenek a max. hoszza</param>
        public static bool ErvenyesPartnerAdat(PartnerEntity partnerEntity,
                                                    Logic.PartnerEllenorzes.EllenorzesTipus ellenorzesTipus, int partnerNevMaximumHossz)
        {
            // The whole dictionary is passed, so the logic layer depends on the exact key names
            // above.
            return Logic.PartnerEllenorzes.ErvenyesPartnerAdat(partnerEntity, Hibastringek(), ellenorzesTipus, partnerNevMaximumHossz);
        }

    }
}
