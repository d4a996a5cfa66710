/*
 * Validates partner and address records field by field, and normalizes phone numbers that use
 * country code 36. Each field check returns the caller-supplied message on failure and an empty
 * string on success. ErvenyesPartnerAdat, ErvenyesCimadat and ErvenyesKozelebbiCimadat chain these
 * checks, stop at the first failure and reduce the result to a bool. Static state is shared across
 * calls: Init loads the area-code length table that TelefonszamFormazas reads, and
 * SetImportalandoPartnerek registers a pending import list that EgyediPartnerKod consults before
 * the database until ImportalandoPartnerekClear drops it. Address lookups go to CimAdatokManager,
 * and partner code lookups go to PartnerAdatokManager.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Model;
using ClsStr1;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace Cimiratkitolto.Logic
{
    public static class PartnerEllenorzes
    {
        /// <summary>
        /// Context of a check, passed down through the partner code uniqueness routines.
        /// </summary>
        public enum EllenorzesTipus
        {
            PartnerRogzites,
            PartnerImportalas,
            PartnerModositas,
            PartnerImportModositas,
            UjPartner
        }

        /// <summary>
        /// Maps an area code string to the number of digits that must follow it. Init fills it once
        /// and TelefonszamFormazas reads it, so Init must run before any phone or fax is parsed, or
        /// the lookup hits a null table.
        /// </summary>
        private static Hashtable _korzetSzamok;
        /// <summary>
        /// Partners of an import batch in progress. While this is non-null, EgyediPartnerKod also
        /// treats their codes as taken; null means no import is active.
        /// </summary>
        private static List<PartnerEntity> _importalandoPartnerek;

        public static void Init()
        {
            // The table is loaded only on the first call and reused afterwards. Hashtable.Add
            // throws on a duplicate key, so the source list must not repeat an sKorzet value.
            if (_korzetSzamok == null)
            {
                _korzetSzamok = new Hashtable();
                UnitOfWorkGlobalDb vRepository = new UnitOfWorkGlobalDb();
                IList<sclsKorzetSzam> adatok = vRepository.Alapadatok.ListKorzetSzam();
                foreach (sclsKorzetSzam korzet in adatok)
                {
                    _korzetSzamok.Add(korzet.sKorzet, korzet.lHossz);
                }
            }
        }

        /// <summary>
        /// Runs the partner checks in a fixed order (code length, code uniqueness, name, fax,
        /// organization name, then the two customer data fields) and returns false at the first one
        /// that yields a message. The length check comes first, so an overlong code never reaches
        /// the database query. hibastringek must hold every key read here, because a missing key
        /// throws KeyNotFoundException. A check counts as failed only when its message is
        /// non-empty, so these texts must not be empty. The message itself is discarded; callers
        /// who need it call the individual checks.
        /// </summary>
        public static bool ErvenyesPartnerAdat(PartnerEntity partnerEntity, Dictionary<string, string> hibastringek, EllenorzesTipus ellenorzesTipus, int partnernevMaximumHossz)
        {
            if (PartnerKodHosszEllenorzesErrorMessage(partnerEntity.PartnerKod, hibastringek["partnerkodtulhosszuhibastring"]) != "")
            {
                return false;
            }
            if (EgyediPartnerKodErrorMessage(partnerEntity.PartnerKod, partnerEntity.Id, partnerEntity.Nev, partnerEntity.Email, partnerEntity.Telefonszam, hibastringek["partnerkodhibastring"], ellenorzesTipus, partnerEntity.Sorszam) != "")
            {
                return false;
            }
            if (PartnerNev(partnerEntity.Nev, hibastringek["partnernevkotelezohibastring"], hibastringek["partnernevminimumhibastring"], partnernevMaximumHossz, hibastringek["partnernevmaximumhibastring"], hibastringek["speccharhibastring"]) != "")
            {
                return false;
            }
            if (Fax(partnerEntity.Fax, hibastringek["hibastelszamhibastring"]) != "")
            {
                return false;
            }
            if (SzervezetNev(partnerEntity.SzervezetNev, hibastringek["aszervezetnevmax120karakterlehethibastring"], hibastringek["speccharhibastring"]) != "")
            {
                return false;
            }
            if (Ugyfeladat1(partnerEntity.Ugyfeladat1, hibastringek["ugyf1maximumhibastring"], hibastringek["speccharhibastring"]) != "")
            {
                return false;
            }
            if (Ugyfeladat2(partnerEntity.Ugyfeladat2, hibastringek["ugyf2maximumhibastring"], hibastringek["speccharhibastring"]) != "")
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Accepts only the five delivery modes listed. HA and RA also require that the postal code
        /// and settlement pair exists, and javitottTelepules then receives the corrected settlement
        /// from the lookup. Both out values start empty, so they are set on every path.
        /// </summary>
        public static bool ErvenyesCimadat(CimekEntity cimEntity, string hazszammegadasakotelezohibastring, string maximumhazszamhibastring, string maximumkozterulethibastring, string maximumcimadatmegjegyzeshibastring, string speccharhibastring, out string javitottTelepules, out string javitottKozteruletJelleg)
        {
            javitottTelepules = "";
            javitottKozteruletJelleg = "";

            switch (cimEntity.KezbesitesiMod)
            {
                case "HA":
                case "RA":
                    {
                        if (!IranyitoszamEsTelepulesLetezik(cimEntity, out javitottTelepules))
                            return false;
                    }
                    return ErvenyesKozelebbiCimadat(cimEntity, hazszammegadasakotelezohibastring, maximumhazszamhibastring, maximumkozterulethibastring, maximumcimadatmegjegyzeshibastring, speccharhibastring, out javitottKozteruletJelleg);
                case "PM":
                case "PP":
                case "CS":
                    {
                        return ErvenyesKozelebbiCimadat(cimEntity, hazszammegadasakotelezohibastring, maximumhazszamhibastring, maximumkozterulethibastring, maximumcimadatmegjegyzeshibastring, speccharhibastring, out javitottKozteruletJelleg);
                    }
                // Any other delivery mode, including null, is rejected without further checks.
                default:
                    return false;
            }
        }


        /// <summary>
        /// Checks the part of the address below settlement level. For PM, PP and CS, the Megnevezes
        /// location must exist as the given address type for the postal code and settlement. For HA
        /// and RA, the house number, the street name and the optional street type are checked
        /// instead. The remark field is checked for every accepted mode.
        /// </summary>
        public static bool ErvenyesKozelebbiCimadat(CimekEntity cimEntity, string hazszammegadasakotelezohibastring, string maximumhazszamhibastring, string maximumkozterulethibastring, string maximumcimadatmegjegyzeshibastring, string speccharhibastring, out string javitottKozteruletJelleg)
        {
            javitottKozteruletJelleg = "";
            switch (cimEntity.KezbesitesiMod)
            {
                case "HA":
                case "RA":
                    break;
                case "PM":
                    if (!IranyitoszamHozTartozoCimTipusLetezik(cimEntity.Irsz, cimEntity.Telepules, cimEntity.Megnevezes, 3)) // 3 = posta maradó cím
                        return false;
                    break;
                case "PP":
                    if (!IranyitoszamHozTartozoCimTipusLetezik(cimEntity.Irsz, cimEntity.Telepules, cimEntity.Megnevezes, 4)) // 4 = posta postafiók cím
                        return false;
                    break;
                case "CS":
                    if (!IranyitoszamHozTartozoCimTipusLetezik(cimEntity.Irsz, cimEntity.Telepules, cimEntity.Megnevezes, 5)) // 5 = csomagautomata cím
                        return false;
                    break;
                default:
                    return false;
            }
            if (cimEntity.KezbesitesiMod == "HA" || cimEntity.KezbesitesiMod == "RA")
            {
                // The house number is mandatory here. The explicit "" test rejects it before
                // Hazszam runs, and Hazszam also rejects null or whitespace-only values, values
                // over 30 characters and disallowed characters.
                if (((cimEntity.Hazszam == "") || (Hazszam(cimEntity.Hazszam, cimEntity.KezbesitesiMod, maximumhazszamhibastring, hazszammegadasakotelezohibastring, speccharhibastring) != "")))
                {
                    return false;
                }
                if (KozteruletNev(cimEntity.KozteruletNev, maximumkozterulethibastring, speccharhibastring) != "")
                {
                    return false;
                }
                // The street type is optional. When given, it must be known to the address data,
                // and javitottKozteruletJelleg then carries the corrected form from the lookup.
                if (!string.IsNullOrEmpty(cimEntity.Jelleg))
                {
                    if (!ErvenyesKozteruletJelleg(cimEntity.Jelleg, out javitottKozteruletJelleg))
                        return false;
                }
            }
            if (CimadatMegjegyzes(cimEntity.Megjegyzes, maximumcimadatmegjegyzeshibastring, speccharhibastring) != "")
            {
                return false;
            }
            return true;
        }


        /// <summary>
        /// Returns false only when a partner with the same name, email, phone and code exists under
        /// a different Id. No match, or a match with the partner itself, counts as unique.
        /// </summary>
        public static bool EgyediPartnerNevEmailTelefonszamPartnerKodAlapjan(long partnerId, string nev, string email, string telefonszam, string partnerKod, EllenorzesTipus ellenorzesTipus)
        {
            using (PartnerAdatokManager vManager = new PartnerAdatokManager(false))
            {
                PartnerEntity found = vManager.GetPartner_By_Nev_Email_Telefon_PartnerKod(nev, email, telefonszam, partnerKod);
                if (found != null && found.Id != partnerId)
                {
                    return false;
                }
                return true;
            }
        }


        public static bool EgyediPartnerKod(string partnerKod, long partnerId, string nev, string email, string telefonszam, EllenorzesTipus ellenorzesTipus, int importSorszam)
        {
            // Codes are upper-cased before comparison, so "abc" and "ABC" clash. The pending
            // import list is checked first, comparing exactly against the stored codes, and any
            // conflicting entry returns false before the database is queried. The database partner
            // with that code is then judged by the same rule.
            var partnerkodUpper = partnerKod?.ToUpper();

            using (PartnerAdatokManager vManager = new PartnerAdatokManager(false))
            {
                if (_importalandoPartnerek != null)
                {
                    foreach (PartnerEntity partner in _importalandoPartnerek.Where(p => p.PartnerKod == partnerkodUpper))
                    {
                        if (!EgyezoPartner(partnerkodUpper, partnerId, nev, email, telefonszam, ellenorzesTipus, importSorszam, partner))
                        {
                            return false;
                        }
                    }
                }

                PartnerEntity foundInDB = vManager.GetPartner_By_PartnerKod(partnerkodUpper);
                return EgyezoPartner(partnerkodUpper, partnerId, nev, email, telefonszam, ellenorzesTipus, importSorszam, foundInDB);
            }
        }

        /// <summary>
        /// Decides whether an existing record with the same code is acceptable, and a null record
        /// means the code is free. Otherwise the record must be the partner itself: the same
        /// non-zero Id, the same non-zero Sorszam, or an equal code, name, email and phone.
        /// Example: a row with importSorszam 5, checked against a pending entry with Sorszam 5,
        /// passes even if its other fields differ.
        /// </summary>
        private static bool EgyezoPartner(string partnerKod, long partnerId, string nev, string email, string telefonszam, EllenorzesTipus ellenorzesTipus, int importSorszam, PartnerEntity foundInDB)
        {
            if (foundInDB != null)
            {
                string telszam = telefonszam;
                string foundTelefonszam = foundInDB.Telefonszam;
                // When both phones are present, they are compared in the +36 format from
                // TelefonszamFormazas. With a table length of 7 for "30", "06 30 123 4567" and
                // "(30) 123 4567" both become "+3630-1234567" and match. A number the parser
                // rejects becomes an empty string, so two different unparseable numbers compare
                // equal. If either phone is missing, the raw values are compared.
                if (!string.IsNullOrEmpty(telszam) && !string.IsNullOrEmpty(foundTelefonszam))
                {
                    if (ellenorzesTipus != EllenorzesTipus.PartnerImportModositas
                        || ellenorzesTipus != EllenorzesTipus.PartnerImportalas)
                    {
                        foundTelefonszam = TelefonszamFormazas(foundTelefonszam).BRITEVIAFormatumErtek;
                        telszam = TelefonszamFormazas(telszam).BRITEVIAFormatumErtek;
                    }
                }
                if ((foundInDB.Id != 0 && partnerId != 0 && foundInDB.Id == partnerId) || (foundInDB.Sorszam != 0 && importSorszam != 0 && foundInDB.Sorszam == importSorszam) || (foundInDB.PartnerKod == partnerKod && foundInDB.Nev == nev && foundInDB.Email == email && foundTelefonszam == telszam))
                {
                    return true;
                }
                return false;
            }
            return true;
        }

        /// <summary>
        /// Keeps a reference to the caller's list rather than a copy, so ImportValtozasokAtvezetese
        /// removes entries from that same list.
        /// </summary>
        public static void SetImportalandoPartnerek(List<PartnerEntity> importalandoPartnerek)
        {
            _importalandoPartnerek = importalandoPartnerek;
        }

        public static void ImportValtozasokAtvezetese(ImportalandoTetelModositas atvezeto)
        {
            if (_importalandoPartnerek != null)
            {
                // Applies the changes to each pending partner and drops those reported as TOROLVE.
                // Walking from the end keeps RemoveAt from shifting entries that have not been
                // visited yet. Nothing happens when no import list is set.
                for (int i = _importalandoPartnerek.Count - 1; i >= 0; i--)
                {
                    PartnerEntity partner = _importalandoPartnerek[i];
                    ImportalandoTetelModositasValtozas status = atvezeto.ValtozasokAtvezetese(partner);
                    if (status == ImportalandoTetelModositasValtozas.TOROLVE)
                    {
                        _importalandoPartnerek.RemoveAt(i);
                    }
                }
            }
        }

        /// <summary>
        /// Ends the import context; after this, EgyediPartnerKod consults only the database.
        /// </summary>
        public static void ImportalandoPartnerekClear()
        {
            _importalandoPartnerek = null;
        }

        /// <summary>
        /// Returns the error message in case a partnerKod isn't unique. There is also may be an empty string from modification partner action if partners use the same id.
        /// </summary>
        public static string EgyediPartnerKodErrorMessage(string partnerKod, long partnerId, string nev, string email, string telefonszam, string hibastring, EllenorzesTipus ellenorzesTipus, int importSorszam)
        {
            // A null or empty code is never reported as a duplicate, and it skips the database
            // lookup entirely.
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
        /// Returns the error message in case a partnerKod too long.
        /// </summary>
        public static string PartnerKodHosszEllenorzesErrorMessage(string partnerKod, string hibastring)
        {
            if (!string.IsNullOrEmpty(partnerKod))
            {
                // A code of exactly 64 characters still passes.
                if (partnerKod.Length > 64)
                {
                    return hibastring;
                }
            }
            return "";
        }


        /// <summary>
        /// Requires a non-blank name with at least 3 characters after trimming, at most
        /// maximumhossz characters before trimming, and only allowed characters. Example: "  ab  "
        /// fails the minimum because only "ab" is counted, while the surrounding spaces still count
        /// toward the maximum.
        /// </summary>
        public static string PartnerNev(string partnerNev, string nevkotelezohibastring, string minimumhibastring, int maximumhossz, string maximumhibastring, string speccharhibastring)
        {
            if (string.IsNullOrEmpty(partnerNev))
            {
                return nevkotelezohibastring;
            }
            // A whitespace-only name gets the same required-name message as an empty one.
            if (string.IsNullOrWhiteSpace(partnerNev))
            {
                return nevkotelezohibastring;
            }
            if (partnerNev.Trim().Length < 3)
            {
                return minimumhibastring;
            }
            if (partnerNev.Length > maximumhossz)
            {
                // maximumhibastring is a format string whose {0} receives the limit, so "max {0}"
                // with a limit of 40 gives "max 40".
                return string.Format(maximumhibastring, maximumhossz);
            }
            if (HasUgyfAdatSpecChars(partnerNev))
            {
                return speccharhibastring;
            }
            return "";
        }

        /// <summary>
        /// An empty email is accepted. Otherwise it fails above 60 characters, and then fails if
        /// the caller's pattern finds no match. Unless the pattern is anchored, a match anywhere in
        /// the text is enough, and an invalid pattern makes the Regex constructor throw.
        /// </summary>
        public static string Email(string email, string emailregexp, string maxhibastring, string hibasemailhibastring)
        {
            if (!string.IsNullOrEmpty(email))
            {
                if (email.Length > 60)
                {
                    return maxhibastring;
                }
                
                if (!(new Regex(emailregexp).IsMatch(email)))
                {
                    return hibasemailhibastring;
                }
            }
            return "";
        }

        public static string CsomagAutomataTelefon(string telefonszam, string email, string kezbesitesiMod, string csgEsetenEmailTelKotelezoHiba, string csgPMEmailVagyTeloHiba, string csgPPEmailVagyTeloHiba, string csgCimzettTeloCsakMobil)
        {
            // Only PP, PM and CS delivery are checked, and every other mode returns empty.
            if (("CS" != kezbesitesiMod) && ("PP" != kezbesitesiMod) && ("PM" != kezbesitesiMod))
            {
                return string.Empty; 
            }

            // Without a phone, PP and PM still pass if an email is given, but CS always fails with
            // csgEsetenEmailTelKotelezoHiba, so CS needs a phone regardless of the email.
            if (string.IsNullOrEmpty(telefonszam))
            {
			    if ("PP" == kezbesitesiMod)
			    {
				    if (string.IsNullOrEmpty(email))
				    {
					    return csgPPEmailVagyTeloHiba; 
				    }
			    }
			    else if ("PM" == kezbesitesiMod)
			    {
				    if (string.IsNullOrEmpty(email))
				    {
					    return csgPMEmailVagyTeloHiba; 
				    }
			    }
			    else if ("CS" == kezbesitesiMod)
			    {
					return csgEsetenEmailTelKotelezoHiba; 
			    }
		    }

            // A given phone must already be in the bracketed form that TelefonszamFormazas
            // produces and start with one of the six listed prefixes. "(30) 123 4567" passes,
            // while the raw "06301234567" or "(1) 234 5678" returns csgCimzettTeloCsakMobil.
            if ( ! string.IsNullOrEmpty(telefonszam) &&
            !telefonszam.StartsWith("(20)") &&
            !telefonszam.StartsWith("(30)") &&
            !telefonszam.StartsWith("(50)") &&
            !telefonszam.StartsWith("(70)") &&
            !telefonszam.StartsWith("(21)") &&
            !telefonszam.StartsWith("(31)") )
            {
                return csgCimzettTeloCsakMobil;
            }

            return string.Empty;
        }

        /// <summary>
        /// Mirrors CsomagAutomataTelefon for the email field: PP and PM need an email or a phone,
        /// CS needs an email even when a phone is present, and other modes are not checked.
        /// Together the two methods make both contacts mandatory for CS.
        /// </summary>
        public static string CsomagAutomataEmail(string email, string telefonszam, string kezbesitesiMod, string csgEsetenEmailTelKotelezoHiba, string csgPMEmailVagyTeloHiba,string csgPPEmailVagyTeloHiba)
        {
            if((("CS" != kezbesitesiMod) && ("PP" != kezbesitesiMod) && ("PM" != kezbesitesiMod)) )
            {
                return string.Empty;
            }

            if (string.IsNullOrEmpty(email))
            {
                if ("PP" == kezbesitesiMod)
                {
                    if (string.IsNullOrEmpty(telefonszam))
                    {
                        return csgPPEmailVagyTeloHiba;
                    }
                }
                else if ("PM" == kezbesitesiMod)
                {
                    if (string.IsNullOrEmpty(telefonszam))
                    {
                        return csgPMEmailVagyTeloHiba;
                    }
                }
                else if ("CS" == kezbesitesiMod)
                {
                    return csgEsetenEmailTelKotelezoHiba;
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Holds the result of TelefonszamFormazas. The split parts and both derived formats read
        /// as empty until isValid is set, whatever the setters stored. Example: area "30" with
        /// number "1234567" gives "+3630-1234567" and "30-1234567".
        /// </summary>
        public class FormazottTelefonszam
        {
            private string msKorzetszam = "";
            private string msTelefonszam = "";
            public string EredetiErtek;
            public string FormazottErtek;
            public bool isValid;
            public string KorzetszamPart
            {
                get { if (isValid) { return msKorzetszam; } return ""; }
                set { msKorzetszam = value; }
            }
            public string TelefonszamPart
            {
                get { if (isValid) { return msTelefonszam; } return ""; }
                set { msTelefonszam = value; }
            }

            public string BRITEVIAFormatumErtek
            {
                get
                {
                    string retVal = "";
                    if (isValid)
                    {
                        retVal = "+36" + KorzetszamPart + "-" + TelefonszamPart;
                    }
                    return retVal;
                }
            }

            public string CimiratFormatumErtek
            {
                get
                {
                    string retVal = "";
                    if (isValid)
                    {
                        retVal = KorzetszamPart + "-" + TelefonszamPart;
                    }
                    return retVal;
                }
            }
        }


        /// <summary>
        /// Parses a phone number into an area code and a subscriber part. The input may contain
        /// only digits and the characters + / ( ) space -, and must have at least 8 digits;
        /// otherwise the result is invalid and FormazottErtek stays empty. A +36, 0036 or 06 prefix
        /// is stripped. Any other + or 00 prefix sets isFaszallitobol, and the number is returned
        /// invalid without further parsing.
        /// </summary>
        public static FormazottTelefonszam TelefonszamFormazas(string baseValue)
        {
            string pBase = baseValue;
            bool isFaszallitobol = false;
            FormazottTelefonszam retVal = new FormazottTelefonszam()
            {
                EredetiErtek = baseValue,
                isValid = false,
                FormazottErtek = ""
            };

            if (string.IsNullOrEmpty(pBase)) return retVal;
            if (pBase.Count(c => char.IsDigit(c) || (c == '+') || (c == '/') || (c == '(') || (c == ')') || (c == ' ') || (c == '-')) != pBase.Length) return retVal;

            // Later steps work on the digits alone, while the leading + test below still reads the
            // original text.
            pBase = new String(pBase.Where(Char.IsDigit).ToArray());
            if (pBase.Length < 8) return retVal;

            if (baseValue.StartsWith("+"))
            {
                if (pBase.StartsWith("36"))
                {
                    isFaszallitobol = false;
                    pBase = pBase.Remove(0, 2);
                }
                else
                {
                    isFaszallitobol = true;
                }
            }
            else if (pBase.StartsWith("00"))
            {
                if (pBase.StartsWith("0036"))
                {
                    isFaszallitobol = false;
                    pBase = pBase.Remove(0, 4);
                }
                else
                {
                    isFaszallitobol = true;
                    pBase = pBase.Remove(0, 2);
                }
            }

            if (isFaszallitobol == false)
            {
                if (pBase.StartsWith("06"))
                {
                    pBase = pBase.Remove(0, 2);
                }

                // The area code is "1" when the number starts with 1, and the first two digits
                // otherwise; the table then gives how many digits must follow. Example: "+36 1 234
                // 5678" leaves "12345678", and with a length of 7 stored for "1", 1 + 7 = 8
                // matches and the result is "(1) 234 5678". An unknown area code or a length
                // mismatch returns invalid.
                String korzetszam = pBase.StartsWith("1") ? "1" : pBase.Substring(0, 2);
                if (_korzetSzamok.ContainsKey(korzetszam))
                {
                    int hossz = (int)_korzetSzamok[korzetszam];
                    if (korzetszam.Length + hossz == pBase.Length)
                    {
                        // The display form splits the subscriber part after its third digit.
                        retVal.FormazottErtek = string.Format("({0}) {1} {2}", korzetszam, pBase.Substring(korzetszam.Length, 3), pBase.Substring(korzetszam.Length + 3));
                        retVal.isValid = true;
                        retVal.KorzetszamPart = korzetszam;
                        retVal.TelefonszamPart = pBase.Substring(korzetszam.Length);
                        return retVal;
                    }
                }

                return retVal;

            }
            return retVal;
        }

        /// <summary>
        /// An empty fax is allowed; otherwise it must parse as a phone number, which needs Init to
        /// have run.
        /// </summary>
        public static string Fax(string fax, string hibasfaxhibastring)
        {
            if (string.IsNullOrEmpty(fax))
            {
                return "";
            }
            if (!(TelefonszamFormazas(fax).isValid))
            {
                return hibasfaxhibastring;
            }
            return "";
        }

        /// <summary>
        /// Optional field, limited to 120 characters, followed by the character check.
        /// </summary>
        public static string SzervezetNev(string szervezetNev, string aszervezetnevmax120karakterlehethibastring, string speccharhibastring)
        {
            if (string.IsNullOrEmpty(szervezetNev))
            {
                return "";
            }
            if (szervezetNev.Length > 120)
            {
                return aszervezetnevmax120karakterlehethibastring;
            }
            if (HasUgyfAdatSpecChars(szervezetNev))
            {
                return speccharhibastring;
            }
            return "";
        }

        /// <summary>
        /// An empty phone is allowed; otherwise it must parse through TelefonszamFormazas.
        /// </summary>
        public static string Telefonszam(string telefonszam, string hibastelszamhibastring)
        {
            if (string.IsNullOrEmpty(telefonszam))
            {
                return "";
            }
            if (!(TelefonszamFormazas(telefonszam).isValid))
            {
                return hibastelszamhibastring;
            }
            return "";
        }

        /// <summary>
        /// Allows any Unicode letter or digit plus the listed punctuation, so accented letters
        /// pass. Anything else inside text, such as ';', '&lt;' or '^', flags the string. Null,
        /// empty or whitespace-only input is reported as having none.
        /// </summary>
        public static bool HasUgyfAdatSpecChars(string sIn)
        {
            bool bHasSpecChar = false;
            if (!string.IsNullOrWhiteSpace(sIn))
            {
                var allowedChars = " §'~\"!%/=()\\|[]{}@&#?,.:-_*$+€";
                string sCharIn = sIn;

                for (int i = 0; i < sCharIn.Length; i++)
                {
                    char c = sCharIn[i];
                    if (!Char.IsLetterOrDigit(c) && !allowedChars.Contains(c))
                    {
                        bHasSpecChar = true;
                        break;
                    }
                }
            }
            return bHasSpecChar;
        }



        /// <summary>
        /// Optional field of at most 40 characters, using only allowed characters.
        /// </summary>
        public static string Ugyfeladat1(string ugyfeladat1, string maximumhibastring, string speccharhibastring)
        {
            if (!string.IsNullOrEmpty(ugyfeladat1))
            {
                if (ugyfeladat1.Length > 40)
                {
                    return maximumhibastring;
                }
                if (HasUgyfAdatSpecChars(ugyfeladat1))
                {
                    return speccharhibastring;
                }
            }
            return "";
        }

        /// <summary>
        /// Same limits as Ugyfeladat1. The character check sits outside the empty test, which gives
        /// the same result, because HasUgyfAdatSpecChars returns false for empty input.
        /// </summary>
        public static string Ugyfeladat2(string ugyfeladat2, string maximumhibastring, string speccharhibastring)
        {
            if (!string.IsNullOrEmpty(ugyfeladat2))
            {
                if (ugyfeladat2.Length > 40)
                {
                    return maximumhibastring;
                }
            }
            if (HasUgyfAdatSpecChars(ugyfeladat2))
            {
                return speccharhibastring;
            }
            return "";
        }

        /// <summary>
        /// Rejects only a missing postal code; no length or format is checked here.
        /// </summary>
        public static string Iranyitoszam(string iranyitoszam, string maximumhibastring)
        {
            if (string.IsNullOrEmpty((iranyitoszam)))
            {
                return maximumhibastring;
            }
            return "";
        }

        /// <summary>
        /// A blank house number (null, empty or only spaces) is rejected for HA and RA and accepted
        /// for other modes. A non-blank value over 30 characters, or one with disallowed
        /// characters, fails for every mode.
        /// </summary>
        public static string Hazszam(string hazszam, string kezbesitesiMod, string maximumhibastring, string hazszammegadaskotelezohibastring, string speccharhibastring)
        {
            if (string.IsNullOrEmpty(hazszam))
            {
                if (kezbesitesiMod == "HA" || kezbesitesiMod == "RA")
                {
                    return hazszammegadaskotelezohibastring;
                }
            }
            else
            {
                if (hazszam.Trim() == "")
                {
                    if (kezbesitesiMod == "HA" || kezbesitesiMod == "RA")
                    {
                        return hazszammegadaskotelezohibastring;
                    }
                }
                if (hazszam.Length > 30)
                {
                    return maximumhibastring;
                }
            }

            if (HasUgyfAdatSpecChars(hazszam))
            {
                return speccharhibastring;
            }

            return "";
        }

        /// <summary>
        /// Optional remark of at most 50 characters, using only allowed characters.
        /// </summary>
        public static string CimadatMegjegyzes(string cimadatMegjegyzes, string maximumhibastring, string speccharhibastring)
        {
            if (!string.IsNullOrEmpty(cimadatMegjegyzes))
            {
                if (cimadatMegjegyzes.Length > 50)
                {
                    return maximumhibastring;
                }
            }
            if (HasUgyfAdatSpecChars(cimadatMegjegyzes))
            {
                return speccharhibastring;
            }
            return "";
        }

        /// <summary>
        /// Optional street name of at most 80 characters, using only allowed characters.
        /// </summary>
        public static string KozteruletNev(string kozteruletNev, string maximumhibastring, string speccharhibastring)
        {
            if (!string.IsNullOrEmpty(kozteruletNev))
            {
                if (kozteruletNev.Length > 80)
                {
                    return maximumhibastring;
                }
            }
            if (HasUgyfAdatSpecChars(kozteruletNev))
            {
                return speccharhibastring;
            }
            return "";
        }


        /// <summary>
        /// Blank input fails without a lookup, and the manager is disposed after the single check.
        /// </summary>
        public static bool ErvenyesKozteruletJelleg(string jelleg, out string javitottKozteruletJelleg)
        {
            javitottKozteruletJelleg = "";
            if (string.IsNullOrEmpty(jelleg))
                return false;

            using (CimAdatokManager vCimAdatokManager = CimAdatokManager.GetInstance())
            {
                return vCimAdatokManager.ErvenyesKozteruletJelleg(jelleg, out javitottKozteruletJelleg);
            }
        }

        /// <summary>
        /// Delegates to the shared CimAdatokManager instance; cimTipus selects the address kind, as
        /// the calls in ErvenyesKozelebbiCimadat show.
        /// </summary>
        public static bool IranyitoszamHozTartozoCimTipusLetezik(string iranyitoszam, string telepules, string postanMaradoCim, int cimTipus)
        {
            return CimAdatokManager.GetInstance().IranyitoszamHozTartozoCimTipusLetezik(iranyitoszam, telepules, postanMaradoCim, cimTipus);
        }

        /// <summary>
        /// A null entity, or a missing postal code or settlement, fails without querying the
        /// address data.
        /// </summary>
        public static bool IranyitoszamEsTelepulesLetezik(CimekEntity cimEntity, out string javitottTelepules)
        {
            javitottTelepules = "";
            if (cimEntity == null)
                return false;

            if (string.IsNullOrEmpty(cimEntity.Irsz) || string.IsNullOrEmpty(cimEntity.Telepules))
                return false;

            return CimAdatokManager.GetInstance().IranyitoszamEsTelepulesLetezik(cimEntity.Irsz, cimEntity.Telepules, out javitottTelepules);
        }

        

    }

}
