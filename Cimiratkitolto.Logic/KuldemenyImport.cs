/*
 * Turns a table read from an import file into shipments on a posting list, checks and partly
 * corrects them, and then either commits or cancels the import. KuldemenyAdatokFeldolgozasa is the
 * main path: it maps source columns onto target column names, copies the rows, adds copy and
 * inverse rows, and turns every row into a Kuldemeny whose ImportStatusz is "OK", "AUTO" or
 * "FALSE" with an error text beside it. After that it pairs the exchange packages, groups
 * shipments by recipient address to settle the cash-on-delivery fee flag, and hands only the OK
 * and AUTO rows to the notebook's KuldemenyImport. The importkuldemenyek collection and the
 * partner list are shared with the later calls ImportKuldemenyTorles, KuldemenyVarazsloUtan, Lezar
 * and Megsem. Progress is reported in fixed bands from 0 to 100 through the ProgressRefresh event.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Linq;
using System.Text;
using System.Windows.Threading;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using ZallaZa.DralaTo;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// One instance serves one import session and holds its state between calls.
    /// KuldemenyAdatokFeldolgozasa has to run first, because it builds importkuldemenyek and the
    /// partner list. Lezar or Megsem ends the session: both clear the shared partner list, and both
    /// reset the posting list and its notebook.
    /// </summary>
    public class KuldemenyImport
    {
        //--------- Mezők, tömbök deklarálásai --------
        private readonly Alapbeallitasok alapbeallitasok;
        /// <summary>
        /// These are the names of the special services whose settings entry ends in ";1".
        /// StatuszModositas tries to add each of them to a shipment when default services are
        /// enabled for import.
        /// </summary>
        private readonly List<string> alapertelmezesreJeloltKulonszolgaltatasok;
        private readonly Dispatcher dispatcher;
        private readonly Feladojegyzek feladoJegyzek;
        /// <summary>
        /// This is the raw table from the import file. Its ExtendedProperties may carry "TIPUS"
        /// (the file type) and "FEJLEC" (whether the first row held headers).
        /// </summary>
        private readonly DataTable kuldemenyAdatokForrasTabla;
        /// <summary>
        /// Each entry gives a target column id (OszlopAzon) and the source column name assigned to
        /// it (OszlopExcel).
        /// </summary>
        private readonly ObservableCollection<OszlopHelper> kuldemenyOszlopSzerkezete;
        private readonly bool volteFejlec;

        /// <summary>
        /// A new list is created on each processing run, with one partner per processed row, in row
        /// order.
        /// </summary>
        private List<PartnerEntity> importalandoPartnerek;

        private string importAllomanyTipusa = string.Empty;
        /// <summary>
        /// A new collection replaces this one at the start of each processing run. A caller that
        /// kept the old reference will not see the new result.
        /// </summary>
        private ObservableCollection<Kuldemeny> importkuldemenyek = new ObservableCollection<Kuldemeny>();
        /// <summary>
        /// Maps each target column name to its source column name. The keys also define the columns
        /// of the target table.
        /// </summary>
        private Dictionary<string, string> oszlopMegfeleltetes;

        public KuldemenyImport(DataTable kuldemenyAdatokTabla,
            ObservableCollection<OszlopHelper> kuldemenyOszlopSzerkezete, Feladojegyzek feladojegyzek,
            Dispatcher dispatcher, Alapbeallitasok alapbeallitasok)
        {
           
            // The value is recomputed by IdogaranciaVizsgalata during processing.
            SzuksegeseIdogarancia = false;
            this.dispatcher = dispatcher;
            feladoJegyzek = feladojegyzek;
            kuldemenyAdatokForrasTabla = kuldemenyAdatokTabla;
            this.alapbeallitasok = alapbeallitasok;
            if (kuldemenyAdatokForrasTabla != null)
            {
                // When a key is missing, the default is kept: an empty type, and no header. If a
                // value of another type is stored under the key, the cast throws here, in the
                // constructor.
                if (kuldemenyAdatokForrasTabla.ExtendedProperties.ContainsKey("TIPUS"))
                    importAllomanyTipusa = (string)kuldemenyAdatokForrasTabla.ExtendedProperties["TIPUS"];
                if (kuldemenyAdatokForrasTabla.ExtendedProperties.ContainsKey("FEJLEC"))
                    volteFejlec = (bool)kuldemenyAdatokForrasTabla.ExtendedProperties["FEJLEC"];
            }

            this.kuldemenyOszlopSzerkezete = kuldemenyOszlopSzerkezete;
            oszlopMegfeleltetes = OszlopMegfeleltetesSzotarLetrehozasa();
            alapertelmezesreJeloltKulonszolgaltatasok = new List<string>();
            // Each settings entry has the form "name;flag". For example, "A;1" adds "A" to the
            // list, while "A;0", "A" and "A;1;x" add nothing, because the entry must split into
            // exactly two parts.
            foreach (var kulonszolgaltatasParos in this.alapbeallitasok.Kulonszolgaltatasok)
            {
                var szetvalasztottParos = kulonszolgaltatasParos.Split(';');
                if (szetvalasztottParos.Length == 2 && szetvalasztottParos[1] == "1")
                    alapertelmezesreJeloltKulonszolgaltatasok.Add(szetvalasztottParos[0]);
            }

        }

        /// <summary>
        /// When this is set, a missing saved column structure is accepted if the file has no header
        /// row.
        /// </summary>
        public bool IsAutoImport { get; set; }
        /// <summary>
        /// The final loop of KuldemenyAdatokFeldolgozasa checks this flag before each shipment.
        /// Once it is set, the remaining shipments are not added to importkuldemenyek.
        /// </summary>
        public bool IsAutoImportStop { get; set; }

        public List<PartnerEntity> ImportalandoPartnerek => importalandoPartnerek;

        public bool VanFejlec => volteFejlec;

        /// <summary>
        /// After processing, this is true only if no imported row had K_IDO and the settings turned
        /// K_IDO on by default. In that case the service has been added to the shipments.
        /// </summary>
        public bool SzuksegeseIdogarancia { get; set; }

        public event ProgressFrissitEventHandler ProgressRefresh;

        /// <summary>
        /// Raises ProgressRefresh synchronously on the calling thread. The dispatcher field is not
        /// used here.
        /// </summary>
        protected void OnProgressFrissit(int percent)
        {
            ProgressFrissitEventArgs e = new ProgressFrissitEventArgs(percent);
            if(ProgressRefresh != null)
                ProgressRefresh(this, e);
        }

        /// <summary>
        /// Létrehozza a szótárt a beimportálandó oszlopok és az importálás során beállított megfeleltetésekből.
        /// </summary>
        /// <returns></returns>
        private Dictionary<string, string> OszlopMegfeleltetesSzotarLetrehozasa()
        {
            // Returns null when no column structure was given. ToDictionary throws if two entries
            // share the same OszlopAzon.
            Dictionary<string, string> result = null;

            if (kuldemenyOszlopSzerkezete != null)
                result = kuldemenyOszlopSzerkezete.ToDictionary(x => x.OszlopAzon, x => x.OszlopExcel);

            return result;
        }

        /// <summary>
        /// Létrehozza a szótárt a beimportálandó oszlopok és az oszlopfejlécek alapján.
        /// </summary>
        /// <returns></returns>
        private Dictionary<string, string> GetOszlopok()
        {
            // Each target column maps to a source column of the same name. This is used when the
            // file has a header row whose names match the target ids.
            Dictionary<string, string> result = null;

            if (kuldemenyOszlopSzerkezete != null)
                result = kuldemenyOszlopSzerkezete.ToDictionary(x => x.OszlopAzon, x => x.OszlopAzon);

            return result;
        }

        /// <summary>
        /// Beállítja az importálás során használt oszlop megfeleltetéseket.
        /// </summary>
        /// <param name="oszlopok"></param>
        public void OszlopMegfeleltetesekBeallitasa(Dictionary<string, string> oszlopok)
        {
            // The given dictionary is stored as it is, not copied, so later changes to it by the
            // caller affect the import.
            oszlopMegfeleltetes = oszlopok;
        }

        /// <summary>
        /// Visszadja az importált, feldolgozott küldemenyek listáját. 
        /// </summary>
        /// <returns></returns>
        public ObservableCollection<Kuldemeny> GetImportKuldemenyek()
        {
            // Returns the collection built by the last processing run, or an empty one if no run
            // has happened yet.
            return importkuldemenyek;
        }

        /// <summary>
        /// Kiszámolja, hogy a fixnap legalább és legfeljebb hány nappal lehet a feladás után.
        /// </summary>
        /// <param name="dFeladas"></param>
        /// <param name="iMin"></param>
        /// <param name="iMax"></param>
        private void fnk_day_diff(DateTime dFeladas, ref int iMin, ref int iMax)
        {
            
            // Finds the first and the ninth working day (Monday to Friday) counted from two days
            // after posting, and returns their distances in days. For a Monday posting: Wednesday
            // is +2, and the ninth working day is the Monday two weeks later, so iMin=2 and
            // iMax=14. For a Friday posting, Sunday (+2) is skipped, so iMin=3 (Monday) and
            // iMax=13 (Thursday).
            var dMin = dFeladas.Date;
            var dMax = dFeladas.Date;
            var dCurr = dFeladas.Date;
            dCurr = dCurr.AddDays(2);

            var bFlag = false;
            var n = 0;

            // n counts only weekdays, so the loop runs past every weekend until nine working days
            // have been seen.
            while (n < 9)
            {
                if (dCurr.DayOfWeek != DayOfWeek.Saturday && dCurr.DayOfWeek != DayOfWeek.Sunday)
                {
                    if (!bFlag)
                    {
                        bFlag = true;
                        dMin = dCurr;
                    }

                    dMax = dCurr;
                    n++;
                }

                dCurr = dCurr.AddDays(1);
            }

            // The differences are measured from the posting date with its time part removed, so
            // the results are whole days.
            iMin = (dMin - dFeladas.Date).Days;
            iMax = (dMax - dFeladas.Date).Days;
        }

        /// <summary>
        /// Kiolvassa a megnyitott importtáblázat egyes sorait és átadja azok értékeit küldemény import objektum formában.
        /// </summary>
        /// <param name="hibastringek">A szükséges szótárbejegyzések nyelvi fordításait tartalmazó hibastringek</param>
        /// <param name="kerdesFeltevese"></param>
        /// <param name="addressParser"></param>
        /// <returns></returns>
        public Exception KuldemenyAdatokFeldolgozasa(Dictionary<string, string> hibastringek,
            ref KerdesFelteveseDelegate kerdesFeltevese, AddressParser addressParser)
        {
            // A null return means success. Every failure is caught and returned wrapped in a new
            // Exception, with localized prefixes from hibastringek, so callers must check the
            // return value rather than catch.
            Exception result = null;

            // The collection is replaced at the start, so a failed run leaves an empty or partly
            // filled collection, never the previous result.
            importkuldemenyek = new ObservableCollection<Kuldemeny>();

            try
            {
                OnProgressFrissit(0);

                // This step must come before the target columns are created, because it can
                // replace oszlopMegfeleltetes, whose keys become those columns. When no structure
                // is available it throws, and the catch below turns that into the returned error.
                CelForrasOszlopMegfeleltetesekBeallitasa(hibastringek);
                OnProgressFrissit(10);
                var kuldemenyAdatokCelTabla = new DataTable(kuldemenyAdatokForrasTabla.TableName);

                // Columns added by name alone are string columns. The row loop below reads fixed
                // names such as "cim", "szolgaltatasok" and "iranyitoszam", so the mapping must
                // contain them; otherwise the indexer throws and the run ends with an error.
                CelTablaOszlopainakBellitasa(kuldemenyAdatokCelTabla);
                OnProgressFrissit(15);
                if (kuldemenyAdatokForrasTabla != null && kuldemenyAdatokForrasTabla.Rows.Count > 0)
                {
                    // The copies and inverses are appended after all original rows, so they are
                    // processed last and get the highest serial numbers.
                    ForrasAdatokMasolasaACelTablaba(kuldemenyAdatokCelTabla);

                    MasolatokInverzekLetrehozasa(kuldemenyAdatokCelTabla);
              

                    OnProgressFrissit(20);


                    // The row loop fills the progress band from 20 to 40. For example, with 8
                    // target rows each row adds 2.5. The divisor is never zero here, because the
                    // source had rows and the target has at least as many.
                    decimal percent = 20;
                    decimal novekmeny = 20/(decimal) kuldemenyAdatokCelTabla.Rows.Count;
                    List<Kuldemeny> importalandoKuldemenyek = new List<Kuldemeny>();
                    var cimDarabolo = new CimDarabolo();
                    importalandoPartnerek = new List<PartnerEntity>();
                    PartnerEllenorzes.SetImportalandoPartnerek(importalandoPartnerek);
                    // New serial numbers continue after the highest one already on the list. For
                    // example, if the existing maximum is 12, row 0 gets 13 and row 1 gets 14.
                    // Since the numbering starts at 1, a serial number of 0 can mean "no partner"
                    // in CserecsomagokEllenorzese.
                    var startSorszam = feladoJegyzek.Kuldemenyek != null && feladoJegyzek.Kuldemenyek.Count > 0
                        ? feladoJegyzek.Kuldemenyek.Max(e => e.Sorszam)
                        : 0;
                    for (var i = 0; i < kuldemenyAdatokCelTabla.Rows.Count; i++)
                    {

                        var dr = kuldemenyAdatokCelTabla.Rows[i];
                        // Cells read with ToString give an empty string for DBNull, so empty
                        // source cells behave like empty text.
                        var cim = dr["cim"].ToString();
                        var celKozterulet = dr["cimzett_kozterulet_nev"].ToString();
                        var celKozteruletJelleg = dr["cimzett_kozterulet_jelleg"].ToString();
                        var celKozteruletHazszam = dr["cimzett_kozterulet_hsz"].ToString();
                        var celTelepules = "";
                        var celKozteruletJelleg2 = "";

                        // Every shipment starts as "OK" with no message. Each check below can add
                        // a message after "; " and set "FALSE". A correction sets "AUTO" only if
                        // the status is not already "FALSE".
                        var importkuldemeny = Kuldemeny.GetUjKuldemeny(feladoJegyzek, null);
                        importkuldemeny.OrzesiIdo = String.Empty;
                        importkuldemeny.Sorszam = i + 1 + startSorszam;
                        importkuldemeny.ImportStatusz = "OK";
                        importkuldemeny.ImportHibauzenet = String.Empty;

                        // This runs before the address split, so the delivery place receives the
                        // full original address text.
                        KezbesitesiHelyjavitas(cim, dr);
                        if (!String.IsNullOrWhiteSpace(cim))
                        {
                            bool m9;
                            // The three address parts go in by reference, already filled with the
                            // row's own column values, and come back as split by the parser. m9 is
                            // true when the parser reports a result that must not be accepted
                            // automatically.
                            cimDarabolo.CimDarabolas(cim, ref celKozterulet, ref celKozteruletJelleg, ref celKozteruletHazszam, addressParser, out m9, dr["iranyitoszam"].ToString());
                            if (!String.IsNullOrWhiteSpace(celKozterulet) ||
                                !String.IsNullOrWhiteSpace(celKozteruletJelleg) ||
                                !String.IsNullOrWhiteSpace(celKozteruletHazszam))
                            {

                                dr["cimzett_kozterulet_nev"] = celKozterulet;
                                dr["cimzett_kozterulet_jelleg"] = celKozteruletJelleg;
                                dr["cimzett_kozterulet_hsz"] = celKozteruletHazszam;
                                // At this point the status can only be "OK", so a successful split
                                // either marks the row as corrected or, if m9 is set, fails it.
                                if (m9)
                                    importkuldemeny.ImportStatusz = "FALSE";
                                else
                                    importkuldemeny.ImportStatusz = "AUTO";
                            }
                        }

                        // This runs on the street-type column after the split. A known typo is
                        // replaced and the row becomes AUTO, unless it was FALSE before.
                        var altalanosanismertehibaelgepeles = addressParser.findInGyakoriElgepelesiHibak(dr["cimzett_kozterulet_jelleg"].ToString().Trim());
                        if (!string.IsNullOrWhiteSpace(altalanosanismertehibaelgepeles))
                        {
                            dr["cimzett_kozterulet_jelleg"] = altalanosanismertehibaelgepeles;
                            if (importkuldemeny.ImportStatusz != "FALSE")
                                importkuldemeny.ImportStatusz = "AUTO";
                        }

                        // The surcharge percentage comes from the settings for every shipment,
                        // before the row data is loaded.
                        importkuldemeny.EUtDijSzazalek = alapbeallitasok.EUtDijFelar;

                        // Both checks work on the DataRow before FillEntityfromImportDataRow reads
                        // it, so the fixed service and waste columns are what the shipment entity
                        // receives.
                        ArufizetesErtekNyilvanitasEsTomegEllenorzes(hibastringek, dr, importkuldemeny);
                        HulladekszallitasSzolgaltatasEllenorzesJavitas(dr);

                        bool importFillOrzesiIdoAutomatikusanJavitott = false;
                        // The reference flag reports whether the row load itself corrected the
                        // retention time. OrzesiIdoJavitas can then set it as well.
                        importkuldemeny.FillEntityfromImportDataRow(dr, ref importFillOrzesiIdoAutomatikusanJavitott);
                        // The entity's serial number is set again after loading, so that it
                        // matches the wrapper's value given above.
                        importkuldemeny.GetEntity().Sorszam = i + 1 + startSorszam;
                        importFillOrzesiIdoAutomatikusanJavitott =
                            OrzesiIdoJavitas(importkuldemeny, importFillOrzesiIdoAutomatikusanJavitott);

                        // The weight check runs before the "AUTO" promotion below, and that
                        // promotion never overwrites "FALSE", so a weight error always wins.
                        OrzesiIdoEllenorzes(hibastringek, importkuldemeny);

                        // For example, an empty retention time that was filled from the settings
                        // turns an "OK" row into "AUTO", but leaves a "FALSE" row unchanged.
                        if (importkuldemeny.ImportStatusz != "FALSE" && importFillOrzesiIdoAutomatikusanJavitott)
                            importkuldemeny.ImportStatusz = "AUTO";

                        // An inverse K_CSA shipment without a house number gets "." as a
                        // placeholder. CserecsomagokEllenorzese later replaces it with the
                        // partner's address name when the partner is delivered to "PM".
                        if (importkuldemeny.IsInverz && importkuldemeny.Kulonszolgaltatasok != null && importkuldemeny.Kulonszolgaltatasok.Contains("K_CSA") && string.IsNullOrEmpty(importkuldemeny.CimzettKozteruletHazszam))
                        {
                            importkuldemeny.SetCimzettHazszam(".");
                        }
                        string javitottTelepules;
                        string javitottKozteruletJelleg;
                        // Only non-empty corrections are applied. The check itself may already
                        // have set "FALSE" and added the HIBASCIMADAT message.
                        CimadatEllenorzes(hibastringek, importkuldemeny, out javitottTelepules, out javitottKozteruletJelleg);
                        if (javitottTelepules != "")
                            importkuldemeny.SetCimzettTelepules(javitottTelepules);
                        if (javitottKozteruletJelleg != "")
                            importkuldemeny.SetCimzettKozteruletJelleg(javitottKozteruletJelleg);

                        // This check runs on the loaded FixnapText, and its range is measured from
                        // the list's posting date.
                        FixnapEllenorzes(hibastringek, importkuldemeny);

                        // K_IDO is added to a K_IDA shipment only if neither K_IDO nor K_FNK is
                        // already present, so a fixed-day shipment never gets K_IDO here.
                        if (importkuldemeny.Kulonszolgaltatasok.Contains("K_IDA") &&
                            !importkuldemeny.Kulonszolgaltatasok.Contains("K_IDO") &&
                            !importkuldemeny.Kulonszolgaltatasok.Contains("K_FNK"))
                            importkuldemeny.Kulonszolgaltatasok.Add("K_IDO");

                        MegjegyzesEllenorzes(hibastringek, importkuldemeny);

                        // The partner is built from the shipment after all corrections above, and
                        // it shares the shipment's serial number.
                        var partner = new PartnerEntity
                        {
                            PartnerKod = importkuldemeny.Partnerkod,
                            Nev = importkuldemeny.CimzettNev,
                            Email = importkuldemeny.CimzettEmail,
                            Sorszam = importkuldemeny.Sorszam,
                            Ugyfeladat1 = importkuldemeny.UgyfelAdat1,
                            Ugyfeladat2 = importkuldemeny.UgyfelAdat2
                        };

                        // The formatted phone number is used when it is valid. Otherwise the
                        // original text is stored unchanged, and validation below judges it.
                        PartnerTelefonszamEllenorzesJavitas(importkuldemeny, partner);
                        PartnerAdatEllenorzes(hibastringek, partner, importkuldemeny);
                        // The list receiving the partner is the same object handed to
                        // PartnerEllenorzes before the loop, so partners are added to it one at a
                        // time as the rows are processed.
                        importalandoPartnerek.Add(partner);
                        importalandoKuldemenyek.Add(importkuldemeny);


                        percent = percent + novekmeny;
                        OnProgressFrissit((int)percent);
                    }

                    // With false, unmatched exchange packages are only marked "FALSE". Nothing is
                    // deleted from the notebook, because nothing has been imported to it yet.
                    CserecsomagokEllenorzese(importalandoKuldemenyek,false);

                    // Grouping fills the band from 40 to 50. Percent is passed by value, so it is
                    // set again to 50 afterwards.
                    percent = 40;
                    novekmeny = 10 / (decimal)importalandoKuldemenyek.Count;
                    var kuldemenyCsoportok = KuldemenyCsoportokOsszegyujteseCimadatokAlapjan(
                        importalandoKuldemenyek, percent, novekmeny);

                    percent = 50;
                    // The loop over address groups fills the band from 50 to 70, with one step per
                    // group.
                    novekmeny = 20 / (decimal)kuldemenyCsoportok.Count;
                    foreach (var kuldemenyCsoport in kuldemenyCsoportok)
                    {
                        // Only groups with at least one cash-on-delivery amount take part. In each
                        // such group at most one shipment keeps IsFizDijalNoveltUv, and none does
                        // if a shipment already on the list at the same address has the flag.
                        if (kuldemenyCsoport.Value.Exists(kuldemeny => kuldemeny.Utanvetel > 0))
                        {
                            Kuldemeny mar_felold0_vagy_noveltUtanvetelesSzallitmany = null;
                            // The existing shipment is matched by the same upper-cased address key
                            // that was used to group the new shipments.
                            foreach (var meglevoKuldemeny in feladoJegyzek.Kuldemenyek)
                                if (meglevoKuldemeny.IsFizDijalNoveltUv == true)
                                {
                                    if (new clsSzallitmanyCimadat(meglevoKuldemeny.GetEntity()).ToString().ToUpper().Equals(kuldemenyCsoport.Key))
                                    {
                                        mar_felold0_vagy_noveltUtanvetelesSzallitmany = meglevoKuldemeny;
                                        break;
                                    }
                                }

                            bool isMarFeloldottUtanvetelesSzallitmany = mar_felold0_vagy_noveltUtanvetelesSzallitmany != null;
                            // When the setting is on and no existing shipment carries the flag,
                            // one new shipment is chosen. Groups where a shipment already has the
                            // flag, or where any shipment's service string contains "BER", are
                            // skipped.
                            if (alapbeallitasok.SzallitasiDij && !isMarFeloldottUtanvetelesSzallitmany)
                            {
                                if (!kuldemenyCsoport.Value.Exists(kUVSZ => kUVSZ.Utanvetel > 0 && kUVSZ.IsFizDijalNoveltUv) &&
                                    !kuldemenyCsoport.Value.Exists(x => x.Kulonszolgstring.Contains("BER")))
                                {
                                    // The first shipment in file order with a cash-on-delivery
                                    // amount gets the flag.
                                    var el = kuldemenyCsoport.Value.FirstOrDefault(kld => kld.Utanvetel > 0);

                                    if (el != null)
                                    {
                                        el.IsFizDijalNoveltUv = true;
                                        if (el.ImportStatusz != "FALSE")
                                            el.ImportStatusz = "AUTO";
                                    }
                                }
                            }
                            // Only one flag is kept per group. For example, if three shipments are
                            // flagged and none exists on the list, index 0 keeps the flag and
                            // indexes 1 and 2 lose it and become "AUTO". If one exists on the
                            // list, the loop starts at 0 and clears all three.
                            var fizDjaljaNoveltUvKuldemenyek = kuldemenyCsoport.Value.FindAll(k => k.IsFizDijalNoveltUv);
                            if (fizDjaljaNoveltUvKuldemenyek != null)
                            {
                                if (fizDjaljaNoveltUvKuldemenyek.Count > 0)
                                {
                                    for (int i = isMarFeloldottUtanvetelesSzallitmany ? 0 : 1; i < fizDjaljaNoveltUvKuldemenyek.Count; i++)
                                    {
                                        fizDjaljaNoveltUvKuldemenyek[i].IsFizDijalNoveltUv = false;
                                        if (fizDjaljaNoveltUvKuldemenyek[i].ImportStatusz != "FALSE")
                                            fizDjaljaNoveltUvKuldemenyek[i].ImportStatusz = "AUTO";
                                    }
                                }
                            }
                        }
                        percent = percent + novekmeny;
                        OnProgressFrissit((int) percent);
                    }

                    // K_IDO added earlier from K_IDA counts as present here, so the
                    // default-service step below is then skipped for the whole import.
                    IdogaranciaVizsgalata(kerdesFeltevese, importalandoKuldemenyek);

                    percent = 70;
                    novekmeny = 30 / (decimal) importalandoKuldemenyek.Count;
                    // The final pass fills the band from 70 to 100 and builds the visible result
                    // list.
                    foreach (var importKuldemeny in importalandoKuldemenyek)
                    {
                        // Shipments that come after the stop request are left out of
                        // importkuldemenyek entirely.
                        if (IsAutoImportStop)
                            break;

                        // Only "OK" and "AUTO" shipments reach the notebook import. "FALSE"
                        // shipments stay only in the result list until they are corrected.
                        if (importKuldemeny.ImportStatusz == "OK" || importKuldemeny.ImportStatusz == "AUTO")
                            StatuszModositas(importKuldemeny);
                        else
                            EnyUVJavitas(importKuldemeny);
                        importkuldemenyek.Add(importKuldemeny);
                        percent = percent + novekmeny;
                        OnProgressFrissit((int)percent);
                    }

                    // The working list is emptied after its shipments have been moved into
                    // importkuldemenyek.
                    importalandoKuldemenyek.Clear();
                }

                OnProgressFrissit(100);
            }
            catch (Exception e)
            {
                // Both the mapping failure from CelForrasOszlopMegfeleltetesekBeallitasa and any
                // other failure end up here with the original exception kept as the inner
                // exception. The result may already hold some shipments.
                result =
                    new Exception(string.Format("{0} ({1}:{2})", hibastringek["IMPFELDHIBA"], hibastringek["ERROR"], e.Message), e);
            }

            return result;
        }

        /// <summary>
        /// For delivery codes KH_PP or KH_PM (matched on the upper-cased service text), an empty
        /// delivery place is filled with the source address. A delivery place that is already set
        /// is kept.
        /// </summary>
        private static void KezbesitesiHelyjavitas(string forrasCim, DataRow celTablaAktualisSor)
        {
            var szolgaltatasok = celTablaAktualisSor["szolgaltatasok"].ToString().ToUpper();
            if (szolgaltatasok.Contains("KH_PP")
                || szolgaltatasok.Contains("KH_PM"))
            {
                var kezbesitesi_hely = celTablaAktualisSor["kezbesito_hely"].ToString();
                if (!string.IsNullOrWhiteSpace(forrasCim) && string.IsNullOrWhiteSpace(kezbesitesi_hely))
                {
                    celTablaAktualisSor["kezbesito_hely"] = forrasCim;
                }
            }
        }

        /// <summary>
        /// A waste value is kept only for shipments whose service text contains "INV". In that case
        /// "HUL" is appended if missing, for example "INV,KH_HA" becomes "INV,KH_HA,HUL". Without
        /// "INV", the waste value is cleared. Both checks use substring matching on the whole
        /// service string.
        /// </summary>
        private static void HulladekszallitasSzolgaltatasEllenorzesJavitas(DataRow celTablaAktualisSor)
        {
            var szolgaltatasok = celTablaAktualisSor["szolgaltatasok"].ToString();
            var hulladek = celTablaAktualisSor["hulladek"].ToString();

            if (!string.IsNullOrWhiteSpace(hulladek) && !szolgaltatasok.Contains("HUL") &&
                szolgaltatasok.Contains("INV"))
                celTablaAktualisSor["szolgaltatasok"] = szolgaltatasok + "," + "HUL";

            if (!string.IsNullOrWhiteSpace(hulladek) && !szolgaltatasok.Contains("INV"))
                celTablaAktualisSor["hulladek"] = string.Empty;
        }

        /// <summary>
        /// Builds the address groups. The key is the shipment's address data as text, upper-cased,
        /// so addresses that differ only in letter case fall into the same group. Within a group,
        /// file order is kept.
        /// </summary>
        private Dictionary<string, List<Kuldemeny>> KuldemenyCsoportokOsszegyujteseCimadatokAlapjan(
            IEnumerable<Kuldemeny> importalandoKuldemenyek, decimal percent, decimal novekmeny)
        {
            var result = new Dictionary<string, List<Kuldemeny>>();
            foreach (var importalandoKuldemeny in importalandoKuldemenyek)
            {
                var cimadat = new clsSzallitmanyCimadat(importalandoKuldemeny.GetEntity());
                var kuldemenykulcs = cimadat.ToString().ToUpper();
                if (!result.ContainsKey(kuldemenykulcs))
                    result.Add(kuldemenykulcs, new List<Kuldemeny>());

                result[kuldemenykulcs].Add(importalandoKuldemeny);
                percent = percent + novekmeny;
                OnProgressFrissit((int)percent);
            }

            return result;
        }

        /// <summary>
        /// Partners failing validation make the shipment "FALSE" and add one generic message after
        /// "; ". The partner itself is still added to the list.
        /// </summary>
        private static void PartnerAdatEllenorzes(Dictionary<string, string> hibastringek, PartnerEntity partner,
            Kuldemeny importkuldemeny)
        {
            if (!PartnerEllenorzes.ErvenyesPartnerAdat(partner, hibastringek,
                PartnerEllenorzes.EllenorzesTipus.PartnerImportalas, 150))
            {
                importkuldemeny.ImportHibauzenet = importkuldemeny.ImportHibauzenet +
                                                (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") +
                                                hibastringek["HIBASPARTNERADAT"];
                importkuldemeny.ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// When the shipment has no phone number, the partner's phone number is left as it is.
        /// </summary>
        private static void PartnerTelefonszamEllenorzesJavitas(Kuldemeny importkuldemeny, PartnerEntity partner)
        {
            if (!string.IsNullOrEmpty(importkuldemeny.Telefonszam))
            {
                var telefonszam = PartnerEllenorzes.TelefonszamFormazas(importkuldemeny.Telefonszam);
                partner.Telefonszam = telefonszam.isValid ? telefonszam.FormazottErtek : telefonszam.EredetiErtek;
            }
        }

        /// <summary>
        /// The flag passed in is returned unchanged when a retention time is already present, so a
        /// correction reported by the row load is not lost.
        /// </summary>
        private bool OrzesiIdoJavitas(Kuldemeny importkuldemeny, bool automatikusanJavitott)
        {
            if (string.IsNullOrEmpty(importkuldemeny.OrzesiIdo))
            {
                importkuldemeny.OrzesiIdo = alapbeallitasok.OrzesiIdo;
                automatikusanJavitott = true;
            }

            return automatikusanJavitott;
        }

        /// <summary>
        /// The check applies only when the retention time is not "0". For example, Tomeg 40001 with
        /// retention time "5" fails, while 40000 passes, and any weight passes with "0".
        /// </summary>
        private void OrzesiIdoEllenorzes(Dictionary<string, string> hibastringek, Kuldemeny importkuldemeny)
        {
            if (importkuldemeny.OrzesiIdo != "0" && importkuldemeny.Tomeg > 40000)
            {
                importkuldemeny.ImportHibauzenet = importkuldemeny.ImportHibauzenet +
                                                (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") +
                                                ErrorMessageProvider.GetErrorMessages()
                                                    .HIBAS_ORZESI_IDO_40000;
                importkuldemeny.ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// Empty cells are allowed. A non-empty payment, declared value or weight must be an
        /// integer. All three are checked with non-short-circuit "|", and at most one message is
        /// added even if several fail.
        /// </summary>
        private static void ArufizetesErtekNyilvanitasEsTomegEllenorzes(Dictionary<string, string> hibastringek,
            DataRow celTablaAktualisSor, Kuldemeny importkuldemeny)
        {
            bool arufizetesHibas = !string.IsNullOrEmpty(celTablaAktualisSor["arufizetes"].ToString()) &&
                                   !celTablaAktualisSor["arufizetes"].ToString().IsInteger();
            bool erteknyilvanitasHibas = !string.IsNullOrEmpty(celTablaAktualisSor["erteknyilvanitas"].ToString()) &&
                                         !celTablaAktualisSor["erteknyilvanitas"].ToString().IsInteger();
            bool tomegHibas = !string.IsNullOrEmpty(celTablaAktualisSor["tomeg"].ToString()) &&
                              !celTablaAktualisSor["tomeg"].ToString().IsInteger();
            if (arufizetesHibas | erteknyilvanitasHibas | tomegHibas)
            {
                importkuldemeny.ImportHibauzenet = importkuldemeny.ImportHibauzenet +
                                                (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") +
                                                hibastringek["IMPCSAKEGESZLEHET"];
                importkuldemeny.ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// Checks the recipient address with the address validator and returns the corrected town
        /// and street type, or empty strings. The caller applies the non-empty values.
        /// </summary>
        private void CimadatEllenorzes(Dictionary<string, string> hibastringek, Kuldemeny importkuldemeny,
            out string javitottTelepules, out string javitottKozteruletJelleg)
        {
            javitottTelepules = "";
            javitottKozteruletJelleg = "";
            CimekEntity cim = new CimekEntity
            {
                Irsz = importkuldemeny.CimzettIranyitoszam,
                Telepules = importkuldemeny.CimzettTelepules,
                KozteruletNev = importkuldemeny.CimzettKozteruletNev,
                Jelleg = importkuldemeny.CimzettKozteruletJelleg,
                Hazszam = importkuldemeny.CimzettKozteruletHazszam,
                Megnevezes = importkuldemeny.CimadatMegnevezes,
                KezbesitesiMod = importkuldemeny.KezbHely
            };
           
            // With reduced address checking, a "HA" or "RA" delivery whose more detailed address
            // check fails gets "-" as house number on both the check copy and the shipment. The
            // full check that follows then sees the replaced value, and the message text collected
            // so far is emptied.
            if (alapbeallitasok.CsokkentettCimEllenorzes)
            {
                if (cim.KezbesitesiMod == "HA" || cim.KezbesitesiMod == "RA")
                {

                    if (!PartnerEllenorzes.ErvenyesKozelebbiCimadat(cim,
                        "hazszammegadasakotelezohibastring",
                        "nagynagyhibasoksokhelyen",
                        "nagynagyhibasoksokhelyen",
                        "nagynagyhibasoksokhelyen",
                        "nagynagyhibasoksokhelyen",
                        out javitottKozteruletJelleg))
                    {
                        importkuldemeny.ImportHibauzenet = String.Empty;
                        cim.Hazszam = importkuldemeny.GetEntity().CimzettHazszam = "-";
                    }
                }
            }
            // The corrected street type from this call replaces any value returned by the reduced
            // check above.
            if (!PartnerEllenorzes.ErvenyesCimadat(cim,"hazszammegadasakotelezohibastring",
                        "nagynagyhibasoksokhelyen", "nagynagyhibasoksokhelyen", "nagynagyhibasoksokhelyen", "nagynagyhibasoksokhelyen", out javitottTelepules,
                    out javitottKozteruletJelleg))
            {


                importkuldemeny.ImportHibauzenet = importkuldemeny.ImportHibauzenet +
                                                (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") +
                                                hibastringek["HIBASCIMADAT"];
                importkuldemeny.ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// Only a non-empty remark is checked. The validator returns an error text, and any
        /// non-empty text fails the shipment.
        /// </summary>
        private static void MegjegyzesEllenorzes(Dictionary<string, string> hibastringek, Kuldemeny importkuldemeny)
        {
            if (!string.IsNullOrEmpty(importkuldemeny.Megjegyzes))
            {
                var megjegyzeshibaszoveg = PartnerEllenorzes.CimadatMegjegyzes(importkuldemeny.Megjegyzes
                    , hibastringek["cimadatmegjegyzesmaximumhibastring"]
                    , hibastringek["speccharhibastring"]);

                if (!string.IsNullOrEmpty(megjegyzeshibaszoveg))
                {
                    importkuldemeny.ImportHibauzenet = importkuldemeny.ImportHibauzenet +
                                                    (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet)
                                                        ? ""
                                                        : "; ") +
                                                    megjegyzeshibaszoveg;
                    importkuldemeny.ImportStatusz = "FALSE";
                }
            }
        }

        /// <summary>
        /// A fixed day must be a weekday within the range given by fnk_day_diff, measured from the
        /// posting date. A text that cannot be parsed at positions 0–3, 5–6 and 8–9, for example
        /// one shorter than ten characters, also fails, through the catch.
        /// </summary>
        private void FixnapEllenorzes(Dictionary<string, string> hibastringek, Kuldemeny importkuldemeny)
        {
            if (!string.IsNullOrEmpty(importkuldemeny.FixnapText))
            {
                bool bFlag = false;
                int iMin = 0;
                int iMax = 0;

                fnk_day_diff(feladoJegyzek.Feladas, ref iMin, ref iMax);
                try
                {
                    var d = new DateTime(int.Parse(importkuldemeny.FixnapText.Substring(0, 4)),
                        int.Parse(importkuldemeny.FixnapText.Substring(5, 2)),
                        int.Parse(importkuldemeny.FixnapText.Substring(8, 2)));
                    var t = d.Date - feladoJegyzek.Feladas.Date;

                    // For a Monday posting the allowed offsets are 2 to 14, so a day 1 or 15 days
                    // later fails, and so does a Saturday at offset 5.
                    if (t.Days > iMax || t.Days < iMin || d.DayOfWeek == DayOfWeek.Sunday ||
                        d.DayOfWeek == DayOfWeek.Saturday)
                        bFlag = true;
                }
                catch
                {
                    bFlag = true;
                }

                if (bFlag)
                {
                    importkuldemeny.ImportHibauzenet = importkuldemeny.ImportHibauzenet +
                                                    (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") +
                                                    hibastringek["HIBASFIXNAP"];
                    importkuldemeny.ImportStatusz = "FALSE";
                }
            }
        }

        /// <summary>
        /// Uses the keys of the current mapping, so it must run after
        /// CelForrasOszlopMegfeleltetesekBeallitasa has replaced that mapping.
        /// </summary>
        private void CelTablaOszlopainakBellitasa(DataTable kuldemenyAdatokCelTabla)
        {
            foreach (string szotarOszlopElem in oszlopMegfeleltetes.Keys)
                kuldemenyAdatokCelTabla.Columns.Add(szotarOszlopElem);
        }

        /// <summary>
        /// Without a header row, a saved column structure is required unless this is an automatic
        /// import. With a header row, the source columns are matched to the target ids by name.
        /// </summary>
        private void CelForrasOszlopMegfeleltetesekBeallitasa(Dictionary<string, string> hibastringek)
        {
            if (!volteFejlec)
            {
                var impsz = new ImpSzerkezet(ImpSzerkezet.ImportTipus.Kuldemeny, kuldemenyOszlopSzerkezete, false);
                if (impsz.IsMentettSzerkezet || IsAutoImport)
                    OszlopMegfeleltetesekBeallitasa(impsz.OszlopMegfeleltetes);
                else
                    throw new Exception(string.Format("{0} ({1}:{2})", hibastringek["IMPFELDHIBA"],
                        hibastringek["ERROR"],
                        hibastringek["IMPSZERKHIANY"]));
            }
            else
            {
                OszlopMegfeleltetesekBeallitasa(GetOszlopok());
            }
        }

        /// <summary>
        /// Copies the source rows one to one into the target table, column by column through the
        /// mapping. Each target column keeps the source row's value only if it has a non-empty
        /// mapping and the source has that column.
        /// </summary>
        private void ForrasAdatokMasolasaACelTablaba(DataTable kuldemenyAdatokCelTabla)
        {
            for (var index = 0; index < kuldemenyAdatokForrasTabla.Rows.Count; index++)
            {
                var newRow = kuldemenyAdatokCelTabla.NewRow();
                foreach (DataColumn szotarOszlopElem in kuldemenyAdatokCelTabla.Columns)
                {
                    // Target columns that are unmapped or missing in the source receive an empty
                    // StringBuilder instead of a source value.
                    object value = new StringBuilder("");

                    if (oszlopMegfeleltetes.ContainsKey(szotarOszlopElem.ColumnName) &&
                        !string.IsNullOrEmpty(oszlopMegfeleltetes[szotarOszlopElem.ColumnName]) &&
                        kuldemenyAdatokForrasTabla.Columns.Contains(oszlopMegfeleltetes[szotarOszlopElem.ColumnName]))
                        value = kuldemenyAdatokForrasTabla.Rows[index][oszlopMegfeleltetes[szotarOszlopElem.ColumnName]];

                    newRow[szotarOszlopElem.ColumnName] = value;
                }

                kuldemenyAdatokCelTabla.Rows.Add(newRow);
            }
        }


        /// <summary>
        /// When no shipment carries K_IDO, K_IDO is added to every shipment without K_FNK, but only
        /// if default services are enabled for import and the settings contain the entry "K_IDO;1".
        /// </summary>
        private void IdogaranciaVizsgalata(KerdesFelteveseDelegate kerdesFeltevese,
            List<Kuldemeny> importalandoKuldemenyek)
        {

            var idő_letezik_importban = importalandoKuldemenyek.FirstOrDefault(K => K.Kulonszolgaltatasok.Contains("K_IDO")) != null;
            if (!idő_letezik_importban)
            {
                SzuksegeseIdogarancia = false;
                if (alapbeallitasok.AlapertelmezettKulonszolgaltatasokImport)
                    SzuksegeseIdogarancia = alapbeallitasok.Kulonszolgaltatasok.Contains("K_IDO;1");
                if (SzuksegeseIdogarancia)
                    importalandoKuldemenyek.ForEach(K =>
                    {
                        if (!K.Kulonszolgaltatasok.Contains("K_FNK"))
                            K.Kulonszolgaltatasok.Add("K_IDO");
                    });
            }
        }

        /// <summary>
        /// Called in the final pass for shipments whose status is neither "OK" nor "AUTO".
        /// </summary>
        private void EnyUVJavitas(Kuldemeny importkuldemeny)
        {
            decimal ert = 0;
            if (importkuldemeny.Utanvetel > 0 && !importkuldemeny.Kulonszolgaltatasok.Contains("K_UVT"))
            {
                ert = importkuldemeny.Utanvetel;
                importkuldemeny.Utanvetel = ert;
            }

            if (importkuldemeny.Ertek > 0 && !importkuldemeny.Kulonszolgaltatasok.Contains("K_ENY"))
            {
                ert = importkuldemeny.Ertek;
                importkuldemeny.Ertek = ert;
            }
        }

        /// <summary>
        /// Sends one shipment to the notebook import and sets its status from the numeric result.
        /// </summary>
        private void StatuszModositas(Kuldemeny importkuldemeny)
        {
            var hibauzenet = string.Empty;
            var modositottkuldemeny = importkuldemeny.GetEntity();

            // The combined-delivery flag is set before the import call, so the notebook sees it. A
            // result of 1 clears it again.
            if (this.alapbeallitasok.SzallitmanyEgyuttesKezbesitese)
            {
                modositottkuldemeny.IsSzallitmanyKezelt = true;
            }
            var aps =
                feladoJegyzek.DalvorixJegyzek.KuldemenyImport(ref modositottkuldemeny, ref hibauzenet, alapbeallitasok.AlapertelmezettKulonszolgaltatasokImport);
            // With default services switched on, the call above is only a test run. After it
            // passes, each preferred service missing from the shipment is tried one at a time in a
            // test run, and one whose attempt returns an error is removed again. A final call that
            // is no test imports the shipment and gives the result used below.
            if (aps != 1 && alapbeallitasok.AlapertelmezettKulonszolgaltatasokImport)
            {
                foreach (var szolg in alapertelmezesreJeloltKulonszolgaltatasok)
                {
                    if (!modositottkuldemeny.Kulonszolgaltatasok.Contains(szolg))
                    {
                        hibauzenet = String.Empty;
                        modositottkuldemeny.Kulonszolgaltatasok.Add(szolg);
                        aps = feladoJegyzek.DalvorixJegyzek.KuldemenyImport(ref modositottkuldemeny, ref hibauzenet, true);
                        if (!string.IsNullOrEmpty(hibauzenet))
                        {
                            Logolas.Instance.ErrorFormat("Preferalt szolg beállítása nem sikerült: {0}, {1}", szolg, hibauzenet);
                            modositottkuldemeny.Kulonszolgaltatasok.Remove(szolg);
                        }
                    }
                }

                aps = feladoJegyzek.DalvorixJegyzek.KuldemenyImport(ref modositottkuldemeny, ref hibauzenet, false);
            }

            // The notebook may hand back another entity through the reference parameter. The
            // wrapper then takes it, so later changes such as IsSzallitmanyKezelt apply to the
            // stored entity.
            if (!modositottkuldemeny.Equals(importkuldemeny.GetEntity()))
                importkuldemeny.SetUjKuldemenyEntitas(modositottkuldemeny);

            // A result of 1 gives "FALSE", and 2 gives "AUTO". A result of 0 gives "OK" but keeps
            // an earlier "AUTO". Any other value leaves the status as it was.
            switch (aps)
            {
                case 1:
                    importkuldemeny.ImportStatusz = "FALSE";
                    modositottkuldemeny.IsSzallitmanyKezelt = false;
                    break;

                case 0:
                    if (importkuldemeny.ImportStatusz != "AUTO")
                        importkuldemeny.ImportStatusz = "OK";
                    break;

                case 2:
                    importkuldemeny.ImportStatusz = "AUTO";
                    break;
            }

            // The notebook's message, if any, is appended after earlier messages.
            importkuldemeny.ImportHibauzenet = importkuldemeny.ImportHibauzenet +
                                            (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") +
                                            hibauzenet;
        }

        private void CimadatModositas(Kuldemeny impkuld, KuldemenyEntity modositottEntity)
        {
            var csc = new clsSzallitmanyCimadat(modositottEntity);
            var camodEntit = impkuld.GetEntity();

            feladoJegyzek.DalvorixJegyzek.UpdateCimadat(ref camodEntit, csc);
        }

        private void CimValtozasokAtvezetese(KuldemenyEntity modositaselottikuldemeny,
            KuldemenyEntity modositottkuldemeny,
            out string javitottTelepules, out string javitottKozteruletJelleg)
        {
            javitottTelepules = "";
            javitottKozteruletJelleg = "";
            var cimAdatokManager = CimAdatokManager.GetInstance();
            var ayc = cimAdatokManager.ErvenyesKozteruletJelleg(modositaselottikuldemeny.CimzettKozteruletJelleg,
                out javitottKozteruletJelleg);
            if (!ayc)
                if (modositaselottikuldemeny.CimzettKozteruletJelleg != modositottkuldemeny.CimzettKozteruletJelleg)
                {
                    foreach (var kuldemeny in importkuldemenyek)
                    {
                        if (!kuldemeny.GetEntity().Equals(modositottkuldemeny))
                        {
                            if (!string.IsNullOrEmpty(kuldemeny.CimzettKozteruletJelleg))
                            {
                                if (kuldemeny.CimzettKozteruletJelleg == modositaselottikuldemeny.CimzettKozteruletJelleg)
                                {
                                    var impstat = kuldemeny.ImportStatusz;
                                    if (kuldemeny.ImportStatusz == "FALSE")
                                    {
                                        kuldemeny.GetEntity().CimzettKozteruletJelleg =
                                            modositottkuldemeny.CimzettKozteruletJelleg;
                                        StatuszModositas(kuldemeny);
                                    }
                                    else
                                    {
                                        CimadatModositas(kuldemeny, modositottkuldemeny);
                                    }

                                    kuldemeny.ImportStatusz = impstat;
                                }
                            }
                        }
                    }

                    modositaselottikuldemeny.CimzettKozteruletJelleg = modositottkuldemeny.CimzettKozteruletJelleg;
                }

            var ayd = cimAdatokManager.ErvenyesTelepules(modositaselottikuldemeny.CimzettTelepules);
            if (!ayd)
                if (modositaselottikuldemeny.CimzettTelepules != modositottkuldemeny.CimzettTelepules)
                {
                    foreach (var kuldemeny in importkuldemenyek)
                    {
                        if (!kuldemeny.GetEntity().Equals(modositottkuldemeny))
                        {
                            if (kuldemeny.CimzettTelepules == modositaselottikuldemeny.CimzettTelepules)
                            {
                                if (cimAdatokManager.IranyitoszamEsTelepulesLetezik(kuldemeny.CimzettIranyitoszam,
                                    modositottkuldemeny.CimzettTelepules, out javitottTelepules))
                                {
                                    var importstatusz = kuldemeny.ImportStatusz;
                                    if (kuldemeny.ImportStatusz == "FALSE")
                                    {
                                        kuldemeny.GetEntity().CimzettTelepules =
                                            modositottkuldemeny.CimzettTelepules;
                                        StatuszModositas(kuldemeny);
                                    }
                                    else
                                    {
                                        CimadatModositas(kuldemeny, modositottkuldemeny);
                                    }

                                    kuldemeny.ImportStatusz = importstatusz;
                                }
                            }
                        }
                    }

                    modositaselottikuldemeny.CimzettTelepules = modositottkuldemeny.CimzettTelepules;
                }

            if (modositaselottikuldemeny.CimzettNev != modositottkuldemeny.CimzettNev
                || modositaselottikuldemeny.CimzettIrsz != modositottkuldemeny.CimzettIrsz
                || modositaselottikuldemeny.CimzettTelepules != modositottkuldemeny.CimzettTelepules
                || modositaselottikuldemeny.CimzettKozterulet != modositottkuldemeny.CimzettKozterulet
                || modositaselottikuldemeny.CimzettKozteruletJelleg != modositottkuldemeny.CimzettKozteruletJelleg
                || modositaselottikuldemeny.CimzettHazszam != modositottkuldemeny.CimzettHazszam
                || modositaselottikuldemeny.CimadatMegnevezes != modositottkuldemeny.CimadatMegnevezes)
            {
                foreach (var kuldemeny in importkuldemenyek)
                {
                    if (!kuldemeny.GetEntity().Equals(modositottkuldemeny))
                    {
                        if (kuldemeny.CimzettNev == modositaselottikuldemeny.CimzettNev
                            && kuldemeny.CimzettIranyitoszam == modositaselottikuldemeny.CimzettIrsz
                            && kuldemeny.CimzettTelepules == modositaselottikuldemeny.CimzettTelepules
                            && kuldemeny.CimzettKozteruletNev == modositaselottikuldemeny.CimzettKozterulet
                            && kuldemeny.CimzettKozteruletJelleg == modositaselottikuldemeny.CimzettKozteruletJelleg
                            && kuldemeny.CimzettKozteruletHazszam == modositaselottikuldemeny.CimzettHazszam
                            && kuldemeny.CimadatMegnevezes == modositaselottikuldemeny.CimadatMegnevezes)
                        {
                            var impstat = kuldemeny.ImportStatusz;
                            if (kuldemeny.ImportStatusz == "FALSE")
                            {
                                kuldemeny.GetEntity().CimzettNev = modositottkuldemeny.CimzettNev;
                                kuldemeny.GetEntity().CimzettIrsz = modositottkuldemeny.CimzettIrsz;
                                kuldemeny.GetEntity().CimzettTelepules = modositottkuldemeny.CimzettTelepules;
                                kuldemeny.GetEntity().CimzettKozterulet = modositottkuldemeny.CimzettKozterulet;
                                kuldemeny.GetEntity().CimzettKozteruletJelleg =
                                    modositottkuldemeny.CimzettKozteruletJelleg;
                                kuldemeny.GetEntity().CimzettHazszam = modositottkuldemeny.CimzettHazszam;
                                kuldemeny.GetEntity().CimadatMegnevezes = modositottkuldemeny.CimadatMegnevezes;
                                StatuszModositas(kuldemeny);
                            }
                            else
                            {
                                CimadatModositas(kuldemeny, modositottkuldemeny);
                            }

                            kuldemeny.ImportStatusz = impstat;
                        }
                    }
                }

                modositaselottikuldemeny.CimzettNev = modositottkuldemeny.CimzettNev;
                modositaselottikuldemeny.CimzettIrsz = modositottkuldemeny.CimzettIrsz;
                modositaselottikuldemeny.CimzettTelepules = modositottkuldemeny.CimzettTelepules;
                modositaselottikuldemeny.CimzettKozterulet = modositottkuldemeny.CimzettKozterulet;
                modositaselottikuldemeny.CimzettKozteruletJelleg = modositottkuldemeny.CimzettKozteruletJelleg;
                modositaselottikuldemeny.CimzettHazszam = modositottkuldemeny.CimzettHazszam;
                modositaselottikuldemeny.CimadatMegnevezes = modositottkuldemeny.CimadatMegnevezes;
            }
        }

        /// <summary>
        /// Létrehozza a sorok megadott számú másolatát és inverz küldeménypéldányait.
        /// </summary>
        /// <param name="kuldemenyAdatokCelTabla"></param>
        private void MasolatokInverzekLetrehozasa(DataTable kuldemenyAdatokCelTabla)
        {
            // The new rows are collected in a separate table and merged in at the end, because
            // adding rows to a DataTable while its Rows are being enumerated with foreach throws.
            DataTable kuldemenyMasolatok = new DataTable();
            foreach (DataColumn szotarOszlopElem in kuldemenyAdatokCelTabla.Columns)
                kuldemenyMasolatok.Columns.Add(szotarOszlopElem.ColumnName);
            foreach (DataRow row in kuldemenyAdatokCelTabla.Rows)
            {
                // Rows whose comma-split service list contains "CSE" get neither copies nor
                // inverses.
                bool bTovabbMehetUgyanisCSEIsVanBenne = true;
                if (row["szolgaltatasok"] != null &&
                    row["szolgaltatasok"].ToString().Split(',')
                        .Contains("CSE")) bTovabbMehetUgyanisCSEIsVanBenne = false;
                if (bTovabbMehetUgyanisCSEIsVanBenne)
                {
                    // DBNull cells become empty text.
                    string masolatokSzama = !row.IsNull("masolatok_szama")
                        ? row["masolatok_szama"].ToString()
                        : string.Empty;
                    string inverzMasolat = !row.IsNull("inverz_masolat") ? row["inverz_masolat"].ToString() : string.Empty;

                    int inverzMasolatokDarabszama;
                    const int maxDarabszam = 999;
                    // Only digit-only text counts. "" passes All but fails TryParse, so it makes
                    // no copies, and text such as "+3" or "-1" is rejected outright.
                    if (masolatokSzama.All(char.IsDigit))
                    {
                        if (int.TryParse(masolatokSzama, out inverzMasolatokDarabszama) &&
                            inverzMasolatokDarabszama > 0)
                        {
                            // The count is capped at 999. For example, "5000" makes 999 copies.
                            if (inverzMasolatokDarabszama > maxDarabszam) inverzMasolatokDarabszama = maxDarabszam;
                            for (var j = 0; j < inverzMasolatokDarabszama; j++)
                            {
                                // Each plain copy keeps the row's services except EFC_E, EFC_T,
                                // EFF_T and EFF_E, and the remaining codes keep their order.
                                string[] elutasitando_szolgaltatas = {
                                    "EFC_E",
                                    "EFC_T",
                                    "EFF_T",
                                    "EFF_E"
                                };
                                // ImportRow copies the values into a new row at the end. That row
                                // is then read back by index so it can be changed.
                                kuldemenyMasolatok.ImportRow(row);
                                DataRow newRow = kuldemenyMasolatok.Rows[kuldemenyMasolatok.Rows.Count - 1];
                                if (!row.IsNull("szolgaltatasok"))
                                {
                                    string ujSzolgaltatasok = string.Empty;
                                    foreach (var tempElem in newRow["szolgaltatasok"].ToString()
                                        .Split(','))
                                    if (!elutasitando_szolgaltatas.Contains(tempElem))
                                        ujSzolgaltatasok += (!ujSzolgaltatasok.Equals(string.Empty) ? "," : "") +
                                                            tempElem;
                                newRow["szolgaltatasok"] = ujSzolgaltatasok;
                                }
                            }
                        }
                    }
                   
                  
                    // A row whose services include a KH_ code other than KH_HA or KH_RA gets no
                    // inverse copies. Plain copies are made before this test, so they are
                    // unaffected.
                    var temp = row["szolgaltatasok"].ToString()
                        .Split(',');
                    if (!temp.Contains("KH_HA") && !temp.Contains("KH_RA"))
                        if (temp.FirstOrDefault(x => x.StartsWith("KH_")) != null) continue; //nem belföldi ily módon nem történik inverzelményrögzítés
                    if (inverzMasolat.All(char.IsDigit))
                    {
                        if (int.TryParse(inverzMasolat, out inverzMasolatokDarabszama) && inverzMasolatokDarabszama > 0)
                        {
                            // For example, inverz_masolat "2" on a row with "IDO" adds two rows
                            // with services "INV,KH_HA,ORZ_0,IDO" and weight, payment and declared
                            // value set to "0".
                            if (inverzMasolatokDarabszama > 999) inverzMasolatokDarabszama = 999;
                            for (var j = 0; j < inverzMasolatokDarabszama; j++)
                            {
                                kuldemenyMasolatok.ImportRow(row);
                                DataRow newRow = kuldemenyMasolatok.Rows[kuldemenyMasolatok.Rows.Count - 1];
                                newRow["szolgaltatasok"] = "INV,KH_HA,ORZ_0" + (temp.Contains("IDO") ? ",IDO" : "");
                                newRow["tomeg"] = "0";
                                newRow["arufizetes"] = "0";
                                newRow["erteknyilvanitas"] = "0";
                            }
                        }
                    }
                }
            }

            // The target table has no primary key, so Merge appends the collected rows after the
            // originals. For example, one row with masolatok_szama "3" and inverz_masolat "2"
            // becomes six rows.
            kuldemenyAdatokCelTabla.Merge(kuldemenyMasolatok);
        }

        /// <summary>
        /// Párosítja a cserecsomagokat az alapcsomagjaikkal, a pár nélkülieket hibásnak jelöli.
        /// </summary>
        /// <param name="importalandoKuldemenyek"></param>
        /// <param name="UjraEllenorzes">Ha igaz, a pár nélküli, már felvett küldemények törlődnek a jegyzékből.</param>
        public void CserecsomagokEllenorzese(List<Kuldemeny> importalandoKuldemenyek, bool UjraEllenorzes)
        {
            // Pairs every K_CSE shipment with one K_CSA shipment and marks the rest "FALSE". It is
            // also public so that the pairing can be checked again later. With UjraEllenorzes
            // true, unmatched shipments that are not "FALSE" are deleted from the notebook before
            // they are marked.
            if (importalandoKuldemenyek == null)
                return;
            foreach (var k1 in importalandoKuldemenyek)
            {
                // All pairing marks are reset first, so a second run starts clean and does not
                // keep pairs from the previous run.
                k1.AlapCsomagSorszamImportSoran = 0;
                k1.CsereCsomagSorszamImportSoran = 0;
                k1.CsereCsomagHianyImportSoran = false;
                k1.AlapCsomagHianyImportSoran = false;
            }
            var cseresek1 = importalandoKuldemenyek.Where(k => k.Kulonszolgaltatasok.Contains("K_CSE"));

            foreach (var k1 in cseresek1)
            {
                // A K_CSA candidate must not be paired yet and must have the same recipient name.
                // Because "&&" binds tighter than "||", it must also match either on the full
                // address, when the K_CSE is delivered "HA", or on postal code and town, when it
                // is "PM". Any other delivery place never matches.
                var alapcsomagok = importalandoKuldemenyek.Where(k => k.Kulonszolgaltatasok.Contains("K_CSA") && k.AlapCsomagSorszamImportSoran == 0 && k.CimzettNev == k1.CimzettNev && (k1.KezbHely == "HA" && k.CimzettTeljesCim == k1.CimzettTeljesCim || (k1.KezbHely == "PM" && k.CimzettIranyitoszam == k1.CimzettIranyitoszam && k.CimzettTelepules == k1.CimzettTelepules)));
                var alapcsomag = alapcsomagok.FirstOrDefault();
                if (alapcsomag != null)
                {
                    // The pair records each other's serial numbers. Since serial numbers start at
                    // 1, a non-zero AlapCsomagSorszamImportSoran removes that K_CSA from later
                    // searches. For example, if two K_CSE shipments share one matching K_CSA, the
                    // second one stays unmatched.
                    k1.CsereCsomagSorszamImportSoran = alapcsomag.Sorszam;
                    alapcsomag.AlapCsomagSorszamImportSoran = k1.Sorszam;

                    // This replaces the "." placeholder set during row processing with the K_CSE's
                    // address name.
                    if (alapcsomag.CimzettKozteruletHazszam == "." && k1.KezbHely == "PM")
                        alapcsomag.SetCimzettHazszam(k1.CimadatMegnevezes);
                }
                else
                {
                    if (UjraEllenorzes)
                    {
                        if (k1.ImportStatusz != "FALSE")
                        {
                            feladoJegyzek.DalvorixJegyzek.KuldemenyTorles(k1.GetEntity(), false);
                        }
                    }
                    // The message replaces any earlier message instead of being appended to it.
                    k1.ImportStatusz = "FALSE";
                    k1.ImportHibauzenet = Lokalizacio.Instance.GetUIString("HIANYZOCSERECSOMAG");
                    k1.CsereCsomagHianyImportSoran = true;
                }
            }
            // Any K_CSA shipment left without a K_CSE partner is failed the same way.
            foreach (var k1 in importalandoKuldemenyek.Where(k => k.Kulonszolgaltatasok.Contains("K_CSA") && k.AlapCsomagSorszamImportSoran == 0))
            {
                if (UjraEllenorzes)
                {
                    if (k1.ImportStatusz != "FALSE")
                    {
                        feladoJegyzek.DalvorixJegyzek.KuldemenyTorles(k1.GetEntity(), false);
                    }
                }
                k1.ImportStatusz = "FALSE";
                k1.ImportHibauzenet = Lokalizacio.Instance.GetUIString("HIANYZOALAPCSOMAG");
                k1.AlapCsomagHianyImportSoran = true;
            }
        }

        /// <summary>
        /// After a shipment has been edited in the wizard, its message is cleared and its status
        /// becomes "OK", unless it is "AUTO". With javitas set, the wrapper takes the entity that
        /// the notebook last edited.
        /// </summary>
        public void KuldemenyVarazsloUtan(KuldemenyEntity modositaselottikuldemenyEntity, Kuldemeny modositottkuldemeny,
            bool javitas)
        {
            modositottkuldemeny.ImportHibauzenet = "";
            if (modositottkuldemeny.ImportStatusz != "AUTO")
                modositottkuldemeny.ImportStatusz = "OK";
            if (javitas)
                modositottkuldemeny.SetUjKuldemenyEntitas(feladoJegyzek.DalvorixJegyzek.oUtoljaraVarazsoltEntitas);

            var csc = modositottkuldemeny.GetEntity();
        }

        /// <summary>
        /// The notebook delete follows the same rule as the final processing pass, where only
        /// non-"FALSE" shipments are handed to the notebook. Every shipment is removed from the
        /// result list.
        /// </summary>
        public void ImportKuldemenyTorles(Kuldemeny importkuldemeny)
        {
            if (importkuldemeny.ImportStatusz != "FALSE")
                feladoJegyzek.DalvorixJegyzek.KuldemenyTorles(importkuldemeny.GetEntity(), false);
            importkuldemenyek.Remove(importkuldemeny);
        }

        /// <summary>
        /// Returns null on success, or the caught exception. In that case the posting list may
        /// already be partly committed.
        /// </summary>
        public Exception Lezar()
        {
            Exception result = null;
            try
            {
                // Partner and address pairs are deduplicated by their text form. The first
                // shipment with a given key supplies the saved data.
                Dictionary<string, PartnerEsCimadat> partnerKeys = new Dictionary<string, PartnerEsCimadat>();
                foreach (var kuldemeny in importkuldemenyek)
                {
                    PartnerEsCimadat pc = new PartnerEsCimadat(kuldemeny);
                    if (!partnerKeys.ContainsKey(pc.ToString()))
                        partnerKeys.Add(pc.ToString(), pc);
                }
                
           
                

                // Partners are saved only when building the partner register is enabled.
                if (alapbeallitasok.PartnertorzsEpites && partnerKeys.Count > 0)
                {
                    PartnerAdatokManager partnerAdatokManager = new PartnerAdatokManager();
                    foreach (var kv in partnerKeys)
                    {
                        partnerAdatokManager.SavePartnerEsCimadat(kv.Value.partner, kv.Value.cim, false, alapbeallitasok.Ugyfeladat1, alapbeallitasok.Ugyfeladat2, true);
                    }
                }

                // The shared partner list is cleared before the notebook closing step, so it is
                // empty even if closing fails.
                PartnerEllenorzes.ImportalandoPartnerekClear();
                // The notebook reports failure as text. A non-empty text is thrown and then
                // returned by the catch below.
                var hiba = feladoJegyzek.DalvorixJegyzek.ImportalasLezaras();
                if (!string.IsNullOrEmpty(hiba))
                    throw new Exception(hiba);

                feladoJegyzek.Save();
                feladoJegyzek.Reset();

                feladoJegyzek.DalvorixJegyzek.Reset();
                feladoJegyzek.Save();
            }
            catch (Exception e)
            {
                result = e;
            }

            return result;
        }

        /// <summary>
        /// Cancels the session. For an automatic import it also stops the final pass of a
        /// processing run that is still going. The shared partner list is cleared, the notebook
        /// import is cancelled and the posting list is reset.
        /// </summary>
        public void Megsem()
        {
            if (IsAutoImport == true)
                IsAutoImportStop = true;
            PartnerEllenorzes.ImportalandoPartnerekClear();
            feladoJegyzek.DalvorixJegyzek.ImportalasMegsem();
            feladoJegyzek.Reset();

        }

        /// <summary>
        /// The processing method takes a value of this type by reference but does not call it.
        /// </summary>
        public delegate void KerdesFelteveseDelegate();

        /// <summary>
        /// This is the signature of the ProgressRefresh event. The argument carries the percentage,
        /// from 0 to 100.
        /// </summary>
        public delegate void ProgressFrissitEventHandler(object source, ProgressFrissitEventArgs e);
    }
}
