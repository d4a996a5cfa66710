/*
 * Moves four printer settings in beallitasok from the A4/A5 keys to the CIMIRATA4/CIMIRATA5 keys,
 * in both the local and the archive database.
 */
using System.Linq;
using Cimiratkitolto.DataRepository.Common;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_7_14_3_1: MigracioBase
    {
        /// <summary>
        /// {0} is the new key and {1} the old one. The old value is written under the new key and
        /// the old row is then deleted. If the old key is missing, the subquery yields NULL, so the
        /// new key gets a NULL value.
        /// </summary>
        private const string sql = @"insert or replace into beallitasok (kulcs, ertek) values ('{0}', (select ertek from beallitasok where kulcs = '{1}'));delete from beallitasok where kulcs = '{1}';";

        public Migracio_7_14_3_1(string localDbFilePath) : base(localDbFilePath)
        {
        }

        public override string CelVerzio
        {
            get { return "7.14.3.1"; }
        }

        protected override string Migralj()
        {
            execSqliteCommand(true, string.Format(sql, "CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_CIMIRATA4", "CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_A4"));
            execSqliteCommand(true, string.Format(sql, "CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_CIMIRATA5", "CIBEALL_ALAPERTELMEZETT_NYOMTATO_ENGEDELYEZVE_A5"));

            execSqliteCommand(true, string.Format(sql, "CIBEALL_ALAPERTELMEZETT_NYOMTATO_CIMIRATA4", "CIBEALL_ALAPERTELMEZETT_NYOMTATO_A4"));
            execSqliteCommand(true, string.Format(sql, "CIBEALL_ALAPERTELMEZETT_NYOMTATO_CIMIRATA5", "CIBEALL_ALAPERTELMEZETT_NYOMTATO_A5"));

            return "";
        }
    }

}
