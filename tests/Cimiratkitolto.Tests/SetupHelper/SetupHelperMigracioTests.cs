/*
 * Builds a Global.dat for each test from the global template SQL script and runs
 * DatabaseManager.UjVerzioMigracio on it. It then queries the Migracio log and the service tables
 * to see which version steps ran. The constructor walks up from the test's base folder until it
 * finds the Cimiratkitolto.DataRepository folder. If no parent has that folder, dir becomes null
 * and the loop throws.
 */
using System;
using System.Data.SQLite;
using System.IO;
using SetupHelper;
using Xunit;

namespace Cimiratkitolto.Tests.SetupHelper
{
    /// <summary>
    /// The install-time migration of Global.dat (MainWindow.WpfMigracio → DatabaseManager.UjVerzioMigracio) over a
    /// database made from the global template schema (Cimiratkitolto.DataRepository/DatabaseTemplates/Global.sql).
    /// </summary>
    public class SetupHelperMigracioTests : IDisposable
    {
        /// <summary>
        /// The name is unique per instance, and SQLite creates the file on the first open.
        /// </summary>
        private readonly string _globalDb = Path.Combine(Path.GetTempPath(), "shm_" + Guid.NewGuid().ToString("N") + ".dat");

        public SetupHelperMigracioTests()
        {
            var dir = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!Directory.Exists(Path.Combine(dir.FullName, "Cimiratkitolto.DataRepository")))
                dir = dir.Parent;
            // The whole template script is passed as a single command text.
            Sql(File.ReadAllText(Path.Combine(dir.FullName, "Cimiratkitolto.DataRepository", "DatabaseTemplates", "Global.sql")));
        }

        public void Dispose()
        {
            File.Delete(_globalDb);
        }

        private object Sql(string sql)
        {
            using (var conn = new SQLiteConnection("Data Source=" + _globalDb))
            using (var cmd = new SQLiteCommand(sql, conn))
            {
                conn.Open();
                return cmd.ExecuteScalar();
            }
        }

        [Fact]
        public void TemplateDatabase_MigratesWithoutError()
        {
            Assert.Equal("", new DatabaseManager().UjVerzioMigracio(_globalDb));

            // Migracio holds a row per target version, and rendben comes back as the text 1 for a
            // finished step.
            Assert.Equal("1", Sql("SELECT rendben FROM Migracio WHERE cel_verzio = '8.25.3.2'"));
        }

        [Fact]
        public void OlderDatabase_GetsTheChangesFromItsVersionOn()
        {
            Sql("UPDATE Beallitasok SET Ertek = '8.21.0.0' WHERE Kulcs = 'Verzio'");
            Sql("INSERT INTO sclsSzolgaltatas (sSzolgId, sAlapKSzolgok) VALUES ('A_176_1', 'K_ORZ')");
            Sql("INSERT INTO sclsSzolgValtozat (sValtozatId, sAlapKSzolg, sValKSzolgok) VALUES ('V_EUP_2', 'K_ENY', 'K_ENY')");
            Sql("INSERT INTO sclsKulonSzolg (sKSzolgId, sSzolgCsopKod) VALUES ('K_UVT', 'A_121')");

            Assert.Equal("", new DatabaseManager().UjVerzioMigracio(_globalDb));

            Assert.Equal("K_LEZ,K_VNY,K_POT,K_ENY", Sql("SELECT sValKSzolgok FROM sclsSzolgValtozat WHERE sValtozatId = 'V_EUP_2'"));
            Assert.Equal(0L, Sql("SELECT COUNT(*) FROM sclsKulonSzolg WHERE sSzolgCsopKod = 'A_121' AND sKSzolgId = 'K_UVT'"));
            // 7.13.1.25 is older than the database, so it is not run again.
            Assert.Equal("K_ORZ", Sql("SELECT sAlapKSzolgok FROM sclsSzolgaltatas WHERE sSzolgId = 'A_176_1'"));
        }

        [Fact]
        public void Database_7_14_1_7_RunsStep_7_14_1_10()
        {
            Sql("UPDATE Beallitasok SET Ertek = '7.14.1.7' WHERE Kulcs = 'Verzio'");

            Assert.Equal("", new DatabaseManager().UjVerzioMigracio(_globalDb));

            Assert.Equal("1", Sql("SELECT rendben FROM Migracio WHERE cel_verzio = '7.14.1.10'"));
        }
    }
}
