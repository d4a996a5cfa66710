using System.Data.SQLite;

namespace SetupHelper
{
    class Migracio_8_21_1_1 : Migracio
    {
        public Migracio_8_21_1_1(string globalDbFilePath) : base(globalDbFilePath) { }
        public override string CelVerzio { get { return "8.21.1.1";  } }
        protected override string Migralj()
        {
            // CSE fixes

            execSqliteCommand(@"UPDATE [sclsKulonSzolg] 
                                SET [sAlapKSzolg] = 'K_VNY'
                                WHERE [sSzolgCsopKod] = 'A_12' 
                                    AND [sKSzolgId] = 'K_POT'");

            // A_13 needs the same change as A_12; each statement matches a single service group.
            execSqliteCommand(@"UPDATE [sclsKulonSzolg] 
                                SET [sAlapKSzolg] = 'K_VNY'
                                WHERE [sSzolgCsopKod] = 'A_13'
                                    AND [sKSzolgId] = 'K_POT'");


            // Returns an empty string once both groups are updated.
            return "";
        }
    }
}
