/*
 * Builds the read-only price tables shown for one agreement (Megallapodas) and the current user,
 * and exposes them as lists of AlapszTablazatSor rows in public properties filled once by the
 * constructor. Two service families are handled: one keyed by "A_175_UZL", with separate tables
 * per code HA, PM, PP, CS and, for extra agreements, RA; and one keyed by "A_176_NET". The
 * base-fee builders read the agreement's AlapszolgDijak directly. The extra-service builders list
 * services from the repository, decide per service whether it is shown, and turn its fee records
 * into text through GetDijText. CheckErvenyesDij decides per list position whether a fee counts,
 * and each table builder catches its own exceptions and returns an empty list instead of
 * propagating.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace Cimiratkitolto.Gui.ViewModel
{
    /// <summary>
    /// All data is computed once in the constructor; no member of this class recomputes the tables
    /// later.
    /// </summary>
    class DijtablazatWindowViewModel : ViewModelBase
    {
        /// <summary>
        /// Each extras-table builder sets these to a new UnitOfWorkGlobalDb and its Alapadatok
        /// repository, so after construction they hold the pair created by the last builder, the
        /// NET one. They are used only to list the extra-service catalogue.
        /// </summary>
        private IAlapAdatRepository _repo;
        private UnitOfWorkGlobalDb _uow;

        /// <summary>
        /// The builders do not read each other's results, so the order of the assignments below
        /// does not matter. When the agreement is not extra, the RA tables are set to empty lists,
        /// so none of the table properties is null after construction.
        /// </summary>
        public DijtablazatWindowViewModel(Megallapodas m) 
            : base(false)
        {
            // The two flags tell whether the agreement holds a usable base-fee record for each
            // family; the tables below are built whether or not the flags are set.
            this.VanNETDij = this.VanMegallapodasbanDij(m, "A_176_NET");
            this.VanUCSDij = this.VanMegallapodasbanDij(m, "A_175_UZL");
            MAzonosito = m.Azonosito;
            // The user-related values come from the application-wide current user rather than from
            // the agreement, so App.Current.AktualisFelhasznalo must be non-null here or the
            // constructor throws.
            UAzonosito = App.Current.AktualisFelhasznalo.Azonosito;
            // Gives either the DIJT_MINDEN_POSTAHELY text, when IsBarholFelveheto is set, or the
            // joined list of m.Felvevohelyek.
            MFelvevohelyek = GetFelvevohelyek(m.IsBarholFelveheto, m.Felvevohelyek);
            UgyfelNev = App.Current.AktualisFelhasznalo.FelhasznaloNev;
            IsKulfoldiAdoalany = App.Current.AktualisFelhasznalo.KulfoldiAdoAlany;
            
            // Each base table takes one code that is matched against sKezbHely. CS gets a base
            // table and an extras table like HA, PM and PP, but GetUcsKulonszolgDijTabla adds no
            // fixed zero-fee rows for it.
            UCS_HA_ALAP = GetUcsCsomagAlapDij(m, "HA");
            UCS_PM_ALAP = GetUcsCsomagAlapDij(m, "PM");
            UCS_PP_ALAP = GetUcsCsomagAlapDij(m, "PP");
            UCS_CS_ALAP = GetUcsCsomagAlapDij(m, "CS");

            UCS_HA_KSZ = GetUcsKulonszolgDijTabla(m, "HA");
            UCS_PM_KSZ = GetUcsKulonszolgDijTabla(m, "PM");
            UCS_PP_KSZ = GetUcsKulonszolgDijTabla(m, "PP");
            UCS_CS_KSZ = GetUcsKulonszolgDijTabla(m, "CS");

            // GetUcsRaklapAlapDij lays the RA base fees out by quantity instead of by weight.
            if (m.IsExtra)
            {
                UCS_RA_ALAP = GetUcsRaklapAlapDij(m);
                UCS_RA_KSZ = GetUcsKulonszolgDijTabla(m, "RA");
            }
            else
            {
                UCS_RA_ALAP = new List<AlapszTablazatSor>();
                UCS_RA_KSZ = new List<AlapszTablazatSor>();
            }

            // The NET tables take no mode code: the base table puts the modes side by side as
            // columns, and the extras table shows whatever the condition fields match.
            NET_ALAP = GetNetCsomagAlapDij(m);
            NET_KSZ = GetNetKulonszolgDijTabla(m);
        }

        /// <summary>
        /// Returns true on the first base-fee record for service code kod whose sMegallFuggo is
        /// null, empty, or contains '1' or '0' anywhere. Contains tests substrings, so "2,1" counts
        /// as usable while "2,3" does not. A null AlapszolgDijak, or no matching record, gives
        /// false. Unlike CheckErvenyesDij, no single list position is checked.
        /// </summary>
        private bool VanMegallapodasbanDij(Megallapodas m, string kod)
        {

            if (m.AlapszolgDijak != null)
            {
                foreach (ClsStr1.sclsAlapszolgDij item in m.AlapszolgDijak)
                {
                    if (item.sSzolg == kod)
                    {
                        if (
                            string.IsNullOrEmpty(item.sMegallFuggo) || item.sMegallFuggo.Contains("1") || item.sMegallFuggo.Contains("0") //csak az 1-es és 0-ás meghatározva és érvényes azonosító
                            )
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }
        /// <summary>
        /// Builds the NET extras table: rows for each shown extra service, then three fixed
        /// zero-fee rows, all sorted by label. Any exception, such as a null KulonszolgDijak or
        /// SzolgFelt collection reaching Where, or a null group code reaching StartsWith, is caught
        /// and yields an empty list.
        /// </summary>
        private List<AlapszTablazatSor> GetNetKulonszolgDijTabla(Megallapodas m)
        {
            List<AlapszTablazatSor> NetDijak = new List<AlapszTablazatSor>();
            try
            {
                // Each call opens a new unit of work; its repository supplies the catalogue of
                // extra services, which does not depend on the agreement.
                _uow = new UnitOfWorkGlobalDb();
                this._repo = _uow.Alapadatok;
                List<ClsStr1.sclsKulonszolgDij> dijak = new List<ClsStr1.sclsKulonszolgDij>();

                // The prefix test is reversed: a service matches when its group code is a prefix
                // of "A_176_NET", so the full code, any shorter prefix of it, and an empty group
                // code all select the service. The name sort fixes the order in which rows are
                // generated, although the final list is sorted again by label.
                foreach (ClsStr1.sclsKulonSzolg kSzolg in this._repo.ListsclsKulonSzolg().Where(ks => "A_176_NET".StartsWith(ks.sSzolgCsopKod)).OrderBy(ks => ks.sNev, new NaturalSortComparer<string>(inAscendingOrder: true)))
                {
                
                    // These are the fee records for this service, again matched by group-code
                    // prefix; GetDijText picks among them.
                    dijak = m.KulonszolgDijak.Where(
                            d => d.sSzolg == kSzolg.sKSzolgId &&
                                 "A_176_NET".StartsWith(d.sSzolgCsopKod)).ToList();

                    string nev = kSzolg.sNev;

                    ClsStr1.sclsSzolgFelt szolgFelt = null;
                    // K_ORZ gets no condition record, so megjelenit stays false for it and it
                    // yields no rows in this loop.
                    if (kSzolg.sKSzolgId != "K_ORZ")
                    {
                        szolgFelt = m.SzolgFelt.Where(f =>
                                     f.sSzolg == kSzolg.sKSzolgId && "A_176_NET".StartsWith(f.sSzolgCsopKod)
                                         ).FirstOrDefault();
                    }

                    // A service is shown when its first condition record marks it in any of sFKod1
                    // to sFKod4, in one of three ways: the value "def", the field's own token
                    // (KEZHA, KEZRA, KEZPM and KEZPP for fields 1 to 4), or EXTRA1. Each branch
                    // only sets true, so the else-if order does not change the outcome.
                    bool megjelenit = false;

                    if (szolgFelt != null)
                    {
                        if (
                            (szolgFelt.sFKod1 != null && (szolgFelt.sFKod1.Equals("def") || szolgFelt.sFKod1.Contains("KEZHA") || szolgFelt.sFKod1.Contains("EXTRA1")))
                            )
                        {
                            megjelenit = true;
                        }
                        else if (
                            (szolgFelt.sFKod2 != null && (szolgFelt.sFKod2.Equals("def") || szolgFelt.sFKod2.Contains("KEZRA") || szolgFelt.sFKod2.Contains("EXTRA1")))
                            )
                        {
                            megjelenit = true;
                        }
                        else if (
                            (szolgFelt.sFKod3 != null && (szolgFelt.sFKod3.Equals("def") || szolgFelt.sFKod3.Contains("KEZPM") || szolgFelt.sFKod3.Contains("EXTRA1")))
                            )
                        {
                            megjelenit = true;
                        }
                        else if (
                            (szolgFelt.sFKod4 != null && (szolgFelt.sFKod4.Equals("def") || szolgFelt.sFKod4.Contains("KEZPP") || szolgFelt.sFKod4.Contains("EXTRA1")))
                            )
                        {
                            megjelenit = true;
                        }
                    }

                    // Extra-only services are removed for a non-extra agreement, even when a
                    // condition matched, including a match through EXTRA1.
                    if (!m.IsExtra && kSzolg.bIsExtra)
                    {
                        megjelenit = false;
                    }

                    if (megjelenit)
                    {
                        string dijText;
                        AlapszTablazatSor sor;
                        // K_UVT is listed once per sBizTipus, UV_AT and UV_KP. GetDijText returns
                        // a tier string of ';'-separated segments: each is "from,to,fee" except
                        // the last, which is "from,fee". Each segment becomes a row. A three-part
                        // segment is labelled with DIJT_FT_IG_01 around its upper bound, and the
                        // open last one with DIJT_FT_TOL_01. Example: "1,1000,80;1001,60" gives
                        // two rows, "80 Ft" and "60 Ft".
                        if (kSzolg.sKSzolgId == "K_UVT")
                        {
                            string[] BizTipus = "UV_AT,UV_KP".Split(',');
                            foreach(string bt in BizTipus)
                            { 
                            dijText = GetDijText(dijak, "", "", m, kSzolg.sKSzolgId, bt, "A_176_NET");
                                // A result without ';', such as "-", forms a single segment, and
                                // its one part serves as both the lower bound in the label and the
                                // fee.
                                for (int i = 0; i < dijText.Split(';').Length; i++)
                                {
                                    string[] splitdijText = dijText.Split(';')[i].Split(',');
                                    string elsoOszlop = String.Format("{0} {1} {2}  ",nev,splitdijText[0], splitdijText.Length > 2 ? String.Format(Lokalizacio.Instance.GetUIString("DIJT_FT_IG_01"), splitdijText[1]) : Lokalizacio.Instance.GetUIString("DIJT_FT_TOL_01"));
                                    string masodikOszlop = dijText.Split(';')[i].Split(',').Last() + " Ft";
                                    string BizTipusSzoveg = bt.Equals("UV_AT") ? Lokalizacio.Instance.GetUIString("DIJT_ATUTALASOS_01") : (Lokalizacio.Instance.GetUIString("DIJT_KESZPENZES_01"));
                                    sor = new AlapszTablazatSor()
                                    {
                                        Sulyhatar = String.Format("{0} {1}", BizTipusSzoveg, elsoOszlop),
                                        S1napos_Darab = masodikOszlop,
                                    };
                                    NetDijak.Add(sor);
                                }
                            }
                        }
                        else if (kSzolg.sKSzolgId == "K_TEP")
                        {
                            string[] BizTipus = "DB_LF,DB_LA".Split(',');
                            foreach (string bt in BizTipus)
                            {
                                dijText = GetDijText(dijak, "", "", m, kSzolg.sKSzolgId, bt, "A_176_NET");
                                var segedstr = bt.Equals("DB_LF") ? Lokalizacio.Instance.GetUIString("DIJT_KETDARABFELETT_01") : (Lokalizacio.Instance.GetUIString("DIJT_KETDARABIG_01"));
                                sor = new AlapszTablazatSor()
                                {
                                    Sulyhatar = String.Format("{0} {1}",nev, segedstr),
                                    S1napos_Darab = dijText,
                                };
                                NetDijak.Add(sor);
                            }
                        }
                        else
                        {
                            // KezbMod and DijTipus are passed empty because the NET lookups in
                            // GetDijText do not use them, and an empty KezbMod never triggers the
                            // RA zero-fee rule.
                            dijText = GetDijText(dijak, "", "", m, kSzolg.sKSzolgId, "", "A_176_NET");
                            sor = new AlapszTablazatSor()
                            {
                                Sulyhatar = nev,
                                S1napos_Darab = dijText,
                            };
                            NetDijak.Add(sor);
                        }
                    }
                }
                // The three DIJMENTES rows are added whatever the agreement holds; the sort then
                // places them among the service rows by label.
                NetDijak.Add(new AlapszTablazatSor()
                {
                    Sulyhatar = Lokalizacio.Instance.GetUIString("DIJT_ORZESIIDO_NULLA_02"),
                    S1napos_Darab = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                });
                NetDijak.Add(new AlapszTablazatSor()
                {
                    Sulyhatar = Lokalizacio.Instance.GetUIString("DIJT_ORZESIIDO_OT_01"),
                    S1napos_Darab = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                });
                NetDijak.Add(new AlapszTablazatSor()
                {
                    Sulyhatar = Lokalizacio.Instance.GetUIString("DIJT_ORZESIIDO_TIZ_01"),
                    S1napos_Darab = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                });
                // Natural order compares digit runs as numbers, so when the text before them is
                // equal, a label containing 2 sorts before one containing 10.
                NetDijak = NetDijak.OrderBy(s => s.Sulyhatar, new NaturalSortComparer<string>(inAscendingOrder: true)).Distinct().ToList();
                return NetDijak;
            }
            catch
            {
                // The partly built list is dropped, so a failure in any single service empties the
                // whole NET extras table.
                return new List<AlapszTablazatSor>();
            }
        }
        /// <summary>
        /// Builds the extras table for one mode code, pKezbMod, of the "A_175_UZL" family, with
        /// three fee columns: S1napos_Darab from DARAB records, S1napos_Vezer from CIMVEZ records
        /// and S1napos_Kisero from CIMKIS records. Rows are filtered and produced as in the NET
        /// table. Mode-specific zero-fee rows are then added, the list is sorted, and a ZTOB
        /// multiplier row may be appended.
        /// </summary>
        private List<AlapszTablazatSor> GetUcsKulonszolgDijTabla(Megallapodas m, string pKezbMod)
        {
            List<AlapszTablazatSor> UcsDijak = new List<AlapszTablazatSor>();
            try
            {
                _uow = new UnitOfWorkGlobalDb();
                this._repo = _uow.Alapadatok;
                List<ClsStr1.sclsKulonszolgDij> dijak = new List<ClsStr1.sclsKulonszolgDij>();

                foreach (ClsStr1.sclsKulonSzolg kSzolg in this._repo.ListsclsKulonSzolg().Where(ks => "A_175_UZL".StartsWith(ks.sSzolgCsopKod)).OrderBy(ks => ks.sNev, new NaturalSortComparer<string>(inAscendingOrder: true)))
                {

                    // Records bound to another mode are dropped. A record with an empty sKezbHely
                    // applies to every mode, so the same record can feed the HA, PM, PP, CS and RA
                    // tables.
                    dijak = m.KulonszolgDijak.Where(
                            d => d.sSzolg == kSzolg.sKSzolgId &&
                                 "A_175_UZL".StartsWith(d.sSzolgCsopKod) &&
                                 (String.IsNullOrEmpty(d.sKezbHely) || d.sKezbHely == pKezbMod)).ToList();

                    string nev = kSzolg.sNev;

                    ClsStr1.sclsSzolgFelt szolgFelt = null;
                    if (kSzolg.sKSzolgId != "K_ORZ")
                    {
                        szolgFelt = m.SzolgFelt.Where(f =>
                                     f.sSzolg == kSzolg.sKSzolgId && "A_175_UZL".StartsWith(f.sSzolgCsopKod)
                                         ).FirstOrDefault();
                    }

                    bool megjelenit = false;

                    // Here sFKod1 to sFKod5 are all checked against one token, "KEZ" + pKezbMod
                    // (for example KEZPM for PM), and EXTRA1 counts only for an extra agreement.
                    if (szolgFelt != null)
                    {
                        if (
                                (szolgFelt.sFKod1 != null && (szolgFelt.sFKod1.Equals("def") || szolgFelt.sFKod1.Contains("KEZ" + pKezbMod) || (m.IsExtra && szolgFelt.sFKod1.Contains("EXTRA1"))))
                            )
                        {
                            megjelenit = true;
                        }
                        else if (
                                (szolgFelt.sFKod2 != null && (szolgFelt.sFKod2.Equals("def") || szolgFelt.sFKod2.Contains("KEZ" + pKezbMod) || (m.IsExtra && szolgFelt.sFKod2.Contains("EXTRA1"))))
                            )
                        {
                            megjelenit = true;
                        }
                        else if (
                                (szolgFelt.sFKod3 != null && (szolgFelt.sFKod3.Equals("def") || szolgFelt.sFKod3.Contains("KEZ" + pKezbMod) || (m.IsExtra && szolgFelt.sFKod3.Contains("EXTRA1"))))
                            )
                        {
                            megjelenit = true;
                        }
                        else if (
                                (szolgFelt.sFKod4 != null && (szolgFelt.sFKod4.Equals("def") || szolgFelt.sFKod4.Contains("KEZ" + pKezbMod) || (m.IsExtra && szolgFelt.sFKod4.Contains("EXTRA1"))))
                            )
                        {
                            megjelenit = true;
                        }
                        else if (
                                (szolgFelt.sFKod5 != null && (szolgFelt.sFKod5.Equals("def") || szolgFelt.sFKod5.Contains("KEZ" + pKezbMod) || (m.IsExtra && szolgFelt.sFKod5.Contains("EXTRA1"))))
                            )
                        {
                            megjelenit = true;
                        }
                        // The exclusions check whether the service id occurs inside the literal
                        // text, which is a substring test: K_RLC is hidden for HA, four ids for PM
                        // and six for PP, while CS and RA have no exclusions. They run only when a
                        // condition record exists, which is also the only case in which megjelenit
                        // can be true.
                        if (pKezbMod == "HA" && "K_RLC".Contains(kSzolg.sKSzolgId))
                        {
                            megjelenit = false;
                        }
                        if (pKezbMod == "PM" && "K_RLC,K_AAA,K_ESZ,K_ZSK".Contains(kSzolg.sKSzolgId))
                        {
                            megjelenit = false;
                        }
                        if (pKezbMod == "PP" && "K_RLC,K_AAA,K_ESZ,K_ZSK,KAAT,K_BER".Contains(kSzolg.sKSzolgId))
                        {
                            megjelenit = false;
                        }
                    }

                    if (!m.IsExtra && kSzolg.bIsExtra)
                    {
                        megjelenit = false;
                    }

                    if (megjelenit)
                    {
                        // K_IDA is laid out by hour count. The hour counts come from the DARAB
                        // record, and each count indexes the CIMVEZ and CIMKIS price lists at the
                        // same position. A position missing from those lists gives an empty
                        // price. A price of "-1" is shown as "-".
                        if (kSzolg.sKSzolgId == "K_IDA")
                        {
                            // Each array starts as one null element, so with no DARAB record the
                            // loop still builds one row, with an empty hour count and " Ft" as its
                            // fee. A later record of the same sDijTipus replaces an earlier one.
                            string[] cimkisdijak = new string[1];
                            string[] cimvezdijak = new string[1];
                            string[] oraszamok = new string[1];
                            string[] oradijak = new string[1];
                            foreach (ClsStr1.sclsKulonszolgDij segeddijak in dijak)
                            {
                                if (segeddijak.sDijTipus == "CIMKIS")
                                {
                                    cimkisdijak = segeddijak.sDijak.Split(',');
                                }
                                else if (segeddijak.sDijTipus == "CIMVEZ")
                                {
                                    cimvezdijak = segeddijak.sDijak.Split(',');
                                }
                                else if (segeddijak.sDijTipus == "DARAB")
                                {
                                    oraszamok = segeddijak.sOsszeghatarok.Split(',');
                                    oradijak = segeddijak.sDijak.Split(',');
                                }
                            }
                            // oradijak is indexed directly, so a DARAB record with fewer fees than
                            // hour counts throws, and the outer catch empties the whole table.
                            int meret = oraszamok.Count();

                            AlapszTablazatSor sor;
                            for (int i = 0; i < meret; i++)
                            {
                                sor = new AlapszTablazatSor()
                                {
                                    Sulyhatar = String.Format(Lokalizacio.Instance.GetUIString("DIJT_ORAS_01"), nev, oraszamok[i]),
                                    S1napos_Darab = String.Format("{0}", (oradijak[i] == "-1" ? "-" : oradijak[i]+" Ft")),
                                    S1napos_Vezer = String.Format("{0}", (cimvezdijak.ElementAtOrDefault(i) == "-1" ? "-" : cimvezdijak.ElementAtOrDefault(i) + " Ft")),
                                    S1napos_Kisero = String.Format("{0}", (cimkisdijak.ElementAtOrDefault(i) == "-1" ? "-" : cimkisdijak.ElementAtOrDefault(i) + " Ft"))
                                };
                                UcsDijak.Add(sor);
                            }
                        }
                        else
                        {
                            string dijText, cimvezdij, cimkisdij;
                            AlapszTablazatSor sor;
                            // The three texts must have the same number of ';' segments, because
                            // CIMVEZ and CIMKIS are indexed with the DARAB segment index; a
                            // shorter one throws and the catch empties the table.
                            if (kSzolg.sKSzolgId == "K_UVT")
                            {
                                string[] BizTipus = "UV_AT,UV_KP".Split(',');
                                foreach (string bt in BizTipus)
                                {
                                    dijText = GetDijText(dijak, pKezbMod, "DARAB", m, kSzolg.sKSzolgId, bt, "A_175_UZL");
                                    cimvezdij = GetDijText(dijak, pKezbMod, "CIMVEZ", m, kSzolg.sKSzolgId, bt, "A_175_UZL");
                                    cimkisdij = GetDijText(dijak, pKezbMod, "CIMKIS", m, kSzolg.sKSzolgId, bt, "A_175_UZL");
                                    for (int i = 0; i < dijText.Split(';').Length; i++)
                                    {
                                        string[] splitdijText = dijText.Split(';')[i].Split(',');
                                        string elsoOszlop = String.Format("{0} {1} {2}  ", nev, splitdijText[0], splitdijText.Length > 2 ? String.Format(Lokalizacio.Instance.GetUIString("DIJT_FT_IG_01"), splitdijText[1]) : Lokalizacio.Instance.GetUIString("DIJT_FT_TOL_01"));
                                        string harmadikOszlop = String.Format("{0} Ft", dijText.Split(';')[i].Split(',').Last());
                                        string masodikOszlop = String.Format("{0} Ft", cimvezdij.Split(';')[i].Split(',').Last());
                                        string negyedikoszlop = String.Format("{0} Ft", cimkisdij.Split(';')[i].Split(',').Last());
                                        string BizTipusSzoveg = bt.Equals("UV_AT") ? Lokalizacio.Instance.GetUIString("DIJT_ATUTALASOS_01") : (Lokalizacio.Instance.GetUIString("DIJT_KESZPENZES_01"));
                                        sor = new AlapszTablazatSor()
                                        {
                                            Sulyhatar = String.Format("{0} {1}",BizTipusSzoveg, elsoOszlop),
                                            S1napos_Darab = harmadikOszlop,
                                            S1napos_Vezer = masodikOszlop,
                                            S1napos_Kisero = negyedikoszlop
                                        };
                                        UcsDijak.Add(sor);
                                    }
                                }
                            }
                            else
                            {
                                // For the other services the DARAB, CIMVEZ and CIMKIS texts go
                                // into the row as returned, without splitting into segments.
                                dijText = GetDijText(dijak, pKezbMod, "DARAB", m, kSzolg.sKSzolgId, "", "A_175_UZL");
                                cimvezdij = GetDijText(dijak, pKezbMod, "CIMVEZ", m, kSzolg.sKSzolgId, "", "A_175_UZL");
                                cimkisdij = GetDijText(dijak, pKezbMod, "CIMKIS", m, kSzolg.sKSzolgId, "", "A_175_UZL");
                                sor = new AlapszTablazatSor()
                                {
                                    Sulyhatar = nev,
                                    S1napos_Darab = dijText,
                                    S1napos_Vezer = cimvezdij,
                                    S1napos_Kisero = cimkisdij
                                };
                                UcsDijak.Add(sor);
                            }
                        }
                    }
                }
                AlapszTablazatSor sor2;
                // Fixed zero-fee rows are added per mode: three for HA, two each for PM and PP,
                // one for RA, and none for CS or any other code, which matches no case.
                switch (pKezbMod)
                {
                    case "HA":
                        sor2 = new AlapszTablazatSor()
                        {
                            Sulyhatar = Lokalizacio.Instance.GetUIString("DIJT_ORZESIIDO_NULLA_01"),
                            S1napos_Darab = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Vezer = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Kisero = Lokalizacio.Instance.GetUIString("DIJMENTES")
                        };
                        UcsDijak.Add(sor2);
                        sor2 = new AlapszTablazatSor()
                        {
                            Sulyhatar = Lokalizacio.Instance.GetUIString("DIJT_ORZESIIDO_OT_01"),
                            S1napos_Darab = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Vezer = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Kisero = Lokalizacio.Instance.GetUIString("DIJMENTES")
                        };
                        UcsDijak.Add(sor2);
                        sor2 = new AlapszTablazatSor()
                        {
                            Sulyhatar = Lokalizacio.Instance.GetUIString("DIJT_ORZESIIDO_TIZ_01"),
                            S1napos_Darab = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Vezer = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Kisero = Lokalizacio.Instance.GetUIString("DIJMENTES")
                        };
                        UcsDijak.Add(sor2);
                        break;
                    case "PM":
                        sor2 = new AlapszTablazatSor()
                        {
                            Sulyhatar = Lokalizacio.Instance.GetUIString("DIJT_ORZESIIDO_OT_01"),
                            S1napos_Darab = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Vezer = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Kisero = Lokalizacio.Instance.GetUIString("DIJMENTES")
                        };
                        UcsDijak.Add(sor2);
                        sor2 = new AlapszTablazatSor()
                        {
                            Sulyhatar = Lokalizacio.Instance.GetUIString("DIJT_ORZESIIDO_TIZ_01"),
                            S1napos_Darab = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Vezer = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Kisero = Lokalizacio.Instance.GetUIString("DIJMENTES")
                        };
                        UcsDijak.Add(sor2);
                        break;
                    case "PP":
                        sor2 = new AlapszTablazatSor()
                        {
                            Sulyhatar = Lokalizacio.Instance.GetUIString("DIJT_ORZESIIDO_OT_01"),
                            S1napos_Darab = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Vezer = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Kisero = Lokalizacio.Instance.GetUIString("DIJMENTES")
                        };
                        UcsDijak.Add(sor2);
                        sor2 = new AlapszTablazatSor()
                        {
                            Sulyhatar = Lokalizacio.Instance.GetUIString("DIJT_ORZESIIDO_TIZ_01"),
                            S1napos_Darab = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Vezer = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Kisero = Lokalizacio.Instance.GetUIString("DIJMENTES")
                        };
                        UcsDijak.Add(sor2);
                        break;
                    case "RA":
                        sor2 = new AlapszTablazatSor()
                        {
                            Sulyhatar = Lokalizacio.Instance.GetUIString("DIJT_ORZESIIDO_OT_01"),
                            S1napos_Darab = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Vezer = Lokalizacio.Instance.GetUIString("DIJMENTES"),
                            S1napos_Kisero = Lokalizacio.Instance.GetUIString("DIJMENTES")
                        };
                        UcsDijak.Add(sor2);
                        break;
                }

                // The sort runs before the multiplier row is appended, so that row is the last one
                // in the table.
                UcsDijak = UcsDijak.OrderBy(s => s.Sulyhatar, new NaturalSortComparer<string>(inAscendingOrder: true)).Distinct().ToList();

                // RA tables get no ZTOB row. The row uses the first multiplier record whose
                // service and group code are both "A_175_UZL", and fills only S1napos_Darab.
                if(pKezbMod != "RA")
                { 
                    ClsStr1.sclsSzorzosDij szorzo;

                    szorzo = m.SzorzosDijak.FirstOrDefault(sd => sd.sSzolg == "A_175_UZL" && sd.sSzolgCsopKod == "A_175_UZL" && sd.sSAPKond == "ZTOB");
                    if (szorzo != null)
                    {
                        sor2 = new AlapszTablazatSor()
                        {
                            Sulyhatar = Lokalizacio.Instance.GetUIString("SZALLITMANY_KEDVEZMENY"),
                            S1napos_Darab = String.Format(Lokalizacio.Instance.GetUIString("DIJT_ALAPDIJ_SZOR_01"), szorzo.dSzorzo)
                        };
                        UcsDijak.Add(sor2);
                    }
                }
                return UcsDijak;
            }
            catch
            {
                return new List<AlapszTablazatSor>();
            }
        }

        /// <summary>
        /// Turns the fee records of one service into display text by trying sources in order: a
        /// direct fee record, then a step fee, then a multiplier, then a zero-fee record set aside
        /// earlier. For "A_176_NET" the lookups use neither DijTipus nor KezbMod. Other values also
        /// match DijTipus, and in the step lookup KezbMod too. The result is "-", DIJMENTES, "X
        /// Ft", a step or multiplier sentence, or a ';'-separated tier string.
        /// </summary>
        private string GetDijText(List<ClsStr1.sclsKulonszolgDij> dijak, string KezbMod, string DijTipus, Megallapodas m, string sSzolgId, string BizTipus, string Alapszolg)
        {
            string dijText = "";
            dynamic dij = null;
            if (String.IsNullOrEmpty(BizTipus))
            {
                switch (Alapszolg)
                {
                    case "A_176_NET":
                        dij = dijak.Where(k => Alapszolg.StartsWith(k.sSzolgCsopKod)).FirstOrDefault();
                        break;

                    case "A_175_UZL":
                        // A record with an empty sDijTipus matches any DijTipus, so one record can
                        // answer the DARAB, CIMVEZ and CIMKIS calls alike.
                        dij = dijak.Where(k => (k.sDijTipus == DijTipus || String.IsNullOrEmpty(k.sDijTipus)) && Alapszolg.StartsWith(k.sSzolgCsopKod)).FirstOrDefault();
                        break;

                    default:
                        dij = dijak.Where(k => (k.sDijTipus == DijTipus || String.IsNullOrEmpty(k.sDijTipus)) && Alapszolg.StartsWith(k.sSzolgCsopKod)).FirstOrDefault();
                        break;
                }
            }
            else
            {
                // When BizTipus is set, a record must carry exactly that sBizTipus, so records
                // without one are skipped.
                switch (Alapszolg)
                {
                    case "A_176_NET":
                        dij = dijak.Where(k => k.sBizTipus == BizTipus && Alapszolg.StartsWith(k.sSzolgCsopKod)).FirstOrDefault();
                        break;

                    case "A_175_UZL":
                        dij = dijak.Where(k => (k.sDijTipus == DijTipus || String.IsNullOrEmpty(k.sDijTipus)) && k.sBizTipus == BizTipus && Alapszolg.StartsWith(k.sSzolgCsopKod)).FirstOrDefault();
                        break;

                    default:
                        dij = dijak.Where(k => (k.sDijTipus == DijTipus || String.IsNullOrEmpty(k.sDijTipus)) && k.sBizTipus == BizTipus && Alapszolg.StartsWith(k.sSzolgCsopKod)).FirstOrDefault();
                        break;
                }
            }

           
            // A direct record with fee "0" is moved to szolgDij, so the step and multiplier
            // lookups get the first chance and the zero record is used only when they produce no
            // text. For RA, K_TER and K_TOR keep their zero record as the direct answer.
            ClsStr1.sclsKulonszolgDij szolgDij = null;
            if (dij != null && (dij as ClsStr1.sclsKulonszolgDij).sDijak.Equals("0")) //indokolt esetben a megállapodásból visszük át
            {
                if(!(KezbMod.Equals("RA") && (sSzolgId.Equals("K_TER") || sSzolgId.Equals("K_TOR")))) //RA-ból (ok esetén van 0 ft)
                {
                    szolgDij = dij;
                    dij = null;
                }
            }
            

            // This block is reached when no direct record matched or when a zero record was set
            // aside.
            if (dij == null)
            {
                //Léptetett
                ClsStr1.sclsLepcsosDij lepcsosDij;
                // The NET step lookup matches only service and group code. Other families also
                // need an identical sDijTipus and an empty or matching sKezbHely; unlike the
                // direct lookup, an empty sDijTipus does not match here.
                switch (Alapszolg)
                {
                    case "A_176_NET":
                        lepcsosDij = (ClsStr1.sclsLepcsosDij)
                            m.LepcsosDijak.Cast<ClsStr1.sclsLepcsosDij>().Where(k => k.sSzolg == sSzolgId && Alapszolg.StartsWith(k.sSzolgCsopKod)).FirstOrDefault();
                           
                        break;

                    case "A_175_UZL":


                        lepcsosDij = (ClsStr1.sclsLepcsosDij)
                            m.LepcsosDijak.Cast<ClsStr1.sclsLepcsosDij>().Where(k => k.sSzolg == sSzolgId && k.sDijTipus == DijTipus && ((String.IsNullOrEmpty(k.sKezbHely) || k.sKezbHely == KezbMod)) && Alapszolg.StartsWith(k.sSzolgCsopKod)).FirstOrDefault();
                        break;

                    default:

                        lepcsosDij = (ClsStr1.sclsLepcsosDij)
                            m.LepcsosDijak.Cast<ClsStr1.sclsLepcsosDij>().Where(k => k.sSzolg == sSzolgId && k.sDijTipus == DijTipus && ((String.IsNullOrEmpty(k.sKezbHely) || k.sKezbHely == KezbMod)) && Alapszolg.StartsWith(k.sSzolgCsopKod)).FirstOrDefault();
                        break;
                }
                


                // Without a step fee, a multiplier record for the service is tried, and it counts
                // only when position 0 of its sMegallFuggo is valid. When neither gives text, "-"
                // ends the lookup if no zero record exists, while an empty string lets the zero
                // record be formatted below.
                if (lepcsosDij == null)
                {
                    ClsStr1.sclsSzorzosDij szorzo;
                    szorzo = (ClsStr1.sclsSzorzosDij)(m.SzorzosDijak.Cast<ClsStr1.sclsSzorzosDij>().Where(sz => sz.sSzolg == sSzolgId && Alapszolg.StartsWith(sz.sSzolgCsopKod)).FirstOrDefault());
                    if (szorzo != null && CheckErvenyesDij(szorzo.sMegallFuggo, 0
                            ))
                    {
                        dijText = String.Format(Lokalizacio.Instance.GetUIString("DIJT_ALAPDIJ_SZOR_01"), szorzo.dSzorzo);
                    }
                    else
                    {
                        dijText = szolgDij == null ? "-" : string.Empty;
                    }
                }
                else
                {
                    if (
                        CheckErvenyesDij(
                            lepcsosDij.sMegallFuggo, 0
                            )
                        )
                    {
                        // A positive dKezdoertek puts the starting amount into the sentence. Zero
                        // or less uses the shorter form with only the step size and the fee per
                        // step.
                        if (lepcsosDij.dKezdoertek > 0)
                        {
                            dijText = String.Format(Lokalizacio.Instance.GetUIString("DIJT_FT_FELETT_MINDEN_FT_UTAN_FT_01"), lepcsosDij.dKezdoertek, lepcsosDij.dLepcso, lepcsosDij.dLepcsoDij);
                        }
                        else
                        {
                            dijText = String.Format(Lokalizacio.Instance.GetUIString("DIJT_MINDEN_FT_UTAN_FT_01"), lepcsosDij.dLepcso, lepcsosDij.dLepcsoDij);
                        }
                    }
                    else
                    {
                        dijText = szolgDij == null ? "-" : string.Empty;
                    }
                }

                // Execution goes past this point with dij still null only when the text is empty
                // and a zero record was set aside; that record then becomes the one formatted
                // below.
                if (!string.IsNullOrEmpty(dijText) || szolgDij == null)
                {
                    return dijText;
                }
            }

            if (szolgDij != null)
            {
                dij = szolgDij;
            }
            if (dij != null)
            {
                ClsStr1.sclsKulonszolgDij dij2 = (ClsStr1.sclsKulonszolgDij)dij;

                // With amount bounds, the record becomes a tier string in which i carries the
                // previous bound, so each segment starts one above it. Example: sOsszeghatarok
                // "1000,5000", sDijak "80,60,40" and a null sMegallFuggo give
                // "1,1000,80;1001,5000,60;5001,40". A position that fails CheckErvenyesDij shows
                // "-" instead of its fee but keeps its bounds.
                if (!string.IsNullOrEmpty(dij2.sOsszeghatarok))
                {
                    // Empty bound entries are dropped while fees keep theirs, so bounds and fees
                    // line up by position only when the bound list has no blanks. A bound that is
                    // not an integer makes int.Parse throw to the caller.
                    string[] osszehatarok = dij2.sOsszeghatarok.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                    string[] dijak2 = dij2.sDijak.Split(',');

                    int i = 0;
                    for (int j = 0; j < osszehatarok.Length; j++)
                    {
                        if (CheckErvenyesDij(
                            dij2.sMegallFuggo, j
                            )
                            )
                        {
                            dijText += String.Format("{0},{1},{2};", i + 1, osszehatarok[j], dijak2[j]);
                        }
                        else
                        {
                            dijText += String.Format("{0},{1},{2};", i + 1, osszehatarok[j],
                                "-"
                                );
                        }
                        i = int.Parse(osszehatarok[j].Trim());
                    }
                    // The open last segment takes the last fee and is tested at the last position
                    // of sMegallFuggo rather than at the bound count; a null sMegallFuggo counts
                    // as valid.
                    if (
                        dij2.sMegallFuggo == null ||
                        (dij2.sMegallFuggo != null && CheckErvenyesDij(dij2.sMegallFuggo, dij2.sMegallFuggo.Split(',').Length - 1))
                    )
                    {
                        dijText += String.Format("{0},{1}", i + 1, dijak2.Last());
                    }
                    else
                    {
                        dijText += String.Format("{0},{1}", i + 1,
                            "-"
                            );
                    }

                    return dijText;
                }
                else
                {
                    // Without bounds a single fee is shown: "0" becomes DIJMENTES before any
                    // validity test, a valid fee becomes "X Ft", and anything else becomes "-".
                    if (dij2.sDijak == "0")
                    {
                        dijText += Lokalizacio.Instance.GetUIString("DIJMENTES");
                    }
                    else if (CheckErvenyesDij(dij2.sMegallFuggo, 0))
                    {
                        dijText += String.Format("{0} Ft", dij2.sDijak);
                    }
                    else
                    {
                        dijText += "-";    
                    }
                    
                }
            }

            return dijText;
        }

        /// <summary>
        /// Builds the RA base table from the "A_175_UZL" base records with sKezbHely RA, one row
        /// per distinct sMenny quantity whose position 0 is valid. A quantity whose successor is
        /// missing is shown as a range up to one below the next listed quantity, and the largest
        /// gets DIJT_FELETT_01. Example: quantities 1, 2, 5 and 10 give labels 1, 2 - 4, 5 - 9 and
        /// 10 with the suffix.
        /// </summary>
        private List<AlapszTablazatSor> GetUcsRaklapAlapDij(Megallapodas m)
        {
            List<AlapszTablazatSor> UcsDijak = new List<AlapszTablazatSor>();
            try
            {
                List<ClsStr1.sclsAlapszolgDij> alapszolgdijak = m.AlapszolgDijak.Where(d => d.sKezbHely == "RA" && "A_175_UZL".Equals(d.sSzolg)).ToList();
                List<int> megmennyiseg = new List<int>();
                foreach (ClsStr1.sclsAlapszolgDij dij in alapszolgdijak)
                {
                    // int.Parse throws on a non-numeric sMenny, and the catch then returns an
                    // empty table.
                    int menny = int.Parse(dij.sMenny);
                    if (!megmennyiseg.Contains(menny) && CheckErvenyesDij(dij.sMegallFuggo, 0))
                    {
                        megmennyiseg.Add(menny);
                    }
                }
                string segedstring = "";
                int j = 0;
                megmennyiseg = megmennyiseg.OrderBy(i => i).ToList();
                foreach (int itemInt in megmennyiseg)
                {
                    if (!megmennyiseg.Contains(itemInt + 1) && megmennyiseg.Count > j + 1)
                    {
                        segedstring = " - " + ((megmennyiseg[j + 1] - 1).ToString());
                    }

                    // The fee comes from the first record whose sMenny text equals the number's
                    // text, so a value written with a leading zero finds no match, First throws,
                    // and the table comes back empty.
                    string a = alapszolgdijak.First(d => d.sMenny == itemInt.ToString()).sDijak;
                    AlapszTablazatSor sor = new AlapszTablazatSor();
                    if (itemInt == megmennyiseg.Last())
                    {
                        sor.Sulyhatar = String.Format(Lokalizacio.Instance.GetUIString("DIJT_DB_PER_CIMZETT_01"), itemInt.ToString() + segedstring, Lokalizacio.Instance.GetUIString("DIJT_FELETT_01"));
                    }
                    else
                    {
                        sor.Sulyhatar = String.Format(Lokalizacio.Instance.GetUIString("DIJT_DB_PER_CIMZETT_01"), itemInt.ToString() + segedstring, "");
                    }
                    sor.S1napos_Darab = String.Format("{0} Ft", a);

                    UcsDijak.Add(sor);
                    j++;
                    // segedstring is reset so that one row's range suffix does not carry over to
                    // the next.
                    segedstring = "";
                }
            }
            catch
            {
                return new List<AlapszTablazatSor>();
            }
            return UcsDijak;
        }
        /// <summary>
        /// Builds a weight table for mode pKezbMod. Bounds from the sSulyhatarok of all matching
        /// records are merged without duplicates, in first-seen order and unsorted. Each label is
        /// the bound divided by 1000 with integer division, so "2500" gives "2" followed by
        /// DIJT_KG_IG_01. The fee at position i comes from the first matching record only; no
        /// records, or no bounds, give an empty table.
        /// </summary>
        private List<AlapszTablazatSor> GetUcsCsomagAlapDij(Megallapodas m, string pKezbMod)
        {
            List<AlapszTablazatSor> UcsDijak = new List<AlapszTablazatSor>();
            try
            {
                List<ClsStr1.sclsAlapszolgDij> alapszolgdijak = m.AlapszolgDijak.Where(d => d.sKezbHely == pKezbMod && "A_175_UZL".Equals(d.sSzolg)).ToList();
                List<string> osszehatarok = new List<string>();
                foreach (ClsStr1.sclsAlapszolgDij dij in alapszolgdijak)
                {
                    if (!string.IsNullOrEmpty(dij.sSulyhatarok))
                    {
                        foreach (string s in dij.sSulyhatarok.Split(','))
                        {
                            if (!osszehatarok.Contains(s))
                            {
                                osszehatarok.Add(s);
                            }
                        }
                    }
                }
                string dijText = "";
                for (int i = 0; i < osszehatarok.Count; i++)
                {
                    dijText = Convert.ToInt32(osszehatarok[i]) / 1000 + Lokalizacio.Instance.GetUIString("DIJT_KG_IG_01");
                    // When the merged bound list is longer than the first record's fee list, the
                    // extra positions get an empty fee text.
                    var dijTextFromAlapszolgDij = GetDijTextFromAlapszolgDij(alapszolgdijak.FirstOrDefault(), i);

                    AlapszTablazatSor sor = new AlapszTablazatSor()
                    {
                        Sulyhatar = dijText,
                        S1napos_Darab = dijTextFromAlapszolgDij
                    };
                    UcsDijak.Add(sor);
                }
                return UcsDijak;
            }
            catch
            {
                return new List<AlapszTablazatSor>();
            }
        }
        /// <summary>
        /// Builds three rows, for sizes S, M and L. Each takes the position-0 fee of the HA, PM, PP
        /// and CS record of that size, in that order, into S1napos_Darab, S1napos_Vezer,
        /// S1napos_Kisero and S2napos_Darab; a missing record shows "-". The row labels are literal
        /// texts, not localized ones.
        /// </summary>
        private List<AlapszTablazatSor> GetNetCsomagAlapDij(Megallapodas m)
        {
            List<AlapszTablazatSor> NetDijak = new List<AlapszTablazatSor>();
            try
            {
                List<ClsStr1.sclsAlapszolgDij> alapszolgdijak = m.AlapszolgDijak.Where(d => "A_176_NET".Equals(d.sSzolg)).ToList();
                // This inner catch keeps the rows already added, so a failure while building the M
                // row leaves only the S row in the table.
                try
                {
                    string meret = "Méret: S";
                    string s1napos_Darab = GetDijTextFromAlapszolgDij(alapszolgdijak.Where(d => d.sKezbHely == "HA" && d.sMeret == "S").FirstOrDefault(), 0);
                    string s1napos_Vezer = GetDijTextFromAlapszolgDij(alapszolgdijak.Where(d => d.sKezbHely == "PM" && d.sMeret == "S").FirstOrDefault(), 0);
                    string s1napos_Kisero = GetDijTextFromAlapszolgDij(alapszolgdijak.Where(d => d.sKezbHely == "PP" && d.sMeret == "S").FirstOrDefault(), 0);
                    string s2napos_Darab = GetDijTextFromAlapszolgDij(alapszolgdijak.Where(d => d.sKezbHely == "CS" && d.sMeret == "S").FirstOrDefault(), 0);
                    AlapszTablazatSor sor = new AlapszTablazatSor() { Sulyhatar = meret, S1napos_Darab = s1napos_Darab, S1napos_Vezer = s1napos_Vezer, S1napos_Kisero = s1napos_Kisero, S2napos_Darab = s2napos_Darab };
                    NetDijak.Add(sor);
                    meret = "Méret: M";
                    s1napos_Darab = GetDijTextFromAlapszolgDij(alapszolgdijak.Where(d => d.sKezbHely == "HA" && d.sMeret == "M").FirstOrDefault(), 0);
                    s1napos_Vezer = GetDijTextFromAlapszolgDij(alapszolgdijak.Where(d => d.sKezbHely == "PM" && d.sMeret == "M").FirstOrDefault(), 0);
                    s1napos_Kisero = GetDijTextFromAlapszolgDij(alapszolgdijak.Where(d => d.sKezbHely == "PP" && d.sMeret == "M").FirstOrDefault(), 0);
                    s2napos_Darab = GetDijTextFromAlapszolgDij(alapszolgdijak.Where(d => d.sKezbHely == "CS" && d.sMeret == "M").FirstOrDefault(), 0);
                    sor = new AlapszTablazatSor() { Sulyhatar = meret, S1napos_Darab = s1napos_Darab, S1napos_Vezer = s1napos_Vezer, S1napos_Kisero = s1napos_Kisero, S2napos_Darab = s2napos_Darab };
                    NetDijak.Add(sor);
                    meret = "Méret: L";
                    s1napos_Darab = GetDijTextFromAlapszolgDij(alapszolgdijak.Where(d => d.sKezbHely == "HA" && d.sMeret == "L").FirstOrDefault(), 0);
                    s1napos_Vezer = GetDijTextFromAlapszolgDij(alapszolgdijak.Where(d => d.sKezbHely == "PM" && d.sMeret == "L").FirstOrDefault(), 0);
                    s1napos_Kisero = GetDijTextFromAlapszolgDij(alapszolgdijak.Where(d => d.sKezbHely == "PP" && d.sMeret == "L").FirstOrDefault(), 0);
                    s2napos_Darab = GetDijTextFromAlapszolgDij(alapszolgdijak.Where(d => d.sKezbHely == "CS" && d.sMeret == "L").FirstOrDefault(), 0);
                    sor = new AlapszTablazatSor() { Sulyhatar = meret, S1napos_Darab = s1napos_Darab, S1napos_Vezer = s1napos_Vezer, S1napos_Kisero = s1napos_Kisero, S2napos_Darab = s2napos_Darab };
                    NetDijak.Add(sor);

                }
                catch { }

              
                return NetDijak;
            }
            catch
            {
                return new List<AlapszTablazatSor>();
            }
        }

        /// <summary>
        /// Formats one position of a base record's comma-separated sDijak. A null record gives "-",
        /// a position past the end gives an empty string, a valid position gives "X Ft" and an
        /// invalid one "-". A null sDijak throws to the calling builder's catch.
        /// </summary>
        private string GetDijTextFromAlapszolgDij(ClsStr1.sclsAlapszolgDij alapszolgDij, int index)
        {
            if (alapszolgDij == null)
            {
                return "-";
            }

            string dijText = "";
            string[] dijak = alapszolgDij.sDijak.Split(',');
            if (index < dijak.Length)
            {
                if (CheckErvenyesDij(alapszolgDij.sMegallFuggo, index))
                {
                    
                    dijText = String.Format("{0} Ft", dijak[index]);
                }
                else
                {
                    dijText = "-";
                }
            }
            return dijText;
        }
        /// <summary>
        /// Decides whether position index of a comma-separated sMegallFuggo list is valid. A null
        /// or empty list is valid at every position; otherwise the entry must be empty, "0" or "1".
        /// Example: for "1,2,0", positions 0 and 2 are valid and 1 is not. An index past the end
        /// throws IndexOutOfRangeException, which the calling table builder catches.
        /// </summary>
        private bool CheckErvenyesDij(string psMegallFuggo, int index)
        {
            if (!string.IsNullOrEmpty(psMegallFuggo))
            {
                string[] sMegallFuggo = psMegallFuggo.Split(',');
                if (
                    string.IsNullOrEmpty(sMegallFuggo[index]) ||
                                        sMegallFuggo[index].Equals("0") || sMegallFuggo[index].Equals("1")
                    )
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }

            return true;

        }
        /// <summary>
        /// Returns DIJT_MINDEN_POSTAHELY when mindenhol is set. Otherwise it joins the entries as
        /// "Irsz-Nev" separated by ", " and cuts the trailing separator, so no entries give an
        /// empty string. A null collection also gives an empty string, through the catch.
        /// </summary>
        private string GetFelvevohelyek(bool mindenhol, ICollection<FelvevohelyEntity> colFelvevohelyek)
        {

            try
            {
                string felvevohelyek = "";

                if (mindenhol)
                {
                    return Lokalizacio.Instance.GetUIString("DIJT_MINDEN_POSTAHELY");
                }
                else
                {
                    foreach (FelvevohelyEntity felvevohely in colFelvevohelyek)
                    {
                        felvevohelyek += String.Format("{0}-{1}, ", felvevohely.Irsz, felvevohely.Nev);
                    }
                    if (felvevohelyek.Length > 2)
                    {
                        felvevohelyek = felvevohelyek.Substring(0, felvevohelyek.Length - 2);
                    }
                    return felvevohelyek;
                }
                
            }
            catch
            {
                return "";
            }
        }
        /// <summary>
        /// The header values are assigned in the constructor; IsKulfoldiAdoalany and the tables
        /// below also have public setters.
        /// </summary>
        public bool VanUCSDij { get; private set; }
        public bool VanNETDij { get; private set; }
        public string MAzonosito { get; private set; }
        public string MFelvevohelyek { get; private set; }
        public string UAzonosito { get; private set; }
        public string UgyfelNev { get; private set; }
        public bool IsKulfoldiAdoalany { get; set; }
        /// <summary>
        /// Naming: family (UCS or NET), then the mode code for UCS, then ALAP or KSZ. ALAP tables
        /// come from AlapszolgDijak; KSZ tables come from KulonszolgDijak together with the related
        /// step and multiplier records.
        /// </summary>
        public List<AlapszTablazatSor> UCS_HA_ALAP { get; set; }
        public List<AlapszTablazatSor> UCS_PM_ALAP { get; set; }
        public List<AlapszTablazatSor> UCS_PP_ALAP { get; set; }
        public List<AlapszTablazatSor> UCS_CS_ALAP { get; set; }
        public List<AlapszTablazatSor> UCS_HA_KSZ { get; set; }
        public List<AlapszTablazatSor> UCS_PM_KSZ { get; set; }
        public List<AlapszTablazatSor> UCS_PP_KSZ { get; set; }
        public List<AlapszTablazatSor> UCS_CS_KSZ { get; set; }
        public List<AlapszTablazatSor> UCS_RA_ALAP { get; set; }
        public List<AlapszTablazatSor> UCS_RA_KSZ { get; set; }
        public List<AlapszTablazatSor> NET_ALAP { get; set; }
        public List<AlapszTablazatSor> NET_KSZ { get; set; }

        /// <summary>
        /// One display row. Sulyhatar is the label and the sort key of the extras tables. The
        /// extras tables fill S1napos_Darab and, for UCS, also S1napos_Vezer and S1napos_Kisero,
        /// while the NET base table also fills S2napos_Darab.
        /// </summary>
        public class AlapszTablazatSor
        {
            public string Sulyhatar { get; set; }
            public string S1napos_Darab { get; set; }
            public string S2napos_Darab { get; set; }
            public string S1napos_Vezer { get; set; }
            public string S2napos_Vezer { get; set; }
            public string S1napos_Kisero { get; set; }
            public string S2napos_Kisero { get; set; }
        }
        /// <summary>
        /// Compares strings by splitting them into text runs and digit runs so that digit runs
        /// compare as numbers; spaces are removed before splitting. Split results are cached per
        /// string in table for the life of the instance, and each sort in this class creates its
        /// own instance. A null string cannot be a dictionary key, so comparing null with a
        /// non-null string throws.
        /// </summary>
        public class NaturalSortComparer<T> : IComparer<string>, IDisposable
        {
            private readonly bool isAscending;


            private Dictionary<String, String[]> table = new Dictionary<string, string[]>();

            public NaturalSortComparer(bool inAscendingOrder = true)
            {
                this.isAscending = inAscendingOrder;
            }

            /// <summary>
            /// Equal strings return 0 before any splitting. Regex.Split with a capturing group
            /// keeps the digit runs, so "2kg" splits into "", "2", "kg" and "10kg" into "", "10",
            /// "kg"; the first differing part, 2 against 10, decides, and "2kg" comes first.
            /// </summary>
            int IComparer<string>.Compare(string x, string y)
            {
                if (x == y)
                    return 0;

                string[] x1, y1;
                if (!table.TryGetValue(x, out x1))
                {
                    x1 = Regex.Split(x.Replace(" ", ""), "([0-9]+)");
                    table.Add(x, x1);
                }

                if (!table.TryGetValue(y, out y1))
                {
                    y1 = Regex.Split(y.Replace(" ", ""), "([0-9]+)");
                    table.Add(y, y1);
                }

                int returnVal;

                for (int i = 0; i < x1.Length && i < y1.Length; i++)
                {
                    if (x1[i] != y1[i])
                    {
                        returnVal = PartCompare(x1[i], y1[i]);
                        return isAscending ? returnVal : -returnVal;
                    }
                }
                // When all shared parts are equal, the string with more parts sorts first in
                // ascending order, so "abc10x" comes before "abc". Equal part counts give 0, so
                // strings that differ only in spaces compare as equal.
                if (y1.Length > x1.Length)
                {
                    returnVal = 1;
                }
                else if (x1.Length > y1.Length)
                {
                    returnVal = -1;
                }
                else
                {
                    returnVal = 0;
                }
                return isAscending ? returnVal : -returnVal;
            }

            /// <summary>
            /// A numeric comparison needs both parts to parse as int. Otherwise, including digit
            /// runs too long for int, the parts are compared with string.CompareTo, which is
            /// culture-sensitive.
            /// </summary>
            private static int PartCompare(string left, string right)
            {
                int x, y;
                if (!int.TryParse(left, out x))
                    return left.CompareTo(right);

                if (!int.TryParse(right, out y))
                    return left.CompareTo(right);

                return x.CompareTo(y);
            }

            /// <summary>
            /// Dropping the cache sets table to null, so a disposed instance throws on its next
            /// Compare.
            /// </summary>
            public void Dispose()
            {
                table.Clear();
                table = null;
            }
        }


    }


}
