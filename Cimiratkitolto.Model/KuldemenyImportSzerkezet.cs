namespace Cimiratkitolto.Model
{
    //belföldi küldemény importált mezők
    /// <summary>
    /// Column layout of the domestic parcel import: each field holds the column id the value is
    /// read from, kept as text.
    /// </summary>
    public class KuldemenyImportSzerkezet
    {
        public string Nev { get; set; }
        public string Irszam { get; set; }
        public string Telepules { get; set; }
        public string Cim { get; set; }
        public string CimKoztNev { get; set; }
        public string CimKoztJelleg { get; set; }
        public string CimKoztHsz { get; set; }
        public string Tomeg { get; set; }
        public string Alapdij { get; set; }
        public string ENY { get; set; }
        public string UV { get; set; }
        public string Kulonszolg { get; set; }
        public string Ugyfel1 { get; set; }
        public string Ugyfel2 { get; set; }
        public string Megj { get; set; }
        public string EMail { get; set; }
        public string Telszam { get; set; }
        public string Partnerkod { get; set; }
        public string KezbesitoHely { get; set; }
        public string MeretX { get; set; }
        public string MeretY { get; set; }
        public string MeretZ { get; set; }
        public string MasolatokSzama { get; set; }
        public string InverzMasolatokSzama { get; set; }
        public string Fixnap { get; set; }
        public string Hulladek { get; set; }
    }
}
