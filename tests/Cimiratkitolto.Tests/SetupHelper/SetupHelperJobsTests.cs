/*
 * Runs SetupHelper's backup, restore, open-list check and SQL CE version check against throwaway
 * folders and SQLite files under a per-instance temp root. Install builds a fake install folder
 * holding a program file and one company database whose tracking numbers stop at 100. Backup runs
 * mode 1 over that folder and returns where the zip should land. Sql opens a new connection for
 * each statement, so tests can change a database between SetupHelper calls. xUnit makes a new
 * instance for each test, so every test gets its own root, and Dispose deletes it.
 */
using System;
using System.Data.SQLite;
using System.IO;
using System.IO.Compression;
using System.Linq;
using SetupHelper;
using Xunit;

namespace Cimiratkitolto.Tests.SetupHelper
{
    /// <summary>
    /// SetupHelper's jobs, called the way MainWindow.Init calls BackUpManager and DatabaseManager for each mode.
    /// The databases hold only the tables the code under test reads (no database templates yet).
    /// </summary>
    public class SetupHelperJobsTests : IDisposable
    {
        private readonly string _root = Path.Combine(Path.GetTempPath(), "sh_" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            if (Directory.Exists(_root))
                Directory.Delete(_root, true);
        }

        private string Dir(string name)
        {
            // CreateDirectory also makes any missing parents and returns an existing folder
            // unchanged, so nested names such as install/adatbazisok work in any order.
            return Directory.CreateDirectory(Path.Combine(_root, name)).FullName;
        }

        /// <summary>
        /// Values bind to the ? placeholders in order. ExecuteScalar returns the first column of
        /// the first row, or null for statements that return no rows. SQLite creates the file on
        /// the first open.
        /// </summary>
        private static object Sql(string dbFile, string sql, params object[] values)
        {
            using (var conn = new SQLiteConnection("Data Source=" + dbFile))
            using (var cmd = new SQLiteCommand(sql, conn))
            {
                foreach (var v in values)
                    cmd.Parameters.Add(new SQLiteParameter { Value = v });
                conn.Open();
                return cmd.ExecuteScalar();
            }
        }

        /// <summary>An install folder with one company database that has given out tracking numbers up to 100.</summary>
        private string Install()
        {
            var install = Dir("install");
            File.WriteAllText(Path.Combine(install, "Cimiratkitolto.exe"), "program");
            var db = Path.Combine(Dir("install/adatbazisok"), "123.dat");
            Sql(db, "CREATE TABLE Beallitasok (Kulcs TEXT PRIMARY KEY, Ertek TEXT)");
            Sql(db, "CREATE TABLE Ragszamok (id INTEGER PRIMARY KEY, kezdo INTEGER, zaro INTEGER, TorzsadatVerzioId INTEGER, ErvTol DATETIME, ErvIg DATETIME, Utolso INTEGER, Kategoria INTEGER)");
            Sql(db, "INSERT INTO Beallitasok VALUES ('UTOLSO_RAGSZAM', '100'), ('CIBEALL_PDF', 'False')");
            // The range 1 to 1000 is valid from 2024 to 2030. Its last used number, Utolso,
            // matches UTOLSO_RAGSZAM, and both are 100.
            Sql(db, "INSERT INTO Ragszamok VALUES (1, 1, 1000, 1, ?, ?, 100, 0)", new DateTime(2024, 1, 1), new DateTime(2030, 1, 1));
            return install;
        }

        private static string Backup(string install, string temp)
        {
            // Mode 1: MainWindow.BiztonsagiMasolatKesszitese with the GUI's arguments (install, install\USER\BACKUP, temp).
            var backUpLocation = $"{temp}\\Cimiratkitolto_backup";
            Directory.CreateDirectory(backUpLocation);
            // The backup folder is made before the manager runs, matching the GUI's mode 1 call.
            new BackUpManager(install, $@"{install}\USER\BACKUP", backUpLocation).CreateBackUp(true);
            return Path.Combine(install, "USER", "BACKUP", "Cimiratkitolto_backup.zip");
        }

        [Fact]
        public void Mode1_Backup_ZipsTheInstallFolder()
        {
            var install = Install();
            // The downloaded updates are left out of the backup.
            File.WriteAllText(Path.Combine(Dir("install/updates"), "frissites.zip"), "update");

            var zipFile = Backup(install, Dir("temp"));

            // Names are sorted ordinally with any leading slash trimmed, so the zip must hold
            // exactly these two entries. Neither the updates folder nor the USER folder that
            // receives the zip is in it.
            using (var zip = new ZipArchive(File.OpenRead(zipFile)))
                Assert.Equal(new[] { "Cimiratkitolto.exe", "adatbazisok/123.dat" },
                    zip.Entries.Select(e => e.FullName.TrimStart('/')).OrderBy(n => n, StringComparer.Ordinal));
        }

        [Fact]
        public void Mode2_Restore_BringsBackTheBackupButKeepsTrackingNumbersUsedSince()
        {
            var install = Install();
            var temp = Dir("temp");
            Backup(install, temp);
            var db = Path.Combine(install, "adatbazisok", "123.dat");
            // After the backup, both counters move from 100 to 150, the PDF setting changes and a
            // new file appears, so the restore can be checked item by item.
            Sql(db, "UPDATE Beallitasok SET Ertek = '150' WHERE Kulcs = 'UTOLSO_RAGSZAM'");
            Sql(db, "UPDATE Beallitasok SET Ertek = 'True' WHERE Kulcs = 'CIBEALL_PDF'");
            Sql(db, "UPDATE Ragszamok SET Utolso = 150");
            File.WriteAllText(Path.Combine(install, "later.txt"), "made after the backup");

            // Mode 2: MainWindow.BiztonsagiMasolatVisszaallitasa (output empty, temp\Cimiratkitolto_backup).
            new BackUpManager(install, string.Empty, $"{temp}\\Cimiratkitolto_backup").Restore();

            // The setting returns to its backed-up False, while both tracking-number counters keep
            // 150 instead of falling back to 100, so numbers handed out since the backup are not
            // issued again. Utolso comes back as a long because SQLite integers are 64-bit.
            Assert.Equal("False", Sql(db, "SELECT Ertek FROM Beallitasok WHERE Kulcs = 'CIBEALL_PDF'"));
            Assert.Equal("150", Sql(db, "SELECT Ertek FROM Beallitasok WHERE Kulcs = 'UTOLSO_RAGSZAM'"));
            Assert.Equal(150L, Sql(db, "SELECT Utolso FROM Ragszamok WHERE id = 1"));
            // Once Restore returns, files made after the backup are gone and the _RESTORE folder
            // beside the install folder no longer exists.
            Assert.False(File.Exists(Path.Combine(install, "later.txt")));
            Assert.False(Directory.Exists(install + "_RESTORE"));
        }

        [Fact]
        public void Mode5_OpenListCheck_FindsAnOpenDomesticOrInternationalList()
        {
            var db = Path.Combine(Dir("adatbazisok"), "123.dat");
            Sql(db, "CREATE TABLE feladojegyzekek (Id INTEGER PRIMARY KEY, Allapot INTEGER)");
            // Allapot 1 is a closed list here, while Allapot 0 below counts as open.
            Sql(db, "INSERT INTO feladojegyzekek (Allapot) VALUES (1)");

            // A closed list and no international table: the check gives exit code 0.
            Assert.False(DatabaseManager.HasNyitottJegyzek(db));

            // No domestic table: the international one is still checked.
            var nemzetkozi = Path.Combine(Dir("nemzetkozi"), "124.dat");
            Sql(nemzetkozi, "CREATE TABLE nemzetkozifeladojegyzekek (Id INTEGER PRIMARY KEY, Allapot INTEGER)");
            Sql(nemzetkozi, "INSERT INTO nemzetkozifeladojegyzekek (Allapot) VALUES (0)");
            Assert.True(DatabaseManager.HasNyitottJegyzek(nemzetkozi));

            // Once the first database also has an open international list, the check turns true,
            // so an open list in either table is enough.
            Sql(db, "CREATE TABLE nemzetkozifeladojegyzekek (Id INTEGER PRIMARY KEY, Allapot INTEGER)");
            Sql(db, "INSERT INTO nemzetkozifeladojegyzekek (Allapot) VALUES (0)");
            Assert.True(DatabaseManager.HasNyitottJegyzek(db));
        }

        [Fact]
        public void SqlCeMigration_ReportsThatTheOldFormatCannotBeRead()
        {
            // An SQL CE 3.5 file: the version code sits at offset 0x10.
            var sdf = Path.Combine(Dir("backup"), "euv_settings.sdf");
            // A 64-byte file whose only content is the version code, written in the machine's byte
            // order at offset 0x10.
            var header = new byte[64];
            BitConverter.GetBytes(3505053).CopyTo(header, 0x10);
            File.WriteAllBytes(sdf, header);
            var dbManager = new DatabaseManager();

            // Win32CikMigracio converts only SQL CE 3.5 files; the first thing each conversion reads is euv_settings.sdf.
            Assert.Equal(DatabaseManager.SQLCEVersion.SQLCE35, dbManager.DetermineVersion(sdf));
            // The version is detected from the header, but reading settings from the file throws
            // NotSupportedException.
            var ex = Assert.Throws<NotSupportedException>(() => dbManager.GetGlobalBeallitasok(new FileInfo(sdf)));
            Assert.Contains("can't be read here", ex.Message);
        }
    }
}
