/*
 * Turns one international agreement into ready-to-display fee tables. Each table is a list of
 * label/value string rows, built for every service and zone. The constructor first copies the
 * agreement and current-user identifiers. Then, for each of five services, it filters the
 * agreement's base-fee, extra-service and stepped-fee rows and raises that service's flag when any
 * base row survives. After that it calls a base builder and an extra-service builder once per
 * zone, storing each result in its own property. The builders only read their arguments and the
 * Lokalizacio singleton. A nested natural-order string comparer with a per-instance split cache is
 * also declared here.
 */
using Cimiratkitolto.Logic;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using ClsStr1;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace Cimiratkitolto.Gui.ViewModel.Nemzetkozi
{
    /// <summary>
    /// Every flag and table is assigned during construction, so all values are in place before
    /// anything reads the properties. A service whose flag stays false leaves its table properties
    /// null rather than empty, so bindings must tolerate null lists.
    /// </summary>
    class NemzetkoziDijtablazatWindowViewModel : ViewModelBase
    {
        /// <summary>
        /// True only when the agreement has at least one "A_13_EMS" base row whose zone is Z1–Z6
        /// and which passes VanMegjelenithetoDij. When false, none of the 24 EMS table properties
        /// below is assigned.
        /// </summary>
        public bool VanNemzetkoziEMSDij { get; private set; }

        /// <summary>
        /// Each flag belongs to the region of the same service below and follows the EMS rule with
        /// its own service code and zone list. Extra-service or stepped rows alone never set a flag
        /// to true.
        /// </summary>
        public bool VanEuropaPlusszCsomagDij { get; private set; }
        public bool VanNemzetkoziCsomagDij { get; private set; }
        public bool VanNemzetkoziElsobbsegiCsomagDij { get; private set; }
        public bool VanNemzetkoziTalvotorCsomagDij { get; private set; }

        /// <summary>
        /// MAzonosito is the agreement's Azonosito. UAzonosito and UgyfelNev are read from
        /// App.Current.AktualisFelhasznalo. MFelvevohelyek is the comma-joined pickup place text
        /// produced by GetFelvevohelyek.
        /// </summary>
        public string MAzonosito { get; private set; }
        public string MFelvevohelyek { get; private set; }
        public string UAzonosito { get; private set; }
        public string UgyfelNev { get; private set; }
        /// <summary>
        /// Seeded from the current user's KulfoldiAdoAlany at construction. It is the only identity
        /// value with a public setter. Since it is a bool copy, setting it later does not change
        /// the user object.
        /// </summary>
        public bool IsKulfoldiAdoalany { get; set; }

        #region NemzetkoziEMS

        /// <summary>
        /// Print tables are built from base rows with sKedv "1" and Pack tables from rows with
        /// sKedv "0". The two extra-service lists of a zone share all flat extras and can differ
        /// only in the stepped K_ENY row, which is the one row matched by sKedv and zone.
        /// </summary>
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Print_Alapdij_Zona_1 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Pack_Alapdij_Zona_1 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Print_Kulonszolgdij_Zona_1 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Pack_Kulonszolgdij_Zona_1 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Print_Alapdij_Zona_2 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Pack_Alapdij_Zona_2 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Print_Kulonszolgdij_Zona_2 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Pack_Kulonszolgdij_Zona_2 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Print_Alapdij_Zona_3 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Pack_Alapdij_Zona_3 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Print_Kulonszolgdij_Zona_3 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Pack_Kulonszolgdij_Zona_3 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Print_Alapdij_Zona_4 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Pack_Alapdij_Zona_4 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Print_Kulonszolgdij_Zona_4 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Pack_Kulonszolgdij_Zona_4 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Print_Alapdij_Zona_5 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Pack_Alapdij_Zona_5 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Print_Kulonszolgdij_Zona_5 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Pack_Kulonszolgdij_Zona_5 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Print_Alapdij_Zona_6 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Pack_Alapdij_Zona_6 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Print_Kulonszolgdij_Zona_6 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_EMS_Pack_Kulonszolgdij_Zona_6 { get; set; }

        #endregion

        #region EuropaPlussz
        /// <summary>
        /// Tables for zones C1–C3 only. There is no Print/Pack split: the base builder takes the
        /// first row for the zone, whatever its sKedv. In the extra lists, only K_LEZ and K_UVT
        /// rows depend on the zone.
        /// </summary>
        public List<NemzetkoziDijTablazatSor> Europa_Plussz_Alapdij_C1 { get; set; }
        public List<NemzetkoziDijTablazatSor> Europa_Plussz_Kulonszolgdij_C1 { get; set; }
        public List<NemzetkoziDijTablazatSor> Europa_Plussz_Alapdij_C2 { get; set; }
        public List<NemzetkoziDijTablazatSor> Europa_Plussz_Kulonszolgdij_C2 { get; set; }
        public List<NemzetkoziDijTablazatSor> Europa_Plussz_Alapdij_C3 { get; set; }
        public List<NemzetkoziDijTablazatSor> Europa_Plussz_Kulonszolgdij_C3 { get; set; }
        #endregion

        #region Nemzetközi csomag
        /// <summary>
        /// Six zones, C1–C6. Each zone's extra list holds one row per weight limit for that zone's
        /// K_TER and K_TOR rows, besides the flat extras shared by all zones.
        /// </summary>
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Csomag_Alapdij_C1 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Csomag_Kulonszolgdij_C1 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Csomag_Alapdij_C2 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Csomag_Kulonszolgdij_C2 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Csomag_Alapdij_C3 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Csomag_Kulonszolgdij_C3 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Csomag_Alapdij_C4 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Csomag_Kulonszolgdij_C4 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Csomag_Alapdij_C5 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Csomag_Kulonszolgdij_C5 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Csomag_Alapdij_C6 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Csomag_Kulonszolgdij_C6 { get; set; }
        #endregion

        #region Nemzetközi elsobbsegi csomag
        /// <summary>
        /// Same structure and zone rules as the international parcel tables above, but built from
        /// "A_122_ECS" rows and labelled with the A_122 resource keys.
        /// </summary>
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Elsobbsegi_Csomag_Alapdij_C1 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Elsobbsegi_Csomag_Kulonszolgdij_C1 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Elsobbsegi_Csomag_Alapdij_C2 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Elsobbsegi_Csomag_Kulonszolgdij_C2 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Elsobbsegi_Csomag_Alapdij_C3 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Elsobbsegi_Csomag_Kulonszolgdij_C3 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Elsobbsegi_Csomag_Alapdij_C4 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Elsobbsegi_Csomag_Kulonszolgdij_C4 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Elsobbsegi_Csomag_Alapdij_C5 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Elsobbsegi_Csomag_Kulonszolgdij_C5 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Elsobbsegi_Csomag_Alapdij_C6 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Elsobbsegi_Csomag_Kulonszolgdij_C6 { get; set; }
        #endregion

        #region Nemzetközi talvotor csomag
        /// <summary>
        /// Talvotor parcel tables for zones C1 to C3. The constructor filters their service code
        /// with "A_125_HAR".
        /// </summary>
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Talvotor_Csomag_Alapdij_C1 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Talvotor_Csomag_Kulonszolgdij_C1 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Talvotor_Csomag_Alapdij_C2 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Talvotor_Csomag_Kulonszolgdij_C2 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Talvotor_Csomag_Alapdij_C3 { get; set; }
        public List<NemzetkoziDijTablazatSor> Nemzetkozi_Talvotor_Csomag_Kulonszolgdij_C3 { get; set; }
        #endregion

        /// <summary>
        /// One displayed table row. Both columns are final display text; no numbers are kept, so
        /// sorting or arithmetic on a row would have to parse Ertek again.
        /// </summary>
        public class NemzetkoziDijTablazatSor
        {
            /// <summary>
            /// A weight label such as "0.5 kg", a localized service name, or a service name
            /// followed by a weight.
            /// </summary>
            public string Megnevezes { get; set; }
            /// <summary>
            /// A price followed by the localized FT string, "-" for a price that is not shown, or
            /// the localized stepped-fee sentence.
            /// </summary>
            public string Ertek { get; set; }
        }



        /// <summary>
        /// Expects a non-null agreement and a current user on App.Current. The five service
        /// sections are independent and each starts by resetting its own flag. Reordering them
        /// changes nothing, but every section needs AlapszolgDijak to be non-null to produce
        /// anything.
        /// </summary>
        public NemzetkoziDijtablazatWindowViewModel(NemzetkoziMegallapodas megallapodas)
            : base(false)
        {
            this.MAzonosito = megallapodas.Azonosito;
            this.UAzonosito = App.Current.AktualisFelhasznalo.Azonosito;
            // GetFelvevohelyek catches its own exceptions and returns an empty string, so a bad
            // pickup collection cannot abort construction.
            this.MFelvevohelyek = this.GetFelvevohelyek(megallapodas.IsBarholFelveheto, megallapodas.Felvevohelyek);
            this.UgyfelNev = App.Current.AktualisFelhasznalo.FelhasznaloNev;
            this.IsKulfoldiAdoalany = App.Current.AktualisFelhasznalo.KulfoldiAdoAlany;

            //EMS
            VanNemzetkoziEMSDij = false;
            // A null AlapszolgDijak skips the whole section, leaving the flag false and every EMS
            // table null.
            if (megallapodas.AlapszolgDijak != null)
            {
                // Zone codes accepted for EMS base rows. A row with any other sVszlt is dropped
                // here, before the flag is decided.
                string[] zonak = new[] { "Z1", "Z2", "Z3", "Z4", "Z5", "Z6" };
                // A base row must match the service code exactly, have a listed zone, and carry a
                // displayable sMegallFuggo. For example, sMegallFuggo "2,3" is rejected, while
                // "1,2" is kept because it contains "1".
                List<sclsAlapszolgDij> colAlapdijak = megallapodas.AlapszolgDijak.Where(A => A.sSzolg == "A_13_EMS" && zonak.Contains(A.sVszlt) && VanMegjelenithetoDij(A)).ToList();
                // EMS extras are matched by the exact group code "A_13" and relation "K". They
                // carry no sKedv or zone filter, so every zone and both Print and Pack receive the
                // same flat extras.
                List<sclsKulonszolgDij> colKulonszolgdijak = megallapodas.KulonszolgDijak.Where(K => K.sSzolgCsopKod == "A_13" && K.sRelacio == "K").ToList();
                // Stepped rows get the same group and relation filter. The builder later narrows
                // them to K_ENY with the requested sKedv and zone.
                List<sclsLepcsosDij> colLepcsosdijak = megallapodas.LepcsosDijak.Where(L => L.sSzolgCsopKod == "A_13" && L.sRelacio == "K").ToList();

                // Only surviving base rows decide the flag. An agreement with EMS extras but no
                // qualifying base row shows no EMS tables at all.
                if (colAlapdijak.Count() > 0)
                {
                    VanNemzetkoziEMSDij = true;
                    // Each zone gets four tables. If a zone has no base row for an sKedv, that
                    // base list is an empty list, not null, while its extra list can still contain
                    // the shared flat extras.
                    Nemzetkozi_EMS_Print_Alapdij_Zona_1 = GetNemzetkoziEMSAlapdijak(colAlapdijak, "1", "Z1");
                    Nemzetkozi_EMS_Pack_Alapdij_Zona_1 = GetNemzetkoziEMSAlapdijak(colAlapdijak, "0", "Z1");
                    // Example: with one K_POT extra and one K_ENY stepped row for sKedv "1" and
                    // zone Z1, this list holds the K_POT row plus the stepped sentence. The Pack
                    // list for Z1 holds only the K_POT row.
                    Nemzetkozi_EMS_Print_Kulonszolgdij_Zona_1 = GetNemzetkoziEMSKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "1", "Z1");
                    Nemzetkozi_EMS_Pack_Kulonszolgdij_Zona_1 = GetNemzetkoziEMSKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "0", "Z1");
                    Nemzetkozi_EMS_Print_Alapdij_Zona_2 = GetNemzetkoziEMSAlapdijak(colAlapdijak, "1", "Z2");
                    Nemzetkozi_EMS_Pack_Alapdij_Zona_2 = GetNemzetkoziEMSAlapdijak(colAlapdijak, "0", "Z2");
                    Nemzetkozi_EMS_Print_Kulonszolgdij_Zona_2 = GetNemzetkoziEMSKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "1", "Z2");
                    Nemzetkozi_EMS_Pack_Kulonszolgdij_Zona_2 = GetNemzetkoziEMSKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "0", "Z2");
                    Nemzetkozi_EMS_Print_Alapdij_Zona_3 = GetNemzetkoziEMSAlapdijak(colAlapdijak, "1", "Z3");
                    Nemzetkozi_EMS_Pack_Alapdij_Zona_3 = GetNemzetkoziEMSAlapdijak(colAlapdijak, "0", "Z3");
                    Nemzetkozi_EMS_Print_Kulonszolgdij_Zona_3 = GetNemzetkoziEMSKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "1", "Z3");
                    Nemzetkozi_EMS_Pack_Kulonszolgdij_Zona_3 = GetNemzetkoziEMSKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "0", "Z3");
                    Nemzetkozi_EMS_Print_Alapdij_Zona_4 = GetNemzetkoziEMSAlapdijak(colAlapdijak, "1", "Z4");
                    Nemzetkozi_EMS_Pack_Alapdij_Zona_4 = GetNemzetkoziEMSAlapdijak(colAlapdijak, "0", "Z4");
                    Nemzetkozi_EMS_Print_Kulonszolgdij_Zona_4 = GetNemzetkoziEMSKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "1", "Z4");
                    Nemzetkozi_EMS_Pack_Kulonszolgdij_Zona_4 = GetNemzetkoziEMSKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "0", "Z4");
                    Nemzetkozi_EMS_Print_Alapdij_Zona_5 = GetNemzetkoziEMSAlapdijak(colAlapdijak, "1", "Z5");
                    Nemzetkozi_EMS_Pack_Alapdij_Zona_5 = GetNemzetkoziEMSAlapdijak(colAlapdijak, "0", "Z5");
                    Nemzetkozi_EMS_Print_Kulonszolgdij_Zona_5 = GetNemzetkoziEMSKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "1", "Z5");
                    Nemzetkozi_EMS_Pack_Kulonszolgdij_Zona_5 = GetNemzetkoziEMSKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "0", "Z5");
                    Nemzetkozi_EMS_Print_Alapdij_Zona_6 = GetNemzetkoziEMSAlapdijak(colAlapdijak, "1", "Z6");
                    Nemzetkozi_EMS_Pack_Alapdij_Zona_6 = GetNemzetkoziEMSAlapdijak(colAlapdijak, "0", "Z6");
                    Nemzetkozi_EMS_Print_Kulonszolgdij_Zona_6 = GetNemzetkoziEMSKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "1", "Z6");
                    Nemzetkozi_EMS_Pack_Kulonszolgdij_Zona_6 = GetNemzetkoziEMSKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "0", "Z6");
                }
            }

            //EuropaPlussz
            VanEuropaPlusszCsomagDij = false;
            // The null check is repeated per section because each section must stand alone.
            // Without it, the Where call would throw on a null collection.
            if (megallapodas.AlapszolgDijak != null)
            {
                // EuropaPlussz has three zones. Base rows for C4–C6 are ignored even if the
                // agreement contains them.
                string[] zonak = new[] { "C1", "C2", "C3" };
                List<sclsAlapszolgDij> colAlapdijak = megallapodas.AlapszolgDijak.Where(A => A.sSzolg == "A_123_EUP" && zonak.Contains(A.sVszlt) && VanMegjelenithetoDij(A)).ToList();
                // The agreement's group code must be a prefix of "A_123_EUP". For example, "A_123"
                // matches and "A_121" does not. A shorter code such as "A_12" matches this service
                // and also the two parcel services below, so such a row appears in several
                // services' extra tables.
                List<sclsKulonszolgDij> colKulonszolgdijak = megallapodas.KulonszolgDijak.Where(K => "A_123_EUP".StartsWith(K.sSzolgCsopKod) && K.sRelacio == "K").ToList();
                List<sclsLepcsosDij> colLepcsosdijak = megallapodas.LepcsosDijak.Where(L => "A_123_EUP".StartsWith(L.sSzolgCsopKod) && L.sRelacio == "K").ToList();

                // Same rule as for EMS: without a qualifying base row, the extras found above are
                // discarded.
                if (colAlapdijak.Count() > 0)
                {
                    VanEuropaPlusszCsomagDij = true;
                    // The base and extra builders receive the same filtered lists for every zone.
                    // Only the zone argument changes between the three pairs of calls.
                    Europa_Plussz_Alapdij_C1 = GetEuropaPlusszAlapdijak(colAlapdijak, "C1");
                    Europa_Plussz_Kulonszolgdij_C1 = GetEuropaPlusszKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C1");
                    Europa_Plussz_Alapdij_C2 = GetEuropaPlusszAlapdijak(colAlapdijak, "C2");
                    Europa_Plussz_Kulonszolgdij_C2 = GetEuropaPlusszKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C2");
                    Europa_Plussz_Alapdij_C3 = GetEuropaPlusszAlapdijak(colAlapdijak, "C3");
                    Europa_Plussz_Kulonszolgdij_C3 = GetEuropaPlusszKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C3");
                }
            }

            //Nemzetközi csomag
            VanNemzetkoziCsomagDij = false;
            if (megallapodas.AlapszolgDijak != null)
            {
                // Six zones, like EMS, but with the C prefix. The builders match sVszlt exactly,
                // so "Z1" rows never reach these tables.
                string[] zonak = new[] { "C1", "C2", "C3", "C4", "C5", "C6" };
                // Same three conditions as the other sections, with the exact service code
                // "A_121_CSG".
                List<sclsAlapszolgDij> colAlapdijak = megallapodas.AlapszolgDijak.Where(A => A.sSzolg == "A_121_CSG" && zonak.Contains(A.sVszlt) && VanMegjelenithetoDij(A)).ToList();
                // Prefix rule as for EuropaPlussz. The relation "K" filter means the builder's own
                // sRelacio check on K_ENY is already satisfied by every row it sees.
                List<sclsKulonszolgDij> colKulonszolgdijak = megallapodas.KulonszolgDijak.Where(K => "A_121_CSG".StartsWith(K.sSzolgCsopKod) && K.sRelacio == "K").ToList();
                List<sclsLepcsosDij> colLepcsosdijak = megallapodas.LepcsosDijak.Where(L => "A_121_CSG".StartsWith(L.sSzolgCsopKod) && L.sRelacio == "K").ToList();

                if (colAlapdijak.Count() > 0)
                {
                    // Zone-specific K_TER and K_TOR rows reach every call, and the extra builder
                    // keeps only those whose sVszlt equals the zone argument.
                    VanNemzetkoziCsomagDij = true;
                    Nemzetkozi_Csomag_Alapdij_C1 = GetNemzetkoziCsomagAlapdijak(colAlapdijak, "C1");
                    Nemzetkozi_Csomag_Kulonszolgdij_C1 = GetNemzetkoziCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C1");
                    Nemzetkozi_Csomag_Alapdij_C2 = GetNemzetkoziCsomagAlapdijak(colAlapdijak, "C2");
                    Nemzetkozi_Csomag_Kulonszolgdij_C2 = GetNemzetkoziCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C2");
                    Nemzetkozi_Csomag_Alapdij_C3 = GetNemzetkoziCsomagAlapdijak(colAlapdijak, "C3");
                    Nemzetkozi_Csomag_Kulonszolgdij_C3 = GetNemzetkoziCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C3");
                    Nemzetkozi_Csomag_Alapdij_C4 = GetNemzetkoziCsomagAlapdijak(colAlapdijak, "C4");
                    Nemzetkozi_Csomag_Kulonszolgdij_C4 = GetNemzetkoziCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C4");
                    Nemzetkozi_Csomag_Alapdij_C5 = GetNemzetkoziCsomagAlapdijak(colAlapdijak, "C5");
                    Nemzetkozi_Csomag_Kulonszolgdij_C5 = GetNemzetkoziCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C5");
                    Nemzetkozi_Csomag_Alapdij_C6 = GetNemzetkoziCsomagAlapdijak(colAlapdijak, "C6");
                    Nemzetkozi_Csomag_Kulonszolgdij_C6 = GetNemzetkoziCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C6");
                }
            }

            //Nemzetközi elsőbbségi csomag
            VanNemzetkoziElsobbsegiCsomagDij = false;
            if (megallapodas.AlapszolgDijak != null)
            {
                string[] zonak = new[] { "C1", "C2", "C3", "C4", "C5", "C6" };
                // Same filters as the international parcel section, with "A_122_ECS" as the
                // service code and the prefix target.
                List<sclsAlapszolgDij> colAlapdijak = megallapodas.AlapszolgDijak.Where(A => A.sSzolg == "A_122_ECS" && zonak.Contains(A.sVszlt) && VanMegjelenithetoDij(A)).ToList();
                List<sclsKulonszolgDij> colKulonszolgdijak = megallapodas.KulonszolgDijak.Where(K => "A_122_ECS".StartsWith(K.sSzolgCsopKod) && K.sRelacio == "K").ToList();
                List<sclsLepcsosDij> colLepcsosdijak = megallapodas.LepcsosDijak.Where(L => "A_122_ECS".StartsWith(L.sSzolgCsopKod) && L.sRelacio == "K").ToList();

                if (colAlapdijak.Count() > 0)
                {
                    // The six pairs of calls mirror the international parcel section. The builders
                    // differ only in their resource keys.
                    VanNemzetkoziElsobbsegiCsomagDij = true;
                    Nemzetkozi_Elsobbsegi_Csomag_Alapdij_C1 = GetNemzetkoziElsobbsegiCsomagAlapdijak(colAlapdijak, "C1");
                    Nemzetkozi_Elsobbsegi_Csomag_Kulonszolgdij_C1 = GetNemzetkoziElsobbsegiCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C1");
                    Nemzetkozi_Elsobbsegi_Csomag_Alapdij_C2 = GetNemzetkoziElsobbsegiCsomagAlapdijak(colAlapdijak, "C2");
                    Nemzetkozi_Elsobbsegi_Csomag_Kulonszolgdij_C2 = GetNemzetkoziElsobbsegiCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C2");
                    Nemzetkozi_Elsobbsegi_Csomag_Alapdij_C3 = GetNemzetkoziElsobbsegiCsomagAlapdijak(colAlapdijak, "C3");
                    Nemzetkozi_Elsobbsegi_Csomag_Kulonszolgdij_C3 = GetNemzetkoziElsobbsegiCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C3");
                    Nemzetkozi_Elsobbsegi_Csomag_Alapdij_C4 = GetNemzetkoziElsobbsegiCsomagAlapdijak(colAlapdijak, "C4");
                    Nemzetkozi_Elsobbsegi_Csomag_Kulonszolgdij_C4 = GetNemzetkoziElsobbsegiCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C4");
                    Nemzetkozi_Elsobbsegi_Csomag_Alapdij_C5 = GetNemzetkoziElsobbsegiCsomagAlapdijak(colAlapdijak, "C5");
                    Nemzetkozi_Elsobbsegi_Csomag_Kulonszolgdij_C5 = GetNemzetkoziElsobbsegiCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C5");
                    Nemzetkozi_Elsobbsegi_Csomag_Alapdij_C6 = GetNemzetkoziElsobbsegiCsomagAlapdijak(colAlapdijak, "C6");
                    Nemzetkozi_Elsobbsegi_Csomag_Kulonszolgdij_C6 = GetNemzetkoziElsobbsegiCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C6");
                }
            }

            //Haribó csomag
            VanNemzetkoziTalvotorCsomagDij = false;
            if (megallapodas.AlapszolgDijak != null)
            {
                // Three zones, as for EuropaPlussz.
                string[] zonak = new[] { "C1", "C2", "C3" };
                List<sclsAlapszolgDij> colAlapdijak = megallapodas.AlapszolgDijak.Where(A => A.sSzolg == "A_125_HAR" && zonak.Contains(A.sVszlt) && VanMegjelenithetoDij(A)).ToList();
                // Unlike the other sections, there is no sRelacio filter here. Extra and stepped
                // rows of any relation whose group code is a prefix of "A_125_HAR" are passed on.
                List<sclsKulonszolgDij> colKulonszolgdijak = megallapodas.KulonszolgDijak.Where(K => "A_125_HAR".StartsWith(K.sSzolgCsopKod)).ToList();
                List<sclsLepcsosDij> colLepcsosdijak = megallapodas.LepcsosDijak.Where(L => "A_125_HAR".StartsWith(L.sSzolgCsopKod)).ToList();

                if (colAlapdijak.Count() > 0)
                {
                    // The Talvotor extra-service builder never reads the stepped-fee list it is
                    // given, so only KulonszolgDijak rows affect the Talvotor extra tables.
                    VanNemzetkoziTalvotorCsomagDij = true;
                    Nemzetkozi_Talvotor_Csomag_Alapdij_C1 = GetNemzetkoziTalvotorCsomagAlapdijak(colAlapdijak, "C1");
                    Nemzetkozi_Talvotor_Csomag_Kulonszolgdij_C1 = GetNemzetkoziTalvotorCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C1");
                    Nemzetkozi_Talvotor_Csomag_Alapdij_C2 = GetNemzetkoziTalvotorCsomagAlapdijak(colAlapdijak, "C2");
                    Nemzetkozi_Talvotor_Csomag_Kulonszolgdij_C2 = GetNemzetkoziTalvotorCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C2");
                    Nemzetkozi_Talvotor_Csomag_Alapdij_C3 = GetNemzetkoziTalvotorCsomagAlapdijak(colAlapdijak, "C3");
                    Nemzetkozi_Talvotor_Csomag_Kulonszolgdij_C3 = GetNemzetkoziTalvotorCsomagKulonszolgDijak(colKulonszolgdijak, colLepcsosdijak, "C3");
                }
            }
        }

        /// <summary>
        /// Decides whether a base row may appear at all. It accepts a null or empty flag string, or
        /// any flag string containing the character "1" or "0" anywhere.
        /// </summary>
        private static bool VanMegjelenithetoDij(sclsAlapszolgDij alapdij)
        {
            // Contains works on the whole comma-joined string. "3,0" passes because it contains
            // "0", even though its first weight will show "-". A value like "10" would pass too,
            // because it contains "1".
            return string.IsNullOrEmpty(alapdij.sMegallFuggo) || alapdij.sMegallFuggo.Contains("1") || alapdij.sMegallFuggo.Contains("0");
        }

        #region NemzetkoziEMS

        /// <summary>
        /// Builds the rows for one EMS zone and one sKedv value ("1" feeds the Print properties,
        /// "0" the Pack ones). The result has one row per weight limit, or is empty when no row
        /// matches.
        /// </summary>
        private List<NemzetkoziDijTablazatSor> GetNemzetkoziEMSAlapdijak(List<sclsAlapszolgDij> nemzetkoziEMSAlapszolgDijak, string sKedv, string sVszlt)
        {
            List<NemzetkoziDijTablazatSor> sorok = new List<NemzetkoziDijTablazatSor>();

            // Only the first row for the zone and sKedv is used. Any later duplicates are ignored.
            sclsAlapszolgDij alapdij = nemzetkoziEMSAlapszolgDijak.Where(A => A.sVszlt == sVszlt && A.sKedv == sKedv).FirstOrDefault();

            if (alapdij != null)
            {
                int i = 0;

                // The number of rows equals the number of comma-separated weight limits.
                // sSulyhatarok must be non-null and hold numbers, because an empty entry makes
                // double.Parse throw a FormatException.
                foreach (var sulyhatar in alapdij.sSulyhatarok.Split(','))
                {
                    string Megne1 = "";
                    string Erte2 = "";

                    // Limits are read as grams and shown in kilograms. "500" becomes 0.5 and then
                    // "0.5 kg", or "0,5 kg" where the current culture uses a comma. Both parsing
                    // and formatting use the current culture.
                    Megne1 = (double.Parse(sulyhatar) / 1000).ToString() + " kg";

                    //fuggo dolgok
                    if (string.IsNullOrEmpty(alapdij.sMegallFuggo))
                    {
                        // Prices are matched to weights by position through i. sDijak must have at
                        // least as many comma-separated entries as sSulyhatarok, or the index goes
                        // out of range.
                        Erte2 = string.Format("{0} {1}", alapdij.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                    }
                    else
                    {
                        // The flag string is split and indexed like the prices, so it needs one
                        // entry per weight. For example, flags ",1,2" over three limits show the
                        // first two prices and "-" for the third.
                        switch (alapdij.sMegallFuggo.Split(',')[i])
                        {
                            case "":
                            case "1":
                            case "0":
                                Erte2 = string.Format("{0} {1}", alapdij.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                                break;

                            // Any flag other than empty, "1" or "0" hides the price but keeps the
                            // weight row, so the table keeps the same number of rows.
                            default:
                                Erte2 = "-";
                                break;
                        }
                    }

                    sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Megne1, Ertek = Erte2 });

                    // i is the shared position into the price and flag arrays. It moves forward
                    // only after a row has been added.
                    i++;
                }
            }


            return sorok;
        }

        /// <summary>
        /// Builds one EMS zone's extra-service rows. The flat extras are added in the order they
        /// appear in the input. The single stepped K_ENY row, if found, always comes last.
        /// </summary>
        private List<NemzetkoziDijTablazatSor> GetNemzetkoziEMSKulonszolgDijak(List<sclsKulonszolgDij> nemzetkoziEMSKulonszolgDijak, List<sclsLepcsosDij> nemzetkoziEMSLepcsosDijak, string sKedv, string sVszlt)
        {
            List<NemzetkoziDijTablazatSor> sorok = new List<NemzetkoziDijTablazatSor>();

            foreach (var item in nemzetkoziEMSKulonszolgDijak)
            {
                // Only the five listed codes produce rows. Any other sSzolg in the input is
                // silently skipped. None of these cases checks the zone, so every zone gets the
                // same flat extras.
                switch (item.sSzolg)
                {
                    case "K_EFF":
                        // K_EFF and K_UVT labels add sBizTipus in parentheses. If the input has
                        // two such rows with different sBizTipus, both appear, each with its own
                        // price.
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = string.Format("{0} ({1})", Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_EFF_A_13"),item.sBizTipus), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_LEZ":
                        // The flat value is sDijak taken as it stands. It is not split, so a
                        // comma-joined sDijak is shown whole.
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_LEZ_A_13"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_POT":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_POT_A_13"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_UVT":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = string.Format("{0} ({1})", Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_UVT_A_13"), item.sBizTipus), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_VNY":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_VNY_A_13"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                }
            }

            // This is the only EMS lookup that uses both sKedv and zone, which is why the Print
            // and Pack lists of a zone can differ. Only the first matching row is used.
            sclsLepcsosDij ennyi = nemzetkoziEMSLepcsosDijak.Where(L => L.sSzolg == "K_ENY" && L.sRelacio == "K" && L.sKedv == sKedv && L.sVszlt == sVszlt).FirstOrDefault();
            if (ennyi != null)
            {
                // The localized text is used as a format string, with dKezdoertek, dLepcso and
                // dLepcsoDij passed as arguments 0, 1 and 2 in that order. The placeholders in the
                // resource must follow that order.
                sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_ENY_A_13"), Ertek = string.Format(Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("A_FORINT_FELETT_MINDEN_B_FORINT_UTAN_C_FORINT"), ennyi.dKezdoertek, ennyi.dLepcso, ennyi.dLepcsoDij) });
            }

            return sorok;
        }

        #endregion

        #region EuropaPlussz
        /// <summary>
        /// Same weight and price expansion as the EMS base builder, but matched on zone only. If
        /// one zone has rows with several sKedv values, whichever comes first in the filtered list
        /// wins.
        /// </summary>
        private List<NemzetkoziDijTablazatSor> GetEuropaPlusszAlapdijak(List<sclsAlapszolgDij> europaPlusszCsomagAlapszolgDijak, string sVszlt)
        {
            List<NemzetkoziDijTablazatSor> sorok = new List<NemzetkoziDijTablazatSor>();

            sclsAlapszolgDij alapdij = europaPlusszCsomagAlapszolgDijak.Where(A => A.sVszlt == sVszlt).FirstOrDefault();

            if (alapdij != null)
            {
                int i = 0;

                // Each weight limit yields one row. The price and flag arrays are indexed in step
                // with it through i.
                foreach (var sulyhatar in alapdij.sSulyhatarok.Split(','))
                {
                    string Megne1 = "";
                    string Erte2 = "";

                    Megne1 = (double.Parse(sulyhatar) / 1000).ToString() + " kg";

                    //fuggo dolgok
                    if (string.IsNullOrEmpty(alapdij.sMegallFuggo))
                    {
                        Erte2 = string.Format("{0} {1}", alapdij.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                    }
                    else
                    {
                        // A non-empty flag string is split per weight. Only empty, "1" and "0"
                        // entries keep the price.
                        switch (alapdij.sMegallFuggo.Split(',')[i])
                        {
                            case "":
                            case "1":
                            case "0":
                                Erte2 = string.Format("{0} {1}", alapdij.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                                break;

                            default:
                                Erte2 = "-";
                                break;
                        }
                    }

                    sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Megne1, Ertek = Erte2 });

                    i++;
                }
            }


            return sorok;
        }
        /// <summary>
        /// Flat extras are added in input order, with the stepped K_ENY sentence appended last when
        /// present.
        /// </summary>
        private List<NemzetkoziDijTablazatSor> GetEuropaPlusszKulonszolgDijak(List<sclsKulonszolgDij> europaPlusszCsomagKulonszolgDijak, List<sclsLepcsosDij> europaPlusszCsomagLepcsosDijak, string sVszlt)
        {
            List<NemzetkoziDijTablazatSor> sorok = new List<NemzetkoziDijTablazatSor>();

            foreach (var item in europaPlusszCsomagKulonszolgDijak)
            {
                switch (item.sSzolg)
                {
                    case "K_EFF":
                        // K_EFF, K_POT and K_VNY are not zone-checked, so they appear identically
                        // in C1, C2 and C3.
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = string.Format("{0} ({1})", Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_EFF_A_123"), item.sBizTipus), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_LEZ":
                        // K_LEZ is kept only for the requested zone. A K_LEZ row whose sVszlt is
                        // empty or another zone is dropped for every zone.
                        if(item.sVszlt == sVszlt)
                            sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_LEZ_A_123"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_POT":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_POT_A_123"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_UVT":
                        // K_UVT follows the same zone rule and also adds sBizTipus in parentheses
                        // to the label.
                        if (item.sVszlt == sVszlt)
                            sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = string.Format("{0} ({1})", Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_UVT_A_123"), item.sBizTipus), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_VNY":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_VNY_A_123"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                }
            }

            // The first K_ENY row is taken without regard to zone or sKedv, so all three zones
            // show the same stepped sentence.
            sclsLepcsosDij europaPlusszLepcsos = europaPlusszCsomagLepcsosDijak.Where(L => L.sSzolg == "K_ENY" && L.sRelacio == "K").FirstOrDefault();

            if (europaPlusszLepcsos != null)
            {
                // The format arguments are the same three stepped values in the same order as in
                // the EMS builder.
                sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_ENY_A_123"), Ertek = string.Format(Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("A_FORINT_FELETT_MINDEN_B_FORINT_UTAN_C_FORINT"), europaPlusszLepcsos.dKezdoertek, europaPlusszLepcsos.dLepcso, europaPlusszLepcsos.dLepcsoDij) });
            }

            return sorok;
        }
        #endregion

        #region NemzetkoziCsomag
        /// <summary>
        /// Same expansion as the other base builders, matched on zone only, with the first matching
        /// row winning.
        /// </summary>
        private List<NemzetkoziDijTablazatSor> GetNemzetkoziCsomagAlapdijak(List<sclsAlapszolgDij> nemzetkoziCsomagAlapszolgDijak, string sVszlt)
        {
            List<NemzetkoziDijTablazatSor> sorok = new List<NemzetkoziDijTablazatSor>();

            sclsAlapszolgDij alapdij = nemzetkoziCsomagAlapszolgDijak.Where(A => A.sVszlt == sVszlt).FirstOrDefault();

            if (alapdij != null)
            {
                int i = 0;

                foreach (var sulyhatar in alapdij.sSulyhatarok.Split(','))
                {
                    string Megne1 = "";
                    string Erte2 = "";

                    // Weight labels are in kilograms, derived from grams as in the other builders
                    // and formatted in the current culture.
                    Megne1 = (double.Parse(sulyhatar) / 1000).ToString() + " kg";

                    //fuggo dolgok
                    if (string.IsNullOrEmpty(alapdij.sMegallFuggo))
                    {
                        Erte2 = string.Format("{0} {1}", alapdij.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                    }
                    else
                    {
                        switch (alapdij.sMegallFuggo.Split(',')[i])
                        {
                            case "":
                            case "1":
                            case "0":
                                Erte2 = string.Format("{0} {1}", alapdij.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                                break;

                            default:
                                Erte2 = "-";
                                break;
                        }
                    }

                    sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Megne1, Ertek = Erte2 });

                    i++;
                }
            }


            return sorok;
        }

        /// <summary>
        /// Mixes flat extras with two per-weight extras, K_TER and K_TOR, which are expanded only
        /// for the requested zone. The stepped K_ENY row is appended last.
        /// </summary>
        private List<NemzetkoziDijTablazatSor> GetNemzetkoziCsomagKulonszolgDijak(List<sclsKulonszolgDij> nemzetkoziCsomagKulonszolgDijak, List<sclsLepcsosDij> nemzetkoziCsomagLepcsosDijak, string sVszlt)
        {
            List<NemzetkoziDijTablazatSor> sorok = new List<NemzetkoziDijTablazatSor>();

            foreach (var item in nemzetkoziCsomagKulonszolgDijak)
            {
                switch (item.sSzolg)
                {
                    case "K_LEZ":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_LEZ_A_121"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_POT":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_POT_A_121"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    // A K_TER row for another zone adds nothing here. For the matching zone it
                    // contributes one row per weight limit, not a single flat row.
                    case "K_TER":
                        if (item.sVszlt == sVszlt)
                        {
                            int i = 0;

                            // The expansion mirrors the base builders. sDijak and sMegallFuggo of
                            // this extra row must each have one comma-separated entry per weight
                            // limit.
                            foreach (var sulyhatar in item.sSulyhatarok.Split(','))
                            {
                                string Megne1 = "";
                                string Erte2 = "";

                                Megne1 = (double.Parse(sulyhatar) / 1000).ToString() + " kg";

                                //fuggo dolgok
                                if (item.sMegallFuggo == "")
                                {
                                    Erte2 = string.Format("{0} {1}", item.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                                }
                                else
                                {
                                    switch (item.sMegallFuggo.Split(',')[i])
                                    {
                                        case "":
                                        case "1":
                                        case "0":
                                            Erte2 = string.Format("{0} {1}", item.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                                            break;

                                        default:
                                            Erte2 = "-";
                                            break;
                                    }
                                }

                                // The label is the localized service name, a space, and the
                                // weight. For example, a limit of "2000" gives the name followed
                                // by " 2 kg".
                                sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_TER_A_121") + " " + Megne1, Ertek = Erte2 });

                                i++;
                            }
                        }
                        break;
                    case "K_TEV":
                        // K_TEV is flat and not zone-checked, so every zone shows it.
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_TEV_A_121"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_TOR":
                        // K_TOR is expanded per weight for the matching zone in the same way as
                        // K_TER, with its own resource key.
                        if (item.sVszlt == sVszlt)
                        {
                            if (item.sVszlt== sVszlt)
                            {
                                int i = 0;

                                foreach (var sulyhatar in item.sSulyhatarok.Split(','))
                                {
                                    string Megne1 = "";
                                    string Erte2 = "";

                                    Megne1 = (double.Parse(sulyhatar) / 1000).ToString() + " kg";

                                    //fuggo dolgok
                                    if (item.sMegallFuggo == "")
                                    {
                                        Erte2 = string.Format("{0} {1}", item.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                                    }
                                    else
                                    {
                                        switch (item.sMegallFuggo.Split(',')[i])
                                        {
                                            case "":
                                            case "1":
                                            case "0":
                                                Erte2 = string.Format("{0} {1}", item.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                                                break;

                                            default:
                                                Erte2 = "-";
                                                break;
                                        }
                                    }

                                    // K_TOR rows are labelled like K_TER rows, as the service name
                                    // plus the weight in kilograms.
                                    sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_TOR_A_121") + " " + Megne1, Ertek = Erte2 });

                                    i++;
                                }
                            }
                            }
                        break;
                    case "K_UVT":
                        // K_UVT here is not zone-checked, unlike in EuropaPlussz. Its label
                        // includes sBizTipus.
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = string.Format("{0} ({1})", Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_UVT_A_121"), item.sBizTipus), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_VNY":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_VNY_A_121"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                }
            }

            // The first K_ENY row wins and is shared by all six zones. Its relation is already "K"
            // because of the constructor's filter.
            sclsLepcsosDij ennyi = nemzetkoziCsomagLepcsosDijak.Where(L => L.sSzolg == "K_ENY" && L.sRelacio == "K").FirstOrDefault();
            if (ennyi != null)
            {
                sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_ENY_A_121"), Ertek = string.Format(Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("A_FORINT_FELETT_MINDEN_B_FORINT_UTAN_C_FORINT"), ennyi.dKezdoertek, ennyi.dLepcso, ennyi.dLepcsoDij) });
            }

            return sorok;
        }

        #endregion

        #region NemzetkoziElsobbsegiCsomag
        /// <summary>
        /// Identical rules to the international parcel base builder. Only the source rows differ,
        /// because the constructor passes "A_122_ECS" rows.
        /// </summary>
        private List<NemzetkoziDijTablazatSor> GetNemzetkoziElsobbsegiCsomagAlapdijak(List<sclsAlapszolgDij> nemzetkoziElsobbsegiCsomagAlapszolgDijak, string sVszlt)
        {
            List<NemzetkoziDijTablazatSor> sorok = new List<NemzetkoziDijTablazatSor>();

            sclsAlapszolgDij alapdij = nemzetkoziElsobbsegiCsomagAlapszolgDijak.Where(A => A.sVszlt == sVszlt).FirstOrDefault();

            if (alapdij != null)
            {
                int i = 0;

                foreach (var sulyhatar in alapdij.sSulyhatarok.Split(','))
                {
                    string Megne1 = "";
                    string Erte2 = "";

                    Megne1 = (double.Parse(sulyhatar) / 1000).ToString() + " kg";

                    //fuggo dolgok
                    if (string.IsNullOrEmpty(alapdij.sMegallFuggo))
                    {
                        Erte2 = string.Format("{0} {1}", alapdij.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                    }
                    else
                    {
                        switch (alapdij.sMegallFuggo.Split(',')[i])
                        {
                            case "":
                            case "1":
                            case "0":
                                Erte2 = string.Format("{0} {1}", alapdij.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                                break;

                            default:
                                Erte2 = "-";
                                break;
                        }
                    }

                    sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Megne1, Ertek = Erte2 });

                    i++;
                }
            }


            return sorok;
        }

        /// <summary>
        /// Same case structure as the international parcel extra builder, with A_122 resource keys.
        /// K_TER and K_TOR are expanded per weight for the requested zone, and the other extras are
        /// shared by all zones.
        /// </summary>
        private List<NemzetkoziDijTablazatSor> GetNemzetkoziElsobbsegiCsomagKulonszolgDijak(List<sclsKulonszolgDij> nemzetkoziElsobbsegiCsomagKulonszolgDijak, List<sclsLepcsosDij> nemzetkoziElsobbsegiCsomagLepcsosDijak, string sVszlt)
        {
            List<NemzetkoziDijTablazatSor> sorok = new List<NemzetkoziDijTablazatSor>();

            foreach (var item in nemzetkoziElsobbsegiCsomagKulonszolgDijak)
            {
                switch (item.sSzolg)
                {
                    case "K_LEZ":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_LEZ_A_122"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_POT":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_POT_A_122"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_TER":
                        // Rows whose zone differs from the requested one are skipped entirely.
                        // Each matching row adds one line per weight limit.
                        if(item.sVszlt == sVszlt)
                        {
                            int i = 0;

                            foreach (var sulyhatar in item.sSulyhatarok.Split(','))
                            {
                                string Megne1 = "";
                                string Erte2 = "";

                                Megne1 = (double.Parse(sulyhatar) / 1000).ToString() + " kg";

                                //fuggo dolgok
                                if (item.sMegallFuggo == "")
                                {
                                    Erte2 = string.Format("{0} {1}", item.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                                }
                                else
                                {
                                    switch (item.sMegallFuggo.Split(',')[i])
                                    {
                                        case "":
                                        case "1":
                                        case "0":
                                            Erte2 = string.Format("{0} {1}", item.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                                            break;

                                        default:
                                            Erte2 = "-";
                                            break;
                                    }
                                }

                                sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_TER_A_122") + " " + Megne1, Ertek = Erte2 });

                                i++;
                            }
                        }
                        break;
                    case "K_TEV":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_TEV_A_122"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_TOR":
                        // As with K_TER, only rows for the requested zone are expanded, and prices
                        // are hidden per weight by the flag string.
                        if (item.sVszlt == sVszlt)
                        {
                            if (item.sVszlt == sVszlt)
                            {
                                int i = 0;

                                foreach (var sulyhatar in item.sSulyhatarok.Split(','))
                                {
                                    string Megne1 = "";
                                    string Erte2 = "";

                                    Megne1 = (double.Parse(sulyhatar) / 1000).ToString() + " kg";

                                    //fuggo dolgok
                                    if (item.sMegallFuggo == "")
                                    {
                                        Erte2 = string.Format("{0} {1}", item.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                                    }
                                    else
                                    {
                                        switch (item.sMegallFuggo.Split(',')[i])
                                        {
                                            case "":
                                            case "1":
                                            case "0":
                                                Erte2 = string.Format("{0} {1}", item.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                                                break;

                                            default:
                                                Erte2 = "-";
                                                break;
                                        }
                                    }

                                    sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_TOR_A_122") + " " + Megne1, Ertek = Erte2 });

                                    i++;
                                }
                            }
                        }
                        break;
                    case "K_UVT":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = string.Format("{0} ({1})", Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_UVT_A_122"), item.sBizTipus), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_VNY":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_VNY_A_122"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                }
            }

            // The first K_ENY row is used for every zone, so all six tables end with the same
            // stepped sentence.
            sclsLepcsosDij ennyi = nemzetkoziElsobbsegiCsomagLepcsosDijak.Where(L => L.sSzolg == "K_ENY" && L.sRelacio == "K").FirstOrDefault();
            if (ennyi != null)
            {
                sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_ENY_A_122"), Ertek = string.Format(Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("A_FORINT_FELETT_MINDEN_B_FORINT_UTAN_C_FORINT"), ennyi.dKezdoertek, ennyi.dLepcso, ennyi.dLepcsoDij) });
            }

            return sorok;
        }
        #endregion

        #region NemzetkoziTalvotorCsomag
        /// <summary>
        /// Base rows for one Talvotor zone. Same rules as the other base builders, despite the
        /// parameter name.
        /// </summary>
        private List<NemzetkoziDijTablazatSor> GetNemzetkoziTalvotorCsomagAlapdijak(List<sclsAlapszolgDij> nemzetkoziElsobbsegiCsomagAlapszolgDijak, string sVszlt)
        {
            List<NemzetkoziDijTablazatSor> sorok = new List<NemzetkoziDijTablazatSor>();

            // The first row whose zone matches is used. The weight limits, prices and flags are
            // expanded exactly as in the other base builders.
            sclsAlapszolgDij alapdij = nemzetkoziElsobbsegiCsomagAlapszolgDijak.Where(A => A.sVszlt == sVszlt).FirstOrDefault();

            if (alapdij != null)
            {
                int i = 0;

                foreach (var sulyhatar in alapdij.sSulyhatarok.Split(','))
                {
                    string Megne1 = "";
                    string Erte2 = "";

                    Megne1 = (double.Parse(sulyhatar) / 1000).ToString() + " kg";

                    //fuggo dolgok
                    if (string.IsNullOrEmpty(alapdij.sMegallFuggo))
                    {
                        Erte2 = string.Format("{0} {1}", alapdij.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                    }
                    else
                    {
                        switch (alapdij.sMegallFuggo.Split(',')[i])
                        {
                            case "":
                            case "1":
                            case "0":
                                Erte2 = string.Format("{0} {1}", alapdij.sDijak.Split(',')[i], Lokalizacio.Instance.GetUIString("FT"));
                                break;

                            default:
                                Erte2 = "-";
                                break;
                        }
                    }

                    sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Megne1, Ertek = Erte2 });

                    i++;
                }
            }


            return sorok;
        }

        /// <summary>
        /// Extra-service rows for one Talvotor zone. K_ENY appears here as a flat fee taken from
        /// sDijak, not as a stepped row. Only K_TER is zone-specific and it is not expanded by
        /// weight. The stepped-fee parameter is never read.
        /// </summary>
        private List<NemzetkoziDijTablazatSor> GetNemzetkoziTalvotorCsomagKulonszolgDijak(List<sclsKulonszolgDij> nemzetkoziElsobbsegiCsomagKulonszolgDijak, List<sclsLepcsosDij> nemzetkoziElsobbsegiCsomagLepcsosDijak, string sVszlt)
        {
            List<NemzetkoziDijTablazatSor> sorok = new List<NemzetkoziDijTablazatSor>();

            // Only the five Talvotor codes listed below produce rows. Rows are added in input
            // order.
            foreach (var item in nemzetkoziElsobbsegiCsomagKulonszolgDijak)
            {
                switch (item.sSzolg)
                {
                    case "K_ENY":
                        // The value is the raw sDijak text followed by FT. A comma-joined sDijak
                        // is shown as it stands.
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_ENY_A_125_HAR"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    // K_SKZ and K_TEP are handled only by this builder and are not zone-checked.
                    case "K_SKZ":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_SKZ_A_125_HAR"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_TER":
                        // Only K_TER is tied to the requested zone. All the other Talvotor extras
                        // repeat in every zone.
                        if (item.sVszlt == sVszlt)
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_TER_A_125_HAR"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    case "K_TEP":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_TEP_A_125_HAR"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                    // Unlike the other builders, the Talvotor K_UVT label does not include
                    // sBizTipus, so two K_UVT rows with different sBizTipus look alike apart from
                    // their price.
                    case "K_UVT":
                        sorok.Add(new NemzetkoziDijTablazatSor { Megnevezes = Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("KULONSZOLG_K_UVT_A_125_HAR"), Ertek = string.Format("{0} {1}", item.sDijak, Cimiratkitolto.Logic.Common.Lokalizacio.Instance.GetUIString("FT")) });
                        break;
                }
            }
            return sorok;
        }
        #endregion




        /// <summary>
        /// Builds the pickup place text. If mindenhol is true, a fixed text replaces the list
        /// entirely. Otherwise every entry is written as "Irsz-Nev" and the entries are joined with
        /// ", ".
        /// </summary>
        private string GetFelvevohelyek(bool mindenhol, ICollection<NemzetkoziFelvevohelyEntity> colFelvevohelyek)
        {
            try
            {
                // Starts empty, so an empty collection produces an empty string.
                string sFelvevohelyek = "";
                if (!mindenhol)
                {
                    
                    foreach (var item in colFelvevohelyek)
                    {
                        // Example: entries with Irsz "1"/Nev "A" and Irsz "2"/Nev "B" build "1-A,
                        // 2-B, ".
                        sFelvevohelyek += string.Format("{0}-{1}, ", item.Irsz, item.Nev);
                    }

                    // The length check keeps Substring from running on an empty result. When
                    // entries exist, the trailing ", " is cut, turning "1-A, 2-B, " into "1-A,
                    // 2-B".
                    if (sFelvevohelyek.Length > 2)
                    {
                        sFelvevohelyek = sFelvevohelyek.Substring(0, sFelvevohelyek.Length - 2);
                    }
                }
                else
                {
                    // Used whenever mindenhol is true, even if the collection also holds entries.
                    sFelvevohelyek = "0000-Minden postahely";
                }

                return sFelvevohelyek;
            }
            catch
            {
                // Any exception, for example from a null collection while mindenhol is false,
                // yields an empty string, so the caller never sees an error.
                return "";
            }
        }


        /// <summary>
        /// Compares strings so that embedded numbers sort by value. The type parameter T is not
        /// used by the comparison. One instance keeps a cache that grows with every distinct string
        /// it compares.
        /// </summary>
        public class NaturalSortComparer<T> : IComparer<string>, IDisposable
        {
            private readonly bool isAscending;
            /// <summary>
            /// Maps each original string, spaces included, to its split parts, so each distinct
            /// string is split by the regex only once per comparer instance. Dispose sets it to
            /// null, so Compare must not be called after Dispose.
            /// </summary>
            private Dictionary<string, string[]> table = new Dictionary<string, string[]>();
            public NaturalSortComparer(bool inAscendingOrder = true)
            {
                this.isAscending = inAscendingOrder;
            }
            #region IComparer<string> Members
            int IComparer<string>.Compare(string x, string y)
            {
                // Reference-equal or ordinally equal strings return 0 at once, without touching
                // the cache.
                if (x == y)
                    return 0;

                string[] x1, y1;
                if (!this.table.TryGetValue(x, out x1))
                {
                    // Spaces are removed first. The capture group keeps the digit runs in the
                    // result, so text and numbers alternate. "kg10" splits to "kg", "10", "" and
                    // "10kg" splits to "", "10", "kg".
                    x1 = Regex.Split(x.Replace(" ", ""), "([0-9]+)");
                    this.table.Add(x, x1);
                }
                if (!this.table.TryGetValue(y, out y1))
                {
                    y1 = Regex.Split(y.Replace(" ", ""), "([0-9]+)");
                    this.table.Add(y, y1);
                }

                int returnVal;

                // The first differing part decides. Example: "kg10" against "kg9" matches at "kg",
                // then PartCompare(10, 9) returns 1, so in ascending order "kg9" sorts first.
                // Inputs such as "a b" and "ab" split alike, so they end up comparing as 0.
                for (int i = 0; i < x1.Length && i < y1.Length; i++)
                {
                    if (x1[i] != y1[i])
                    {
                        returnVal = PartCompare(x1[i], y1[i]);
                        return isAscending ? returnVal : -returnVal;
                    }
                }
                // Reached only when every shared part is equal. The string with more parts gets
                // -1, so it sorts first: "a" against "a1" splits to one part against three,
                // returnVal is 1, and "a1" comes before "a".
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
                // Descending order simply negates every result, including the length tie-break.
                return isAscending ? returnVal : -returnVal;
            }

            /// <summary>
            /// Compares two parts numerically only when both parse as int. Otherwise it falls back
            /// to string.CompareTo, which is culture-sensitive. A digit run too large for int also
            /// falls back to text comparison, so "99999999999" against "2" compares as text.
            /// </summary>
            private static int PartCompare(string left, string right)
            {
                if (!int.TryParse(left, out int x))
                    return left.CompareTo(right);

                if (!int.TryParse(right, out int y))
                    return left.CompareTo(right);

                return x.CompareTo(y);
            }

            /// <summary>
            /// Empties and drops the cache. Afterwards the instance cannot compare, because the
            /// cache lookup runs on a null dictionary.
            /// </summary>
            public void Dispose()
            {
                this.table.Clear();
                this.table = null;
            }
            #endregion
        }
    }
}
