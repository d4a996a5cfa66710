using System.Data.SQLite;

namespace SetupHelper
{
    class Migracio_8_25_3_2 : Migracio
    {
        public Migracio_8_25_3_2(string globalDbFilePath) : base(globalDbFilePath) { }
        public override string CelVerzio { get { return "8.25.3.2"; } }
        /// <summary>
        /// Clearing sAlapKSzolg leaves V_EUP_2 with no base add-on, so every listed add-on becomes
        /// a choice.
        /// </summary>
        protected override string Migralj()
        {
            // Standard/MotorPlusz (8.25.3.2) modified relations
            execSqliteCommand(@"UPDATE [sclsSzolgValtozat] 
                                SET [sAlapKSzolg] = '', 
                                    [sValKSzolgok] = 'K_LEZ,K_VNY,K_POT,K_ENY' 
                                WHERE [sValtozatId] = 'V_EUP_2'");
            return "";
        }
    }
}
