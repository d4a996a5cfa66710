/*
 * Replays the program's startup, login and password-change steps through the Logic layer in the
 * order the GUI calls them, and checks the state each step leaves in Global.dat, the exe
 * configuration and the session singletons. UjFolyamat resets the SessionManager and
 * DesktopIdManager singletons by reflection, so a test begins and ends as if in a new process;
 * each test also does this in its finally block. CegJelszoval gives Belepes a test company with a
 * chosen stored password and an open, still anonymous session. Belepes performs the login window's
 * password check and then the database work that follows a successful login. On a wrong password
 * it returns false before any user or session state is set.
 */
using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Reflection;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic;
using Cimiratkitolto.Model;
using Cimiratkitolto.Tests.Logic;
using Xunit;

namespace Cimiratkitolto.Tests.BelepesBeallitasokKereses
{
    /// <summary>
    /// A1 (App.OnStartup), A2 (LoginViewModel.Login, then App.LoginSuccessful) and A5 (ucJelszoViewModel,
    /// ChangePasswordDialogModel): the Logic calls in the order the GUI makes them.
    /// </summary>
    [Collection("Logic")]
    public class IndulasBelepesTests
    {
        /// <summary>A new process: the session and desktop-id singletons start empty.</summary>
        internal static void UjFolyamat()
        {
            // Sets the singleton's private session field to null by reflection, so the next
            // StartSession starts from no session, as at process start.
            typeof(SessionManager).GetField("_CurrentSession", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(SessionManager.Instance, null);
            // Marks the desktop-id manager as not initialized, so the next GetDesktopId runs its
            // initialization again instead of keeping state from an earlier test.
            typeof(DesktopIdManager).GetField("IsInitialized", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(DesktopIdManager.Instance, false);
        }

        [Fact]
        public void A1_ElsoIndulas_GlobalDatEsMunkamenet()
        {
            // The program's own |DataDirectory|: the install folder.
            AppDomain.CurrentDomain.SetData("DataDirectory", null);
            // Deleting the install folder's database directory makes this a true first start:
            // Global.dat has to be created by the startup check below rather than found.
            string dbFolder = $@"{Infrastructure.ApplicationInstallPath}\adatbazisok";
            if (Directory.Exists(dbFolder)) Directory.Delete(dbFolder, true);
            // The singletons are reset after the delete, so no session or desktop id from a
            // previous test carries over.
            UjFolyamat();
            try
            {
                // GlobalDbEllenorzes
                if (!Directory.Exists(dbFolder)) Directory.CreateDirectory(dbFolder);
                // The startup check creates the global database only when it is missing, which is
                // the case here after the delete above.
                if (File.Exists($@"{dbFolder}\Global.dat") == false)
                    new AdatbazisManager().CreateNewGlobalDatabase($@"{dbFolder}\Global.dat");
                // The desktop id is read before the session starts. The asserts below expect the
                // same value in Global.dat's DESKTOPID setting and in the exe configuration's
                // appSettings, and expect it to parse as a GUID.
                string desktopId = DesktopIdManager.GetDesktopId();
                // A non-null result is the session lock; null would mean the start was refused.
                var sessionLock = SessionManager.Instance.StartSession();
                bool multiUser;
                // IS_MULTI_USER falls back to false when the setting is absent, as it is in a
                // newly created Global.dat.
                using (var global = new UnitOfWorkGlobalDb())
                    multiUser = global.Beallitasok.GetErtek<bool>("IS_MULTI_USER", false);

                Assert.True(File.Exists(Path.Combine(Infrastructure.ApplicationInstallPath, "adatbazisok", "Global.dat")));
                Assert.NotNull(sessionLock);
                // The startup refusal rule: another logged-in user blocks the start only when
                // multi-user mode is off, so on a first start the whole expression must be false.
                Assert.False(SessionManager.Instance.VanMasBejelentkezettFelhasznalo() && !multiUser);
                using (var global = new UnitOfWorkGlobalDb())
                    Assert.Equal(desktopId, global.Beallitasok.GetErtek<string>("DESKTOPID", null));
                Assert.Equal(desktopId, ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings["DESKTOPID"].Value);
                Assert.True(Guid.TryParse(desktopId, out _));
                // A second start in the same process is refused (FUNKCIO_LOCKOLT).
                Assert.Null(SessionManager.Instance.StartSession());
                // Only ending the session lets VanMasBejelentkezettFelhasznalo report false and
                // lets a later StartSession in the same process succeed.
                SessionManager.Instance.EndSession();
                Assert.False(SessionManager.Instance.VanMasBejelentkezettFelhasznalo());
                // Once ended, a new session starts in the same process.
                Assert.NotNull(SessionManager.Instance.StartSession());
                SessionManager.Instance.EndSession();
            }
            finally
            {
                // Clears the session from LockManager, so later tests do not take locks under this
                // test's session.
                LockManager.Session = null;
                UjFolyamat();
                // The folder can still be held open at this point, so an IOException on delete is
                // ignored and cannot fail the test after its asserts.
                try { Directory.Delete(dbFolder, true); } catch (IOException) { }
            }
        }

        /// <summary>
        /// LoginViewModel's constructor (NYELV), Felhasznalok, Login(password); on success App.LoginSuccessful:
        /// SetLocalDbFileName, LoginUser, Migracio(true) → Migracio(false) → VerzioRegisztralasAdatbazisba.
        /// </summary>
        private static bool Belepes(string jelszo)
        {
            // NYELV defaults to hu-HU and is written back before the password is checked, so even
            // a refused login leaves the setting stored in Global.dat.
            string culture;
            using (var db = new UnitOfWorkGlobalDb())
                culture = db.Beallitasok.GetErtek("NYELV", "hu-HU");
            var manager = new FelhasznalokManager();
            var felhasznalok = manager.ListFelhasznalok();
            // The user flagged as default is preselected, and with none flagged the first listed
            // user is used. First throws on an empty list.
            var kivalasztott = felhasznalok.FirstOrDefault(f => f.Alapertelmezett) ?? felhasznalok.First();

            using (var unofWork = new UnitOfWorkGlobalDb())
            {
                unofWork.Beallitasok.InsertOrUpdate("NYELV", culture);
                unofWork.Commit();
            }
            // Exact, case-sensitive string comparison: case and trailing spaces both count, which
            // is why A2 refuses "TITOK" and "titok ".
            if (kivalasztott.Jelszo != jelszo)
                return false;
            // The current user is set and saved only after a match, so a wrong password leaves
            // AktualisFelhasznalo as CegJelszoval left it (null).
            FelhasznaloEntity.AktualisFelhasznalo = kivalasztott;
            manager.Save();

            // The company's local database file is selected before LoginUser and the migrations,
            // because they run against that file.
            new AdatbazisManager().SetLocalDbFileName(Cimiratkitolto.Logic.Application.Current.LokalisAdatbazisFajl);
            Assert.True(SessionManager.Instance.LoginUser(FelhasznaloEntity.AktualisFelhasznalo.FelhasznaloNev));
            // Migracio(true) only checks. A non-empty result means an update is due;
            // Migracio(false) then performs it and must return empty, and only then is the version
            // registered.
            if (!string.IsNullOrEmpty(Cimiratkitolto.Logic.Application.Current.Migracio(true)))
            {
                Assert.Equal("", Cimiratkitolto.Logic.Application.Current.Migracio(false));
                Cimiratkitolto.Logic.Application.Current.VerzioRegisztralasAdatbazisba();
            }
            return true;
        }

        private static TesztCeg CegJelszoval(string jelszo)
        {
            var ceg = new TesztCeg();
            // Writes the password into every row of the company's Felhasznalok table.
            TesztCeg.Sql(ceg.Global, "UPDATE Felhasznalok SET Jelszo = @p0", jelszo);
            // Clearing the current user and resetting the singletons before StartSession gives
            // each test a freshly started program with an open session and no logged-in user.
            FelhasznaloEntity.AktualisFelhasznalo = null;
            UjFolyamat();
            Assert.NotNull(SessionManager.Instance.StartSession());
            return ceg;
        }

        [Fact]
        public void A2_BelepesTaroltJelszoval_FelhasznaloEsMunkamenet()
        {
            using (var ceg = CegJelszoval("titok"))
            {
                try
                {
                    Assert.True(Belepes("titok"));

                    Assert.Equal("12345678", FelhasznaloEntity.AktualisFelhasznalo.Azonosito);
                    // LoginUser attaches the user name to the current session, and that name is
                    // also listed among the logged-in users.
                    Assert.Equal("Teszt Kft", SessionManager.Instance.CurrentSession.UserName);
                    Assert.Contains("Teszt Kft", SessionManager.Instance.GetBejelentkezettFelhasznalok());
                    Assert.Equal("hu-HU", TesztCeg.Sql(ceg.Global, "SELECT Ertek FROM Beallitasok WHERE Kulcs = 'NYELV'"));
                    // Behind the login the activation gate stands: no code is stored, so the program asks for one.
                    Assert.False(new ActivationCodeManager().VanAktivaciosKod);
                }
                finally { SessionManager.Instance.EndSession(); UjFolyamat(); }
            }
        }

        [Fact]
        public void A2_RosszJelszo_HaromszorIsElutasitva()
        {
            using (var ceg = CegJelszoval("titok"))
            {
                try
                {
                    // LoginWindow counts the refusals and shuts down after the third.
                    Assert.Equal(new[] { false, false, false }, new[] { "", "TITOK", "titok " }.Select(Belepes).ToArray());
                    Assert.Null(FelhasznaloEntity.AktualisFelhasznalo);
                    // The session from CegJelszoval keeps no user name, because LoginUser is never
                    // reached after a refused password.
                    Assert.Null(SessionManager.Instance.CurrentSession.UserName);
                }
                finally { SessionManager.Instance.EndSession(); UjFolyamat(); }
            }
        }

        [Fact]
        public void A5_JelszoModositas_AzUjJelszovalLehetBelepni()
        {
            using (var ceg = CegJelszoval("regi"))
            {
                try
                {
                    Assert.True(Belepes("regi"));
                    // ucJelszoViewModel: App.ReloadAktualisFelhasznalo, PWRegiOK, SaveExecute.
                    FelhasznaloEntity.AktualisFelhasznalo = new FelhasznalokManager().GetFelhasznalo(FelhasznaloEntity.AktualisFelhasznalo.Id);
                    Assert.Equal("regi", new FelhasznalokManager().GetFelhasznalo(FelhasznaloEntity.AktualisFelhasznalo.Id).Jelszo);
                    var felhasznalokManager = new FelhasznalokManager();
                    // The new password is set on an entity fetched by a separate manager, and that
                    // same manager's Save writes it. The row check after it reads the table
                    // directly.
                    felhasznalokManager.GetFelhasznalo(FelhasznaloEntity.AktualisFelhasznalo.Id).Jelszo = "uj123";
                    felhasznalokManager.Save();

                    Assert.Equal("uj123", TesztCeg.Sql(ceg.Global, "SELECT Jelszo FROM Felhasznalok"));
                    // Once the change is saved, the old password is refused and the new one is
                    // accepted.
                    Assert.False(Belepes("regi"));
                    Assert.True(Belepes("uj123"));
                }
                finally { SessionManager.Instance.EndSession(); UjFolyamat(); }
            }
        }

        [Fact]
        public void A5_SzervizJelszoval_AKivalasztottCegJelszavaModosul()
        {
            using (var ceg = CegJelszoval("elfelejtett"))
            {
                try
                {
                    // ChangePasswordDialogModel.ModifyCommandExecute for the company picked on the login window.
                    var felhasznalo = new FelhasznalokManager().ListFelhasznalok().Single();
                    // The listed copy and the entity of this second manager both get the new
                    // password, but only felhasznalokManager.Save writes it to Global.dat.
                    var felhasznalokManager = new FelhasznalokManager();
                    felhasznalokManager.GetFelhasznalo(felhasznalo.Id).Jelszo = "friss";
                    felhasznalo.Jelszo = "friss";
                    felhasznalokManager.Save();

                    Assert.True(Belepes("friss"));
                }
                finally { SessionManager.Instance.EndSession(); UjFolyamat(); }
            }
        }
    }
}
