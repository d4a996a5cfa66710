using System;
using System.Data;
using System.Data.SQLite;

namespace SetupHelper
{
    /// <summary>
    /// Base for one versioned migration step. Subclasses give the target version and the work
    /// itself; this class skips the step when it is not needed and logs each attempt in the
    /// Migracio table.
    /// </summary>
    internal abstract class Migracio : IMigracio
    {
        protected readonly string _globalDbFilePath;

        public abstract string CelVerzio { get; }

        protected abstract string Migralj();

        public Migracio(string globalDbFilePath)
        {
            _globalDbFilePath = globalDbFilePath;
        }

        /// <summary>
        /// Elvégzi a szükséges módosításokat a táblákon és adatokon. Ha a végeztével már nincs több migrálni való, akkor üres stringgel tér vissza,
        /// ha hiba van, akkor a hibaüzenettel
        /// </summary>
        public string MigraldMagadRa(string erreAVerziora)
        {
            try
            {
                // The log table must exist before it is queried below.
                MigracioElokeszulet();

                // ha kisebb a verzio, mint amire a migralas kellene, akkor nem csinalunk semmit
                if (erreAVerziora != null && new Version(CelVerzio) < new Version(erreAVerziora))
                {
                    return "";
                }

                string hibaSzoveg;

                // ha a migracio tablaban bejegyzett migracios muvelet es az rendben lezajlott, akkor nem kell vele foglalkoznunk
                Tuple<bool, DateTime> lekerdezes = migracioLekerdez(_globalDbFilePath, CelVerzio);
                // Only a success entry skips the step. A failed one, or no entry at all, runs it
                // again, so Migralj must be safe to repeat.
                if (lekerdezes != null && lekerdezes.Item1)
                {
                    return "";
                }

                // hiba eseten hibauzenet, hibamentesen ures string
                try
                {
                    // An exception inside the step is turned into its message and logged as a
                    // failure, rather than passing up to the caller.
                    hibaSzoveg = Migralj();
                }
                catch (Exception e)
                {
                    hibaSzoveg = e.Message;
                }

                // eredmeny jegyzese a Migracios tablaban
                return MigracioVege(hibaSzoveg);
            }
            catch (Exception e)
            {
                return e.Message;
            }
        }

        private void MigracioElokeszulet()
        {
            this.execSqliteCommand(@"CREATE TABLE if not exists Migracio ( 
                Id                INTEGER          PRIMARY KEY AUTOINCREMENT
                                                   NOT NULL,
                cel_verzio        NVARCHAR( 100 )  COLLATE NOCASE,
	            mikor		      DATETIME,
                rendben		      NVARCHAR( 1 )  COLLATE NOCASE,
                hiba              NVARCHAR( 1024000 ) 
	            )");
        }

        /// <summary>
        /// Visszaadja a Migracios tabla megadott verzionak megfelelő legutóbbi rekordját, ha van ilyen, a rekord egy bool
        /// (hogy sikeres volt-e a migracio, ha nincs találat, akkor nullal ter vissza) 
        /// és a migracio idejebol all.
        /// </summary>
        private Tuple<bool, DateTime> migracioLekerdez(string globalDbFilePath, string verzio)
        {
            string query = @"select cel_verzio, mikor, rendben, hiba from migracio where cel_verzio = '{0}' order by mikor desc";
            // Doubles apostrophes so the version can sit inside the quoted literal; a null version
            // becomes an empty string.
            query = string.Format(query, verzio?.Replace("'", "''"));

            DataTable kiDt;
            string sqliteConnectionString = string.Format("Data Source={0}", globalDbFilePath);
            using (SQLiteConnection connection = new SQLiteConnection(sqliteConnectionString))
            {
                kiDt = DatabaseManager.ExecuteLiteStringQuery(query, connection);
                if (kiDt.Rows.Count > 0)
                {
                    // Only the newest row, by mikor, counts. rendben is compared with the text
                    // "1", and mikor must be readable as a DateTime.
                    return Tuple.Create(kiDt.Rows[0].Field<string>("rendben") == "1", kiDt.Rows[0].Field<DateTime>("mikor"));
                }
            }

            return null;
        }

        /// <summary>
        /// Letárolja a migracio eredményét a Migracios tablaban
        /// </summary>
        /// <param name="hibaszoveg">A migracio hibauzenete, ha nem tult volna be hiba, akkor ez null vagy üres</param>
        /// <returns>Atadja a kapott eredmenyt</returns>
        private string MigracioVege(string hibaszoveg)
        {
            // An empty string and null both count as success.
            if (string.IsNullOrEmpty(hibaszoveg))
            {
                // Each run adds a new row and never updates an old one, so a version can have
                // several rows over time.
                this.execSqliteCommand("insert into Migracio(cel_verzio, mikor, rendben, hiba) values (?, ?, 1, null)",
                    sqliteparam(DbType.String, CelVerzio),
                    sqliteparam(DbType.DateTime, DateTime.Now)
                    );
            }
            else
            {
                this.execSqliteCommand("insert into Migracio(cel_verzio, mikor, rendben, hiba) values (?, ?, 0, ?)",
                    sqliteparam(DbType.String, CelVerzio),
                    sqliteparam(DbType.DateTime, DateTime.Now),
                    sqliteparam(DbType.String, hibaszoveg)
                    );
            }
            return hibaszoveg;
        }

        protected void execSqliteCommand(string sql, params SQLiteParameter[] pParams)
        {
            DatabaseManager.execSqlileCommand(_globalDbFilePath, sql, pParams);
        }

        protected object execSqliteScalar(string sql, params SQLiteParameter[] pParams)
        {
            return DatabaseManager.execSqliteExecuteScalar(_globalDbFilePath, sql, pParams);
        }

        protected SQLiteParameter sqliteparam(DbType type, object value)
        {
            return DatabaseManager.sqliteparam(type, value);
        }
    }
}
