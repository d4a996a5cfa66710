using System.Data.SQLite;

namespace SetupHelper
{
    class Migracio_8_21_2_5 : Migracio
    {
        public Migracio_8_21_2_5(string globalDbFilePath) : base(globalDbFilePath) { }
        public override string CelVerzio { get { return "8.21.2.5";  } }
        protected override string Migralj()
        {
            // remove old email system

            execSqliteCommand(@"delete from [EmailSzolgaltatok] where [Id] = 25");
            // If no row has Id 25 the delete matches nothing and the step still returns an empty
            // string.
            return "";
        }
    }
}
