/*
 * Adds the same KezelesiMod and KulonDij columns as Migracio_8_19_4_1, but uses the Archivban
 * variants of both the column check and the command.
 */
using System.Data.SQLite;

namespace Cimiratkitolto.DataRepository.Migracio
{
    class Migracio_8_19_4_6: MigracioBase
    {
        public Migracio_8_19_4_6(string localDbFilePath): base(localDbFilePath)
        {
            
        }

        public override string CelVerzio
        {
            get { return "8.19.4.6"; }
        }

        protected override string Migralj()
        {
            bool letezik = false;

            // A column is added only when OszlopLetezikArchivban returns false and also leaves
            // letezik false. The same letezik variable is passed by ref to both checks and read
            // after each one.
            if (!(OszlopLetezikArchivban("kuldemenyek", "KezelesiMod", ref letezik)) && !letezik)
            {
                execSqliteCommandArchivban("alter table kuldemenyek add column KezelesiMod integer default null");
            }

            if (!(OszlopLetezikArchivban("kuldemenyek", "KulonDij", ref letezik)) && !letezik)
            {
                execSqliteCommandArchivban("alter table kuldemenyek add column KulonDij numeric(53,0) default null");
            }

            return string.Empty;
        }
    }
}
