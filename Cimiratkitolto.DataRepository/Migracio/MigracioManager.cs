/*
 * Runs the known migrations in a fixed order against the local database, comparing each with the
 * version stored under the Verzio key of its beallitasok table. The first migration that returns
 * non-empty text stops the loop, and that text is returned. A failure, or a "needUpdate" in test
 * mode, therefore hides every later migration. An empty string means all migrations were skipped
 * or succeeded.
 */
using System.Collections.Generic;
using System.Transactions;
using System.Data;
using System.Data.SQLite;
using Cimiratkitolto.DataRepository.Common;
using System.Linq;

namespace Cimiratkitolto.DataRepository.Migracio
{
    public class MigracioManager
    {
        private readonly string _lokalisDbFile;

        private string _globalisDbFile;

        public MigracioManager(string lokalisDbFile, string globalisDbFile)
        {
            _lokalisDbFile = lokalisDbFile;
            _globalisDbFile = globalisDbFile;
        }

        //adatbázis verzió szerinti migrálás
        public string LokalisAdatbazisMigralasa(bool testOnly)
        {
            // Migrations run in list order. The version is read once before the loop, so a
            // successful migration does not change what later ones are compared against.
            var migraciok = new List<IMigracio>()
            {
                new Migracio_7_14_1_1(_lokalisDbFile),
                new Migracio_7_14_3_1(_lokalisDbFile),
                new Migracio_8_14_1_3(_lokalisDbFile),
                new Migracio_8_15_2_1(_lokalisDbFile),
                new Migracio_8_15_2_7(_lokalisDbFile),
                new Migracio_8_15_3_1(_lokalisDbFile),
                new Migracio_8_16_1_1(_lokalisDbFile),
                new Migracio_8_16_1_2(_lokalisDbFile),
                new Migracio_8_16_1_3(_lokalisDbFile),
                new Migracio_8_16_1_4(_lokalisDbFile),
                new Migracio_8_16_1_5(_lokalisDbFile),
                new Migracio_8_16_3_2(_lokalisDbFile),
                new Migracio_8_17_1_1(_lokalisDbFile),
                new Migracio_8_18_1_5(_lokalisDbFile),
                new Migracio_8_18_3_1(_lokalisDbFile),
                new Migracio_8_19_1_1(_lokalisDbFile),
                new Migracio_8_19_4_1(_lokalisDbFile),
                new Migracio_8_19_4_6(_lokalisDbFile)
            };
            // If no Verzio row exists this is null, and every migration then proceeds, because a
            // string compares greater than null.
            var verzio = adatbazisSzoftverVerzioLekerdez(_lokalisDbFile);
            foreach (var m in migraciok)
            {
                string hiba = m.MigraldMagadRa(verzio, testOnly);
                if (!string.IsNullOrEmpty(hiba))
                {
                    if(!testOnly)
                        Logolas.Instance.Error(string.Format("Lokális adatbázis migráció nem sikerült!  {0}", hiba));

                    return hiba;
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Called with the local file path. Exceptions are not caught here, so they propagate out
        /// of LokalisAdatbazisMigralasa.
        /// </summary>
        private string adatbazisSzoftverVerzioLekerdez(string globalDbFilePath)
        {
            AdatbazisManager mng = new AdatbazisManager();
            using (var conn = mng.GetConnection(globalDbFilePath))
            {
                conn.Open();
                DataTable res = mng.ExecuteStringQuery(@"select ertek from beallitasok where kulcs = 'Verzio'", conn);
                if (res.Rows.Count > 0)
                    return res.Rows[0].Field<string>("ertek");
            }
            return null;
        }
    }
}
