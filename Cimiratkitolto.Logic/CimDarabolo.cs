/*
 * Splits a free-text street address into a public-space name, a public-space type and a house
 * number. AddressParser is one shared instance holding the known types, which addKozteruletJellege
 * stores in two index-aligned lists (accent-free lowercase and original form), along with a fixed
 * map of misspelled types. doParse tries strategies in a fixed order: a leading dot or a pf/hrsz
 * prefix, which keeps the whole text as the house number; known types as whole words; known types
 * by position; map entries as whole words; a street lookup by postal code; and finally a split at
 * the first digit. parse then strips stray commas and spaces, and CimDarabolas copies the parts
 * into ref arguments.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Cimiratkitolto.DataRepository;
using System.Text.RegularExpressions;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// Cim karakter szintű darabolása 
    /// </summary>
    public class CimDarabolo
    {
        /// <summary>
        /// When parsing succeeds, all three ref arguments are overwritten. When it yields null,
        /// only the name receives the raw input and the type and house number keep the caller's
        /// values. hibas is whatever the parser reported.
        /// </summary>
        public void CimDarabolas(String kozelebbicim, ref String kozteruletnev, ref String kozteruletjelleg,
            ref String kozterulethazszam, AddressParser addressParser, out bool hibas, String irsz = null)
        {
            ParsedCimDTO cim = addressParser.parse(kozelebbicim, out hibas, irsz);
            if (cim != null)
            {              
                kozteruletnev = cim.getKozteruletNev();
                kozteruletjelleg = cim.getKozteruletJelleg();
                kozterulethazszam = cim.getHazSzam();
                return;
            }
            kozteruletnev = kozelebbicim;
        }
    }

    /// <summary>
    /// Mutable holder of the three parts; parse edits the name and house number in place after
    /// doParse has built it.
    /// </summary>
    public class ParsedCimDTO
    {
        private string hazSzam;
        private string kozteruletJelleg;
        private string kozteruletNev;

        public ParsedCimDTO(string kozteruletNev, string kozteruletJelleg, string hazSzam)
        {
            this.kozteruletNev = kozteruletNev;
            this.kozteruletJelleg = kozteruletJelleg;
            this.hazSzam = hazSzam;
        }

        public void setKozteruletNev(string kozteruletNev)
        {
            this.kozteruletNev = kozteruletNev;
        }

        public void setKozteruletJelleg(string kozteruletJelleg)
        {
            this.kozteruletJelleg = kozteruletJelleg;
        }

        public void setHazSzam(string hazSzam)
        {
            this.hazSzam = hazSzam;
        }

        public string getKozteruletNev()
        {
            return kozteruletNev;
        }

        public string getKozteruletJelleg()
        {
            return kozteruletJelleg;
        }

        public string getHazSzam()
        {
            return hazSzam;
        }
    }

    public class AddressParser
    {
        /// <summary>
        /// Created once and shared by every caller; the type lists start empty, so
        /// addKozteruletJellege must be called before parse can recognise any type.
        /// </summary>
        private static readonly AddressParser instance = new AddressParser();
        /// <summary>
        /// Entry i of the accent-free list is the lowercase, accent-stripped form of entry i here,
        /// and getEkezetesKozTerJeleg relies on that alignment to map back to the accented form.
        /// </summary>
        private readonly List<string> ekezetesKozteruletJellegeList = new List<string>();

        private readonly List<string> ektelenKozteruletJellegeList = new List<string>();
        /// <summary>
        /// Keys are lowercase, accent-free spellings matched against the accent-free address;
        /// values are the forms written into the result.
        /// </summary>
        private readonly Dictionary<string, string> gyakoriElgepelesiHibakMap = new Dictionary<string, string>();
        /// <summary>
        /// Matches text that begins with pf or hrsz, then an optional space, dot, space, colon and
        /// space, then digits. Group 1 captures everything before the digits, so "hrsz.: 123/4"
        /// gives "hrsz.: ".
        /// </summary>
        private readonly Regex rgx =
            new Regex(@"^((pf|hrsz) ?\.? ?:? ?)\d+.*$", RegexOptions.Compiled | RegexOptions.IgnoreCase);
        private AddressParser()
        {
            gyakoriElgepelesiHibakMap.Add("tep", "tér");
            gyakoriElgepelesiHibakMap.Add("ger", "tér");
            gyakoriElgepelesiHibakMap.Add("sop", "sor"); //Elgépelés : "Takács sop 300"
            gyakoriElgepelesiHibakMap.Add("kpt", "krt");
            gyakoriElgepelesiHibakMap.Add("koptep", "körtér");
            gyakoriElgepelesiHibakMap.Add("koput", "körút");
            gyakoriElgepelesiHibakMap.Add("ug", "út");
            gyakoriElgepelesiHibakMap.Add("dulu", "dűlő");
            gyakoriElgepelesiHibakMap.Add("ugca", "utca");
            gyakoriElgepelesiHibakMap.Add("ut", "út");
            gyakoriElgepelesiHibakMap.Add("u", "u.");
            gyakoriElgepelesiHibakMap.Add("krt", "krt.");
            gyakoriElgepelesiHibakMap.Add("t", "t.");
            gyakoriElgepelesiHibakMap.Add("ltp", "ltp.");
            gyakoriElgepelesiHibakMap.Add("sgt", "sgt.");
            gyakoriElgepelesiHibakMap.Add("stny", "stny.");
        }

        public static AddressParser getInstance()
        {
            return instance;
        }

        /// <summary>
        /// Exact, case-sensitive key lookup that yields null for an unknown key.
        /// </summary>
        public String findInGyakoriElgepelesiHibak(String jelleg)
        {
            if (gyakoriElgepelesiHibakMap.ContainsKey(jelleg))
            {
                return gyakoriElgepelesiHibakMap[jelleg];
            }

            return null;
        }

        /// <summary>
        /// FormD splits each accented letter into a base letter and combining marks, and the marks
        /// are dropped, so "dűlő" becomes "dulo".
        /// </summary>
        private String removeAccents(String inputString)
        {
            String normalized = inputString.Normalize(NormalizationForm.FormD);
            var stringBuilder = new StringBuilder();
            for (var i = 0; i < normalized.Length; i++)
            {
                var c = normalized[i];
                if (System.Globalization.CharUnicodeInfo.GetUnicodeCategory(c) !=
                    System.Globalization.UnicodeCategory.NonSpacingMark)
                    stringBuilder.Append(c);
            }

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Input is trimmed and blank input is ignored. A duplicate is appended to both lists,
        /// which keeps them aligned.
        /// </summary>
        public void addKozteruletJellege(String kozterJelleg)
        {
            kozterJelleg = kozterJelleg.Trim();
            if (string.IsNullOrEmpty(kozterJelleg))
                return;
            String regex_none_accent = removeAccents(kozterJelleg.ToLower());
            ektelenKozteruletJellegeList.Add(regex_none_accent);
            ekezetesKozteruletJellegeList.Add(kozterJelleg);
        }

        /// <summary>
        /// The pattern is anchored, so only a prefix at the very start counts; the hit is reported
        /// at position 0.
        /// </summary>
        private FoundPositionMap find_PF_HRSZ_ByRegExp(String ektelenCimAdat)
        {
            MatchCollection matches = rgx.Matches(ektelenCimAdat);
            if (matches.Count > 0)
            {
                return new FoundPositionMap(matches[0].Groups[1].Value, 0);
            }

            return null;
        }

        private String getEkezetesKozTerJeleg(String ektelenKozTerJelleg)
        {
            var index = ektelenKozteruletJellegeList.IndexOf(ektelenKozTerJelleg);
            return ekezetesKozteruletJellegeList[index];
        }

        /// <summary>
        /// Finds a candidate type that stands as a whole space-separated word and returns its
        /// accented form with the word's character offset. Candidates recorded at position 0 are
        /// skipped. When isElgepelt is false, the word at the same index in the original text must
        /// also equal the accented type, so an accent-free "ut" matches only where the original
        /// says "út". Example: in "kossuth lajos utca 5", "utca" is word 2 and its offset is
        /// 7+1+5+1=14.
        /// </summary>
        private FoundPositionMap findKozTer_BySPACEDelimiter(String ekezetlenCimAdat, String eredetiCimadat,
            Dictionary<string, int> sortedMapByKeys, bool isElgepelt)
        {
            var splittedEkezetelenList = new List<string>(ekezetlenCimAdat.Split(' '));
            foreach (KeyValuePair<string, int> kay_value in sortedMapByKeys)
            {
                var key_or_regex = kay_value.Key;
                var ekezetlenKozTerJelleg = kay_value.Value;

                if (".".Equals(key_or_regex) && ekezetlenCimAdat.StartsWith("."))
                {
                    return new FoundPositionMap(".", 0);
                }

                if (ekezetlenKozTerJelleg != 0)
                {
                    var ekezetesKozTerJelleg = isElgepelt ? key_or_regex : getEkezetesKozTerJeleg(key_or_regex);
                    for (var i = 0; i < splittedEkezetelenList.Count; i++)
                    {
                        if (splittedEkezetelenList[i].Equals(key_or_regex, StringComparison.OrdinalIgnoreCase))
                        {
                            if (!isElgepelt)
                            {
                                // Word indexes line up between the two texts because removing
                                // accents and lowercasing leave the spaces in place.
                                var splittedEredetiList = new List<string>(eredetiCimadat.Split(' '));
                                var eredetiJelleg = splittedEredetiList[i];
                                if (!ekezetesKozTerJelleg.Equals(eredetiJelleg, StringComparison.OrdinalIgnoreCase))
                                    continue;
                            }

                            var position = 0;
                            for (var j = 0; j < i; j++)
                            {
                                position += splittedEkezetelenList[j].Length;
                                position++;
                            }

                            return new FoundPositionMap(ekezetesKozTerJelleg, position);
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Replaces only the first occurrence and returns the input unchanged when none is found.
        /// </summary>
        private string ReplaceFirst(string str, string what, string replace)
        {
            var pos = str.IndexOf(what);
            if (pos < 0) return str;
            return str.Substring(0, pos) + replace + str.Substring(pos + what.Length);
        }

        /// <summary>
        /// Fallback by position: each candidate's recorded last position is tested in the given
        /// text, and a match needs a space or dot just before it and a space, dot, comma or digit
        /// just after it. Example: "petofi ter5" with "ter" at 7 has a space before and "5" after,
        /// giving name "petofi", the accented type and house number "5".
        /// </summary>
        private ParsedCimDTO findKozTer_ByBruteForce(String ekezetlenCimAdat, Dictionary<string, int> sortedMapByKeys
        )
        {
            foreach (KeyValuePair<string, int> kay_value in sortedMapByKeys)
            {
                var ekezetlenKozTerJelleg = kay_value.Key;
                var position = kay_value.Value;
                if (position != 0)
                {
                    var preChar = ekezetlenCimAdat[position - 1];
                    var posNext = position + ekezetlenKozTerJelleg.Length;

                    // A type that ends the text has no following character and is skipped.
                    if (posNext > ekezetlenCimAdat.Length - 1) continue;
                    var nextChar = ekezetlenCimAdat[posNext];
                    if (' ' == preChar || '.' == preChar)
                        if (' ' == nextChar || '.' == nextChar || ',' == nextChar || (nextChar >= '0' && nextChar <= '9'))
                        {
                            // The name stops before the separator character preceding the type,
                            // and one leading dot is removed from the house number.
                            var kozteruletNev = ekezetlenCimAdat.Substring(0, position - 1);
                            var strAfter = ekezetlenCimAdat.Substring(posNext);
                            if (strAfter.StartsWith("."))
                            {
                                strAfter = ReplaceFirst(strAfter, ".", "");
                            }

                            return new ParsedCimDTO(kozteruletNev, getEkezetesKozTerJeleg(ekezetlenKozTerJelleg),
                                strAfter);
                        }
                }
            }

            return null;
        }

        /// <summary>
        /// Last-resort split that needs no type. The listed day-and-month names are rejected whole,
        /// so their number is not taken for a house number; the comparison is on the lowercased
        /// text, so the match must be exact, optional trailing dot included.
        /// </summary>
        private ParsedCimDTO parseCimAdat_WithOut_KozteruletJelleg(string ekezetesCimAdat)
        {
            if (!String.IsNullOrEmpty(ekezetesCimAdat))
            {
                String _ekezetesCimAdat = ekezetesCimAdat.ToLower();

                switch(_ekezetesCimAdat)
                {
                    case "február 1":
                    case "február 1.":
                    case "március 15":
                    case "március 15.":
                    case "április 4":
                    case "április 4.":
                    case "április 6":
                    case "április 6.":
                    case "május 1":
                    case "május 1.":
                    case "július 1":
                    case "július 1.":
                    case "augusztus 20":
                    case "augusztus 20.":
                    case "szeptember 6":
                    case "szeptember 6.":
                    case "október 23":
                    case "október 23.":
                    case "november 7":
                    case "november 7.":
                    case "december 8":
                    case "december 8.":
                        return null;
                    default:                        
                    break;
                }
            }

            // Characters go into the name until the first digit that follows some collected text,
            // and the house number is everything from that digit on, so "Fő 12/a" gives "Fő" and
            // "12/a". Digits at the very start are dropped, and text with no later digit yields
            // null.
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < ekezetesCimAdat.Length; i++)
            {
                var c = ekezetesCimAdat[i];
                if (c >= '0' && c <= '9')
                {
                    if (sb.Length > 0)
                    {
                        String hazsz = ekezetesCimAdat.Substring(i);
                        return new ParsedCimDTO(sb.ToString().Trim(), "", hazsz);
                    }
                }
                else
                    sb.Append(c);
            }
            
            return null;
        }

        /// <summary>
        /// Cuts the text at the given offset into the name before it, the type text and the house
        /// number after it, each trimmed. For "Kossuth Lajos utca 5" at 14 this gives "Kossuth
        /// Lajos", "utca" and "5". A bare "." type becomes empty.
        /// </summary>
        private ParsedCimDTO splitByKozterLastPos(string cimAdat, string megtalaltKozteruletJelleg, int lastPost)
        {
            string kozteruletNev = cimAdat.Substring(0, lastPost).Trim();
            string gyakoriHiba = cimAdat.Substring(lastPost, megtalaltKozteruletJelleg.Length).Trim();
            string hazSzam = cimAdat.Substring(lastPost + megtalaltKozteruletJelleg.Length).Trim();
            if (".".Equals(gyakoriHiba))
            {
                gyakoriHiba = "";
            }

            return new ParsedCimDTO(kozteruletNev, gyakoriHiba, hazSzam);
        }

        /// <summary>
        /// Returns null for empty input. hibas becomes true only when the postal-code lookup finds
        /// several entries with the chosen name, or when the digit split finds no type.
        /// </summary>
        private ParsedCimDTO doParse(String cimAdat, out bool hibas, String irsz = null)
        {
            hibas = false;
            if (String.IsNullOrEmpty(cimAdat))
            {
                return null;
            }

            cimAdat = cimAdat.Trim();

            var ekezetlenCimAdat = removeAccents(cimAdat.ToLower());
            if (!String.IsNullOrEmpty(ekezetlenCimAdat) && '.' == ekezetlenCimAdat[0])
            {
                return new ParsedCimDTO("", "", cimAdat);
            }

            if (find_PF_HRSZ_ByRegExp(ekezetlenCimAdat) != null)
            {
                return new ParsedCimDTO("", "", cimAdat);
            }

            // Records the last occurrence of each known type in the accent-free text. It skips an
            // occurrence that begins with a dot, a type already recorded and "hrsz".
            Dictionary<String, int> map = new Dictionary<String, int>();
            foreach (String ektelenKozterJelleg in ektelenKozteruletJellegeList)
            {
                int pos = ekezetlenCimAdat.LastIndexOf(ektelenKozterJelleg);
                if (pos >= 0 && '.' != ekezetlenCimAdat[pos] && !map.ContainsKey(ektelenKozterJelleg) &&
                    (ektelenKozterJelleg.ToUpper() != "HRSZ"))
                {
                    map.Add(ektelenKozterJelleg, pos);
                }
            }
            
            var sortedMapByKeys = map;
            if (sortedMapByKeys.Count() > 0)
            {
                var mapAfterSpaceBased =
                    findKozTer_BySPACEDelimiter(ekezetlenCimAdat, cimAdat, sortedMapByKeys, false);
                if (mapAfterSpaceBased != null)
                {
                    return splitByKozterLastPos(cimAdat, mapAfterSpaceBased.getKey(),
                        mapAfterSpaceBased.getValue());
                }

                var mapAfterBruteForce = findKozTer_ByBruteForce(cimAdat, sortedMapByKeys);
                if (mapAfterBruteForce != null)
                {
                    return mapAfterBruteForce;
                }
            }

            //Hibás bejövő adattal foglalkozunk, ami lehet : tru, tpq, tte, tru..    t.tér, t.t....
            //Utca helyett(tevén) érkező dolgokkal  
            map.Clear();
            // Records each misspelling that occurs anywhere but at the last character. Only
            // whole-word hits are used, and the type is replaced by the map's value, so "Petőfi ug
            // 3" gives "Petőfi", "út" and "3".
            foreach (KeyValuePair<string, string> keyValue in gyakoriElgepelesiHibakMap)
            {
                var gyakoriHiba = keyValue.Key;
                var position = ekezetlenCimAdat.LastIndexOf(gyakoriHiba);
                if (position >= 0 && position != ekezetlenCimAdat.Length - 1 && !map.ContainsKey(gyakoriHiba))
                {
                    map.Add(gyakoriHiba, position);
                }
            }

            sortedMapByKeys = map;
            if (sortedMapByKeys.Count > 0)
            {
                var mapAfterSpaceGyakoriHibaBased =
                    findKozTer_BySPACEDelimiter(ekezetlenCimAdat, cimAdat, sortedMapByKeys, true);
                if (mapAfterSpaceGyakoriHibaBased != null)
                {
                    var dto = splitByKozterLastPos(cimAdat, mapAfterSpaceGyakoriHibaBased.getKey(),
                        mapAfterSpaceGyakoriHibaBased.getValue());
                    dto.setKozteruletJelleg(gyakoriElgepelesiHibakMap[mapAfterSpaceGyakoriHibaBased.getKey()]);
                    return dto;
                }
            }

            // Reads the streets registered for the postal code and keeps those whose name, trimmed
            // of dots, spaces and commas and compared in lowercase, starts the address; the
            // longest name wins. Its type is used only if exactly one entry has that name;
            // otherwise the type is empty and hibas is set. The house number is what follows the
            // name length, trimmed of the same characters.
            if (!String.IsNullOrWhiteSpace(irsz))
            {
                using (UnitOfWorkGlobalDb unitOfWork = new UnitOfWorkGlobalDb())
                {

                    IrszamEntity irszamEntity = unitOfWork.Cimadatok.GetIrszamEntityByIrsz(irsz);
                    if (irszamEntity != null)
                    {
                        if (irszamEntity.Kozteruletek != null)
                        {
                            char[] charsToTrim = { '.', ' ', ',' };

                            var kozteruletek = irszamEntity.Kozteruletek.
                                Where(k => cimAdat.ToLower().StartsWith(k.KozteruletNev.ToLower().Trim(charsToTrim))).
                                OrderByDescending(k => k.KozteruletNev.Length).ToList();

                            if (kozteruletek.Count > 0)
                            {
                                var kozterulet = kozteruletek.First();
                                int unique = kozteruletek.Where(k => k.KozteruletNev == kozterulet.KozteruletNev).Select(k => k.Jelleg).ToList().Count;
                                if (unique == 1)
                                {
                                    return new ParsedCimDTO(kozterulet.KozteruletNev, kozterulet.Jelleg, cimAdat.Substring(kozterulet.KozteruletNev.Trim(charsToTrim).Length).Trim(charsToTrim));
                                }
                                else
                                {
                                    hibas = true;
                                    return new ParsedCimDTO(kozterulet.KozteruletNev, string.Empty, cimAdat.Substring(kozterulet.KozteruletNev.Trim(charsToTrim).Length).Trim(charsToTrim));
                                }
                            }
                        }
                    }
                }
            }


            ParsedCimDTO p = parseCimAdat_WithOut_KozteruletJelleg(cimAdat);
            if (p != null)
            {
                //Hiánays kozéterület jelleg előfordulhat
                if (String.IsNullOrEmpty(p.getKozteruletJelleg()))
                {
                    hibas = true;
                }
                return p;
            }

            return null;
        }

        /// <summary>
        /// Public entry point: a null result is passed through unchanged. Otherwise one leading and
        /// one trailing comma are removed from the name, and a house number starting with a space
        /// or comma is cleaned, so ", 5" from "Fő utca, 5" becomes "5".
        /// </summary>
        public ParsedCimDTO parse(String cimAdat, out bool hibas, String irsz = null)
        {
            ParsedCimDTO cDto = doParse(cimAdat, out hibas, irsz);
            if (cDto != null)
            {
                if (cDto.getKozteruletNev().StartsWith(","))
                {
                    String tmp = cDto.getKozteruletNev();
                    tmp = tmp.Substring(1).Trim();
                    cDto.setKozteruletNev(tmp);
                }

                if (cDto.getKozteruletNev().EndsWith(","))
                {
                    String tmp = cDto.getKozteruletNev();
                    tmp = tmp.Substring(0, tmp.Length - 1).Trim();
                    cDto.setKozteruletNev(tmp);
                }

                if (cDto.getHazSzam().StartsWith(" "))
                {
                    cDto.setHazSzam(cDto.getHazSzam().Trim());
                    ;
                }

                if (cDto.getHazSzam().StartsWith(","))
                {
                    String tmp = cDto.getHazSzam();
                    tmp = tmp.Substring(1).Trim();
                    cDto.setHazSzam(tmp);
                }
            }

            return cDto;
        }
    }

    /// <summary>
    /// Pairs a found text with its character offset in the address, where 0 marks a match at the
    /// very start.
    /// </summary>
    class FoundPositionMap
    {
        private String key;
        private int value;

        public FoundPositionMap(string key, int value)
        {
            this.key = key;
            this.value = value;
        }

        public void setKey(string key)
        {
            this.key = key;
        }

        public string getKey()
        {
            return key;
        }

        public void setValue(int value)
        {
            this.value = value;
        }

        public int getValue()
        {
            return value;
        }
    }
}
