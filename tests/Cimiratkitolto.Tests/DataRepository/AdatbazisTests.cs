/*
 * Tests the data layer directly against SQLite files. AdatbazisFixture is shared by the Adatbazis
 * collection. It makes a temporary folder, points |DataDirectory| at it, creates Global.dat and
 * Teszt.dat from the templates, and sets the local file name and current user so that the units of
 * work open those files. Every test in AdatbazisTests uses this one pair of databases, so rows
 * added by one test stay visible to the tests after it. The tests compare the created schemas with
 * the SQL template scripts and load every mapped entity set. They also run the local migration and
 * exercise settings, partners, posting lists with archiving, tracking-number ranges and session
 * locks through the repositories.
 */
using System;
using System.Collections.Generic;
using System.Data.Entity;
using System.Data.Entity.Core.Metadata.Edm;
using System.Data.Entity.Infrastructure;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.DataRepository.Migracio;
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using Xunit;

namespace Cimiratkitolto.Tests.DataRepository
{
    /// <summary>
    /// Global.dat and the company's database (Teszt.dat), made from the templates under the folder that
    /// |DataDirectory| points at, where the program keeps them (adatbazisok).
    /// </summary>
    public class AdatbazisFixture : IDisposable
    {
        /// <summary>
        /// A GUID-named folder under the temp path, so each fixture instance starts from an empty
        /// folder.
        /// </summary>
        public readonly string Mappa = Path.Combine(Path.GetTempPath(), "cik_" + Guid.NewGuid().ToString("N"));

        public AdatbazisFixture()
        {
            Directory.CreateDirectory(Path.Combine(Mappa, "adatbazisok"));
            // |DataDirectory| is set before any connection opens, so connection strings that use
            // it resolve into this folder.
            AppDomain.CurrentDomain.SetData("DataDirectory", Mappa);
            var manager = new AdatbazisManager();
            manager.CreateNewGlobalDatabase(Fajl("Global.dat"));
            manager.CreateNewLocalDatabse(Fajl("Teszt.dat"), true);
            // The local context picks its file both from LocalDbFileName and from the current
            // user's data file, so both are set to Teszt.dat.
            Config.Database.LocalDbFileName = "Teszt.dat";
            FelhasznaloEntity.AktualisFelhasznalo = new FelhasznaloEntity { Azonosito = "T1", AdatFajl = "Teszt.dat" };
        }

        /// <summary>
        /// The file SQLite opens for |DataDirectory|\adatbazisok\nev, the form the code names it in.
        /// </summary>
        public static string Fajl(string nev)
        {
            string fajl;
            // Opening a connection makes SQLite resolve |DataDirectory| and report the full path
            // through FileName.
            using (var conn = new SQLiteConnection($@"Data Source=|DataDirectory|\adatbazisok\{nev}"))
            {
                conn.Open();
                fajl = conn.FileName;
            }
            // Opening also created an empty file, which is removed here. The create methods throw
            // on an existing file (see the template test), so callers need the path free.
            File.Delete(fajl);
            return fajl;
        }

        /// <summary>
        /// Runs one query against any file path and returns the first column of the first row, or
        /// null when no row comes back.
        /// </summary>
        public static object Sql(string fajl, string sql)
        {
            using (var conn = new SQLiteConnection("Data Source=" + fajl))
            using (var cmd = new SQLiteCommand(sql, conn))
            {
                conn.Open();
                return cmd.ExecuteScalar();
            }
        }

        public void Dispose()
        {
            // The files can still be held open, so an IOException on delete is ignored and cannot
            // fail the run.
            try { Directory.Delete(Mappa, true); } catch (IOException) { }
        }
    }

    /// <summary>
    /// xUnit gives all classes in the Adatbazis collection one shared AdatbazisFixture instance and
    /// runs them one after another.
    /// </summary>
    [CollectionDefinition("Adatbazis")]
    public class AdatbazisCollection : ICollectionFixture<AdatbazisFixture> { }

    [Collection("Adatbazis")]
    public class AdatbazisTests
    {
        private readonly AdatbazisFixture _db;

        public AdatbazisTests(AdatbazisFixture db)
        {
            _db = db;
        }

        /// <summary>
        /// Builds comparable schema text: the type, name and creation SQL of each object not named
        /// sqlite…, ordered by name, plus the stored Verzio setting, so that equality covers both
        /// the structure and the version.
        /// </summary>
        private static string Sema(SQLiteConnection conn)
        {
            var sorok = new List<string>();
            using (var r = new SQLiteCommand("SELECT type || ' ' || name || ' ' || ifnull(sql, '') FROM sqlite_master WHERE name NOT LIKE 'sqlite%' ORDER BY name", conn).ExecuteReader())
                while (r.Read()) sorok.Add(r.GetString(0));
            return string.Join("\n", sorok) + "\nVerzio " + new SQLiteCommand("SELECT Ertek FROM Beallitasok WHERE Kulcs = 'Verzio'", conn).ExecuteScalar();
        }

        [Fact]
        public void Sablonok_ASemaFajlokbolKeszultek_ANeveketNemIrjakFelul()
        {
            // Walks up from the test binaries to the first folder that contains the DataRepository
            // project, where the SQL templates live.
            var src = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(src.FullName, "Cimiratkitolto.DataRepository")))
                src = src.Parent;
            var manager = new AdatbazisManager();
            // Each create method is paired with the script its result must match; the archive
            // database is checked against Local.sql, the same script as the local one.
            var letrehozok = new (string Sql, Action<string> Letrehoz)[]
            {
                ("Global.sql", manager.CreateNewGlobalDatabase),
                ("Local.sql", f => manager.CreateNewLocalDatabse(f, false)),
                ("Local.sql", manager.CreateNewArchiveDatabase),
            };
            var fajl = "";
            foreach (var (sql, letrehoz) in letrehozok)
            {
                fajl = Path.Combine(_db.Mappa, Guid.NewGuid().ToString("N") + ".dat");
                letrehoz(fajl);
                // The expected schema comes from running the script into an in-memory database, so
                // the script is compared with the file the method created.
                using (var vart = new SQLiteConnection("Data Source=:memory:"))
                using (var kapott = new SQLiteConnection("Data Source=" + fajl))
                {
                    vart.Open();
                    kapott.Open();
                    new SQLiteCommand(File.ReadAllText(Path.Combine(src.FullName, "Cimiratkitolto.DataRepository", "DatabaseTemplates", sql)), vart).ExecuteNonQuery();
                    Assert.Equal(Sema(vart), Sema(kapott));
                }
            }
            // fajl is the last file created above, so both the global and the local create must
            // throw rather than overwrite an existing file.
            Assert.Throws<AdatbazisManager.AdatbazisManagerException>(() => manager.CreateNewGlobalDatabase(fajl));
            Assert.Throws<AdatbazisManager.AdatbazisManagerException>(() => manager.CreateNewLocalDatabse(fajl, false));
        }

        [Fact]
        public void Sablonok_MindenLekepezettTablatEsOszlopotTartalmaznak()
        {
            using (var lokalis = new UnitOfWorkLocalDb())
            using (var global = new UnitOfWorkGlobalDb())
            {
                // _ctx.get() exposes each unit of work's Entity Framework context, so the model
                // metadata can be walked.
                foreach (var ctx in new[] { lokalis._ctx.get(), global._ctx.get() })
                {
                    var metadata = ((IObjectContextAdapter)ctx).ObjectContext.MetadataWorkspace;
                    // Object-space entity types are mapped back to CLR types. Loading each set
                    // runs a query that fails when the template lacks a mapped table or column.
                    var tipusok = (ObjectItemCollection)metadata.GetItemCollection(DataSpace.OSpace);
                    // Sessions live in Global.dat only; the local context's Session set is never read.
                    foreach (var tipus in metadata.GetItems<EntityType>(DataSpace.OSpace).Select(tipusok.GetClrType))
                        if (!(ctx is LocalDataContext && tipus == typeof(SessionEntity)))
                        {
                            var hiba = Record.Exception(() => ctx.Set(tipus).Load());
                            // The message carries the inner exception's text, so a failure shows
                            // which context, entity and SQLite error were involved.
                            Assert.True(hiba == null, ctx.GetType().Name + " " + tipus.Name + ": " + hiba?.InnerException?.Message);
                        }
                }
            }
        }

        [Fact]
        public void LokalisMigracio_ASablonAdatbazisAktualis_EgyRegebbitFrissit()
        {
            // An empty result from the check pass means that no migration is due, because the
            // database just created from the template is already current.
            Assert.Equal("", new MigracioManager("Teszt.dat", "Global.dat").LokalisAdatbazisMigralasa(true));

            var regi = AdatbazisFixture.Fajl("Regi.dat");
            new AdatbazisManager().CreateNewLocalDatabse(regi, true);
            // Lowering the stored version makes the check report needUpdate. The false pass then
            // migrates and returns empty, marks the step's Migracio row with rendben = 1, and a
            // later check is empty again.
            AdatbazisFixture.Sql(regi, "UPDATE Beallitasok SET Ertek = '8.19.4.5' WHERE Kulcs = 'Verzio'");
            var migracio = new MigracioManager("Regi.dat", "Global.dat");
            Assert.Equal("needUpdate", migracio.LokalisAdatbazisMigralasa(true));
            Assert.Equal("", migracio.LokalisAdatbazisMigralasa(false));
            Assert.Equal("1", AdatbazisFixture.Sql(regi, "SELECT rendben FROM Migracio WHERE cel_verzio = '8.19.4.6'"));
            Assert.Equal("", migracio.LokalisAdatbazisMigralasa(true));
            // Versions compare by number: a database at 8.9 still needs the 8.14 and later steps.
            AdatbazisFixture.Sql(regi, "UPDATE Beallitasok SET Ertek = '8.9.0.0' WHERE Kulcs = 'Verzio'");
            // The same manager reports needUpdate again after the version is lowered, so each call
            // reads the stored version afresh.
            Assert.Equal("needUpdate", migracio.LokalisAdatbazisMigralasa(true));
        }

        [Fact]
        public void Felhasznalok_FelvettFelhasznaloListazhato()
        {
            using (var uow = new UnitOfWorkGlobalDb())
            {
                uow.Felhasznalok.AddFelhasznalo(new FelhasznaloEntity { Azonosito = "U2", FelhasznaloNev = "Második", AdatFajl = "U2.dat" });
                uow.Commit();
            }
            using (var uow = new UnitOfWorkGlobalDb())
            {
                // A fresh unit of work finds the user added by the earlier one, and GetFelhasznalo
                // by Id returns its AdatFajl.
                var felhasznalo = uow.Felhasznalok.ListFelhasznalok().Single(f => f.Azonosito == "U2");
                Assert.Equal("U2.dat", uow.Felhasznalok.GetFelhasznalo(felhasznalo.Id).AdatFajl);
            }
        }

        [Fact]
        public void Beallitasok_IrasEsOlvasasTipussal()
        {
            // The global template carries a Verzio setting of its own, readable through GetErtek
            // with a default.
            using (var uow = new UnitOfWorkGlobalDb())
                Assert.Equal("8.25.3.2", uow.Beallitasok.GetErtek("Verzio", ""));
            using (var uow = new UnitOfWorkLocalDb())
            {
                // Keys match without regard to case: the lowercase second write updates the same
                // row, so the read gets 42 and Find sees one row.
                uow.Beallitasok.InsertOrUpdate("TESZT_SZAM", "41");
                uow.Commit();
                uow.Beallitasok.InsertOrUpdate("teszt_szam", "42");
                uow.Commit();
            }
            using (var uow = new UnitOfWorkLocalDb())
            {
                Assert.Equal(42, uow.Beallitasok.GetErtek("TESZT_SZAM", 0));
                // A missing key returns the supplied default.
                Assert.Equal(7, uow.Beallitasok.GetErtek("NINCS_ILYEN", 7));
                Assert.Single(uow.Beallitasok.Find(b => b.Kulcs == "TESZT_SZAM"));
            }
        }

        [Fact]
        public void Partnerek_MentesModositasTorles()
        {
            using (var uow = new UnitOfWorkLocalDb())
            {
                uow.PartnerRepo.SavePartnerEsCimadat(
                    new PartnerEntity { Nev = "Kiss Anna", Email = "anna@example.hu", Telefonszam = "", PartnerKod = "P1", Ugyfeladat1 = "U1", Ugyfeladat2 = "" },
                    new CimekEntity { Irsz = "1011", Telepules = "Budapest", KozteruletNev = "Fő", Jelleg = "utca", Hazszam = "1", KezbesitesiMod = "H", Megnevezes = "Iroda", Megjegyzes = "" },
                    true, true, true);
                uow.Commit();
            }
            long partnerId;
            using (var uow = new UnitOfWorkLocalDb())
            {
                var partner = uow.PartnerRepo.GetPartner_By_PartnerKod("P1");
                partnerId = partner.Id;
                Assert.Equal("U1", partner.Ugyfeladat1);
                // Addresses are looked up by partner id and delivery mode H; the changed house
                // number is written with UpdateCim and Commit.
                var cim = uow.PartnerRepo.GetCimek(partnerId, "H").Single();
                cim.Hazszam = "2";
                uow.PartnerRepo.UpdateCim(cim);
                uow.Commit();
            }
            using (var uow = new UnitOfWorkLocalDb())
            {
                var cimek = uow.PartnerRepo.GetCimek(partnerId, "H").ToList();
                Assert.Equal("2", cimek.Single().Hazszam);
                // The partner's only address is deleted and then partners without any address are
                // removed. No Commit follows, yet the next unit of work finds the partner gone.
                uow.PartnerRepo.DeleteCimekEntites(cimek);
                uow.PartnerRepo.DeleteCimekNelkuliPartnerEntites();
            }
            using (var uow = new UnitOfWorkLocalDb())
                Assert.Null(uow.PartnerRepo.GetPartner_By_Id(partnerId));
        }

        [Fact]
        public void NemzetkoziPartnerek_MentesModositasTorles()
        {
            using (var uow = new UnitOfWorkLocalDb())
            {
                uow.NemzetkoziPartnerRepo.SavePartnerEsCimadat(
                    new NemzetkoziPartnerEntity { Nev = "Jan Novak", Email = "", Telefonszam = "", PartnerKod = "N1", Ugyfeladat1 = "", Ugyfeladat2 = "", SzervezetNev = "", Fax = "" },
                    new NemzetkoziCimekEntity { Irsz = "11000", Telepules = "Praha", Cim = "Na Prikope 1", KezbesitesiMod = "H", Megnevezes = "", Megjegyzes = "", OrszagKod = "CZ" },
                    true, true, true);
                uow.Commit();
            }
            using (var uow = new UnitOfWorkLocalDb())
            {
                var partner = uow.NemzetkoziPartnerRepo.GetPartner_By_PartnerKod("N1");
                partner.SzervezetNev = "Novak s.r.o.";
                // The changed organisation name is written through UpdatePartner and Commit, then
                // read back in a new unit of work.
                uow.NemzetkoziPartnerRepo.UpdatePartner(partner);
                uow.Commit();
            }
            using (var uow = new UnitOfWorkLocalDb())
            {
                var partner = uow.NemzetkoziPartnerRepo.GetPartner_By_PartnerKod("N1");
                Assert.Equal("Novak s.r.o.", partner.SzervezetNev);
                // Deleting the last address and sweeping address-less partners removes the partner
                // within the same unit of work.
                uow.NemzetkoziPartnerRepo.DeleteCimekEntites(uow.NemzetkoziPartnerRepo.GetCimek(partner.Id, "H").ToList());
                uow.NemzetkoziPartnerRepo.DeleteCimekNelkuliPartnerEntites();
                Assert.Null(uow.NemzetkoziPartnerRepo.GetPartner_By_PartnerKod("N1"));
            }
        }

        /// <summary>
        /// An agreement valid from yesterday to ervIg with a range of tracking numbers, loaded the way a customer
        /// file is. Of the ranges valid now, the one ending first is handed out first.
        /// </summary>
        private static void TorzsadatBetoltes(int kezdo, int zaro, DateTime ervIg)
        {
            using (var uow = new UnitOfWorkLocalDb())
            {
                // A version of the agreement type starting yesterday, so it is active today. Its
                // agreement id is made from the range's first number, which keeps the ranges of
                // different calls apart.
                var verzio = new TorzsadatVerziokEntity
                {
                    Torzs = "TA_UGYFELADATOK", Tipus = (int)TorzsadatVerzioTipus.Megallapodas,
                    ErvTol = DateTime.Today.AddDays(-1), ErvIg = ervIg, MegallAzon = "M" + kezdo,
                    Megallapodasok = new List<MegallapodasEntity>(), Ragszamok = new List<RagszamEntity>(),
                };
                verzio.Megallapodasok.Add(new MegallapodasEntity { Azonosito = "M" + kezdo, TorzsadatVerzio = verzio });
                // The range takes the version's validity and category 1, the category that
                // GetAktivRagszam(1) asks for.
                verzio.Ragszamok.Add(new RagszamEntity { Kezdo = kezdo, Zaro = zaro, ErvTol = verzio.ErvTol, ErvIg = verzio.ErvIg, Kategoria = 1, TorzsadatVerzio = verzio });
                var adat = new IrasvedettAdatEntity { FajlNev = "teszt.ugyfelfajl", BetoltesDatuma = DateTime.Now, EloallitasDatuma = DateTime.Now, LetoltesDatuma = DateTime.Now, TorzsadatVerziok = new List<TorzsadatVerziokEntity>() };
                adat.TorzsadatVerziok.Add(verzio);
                // Stored through IrasvedettAdatRepo, the path that a loaded customer file takes.
                uow.IrasvedettAdatRepo.AddIrasvedettAdatToLocal(adat);
                uow.Commit();
            }
        }

        [Fact]
        public void Feladojegyzek_NyitasKuldemenyekZarasArchivalas()
        {
            TorzsadatBetoltes(1000, 1999, DateTime.Today.AddYears(1));
            long jegyzekId;
            using (var uow = new UnitOfWorkLocalDb())
            {
                // First rather than Single: other tests in the shared database may load active
                // agreements too.
                var megallapodas = uow.JegyzekRepo.ListAktivMegallapodasok(DateTime.Now).First(m => m.Azonosito == "M1000");
                var jegyzek = new FeladojegyzekEntity { Nev = "Teszt jegyzék", Nyitas = DateTime.Now, Feladas = DateTime.Now, Allapot = (int)FeladojegyzekAllapot.Nyitott, MegallapodasId = megallapodas.Id };
                uow.JegyzekRepo.AddJegyzek(jegyzek);
                uow.Commit();
                jegyzekId = jegyzek.Id;
            }
            using (var uow = new UnitOfWorkLocalDb())
            {
                // The list just added is returned as the open list.
                var jegyzek = uow.JegyzekRepo.GetNyitottFeladojegyzek(false);
                Assert.Equal(jegyzekId, jegyzek.Id);
                foreach (var nev in new[] { "Első", "Második", "Harmadik" })
                    jegyzek.Kuldemenyek.Add(new KuldemenyEntity { CimzettNev = nev, CimzettIrsz = "1011", Suly = 100, FeladojegyzekId = jegyzek.Id });
                uow.Commit();
            }
            using (var uow = new UnitOfWorkLocalDb())
            {
                var jegyzek = uow.JegyzekRepo.Get(jegyzekId);
                jegyzek.Kuldemenyek.Single(k => k.CimzettNev == "Első").Suly = 250;
                // One of the three shipments is deleted and another gets a new weight; then the
                // list is closed with a closing date ten days back.
                uow.JegyzekRepo.DeleteKuldmenyekFromJegyzek(jegyzek, jegyzek.Kuldemenyek.Where(k => k.CimzettNev == "Harmadik"));
                jegyzek.Allapot = (int)FeladojegyzekAllapot.Lezart;
                jegyzek.Zaras = DateTime.Now.AddDays(-10);
                uow.Commit();
            }

            // The archive name combines arch_ with the fixture user's identifier.
            var archiv = Path.Combine(_db.Mappa, "arch_T1.dat");
            new AdatbazisManager().CreateNewArchiveDatabase(archiv);
            using (var archivUoW = new UnitOfWorkLocalDb(archiv))
            using (var lokalUoW = new UnitOfWorkLocalDb())
            {
                var jegyzek = lokalUoW.JegyzekRepo.GetJegyzekek(FeladojegyzekAllapot.Lezart).Single(j => j.Id == jegyzekId);
                // The copy's shipment list is replaced with clones of the loaded shipments, so the
                // archive context adds its own entities, not the ones the local context tracks.
                var masolat = (FeladojegyzekEntity)jegyzek.Clone();
                lokalUoW.JegyzekRepo.LoadKuldemenyek(jegyzek);
                masolat.Kuldemenyek = jegyzek.Kuldemenyek.Select(k => (KuldemenyEntity)k.Clone()).ToList();
                archivUoW.JegyzekRepo.AddJegyzek(masolat);
                lokalUoW.JegyzekRepo.DeleteKuldmenyekFromJegyzek(jegyzek, jegyzek.Kuldemenyek);
                lokalUoW.JegyzekRepo.DeleteJegyzek(jegyzek);
                // The archive commits first; the local deletes are committed only after the copy
                // has been written.
                archivUoW.Commit();
                lokalUoW.Commit();
            }
            using (var uow = new UnitOfWorkLocalDb())
                Assert.Null(uow.JegyzekRepo.Get(jegyzekId));
            using (var uow = new UnitOfWorkLocalDb(archiv))
            {
                // The date range covers today, when the shipments were recorded; the closing date
                // ten days back does not exclude them.
                var kuldemenyek = uow.KuldemenyRepo.GetKuldemenyekJegyzekekkel(DateTime.Today, DateTime.Today.AddDays(1));
                Assert.Equal(new[] { "Első", "Második" }, kuldemenyek.Select(k => k.CimzettNev).OrderBy(n => n));
                Assert.Equal(250, kuldemenyek.Single(k => k.CimzettNev == "Első").Suly);
            }
        }

        [Fact]
        public void Ragszamok_ATartomanybolSorbanAdjaKi()
        {
            // A range of three numbers ending tomorrow, earlier than the range loaded by the list
            // test, so it is handed out first.
            TorzsadatBetoltes(5001, 5003, DateTime.Today.AddDays(1));
            var kiadott = new List<int>();
            using (var uow = new UnitOfWorkLocalDb())
            {
                var tartomany = uow.Ragszamok.GetAktivRagszam(1);
                // The loop stops once the active range is no longer this one, after 5003 is used,
                // or when no active range is left.
                while (tartomany != null && tartomany.Kezdo == 5001)
                {
                    // Utolso 0 means nothing has been issued yet, so it is set one below Kezdo.
                    // For 5001, Utolso becomes 5000 and then 5001 after the increment.
                    if (tartomany.Utolso == 0) tartomany.Utolso = tartomany.Kezdo - 1;
                    tartomany.Utolso += 1;
                    // Commit runs before the next query, so GetAktivRagszam sees the advanced
                    // Utolso.
                    uow.Commit();
                    kiadott.Add(tartomany.Utolso);
                    tartomany = uow.Ragszamok.GetAktivRagszam(1);
                }
            }
            Assert.Equal(new[] { 5001, 5002, 5003 }, kiadott);
            bool uj = false, hibas = false, frissitett = false;
            // The new range 5003-5100 shares 5003 with the stored 5001-5003, so it is flagged as
            // faulty.
            using (var uow = new UnitOfWorkLocalDb())
                uow.Ragszamok.CheckNewRagszamTartomany(ref uj, ref hibas, ref frissitett, 5003, 5100, DateTime.Today, DateTime.Today.AddYears(1), 1);
            Assert.True(hibas);
            // A new range that encloses the stored one overlaps it as well.
            using (var uow = new UnitOfWorkLocalDb())
                uow.Ragszamok.CheckNewRagszamTartomany(ref uj, ref hibas, ref frissitett, 5000, 5100, DateTime.Today, DateTime.Today.AddYears(1), 1);
            Assert.True(hibas);
        }

        [Fact]
        public void SessionEsLock_KezdesZarolasFeloldasVege()
        {
            SessionEntity session;
            using (var uow = new UnitOfWorkGlobalDb())
            {
                // A session row is started and committed, then LoginUser attaches the user name
                // teszt to it.
                session = uow.SessionRepo.SessionStart();
                uow.Commit();
                Assert.True(uow.SessionRepo.LoginUser(session, "teszt"));
                uow.Commit();
            }
            LockManager.Session = session;
            // Locks are only taken in multi-user mode, so the flag is forced on here.
            LockManager.IsMultiUserEnabled = true; // other tests' settings may have switched it off for the process
            try
            {
                var zar = LockManager.createjegyzekZarasLock(false);
                // While the list-closing lock is held, a second closing lock cannot be acquired;
                // after release, the login lock and a new closing lock both succeed.
                Assert.True(zar.aquire());
                Assert.False(LockManager.createjegyzekZarasLock(false).aquire());
                Assert.True(zar.release());
                var belepes = LockManager.createLoginLock();
                Assert.True(belepes.aquire());
                Assert.True(belepes.release());
                Assert.True(LockManager.createjegyzekZarasLock(false).aquire());
            }
            finally
            {
                // Cleared so that tests running later do not lock under this session.
                LockManager.Session = null;
            }
            using (var uow = new UnitOfWorkGlobalDb())
            {
                Assert.Contains("teszt", uow.SessionRepo.GetBejelentkezettFelhasznalok());
                // The user is listed as logged in until SessionEnd; afterwards the session id
                // appears among the closed sessions.
                uow.SessionRepo.SessionEnd(session.Id);
                uow.Commit();
                Assert.Contains(session.Id, uow.SessionRepo.GetLezartSessions());
            }
        }
    }
}
