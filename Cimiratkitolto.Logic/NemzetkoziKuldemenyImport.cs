/*
 * Turns a table of imported international shipment rows into validated NemzetkoziKuldemeny
 * objects, hands the acceptable ones to the register held by NemzetkoziFeladojegyzek, and then
 * either finalizes or discards the batch. The constructor captures the source DataTable, its
 * column structure and the settings. KuldemenyAdatokFeldolgozasa or its _WCIK twin then builds a
 * column map, copies source rows into a target table keyed by internal column ids, expands copy
 * requests into extra rows, and validates every row that has a weight, collecting '; '-separated
 * messages and an OK, AUTO or FALSE status per shipment. Shipments still OK or AUTO go through
 * StatuszModositas, which submits them via KuldemenyImport and may retry with preferred special
 * services, while ProgressRefresh reports percentages from 0 to 100. After review, Lezar saves
 * partners and closes the import, while Megsem resets the register; both clear the partners to
 * import through PartnerEllenorzes.
 */
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Logic.HelperObjects;
using Cimiratkitolto.Logic.Nemzetkozi;
using Cimiratkitolto.Model;
using Cimiratkitolto.Model.Nemzetkozi;
using ZallaZa.DralaTo;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Collections.ObjectModel;
using System.Windows.Threading;

namespace Cimiratkitolto.Logic
{
    public class NemzetkoziKuldemenyImport
    {
        #region DELEGATES

        public delegate void KerdesFelteveseDelegate();

        #endregion DELEGATES

        #region MEMBERS

        /// <summary>
        /// Settings read by this class: the special-service list parsed in the constructor, the
        /// flag that enables retrying with preferred services in StatuszModositas, and the
        /// partner-master options and customer data used by Lezar.
        /// </summary>
        private readonly Model.Alapbeallitasok alapbeallitasok;
        /// <summary>
        /// Special-service codes whose settings entry was marked with "1"; StatuszModositas adds
        /// them one by one when the register rejects a shipment and the auto-apply setting is on.
        /// </summary>
        private readonly List<string> alapertelmezesreJeloltKulonszolgaltatasok;
        private readonly Dispatcher dispatcher;
        /// <summary>
        /// Register that receives each OK or AUTO shipment through
        /// NemzetkoziJegyzek.KuldemenyImport, loses deleted shipments in ImportKuldemenyTorles, and
        /// is saved and reset by Lezar or reset by Megsem.
        /// </summary>
        private readonly NemzetkoziFeladojegyzek feladoJegyzek;
        /// <summary>
        /// Raw table as read from the file. Its extended properties TIPUS and FEJLEC are read once
        /// in the constructor; its rows are only read, copied into a separate target table before
        /// any validation.
        /// </summary>
        private readonly System.Data.DataTable kuldemenyAdatokForrasTabla;
        /// <summary>
        /// Saved column layout: each OszlopHelper pairs an internal column id (OszlopAzon) with a
        /// file column name (OszlopExcel); both column maps are built from it.
        /// </summary>
        private readonly ObservableCollection<OszlopHelper> kuldemenyOszlopSzerkezete;
        /// <summary>
        /// True when the source file had a header row; decides whether columns are matched by id or
        /// by the saved layout in CelForrasOszlopMegfeleltetesekBeallitasa.
        /// </summary>
        private readonly bool volteFejlec;
        private string importAllomanyTipusa = string.Empty;
        /// <summary>
        /// A new collection is assigned at the start of every processing call, so a reference
        /// obtained earlier from GetImportKuldemenyek does not see the shipments of a later run.
        /// </summary>
        private ObservableCollection<NemzetkoziKuldemeny> importkuldemenyek = new ObservableCollection<NemzetkoziKuldemeny>();
        /// <summary>
        /// Null until a processing method runs; then it holds one partner per shipment row with a
        /// weight, in row order.
        /// </summary>
        private List<NemzetkoziPartnerEntity> importalandoPartnerek;
        /// <summary>
        /// Column map whose keys are internal target column ids and whose values are source column
        /// names. The keys also define the columns of the target table, so the map must be set
        /// before CelTablaOszlopainakBellitasa runs.
        /// </summary>
        private Dictionary<string, string> oszlopMegfeleltetes;

        #endregion MEMBERS

        #region PROPERTIES
        /// <summary>
        /// When true, processing without a header row proceeds even without a saved layout, and
        /// Megsem also raises IsAutoImportStop.
        /// </summary>
        public bool IsAutoImport { get; set; }
        /// <summary>
        /// Read before each shipment of the submission phase; once true, the remaining shipments
        /// are neither submitted nor added to the visible list.
        /// </summary>
        public bool IsAutoImportStop { get; set; }

        /// <summary>
        /// Partners built during the last processing run; null if no run has reached the row loop
        /// yet.
        /// </summary>
        public List<NemzetkoziPartnerEntity> ImportalandoPartnerek
        {
            get
            {
                return importalandoPartnerek;
            }
        }

        /// <summary>
        /// Exposes the FEJLEC flag read from the source table, false when the property was absent.
        /// </summary>
        public bool VanFejlec
        {
            get
            {
                return volteFejlec;
            }
        }

        public bool SzuksegeseIdogarancia { get; set; }

        #endregion PROPERTIES

        #region EVENTS

        public delegate void ProgressFrissitEventHandler(object source, ProgressFrissitEventArgs e);

        /// <summary>
        /// Raised synchronously on the calling thread by OnProgressFrissit with integer
        /// percentages; processing calls it at 0, 10, 15, 20, during both row loops, and at 100.
        /// </summary>
        public event ProgressFrissitEventHandler ProgressRefresh;

        #endregion EVENTS

        #region CTOR

        /// <summary>
        /// Reads the file metadata, stores the collaborators and builds the initial column map. A
        /// null table is tolerated here, but the settings object must not be null because its
        /// special-service list is enumerated.
        /// </summary>
        public NemzetkoziKuldemenyImport(DataTable kuldemenyAdatokTabla, ObservableCollection<OszlopHelper> kuldemenyOszlopSzerkezete, NemzetkoziFeladojegyzek feladojegyzek, Dispatcher dispatcher, Model.Alapbeallitasok alapbeallitasok)
        {
            SzuksegeseIdogarancia = false;

            this.dispatcher = dispatcher;
            feladoJegyzek = feladojegyzek;
            kuldemenyAdatokForrasTabla = kuldemenyAdatokTabla;
            this.alapbeallitasok = alapbeallitasok;

            if (kuldemenyAdatokForrasTabla != null)
            {
                // The TIPUS value is cast to string directly, so a non-string value makes the
                // constructor throw InvalidCastException; there is no try block here.
                if (kuldemenyAdatokForrasTabla.ExtendedProperties.ContainsKey("TIPUS"))
                {
                    importAllomanyTipusa = (string)kuldemenyAdatokForrasTabla.ExtendedProperties["TIPUS"];
                }

                // Without a FEJLEC property the flag keeps its default false, which later sends
                // processing down the saved-layout path.
                if (kuldemenyAdatokForrasTabla.ExtendedProperties.ContainsKey("FEJLEC"))
                {
                    volteFejlec = (bool)kuldemenyAdatokForrasTabla.ExtendedProperties["FEJLEC"];
                }
            }

            this.kuldemenyOszlopSzerkezete = kuldemenyOszlopSzerkezete;

            // Initial map from the layout (id to file column); each processing call replaces it
            // through OszlopMegfeleltetesekBeallitasa before the map is used.
            oszlopMegfeleltetes = OszlopMegfeleltetesSzotarLetrehozasa();
            alapertelmezesreJeloltKulonszolgaltatasok = new List<string>();

            // áttesszük a különszolgáltatásoknál alapértelmezésként kijelöltek listába a stringlistbol
            foreach (string kks in this.alapbeallitasok.Kulonszolgaltatasok)
            {
                // Entries are "code;flag" pairs: "K_ENY;1" adds K_ENY, "K_UVT;0" adds nothing, and
                // an entry without exactly one semicolon, such as "K_ENY", splits into a single
                // part and is skipped.
                string[] keyValuePair = kks.Split(new char[] { ';' });
                if (keyValuePair.Length == 2 && keyValuePair[1] == "1")
                {
                    alapertelmezesreJeloltKulonszolgaltatasok.Add(keyValuePair[0]);
                }
            }
        }

        #endregion CTOR

        #region EVENT EMITTERS

        /// <summary>
        /// Builds the event arguments on every call, but invokes the handlers only when at least
        /// one subscriber is attached.
        /// </summary>
        protected void OnProgressFrissit(int percent)
        {
            ProgressFrissitEventArgs e = new ProgressFrissitEventArgs(percent);

            if (ProgressRefresh != null)
            {
                ProgressRefresh(this, e);
            }
        }

        #endregion EVENT EMITTERS

        #region PRIVATE METHODS

        /// <summary>
        /// Csak a (megfieltetett) adatok átvitelére szolgáló oszlopszótár módosthartatlan kulcs-érték párok
        /// </summary>
        private Dictionary<string, string> OszlopMegfeleltetesSzotarLetrehozasa()
        {
            // Maps each OszlopAzon to its OszlopExcel file column. ToDictionary throws
            // ArgumentException when two layout entries share an OszlopAzon; with a null layout
            // the result is null, and the later column setup fails inside the processing try
            // block.
            Dictionary<string, string> oszlopSzotar = null;
            if (kuldemenyOszlopSzerkezete != null)
            {
                oszlopSzotar = kuldemenyOszlopSzerkezete.ToDictionary<OszlopHelper, string, string>(x => x.OszlopAzon,
                                                                                x => x.OszlopExcel);
            }

            return oszlopSzotar;
        }

        /// <summary>
        /// Identity map (id to the same id), used when the file had a header or in the _WCIK path;
        /// source columns are then expected to be named exactly like the internal ids, and
        /// unmatched ones yield the default cell value.
        /// </summary>
        private Dictionary<string, string> GetOszlopok()
        {
            Dictionary<string, string> oszlopok = null;

            if (kuldemenyOszlopSzerkezete != null)
            {
                oszlopok = kuldemenyOszlopSzerkezete.ToDictionary<OszlopHelper, string, string>(x => x.OszlopAzon,
                                                                                x => x.OszlopAzon);
            }

            return oszlopok;
        }

        /// <summary>
        /// Replaces the map wholesale. Both processing methods call this themselves first, so a map
        /// set from outside before processing is overwritten by the layout-based or identity map.
        /// </summary>
        public void OszlopMegfeleltetesekBeallitasa(Dictionary<string, string> oszlopok)
        {
            oszlopMegfeleltetes = oszlopok;
        }

        /// <summary>
        /// Returns the live collection of the current run; ImportKuldemenyTorles removes from this
        /// same collection, so bound views see deletions.
        /// </summary>
        public ObservableCollection<NemzetkoziKuldemeny> GetImportKuldemenyek()
        {
            return importkuldemenyek;
        }

        private void fnk_day_diff(DateTime dFeladas, ref int iMin, ref int iMax)
        {
            DateTime elsoMunkanap = dFeladas.Date;
            DateTime utolsoMunkanap = dFeladas.Date;
            DateTime aktualisNap = dFeladas.Date;
            aktualisNap = aktualisNap.AddDays(2d);
            bool elsoMunkanapMegvan = false;
            int munkanapokSzama = 0;
            while (munkanapokSzama < 9)
            {
                if (aktualisNap.DayOfWeek != DayOfWeek.Saturday && aktualisNap.DayOfWeek != DayOfWeek.Sunday)
                {
                    if (!elsoMunkanapMegvan)
                    {
                        elsoMunkanapMegvan = true;
                        elsoMunkanap = aktualisNap;
                    }
                    utolsoMunkanap = aktualisNap;
                    munkanapokSzama++;
                }
                aktualisNap = aktualisNap.AddDays(1d);
            }
            iMin = (elsoMunkanap - dFeladas.Date).Days;
            iMax = (utolsoMunkanap - dFeladas.Date).Days;
        }

        /// <summary>
        /// A beolvasott adatkészlet feldolgozása import küldeményekké
        /// </summary>
        public Exception KuldemenyAdatokFeldolgozasa(ref KerdesFelteveseDelegate kerdesFeltevese, AddressParser addressParser)
        {
            // Processes the file in two phases: rows are copied and validated into shipments
            // (progress 20 to 40), then OK and AUTO shipments are submitted to the register
            // (progress 70 to 100). No exception escapes; the result is null on success or an
            // Exception whose message wraps the original text and whose inner exception is the
            // original.
            Exception hiba = null;
            importkuldemenyek = new ObservableCollection<NemzetkoziKuldemeny>();
            try
            {
                OnProgressFrissit(0);

                // Chooses between the saved-layout map and the identity map; this may throw when
                // no saved layout exists, which ends processing through the catch block below.
                CelForrasOszlopMegfeleltetesekBeallitasa();
                OnProgressFrissit(10);

                // The target table takes the source name but gets its own columns from the map
                // keys, so every later lookup by internal id, such as "tomeg" or "sorszam", reads
                // this table rather than the file.
                DataTable kuldemenyAdatokCelTabla = new DataTable(kuldemenyAdatokForrasTabla.TableName);

                CelTablaOszlopainakBellitasa(kuldemenyAdatokCelTabla);
                OnProgressFrissit(15);

                //Ha az import (forrás) tábla nem üres lefuttatja a memóriatáblán a feldolgozást
                if (kuldemenyAdatokForrasTabla != null && kuldemenyAdatokForrasTabla.Rows.Count != 0)
                {
                    // Copying must come before MasolatokLetrehozasa, because copies are made from
                    // the target rows and their sorszam values.
                    ForrasAdatokMasolasaACelTablaba(kuldemenyAdatokCelTabla);
                    MasolatokLetrehozasa(ref kuldemenyAdatokCelTabla);

                    OnProgressFrissit(20);

                    //A sorfeldolgozás progressbar állapota
                    decimal aktualisSzint = new decimal(20);

                    // Step per target row, counted over all rows including copies and rows without
                    // weight: 8 rows give 2.5 points each. Only rows with a weight advance the
                    // bar, so with weightless rows it ends below 40.
                    decimal lepesSzint = (decimal)(20d / kuldemenyAdatokCelTabla.Rows.Count);

                    List<NemzetkoziKuldemeny> modositottKuldemenyek = new List<NemzetkoziKuldemeny>();

                    CimDarabolo helypotlo = new CimDarabolo();

                    importalandoPartnerek = new List<NemzetkoziPartnerEntity>();

                    // Registers the freshly created partner list with NemzetkoziPartnerEllenorzes
                    // before any row is checked; it is cleared later through PartnerEllenorzes in
                    // Lezar or Megsem.
                    NemzetkoziPartnerEllenorzes.SetImportalandoPartnerek(importalandoPartnerek);

                    foreach (DataRow celTablaAktualisSor in kuldemenyAdatokCelTabla.Rows)
                    {
                        // Rows with an empty weight cell create no shipment; in this path their
                        // customs and document columns can still reach a shipment, because
                        // GetKuldemenyVamadatok and GetKuldemenyDokumentumok collect every row
                        // with the same sorszam.
                        if ((celTablaAktualisSor["tomeg"]).ToString() != "")
                        {
                            // Each shipment starts as OK with no message; the checks that follow
                            // can only append messages and move the status to FALSE.
                            NemzetkoziKuldemeny importkuldemeny = NemzetkoziKuldemeny.GetUjKuldemeny(feladoJegyzek, null);
                            importkuldemeny.ImportStatusz = "OK";
                            importkuldemeny.ImportHibauzenet = "";

                            // Runs on the raw row before the entity is filled, so format errors in
                            // the numeric cells are recorded even if the fill later converts those
                            // cells differently.
                            ArufizetesErtekNyilvanitasEsTomegEllenorzes(celTablaAktualisSor, importkuldemeny);

                            bool isImportEllenoriznieKell = false;

                            importkuldemeny.FillEntityfromImportDataRow(celTablaAktualisSor, ref isImportEllenoriznieKell);
                            // A non-numeric sorszam makes int.Parse throw, which aborts the whole
                            // run through the catch block instead of marking one shipment.
                            importkuldemeny.GetEntity().Sorszam = int.Parse(celTablaAktualisSor["sorszam"].ToString());

                            // AUTO is set only when the fill asked for a check and no format error
                            // has already set FALSE; later checks can still turn AUTO into FALSE.
                            if (importkuldemeny.ImportStatusz != "FALSE" && isImportEllenoriznieKell)
                            {
                                importkuldemeny.ImportStatusz = "AUTO";
                            }

                            // Each check below appends its message after a "; " separator when a
                            // message already exists, e.g. "" then "A" gives "A", and adding "B"
                            // gives "A; B", and sets the status to FALSE.
                            CimadatEllenorzes(importkuldemeny);
                            MegjegyzesEllenorzes(importkuldemeny);
                            NemzetkoziKuldemeny.KuldemenyKategoriaEllenorzes(importkuldemeny);
                            NemzetkoziKuldemeny.KuldemenyKategoriaMagyarazatEllenorzes(importkuldemeny);
                            NemzetkoziKuldemeny.ValutanemEllenorzes(importkuldemeny);
                            NemzetkoziKuldemeny.KezbesithetetlensegRendelkezesEllenorzes(importkuldemeny);
                            NemzetkoziKuldemeny.KezbesithetetlensegRendelkezesParameterEllenorzes(importkuldemeny);
                            NemzetkoziKuldemeny.KezbesithetetlensegRendelkezesSzallitasiModEllenorzes(importkuldemeny);
                            ExportEngedelySzamEllenorzes(importkuldemeny);
                            VamertekEllenorzes(importkuldemeny);
                            ArufizetesKivezetesEllenorzes(importkuldemeny);
                            // The partner is built from the filled shipment, so it carries the
                            // values as they stand after the fill and the checks above.
                            NemzetkoziPartnerEntity partner = new NemzetkoziPartnerEntity()
                                                                    {
                                                                        PartnerKod = importkuldemeny.Partnerkod,
                                                                        Nev = importkuldemeny.CimzettNev,
                                                                        Email = importkuldemeny.CimzettEmail,
                                                                        Sorszam = importkuldemeny.Sorszam,
                                                                        Ugyfeladat1 = importkuldemeny.UgyfelAdat1,
                                                                        Ugyfeladat2 = importkuldemeny.UgyfelAdat2
                                                                    };
                            PartnerTelefonszamEllenorzesJavitas(importkuldemeny, partner);
                            PartnerAdatEllenorzes(partner, importkuldemeny);
                            importalandoPartnerek.Add(partner);

                            // Customs lines and documents are gathered from all target rows
                            // sharing this shipment's sorszam; copies carry new numbers and
                            // therefore get their own copied lines.
                            importkuldemeny.GetEntity().Vamadatok = GetKuldemenyVamadatok(kuldemenyAdatokCelTabla, importkuldemeny.GetEntity().Sorszam);
                            importkuldemeny.GetEntity().Dokumentumok = GetKuldemenyDokumentumok(kuldemenyAdatokCelTabla, importkuldemeny.GetEntity().Sorszam);

                            // Runs once the customs lines are attached to the entity.
                            NemzetkoziKuldemeny.VamertekEllenorzes(importkuldemeny);

                            // The weight is formatted with the invariant culture, so the check
                            // always sees a dot as the decimal separator whatever the machine's
                            // culture.
                            string HibaUzenet = NemzetkoziKuldemeny.TomegEllenorzes(importkuldemeny, importkuldemeny.Tomeg.ToString(CultureInfo.InvariantCulture), true);
                            if (!string.IsNullOrEmpty(HibaUzenet))
                            {
                                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + HibaUzenet;
                                importkuldemeny.ImportStatusz = "FALSE";
                            }

                            // An empty base service marks the shipment type as unacceptable.
                            if (importkuldemeny.Alapszolgaltatas == "")
                            {
                                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + (ErrorMessageProvider.GetErrorMessages().KuldemenyTipusNemMegfelelo);
                                importkuldemeny.ImportStatusz = "FALSE";
                            }

                            // For a recipient country flagged as Schengen any non-zero customs
                            // value is an error.
                            if (importkuldemeny.CimzettOrszagShengeni && importkuldemeny.Vamertek != decimal.Zero)
                            {
                                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + ErrorMessageProvider.GetErrorMessages().VamertekRogziteseNemEngedelyezett;
                                importkuldemeny.ImportStatusz = "FALSE";
                            }

                            // For Schengen recipients attached customs lines are dropped and the
                            // shipment fails; otherwise the lines are validated by the shipment
                            // itself.
                            if (importkuldemeny.CimzettOrszagShengeni && importkuldemeny.GetEntity().Vamadatok.Count != 0)
                            {
                                importkuldemeny.GetEntity().Vamadatok = new List<NemzetkoziKuldemenyVamadatEntity>();
                                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + ErrorMessageProvider.GetErrorMessages().VamadatokRogziteseNemEngedelyezett;
                                importkuldemeny.ImportStatusz = "FALSE";
                            }
                            else
                            {
                                importkuldemeny.VamadatokEllenorzese();
                            }

                            // Same rule as for customs lines: documents are dropped for Schengen
                            // recipients, otherwise validated.
                            if (importkuldemeny.CimzettOrszagShengeni && importkuldemeny.GetEntity().Dokumentumok.Count != 0)
                            {
                                importkuldemeny.GetEntity().Dokumentumok = new List<NemzetkoziKuldemenyDokumentumEntity>();
                                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + ErrorMessageProvider.GetErrorMessages().DokumentumokRogziteseNemEngedelyezett;
                                importkuldemeny.ImportStatusz = "FALSE";
                            }
                            else
                            {
                                importkuldemeny.DokumentumokEllenorzese();
                            }

                            // Every shipment row, including failed ones, is kept for the
                            // submission phase.
                            modositottKuldemenyek.Add(importkuldemeny);

                            aktualisSzint = aktualisSzint + lepesSzint;
                            OnProgressFrissit((int)aktualisSzint);
                        }
                    }

                    aktualisSzint = new decimal(40);
                    if (modositottKuldemenyek.Count == 0)
                    { lepesSzint = new decimal(10); }
                    else
                    { lepesSzint = (decimal)(10d / modositottKuldemenyek.Count); }

                    // Submission phase progress starts at 70 with 30 points spread over the
                    // shipments: 3 shipments advance it by 10 each and reach 100.
                    aktualisSzint = new decimal(70);
                    if (modositottKuldemenyek.Count == 0)
                    { lepesSzint = new decimal(30); }
                    else
                    { lepesSzint = (decimal)(30d / modositottKuldemenyek.Count); }

                    foreach (NemzetkoziKuldemeny impKuldemeny in modositottKuldemenyek)
                    {
                        // Stopping here leaves the remaining shipments out of importkuldemenyek
                        // entirely, so they are not shown and not submitted.
                        if (IsAutoImportStop)
                            break;

                        // Only OK and AUTO shipments are sent to the register by StatuszModositas;
                        // FALSE ones are never submitted during processing.
                        if (impKuldemeny.ImportStatusz == "OK" || impKuldemeny.ImportStatusz == "AUTO")
                        {
                            StatuszModositas(impKuldemeny);
                        }
                        else
                        {
                            EnyUVJavitas(impKuldemeny);
                        }

                        // Shipments are added whatever their final status, so the caller sees
                        // failed rows together with their messages.
                        importkuldemenyek.Add(impKuldemeny);

                        aktualisSzint = aktualisSzint + lepesSzint;
                        OnProgressFrissit((int)aktualisSzint);
                    }

                    modositottKuldemenyek.Clear();
                }

                OnProgressFrissit(100);
            }
            catch (Exception ex)
            {
                // The caller gets a localized message in the form "<import error>
                // (<Error>:<original message>)" with the original exception kept as inner
                // exception.
                hiba = new Exception(ErrorMessageProvider.GetErrorMessages().HibaTortentAzImportFeldolgozasaKozben + " (" +
                                        ErrorMessageProvider.GetErrorMessages().Error + ":" + ex.Message + ")", ex);
            }

            return hiba;
        }

        /// <summary>
        /// Appends copies of shipments that request them in the masolatok_szama column, numbering
        /// each copy after the highest existing sorszam. Example: with sorszam values 1 to 5 and
        /// row 2 asking for 2 copies, all rows numbered 2 are duplicated twice, as 6 and then 7.
        /// </summary>
        private void MasolatokLetrehozasa(ref DataTable kuldemenyDataTable)
        {
            DataTable masolatok;
            int utoljaraLittSorszam = 0;
            // Clone copies only the schema, so the copy table starts empty with the same columns.
            masolatok = kuldemenyDataTable.Clone();
            utoljaraLittSorszam = 0;

            foreach (DataRow dr in kuldemenyDataTable.Rows)
            {
                // Every sorszam must parse as an integer; one bad value throws and aborts
                // processing through the caller's catch block.
                utoljaraLittSorszam = Math.Max(utoljaraLittSorszam, int.Parse(dr["sorszam"].ToString()));
            }

            foreach (DataRow sor in kuldemenyDataTable.Rows)
            {
                int masolatokSzama;
                // An empty, non-numeric, zero or negative copy count produces no copies.
                if (int.TryParse(sor["masolatok_szama"].ToString(), out masolatokSzama) && masolatokSzama > 0)
                {
                    int masolandoSorSorszama = int.Parse(sor["sorszam"].ToString());
                    for (int i = 0; i < masolatokSzama; i++)
                    {
                        utoljaraLittSorszam++;
                        // All rows sharing the sorszam are copied under the same new number, so a
                        // shipment spread over several rows is duplicated whole. The comparison is
                        // on strings, as the target columns hold text.
                        foreach (DataRow rowToCopy in kuldemenyDataTable.AsEnumerable()
                                                                        .Where(dr => dr.Field<string>("sorszam") == masolandoSorSorszama.ToString()))
                        {
                            masolatok.ImportRow(rowToCopy);
                            // Renumbers the row just imported, the last one in the copy table.
                            masolatok.Rows[masolatok.Rows.Count - 1]["sorszam"] = utoljaraLittSorszam;
                        }
                    }
                }
            }

            // Copies are collected in a separate table and appended only after enumeration,
            // because adding rows to kuldemenyDataTable while enumerating its Rows would throw.
            foreach (DataRow dr in masolatok.Rows)
            {
                kuldemenyDataTable.ImportRow(dr);
            }
        }

        /// <summary>
        /// A beolvasott adatkészlet feldolgozása import küldeményekké
        /// </summary>
        public Exception KuldemenyAdatokFeldolgozasa_WCIK(ref KerdesFelteveseDelegate kerdesFeltevese, AddressParser addressParser)
        {
            // Same two-phase flow as KuldemenyAdatokFeldolgozasa, with one source row per
            // shipment: the map is always the identity map, rows are filled by the _WCIK fill
            // method, and customs lines and documents come from numbered columns of the row itself
            // instead of from rows sharing a sorszam.
            Exception hiba = null;
            importkuldemenyek = new ObservableCollection<NemzetkoziKuldemeny>();
            try
            {
                OnProgressFrissit(0);

                // No saved-layout lookup here, so this path never throws for a missing layout;
                // source columns must be named like the internal ids.
                CelForrasOszlopMegfeleltetesekBeallitasa_WCIK();
                OnProgressFrissit(10);

                DataTable kuldemenyAdatokCelTabla = new DataTable(kuldemenyAdatokForrasTabla.TableName);

                CelTablaOszlopainakBellitasa(kuldemenyAdatokCelTabla);
                OnProgressFrissit(15);

                //Ha az import (forrás) tábla nem üres lefuttatja a memóriatáblán a feldolgozást
                if (kuldemenyAdatokForrasTabla != null && kuldemenyAdatokForrasTabla.Rows.Count != 0)
                {
                    ForrasAdatokMasolasaACelTablaba(kuldemenyAdatokCelTabla);
                    // Same copy logic as MasolatokLetrehozasa, keyed on sorszam.
                    MasolatokLetrehozasa_WCIK(ref kuldemenyAdatokCelTabla);

                    OnProgressFrissit(20);

                    //A sorfeldolgozás progressbar állapota
                    decimal aktualisSzint = new decimal(20);

                    decimal lepesSzint = (decimal)(20d / kuldemenyAdatokCelTabla.Rows.Count);

                    List<NemzetkoziKuldemeny> modositottKuldemenyek = new List<NemzetkoziKuldemeny>();

                    CimDarabolo helypotlo = new CimDarabolo();

                    importalandoPartnerek = new List<NemzetkoziPartnerEntity>();

                    NemzetkoziPartnerEllenorzes.SetImportalandoPartnerek(importalandoPartnerek);

                    foreach (DataRow celTablaAktualisSor in kuldemenyAdatokCelTabla.Rows)
                    {
                        if ((celTablaAktualisSor["tomeg"]).ToString() != "")
                        {
                            NemzetkoziKuldemeny importkuldemeny = NemzetkoziKuldemeny.GetUjKuldemeny(feladoJegyzek, null);
                            importkuldemeny.ImportStatusz = "OK";
                            importkuldemeny.ImportHibauzenet = "";

                            // Same format rules as the non-_WCIK check, applied to the same column
                            // names.
                            ArufizetesErtekNyilvanitasEsTomegEllenorzes_WCIK(celTablaAktualisSor, importkuldemeny);

                            bool isImportEllenoriznieKell = false;

                            importkuldemeny.FillEntityfromImportDataRow_WCIK(celTablaAktualisSor, ref isImportEllenoriznieKell);
                            importkuldemeny.GetEntity().Sorszam = int.Parse(celTablaAktualisSor["sorszam"].ToString());

                            if (importkuldemeny.ImportStatusz != "FALSE" && isImportEllenoriznieKell)
                            {
                                importkuldemeny.ImportStatusz = "AUTO";
                            }

                            CimadatEllenorzes(importkuldemeny);
                            MegjegyzesEllenorzes(importkuldemeny);
                            NemzetkoziKuldemeny.KuldemenyKategoriaEllenorzes(importkuldemeny);
                            NemzetkoziKuldemeny.KuldemenyKategoriaMagyarazatEllenorzes(importkuldemeny);
                            NemzetkoziKuldemeny.ValutanemEllenorzes(importkuldemeny);
                            NemzetkoziKuldemeny.KezbesithetetlensegRendelkezesEllenorzes(importkuldemeny);
                            NemzetkoziKuldemeny.KezbesithetetlensegRendelkezesParameterEllenorzes(importkuldemeny);
                            NemzetkoziKuldemeny.KezbesithetetlensegRendelkezesSzallitasiModEllenorzes(importkuldemeny);
                            ExportEngedelySzamEllenorzes(importkuldemeny);
                            VamertekEllenorzes(importkuldemeny);
                            ArufizetesKivezetesEllenorzes(importkuldemeny);
                            NemzetkoziPartnerEntity partner = new NemzetkoziPartnerEntity()
                            {
                                PartnerKod = importkuldemeny.Partnerkod,
                                Nev = importkuldemeny.CimzettNev,
                                Email = importkuldemeny.CimzettEmail,
                                Sorszam = importkuldemeny.Sorszam,
                                Ugyfeladat1 = importkuldemeny.UgyfelAdat1,
                                Ugyfeladat2 = importkuldemeny.UgyfelAdat2
                            };
                            PartnerTelefonszamEllenorzesJavitas(importkuldemeny, partner);
                            PartnerAdatEllenorzes(partner, importkuldemeny);
                            importalandoPartnerek.Add(partner);

                            // Up to three customs lines and at most one document are read from
                            // this row alone, so weightless rows contribute nothing to any
                            // shipment in this path.
                            importkuldemeny.GetEntity().Vamadatok = GetKuldemenyVamadatok_WCIK(celTablaAktualisSor);
                            importkuldemeny.GetEntity().Dokumentumok = GetKuldemenyDokumentumok_WCIK(celTablaAktualisSor);

                            NemzetkoziKuldemeny.VamertekEllenorzes(importkuldemeny);

                            string HibaUzenet = NemzetkoziKuldemeny.TomegEllenorzes(importkuldemeny, importkuldemeny.Tomeg.ToString(CultureInfo.InvariantCulture), true);
                            if (!string.IsNullOrEmpty(HibaUzenet))
                            {
                                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + HibaUzenet;
                                importkuldemeny.ImportStatusz = "FALSE";
                            }

                            if (importkuldemeny.Alapszolgaltatas == "")
                            {
                                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + (ErrorMessageProvider.GetErrorMessages().KuldemenyTipusNemMegfelelo);
                                importkuldemeny.ImportStatusz = "FALSE";
                            }

                            if (importkuldemeny.CimzettOrszagShengeni && importkuldemeny.Vamertek != decimal.Zero)
                            {
                                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + ErrorMessageProvider.GetErrorMessages().VamertekRogziteseNemEngedelyezett;
                                importkuldemeny.ImportStatusz = "FALSE";
                            }

                            if (importkuldemeny.CimzettOrszagShengeni && importkuldemeny.GetEntity().Vamadatok.Count != 0)
                            {
                                importkuldemeny.GetEntity().Vamadatok = new List<NemzetkoziKuldemenyVamadatEntity>();
                                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + ErrorMessageProvider.GetErrorMessages().VamadatokRogziteseNemEngedelyezett;
                                importkuldemeny.ImportStatusz = "FALSE";
                            }
                            else
                            {
                                importkuldemeny.VamadatokEllenorzese();
                            }

                            if (importkuldemeny.CimzettOrszagShengeni && importkuldemeny.GetEntity().Dokumentumok.Count != 0)
                            {
                                importkuldemeny.GetEntity().Dokumentumok = new List<NemzetkoziKuldemenyDokumentumEntity>();
                                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + ErrorMessageProvider.GetErrorMessages().DokumentumokRogziteseNemEngedelyezett;
                                importkuldemeny.ImportStatusz = "FALSE";
                            }
                            else
                            {
                                importkuldemeny.DokumentumokEllenorzese();
                            }

                            modositottKuldemenyek.Add(importkuldemeny);

                            aktualisSzint = aktualisSzint + lepesSzint;
                            OnProgressFrissit((int)aktualisSzint);
                        }
                    }

                    aktualisSzint = new decimal(40);
                    if (modositottKuldemenyek.Count == 0)
                    { lepesSzint = new decimal(10); }
                    else
                    { lepesSzint = (decimal)(10d / modositottKuldemenyek.Count); }

                    aktualisSzint = new decimal(70);
                    if (modositottKuldemenyek.Count == 0)
                    { lepesSzint = new decimal(30); }
                    else
                    { lepesSzint = (decimal)(30d / modositottKuldemenyek.Count); }

                    foreach (NemzetkoziKuldemeny impKuldemeny in modositottKuldemenyek)
                    {
                        if (IsAutoImportStop)
                            break;

                        if (impKuldemeny.ImportStatusz == "OK" || impKuldemeny.ImportStatusz == "AUTO")
                        {
                            StatuszModositas(impKuldemeny);
                        }
                        else
                        {
                            EnyUVJavitas(impKuldemeny);
                        }

                        importkuldemenyek.Add(impKuldemeny);

                        aktualisSzint = aktualisSzint + lepesSzint;
                        OnProgressFrissit((int)aktualisSzint);
                    }

                    modositottKuldemenyek.Clear();
                }

                OnProgressFrissit(100);
            }
            catch (Exception ex)
            {
                hiba = new Exception(ErrorMessageProvider.GetErrorMessages().HibaTortentAzImportFeldolgozasaKozben + " (" +
                                        ErrorMessageProvider.GetErrorMessages().Error + ":" + ex.Message + ")", ex);
            }

            return hiba;
        }

        /// <summary>
        /// Identical to MasolatokLetrehozasa: copies all rows with a positive masolatok_szama under
        /// new sorszam values above the current maximum, appended after enumeration.
        /// </summary>
        private void MasolatokLetrehozasa_WCIK(ref DataTable kuldemenyDataTable)
        {
            DataTable masolatok;
            int utoljaraLittSorszam = 0;
            masolatok = kuldemenyDataTable.Clone();
            utoljaraLittSorszam = 0;

            foreach (DataRow dr in kuldemenyDataTable.Rows)
            {
                utoljaraLittSorszam = Math.Max(utoljaraLittSorszam, int.Parse(dr["sorszam"].ToString()));
            }

            foreach (DataRow sor in kuldemenyDataTable.Rows)
            {
                int masolatokSzama;
                if (int.TryParse(sor["masolatok_szama"].ToString(), out masolatokSzama) && masolatokSzama > 0)
                {
                    int masolandoSorSorszama = int.Parse(sor["sorszam"].ToString());
                    for (int i = 0; i < masolatokSzama; i++)
                    {
                        utoljaraLittSorszam++;
                        foreach (DataRow rowToCopy in kuldemenyDataTable.AsEnumerable()
                                                                        .Where(dr => dr.Field<string>("sorszam") == masolandoSorSorszama.ToString()))
                        {
                            masolatok.ImportRow(rowToCopy);
                            masolatok.Rows[masolatok.Rows.Count - 1]["sorszam"] = utoljaraLittSorszam;
                        }
                    }
                }
            }

            foreach (DataRow dr in masolatok.Rows)
            {
                kuldemenyDataTable.ImportRow(dr);
            }
        }

        /// <summary>
        /// Builds at most one document from the row's engedelyszam and dokumentum_nev cells; an
        /// empty list results when both are empty.
        /// </summary>
        private List<NemzetkoziKuldemenyDokumentumEntity> GetKuldemenyDokumentumok_WCIK(DataRow dataRow)
        {
            string engedElyszam, dokumentumNev;
            engedElyszam = "";
            dokumentumNev = "";

            List<NemzetkoziKuldemenyDokumentumEntity> kkds = new List<NemzetkoziKuldemenyDokumentumEntity>();

            engedElyszam = dataRow["engedelyszam"].ToString();
            dokumentumNev = dataRow["dokumentum_nev"].ToString();
            if (engedElyszam != "" || dokumentumNev != "")
            {
                NemzetkoziKuldemenyDokumentumEntity kkd = new NemzetkoziKuldemenyDokumentumEntity();
                kkd.DokumentumAzonositoSzam = engedElyszam;
                // Only the listed code strings map to document types; any other non-empty name
                // leaves DokumentumTipus at its default while the document is still added.
                switch (dokumentumNev)
                {
                    case "325":
                        kkd.DokumentumTipus = (int)NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.ProformaSzamla;
                        break;
                    case "380":
                        kkd.DokumentumTipus = (int)NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.KereskedelmiSzamla;
                        break;
                    case "811":
                        kkd.DokumentumTipus = (int)NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.KiviteliEngedely;
                        break;
                    case "861":
                        kkd.DokumentumTipus = (int)NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.SzarmazasiTanusitvany;
                        break;
                    case "911":
                        kkd.DokumentumTipus = (int)NemzetkoziKuldemenyDokumentumEntity.DokumentumTipusok.BehozataliEngedely;
                        break;
                }
                kkds.Add(kkd);
            }

            return kkds;
        }

        /// <summary>
        /// Collects one document per target row with this sorszam that has a form number,
        /// identifier or type. A type that does not parse leaves tipus at 0 through TryParse. Rows
        /// are scanned in full for every shipment, and any non-numeric sorszam throws.
        /// </summary>
        private List<NemzetkoziKuldemenyDokumentumEntity> GetKuldemenyDokumentumok(DataTable kuldemenyAdatokTabla, int sorszam)
        {
            List<NemzetkoziKuldemenyDokumentumEntity> kkds = new List<NemzetkoziKuldemenyDokumentumEntity>();
            for (int i = 0; i < kuldemenyAdatokTabla.Rows.Count; i++)
            {
                if (int.Parse(kuldemenyAdatokTabla.Rows[i]["sorszam"].ToString()) == sorszam)
                {
                    if (kuldemenyAdatokTabla.Rows[i]["nyomtatvany_szam"].ToString() != ""
                        || kuldemenyAdatokTabla.Rows[i]["dokumentum_azonositoszam"].ToString() != ""
                        || kuldemenyAdatokTabla.Rows[i]["dokumentum_tipus"].ToString() != "")
                    {
                        NemzetkoziKuldemenyDokumentumEntity kkd = new NemzetkoziKuldemenyDokumentumEntity();
                        int tipus;
                        int.TryParse(kuldemenyAdatokTabla.Rows[i]["dokumentum_tipus"].ToString(), out tipus);
                        kkd.DokumentumAzonositoSzam = kuldemenyAdatokTabla.Rows[i]["dokumentum_azonositoszam"].ToString();
                        kkd.DokumentumTipus = tipus;
                        kkd.NyomtatvanySzam = kuldemenyAdatokTabla.Rows[i]["nyomtatvany_szam"].ToString();
                        kkds.Add(kkd);
                    }
                }
            }

            return kkds;
        }

        /// <summary>
        /// Collects one customs line per target row with this sorszam whose goods cells are not all
        /// empty. Quantity, value and weight are parsed with the current culture, and an unparsable
        /// cell leaves that property at its default instead of failing.
        /// </summary>
        private List<NemzetkoziKuldemenyVamadatEntity> GetKuldemenyVamadatok(DataTable kuldemenyAdatokTabla, int sorszam)
        {
            List<NemzetkoziKuldemenyVamadatEntity> kkvs = new List<NemzetkoziKuldemenyVamadatEntity>();
            for (int i = 0; i < kuldemenyAdatokTabla.Rows.Count; i++)
            {
                if (int.Parse(kuldemenyAdatokTabla.Rows[i]["sorszam"].ToString()) == sorszam)
                {
                    if (kuldemenyAdatokTabla.Rows[i]["aru_nev"].ToString() != ""
                        || kuldemenyAdatokTabla.Rows[i]["aru_db"].ToString() != ""
                        || kuldemenyAdatokTabla.Rows[i]["aru_ertek"].ToString() != ""
                        || kuldemenyAdatokTabla.Rows[i]["vam_tarifakod"].ToString() != ""
                        || kuldemenyAdatokTabla.Rows[i]["aru_orszag"].ToString() != ""
                        || kuldemenyAdatokTabla.Rows[i]["aru_mennyisegi_egyseg"].ToString() != ""
                        || kuldemenyAdatokTabla.Rows[i]["aru_suly"].ToString() != "")
                    {
                        NemzetkoziKuldemenyVamadatEntity kkv = new NemzetkoziKuldemenyVamadatEntity();
                        kkv.AruMegnevezes = kuldemenyAdatokTabla.Rows[i]["aru_nev"].ToString();
                        decimal aru_db;
                        aru_db = default(decimal);
                        if (decimal.TryParse(kuldemenyAdatokTabla.Rows[i]["aru_db"].ToString(), out aru_db))
                        {
                            kkv.AruMennyiseg = aru_db;
                        }

                        decimal ertek;
                        ertek = default(decimal);
                        if (decimal.TryParse(kuldemenyAdatokTabla.Rows[i]["aru_ertek"].ToString(), out ertek))
                        {
                            kkv.AruErtek = ertek;
                        }

                        kkv.VamTarifakod = kuldemenyAdatokTabla.Rows[i]["vam_tarifakod"].ToString();
                        kkv.SzarmazasiOrszag = kuldemenyAdatokTabla.Rows[i]["aru_orszag"].ToString();
                        kkv.AruMennyisegEgysege = kuldemenyAdatokTabla.Rows[i]["aru_mennyisegi_egyseg"].ToString();
                        decimal suly;
                        suly = default(decimal);
                        if (decimal.TryParse(kuldemenyAdatokTabla.Rows[i]["aru_suly"].ToString(), out suly))
                        {
                            kkv.NettoTomegMennyisegiEgyseg = suly;
                        }

                        kkvs.Add(kkv);
                    }
                }
            }

            return kkvs;
        }

        /// <summary>
        /// Reads up to three goods groups from columns suffixed 1, 2 and 3; a group is added when
        /// any of its seven cells is non-empty. Example: only aru_nev2 filled gives one line with
        /// that name and default numbers.
        /// </summary>
        private List<NemzetkoziKuldemenyVamadatEntity> GetKuldemenyVamadatok_WCIK(DataRow dataRow)
        {
            string neve, menny, ertek, vpos, szarmang, mertek, suly;

            List<NemzetkoziKuldemenyVamadatEntity> kkvs = new List<NemzetkoziKuldemenyVamadatEntity>();
            for (int i = 1; i < 4; i++)
            {
                neve = "";
                menny = "";
                ertek = "";
                vpos = "";
                szarmang = "";
                mertek = "";
                suly = "";
                switch (i)
                {
                    case 1:
                        neve = dataRow["aru_nev1"].ToString();
                        menny = dataRow["aru_db1"].ToString();
                        ertek = dataRow["aru_ertek1"].ToString();
                        vpos = dataRow["vam_tarifakod1"].ToString();
                        szarmang = dataRow["aru_orszag1"].ToString();
                        mertek = dataRow["aru_mennyisegi_egyseg1"].ToString();
                        suly = dataRow["aru_suly1"].ToString();
                        break;

                    case 2:
                        neve = dataRow["aru_nev2"].ToString();
                        menny = dataRow["aru_db2"].ToString();
                        ertek = dataRow["aru_ertek2"].ToString();
                        vpos = dataRow["vam_tarifakod2"].ToString();
                        szarmang = dataRow["aru_orszag2"].ToString();
                        mertek = dataRow["aru_mennyisegi_egyseg2"].ToString();
                        suly = dataRow["aru_suly2"].ToString();
                        break;

                    case 3:
                        neve = dataRow["aru_nev3"].ToString();
                        menny = dataRow["aru_db3"].ToString();
                        ertek = dataRow["aru_ertek3"].ToString();
                        vpos = dataRow["vam_tarifakod3"].ToString();
                        szarmang = dataRow["aru_orszag3"].ToString();
                        mertek = dataRow["aru_mennyisegi_egyseg3"].ToString();
                        suly = dataRow["aru_suly3"].ToString();
                        break;
                }

                if (neve != "" || menny != "" || ertek != "" || vpos != "" || szarmang != "" || mertek != "" || suly != "")
                {
                    NemzetkoziKuldemenyVamadatEntity kkv = new NemzetkoziKuldemenyVamadatEntity();
                    kkv.AruMegnevezes = neve;
                    decimal aru_db;
                    aru_db = default(decimal);
                    if (decimal.TryParse(menny, out aru_db))
                    {
                        kkv.AruMennyiseg = aru_db;
                    }

                    decimal ertek2;
                    ertek2 = default(decimal);
                    if (decimal.TryParse(ertek, out ertek2))
                    {
                        kkv.AruErtek = ertek2;
                    }

                    kkv.VamTarifakod = vpos;
                    kkv.SzarmazasiOrszag = szarmang;
                    kkv.AruMennyisegEgysege = mertek;
                    decimal suly2;
                    suly2 = default(decimal);
                    if (decimal.TryParse(suly, out suly2))
                    {
                        kkv.NettoTomegMennyisegiEgyseg = suly2;
                    }

                    kkvs.Add(kkv);
                }
            }

            return kkvs;
        }

        /// <summary>
        /// Marks the shipment FALSE with the partner-data message when the partner fails the check
        /// for partner import.
        /// </summary>
        private static void PartnerAdatEllenorzes(NemzetkoziPartnerEntity partner, NemzetkoziKuldemeny importkuldemeny)
        {
            if (!NemzetkoziPartnerEllenorzes.ErvenyesPartnerAdat(partner, NemzetkoziPartnerEllenorzes.EllenorzesTipus.PartnerImportalas))
            {
                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + (ErrorMessageProvider.GetErrorMessages().HibasPartnerAdat);
                importkuldemeny.ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// Copies the shipment's phone number onto the partner as it is.
        /// </summary>
        private static void PartnerTelefonszamEllenorzesJavitas(NemzetkoziKuldemeny importkuldemeny,
                                                        NemzetkoziPartnerEntity partner)
        {
            partner.Telefonszam = importkuldemeny.Telefonszam;
        }

        /// <summary>
        /// Format checks on raw cells; an empty cell never counts as an error. Non-MPLES shipments
        /// need an integer arufizetes, MPLES ones accept at most three decimals, and
        /// erteknyilvanitas, tomeg and vam_ertek must be integers for all.
        /// </summary>
        private static void ArufizetesErtekNyilvanitasEsTomegEllenorzes(DataRow celTablaAktualisSor, NemzetkoziKuldemeny importkuldemeny)
        {
            bool errorEgeszArufizetes = celTablaAktualisSor["arufizetes"].ToString() != "" && !ExtensionMethonds.IsInteger(celTablaAktualisSor["arufizetes"].ToString());

           
            bool errorEgeszTizedesArufizetes = celTablaAktualisSor["arufizetes"].ToString() != "" && !ExtensionMethonds.IsDecimalWithMaxDecimalDigits(celTablaAktualisSor["arufizetes"].ToString(), 3);
            
            bool errorEgeszErtekNyilv = celTablaAktualisSor["erteknyilvanitas"].ToString() != "" && !ExtensionMethonds.IsInteger(celTablaAktualisSor["erteknyilvanitas"].ToString());
            bool errorEgeszTomeg = celTablaAktualisSor["tomeg"].ToString() != "" && !ExtensionMethonds.IsInteger(celTablaAktualisSor["tomeg"].ToString());
            bool errorEgeszVamertek = celTablaAktualisSor["vam_ertek"].ToString() != "" && !ExtensionMethonds.IsInteger(celTablaAktualisSor["vam_ertek"].ToString());
            bool isDalvoRixES = celTablaAktualisSor["kuldtip"].ToString() == "MPLES";

            // && binds tighter than ||, so this reads (not MPLES and non-integer arufizetes) or a
            // bad value declaration or a bad weight. An MPLES row can still enter here through the
            // last two terms, and then gets the shorter message.
            if (!isDalvoRixES && errorEgeszArufizetes || errorEgeszErtekNyilv || errorEgeszTomeg)
            {
                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") +
                                                      (isDalvoRixES ? ErrorMessageProvider.GetErrorMessages().AzAdottMezokCsakEgeszSzamotTartalmazhatnak
                                                      : ErrorMessageProvider.GetErrorMessages().AzAdottMezokCsakEgeszSzamotTartalmazhatnakTomegUtvEny);
                importkuldemeny.ImportStatusz = "FALSE";
            }

            // Example: an MPLES row whose arufizetes fails the three-decimal check gets this
            // message and FALSE, while a non-integer value alone does not fail it.
            if (isDalvoRixES && errorEgeszTizedesArufizetes)
            {
                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + (ErrorMessageProvider.GetErrorMessages().AMezoMaxHaromTizedesjegyetTartalmazhat);
                importkuldemeny.ImportStatusz = "FALSE";
            }

            // The customs value format error is reported on its own, independent of the shipment
            // type.
            if (errorEgeszVamertek)
            {
                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + (ErrorMessageProvider.GetErrorMessages().AzVamertekMezoCsakEgeszSzamotTartalmazhat);
                importkuldemeny.ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// Same rules and messages as ArufizetesErtekNyilvanitasEsTomegEllenorzes, applied to a row
        /// of the _WCIK path.
        /// </summary>
        private static void ArufizetesErtekNyilvanitasEsTomegEllenorzes_WCIK(DataRow celTablaAktualisSor, NemzetkoziKuldemeny importkuldemeny)
        {
            bool errorEgeszArufizetes = celTablaAktualisSor["arufizetes"].ToString() != "" && !ExtensionMethonds.IsInteger(celTablaAktualisSor["arufizetes"].ToString());
            bool errorEgeszTizedesArufizetes = celTablaAktualisSor["arufizetes"].ToString() != "" && !ExtensionMethonds.IsDecimalWithMaxDecimalDigits(celTablaAktualisSor["arufizetes"].ToString(), 3);
            bool errorEgeszErtekNyilv = celTablaAktualisSor["erteknyilvanitas"].ToString() != "" && !ExtensionMethonds.IsInteger(celTablaAktualisSor["erteknyilvanitas"].ToString());
            bool errorEgeszTomeg = celTablaAktualisSor["tomeg"].ToString() != "" && !ExtensionMethonds.IsInteger(celTablaAktualisSor["tomeg"].ToString());
            bool errorEgeszVamertek = celTablaAktualisSor["vam_ertek"].ToString() != "" && !ExtensionMethonds.IsInteger(celTablaAktualisSor["vam_ertek"].ToString());
            bool isDalvoRixES = celTablaAktualisSor["kuldtip"].ToString() == "MPLES";

            if (!isDalvoRixES && errorEgeszArufizetes || errorEgeszErtekNyilv || errorEgeszTomeg)
            {
                importkuldemeny.ImportHibauzenet +=  (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") +
                                                     (isDalvoRixES ? ErrorMessageProvider.GetErrorMessages().AzAdottMezokCsakEgeszSzamotTartalmazhatnak
                                                     : ErrorMessageProvider.GetErrorMessages().AzAdottMezokCsakEgeszSzamotTartalmazhatnakTomegUtvEny);
               
                importkuldemeny.ImportStatusz = "FALSE";
            }

            if (isDalvoRixES && errorEgeszTizedesArufizetes)
            {
                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + (ErrorMessageProvider.GetErrorMessages().AMezoMaxHaromTizedesjegyetTartalmazhat);


                importkuldemeny.ImportStatusz = "FALSE";
            }

            if (errorEgeszVamertek)
            {
                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + (ErrorMessageProvider.GetErrorMessages().AzVamertekMezoCsakEgeszSzamotTartalmazhat);
                importkuldemeny.ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// A non-empty result from the shared export-licence check is treated as the error text and
        /// appended.
        /// </summary>
        private static void ExportEngedelySzamEllenorzes(NemzetkoziKuldemeny importkuldemeny)
        {
            string hiba = NemzetkoziKuldemeny.ExportEngedelySzamEllenorzes(importkuldemeny.ExportEngedelyszam);
            if (!string.IsNullOrEmpty(hiba))
            {
                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + hiba;
                importkuldemeny.ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// Vamertek is a decimal, so its string is never empty; the real rule is the length of the
        /// current-culture text. Example: 1234567890 gives 10 characters and fails, 12345.678 gives
        /// 9 and passes.
        /// </summary>
        private static void VamertekEllenorzes(NemzetkoziKuldemeny importkuldemeny)
        {
            if (!string.IsNullOrEmpty(importkuldemeny.Vamertek.ToString()))
            {
                if (importkuldemeny.Vamertek.ToString().Length > 9)
                {
                    importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + ErrorMessageProvider.GetErrorMessages().AVamertekHosszaMaximum9KarakterLehet;
                    importkuldemeny.ImportStatusz = "FALSE";
                }
            }
        }

        /// <summary>
        /// Any non-zero cash-on-delivery amount or a K_UVT service is cleared from the shipment
        /// together with the increased-fee flag, and the shipment is marked FALSE with the
        /// not-supported message.
        /// </summary>
        private static void ArufizetesKivezetesEllenorzes(NemzetkoziKuldemeny importkuldemeny)
        {
            if (importkuldemeny.Utanvetel != decimal.Zero || importkuldemeny.Kulonszolgaltatasok.Contains("K_UVT"))
            {
                importkuldemeny.Utanvetel = decimal.Zero;
                importkuldemeny.IsFizDijalNoveltUv = false;
                if (importkuldemeny.Kulonszolgaltatasok.Contains("K_UVT"))
                {
                    importkuldemeny.Kulonszolgaltatasok.Remove("K_UVT");
                }
                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + ErrorMessageProvider.GetErrorMessages().ArufizetestARendszerNemKezeli;
                
                importkuldemeny.ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// Checks the recipient address fields as a recipient address and marks the shipment FALSE
        /// with the address message when they fail.
        /// </summary>
        private void CimadatEllenorzes(NemzetkoziKuldemeny importkuldemeny)
        {
            NemzetkoziCimekEntity cim = new NemzetkoziCimekEntity()
            {
                OrszagKod = importkuldemeny.CimzettOrszag,
                Irsz = importkuldemeny.CimzettIranyitoszam,
                Telepules = importkuldemeny.CimzettTelepules,
                Cim = importkuldemeny.CimzettCim,
                Megnevezes = importkuldemeny.CimadatMegnevezes,
                KezbesitesiMod = importkuldemeny.KezbHely
            };
            if (!NemzetkoziPartnerEllenorzes.ErvenyesCimadat(cim, NemzetkoziPartnerEllenorzes.CimadatTipus.Cimzett))
            {
                importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + ErrorMessageProvider.GetErrorMessages().HibasCimadat;
                importkuldemeny.ImportStatusz = "FALSE";
            }
        }

        /// <summary>
        /// An empty note is never checked; a non-empty return from CimadatMegjegyzes counts as a
        /// failed length check and adds the 50-character message.
        /// </summary>
        private static void MegjegyzesEllenorzes(NemzetkoziKuldemeny importkuldemeny)
        {
            if (!string.IsNullOrEmpty(importkuldemeny.Megjegyzes))
            {
                if (!string.IsNullOrEmpty(NemzetkoziPartnerEllenorzes.CimadatMegjegyzes(importkuldemeny.Megjegyzes, ErrorMessageProvider.GetErrorMessages().CimadatMegjegyzesMaximum50KarakterLehet)))
                {
                    importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + ErrorMessageProvider.GetErrorMessages().CimadatMegjegyzesMaximum50KarakterLehet;
                    importkuldemeny.ImportStatusz = "FALSE";
                }
            }
        }

        /// <summary>
        /// Beolvasott fájl adatainak rendszer törzsnek megfelelő oszlopokká alakítása
        /// </summary>
        private void CelTablaOszlopainakBellitasa(DataTable kuldemenyAdatokCelTabla)
        {
            // Target columns are added in map key order with the default string type, which is why
            // later comparisons on sorszam are string comparisons.
            foreach (string azon in oszlopMegfeleltetes.Keys)
            {
                kuldemenyAdatokCelTabla.Columns.Add(azon);
            }
        }

        /// <summary>
        /// The _WCIK path always uses the identity map built from the layout.
        /// </summary>
        private void CelForrasOszlopMegfeleltetesekBeallitasa_WCIK()
        {
            OszlopMegfeleltetesekBeallitasa(GetOszlopok());
        }

        /// <summary>
        /// Ha nem volt fejléc, akkor a mentett szerkezet szerint
        /// Ha volt fejléc, akkor az oszlopazonosítók szerint
        /// Autoimportnál mentett szerkezet hiányában sincs hiba
        /// </summary>
        private void CelForrasOszlopMegfeleltetesekBeallitasa()
        {
            // Without a header the saved layout supplies the map; if none exists and this is not
            // an auto import, the thrown exception is caught by the processing method and
            // returned.
            if (!volteFejlec)
            {
                ImpSzerkezet importSzerkezet = new ImpSzerkezet(ImpSzerkezet.ImportTipus.NemzetkoziKuldemeny, kuldemenyOszlopSzerkezete, false);
                if (importSzerkezet.IsMentettSzerkezet || IsAutoImport)
                {
                    OszlopMegfeleltetesekBeallitasa(importSzerkezet.OszlopMegfeleltetes);
                }
                else
                {
                    throw (new Exception(ErrorMessageProvider.GetErrorMessages().HibaTortentAzImportFeldolgozasaKozben + " (" +
                                        ErrorMessageProvider.GetErrorMessages().Error + ":" + ErrorMessageProvider.GetErrorMessages().NemTalalhatoAzAllomanySzerkezetMentes + ")"));
                }
            }
            else
            {
                OszlopMegfeleltetesekBeallitasa(GetOszlopok());
            }
        }

        /// <summary>
        /// Másolja layout, rendszerformátum szerint az adatokat
        /// </summary>
        private void ForrasAdatokMasolasaACelTablaba(DataTable kuldemenyAdatokCelTabla)
        {
            // Builds one target row per source row, in the same order. A cell gets the source
            // value only when its id maps to a non-empty source column name that exists in the
            // source table; otherwise it gets the empty-builder default.
            for (int sor = 0; sor < kuldemenyAdatokForrasTabla.Rows.Count; sor++)
            {
                DataRow d = kuldemenyAdatokCelTabla.NewRow();
                foreach (DataColumn oszlop in kuldemenyAdatokCelTabla.Columns)
                {
                    object alapertek = new StringBuilder("");
                    if (oszlopMegfeleltetes.ContainsKey(oszlop.ColumnName) && !string.IsNullOrEmpty(oszlopMegfeleltetes[oszlop.ColumnName]))
                    {
                        if (kuldemenyAdatokForrasTabla.Columns.Contains(oszlopMegfeleltetes[oszlop.ColumnName]))
                        {
                            alapertek = kuldemenyAdatokForrasTabla.Rows[sor][oszlopMegfeleltetes[oszlop.ColumnName]];
                        }
                    }
                    d[oszlop.ColumnName] = alapertek;
                }
                kuldemenyAdatokCelTabla.Rows.Add(d);
            }
        }

        private void EnyUVJavitas(NemzetkoziKuldemeny importkuldemeny)
        {
            decimal ppp;
            ppp = default(decimal);
            if (importkuldemeny.Utanvetel > decimal.Zero && !importkuldemeny.Kulonszolgaltatasok.Contains("K_UVT"))
            {
                ppp = importkuldemeny.Utanvetel;
                importkuldemeny.Utanvetel = ppp;
            }

            if (importkuldemeny.Ertek > decimal.Zero && !importkuldemeny.Kulonszolgaltatasok.Contains("K_ENY"))
            {
                ppp = importkuldemeny.Ertek;                                    
                importkuldemeny.Ertek = ppp;
            }
        }

        /// <summary>
        /// Submits the entity to the register and turns the outcome into the import status. When
        /// the register does not accept it and auto-applying is enabled, each preferred special
        /// service missing from the shipment is tried in turn and kept only if the register reports
        /// no unmet condition.
        /// </summary>
        private void StatuszModositas(NemzetkoziKuldemeny importkuldemeny)
        {
            String vmiNemTeljesitettFeltetelt;
            vmiNemTeljesitettFeltetelt = string.Empty;
            Cimiratkitolto.Model.NemzetkoziKuldemenyEntity kuldemenyModositott = null;

            kuldemenyModositott =  importkuldemeny.GetEntity();

            
            // The entity and the condition text are passed by ref, so the register can replace the
            // entity and report the first unmet condition.
            long nemTeljesultFeltetelID = feladoJegyzek.NemzetkoziJegyzek.KuldemenyImport(ref kuldemenyModositott, ref vmiNemTeljesitettFeltetelt, alapbeallitasok.AlapertelmezettKulonszolgaltatasokImport);

            if (nemTeljesultFeltetelID != (long)(NemzetkoziJegyzek.KuldemenyModositasKimenet.Minden_OK)
                && alapbeallitasok.AlapertelmezettKulonszolgaltatasokImport)
            {
                foreach (string preferaltkulonszolg in alapertelmezesreJeloltKulonszolgaltatasok)
                {
                    if (!kuldemenyModositott.Kulonszolgaltatasok.Contains(preferaltkulonszolg))
                    {
                        // The text is cleared before each trial so a leftover message from an
                        // earlier trial is not mistaken for a failure of this service.
                        vmiNemTeljesitettFeltetelt = string.Empty;
                        kuldemenyModositott.Kulonszolgaltatasok.Add(preferaltkulonszolg);
                        nemTeljesultFeltetelID = feladoJegyzek.NemzetkoziJegyzek.KuldemenyImport(ref kuldemenyModositott, ref vmiNemTeljesitettFeltetelt, true);

                        if (!string.IsNullOrEmpty(vmiNemTeljesitettFeltetelt))
                        {
                            // nem sikerült
                            Logolas.Instance.ErrorFormat("Preferalt szolg beállítása nem sikerült: {0}, {1}", preferaltkulonszolg, vmiNemTeljesitettFeltetelt);
                            // A service that produces a condition message is taken off again,
                            // leaving only the services the register accepted.
                            kuldemenyModositott.Kulonszolgaltatasok.Remove(preferaltkulonszolg);
                        }
                    }
                }

                // A last submission with the final set of services decides the outcome used in the
                // switch below.
                nemTeljesultFeltetelID = feladoJegyzek.NemzetkoziJegyzek.KuldemenyImport(ref kuldemenyModositott, ref vmiNemTeljesitettFeltetelt, false);
            }

            // The shipment takes over the entity only when the register's version differs from the
            // one it already holds.
            if (!kuldemenyModositott.Equals(importkuldemeny.GetEntity()))
            {
                importkuldemeny.SetUjKuldemenyEntitas(kuldemenyModositott);
            }

            // Only three outcomes change the status: Minden_OK keeps AUTO or sets OK,
            // Kuldemeny_Nem_Volt_Topban sets AUTO, and Nem_Telnesek_a_Legyartasi_Kriteriumok sets
            // FALSE; any other value leaves the status unchanged.
            switch (nemTeljesultFeltetelID)
            {
                case (long)NemzetkoziJegyzek.KuldemenyModositasKimenet.Minden_OK:
                    if (importkuldemeny.ImportStatusz != "AUTO")
                    {
                        importkuldemeny.ImportStatusz = "OK";
                    }
                    break;

                case (long)(NemzetkoziJegyzek.KuldemenyModositasKimenet.Kuldemeny_Nem_Volt_Topban):
                    importkuldemeny.ImportStatusz = "AUTO";
                    break;

                case (long)(NemzetkoziJegyzek.KuldemenyModositasKimenet.Nem_Telnesek_a_Legyartasi_Kriteriumok):
                    importkuldemeny.ImportStatusz = "FALSE";
                    break;
                default:
                    break;
            }

            // The register's last condition text is appended to the shipment's messages after the
            // usual "; " separator.
            importkuldemeny.ImportHibauzenet += (string.IsNullOrEmpty(importkuldemeny.ImportHibauzenet) ? "" : "; ") + vmiNemTeljesitettFeltetelt;
        }

        private void CimadatModositas(NemzetkoziKuldemeny impkuld, NemzetkoziKuldemenyEntity modositottEntity)
        {
            clsNemzetkoziSzallitmanyCimadat klon = new clsNemzetkoziSzallitmanyCimadat(modositottEntity);
            NemzetkoziKuldemenyEntity modKuldemeny = impkuld.GetEntity();
        }

        /// <summary>
        /// A küldemény import állapotának visszaállítása a varázsló után, javításnál az utoljára varázsolt entitás átvétele
        /// </summary>
        public void KuldemenyVarazsloUtan(NemzetkoziKuldemenyEntity modositaselottikuldemenyEntity, NemzetkoziKuldemeny modositottkuldemeny, bool javitas)
        {
            // Resets a shipment after the wizard: messages are cleared, status becomes OK unless
            // it is AUTO, and when javitas is true the register's last wizard-edited entity
            // replaces the shipment's entity.
            modositottkuldemeny.ImportHibauzenet = "";
            if (modositottkuldemeny.ImportStatusz != "AUTO")
            {
                modositottkuldemeny.ImportStatusz = "OK";
            }

            if (javitas)
            {
                modositottkuldemeny.SetUjKuldemenyEntitas(feladoJegyzek.NemzetkoziJegyzek.oUtoljaraVarazsoltEntitas);
            }
            NemzetkoziKuldemenyEntity kuldemeny = modositottkuldemeny.GetEntity();
        }

        /// <summary>
        /// Az import küldemény törlése a jegyzékből és az import listából
        /// </summary>
        public void ImportKuldemenyTorles(NemzetkoziKuldemeny importkuldemeny)
        {
            // Only shipments not in FALSE status are passed to the register's deletion; every
            // shipment, whatever its status, is removed from the visible import list.
            if (importkuldemeny.ImportStatusz != "FALSE")
            {
                List<Cimiratkitolto.Model.NemzetkoziKuldemenyEntity> listhelp = new List<Cimiratkitolto.Model.NemzetkoziKuldemenyEntity>();
                listhelp.Add(importkuldemeny.GetEntity());

                feladoJegyzek.NemzetkoziJegyzek.KuldemenyekTorlese(listhelp);
            }

            importkuldemenyek.Remove(importkuldemeny);
        }

        /// <summary>
        /// Az Importálás lezárása.
        /// </summary>
        public Exception Lezar()
        {
            // Closes the import: collects unique partners, optionally saves them, clears the
            // partners to import, closes the import in the register, then saves and resets. Any
            // failure, including an error text from the register, is returned as an Exception
            // instead of thrown, and steps after the failure are skipped.
            Exception hiba = null;
            try
            {
                // kigyűjtjük a partnereket
                Dictionary<string, NemzetkoziPartnerEsCimadat> partnerek = new Dictionary<string, NemzetkoziPartnerEsCimadat>();
                // Partners are deduplicated by the string form of NemzetkoziPartnerEsCimadat; the
                // first shipment with a given key wins and later ones with the same key are
                // ignored.
                foreach (NemzetkoziKuldemeny nkk in importkuldemenyek)
                {
                    NemzetkoziPartnerEsCimadat pec = new NemzetkoziPartnerEsCimadat(nkk);
                    if (!partnerek.ContainsKey(pec.ToString()))
                        partnerek.Add(pec.ToString(), pec);
                }

                // Partners are written to the partner master only when partner-master building is
                // enabled in the settings and at least one partner was found.
                if (alapbeallitasok.PartnertorzsEpites && partnerek.Count > 0)
                {
                    NemzetkoziPartnerAdatokManager manager = new NemzetkoziPartnerAdatokManager();
                    foreach (KeyValuePair<string, NemzetkoziPartnerEsCimadat> kvp in partnerek)
                        manager.SavePartnerEsCimadat(kvp.Value.partner, kvp.Value.cim, false, alapbeallitasok.Ugyfeladat1, alapbeallitasok.Ugyfeladat2, true);
                }

                PartnerEllenorzes.ImportalandoPartnerekClear();

                // A non-empty return is an error text; throwing it lands in the catch block and
                // skips the saves and resets below.
                string hibauzenet = feladoJegyzek.NemzetkoziJegyzek.ImportalasLezaras();
                if (!string.IsNullOrEmpty(hibauzenet))
                {
                    throw new Exception(hibauzenet);
                }

                // The register is saved before it is reset and saved again after the resets, so
                // the closed import is stored before its state is cleared.
                feladoJegyzek.Save();
                feladoJegyzek.Reset();
                feladoJegyzek.NemzetkoziJegyzek.Reset();
                feladoJegyzek.Save();
            }
            catch (Exception ex)
            {
                hiba = ex;
            }

            return hiba;
        }

        /// <summary>
        /// Megsemmisíti a még lezáratlan import küldemény(eke)t és soraikat
        /// </summary>
        public void Megsem()
        {
            // Cancels the import: for auto import it raises the stop flag read by the submission
            // loop, clears the partners to import, and resets the register held by the sender
            // list.
            if (IsAutoImport) IsAutoImportStop = true;
            PartnerEllenorzes.ImportalandoPartnerekClear();
            feladoJegyzek.Reset();
        }

        #endregion PRIVATE METHODS
    }
}
