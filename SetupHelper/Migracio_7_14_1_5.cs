namespace SetupHelper
{
    internal class Migracio_7_14_1_5 : Migracio
    {
        public Migracio_7_14_1_5(string globalDbFilePath) : base(globalDbFilePath)
        {
        }

        public override string CelVerzio => "7.14.1.5";

        protected override string Migralj()
        {
            base.execSqliteCommand("update Beallitasok set ertek='500x310x350' where kulcs = 'MERET_L'");
            base.execSqliteCommand("update Beallitasok set ertek='500x310x160' where kulcs = 'MERET_M'");
            base.execSqliteCommand("update Beallitasok set ertek='310x250x70' where kulcs = 'MERET_S'");
            // Each name repeats its Beallitasok value with mm added. For example, L holds
            // 500x310x350 and shows 'L (500x310x350mm)', so both tables must be changed together.
            base.execSqliteCommand("update sclsBOFelsorolasok set sNev='L (500x310x350mm)' where sLista = 'MERETNET' and sKod= 'L'");
            base.execSqliteCommand("update sclsBOFelsorolasok set sNev='M (500x310x160mm)' where sLista = 'MERETNET' and sKod= 'M'");
            base.execSqliteCommand("update sclsBOFelsorolasok set sNev='S (310x250x70mm)' where sLista = 'MERETNET' and sKod= 'S'");
            return "";
        }
    }
}
