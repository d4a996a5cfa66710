// TesztCeg: a company set up the way the program does it, behind the activation gate, for the tests
// that run the jobs through the Logic. Each instance is its own install: a temp folder that
// |DataDirectory| points at, with adatbazisok\Global.dat and adatbazisok\Teszt.dat made from Cimiratkitolto.DataRepository's
// templates (AdatbazisManager), the local file name set as App.LoginSuccessful sets it, a user row
// (Global.dat Felhasznalok) that is also FelhasznaloEntity.AktualisFelhasznalo, and a session for the
// locks (the repository calls SessionManager.StartSession makes). What the activation (customer
// file) would load is written here through the repositories:
//  - master data (Global.dat): postcodes 1011 and 1051 Budapest; the business parcel A_175_UZL with its variants (V_UZL_3, the
//    return item's, has K_INV by default) and the return receipt K_TEV, the bulky-item extra K_TER and K_EKE, the exchange K_CSE and its return item's K_CSA; the international services the engine builds, A_121_CSG (parcel) priced;
//  - agreement "M1" (domestic, pick-up point "Posta 1") and "N1" (international, anywhere), each
//    with its fee tables: base fee 1500 up to 1000 g, 2500 up to 5000 g (N1: 9000, 12000);
//    K_TER 12 % of the base fee; K_EKE (individual handling, puts the item on the pallet list) 20 %; K_ORZ (storage, every parcel has it) 0; K_LEH (makes M1 usable for call-off lists); K_UVT paid in cash (UV_KP);
//    K_TEV (return receipt) 0;
//  - tracking-number ranges: category 1 (domestic) 1000..1099, category 2 (international)
//    5000..5009, valid from yesterday for a year.
// Dispose deletes the folder. The Logic keeps process-wide state (session, user, settings cache),
// so the tests that use this fixture run one at a time (Collection "Logic" and the assembly
// attribute below: |DataDirectory| is per process).
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using ClsStr1;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Cimiratkitolto.Tests.Logic
{
    public sealed class TesztCeg : IDisposable
    {
        public const string Megallapodas = "M1";
        public const string NemzetkoziMegallapodas = "N1";

        public readonly string Mappa = Path.Combine(Path.GetTempPath(), "ceg_" + Guid.NewGuid().ToString("N"));
        public string Global => Path.Combine(Mappa, "adatbazisok", "Global.dat");
        public string Lokalis => Path.Combine(Mappa, "adatbazisok", "Teszt.dat");

        public TesztCeg()
        {
            Directory.CreateDirectory(Path.Combine(Mappa, "adatbazisok"));
            AppDomain.CurrentDomain.SetData("DataDirectory", Mappa);
            var adatbazisManager = new AdatbazisManager();
            adatbazisManager.CreateNewGlobalDatabase(Global);
            adatbazisManager.CreateNewLocalDatabse(Lokalis, true);
            adatbazisManager.SetLocalDbFileName("Teszt.dat");

            var felhasznalo = new FelhasznaloEntity { Azonosito = "12345678", FelhasznaloNev = "Teszt Kft", AdatFajl = "Teszt.dat", UgyfelKod = "ABC" };
            using (var global = new UnitOfWorkGlobalDb())
            {
                global.Felhasznalok.AddFelhasznalo(felhasznalo);
                global.Commit();
                LockManager.Session = global.SessionRepo.SessionStart();
                global.Commit();
            }
            FelhasznaloEntity.AktualisFelhasznalo = felhasznalo;

            // The engine builds every variant its wizards offer (V_UZL_1..3; V_CSE_1 … V_HAI_1), so each is
            // listed; only A_175_UZL and A_121_CSG have fees.
            foreach (var (szolg, valtozatok) in new[] { ("A_175_UZL", "V_UZL_1,V_UZL_2,V_UZL_3"), ("A_121_CSG", "V_CSG_1"), ("A_122_ECS", "V_CSE_1"), ("A_13_EMS", "V_EMS_1"), ("A_123_EUP", "V_EUP_2"), ("A_125_HAR", "V_HAR_1"), ("A_125_HAI", "V_HAI_1") })
            {
                Sql(Global, "INSERT INTO sclsSzolgaltatas (sSzolgId, sNev, sRovNev, iKezelesiMod, sErtRelacio) VALUES (@p0, @p0, @p1, 2, @p2)", szolg, szolg.Substring(szolg.Length - 3), szolg == "A_175_UZL" ? "B" : "N");
                foreach (var valtozat in valtozatok.Split(','))
                    Sql(Global, "INSERT INTO sclsSzolgValtozat (sValtozatId, sNev, sSzolg, sAlapKSzolg, sValKSzolgok) VALUES (@p0, @p0, @p1, @p3, @p2)", valtozat, szolg, szolg == "A_175_UZL" ? "K_TER,K_ORZ,K_LEH,K_UVT,K_TEV,K_EKE,K_CSE,K_CSA" : "", valtozat == "V_UZL_3" ? "K_INV" : "");
            }
            foreach (var kulonszolg in new[] { "K_TER", "K_ORZ", "K_LEH", "K_UVT", "K_TEV", "K_EKE", "K_INV", "K_CSE", "K_CSA" })
                Sql(Global, "INSERT INTO sclsKulonSzolg (sKSzolgId, sSzolgCsopKod, sNev, sKSzolgKod, sAlapKSzolg, sKizartKSzolgok, sErtRelacio, sCsereKSzolgok, sTartKSzolgok, sCimDijKisero) VALUES (@p0, 'A_175', @p0, @p1, '', '', 'B', '', '', '1')", kulonszolg, kulonszolg.Substring(2));
            Sql(Global, "INSERT INTO sclsTipusXSzolg (sKuldTipus, iHossz, sOrszKod, sSzolg, sEgysRakTip, sErtRelacio) VALUES ('PN', 13, '', 'A_175_UZL', 'CS', 'B'), ('CC', 13, 'HU', 'A_121_CSG', 'CS', 'N')");
            Sql(Global, "INSERT INTO irszam (telepules, irsz, szolg) VALUES ('Budapest', '1011', ''), ('Budapest', '1051', '')");
            Sql(Global, "INSERT INTO Orszagok (objectname, sOrszId, sNev, sCsomVszlt, bShengeni, sNevA) VALUES ('AT', 'AT', 'Ausztria', '1', 1, 'Austria'), ('RS', 'RS', 'Szerbia', '1', 0, 'Serbia'), ('HU', 'HU', 'Magyarország', '1', 1, 'Hungary')");
            // The customs document types (VamDokTipus) an item's documents are checked against: 380 invoice.
            Sql(Global, "INSERT INTO Valasztasok (sLista, sKod, sNev, sRovNev, sParam) VALUES ('VamDokTipus', '380', 'Számla', '', '')");
            Sql(Global, "INSERT INTO Valutak (objectname, sValutanemId, sNev, sTipus, sJel) VALUES ('EUR', 'EUR', 'Euró', 'V', '€')");
            // Address master data for the address checks (CimAdatokManager, a process-wide cache): 1011 Budapest, street type "utca".
            Sql(Global, "INSERT INTO irszam (irsz, telepules, szolg) VALUES ('1011', 'Budapest', ''); INSERT INTO Jellegek (Nev) VALUES ('utca')");

            using (var lokalis = new UnitOfWorkLocalDb())
            {
                var adat = new IrasvedettAdatEntity { FajlNev = "teszt.ugyfelfajl", BetoltesDatuma = DateTime.Now, EloallitasDatuma = DateTime.Now, LetoltesDatuma = DateTime.Now, TorzsadatVerziok = new List<TorzsadatVerziokEntity>() };
                var megallapodas = Verzio(adat, TorzsadatVerzioTipus.Megallapodas, null);
                megallapodas.Megallapodasok = new List<MegallapodasEntity> { new MegallapodasEntity { Azonosito = Megallapodas, TorzsadatVerzio = megallapodas,
                    Felvevohelyek = new List<FelvevohelyEntity> { new FelvevohelyEntity { Nev = "Posta 1", Irsz = "1011" } } } };
                megallapodas.NemzetkoziMegallapodasok = new List<NemzetkoziMegallapodasEntity> { new NemzetkoziMegallapodasEntity { Azonosito = NemzetkoziMegallapodas, IsBarholFelveheto = true, TorzsadatVerzio = megallapodas } };
                megallapodas.Ragszamok = new List<RagszamEntity>
                {
                    new RagszamEntity { Kezdo = 1000, Zaro = 1099, ErvTol = megallapodas.ErvTol, ErvIg = megallapodas.ErvIg, Kategoria = 1, TorzsadatVerzio = megallapodas },
                    new RagszamEntity { Kezdo = 5000, Zaro = 5009, ErvTol = megallapodas.ErvTol, ErvIg = megallapodas.ErvIg, Kategoria = 2, TorzsadatVerzio = megallapodas },
                };
                foreach (var (azon, szolg, sulyok, dijak) in new[] { (Megallapodas, "A_175_UZL", "1000,5000", "1500,2500"), (NemzetkoziMegallapodas, "A_121_CSG", "1000,5000", "9000,12000") })
                {
                    Verzio(adat, TorzsadatVerzioTipus.AlapszolgDij, azon).AlapszolgDijak = new List<sclsAlapszolgDij> { new sclsAlapszolgDij { sSzolg = szolg, sSulyhatarok = sulyok, sDijak = dijak } };
                    Verzio(adat, TorzsadatVerzioTipus.KulonszolgDij, azon).KulonszolgDijak = new List<sclsKulonszolgDij>
                    {
                        new sclsKulonszolgDij { sSzolg = "K_TER", sDijak = "0", sMegallFuggo = "0" },
                        new sclsKulonszolgDij { sSzolg = "K_ORZ", sDijak = "0", sMegallFuggo = "0" },
                        new sclsKulonszolgDij { sSzolg = "K_LEH", sDijak = "0", sMegallFuggo = "1" },
                        new sclsKulonszolgDij { sSzolg = "K_UVT", sBizTipus = "UV_KP", sDijak = "0", sMegallFuggo = "0" },
                        new sclsKulonszolgDij { sSzolg = "K_TEV", sDijak = "0", sMegallFuggo = "0" },
                        new sclsKulonszolgDij { sSzolg = "K_EKE", sDijak = "0", sMegallFuggo = "0" },
                        new sclsKulonszolgDij { sSzolg = "K_INV", sDijak = "0", sMegallFuggo = "0" },
                        new sclsKulonszolgDij { sSzolg = "K_CSE", sDijak = "0", sMegallFuggo = "0" },
                        new sclsKulonszolgDij { sSzolg = "K_CSA", sDijak = "0", sMegallFuggo = "0" },
                    };
                    // K_TER of a business parcel is a share of its base fee: 12 %.
                    Verzio(adat, TorzsadatVerzioTipus.SzorzosDij, azon).SzorzosDijak = new List<sclsSzorzosDij> { new sclsSzorzosDij { sSzolg = "K_TER", sSzolgCsopKod = "", sRelacio = "", sTipus = "", sSzorzando = "ALAPDIJ", dSzorzo = 0.12m },
                        new sclsSzorzosDij { sSzolg = "K_EKE", sSzolgCsopKod = "", sRelacio = "", sTipus = "", sSzorzando = "ALAPDIJ", dSzorzo = 0.2m } };
                    Verzio(adat, TorzsadatVerzioTipus.LepcsosDij, azon).LepcsosDijak = new List<sclsLepcsosDij>();
                }
                // Service conditions: each service allowed without limits ("def"), the extras under the
                // business parcel; domestic ones in relation B, international ones abroad (K).
                Verzio(adat, TorzsadatVerzioTipus.SzolgFelt, null).SzolgFelt = "A_175_UZL,K_TER,K_ORZ,K_LEH,K_UVT,K_TEV,K_EKE,K_INV,K_CSE,K_CSA,A_121_CSG,A_122_ECS,A_13_EMS,A_123_EUP,A_125_HAR,A_125_HAI".Split(',')
                    .Select((szolg, i) => new sclsSzolgFelt { sSzolg = szolg, sSzolgCsopKod = szolg.StartsWith("K_") ? "A_175_UZL" : "", sRelacio = i < 10 ? "B" : "K", sOrszag = "", sFKod1 = "def" }).ToList();
                // The storage times a home- or pallet-delivered (RA) business parcel may have; declared value needed from 40 kg.
                Verzio(adat, TorzsadatVerzioTipus.SzolgParam, null).SzolgParams = new List<sclsSzolgParam> { new sclsSzolgParam { sSzolgId = "A_175_UZL", sSzolgCsopKod = "", sParNev = "orz_ido_HA", sParErtek = "0,5,10" },
                    new sclsSzolgParam { sSzolgId = "A_175_UZL", sSzolgCsopKod = "", sParNev = "orz_ido_RA", sParErtek = "0,5,10" },
                    new sclsSzolgParam { sSzolgId = "K_ENY", sSzolgCsopKod = "A_175", sParNev = "sulytol_kotelezo", sParErtek = "40000" } };
                Verzio(adat, TorzsadatVerzioTipus.AfaKulcs, null).AfaKulcsok = new List<sclsAFAKulcs>();
                lokalis.IrasvedettAdatRepo.AddIrasvedettAdatToLocal(adat);
                lokalis.Commit();
            }
        }

        private static TorzsadatVerziokEntity Verzio(IrasvedettAdatEntity adat, TorzsadatVerzioTipus tipus, string megallAzon)
        {
            var verzio = new TorzsadatVerziokEntity { Torzs = tipus.ToString(), Tipus = (int)tipus, MegallAzon = megallAzon, ErvTol = DateTime.Today.AddDays(-1), ErvIg = DateTime.Today.AddYears(1) };
            adat.TorzsadatVerziok.Add(verzio);
            return verzio;
        }

        /// <summary>Parameterised SQL (@p0, @p1, …) on one of the company's database files; returns the first cell.</summary>
        public static object Sql(string fajl, string sql, params object[] ertekek)
        {
            using (var conn = new SQLiteConnection("Data Source=" + fajl))
            using (var cmd = new SQLiteCommand(sql, conn))
            {
                for (int i = 0; i < ertekek.Length; i++)
                    cmd.Parameters.AddWithValue("@p" + i, ertekek[i]);
                conn.Open();
                return cmd.ExecuteScalar();
            }
        }

        public void Dispose()
        {
            LockManager.Session = null;
            try { Directory.Delete(Mappa, true); } catch (IOException) { }
        }
    }
}
