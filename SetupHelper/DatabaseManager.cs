/*
 * Migrates data from SQL Server Compact (.sdf) files into SQLite (.dat) files that start as copies
 * of template databases, and also runs later schema migrations and copies the UTOLSO_RAGSZAM
 * setting and the Ragszamok table between databases. The global path copies the settings, writes
 * one Felhasznalok row per source databases row, and clears active sessions. The local path copies
 * settings, exports partners to CSV, records customer data in _felhasznalok and syncs
 * UTOLSO_RAGSZAM. The global Felhasznalok step reads _felhasznalok, so local migrations on the
 * same instance must run first for their customer codes to be used. Both paths use the same
 * temporary tmpdb.sdf copy, so they must not run at the same time.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlServerCe;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using Telerik.Windows.Zip;

namespace SetupHelper
{
    /// <summary>
    /// Holds one piece of state, _felhasznalok, which is filled during local migrations and read
    /// later by the global one. All other members work only on the file paths and connections
    /// passed to them.
    /// </summary>
    class DatabaseManager
    {
        #region Structs
        /// <summary>
        /// The values DetermineVersion can return; each matches one of the four header codes in its
        /// lookup table.
        /// </summary>
        public enum SQLCEVersion
        { SQLCE20, SQLCE30, SQLCE35, SQLCE40 };
        #endregion
        #region Attributes
        /// <summary>
        /// Keyed by the raw azonosito from irasvedett_adatok. The value pairs ugyfel_kod with
        /// whether kulfadoalany equals "I". It stays null until the first SetFelhasznalok call, so
        /// a global migration run before any local one writes false and NULL for every user.
        /// </summary>
        private Dictionary<string, KeyValuePair<string, bool>> _felhasznalok;
        #endregion

        #region Methods

        /// <summary>
        /// Returns true when either feladojegyzekek or nemzetkozifeladojegyzekek has at least one
        /// row with Allapot=0. A missing file, a missing table or any other failure counts as "no
        /// open rows" for that table, and the method itself never throws. The same connection
        /// serves both queries because ExecuteLiteStringQuery opens and closes it on each call.
        /// </summary>
        public static bool HasNyitottJegyzek(string sDBFile)
        {

            string pFSJ;
            pFSJ = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);

            // Starts false and is only ever set to true, so one matching row in either table is
            // enough.
            bool sBOOL = false;

            try {
                SQLiteConnection conn = new SQLiteConnection(string.Format("Data Source={0}", sDBFile));
                try
                {
                    // A failure here closes the connection in the catch, so the second query can
                    // open it again.
                    DataTable NyitottFeladojegyzekek = ExecuteLiteStringQuery("SELECT * FROM feladojegyzekek WHERE Allapot=0", conn);
                    if (NyitottFeladojegyzekek != null)
                    {
                        if (NyitottFeladojegyzekek.Rows.Count > 0)
                        {
                            sBOOL = true;
                        }
                        NyitottFeladojegyzekek.Dispose();
                        NyitottFeladojegyzekek = null;
                    }
                }
                catch { conn.Close(); }
                // Runs whatever the first query found. Example: feladojegyzekek has no open rows
                // and nemzetkozifeladojegyzekek has one, so the result is true.
                try
                {
                    DataTable NyitottFeladojegyzekek2 = ExecuteLiteStringQuery("SELECT * FROM nemzetkozifeladojegyzekek WHERE Allapot=0", conn);
                    if (NyitottFeladojegyzekek2 != null)
                    {
                        if (NyitottFeladojegyzekek2.Rows.Count > 0)
                        {
                            sBOOL = true;
                        }
                        NyitottFeladojegyzekek2.Dispose();
                        NyitottFeladojegyzekek2 = null;
                    }
                }
                catch { }
                // Reached on both success and failure of the two inner queries, because their
                // exceptions are caught above.
                conn.Close();
                conn.Dispose();
                conn = null;
            }
            catch
            {
            }

            return sBOOL;
        }

        /// <summary>
        /// Copies the UTOLSO_RAGSZAM value from the SQL CE source's beallitasok table into the same
        /// key of the SQLite target. Exceptions propagate to the caller.
        /// </summary>
        public void RagszamSzinkronizalas(string pSourceDbPath, string pTargetDbPath)
        {

            SqlCeConnection ceConn = new SqlCeConnection(String.Format("DataSource={0}", pSourceDbPath));
            SQLiteConnection conn = new SQLiteConnection(string.Format("Data Source={0}", pTargetDbPath));

            DataTable beallitas = ExecuteCeStringQuery("SELECT * FROM beallitasok WHERE kulcs='UTOLSO_RAGSZAM' ", ceConn);

            // Copies only when exactly one source row has the key. Zero rows or duplicates leave
            // the target unchanged. Because the write is an UPDATE, a target with no
            // UTOLSO_RAGSZAM row is also left unchanged.
            if (beallitas != null && beallitas.Rows.Count == 1)
            {
                // A NULL ertek is written as an empty string. The positional parameter binds to
                // the single ? placeholder.
                CreateSqliteCommand("UPDATE beallitasok SET ertek=? WHERE kulcs='UTOLSO_RAGSZAM'", conn, sqliteparam(DbType.String, beallitas.Rows[0].Field<string>("ertek") ?? string.Empty));
            }
        }

        /// <summary>
        /// Appends one line stamped with the local time in the current culture's default format.
        /// When an exception is given, its full ToString (type, message, stack trace) follows on
        /// the next lines. Any I/O error is swallowed so that logging never breaks the caller.
        /// </summary>
        public void Log(string sFile, string sText, Exception ex = null)
        {
            try
            {
                if (ex == null)
                {                    
                    File.AppendAllText(sFile, DateTime.Now.ToString() + ": " + sText + "\r\n");
                }
                else
                {
                    File.AppendAllText(sFile, DateTime.Now.ToString() + ": " + sText + "\r\n" + ex.ToString() + "\r\n");
                }
            }                     
            catch (Exception)
            {
               
            }
        }

        /// <summary>
        /// SQLite-to-SQLite version of the sync, done in two phases that each log their own
        /// failures. First it copies UTOLSO_RAGSZAM as RagszamSzinkronizalas does. Then it replaces
        /// the target's whole Ragszamok table with the source rows. A failure in the first phase
        /// does not stop the second.
        /// </summary>
        public void RagszamSzinkronizalasDAT(string pSourceDbPath, string pTargetDbPath, string _inputPath)
        {
            // Joined with a backslash, so _inputPath must be a Windows folder path without a
            // trailing separator.
            string logPath = _inputPath + "\\RagszamSzinkronizalasDAT.log.txt";
            Log(logPath, "Source db:" + pSourceDbPath);
            Log(logPath, "Target db:" + pTargetDbPath);

            using (SQLiteConnection dbOrigin = new SQLiteConnection(String.Format("Data Source={0}", pSourceDbPath)))
            {
                using (SQLiteConnection dbTarget = new SQLiteConnection(string.Format("Data Source={0}", pTargetDbPath)))
                {
                    try
                    {
                        // ExecuteLiteStringQuery opens and closes dbOrigin itself, so dbOrigin
                        // must be closed at this point.
                        DataTable beallitas = ExecuteLiteStringQuery("SELECT * FROM beallitasok WHERE kulcs='UTOLSO_RAGSZAM' ", dbOrigin);

                        if (beallitas != null && beallitas.Rows.Count == 1)
                        {
                            CreateSqliteCommand("UPDATE beallitasok SET ertek=? WHERE kulcs='UTOLSO_RAGSZAM'", dbTarget, sqliteparam(DbType.String, beallitas.Rows[0].Field<string>("ertek") ?? string.Empty));
                        }
                    }
                    catch(Exception err)
                    {
                        Log(logPath, "A régi metódus szerinti ragszám szinkronizálás nem sikerült!", err);
                        // Closes both connections so that the second phase, which opens them
                        // again, does not start with a connection left open by a failed step.
                        dbOrigin.Close();
                        dbTarget.Close();
                    }

                    try
                    {
                        // The whole source table is loaded into memory before the target is
                        // opened, so source and target are never open together here.
                        DataTable ragszamTbl = ExecuteLiteStringQuery("SELECT * FROM Ragszamok", dbOrigin);

                        if (ragszamTbl != null)
                        {
                            try
                            {
                                // Unlike the helper methods, this opens dbTarget once and keeps it
                                // open for the delete and every insert. The finally block below
                                // closes it.
                                dbTarget.Open();

                                try
                                {
                                    // Runs without a transaction. If it fails, the error is logged
                                    // and the inserts are still attempted against the existing
                                    // rows.
                                    using (SQLiteCommand command = new SQLiteCommand("DELETE FROM Ragszamok", dbTarget))
                                    {
                                        command.ExecuteNonQuery();
                                    }
                                }
                                catch (Exception deleteErr)
                                {
                                    Log(logPath, "A mentésben található ragszámok törlése nem sikerült!", deleteErr);
                                }
                                
                                try
                                {
                                    // Each insert commits on its own. The first failing row ends
                                    // the loop, and rows inserted before it stay in the target.
                                    foreach (DataRow row in ragszamTbl.Rows)
                                    {
                                        // SQLite binds the ? placeholders by position, so the
                                        // order of the Add calls below must match the column list.
                                        // The parameter names serve only to look the parameters
                                        // up.
                                        using (SQLiteCommand command = new SQLiteCommand("INSERT INTO Ragszamok (id,kezdo,zaro,TorzsadatVerzioId,ErvTol,ErvIg,Utolso,Kategoria) VALUES (?,?,?,?,?,?,?,?)", dbTarget))
                                        {
                                            command.Parameters.Add("@id", System.Data.DbType.Int64);
                                            command.Parameters.Add("@kezdo", System.Data.DbType.Int64);
                                            command.Parameters.Add("@zaro", System.Data.DbType.Int64);
                                            command.Parameters.Add("@TorzsadatVerzioId", System.Data.DbType.Int64);
                                            command.Parameters.Add("@ErvTol", System.Data.DbType.DateTime);
                                            command.Parameters.Add("@ErvIg", System.Data.DbType.DateTime);
                                            command.Parameters.Add("@Utolso", System.Data.DbType.Int64);
                                            command.Parameters.Add("@Kategoria", System.Data.DbType.Int64);

                                            // Field<long> and Field<DateTime> throw
                                            // InvalidCastException when a value is NULL or has
                                            // another type. One such row stops the copy through
                                            // the catch below.
                                            command.Parameters["@id"].Value = row.Field<long>("id");
                                            command.Parameters["@kezdo"].Value = row.Field<long>("kezdo");
                                            command.Parameters["@zaro"].Value = row.Field<long>("zaro");
                                            command.Parameters["@TorzsadatVerzioId"].Value = row.Field<long>("TorzsadatVerzioId");
                                            command.Parameters["@ErvTol"].Value = row.Field<DateTime>("ErvTol");
                                            command.Parameters["@ErvIg"].Value = row.Field<DateTime>("ErvIg");
                                            command.Parameters["@Utolso"].Value = row.Field<long>("Utolso");
                                            command.Parameters["@Kategoria"].Value = row.Field<long>("Kategoria");
                                            command.ExecuteNonQuery();
                                        }
                                    }
                                }
                                catch (Exception copyError)
                                {
                                    Log(logPath, "A ragszámok másolása nem sikerült!", copyError);
                                }
                            }
                            catch (Exception openError)
                            {
                                Log(logPath, "A cél adatbázis megnyitása nem sikerült!", openError);
                            }
                            finally
                            {
                                // Close is wrapped separately so that a close error is logged
                                // instead of escaping the finally block.
                                try
                                {
                                    dbTarget.Close();
                                }
                                catch (Exception closeErr)
                                {
                                    Log(logPath, "A cél adatbázis bezerása nem sikerült!", closeErr);
                                }                                
                            }
                        }
                        else
                        {
                            Log(logPath, "Nincsenek importálandó ragszám tarotmányok!", null);
                        }
                    }
                    catch (Exception err2)
                    {
                        Log(logPath, "Új metódus szerinti ragszám szinkronizálás nem sikerült!", err2);
                    }
                }
            }
        }
        

        /// <summary>
        /// Identifies the SQL CE file format by reading a four-byte code from offset 0x10 and
        /// looking it up. An unknown code throws ApplicationException. A file shorter than 20 bytes
        /// makes ReadInt32 throw EndOfStreamException.
        /// </summary>
        public SQLCEVersion DetermineVersion(string filename)
        {
            // SQLCE versions from http://technet.microsoft.com/en-us/library/ms173448.aspx
            Dictionary<Int32, SQLCEVersion> SQLCEVersionLookup = new Dictionary<Int32, SQLCEVersion>() { { 1935762017, SQLCEVersion.SQLCE20 }, { 3004180, SQLCEVersion.SQLCE30 }, { 3505053, SQLCEVersion.SQLCE35 }, { 4000000, SQLCEVersion.SQLCE40 } };

            Int32 versionCode = 0;
            // FileStream(path, FileMode.Open) asks for read/write access, so a read-only or locked
            // file fails to open here.
            using (FileStream stream = new FileStream(filename, FileMode.Open))
            {
                // Version info in Little-Endian Int32 from position 0x10 in file.
                stream.Seek(0x10, SeekOrigin.Begin);
                // BinaryReader always reads little-endian, which matches the stored byte order.
                // Disposing it also closes the stream.
                using (BinaryReader rdr = new BinaryReader(stream))
                {
                    versionCode = rdr.ReadInt32();
                }
            }
            if (SQLCEVersionLookup.ContainsKey(versionCode))
                return SQLCEVersionLookup[versionCode];
            throw new ApplicationException("Unable to determine database file version");
        }

        /// <summary>
        /// Returns the ertek of the first beallitasok row whose key is 'Verzio', or null when no
        /// such row exists. Query errors propagate to UjVerzioMigracio, which catches them.
        /// </summary>
        private string adatbazisSzoftverVerzioLekerdez(string globalDbFilePath)
        {
            string sql = "select ertek from beallitasok where kulcs = 'Verzio'";
            DataTable table = null;
            using (SQLiteConnection conn = new SQLiteConnection(String.Format("Data Source={0}", globalDbFilePath)))
            {
                table = ExecuteLiteStringQuery(sql, conn);
                if (table.Rows.Count > 0)
                {
                    return table.Rows[0].Field<string>("ertek");
                }
                else
                {
                    return null;
                }
            }

        }

        //Ha adatbázis módosítás történik, abban az esetben regisztrálni kell az új IMigracio elemet, a foggvénybe, és be kell állítani a globaldb-beli verzióazonosítóját.
        public string UjVerzioMigracio(string globalDbFilePath)
        {
            // Runs every registered migration in list order. Each one receives the version string
            // read once before any of them ran. The first non-empty string a migration returns
            // ends the chain and becomes the result. An empty string means every migration
            // returned nothing, and any exception is reported as its message instead of being
            // thrown.
            try
            {
                string result;
                // May be null when the settings table has no Verzio row; the null is passed to
                // every migration unchanged.
                string verzioHossz = adatbazisSzoftverVerzioLekerdez(globalDbFilePath);
                List<IMigracio> migraciok = new List<IMigracio>()
                                                        {
                                                            new Migracio_7_13_1_25(globalDbFilePath),
                                                            new Migracio_7_14_1_1(globalDbFilePath),
                                                            new Migracio_7_14_1_6(globalDbFilePath),
                                                            new Migracio_7_14_1_10(globalDbFilePath),
                                                            new Migracio_8_14_1_3(globalDbFilePath),
                                                            new Migracio_8_15_1_1(globalDbFilePath),
                                                            new Migracio_8_15_2_1(globalDbFilePath),
                                                            new Migracio_8_15_2_9(globalDbFilePath),
                                                            new Migracio_8_15_3_2(globalDbFilePath),
                                                            new Migracio_8_15_5_0(globalDbFilePath),
                                                            new Migracio_8_16_1_5(globalDbFilePath),
                                                            new Migracio_8_16_3_4(globalDbFilePath),
                                                            new Migracio_8_17_1_1(globalDbFilePath),
                                                            new Migracio_8_17_1_5(globalDbFilePath),
                                                            new Migracio_8_18_1_5(globalDbFilePath),
                                                            new Migracio_8_18_3_2(globalDbFilePath),
                                                            new Migracio_8_19_1_1(globalDbFilePath),
                                                            new Migracio_8_19_4_1(globalDbFilePath),
                                                            new Migracio_8_20_3_1(globalDbFilePath),
                                                            new Migracio_8_20_4_1(globalDbFilePath),
                                                            new Migracio_8_21_1_1(globalDbFilePath),
                                                            new Migracio_8_21_2_5(globalDbFilePath),
                                                            new Migracio_8_21_4_1(globalDbFilePath),
                                                            new Migracio_8_24_2_3(globalDbFilePath),
                                                            new Migracio_8_25_3_2(globalDbFilePath)
                                                        };
                // The order of the list is the order of execution, so a new migration goes where
                // it must run relative to the others.
                foreach (IMigracio migracio in migraciok)
                {

                    result = migracio.MigraldMagadRa(verzioHossz);
                    if (!string.IsNullOrEmpty(result))
                    {
                        return result;
                    }
                }
                return "";
            }
            catch (Exception ex)
            {
                // Callers receive failures as text and cannot tell an exception message from a
                // string returned by a migration.
                return ex.Message;
            }
        }

        /// <summary>
        /// Opens a new connection from the file path for each call and returns the first column of
        /// the first row, or null when there are no rows. Failures are written through LogEx with
        /// the SQL text and then rethrown unchanged by "throw;". pParams is null only when a caller
        /// passes null explicitly; omitting it gives an empty array.
        /// </summary>
        internal static object execSqliteExecuteScalar(string dbFilePath, string sql, params SQLiteParameter[] pParams)
        {
            Object result = null;
            try
            {
                using (SQLiteConnection conn = new SQLiteConnection(String.Format("Data Source={0}", dbFilePath))) 
                {
                    SQLiteCommand cmd = new SQLiteCommand(sql, conn);
                    if (pParams != null)
                    {
                        cmd.Parameters.AddRange(pParams);
                    }
                    // Opened through the command's own connection. The using block closes it even
                    // when the query throws.
                    cmd.Connection.Open();
                    result = cmd.ExecuteScalar();
                }
            }
            catch (Exception ex)
            {
                LogEx(sql, ex);
                throw;
            }
            return result;
        }
        /// <summary>
        /// Same pattern as execSqliteExecuteScalar, for statements that return no rows: it opens a
        /// connection per call, logs failures together with the SQL, and rethrows them.
        /// </summary>
        internal static void execSqlileCommand(string dbFilePath, string sql, params SQLiteParameter[] pParams)
        {
            try
            {
                using (SQLiteConnection conn = new SQLiteConnection(String.Format("Data Source={0}", dbFilePath)))
                {
                    SQLiteCommand cmd = new SQLiteCommand(sql, conn);
                    if (pParams != null)
                    {
                        cmd.Parameters.AddRange(pParams);
                    }
                    cmd.Connection.Open();
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                LogEx(sql, ex);
                throw;
            }
        }

        /// <summary>
        /// Builds an unnamed parameter, so the position of each parameter in the params array must
        /// follow the order of the ? placeholders.
        /// </summary>
        internal static SQLiteParameter sqliteparam(DbType type, object value)
        {
            return new SQLiteParameter(type, value);
        }

        /// <summary>
        /// Appends to a fixed file at the root of drive C. Each entry is a timestamp plus the
        /// message, then the exception message and, if present, one level of inner exception
        /// message. "hh" is a 12-hour clock without an AM/PM mark, so 14:05 is written as 02:05.
        /// Every error while writing is swallowed.
        /// </summary>
        static private void LogEx(string message, Exception ex)
        {
            try
            {
                using (System.IO.StreamWriter sw = new System.IO.StreamWriter(@"c:\VelraTra.txt", true))
                {
                    sw.WriteLine(DateTime.Now.ToString("yyyy.M.dd hh:mm:ss - ") + message);
                    sw.WriteLine(ex.Message);
                    if (ex.InnerException != null) sw.WriteLine(ex.InnerException.Message);
                }
            }
            catch { }
        }

        #region GLOBAL
        /// <summary>
        /// Formats the FileInfo itself into the connection string; its ToString gives the path it
        /// was created with, which may be relative rather than FullName.
        /// </summary>
        public DataTable GetGlobalBeallitasok(FileInfo pFile)
        {
            SqlCeConnection cn = new SqlCeConnection(String.Format("DataSource={0}", pFile));
            return ExecuteCeStringQuery("Select * from beallitasok", cn);
        }

        /// <summary>
        /// The order matters. The template is copied first so that inserts have tables to go into.
        /// The settings and users are read from a temporary copy of the source. Sessions are closed
        /// last, and then the copy is deleted. If any step throws, the method stops, and the
        /// temporary file and a partly filled Global.dat are left behind.
        /// </summary>
        public void GlobalisAdatbazisMigrialasa(FileInfo pFile)
        {
            //Input mappa létrehozása, ha nem létezik
            if (!Directory.Exists(string.Format(@"{0}\adatbazisok", App.Application.InputPath)))
            {
                Directory.CreateDirectory(string.Format(@"{0}\adatbazisok", App.Application.InputPath));
            }

            string newGlobalDb = string.Format(@"{0}\adatbazisok\Global.dat", App.Application.InputPath);
            string tempGlobalDb = string.Format(@"{0}\tmpdb.sdf", App.Application.TempPath);

            // Overwrite is true, so any existing Global.dat is replaced by a fresh template before
            // data is added.
            File.Copy(string.Format(@"{0}\GlobalDatabaseTemplate.dat", App.Application.TempPath), newGlobalDb, true);
            // Later steps read only this copy and leave pFile itself untouched.
            File.Copy(pFile.FullName, tempGlobalDb, true);

            //Beállítások migrálasa
            this.BeallitasokMigrialasa(tempGlobalDb, newGlobalDb);

            //Adatbázis bejegyzések migrálása
            this.AdatbazisBejegyzesekMigralasa(tempGlobalDb, newGlobalDb);

            //NappZárak lezárása
            this.NyitottSessionokLezarasa(newGlobalDb);

            //tempFile törlése
            File.Delete(tempGlobalDb);
        }

        #endregion

        #region Local
        /// <summary>
        /// Creates the local SQLite file for one SQL CE database and moves its settings into it.
        /// Some of those settings come from a second SQL CE file, euvSettingsPath. Partner export,
        /// user recording and UTOLSO_RAGSZAM sync follow, all reading a temporary copy of the
        /// source. The local file name is the source name with "AF00" removed and ".sdf" replaced
        /// by ".dat"; for example, "AF00123.sdf" becomes "123.dat".
        /// </summary>
        public void LokalisAdatbazisMigrialas(FileInfo pFile, FileInfo euvSettingsPath)
        {
            if (!Directory.Exists(string.Format(@"{0}\adatbazisok", App.Application.InputPath)))
            {
                Directory.CreateDirectory(string.Format(@"{0}\adatbazisok", App.Application.InputPath));
            }
            
            //Helyi adatbázis bejegyzés elkészítése
            string localDatabaseFileName = string.Format(@"{0}\adatbazisok\{1}", App.Application.InputPath, pFile.Name.Replace("AF00", "").Replace(".sdf", ".dat"));
            // The template overwrites any earlier file with the same name.
            File.Copy(string.Format(@"{0}\LocalDatabaseTemplate.dat", App.Application.TempPath), localDatabaseFileName, true);

            // Read before the transaction below, because that transaction only inserts values
            // taken from this table and the local settings.
            DataTable euvBeallitasok = this.GetGlobalBeallitasok(euvSettingsPath);

            string tempLokalisDatabaseFile = string.Format(@"{0}\tmpdb.sdf", App.Application.TempPath);
            // The temporary copy and the .bak copy are both taken before the UPDATE below. Both
            // therefore keep the old erv_veg values, while pFile itself is changed.
            File.Copy(pFile.FullName, tempLokalisDatabaseFile, true);
            File.Copy(pFile.FullName, pFile.FullName.Replace(".sdf", ".bak"), true);

            try
            {
                // Sets erv_veg on every ragszamok row of the original file to the current time
                // minus one day, formatted with the 12-hour "hh". For example, a run at 15:30
                // writes yesterday's date with 03:30:00.
                CreateSqlCeCommand("UPDATE ragszamok SET erv_veg='" + DateTime.Now.AddDays(-1).ToString("yyyy-MM-dd hh:mm:ss") + "'", new SqlCeConnection(String.Format("DataSource={0}", pFile.FullName)));
            }
            catch (Exception ex)
            {
                // Overwrites SH.log in the current working directory with the error and the file
                // path, and the migration carries on.
                System.IO.File.WriteAllText("SH.log", ex.Message + pFile.FullName);

            }

            SqlCeConnection sqlCeConn = new SqlCeConnection(String.Format("DataSource={0}", pFile.FullName));
            // Reads from the original file, which the UPDATE above has already changed. Only the
            // beallitasok table is used here, and the UPDATE does not touch it.
            DataTable tempLokalBeallitasok = ExecuteCeStringQuery("Select * from beallitasok", sqlCeConn);

            SQLiteConnection locConn = new SQLiteConnection(String.Format("Data Source={0}", localDatabaseFileName));
            // The helper runs any statement. This DELETE returns an empty table and clears the
            // template's settings before the inserts.
            ExecuteLiteStringQuery("DELETE FROM beallitasok", locConn);

            try
            {
                // All settings inserts share one transaction. It is committed only after every
                // source row is processed; on an exception it is never committed, so closing the
                // connection discards those inserts.
                locConn.Open();
                string query = "INSERT INTO Beallitasok (Kulcs,Ertek) VALUES (?,?)";
                SQLiteTransaction transaction = locConn.BeginTransaction();
                SQLiteCommand command = new SQLiteCommand(query, locConn, transaction);
                command.Parameters.Add("@Kulcs", System.Data.DbType.String);
                command.Parameters.Add("@Ertek", System.Data.DbType.String);
                // DataTable.Select filters in memory. Only the first match is used, and a NULL or
                // empty ertek skips the insert.
                DataRow[] result = euvBeallitasok.Select("kulcs = 'mentesi_utvonal'");

                if (result != null && result.Count() > 0 && !result[0].IsNull("ertek") && !string.IsNullOrEmpty(result[0].Field<string>("ertek")))
                {
                    command.Parameters["@Kulcs"].Value = "EFJKULD_CELMAPPA";
                    command.Parameters["@Ertek"].Value = result[0].Field<string>("ertek");
                    command.ExecuteNonQuery();
                }

                result = euvBeallitasok.Select("kulcs = 'e-feladojegyzek.tovabbitasimod'");

                if (result != null && result.Count() > 0 && !result[0].IsNull("ertek") && !string.IsNullOrEmpty(result[0].Field<string>("ertek")))
                {
                    command.Parameters["@Kulcs"].Value = "EFJKULD_TIPUS";
                    command.Parameters["@Ertek"].Value = result[0].Field<string>("ertek");
                    command.ExecuteNonQuery();
                }
                // Every row is tested against every mapped key, and keys are upper-cased first, so
                // source keys match case-insensitively. The catch covers one row only, so an error
                // skips the remaining mappings of that row but not the other rows.
                foreach (DataRow row in tempLokalBeallitasok.Rows)
                {
                    try
                    {
                        // One sender address is written under five separate target keys, each with
                        // the same value.
                        if (row["kulcs"].ToString().ToUpper().Equals("UCS_FELADO_EMAIL") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {

                            command.Parameters["@Kulcs"].Value = "EMAIL_FELADOEFJ";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek");
                            command.ExecuteNonQuery();

                            command.Parameters["@Kulcs"].Value = "EMAIL_FELADOHIBAJELZES";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek");
                            command.ExecuteNonQuery();

                            command.Parameters["@Kulcs"].Value = "EMAIL_FELADOSZALLITASRENDELES";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek");
                            command.ExecuteNonQuery();

                            command.Parameters["@Kulcs"].Value = "EMAIL_FELADOTAJEKOZTATO";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek");
                            command.ExecuteNonQuery();

                            command.Parameters["@Kulcs"].Value = "EMAIL_FELADOUGYFELSZOLGALAT";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek");
                            command.ExecuteNonQuery();

                        }
                        if (row["kulcs"].ToString().ToUpper().Equals("IS_MAKE_EJEGYZEK_SILENT") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {

                            command.Parameters["@Kulcs"].Value = "EFJKULD_EFJAUTOKULDES";
                            // Yes/no flags become "True" only when the value, upper-cased, equals
                            // "YES". For example, "yes" gives "True", while "no" or "1" gives
                            // "False".
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek").ToUpper().Equals("YES").ToString();
                            command.ExecuteNonQuery();
                        }
                        if (row["kulcs"].ToString().ToUpper().Equals("CNYOMTATAS_EMAIL") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {

                            command.Parameters["@Kulcs"].Value = "CIBEALL_EMAIL_CIMZETT";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek").ToUpper().Equals("YES").ToString();
                            command.ExecuteNonQuery();
                        }
                        if (row["kulcs"].ToString().ToUpper().Equals("CNYOMTATAS_TEL") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {

                            command.Parameters["@Kulcs"].Value = "CIBEALL_TELEFON_CIMZETT";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek").ToUpper().Equals("YES").ToString();
                            command.ExecuteNonQuery();
                        }
                        if (row["kulcs"].ToString().ToUpper().Equals("CNYOMTATAS_KUA1") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {

                            command.Parameters["@Kulcs"].Value = "CIBEALL_UGYFELADAT1";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek").ToUpper().Equals("YES").ToString();
                            command.ExecuteNonQuery();
                        }
                        if (row["kulcs"].ToString().ToUpper().Equals("CNYOMTATAS_KUA2") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {

                            command.Parameters["@Kulcs"].Value = "CIBEALL_UGYFELADAT2";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek").ToUpper().Equals("YES").ToString();
                            command.ExecuteNonQuery();
                        }

                        if (row["kulcs"].ToString().ToUpper().Equals("CIMIRAT_KEP_PATH") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {

                            command.Parameters["@Kulcs"].Value = "CIBEALL_CIMIRATMENTESIUTVONAL";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek");
                            command.ExecuteNonQuery();
                        }
                        if (row["kulcs"].ToString().ToUpper().Equals("NORMAL_NYOMTATAS_PDF_MENTES") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {

                            command.Parameters["@Kulcs"].Value = "CIBEALL_PDF";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek").ToUpper().Equals("YES").ToString();
                            command.ExecuteNonQuery();
                        }
                        if (row["kulcs"].ToString().ToUpper().Equals("CIMIRAT_AUTOMATIKUS_EMAILKULDES") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {

                            command.Parameters["@Kulcs"].Value = "CIBEALL_EMAILKULDES";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek").ToUpper().Equals("YES").ToString();
                            command.ExecuteNonQuery();
                        }
                        if (row["kulcs"].ToString().ToUpper().Equals("LEFT_ETIKETT_TYPE") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {
                            command.Parameters["@Kulcs"].Value = "CIBEALL_ETIKETTBAL";
                            // Exact, case-sensitive match: KuldAzon gives "1", SzabadSzoveg "2",
                            // DokAzon "3", and anything else "0". For example, "kuldazon" gives
                            // "0".
                            switch (row.Field<String>("ertek"))
                            {
                                case "KuldAzon":
                                    command.Parameters["@Ertek"].Value = "1";
                                    break;
                                case "SzabadSzoveg":
                                    command.Parameters["@Ertek"].Value = "2";

                                    break;
                                case "DokAzon":
                                    command.Parameters["@Ertek"].Value = "3";
                                    break;
                                default:
                                    command.Parameters["@Ertek"].Value = "0";
                                    break;
                            }
                            command.ExecuteNonQuery();
                        }
                        if (row["kulcs"].ToString().ToUpper().Equals("RIGHT_ETIKETT_TYPE") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {

                            command.Parameters["@Kulcs"].Value = "CIBEALL_ETIKETTJOBB";
                            // Uses the same value-to-number table as the left label type above.
                            switch (row.Field<String>("ertek"))
                            {
                                case "KuldAzon":
                                    command.Parameters["@Ertek"].Value = "1";
                                    break;
                                case "SzabadSzoveg":
                                    command.Parameters["@Ertek"].Value = "2";

                                    break;
                                case "DokAzon":
                                    command.Parameters["@Ertek"].Value = "3";
                                    break;
                                default:
                                    command.Parameters["@Ertek"].Value = "0";
                                    break;
                            }
                            command.ExecuteNonQuery();
                        }
                        // Free-text label values are copied verbatim without conversion.
                        if (row["kulcs"].ToString().ToUpper().Equals("LEFT_ETIKETT_TEXT") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {

                            command.Parameters["@Kulcs"].Value = "CIBEALL_ETIKETT_SZOVEGBAL";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek");
                            command.ExecuteNonQuery();
                        }

                        if (row["kulcs"].ToString().ToUpper().Equals("RIGHT_ETIKETT_TEXT") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {

                            command.Parameters["@Kulcs"].Value = "CIBEALL_ETIKETT_SZOVEGJOBB";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek");
                            command.ExecuteNonQuery();
                        }
                    }
                    catch { }
                }
                // Commits every insert made above in one step.
                transaction.Commit();
            }
            catch (Exception exp)
            {
                // Passes the error on after the finally block has closed both connections, so the
                // settings step fails as a whole.
                throw exp;
            }
            finally
            {
                // sqlCeConn was already closed by ExecuteCeStringQuery in the normal case; closing
                // it again does no harm.
                locConn.Close();
                locConn.Dispose();
                sqlCeConn.Close();
                sqlCeConn.Dispose();
            }

            // These three steps all read the temporary copy, which holds the data as it was before
            // the erv_veg update. SetFelhasznalok must run before any global
            // AdatbazisBejegyzesekMigralasa that should use its entry.
            this.PartnerAdatokMigrialasa(tempLokalisDatabaseFile, localDatabaseFileName);
            this.SetFelhasznalok(tempLokalisDatabaseFile);
            this.RagszamSzinkronizalas(tempLokalisDatabaseFile, localDatabaseFileName);
            // Reached only if every step above succeeded; otherwise the temporary copy stays in
            // place.
            File.Delete(tempLokalisDatabaseFile);
        }
        /// <summary>
        /// Records the customer code and the foreign-tax flag for one database, using only the
        /// first row of irasvedett_adatok and the first UCS agreement with a customer code. Both
        /// tables must have rows, or nothing is added. Dictionary.Add throws ArgumentException when
        /// the same azonosito is recorded twice, and a NULL kulfadoalany throws
        /// NullReferenceException.
        /// </summary>
        private void SetFelhasznalok(string pOldDbPath)
        {
            if (_felhasznalok == null) _felhasznalok = new Dictionary<string, KeyValuePair<string, bool>>();

            SqlCeConnection oldCn = new SqlCeConnection(String.Format("DataSource={0}", pOldDbPath));
            DataTable iv_tabla = ExecuteCeStringQuery("Select * from irasvedett_adatok", oldCn);
            DataTable megallapodas_tabla = ExecuteCeStringQuery("Select * from megallapodasok where ugyfel_kod is not null and tipus = 'UCS'", oldCn);
            if (megallapodas_tabla.Rows.Count > 0 && iv_tabla.Rows.Count > 0)
            {
                string azonosito = iv_tabla.Rows[0].Field<String>("azonosito");
                string ugyfel_kod = megallapodas_tabla.Rows[0].Field<String>("ugyfel_kod");
                bool kulfoldi = iv_tabla.Rows[0].Field<String>("kulfadoalany").Equals("I");
                KeyValuePair<string, bool> pair = new KeyValuePair<string, bool>(ugyfel_kod, kulfoldi);
                _felhasznalok.Add(azonosito, pair);
            }
        }

        /// <summary>
        /// Exports every Partnerek row into a semicolon-separated CSV with all fields quoted. The
        /// file goes into the adatbazisok folder and is named after azonosito with "AF00" removed.
        /// Encoding.UTF8 writes a byte-order mark at the start of the file.
        /// </summary>
        private void PartnerAdatokMigrialasa(string pOldDbPath, string pNewDbPath)
        {
            SqlCeConnection oldCn = new SqlCeConnection(String.Format("DataSource={0}", pOldDbPath));
            DataTable iv_tabla = ExecuteCeStringQuery("Select * from irasvedett_adatok", oldCn);
            DataTable partnerek_tabla = ExecuteCeStringQuery("Select * from Partnerek", oldCn);

            StringBuilder oBuilder = new StringBuilder();
            // The sequence number starts at 1 and rises only after a successful row. Example: rows
            // OK, failing, OK give "1", an empty line, then "2".
            int iVan = 1;

            try
            {
                // Thirteen header columns. Some source columns map to other header names, for
                // example telefon to telefonszam and ugyfeladat1 to ugyfeladat_1.
                oBuilder.AppendLine("\"sorszam\";\"nev\";\"telepules\";\"irsz\";\"telefonszam\";\"email\";\"ugyfeladat_1\";\"ugyfeladat_2\";\"partnerkod\";\"kozterulet_nev\";\"kozterulet_jelleg\";\"kozterulet_hsz\";\"cim\"");

                foreach (DataRow row in partnerek_tabla.Rows)
                {
                    StringBuilder oInnerSb = new StringBuilder();
                    try
                    {
                        oInnerSb.Append(String.Format("\"{0}\";", iVan));
                        oInnerSb.Append(this.GetCsvFieldFromRow(row, "nev"));
                        oInnerSb.Append(this.GetCsvFieldFromRow(row, "telepules"));
                        oInnerSb.Append(this.GetCsvFieldFromRow(row, "irsz"));
                        oInnerSb.Append(this.GetCsvFieldFromRow(row, "telefon"));
                        oInnerSb.Append(this.GetCsvFieldFromRow(row, "email"));
                        oInnerSb.Append(this.GetCsvFieldFromRow(row, "ugyfeladat1"));
                        oInnerSb.Append(this.GetCsvFieldFromRow(row, "ugyfeladat2"));
                        oInnerSb.Append(this.GetCsvFieldFromRow(row, "partnerkod"));
                        oInnerSb.Append(this.GetCsvFieldFromRow(row, "kozterulet_nev"));
                        oInnerSb.Append(this.GetCsvFieldFromRow(row, "kozterulet_jelleg"));
                        oInnerSb.Append(this.GetCsvFieldFromRow(row, "kozterulet_hsz"));
                        oInnerSb.Append(this.GetCsvFieldFromRow(row, "cim"));
                        // Every field ends with ";", so this removes the separator after the last
                        // field.
                        oInnerSb.Remove(oInnerSb.Length - 1, 1);
                        iVan++;
                    }
                    catch
                    {
                        // A failed row becomes an empty line instead of being dropped, because
                        // AppendLine still runs.
                        oInnerSb.Clear();
                        oInnerSb.Append(string.Empty);
                    }
                    oBuilder.AppendLine(oInnerSb.ToString());
                }
                // Throws when irasvedett_adatok is empty or azonosito is NULL. The finally block
                // still closes the connection, and no CSV is written.
                string azonosito = iv_tabla.Rows[0].Field<String>("azonosito");
                System.IO.File.WriteAllText(Path.Combine(App.Application.InputPath, "adatbazisok", "__regipartnerek." + azonosito.Replace("AF00", "") + ".csv"), oBuilder.ToString(), Encoding.UTF8);
            }
            finally
            {
                oldCn.Close();
                oldCn.Dispose();
            }
        }
        /// <summary>
        /// Returns the value in quotes followed by ";". A missing column or a NULL value gives an
        /// empty quoted field. Field&lt;string&gt; throws on a non-string column, and the caller's
        /// catch turns that row into an empty line.
        /// </summary>
        string GetCsvFieldFromRow(DataRow pRow, string pCol)
        {
            return String.Format("\"{0}\";", (pRow.Table.Columns.Contains(pCol) && pRow.Field<String>(pCol) != null) ? pRow.Field<String>(pCol) : String.Empty);
        }
        /// <summary>
        /// Copies six SMTP settings under new key names into the global SQLite database in one
        /// transaction. Because the checks form an else-if chain, each source row produces at most
        /// one insert. An exception outside the per-row catch leaves the transaction uncommitted
        /// and propagates after the finally block.
        /// </summary>
        private void BeallitasokMigrialasa(string pOldDbPath, string pNewDbPath)
        {
            SqlCeConnection oldCn = new SqlCeConnection(String.Format("DataSource={0}", pOldDbPath));

            DataTable beallitasokTabla = ExecuteCeStringQuery("Select * from beallitasok", oldCn);

            SQLiteConnection newCn = new SQLiteConnection(String.Format("Data Source={0}", pNewDbPath));

            try
            {
                newCn.Open();
                string query = "INSERT INTO Beallitasok (Kulcs,Ertek) VALUES (?,?)";
                SQLiteTransaction transaction  = newCn.BeginTransaction();
                SQLiteCommand command = new SQLiteCommand(query, newCn, transaction);
                command.Parameters.Add("@Kulcs", System.Data.DbType.String);
                command.Parameters.Add("@Ertek", System.Data.DbType.String);


                // Source keys are upper-cased before comparison, so key case does not matter.
                foreach (DataRow row in beallitasokTabla.Rows)
                {
                    // The per-row catch lets a bad row be skipped while the others continue.
                    try
                    {
                        if (row["kulcs"].ToString().ToUpper().Equals("SMTP_SERVER") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {

                            command.Parameters["@Kulcs"].Value = "SMTP_SERVER_NAME";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek");
                            command.ExecuteNonQuery();
                        }
                        else if (row["kulcs"].ToString().ToUpper().Equals("SMTP_AUTH") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {
                            command.Parameters["@Kulcs"].Value = "SMTP_IS_NEED_AUTH";
                            // Unlike the local migration, the value is not upper-cased here, so
                            // "yes" gives "False" and only "YES" gives "True".
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek").Equals("YES").ToString();
                            command.ExecuteNonQuery();
                        }
                        else if (row["kulcs"].ToString().ToUpper().Equals("SMTP_USER") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {
                            command.Parameters["@Kulcs"].Value = "SMTP_USER_NAME";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek");
                            command.ExecuteNonQuery();
                        }
                        else if (row["kulcs"].ToString().ToUpper().Equals("SMTP_PASS") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {
                            command.Parameters["@Kulcs"].Value = "SMTP_PASSWORD_IMPORT";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek");
                            command.ExecuteNonQuery();
                        }
                        else if (row["kulcs"].ToString().ToUpper().Equals("SMTP_PORT") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {
                            command.Parameters["@Kulcs"].Value = "SMTP_PORT";
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek");
                            command.ExecuteNonQuery();
                        }
                        else if (row["kulcs"].ToString().ToUpper().Equals("SMTP_SSL") && !row.IsNull("ertek") && !string.IsNullOrEmpty(row.Field<string>("ertek")))
                        {
                            command.Parameters["@Kulcs"].Value = "SMTP_IS_SSL_ENABLED";
                            // Uses the same case-sensitive "YES" test as SMTP_AUTH above.
                            command.Parameters["@Ertek"].Value = row.Field<string>("ertek").Equals("YES").ToString();
                            command.ExecuteNonQuery();
                        }
                    }
                    catch { }
                }
                transaction.Commit();
            }
            finally
            {
                newCn.Close();
                newCn.Dispose();
                oldCn.Close();
                oldCn.Dispose();
            }
        }
        
        /// <summary>
        /// Sets IsAktiv=0 on every session row of the new global database. Errors, such as a
        /// missing session table, are ignored.
        /// </summary>
        private void NyitottSessionokLezarasa(string pNewDbPath)
        {
            using (SQLiteConnection conn = new SQLiteConnection(String.Format("Data Source={0}", pNewDbPath)))
            {
                try { ExecuteLiteStringQuery("update session set IsAktiv=0", conn); }
                catch { }
            }
        }
        /// <summary>
        /// Writes one Felhasznalok row for each row of the source databases table, all in one
        /// transaction. The per-row catch rethrows, so the first bad row ends the loop. The outer
        /// catch then swallows the error without committing, so no rows are saved and nothing is
        /// reported.
        /// </summary>
        private void AdatbazisBejegyzesekMigralasa(string pOldDbPath, string pNewDbPath)
        {
            SqlCeConnection oldCn = new SqlCeConnection(String.Format("DataSource={0}", pOldDbPath));

            DataTable adatbazisBejegyzesTabla = ExecuteCeStringQuery("Select * from databases", oldCn);

            SQLiteConnection newCn = new SQLiteConnection(String.Format("Data Source={0}", pNewDbPath));

            try
            {
                string query = "INSERT INTO Felhasznalok (Azonosito,Jelszo,Alapertelmezett,FelhasznaloNev,AdatFajl,KulfoldiAdoAlany,UgyfelKod,UgyfelfajlImportKell,AktivaciosKod) VALUES (?,?,?,?,?,?,?,?,?)";
                newCn.Open();
                SQLiteTransaction transaction = newCn.BeginTransaction();
                SQLiteCommand command = new SQLiteCommand(query, newCn, transaction);
                command.Parameters.Add("@Azonosito", System.Data.DbType.String);
                command.Parameters.Add("@Jelszo", System.Data.DbType.String);
                command.Parameters.Add("@Alapertelmezett", System.Data.DbType.Boolean);
                command.Parameters.Add("@FelhasznaloNev", System.Data.DbType.String);
                command.Parameters.Add("@AdatFajl", System.Data.DbType.String);
                command.Parameters.Add("@KulfoldiAdoAlany", System.Data.DbType.Boolean);
                command.Parameters.Add("@UgyfelKod", System.Data.DbType.String);
                command.Parameters.Add("@UgyfelfajlImportKell", System.Data.DbType.Int32);
                command.Parameters.Add("@AktivaciosKod", System.Data.DbType.String);
                foreach (DataRow row in adatbazisBejegyzesTabla.Rows)
                {
                    try
                    {
                        // The stored Azonosito has "AF00" removed, but the _felhasznalok lookup
                        // below uses the raw column value, which must match the raw keys recorded
                        // by SetFelhasznalok.
                        string azonosito = row.Field<String>("azonosito").Replace("AF00", "");
                        command.Parameters["@Azonosito"].Value = azonosito;
                        // Every migrated user gets the same fixed Jelszo value, and none is marked
                        // as the default.
                        command.Parameters["@Jelszo"].Value = "<DEFAULT_PASSWORD>";
                        command.Parameters["@Alapertelmezett"].Value = false;
                        command.Parameters["@FelhasznaloNev"].Value = row.Field<string>("ceg_nev");
                        // Uses the same replacement rule as the local file name, so "AF00123.sdf"
                        // becomes "123.dat".
                        command.Parameters["@AdatFajl"].Value = row.Field<String>("file_name").Replace("AF00", "").Replace(".sdf", ".dat");
                        // Without a recorded entry, the user is written as not foreign and with a
                        // NULL customer code.
                        if (_felhasznalok != null && _felhasznalok.ContainsKey(row.Field<String>("azonosito")))
                        {
                            command.Parameters["@KulfoldiAdoAlany"].Value = _felhasznalok[row.Field<String>("azonosito")].Value;
                            command.Parameters["@UgyfelKod"].Value = _felhasznalok[row.Field<String>("azonosito")].Key;
                        }
                        else
                        {
                            command.Parameters["@KulfoldiAdoAlany"].Value = false;
                            command.Parameters["@UgyfelKod"].Value = null;
                        }
                        // Every migrated user is flagged with 1. AktivaciosKod is given no value
                        // here.
                        command.Parameters["@UgyfelfajlImportKell"].Value = 1;
                        command.ExecuteNonQuery();
                    }
                    catch(Exception ex) 
                    {
                        throw ex;
                    }
                }
                // Only a loop that finishes without an error reaches the commit.
                transaction.Commit();
            }
            catch 
            {
            }
            finally
            {
                newCn.Close();
                newCn.Dispose();
                oldCn.Close();
                oldCn.Dispose();
            }

        }

        #endregion

        /// <summary>
        /// Opens conn itself, so conn must be closed on entry. CommandBehavior.CloseConnection
        /// closes it once DataTable.Load has read and closed the reader, and the explicit Close
        /// after that does no harm. A query with no rows returns an empty table, never null, and
        /// errors are thrown on to the caller.
        /// </summary>
        private DataTable ExecuteCeStringQuery(string Query, SqlCeConnection conn)
        {
            DataTable resultTable = new DataTable();
            SqlCeCommand comm = new SqlCeCommand(Query, conn);
            comm.CommandText = Query; //set the passed query

            try
            {
                conn.Open();
                SqlCeDataReader reader = comm.ExecuteReader(CommandBehavior.CloseConnection);// close the connection after executing
                resultTable.Load(reader, LoadOption.OverwriteChanges);//fill 
                conn.Close();		//close connection
            }

            catch (Exception ex)
            {
                throw ex;
            }

            return resultTable; //return the result of the query
        }

        /// <summary>
        /// SQLite twin of ExecuteCeStringQuery, with the same open-per-call rule. Other methods
        /// also use it for UPDATE and DELETE statements; those run and return an empty table.
        /// </summary>
        internal static DataTable ExecuteLiteStringQuery(string Query, SQLiteConnection conn)
        {
            DataTable resultTable = new DataTable();
            SQLiteCommand comm = new SQLiteCommand(Query, conn);
            comm.CommandText = Query; //set the passed query

            try
            {
                conn.Open();
                SQLiteDataReader reader = comm.ExecuteReader(CommandBehavior.CloseConnection);// close the connection after executing
                resultTable.Load(reader, LoadOption.OverwriteChanges);//fill 
                conn.Close();		//close connection
            }

            catch (Exception ex)
            {
                throw ex;
            }

            return resultTable; //return the result of the query
        }

        /// <summary>
        /// Opens the connection, runs a statement that returns no rows, and closes the connection
        /// again, so conn must be closed beforehand.
        /// </summary>
        private void CreateSqlCeCommand(string myExecuteQuery, SqlCeConnection conn)
        {
            SqlCeCommand comm = new SqlCeCommand(myExecuteQuery, conn);

            comm.Connection.Open();//open the connection
            comm.ExecuteNonQuery();//execute the query
            comm.Connection.Close(); //close connection
        }
        /// <summary>
        /// Adds the parameters in array order to match the positional ? placeholders, then opens,
        /// runs and closes the connection just as CreateSqlCeCommand does.
        /// </summary>
        private void CreateSqliteCommand(string myExecuteQuery, SQLiteConnection conn, params SQLiteParameter[] pParams)
        {
            SQLiteCommand comm = new SQLiteCommand(myExecuteQuery, conn);
            if (pParams != null)
            {
                comm.Parameters.AddRange(pParams);
            }

            comm.Connection.Open();//open the connection
            comm.ExecuteNonQuery();//execute the query
            comm.Connection.Close(); //close connection
        }
        #endregion

    }
}
