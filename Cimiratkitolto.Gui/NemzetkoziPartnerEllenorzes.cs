using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model.Nemzetkozi;

namespace Cimiratkitolto.Gui
{
    /// <summary>
    /// Partner modul ellenorzesei
    /// </summary>
    public static class NemzetkoziPartnerEllenorzes
    {
        /// <summary>
        /// A megadott partner adat helyesek-e
        /// </summary>
        /// <param name="nemzetkoziPartnerEntity">Partner adatokat tartalmazo entity</param>
        /// <param name="ellenorzesTipus">Ellenorzes tipusa</param>
        public static bool ErvenyesPartnerAdat(NemzetkoziPartnerEntity nemzetkoziPartnerEntity, Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus ellenorzesTipus)
        {
            // Unlike the domestic class, this class does not cache texts; the messages come from
            // ErrorMessageProvider on each call, or from inside the logic layer.
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.ErvenyesPartnerAdat(nemzetkoziPartnerEntity, ellenorzesTipus);
        }

        /// <summary>
        /// A cimzetti cim adatai helyesek-e
        /// </summary>
        /// <param name="cimEntity">Cimadatok entity</param>
        /// <param name="cimadatTipus">Cimadat tipus</param>
        public static bool ErvenyesCimadat(NemzetkoziCimekEntity cimEntity, Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus cimadatTipus)
        {
            // The address type decides which country and postcode rules apply to the sender and to
            // the recipient.
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.ErvenyesCimadat(cimEntity, cimadatTipus);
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
        public static bool EgyediPartnerNevEmailTelefonszamPartnerKodAlapjan(long partnerId, string nev, string email, string telefonszam,
                                                                 string partnerKod, Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus ellenorzesTipus)
        {
            // At least one of the name, e-mail, phone or code arguments must be non-empty. An
            // existing matching code ends the check early during import.
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EgyediPartnerNevEmailTelefonszamPartnerKodAlapjan(partnerId, nev, email, telefonszam, partnerKod, ellenorzesTipus);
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
        public static bool EgyediPartnerKod(string partnerKod, long partnerId, string nev, string email, string telefonszam,
                                            Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus ellenorzesTipus, int importSorszam)
        {
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EgyediPartnerKod(partnerKod, partnerId, nev, email, telefonszam, ellenorzesTipus, importSorszam);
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
        public static string EgyediPartnerKodErrorMessage(string partnerKod, long partnerId, string nev, string email, string telefonszam, Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EllenorzesTipus ellenorzesTipus, int importSorszam)
        {
            // ErrorMessageProvider.GetErrorMessages() is called each time, so the text follows
            // whatever that provider returns at call time.
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.EgyediPartnerKodErrorMessage(partnerKod, partnerId, nev, email, telefonszam, ErrorMessageProvider.GetErrorMessages().PartnerKodNemEgyedi, ellenorzesTipus, importSorszam);
        }

        /// <summary>
        /// A partnerhez megadott partnerkod eseten ha meg hossza hibas akkor visszaadott uzenet
        /// </summary>
        /// <param name="partnerKod">Partnerkod</param>
        public static string PartnerKodHosszEllenorzesErrorMessage(string partnerKod)
        {
            // The length limit itself is applied in the logic layer; this only supplies the text.
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.PartnerKodHosszEllenorzesErrorMessage(partnerKod, ErrorMessageProvider.GetErrorMessages().PartnerKodMaximum64KarakterLehet);
        }

        /// <summary>
        /// Partner nevenek ellenorzese
        /// </summary>
        /// <param name="partnerNev">A partner neve</param>
        public static string PartnerNev(string partnerNev)
        {
            // Here the maximum-length text is fixed at 120, while the domestic check takes the
            // limit as a parameter.
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.PartnerNev(partnerNev, ErrorMessageProvider.GetErrorMessages().PartnerNevenekMegadasaKotelezo, ErrorMessageProvider.GetErrorMessages().PartnerNevMinimum3KarakterLehet, ErrorMessageProvider.GetErrorMessages().PartnerNevMaximum120KarakterLehet);
        }

        /// <summary>
        /// Az szervezet nevenek ellenorzese
        /// </summary>
        /// <param name="partnerSzervezetNev">Szervezet Neve</param>
        public static string PartnerSzervezetNev(string partnerSzervezetNev)
        {
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.PartnerSzervezetNev(partnerSzervezetNev, ErrorMessageProvider.GetErrorMessages().PartnerSzervezetNevMaximum120KarakterLehet);
        }

        /// <summary>
        /// Az email cim ellenorzese
        /// </summary>
        /// <param name="email">Email cim</param>
        public static string Email(string email)
        {
            // This pattern is written inline and must match the "emailregexp" entry in the
            // domestic class, or the same address could pass in one module and fail in the other.
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.Email(email, "^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$", ErrorMessageProvider.GetErrorMessages().AzEmailCimMaximum128Lehet, ErrorMessageProvider.GetErrorMessages().NemMegfeleloEmailCim);
        }

        /// <summary>
        /// A megadott string megfelel-e annak, hogy telefonszam
        /// </summary>
        /// <param name="telefonszam">Telefonszam</param>
        public static string Telefonszam(string telefonszam)
        {
            // Unlike the domestic check, phone and fax have separate texts here.
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.Telefonszam(telefonszam, ErrorMessageProvider.GetErrorMessages().HibasTelefonszam);
        }

        /// <summary>
        /// A megadott string megfelel-e annak, hogy fax szam
        /// </summary>
        /// <param name="fax">Fax szam</param>
        public static string Fax(string fax)
        {
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.Fax(fax, ErrorMessageProvider.GetErrorMessages().HibasFaxSzam);
        }

        /// <summary>
        /// Az ugyfeladat ellenorzese
        /// </summary>
        /// <param name="ugyfeladat1">Ugyfeladat</param>
        public static string Ugyfeladat1(string ugyfeladat1)
        {
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.Ugyfeladat1(ugyfeladat1, ErrorMessageProvider.GetErrorMessages().AzUgyfeladat1MAximum40KaraketerLehet);
        }

        /// <summary>
        /// Az ugyfeladat ellenorzese
        /// </summary>
        /// <param name="ugyfeladat2">Ugyfeladat</param>
        public static string Ugyfeladat2(string ugyfeladat2)
        {
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.Ugyfeladat2(ugyfeladat2, ErrorMessageProvider.GetErrorMessages().AzUgyfeladat2MAximum40KaraketerLehet);
        }

        /// <summary>
        /// Az orszagkod ellenorzese
        /// </summary>
        /// <param name="orszagKod">Az ellenorzendo orszagkod</param>
        public static string OrszagKod(string orszagKod, Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus cimadatTipus)
        {
            // Four texts cover four outcomes: a missing code, an invalid code, a sender outside
            // Hungary, and a recipient inside Hungary. The address type picks between the last
            // two.
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.OrszagKod(orszagKod, cimadatTipus, ErrorMessageProvider.GetErrorMessages().AzOrszagMegadasaKotelezo, ErrorMessageProvider.GetErrorMessages().AzOrszagKodNemMegfelelo, ErrorMessageProvider.GetErrorMessages().AFeladonakMagyarorszagiCimmelKellRendelkeznie, ErrorMessageProvider.GetErrorMessages().ACimzettnekNemMagyarorszagiCimmelKellRendelkeznie);
        }

        /// <summary>
        /// Az iranyitoszam ellenorzese
        /// </summary>
        /// <param name="iranyitoszam">Iranyitoszam</param>
        public static string Iranyitoszam(string iranyitoszam, Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatTipus cimadatTipus)
        {
            // The address type decides whether the 4-character domestic length or the 10-character
            // maximum applies.
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.Iranyitoszam(iranyitoszam, cimadatTipus, ErrorMessageProvider.GetErrorMessages().AzIranyitoszamNincsMegadva, ErrorMessageProvider.GetErrorMessages().AzIranyitoszamMaximum10KarakterLehet, ErrorMessageProvider.GetErrorMessages().BelfoldiIranyitoszamHossza4KaraketerLegyen);
        }

        /// <summary>
        /// A telepules ellenorzese
        /// </summary>
        /// <param name="telepules">Ellenorzendo telepules</param>
        public static string Telepules(string telepules)
        {
            // The three texts cover a missing value, fewer than 2 characters, and more than 64.
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.Telepules(telepules, ErrorMessageProvider.GetErrorMessages().ATelepulesNincsMegadva, ErrorMessageProvider.GetErrorMessages().ATelepulesMinimum2KaraketerLegyen, ErrorMessageProvider.GetErrorMessages().ATelepulesMaximum64KarakterLehet);
        }
        /// <summary>
        /// A cim ellenorzese
        /// </summary>
        /// <param name="cim">Ellenorzendo cim</param>
        public static string Cim(string cim)
        {
            // The three texts cover a missing value, fewer than 2 characters, and more than 64.
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.Cim(cim, ErrorMessageProvider.GetErrorMessages().CimMegadasaKotelezo, ErrorMessageProvider.GetErrorMessages().CimMinimum2KarakterLegyen, ErrorMessageProvider.GetErrorMessages().CimMaximum64KarakterLehet);
        }
        /// <summary>
        /// A cimadathoz kapcsolhato megjegyzes ellenorzese
        /// </summary>
        /// <param name="cimadatMegjegyzes">Ellenorzendo Cimadatmegjegyzes</param>
        public static string CimadatMegjegyzes(string cimadatMegjegyzes)
        {
            return Logic.Nemzetkozi.NemzetkoziPartnerEllenorzes.CimadatMegjegyzes(cimadatMegjegyzes, ErrorMessageProvider.GetErrorMessages().CimadatMegjegyzesMaximum50KarakterLehet);
        }

    }
}
