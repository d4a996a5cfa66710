/*
 * Runs one versioned schema change against a local SQLite database and records each attempt as a
 * row in that database's Migracio table. MigraldMagadRa creates the Migracio table if needed. It
 * skips the change when the database's version is newer than CelVerzio, or when the newest row for
 * CelVerzio reports success. Otherwise it calls the subclass's Migralj and stores the outcome
 * through MigracioVege. Each helper opens its own connection from the stored path, so consecutive
 * statements share no transaction.
 */
using System;
using System.Data;
using System.Data.SQLite;
using System.Linq;
using System.Transactions;
using Cimiratkitolto.DataRepository.Common;

namespace Cimiratkitolto.DataRepository.Migracio
{
    abstract class MigracioBase : IMigracio
    {
        protected readonly string _localDbFilePath;

        public MigracioBase(string localDbFilePath)
        {
            _localDbFilePath = localDbFilePath;
        }

        /// <summary>
        /// Returns an empty string when the migration is skipped or succeeds, "needUpdate" in test
        /// mode when it is pending, and an error text otherwise. It does not throw, because the
        /// outer catch turns any failure into its message.
        /// </summary>
        public string MigraldMagadRa(string erreAVerziora, bool testOnly)
        {
            try
            {
                MigracioElokeszulet();

                if (VerzioOsszehasonlit(CelVerzio, erreAVerziora) < 0)
                    return "";                  //A cél verzió kisebb mint, ami erre a gépre vonatkozik nem kér migrálást

                //ellenőrizzük, hogy eddig elkészült-e vagy sem a migráció
                Tuple<bool, DateTime> migracioBoolean = migracioLekerdez(CelVerzio);
                // Only the newest row counts. A newest row with rendben 0 lets the migration run
                // again, and one with rendben 1 skips it.
                if (migracioBoolean != null && migracioBoolean.Item1)
                    return "";

                // Test mode still creates the Migracio table above, but it runs nothing and
                // records no row.
                if (testOnly)
                    return "needUpdate";

                string migracioHibaSzoveg;
                try
                {
                    migracioHibaSzoveg = Migralj();
                }
                catch (Exception e)
                {
                    migracioHibaSzoveg = e.Message;
                }
                return MigracioVege(migracioHibaSzoveg);
            }
            catch (Exception e)
            {
                return e.Message;
            }
        }  
        abstract protected string Migralj(); 

        /// <summary>
        /// Compares numerically when both strings parse as System.Version, so "8.10" follows "8.9".
        /// Otherwise it falls back to a string comparison, in which "8.10" sorts before "8.9".
        /// </summary>
        private static int VerzioOsszehasonlit(string a, string b)
        {
            Version va, vb;
            if (Version.TryParse(a, out va) && Version.TryParse(b, out vb))
                return va.CompareTo(vb);
            return a.CompareTo(b);
        }

        private void MigracioElokeszulet()
        {
            execSqliteCommand(false, @"CREATE TABLE if not exists Migracio ( 
                Id                INTEGER          PRIMARY KEY AUTOINCREMENT
                                                   NOT NULL,
                cel_verzio        NVARCHAR( 100 )  COLLATE NOCASE,
	            mikor		      DATETIME,
                rendben		      NVARCHAR( 1 )  COLLATE NOCASE,
                hiba              NVARCHAR( 1024000 ) 
	            )");
        }

        /// <summary>
        /// Returns null when no row exists for the version. Errors are logged and rethrown to the
        /// outer catch of MigraldMagadRa.
        /// </summary>
        private Tuple<bool, DateTime> migracioLekerdez(string verzio)
        {
            AdatbazisManager mng = new AdatbazisManager();
            var sql = String.Format("select cel_verzio, mikor, rendben, hiba from migracio where cel_verzio = '{0}' order by mikor desc", verzio);
            try
            {
                using (var conn = mng.GetConnection(_localDbFilePath))
                {
                    conn.Open();
                    DataTable res = mng.ExecuteStringQuery(sql , conn);
                    // rendben is declared NVARCHAR, so the integer 1 inserted by MigracioVege is
                    // stored as the text "1" that this comparison expects.
                    if (res.Rows.Count > 0)
                        return Tuple.Create(res.Rows[0].Field<string>("rendben") == "1", res.Rows[0].Field<DateTime>("mikor"));
                }
            }
            catch (Exception e)
            {
                Logolas.Instance.Error("migracioLekerdezes hiba", e);
                throw;
            }
            return null;
        }

        /// <summary>
        /// True when the table's stored CREATE statement contains the column name inside square
        /// brackets, ignoring ASCII case. A column whose definition text lacks the brackets is not
        /// found. Errors are logged and rethrown.
        /// </summary>
        protected bool OszlopLetezik(string tablaNev, string oszlopNev)
        {
            AdatbazisManager mng = new AdatbazisManager();
            var sql = String.Format("select * from sqlite_master m where upper(m.name) = upper('{0}') and m.type = 'table' and upper(m.sql) like '%[{1}]%'", tablaNev, oszlopNev);
            try
            {
                using (var conn = mng.GetConnection(_localDbFilePath))
                {
                    conn.Open();
                    DataTable res = mng.ExecuteStringQuery(sql, conn);
                    if (res.Rows.Count > 0)
                        return true;
                }
            }
            catch (Exception e)
            {
                Logolas.Instance.Error("migracioLekerdezes hiba", e);
                throw;
            }
            return false;
        }
        /// <summary>
        /// Checks the archive database with a plain substring match, so "EUtDij" is also found
        /// inside "EUtDijSzazalek". It never throws: on any error it logs, sets bFailed and returns
        /// false. Callers must test bFailed to tell a missing column from a failed check.
        /// </summary>
        protected bool OszlopLetezikArchivban(string tablaNev, string oszlopNev, ref bool bFailed)
        {
            bFailed = false;
            AdatbazisManager mng = new AdatbazisManager();
            var sql = String.Format("select * from sqlite_master m where upper(m.name) = upper('{0}') and m.type = 'table' and upper(m.sql) like '%{1}%'", tablaNev, oszlopNev);
            try
            {
                using (var conn = mng.GetArchiveConnection(_localDbFilePath))
                {
                    conn.Open();
                    DataTable res = mng.ExecuteStringQuery(sql, conn);
                    if (res.Rows.Count > 0)
                        return true;
                }
            }
            catch (Exception e)
            {
                Logolas.Instance.Error("ArchiveDB: migracioLekerdezes hiba", e);
                bFailed = true;
            }
            return false;
        }

        /// <summary>
        /// Empty or null text records rendben 1 with a null hiba; any other text records rendben 0
        /// with that text. The text is returned unchanged, so success yields an empty string.
        /// </summary>
        private string MigracioVege(string hibaszoveg)
        {
            if (string.IsNullOrEmpty(hibaszoveg))
            {
                execSqliteCommand(false, "insert into Migracio(cel_verzio, mikor, rendben, hiba) values (?, ?, 1, null)", 
                                             sqliteparam(DbType.String, CelVerzio),
                                             sqliteparam(DbType.DateTime, DateTime.Now));
            }
            else
            {
                execSqliteCommand(false, "insert into Migracio(cel_verzio, mikor, rendben, hiba) values (?, ?, 0, ?)", 
                                             sqliteparam(DbType.String, CelVerzio),
                                             sqliteparam(DbType.DateTime, DateTime.Now),
                                             sqliteparam(DbType.String, hibaszoveg));
            }
            return hibaszoveg;
        }

        /// <summary>
        /// Works on the archive database only. A null connection skips the statement, and errors
        /// are logged and swallowed.
        /// </summary>
        protected void execSqliteCommandArchivban(string sql, params SQLiteParameter[] pParams)
        {
            AdatbazisManager mng = new AdatbazisManager();
            try
            {
                // ArchiveDb-ben frissítjük
                using (var archConn = mng.GetArchiveConnection(_localDbFilePath))
                {
                    if (archConn != null)
                    {
                        archConn.Open();
                        mng.ExecSqlCeCommand(sql, archConn, null, pParams);
                    }
                }
            }
            catch (Exception e)
            {
                Logolas.Instance.Error(string.Format("ArchiveDB: {0}", sql), e);
            }
        }

        /// <summary>
        /// Runs on the local database and then, if archivbanIs is set, on the archive with the same
        /// parameters. A local failure is logged and rethrown before the archive is touched; an
        /// archive failure is only logged.
        /// </summary>
        protected void execSqliteCommand(bool archivbanIs, string sql, params SQLiteParameter[] pParams)
        {
            AdatbazisManager mng = new AdatbazisManager();
            try
            {
                using (var conn = mng.GetConnection(_localDbFilePath))
                {
                    conn.Open();
                    mng.ExecSqlCeCommand(sql, conn, null, pParams);
                }
                if (archivbanIs)
                {
                    // ArchiveDb-ben frissítjük, ha van ilyen adatbázisfájl
                    try
                    {
                        using (var archConn = mng.GetArchiveConnection(_localDbFilePath))
                        {
                            if (archConn != null)
                            {
                                archConn.Open();
                                mng.ExecSqlCeCommand(sql, archConn, null, pParams);
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        Logolas.Instance.Error(string.Format("ArchiveDB: {0}", sql), e);
                    }
                }
            }
            catch (Exception e)
            {
                Logolas.Instance.Error(sql, e);
                throw;
            }
        }

        /// <summary>
        /// The parameter is unnamed, so parameters bind to the '?' placeholders in the order they
        /// are passed.
        /// </summary>
        protected SQLiteParameter sqliteparam(DbType type, object value)
        {
            return new SQLiteParameter(type, value);
        }

        /// <summary>
        /// Key of the Migracio rows; it must parse as System.Version for numeric ordering.
        /// </summary>
        public abstract string CelVerzio { get; }
    }
}
