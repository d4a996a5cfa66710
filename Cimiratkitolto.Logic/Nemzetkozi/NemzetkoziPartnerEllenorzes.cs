/*
 * Validates international partner and address data one field at a time. Each field check returns
 * an empty string when the value passes; otherwise it returns one of the message strings the
 * caller supplied, so callers choose the text. ErvenyesPartnerAdat and ErvenyesCimadat only test
 * whether a message came back and stop at the first failing field. Partner-code uniqueness is
 * checked against the database and, during an import, against a static in-memory list.
 * SetImportalandoPartnerek fills that list, ImportValtozasokAtvezetese updates it and
 * ImportalandoPartnerekClear resets it. Known country codes are loaded from the global database on
 * first use and cached for the life of the process.
 */
using System;
using System.Linq;
using System.Text.RegularExpressions;
using ClsStr1;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model.Nemzetkozi;

namespace Cimiratkitolto.Logic.Nemzetkozi
{
    public static class NemzetkoziPartnerEllenorzes
    {
        #region Public tagváltozók

        public enum EllenorzesTipus
        {
            PartnerRogzites = 0,
            PartnerImportalas = 1,
            PartnerModositas = 2,
            PartnerImportModositas = 3,
            UjPartner = 4
        }

        public enum CimadatTipus
        {
            Cimzett = 0,
            Felado = 1,
            NemMeghatarozott = 2
        }

        #endregion

        #region Private tagváltozók

        /// <summary>
        /// Country cache. It is null until LetezoOrszagKod first needs it and is never reloaded
        /// after that.
        /// </summary>
        private static System.Collections.Generic.IList<sclsOrszag> _orszagok = null;

        /// <summary>
        /// Partners of the import in progress. Null means no import, so uniqueness checks use only
        /// the database. Because the class is static, every caller shares this list.
        /// </summary>
        private static System.Collections.Generic.List<NemzetkoziPartnerEntity> _importalandoPartnerek = null;

        #endregion

        #region Private tagfüggvények

        private static bool LetezoOrszagKod(string orszagKod)
        {
            // Loads the country list from the global database the first time and reuses it
            // afterwards.
            if (_orszagok == null)
            {
                using (var unitOfWorkGlobalDb = new UnitOfWorkGlobalDb())
                {
                    var repository = unitOfWorkGlobalDb.Alapadatok;
                    if (_orszagok == null)
                    {
                        _orszagok = repository.ListsclsOrszagok();
                    }
                }
            }

            // Uses exact, case-sensitive equality with sOrszId, so a code that differs from the
            // stored id only by case does not match.
            if (_orszagok.FirstOrDefault(o => { return o.sOrszId == orszagKod; }) == null)
            {
                return false;
            }

            return true;
        }

        #endregion

        #region Publikus tagfüggvények

        /// <summary>
        /// Runs the partner checks in a fixed order and returns false at the first one that gives a
        /// message. Only whether a message comes back matters here, not its text.
        /// </summary>
        public static bool ErvenyesPartnerAdat(NemzetkoziPartnerEntity nemzetkoziPartnerEntity, EllenorzesTipus ellenorzesTipus)
        {
            if (PartnerKodHosszEllenorzesErrorMessage(nemzetkoziPartnerEntity.PartnerKod,"ErrorMessage") != "")
            {
                return false;
            }

            if (EgyediPartnerKodErrorMessage(nemzetkoziPartnerEntity.PartnerKod, nemzetkoziPartnerEntity.Id, nemzetkoziPartnerEntity.Nev, nemzetkoziPartnerEntity.Email, nemzetkoziPartnerEntity.Telefonszam, "ErrorMessage", ellenorzesTipus, nemzetkoziPartnerEntity.Sorszam) != "")
            {
                return false;
            }

            if (PartnerNev(nemzetkoziPartnerEntity.Nev, "ErrorMessage", "ErrorMessage", "ErrorMessage") != "")
            {
                return false;
            }

            if (PartnerSzervezetNev(nemzetkoziPartnerEntity.SzervezetNev, "ErrorMessage") != "")
            {
                return false;
            }

            if (Telefonszam(nemzetkoziPartnerEntity.Telefonszam, ErrorMessageProvider.GetErrorMessages().HibasTelefonszam) != "")
            {
                return false;
            }

            if (Fax(nemzetkoziPartnerEntity.Fax, ErrorMessageProvider.GetErrorMessages().HibasFaxSzam) != "")
            {
                return false;
            }

            if (Email(nemzetkoziPartnerEntity.Email, "^([A-Za-z0-9_-]+)([.]([A-Za-z0-9_-]+))*[@]([A-Za-z0-9]+)([._-]([A-Za-z0-9]+))*[.]([A-Za-z]){2}([A-Za-z])*$", "ErrorMessage", "ErrorMessage") != "")
            {
                return false;
            }

            if (Ugyfeladat1(nemzetkoziPartnerEntity.Ugyfeladat1, "ErrorMessage") != "")
            {
                return false;
            }

            if (Ugyfeladat2(nemzetkoziPartnerEntity.Ugyfeladat2, "ErrorMessage") != "")
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// A null entity fails at once. Otherwise the country, postal code, town, address and note
        /// are checked in that order, and the address type selects the country and postal code
        /// rules.
        /// </summary>
        public static bool ErvenyesCimadat(NemzetkoziCimekEntity cimEntity, CimadatTipus cimTipus)
        {
            if (cimEntity == null)
            {
                return false;
            }

            if (OrszagKod(cimEntity.OrszagKod, cimTipus, "ErrorMessage", "ErrorMessage", "ErrorMessage", "ErrorMessage") != "")
            {
                return false;
            }

            if (Iranyitoszam(cimEntity.Irsz, cimTipus, "ErrorMessage", "ErrorMessage", "ErrorMessage") != "")
            {
                return false;
            }

            if (Telepules(cimEntity.Telepules, "ErrorMessage", "ErrorMessage", "ErrorMessage") != "")
            {
                return false;
            }

            if (Cim(cimEntity.Cim, "ErrorMessage", "ErrorMessage", "ErrorMessage") != "")
            {
                return false;
            }

            if (CimadatMegjegyzes(cimEntity.Megjegyzes, "ErrorMessage") != "")
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// The address is required and must be 2 to 64 characters long. "A" gets the minimum
        /// message, and a 65-character address gets the maximum message.
        /// </summary>
        public static string Cim(string cim, string cimMegadasaKotelezo, string cimMinumum2KaraketerLegyen, string cimMaximum64KaraketerLehet)
        {
            if (string.IsNullOrEmpty(cim))
            {
                return cimMegadasaKotelezo;
            }


            if (cim.Length < 2)
            {
                return cimMinumum2KaraketerLegyen;
            }

            if (cim.Length > 64)
            {
                return cimMaximum64KaraketerLehet;
            }
            return "";

        }

        /// <summary>
        /// Fails only when a partner with this name, email, phone and code exists under a different
        /// Id. No match, or a match with the same Id, passes.
        /// </summary>
        public static bool EgyediPartnerNevEmailTelefonszamPartnerKodAlapjan(long partnerId, string nev, string email, string telefonszam, string partnerKod, EllenorzesTipus ellenorzesTipus)
        {
            using (var partnerAdatokManager = new PartnerAdatokManager(false))
            {
                var lPartnerEntity = partnerAdatokManager.GetPartner_By_Nev_Email_Telefon_PartnerKod(nev, email, telefonszam, partnerKod);
                if (lPartnerEntity != null && lPartnerEntity.Id != partnerId)
                {
                    return false;
                }
            }

            return true;
        }

        public static bool EgyediPartnerKod(string partnerKod, long partnerId, string nev, string email, string telefonszam, EllenorzesTipus ellenorzesTipus, int importSorszam)
        {
            // Codes are compared in upper case. A null code stays null.
            string partnerkodUpper = partnerKod == null ? null : partnerKod.ToUpper();

            using (var nemzetkoziPartnerAdatokManager = new NemzetkoziPartnerAdatokManager(false))
            {
                // During an import, any pending entry with the same upper-case code that is not
                // the same partner makes the code non-unique. Entries stored with lower-case codes
                // are not matched.
                if (_importalandoPartnerek != null)
                {
                    // meg kell nézni van-e valami ebben az importban ilyen
                    foreach (var nemzetkoziPartnerEntity in _importalandoPartnerek.Where(p => p.PartnerKod == partnerkodUpper))
                    {
                        if (!EgyezoPartner(partnerkodUpper, partnerId, nev, email, telefonszam, ellenorzesTipus, importSorszam, nemzetkoziPartnerEntity))
                        {
                            return false;
                        }
                    }
                }

                // lekérdezi az adatbázisban lévőket
                var nemzetkoziPartnerEntity2 = nemzetkoziPartnerAdatokManager.GetPartner_By_PartnerKod(partnerkodUpper);
                // The database partner with this code, if any, must also be the same partner.
                // Finding none counts as unique.
                return EgyezoPartner(partnerkodUpper, partnerId, nev, email, telefonszam, ellenorzesTipus, importSorszam, nemzetkoziPartnerEntity2);
            }
        }

        /// <summary>
        /// A null candidate means there is no conflict. Otherwise the candidate counts as the same
        /// partner when the Ids are equal and non-zero, when the import serial numbers are equal
        /// and non-zero, or when code, name, email and phone are all equal. Example: candidate Id
        /// 12 with partnerId 12 passes. With both Ids 0 and both serial numbers 0, only the
        /// four-field match can pass.
        /// </summary>
        private static bool EgyezoPartner(string partnerKod, long partnerId, string nev, string email, string telefonszam, EllenorzesTipus ellenorzesTipus, int importSorszam, NemzetkoziPartnerEntity nemzetkoziPartnerEntity)
        {
            if (nemzetkoziPartnerEntity != null)
            {
                var telefonszam2 = telefonszam;
                var telefonszam3 = nemzetkoziPartnerEntity.Telefonszam;
                // && binds tighter than ||, so each of the three alternatives is a complete
                // condition on its own. A zero Id or serial number never matches another zero.
                if (nemzetkoziPartnerEntity.Id != 0
                     && partnerId != 0
                     && nemzetkoziPartnerEntity.Id == partnerId
                   || nemzetkoziPartnerEntity.Sorszam != 0
                     && importSorszam != 0
                     && nemzetkoziPartnerEntity.Sorszam == importSorszam
                   || (nemzetkoziPartnerEntity.PartnerKod == partnerKod
                              && nemzetkoziPartnerEntity.Nev == nev
                              && nemzetkoziPartnerEntity.Email == email
                              && telefonszam3 == telefonszam2))
                {
                    return true;
                }

                return false;
            }

            return true;
        }

        /// <summary>
        /// Call this before validating an import batch so that duplicates inside the batch are
        /// caught. The caller's list object is stored and used directly.
        /// </summary>
        public static void SetImportalandoPartnerek(System.Collections.Generic.List<NemzetkoziPartnerEntity> importalandoPartnerek)
        {
            _importalandoPartnerek = importalandoPartnerek;
        }

        public static void ImportValtozasokAtvezetese(ImportalandoTetelModositas atvezeto)
        {
            if (_importalandoPartnerek != null)
            {
                // Walking backwards keeps RemoveAt from shifting entries not yet visited. Removing
                // index 3 of 5 leaves indices 0 to 2, still to be visited, where they were.
                for (var i = _importalandoPartnerek.Count - 1; i >= 0; i--)
                {
                    var nemzetkoziPartnerEntity = _importalandoPartnerek[i];
                    var atvezetesEredmenye = atvezeto.ValtozasokAtvezetese(nemzetkoziPartnerEntity);
                    if (atvezetesEredmenye == ImportalandoTetelModositasValtozas.TOROLVE)
                    {
                        _importalandoPartnerek.RemoveAt(i);
                    }
                }
            }
        }

        /// <summary>
        /// Returns to the no-import state, so later uniqueness checks use only the database.
        /// </summary>
        public static void ImportalandoPartnerekClear()
        {
            _importalandoPartnerek = null;
        }

        /// <summary>
        /// A null or empty code skips the uniqueness check and passes.
        /// </summary>
        public static string EgyediPartnerKodErrorMessage(string partnerKod, long partnerId, string nev, string email, string telefonszam, string hibastring, EllenorzesTipus ellenorzesTipus, int importSorszam)
        {
            if (!string.IsNullOrEmpty(partnerKod))
            {
                if (!EgyediPartnerKod(partnerKod, partnerId, nev, email, telefonszam, ellenorzesTipus, importSorszam))
                {
                    return hibastring;
                }
            }

            return "";
        }

        /// <summary>
        /// The partner code is optional; only a length above 64 fails.
        /// </summary>
        public static string PartnerKodHosszEllenorzesErrorMessage(string partnerKod, string PartnerKodMaximum64KarakterLehet)
        {
            if (!string.IsNullOrEmpty(partnerKod))
            {
                if (partnerKod.Length > 64)
                {
                    return PartnerKodMaximum64KarakterLehet;
                }
            }

            return "";
        }

        /// <summary>
        /// Null, empty or whitespace-only names get the required message. The minimum is measured
        /// on the trimmed name and the maximum on the untrimmed one. Example: " ab " trims to 2
        /// characters and gets the minimum message; 121 characters get the maximum message.
        /// </summary>
        public static string PartnerNev(string partnerNev, string PartnerNevenekMegadasaKotelezo, string PartnerNevMinimum3KarakterLehet, string PartnerNevMaximum120KarakterLehet)
        {
            if (string.IsNullOrEmpty(partnerNev))
            {
                return PartnerNevenekMegadasaKotelezo;
            }

            if (string.IsNullOrWhiteSpace(partnerNev))
            {
                return PartnerNevenekMegadasaKotelezo;
            }

            if (partnerNev.Trim().Length < 3)
            {
                return PartnerNevMinimum3KarakterLehet;
            }

            if (partnerNev.Length > 120)
            {
                return PartnerNevMaximum120KarakterLehet;
            }

            return "";
        }

        /// <summary>
        /// Optional, at most 120 characters.
        /// </summary>
        public static string PartnerSzervezetNev(string partnerSzervezetNev, string PartnerSzervezetNevMaximum120KarakterLehet)
        {
            if (string.IsNullOrEmpty(partnerSzervezetNev))
            {
                return "";
            }

            if (partnerSzervezetNev.Length > 120)
            {
                return PartnerSzervezetNevMaximum120KarakterLehet;
            }

            return "";
        }

        public static string Email(string email, string emailregexp, string AzEmailCimMaximum128Lehet, string NemMegfeleloEmailCim)
        {
            if (!string.IsNullOrEmpty(email))
            {
                // Anything over 60 characters fails with the first message before the pattern is
                // tried. A new Regex is built on every call.
                if (email.Length > 60)
                {
                    return AzEmailCimMaximum128Lehet;
                }

                var regex = new Regex(emailregexp);

                if (!regex.IsMatch(email))
                {
                    //hiba
                    return NemMegfeleloEmailCim;
                }
            }

            return "";
        }

        public static string Telefonszam(string telefonszam, string hibastelszamhibastring)
        {
            if (string.IsNullOrEmpty(telefonszam))
            {
                return "";
            }

            // Optional, but every character must satisfy char.IsDigit, so spaces, '+', '-' and '/'
            // are rejected. "06301234567" passes and "+36 30 123" fails. At most 30 characters.
            if (telefonszam.Any(c => !char.IsDigit(c)))
            {
                return hibastelszamhibastring;
            }

            if (telefonszam.Length > 30)
            {
                return hibastelszamhibastring;
            }

            return "";
        }

        public static string Fax(string fax, string hibasfaxhibastring)
        {
            if (string.IsNullOrEmpty(fax))
            {
                return "";
            }

            // Same rule as the phone number, but up to 31 characters.
            if (fax.Any(c => !char.IsDigit(c)))
            {
                return hibasfaxhibastring;
            }

            if (fax.Length > 31)
            {
                return hibasfaxhibastring;
            }

            return "";
        }

        /// <summary>
        /// Optional, at most 40 characters.
        /// </summary>
        public static string Ugyfeladat1(string ugyfeladat1, string AzUgyfeladat1MAximum40KaraketerLehet)
        {
            if (!string.IsNullOrEmpty(ugyfeladat1))
            {
                if (ugyfeladat1.Length > 40)
                {
                    //hiba
                    return AzUgyfeladat1MAximum40KaraketerLehet;
                }
            }
            return "";
        }

        public static string Ugyfeladat2(string ugyfeladat2, string AzUgyfeladat2MAximum40KaraketerLehet)
        {
            if (!string.IsNullOrEmpty(ugyfeladat2))
            {
                if (ugyfeladat2.Length > 40)
                {
                    //hiba
                    return AzUgyfeladat2MAximum40KaraketerLehet;
                }
            }
            return "";
        }

        /// <summary>
        /// A sender must have exactly "HU". A recipient must not have "HU" and must have a code in
        /// the country list. NemMeghatarozott only requires a non-empty code. Examples: sender "AT"
        /// fails, and recipient "DE" passes if DE is in the list.
        /// </summary>
        public static string OrszagKod(string orszagKod, CimadatTipus cimTipus, string orszagKodMegadasaKotelezo, string orszagKodNemMegfelelo, string feladonakMagyarorszagiCimmelKellRendelkeznie, string cimzettnekNemMagyarorszagiCimmelKellRendelkeznie)
        {
            if (string.IsNullOrEmpty(orszagKod))
            {
                return orszagKodMegadasaKotelezo;
            }

            switch (cimTipus)
            {
                case CimadatTipus.Felado:
                    {
                        break;
                    }
                case CimadatTipus.Cimzett:
                    {
                        // This check comes before the lookup, so a recipient with "HU" gets the
                        // recipient message without a database call.
                        if (orszagKod == "HU")
                        {
                            return cimzettnekNemMagyarorszagiCimmelKellRendelkeznie;
                        }

                        if (!LetezoOrszagKod(orszagKod))
                        {
                            return orszagKodNemMegfelelo;
                        }

                        break;
                    }
            }

            // Sender codes are not looked up. Any value other than exactly "HU", such as "hu" or
            // "AT", fails here.
            if (cimTipus == CimadatTipus.Felado && orszagKod != "HU")
            {
                return feladonakMagyarorszagiCimmelKellRendelkeznie;
            }
            return "";

        }

        /// <summary>
        /// Recipient postal codes may have up to 10 characters, and sender codes must have exactly
        /// 4. For a sender, "1051" passes while "105" and "10510" fail. NemMeghatarozott only
        /// requires a non-empty value. The characters themselves are not checked.
        /// </summary>
        public static string Iranyitoszam(string iranyitoszam, CimadatTipus cimadatTipus, string nincsmegadvahibastring, string maximumhibastring, string belfoldiIranyitoszamHossza4KarakterLegyen)
        {
            if (string.IsNullOrEmpty(iranyitoszam))
            {
                return nincsmegadvahibastring;
            }

            switch (cimadatTipus)
            {
                case CimadatTipus.Cimzett:
                    {
                        if (iranyitoszam.Length > 10)
                        {
                            return maximumhibastring;
                        }

                        break;
                    }
                case CimadatTipus.Felado:
                    {
                        if (iranyitoszam.Length != 4)
                        {
                            return belfoldiIranyitoszamHossza4KarakterLegyen;
                        }

                        break;
                    }
            }


            return "";
        }

        /// <summary>
        /// The town is required and must be 2 to 64 characters long.
        /// </summary>
        public static string Telepules(string telepules, string nincsmegadvahibastring, string minimumhibastring, string maximumhibastring)
        {
            if (string.IsNullOrEmpty(telepules))
            {
                //Not Null
                return nincsmegadvahibastring;
            }

            if (telepules.Length < 2)
            {
                return minimumhibastring;
            }

            if (telepules.Length > 64)
            {
                return maximumhibastring;
            }

            return "";
        }

        /// <summary>
        /// Optional, at most 50 characters.
        /// </summary>
        public static string CimadatMegjegyzes(string cimadatMegjegyzes, string CimadatMegjegyzesMaximum50KarakterLehet)
        {
            if (!string.IsNullOrEmpty(cimadatMegjegyzes))
            {
                if (cimadatMegjegyzes.Length > 50)
                {
                    return CimadatMegjegyzesMaximum50KarakterLehet;
                }
            }

            return "";
        }

        #endregion
    }
}
