/*
 * Creates SQLite database files by writing template byte arrays from DatabaseTemplates, builds
 * SQLiteConnection objects for the main and archive folders, and runs queries and commands on
 * them. GetConnection and GetArchiveConnection store the connection they create in _con.
 * ExecuteStringQuery and CreateSqlCeCommand fall back to _con when no connection is passed, so one
 * of the two getters must run first or they throw. With the fallback, those methods open and close
 * the connection themselves. ExecSqlCeCommand, and ExecuteStringQuery given an explicit
 * connection, expect it already open, so several statements and GetLastInsertedIdentity can share
 * one connection and transaction.
 */
using System;
using System.Data;
using System.Data.SQLite;
using System.IO;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// Class to manage database files and connections.
    /// </summary>
    public class AdatbazisManager
    {
        /// <summary>
        /// Holds the connection most recently built by GetConnection or a successful
        /// GetArchiveConnection; each such call replaces it, and it is the default connection for
        /// ExecuteStringQuery and CreateSqlCeCommand.
        /// </summary>
        private SQLiteConnection _con;

        /// <summary>
        /// Base directory of the database.
        /// </summary>
        public static string AdatbazisKonyvtarPath
        {
            get
            {
                // Joined with a backslash separator; for an install path of C:\App this yields
                // C:\App\adatbazisok.
                return string.Format(@"{0}\adatbazisok", Infrastructure.ApplicationInstallPath);
            }
        }

        /// <summary>
        /// Archive database directory.
        /// </summary>
        public static string ArchiveAdatbazisKonyvtarPath
        {
            get
            {
                // For an install path of C:\App this yields C:\App\USER\ARCHIVE, the folder
                // GetArchiveConnection looks in.
                return string.Format(@"{0}\USER\ARCHIVE", Infrastructure.ApplicationInstallPath);
            }
        }

        public void CreateNewArchiveDatabase(string path)
        {
            // Unlike the local and global creators, this writes with no existence check, so an
            // existing file at path is replaced by the template.
            File.WriteAllBytes(path, DatabaseTemplates.ArchiveTemplate);
        }


        /// <summary>
        /// Thrown by the create methods when the target file already exists and may not be
        /// replaced.
        /// </summary>
        public class AdatbazisManagerException : System.ApplicationException
        {
            public AdatbazisManagerException(string Message) : base (Message)
            {}
        }

        public void SetLocalDbFileName(string pFileName)
        {
            // Only records the name in the shared configuration; no file is created or opened
            // here.
            Config.Database.LocalDbFileName = pFileName;
        }

        /// <summary>
        /// Create a new database (LOCAL)
        /// </summary>
        /// <param name="pFileName">filename of the database.</param>
        /// <param name="pForce">if force is true, the database file will be deleted.</param>
        public void CreateNewLocalDatabse(string pFileName, bool pForce)
        {
            try
            {
                // An existing file with pForce true is deleted and then rewritten from the
                // template below; an existing file with pForce false throws; a missing file is
                // written whatever pForce is.
                if (File.Exists(pFileName) & pForce)
                {
                    File.Delete(pFileName);
                }
                else if (File.Exists(pFileName) && !pForce)
                {
                    throw new AdatbazisManagerException("AB_EXECPTION_FAJL_MAR_LETEZIK");
                }
                File.WriteAllBytes(pFileName, DatabaseTemplates.LocalDatabaseTemplate);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Create a new database (GLOBAL)
        /// </summary>
        /// <param name="pFileName">filename of the database.</param>
        public void CreateNewGlobalDatabase(string pFileName)
        {
            // There is no force option here: an existing global database file is never overwritten
            // and causes an AdatbazisManagerException.
            if (!File.Exists(pFileName))
            {
                File.WriteAllBytes(pFileName, DatabaseTemplates.GlobalDatabaseTemplate);
            }
            else
            {
                throw new AdatbazisManagerException("AB_EXECPTION_FAJL_MAR_LETEZIK");
            }
        }

        /// <summary>
        /// Returns the Sqlite connection.
        /// </summary>
        /// <returns>SQLiteConnection</returns>
        internal SQLiteConnection GetConnection(string pFileName)
        {
            // The |DataDirectory| token is expanded by the SQLite provider, so the file is
            // resolved under that directory's adatbazisok subfolder; the connection is created but
            // not opened.
            _con = new SQLiteConnection(string.Format(@"Data Source=|DataDirectory|\adatbazisok\{0}", pFileName));
            return _con;
        }

        internal SQLiteConnection GetArchiveConnection(string pFileName)
        {
            // Archive files carry an arch_ prefix, so pFileName x.db maps to ARCHIVE\arch_x.db.
            string _dbFile = string.Format(@"{0}\arch_{1}", ArchiveAdatbazisKonyvtarPath, pFileName);
            if (!File.Exists(_dbFile))
            {
                // A missing archive file yields null and leaves _con pointing at the previous
                // connection.
                return null;
            }
            _con = new SQLiteConnection(string.Format(@"Data Source={0}", _dbFile));
            return _con;
        }
        /// <summary>
        /// Execute an sql query and return the datatable.
        /// </summary>
        /// <param name="Query">sql query</param>
        /// <param name="pParams">sql parameters</param>
        /// <returns>DataTable</returns>
        internal DataTable ExecuteStringQuery(string Query, SQLiteConnection conn = null, SQLiteTransaction tran = null, params SQLiteParameter[] pParams)
        {
            var _conn = conn ?? _con;
            if(_conn == null) { throw new Exception("Nincs beállítva adatbázis kapcsolat!");}
            var dt = new DataTable();
            SQLiteCommand cmd;
            if (tran == null)
            {
                cmd = new SQLiteCommand(Query, _conn);

            }
            else
            {
                cmd = new SQLiteCommand(Query, _conn, tran);
            }
            cmd.CommandText = Query;
            if (pParams != null)
            {
                cmd.Parameters.AddRange(pParams);
            }

            try
            {
                // Only the fallback connection is opened and later closed here; a caller-supplied
                // connection must already be open and stays open, which keeps its transaction
                // usable.
                if(conn == null) {_conn.Open();}
                using (var dr = cmd.ExecuteReader(CommandBehavior.Default))
                {
                    dt.Load(dr, LoadOption.OverwriteChanges);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                cmd.Dispose();
                if (conn == null) { _conn.Close(); }
            }
            return dt;
        }

        internal void CreateSqlCeCommand(string myExecuteQuery, SQLiteConnection conn = null, params SQLiteParameter[] pParams)
        {
            if (conn == null)
            {
                conn = _con;
            }
            if (conn == null)
            {
                throw new Exception("Nincs beállítva adatbázis kapcsolat!");
            }
            var objCommand = new SQLiteCommand(myExecuteQuery, conn);
            if(pParams != null)
            {
                objCommand.Parameters.AddRange(pParams);
            }
            // This opens whatever connection it uses and closes it afterwards, so a passed
            // connection must be closed on entry; no transaction can be supplied.
            objCommand.Connection.Open();
            try
            {
                objCommand.ExecuteNonQuery();
            }
            finally
            {
                objCommand.Connection.Close();
                objCommand.Dispose();
            }
        }


        /// <summary>
        /// SQLite's last_insert_rowid is per connection, so conn must be the open connection that
        /// performed the insert; with null it falls back to _con, opened fresh, where no insert
        /// happened.
        /// </summary>
        internal long GetLastInsertedIdentity(SQLiteConnection conn, SQLiteTransaction tran = null)
        {
            var dt = ExecuteStringQuery("SELECT last_insert_rowid()", conn, tran);
            // SQLite returns the rowid as a 64-bit integer, so the single cell unboxes directly to
            // Int64.
            return (Int64)dt.Rows[0][0];
        }
        /// <summary>
        /// Neither opens, closes nor disposes anything: conn must be open, and the caller controls
        /// the connection and transaction lifetime.
        /// </summary>
        internal void ExecSqlCeCommand(string myExecuteQuery, SQLiteConnection conn, SQLiteTransaction tran = null, params SQLiteParameter[] pParams)
        {
            if (conn == null)
            {
                throw new Exception("Nincs beállítva adatbázis kapcsolat!");
            }
            SQLiteCommand objCommand;
            if (tran == null)
            {
                objCommand = new SQLiteCommand(myExecuteQuery, conn);
            }
            else
            {
                objCommand = new SQLiteCommand(myExecuteQuery, conn, tran);
            }
            if (pParams != null)
            {
                objCommand.Parameters.AddRange(pParams);
            }
            objCommand.ExecuteNonQuery();
        }
    }
}
