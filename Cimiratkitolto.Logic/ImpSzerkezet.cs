/*
 * Keeps, for one import type, a map from column ids to spreadsheet columns, and saves and loads
 * that map, the saved file names and the export column order through BeallitasokManager. The
 * constructor builds the map from the given column list and, unless it is a WCIK import, calls
 * Betoltes to overwrite the map's values with the saved structure. Callers read and edit the map
 * through GetOszlopAzonosito, SetOszlopAzonosito or the live OszlopMegfeleltetes dictionary, then
 * call Mentes to write it back. Mentes and Betoltes must pair each map key with the same structure
 * property, or a saved value would come back under another column. The column order is stored as
 * semicolon-joined text and read back by XML-deserializing each piece.
 */
using Cimiratkitolto.DataRepository.Common;
using Cimiratkitolto.Model;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic
{
    /// <summary>
    /// One instance serves one import type, fixed at construction; it holds a working column map
    /// plus the file names and column order found at load time, while the static methods read and
    /// write the column order without an instance.
    /// </summary>
    public class ImpSzerkezet
    {
        #region Enumok

        /// <summary>
        /// The two AutoExport values share the saved structure and the saved file names with their
        /// non-auto pair, but ExpOszlopSorrendMent and GetExpOszlopSorrendMent keep a separate
        /// column order for each of the six values.
        /// </summary>
        public enum ImportTipus
        {
            Partner,
            NemzetkoziPartner,
            Kuldemeny,
            AutoExportKuldemeny,
            NemzetkoziKuldemeny,
            AutoExportNemzetkoziKuldemeny
        }

        #endregion

        #region Privát mezők

        /// <summary>
        /// The column list given to the constructor; it is read only once, to build moszlopok, and
        /// is not kept in step with later edits to the map.
        /// </summary>
        private readonly ObservableCollection<OszlopHelper> mOszlopLista;
        /// <summary>
        /// Picks which structure Mentes writes and which one Betoltes reads; it cannot change after
        /// construction.
        /// </summary>
        private readonly ImportTipus mimprtTipus;
        /// <summary>
        /// Column id (OszlopAzon) to spreadsheet column (OszlopExcel); its key set is fixed at
        /// construction, because SetOszlopAzonosito only overwrites keys that already exist, and it
        /// is the same object OszlopMegfeleltetes hands out.
        /// </summary>
        private readonly Dictionary<string, string> moszlopok;
        /// <summary>
        /// These four fields are set only by Betoltes, each for its own import type, and keep the
        /// structure last read from the settings, or null when none was stored.
        /// </summary>
        private KuldemenyImportSzerkezet mkuldimpszerk;
        private NemzetkoziKuldemenyImportSzerkezet mnemzetkozikuldimpszerk;
        private PartnerImportSzerkezet mpartimpszerk;
        private NemzetkoziPartnerImportSzerkezet mnempartimpszerk;

        /// <summary>
        /// Starts empty and is replaced by Betoltes with the stored order; with a WCIK import no
        /// load happens, so it stays an empty collection.
        /// </summary>
        private ObservableCollection<OszlopHelper> mOszlopSorrend = new ObservableCollection<OszlopHelper>();

        #endregion

        #region Ctor
        /// <summary>
        /// Default konstruktor
        /// </summary>
        /// <param name="tipus"></param>
        /// <param name="szerkezetoszloplista"></param>
        /// <param name="WCIKImport"></param>
        public ImpSzerkezet(ImportTipus tipus, ObservableCollection<OszlopHelper> szerkezetoszloplista, bool WCIKImport)
        {
            // The type must be set before Betoltes runs, since Betoltes switches on it to choose
            // what to load.
            mimprtTipus = tipus;

            //Export Excel oszlopok betöltése
            mOszlopLista = szerkezetoszloplista;
            // The map has to exist before Betoltes, whose SetOszlopAzonosito calls only change
            // keys already in it; a null column list leaves the map null.
            moszlopok = OszlopokSzerkezethez();

            //WCIK import esetén a mentett szerkezet nem kerül betöltésre
            if(!WCIKImport)
            {
                //Betöltések
                Betoltes();
            }
        }
        #endregion

        #region publikus mezők

        /// <summary>
        /// Szerkezet paraméterek beállítása
        /// </summary>
        public Dictionary<string, string> OszlopMegfeleltetes
        {
            // Returns the live dictionary, not a copy, so a caller's edits here are what Mentes
            // later saves.
            get
            {
                return moszlopok;
            }
        }

        /// <summary>
        /// Mentett oszlopok
        /// </summary>
        public ObservableCollection<OszlopHelper> OszlopSorrend
        {
            // Returns the collection Betoltes loaded; it is a new object after each load, so a
            // reference taken before loading does not see the loaded order.
            get
            {
                return mOszlopSorrend;
            }
        }

        /// <summary>
        /// Mentett szerkezet volt-e betöltve
        /// </summary>
        public bool IsMentettSzerkezet { get; set; }

        /// <summary>
        /// Mentett szerkezet export fájl neve
        /// </summary>
        public string MentettEXPFileName { get; set; }

        /// <summary>
        /// Filled by Betoltes from the import file name saved for this type, alongside
        /// MentettEXPFileName; it stays null with a WCIK import, since no load runs then.
        /// </summary>
        public string MentettIMPFileName { get; set; }

        #endregion publikus mezők

        #region Public metódusok

        /// <summary>
        /// Paraméterezett oszlopnév lekérése
        /// </summary>
        /// <param name="oszlopNev"></param>
        public string GetOszlopAzonosito(string oszlopNev)
        {
            // An unknown column id gives an empty string rather than an exception, so Mentes
            // stores "" for every structure field whose key is missing from the map.
            string retVal = "";
            // A null column name makes ContainsKey throw; a null map, left by a null column list,
            // makes this line throw as well.
            if (moszlopok.ContainsKey(oszlopNev))
                retVal = moszlopok[oszlopNev];
            // The value can be null when Betoltes copied a null property from the saved structure
            // into this key.
            return retVal;
        }

        /// <summary>
        /// Paraméterezett oszlop beállítása
        /// </summary>
        /// <param name="oszlopNev"></param>
        /// <param name="ertek"></param>
        public void SetOszlopAzonosito(string oszlopNev, string ertek)
        {
            // Names not already in the map are dropped silently, so the key set built from the
            // column list never grows; a null value is stored as given.
            if (moszlopok.ContainsKey(oszlopNev))
                moszlopok[oszlopNev] = ertek;
        }

        /// <summary>
        /// Paraméterezett import szerkezet mentése
        /// </summary>
        public void Mentes()
        {
            // Any exception in building or saving the structure ends the method without a message,
            // and IsMentettSzerkezet keeps its earlier value.
            try
            {
                // A new settings manager is opened and disposed for this save alone, as in every
                // other method here.
                using (BeallitasokManager bm = new BeallitasokManager())
                {
                    switch (mimprtTipus)
                    {
                        // Plain and auto-export shipments write the same shipment structure, so
                        // saving one replaces the saved mapping of the other.
                        case ImportTipus.Kuldemeny:
                        case ImportTipus.AutoExportKuldemeny:                            
                            // Each property takes the spreadsheet column of its key; for example
                            // if the map holds "tomeg" -> "C", Tomeg is saved as "C", and Betoltes
                            // later puts "C" back under "tomeg".
                            KuldemenyImportSzerkezet mszrk = new KuldemenyImportSzerkezet
                            {
                                Nev = GetOszlopAzonosito("nev"),
                                Irszam = GetOszlopAzonosito("iranyitoszam"),
                                Telepules = GetOszlopAzonosito("telepules"),
                                Cim = GetOszlopAzonosito("cim"),
                                Tomeg = GetOszlopAzonosito("tomeg"),
                                Alapdij = GetOszlopAzonosito("alapdij"),
                                ENY = GetOszlopAzonosito("erteknyilvanitas"),
                                UV = GetOszlopAzonosito("arufizetes"),
                                Kulonszolg = GetOszlopAzonosito("szolgaltatasok"),
                                Ugyfel1 = GetOszlopAzonosito("ugyfeladat1"),
                                Ugyfel2 = GetOszlopAzonosito("ugyfeladat2"),
                                Megj = GetOszlopAzonosito("megjegyzes"),
                                EMail = GetOszlopAzonosito("email"),
                                Telszam = GetOszlopAzonosito("telefon"),
                                Partnerkod = GetOszlopAzonosito("partnerkod"),
                                CimKoztNev = GetOszlopAzonosito("cimzett_kozterulet_nev"),
                                CimKoztJelleg = GetOszlopAzonosito("cimzett_kozterulet_jelleg"),
                                CimKoztHsz = GetOszlopAzonosito("cimzett_kozterulet_hsz"),
                                KezbesitoHely = GetOszlopAzonosito("kezbesito_hely"),
                                MeretX = GetOszlopAzonosito("meretX"),
                                MeretY = GetOszlopAzonosito("meretY"),
                                MeretZ = GetOszlopAzonosito("meretZ"),
                                MasolatokSzama = GetOszlopAzonosito("masolatok_szama"),
                                InverzMasolatokSzama = GetOszlopAzonosito("inverz_masolat"),
                                Fixnap = GetOszlopAzonosito("fix_kezbesitesi_nap"),
                                Hulladek = GetOszlopAzonosito("hulladek"),
                            };
                            // IsMentettSzerkezet turns true only after the save call returns
                            // without throwing.
                            bm.SaveKuldemenyImportSzerkezet(mszrk);
                            IsMentettSzerkezet = true;
                            break;
                        // The international shipment structure is shared in the same way by its
                        // plain and auto-export values.
                        case ImportTipus.NemzetkoziKuldemeny:
                        case ImportTipus.AutoExportNemzetkoziKuldemeny:
                            // Several keys here match the domestic shipment keys ("nev",
                            // "iranyitoszam", "email"), but others differ, such as
                            // "kulonszolgaltatasok" instead of "szolgaltatasok", so the keys must
                            // match this type's column list.
                            NemzetkoziKuldemenyImportSzerkezet nszrk = new NemzetkoziKuldemenyImportSzerkezet
                            {
                                Sorszam = GetOszlopAzonosito("sorszam"),
                                CimzettPartnerkod = GetOszlopAzonosito("partnerkod"),
                                CimzettNev = GetOszlopAzonosito("nev"),
                                CimzettSzervezet = GetOszlopAzonosito("szervezet"),
                                CimzettOrszag = GetOszlopAzonosito("orszag"),
                                CimzettCim = GetOszlopAzonosito("cimzett_cim"),
                                CimzettIrszam = GetOszlopAzonosito("iranyitoszam"),
                                CimzettTelepules = GetOszlopAzonosito("telepules"),
                                CimzettEMail = GetOszlopAzonosito("email"),
                                CimzettTelefonszam = GetOszlopAzonosito("telefon"),
                                CimzettFax = GetOszlopAzonosito("fax"),
                                CimzettUgyfeladat1 = GetOszlopAzonosito("ugyfeladat1"),
                                CimzettUgyfeladat2 = GetOszlopAzonosito("ugyfeladat2"),
                                KuldemenyTipus = GetOszlopAzonosito("kuldtip"),
                                Tomeg = GetOszlopAzonosito("tomeg"),
                                KezbesithetetlensegRendelkezes = GetOszlopAzonosito("kezbesithetetlenseg_rendelkezes"),
                                KezbesithetetlensegRendelkezesParameter = GetOszlopAzonosito("kezbesithetetlenseg_rendelkezes_parameter"),
                                KezbesithetetlensegRendelkezesSzallitasiMod = GetOszlopAzonosito("kezbesithetetlenseg_rendelkezes_szallmod"),
                                Erteknyilvanitas = GetOszlopAzonosito("erteknyilvanitas"),
                                UVOsszeg = GetOszlopAzonosito("arufizetes"),
                                Kulonszolgaltatasok = GetOszlopAzonosito("kulonszolgaltatasok"),
                                Megjegyzes = GetOszlopAzonosito("megjegyzes"),
                                MasolatokSzama = GetOszlopAzonosito("masolatok_szama"),
                                ValutaErtek = GetOszlopAzonosito("vam_ertek"),
                                Valutanem = GetOszlopAzonosito("valutanem"),
                                ExportEngedelySzam = GetOszlopAzonosito("expengedelyszam"),
                                AruTartalom = GetOszlopAzonosito("aru_tartalom"),
                                EMSPrintPack = GetOszlopAzonosito("print_pack"),
                                VamTetelAruNev = GetOszlopAzonosito("aru_nev"),
                                VamTetelAruDarab = GetOszlopAzonosito("aru_db"),
                                VamTetelAruErtek = GetOszlopAzonosito("aru_ertek"),
                                VamTetelAruVamTarifaKod = GetOszlopAzonosito("vam_tarifakod"),
                                VamTetelAruOrszag = GetOszlopAzonosito("aru_orszag"),
                                VamTetelAruMennyisegiEgyseg = GetOszlopAzonosito("aru_mennyisegi_egyseg"),
                                VamTetelAruSuly = GetOszlopAzonosito("aru_suly"),
                                DokumentumEngedelySzam = GetOszlopAzonosito("dokumentum_azonositoszam"),
                                DokumentumNev = GetOszlopAzonosito("nyomtatvany_szam"),
                                DokumentumTipus = GetOszlopAzonosito("dokumentum_tipus")

                            };                            
                            // Saves the whole structure at once, replacing whatever international
                            // shipment mapping was stored before.
                            bm.SaveNemzetkoziKuldemenyImportSzerkezet(nszrk);
                            IsMentettSzerkezet = true;
                            break;
                        // Partner keys use their own spelling ("irsz", "telefonszam",
                        // "ugyfeladat_1"), unlike the shipment keys, so a shipment column list
                        // would leave these fields empty.
                        case ImportTipus.Partner:
                            // Each field is filled from the map; a field whose key is missing from
                            // the partner column list is saved as an empty string.
                            PartnerImportSzerkezet pszrk = new PartnerImportSzerkezet
                            {
                                Sorszam = GetOszlopAzonosito("sorszam"),
                                Nev = GetOszlopAzonosito("nev"),
                                Telepules = GetOszlopAzonosito("telepules"),
                                KezbesitesiMod = GetOszlopAzonosito("kezbesitesi_mod"),
                                Cim = GetOszlopAzonosito("cim"),
                                Irszam = GetOszlopAzonosito("irsz"),
                                Telszam = GetOszlopAzonosito("telefonszam"),
                                EMail = GetOszlopAzonosito("email"),
                                Ugyfel1 = GetOszlopAzonosito("ugyfeladat_1"),
                                Ugyfel2 = GetOszlopAzonosito("ugyfeladat_2"),
                                Partnerkod = GetOszlopAzonosito("partnerkod"),
                                KozteruletNev = GetOszlopAzonosito("kozterulet_nev"),
                                KozteruletJelleg = GetOszlopAzonosito("kozterulet_jelleg"),
                                Hazszam = GetOszlopAzonosito("kozterulet_hsz"),
                                KezbesitoHely = GetOszlopAzonosito("kezbesito_hely"),                                
                                CimadatMegjegyzes = GetOszlopAzonosito("megjegyzes"),
                            };
                            // Stores the partner structure, which Betoltes reads back and only
                            // applies when its Nev value is not null.
                            bm.SavePartnerImportSzerkezet(pszrk);
                            IsMentettSzerkezet = true;
                            break;
                        // International partners have a structure of their own, separate from the
                        // domestic partner one.
                        case ImportTipus.NemzetkoziPartner:
                            // Adds organisation name, country code and fax to the partner fields,
                            // and leaves out the public-space and delivery-place fields.
                            NemzetkoziPartnerImportSzerkezet npszrk = new NemzetkoziPartnerImportSzerkezet
                            {
                                Sorszam = GetOszlopAzonosito("sorszam"),
                                Nev = GetOszlopAzonosito("nev"),
                                SzervezetNev = GetOszlopAzonosito("szervezetnev"),
                                OrszagKod = GetOszlopAzonosito("orszagkod"),
                                Telepules = GetOszlopAzonosito("telepules"),
                                Cim = GetOszlopAzonosito("cim"),
                                Irszam = GetOszlopAzonosito("irsz"),
                                Telszam = GetOszlopAzonosito("telefonszam"),
                                Fax = GetOszlopAzonosito("fax"),
                                EMail = GetOszlopAzonosito("email"),
                                Ugyfel1 = GetOszlopAzonosito("ugyfeladat_1"),
                                Ugyfel2 = GetOszlopAzonosito("ugyfeladat_2"),
                                Partnerkod = GetOszlopAzonosito("partnerkod"),
                                CimadatMegjegyzes = GetOszlopAzonosito("megjegyzes"),
                            };
                            // After a successful save the instance reports a saved structure even
                            // if it was built with a WCIK import.
                            bm.SaveNemzetkoziPartnerImportSzerkezet(npszrk);
                            IsMentettSzerkezet = true;
                            break;
                    }
                }

            }
            catch (System.Exception)
            {
                // Leaving here skips setting IsMentettSzerkezet, which a caller can check to see
                // whether the save went through.
                return;
            }
        }
        #region SaveFilename
        /// <summary>
        /// Partner Export Filename mentése
        /// </summary>
        /// <param name="filename"></param>
        public void PartnerExpFileNevMent(string filename)
        {
            // A null or empty name is ignored, so the name stored earlier stays in place; the same
            // check guards each file name saver below.
            if (!string.IsNullOrEmpty(filename))
            {
                // Opening the settings manager only after the check means an empty name never
                // touches storage.
                using (BeallitasokManager bm = new BeallitasokManager())
                {
                    bm.SavePartnerExpFileName(filename);
                }
            }
        }
        /// <summary>
        /// Külföldi Partner Export Filename mentése
        /// </summary>
        /// <param name="filename"></param>
        public void NemzetkoziPartnerExpFileNevMent(string filename)
        {
            // Writes the international partner export name, which Betoltes puts into
            // MentettEXPFileName for the NemzetkoziPartner type.
            if (!string.IsNullOrEmpty(filename))
            {
                using (BeallitasokManager bm = new BeallitasokManager())
                {
                    bm.SaveNemzetkoziPartnerExpFileName(filename);
                }
            }
        }
        /// <summary>
        /// Partner Import Filename mentése
        /// </summary>
        /// <param name="filename"></param>
        public void PartnerImpFileNevMent(string filename)
        {
            // Writes the partner import name, which Betoltes reads back into MentettIMPFileName
            // for the Partner type.
            if (!string.IsNullOrEmpty(filename))
            {
                using (BeallitasokManager bm = new BeallitasokManager())
                {
                    bm.SavePartnerImpFileName(filename);
                }
            }
        }
        /// <summary>
        /// Külföldi Partner Import Filename mentése
        /// </summary>
        /// <param name="filename"></param>
        public void NemzetkoziPartnerImpFileNevMent(string filename)
        {
            // Writes the international partner import name, read back by Betoltes for the
            // NemzetkoziPartner type.
            if (!string.IsNullOrEmpty(filename))
            {
                using (BeallitasokManager bm = new BeallitasokManager())
                {
                    bm.SaveNemzetkoziPartnerImpFileName(filename);
                }
            }
        }
        /// <summary>
        /// Küldemény Export Filename mentése
        /// </summary>
        /// <param name="filename"></param>
        public void KuldemenyExpFileNevMent(string filename)
        {
            // The shipment export name is one stored value; Betoltes reads it for both the
            // shipment and the auto-export shipment types.
            if (!string.IsNullOrEmpty(filename))
            {
                using (BeallitasokManager bm = new BeallitasokManager())
                {
                    bm.SaveKuldemenyExpFileName(filename);
                }
            }
        }
        /// <summary>
        /// Küldemény Import Filename mentése
        /// </summary>
        /// <param name="filename"></param>
        public void KuldemenyImpFileNevMent(string filename)
        {
            // Writes the shipment import name, which Betoltes reads for the shipment and
            // auto-export shipment types.
            if (!string.IsNullOrEmpty(filename))
            {
                using (BeallitasokManager bm = new BeallitasokManager())
                {
                    bm.SaveKuldemenyImpFileName(filename);
                }
            }
        }
        #endregion SaveFilename

        /// <summary>     
        /// Export oszlopok sorrendjének mentése
        /// </summary>
        /// <param name="exportTipus"></param>
        /// <param name="oszlopLista"></param>
        public static void ExpOszlopSorrendMent(ImportTipus exportTipus, ObservableCollection<OszlopHelper> oszlopLista)
        {
            // With a null list nothing is stored, so the order saved earlier remains; an empty
            // list stores an empty string, which reads back as an empty order.
            if (oszlopLista != null)
            {
                // Builds one string in which every column ends with ';'; for example columns A, B
                // and C give "A;B;C;", and the reader skips the empty piece after the last
                // separator.
                StringBuilder sb = new StringBuilder();
                for (int i = 0; i < oszlopLista.Count; i++)
                {
                    // Append uses the item's ToString text; GetExpOszlopSorrendMent deserializes
                    // each piece as an OszlopHelper XML document, so this text must be that XML
                    // form and contain no ';'.
                    sb.Append(oszlopLista[i]);
                    sb.Append(";");
                }

                // Unlike the structure save, each of the six types has its own stored order, so
                // auto-export and plain shipments keep separate orders.
                using (BeallitasokManager bm = new BeallitasokManager())
                {
                    switch (exportTipus)
                    {
                        case ImportTipus.AutoExportKuldemeny:
                            bm.SaveKuldemenyAutoExpOszlopSorrend(sb.ToString());
                            break;
                        case ImportTipus.Kuldemeny:
                            bm.SaveKuldemenyExpOszlopSorrend(sb.ToString());
                            break;
                        case ImportTipus.AutoExportNemzetkoziKuldemeny:
                            bm.SaveNemzetkoziKuldemenyAutoExpOszlopSorrend(sb.ToString());
                            break;
                        case ImportTipus.NemzetkoziKuldemeny:
                            bm.SaveNemzetkoziKuldemenyExpOszlopSorrend(sb.ToString());
                            break;
                        case ImportTipus.Partner:
                            bm.SavePartnerExpOszlopSorrend(sb.ToString());
                            break;
                        case ImportTipus.NemzetkoziPartner:
                            bm.SaveNemzetkoziPartnerExpOszlopSorrend(sb.ToString());
                            break;
                        // An integer outside the six enum values stores nothing.
                        default:
                            return;
                    }
                }
            }
        }

        /// <summary>
        /// Paraméterezett export oszlopsorrend lekérése
        /// </summary>
        /// <param name="exportTipus"></param>
        /// <returns></returns>
        public static ObservableCollection<OszlopHelper> GetExpOszlopSorrendMent(ImportTipus exportTipus)
        {
            // Stays empty for a type the switch does not handle, which makes the method return an
            // empty collection.
            string tmp = "";
            ObservableCollection<OszlopHelper> oszlopLista = new ObservableCollection<OszlopHelper>();

            // Reads the stored text for the asked type; the settings manager is disposed before
            // any parsing starts.
            using (BeallitasokManager bm = new BeallitasokManager())
            {
                switch (exportTipus)
                {
                    case ImportTipus.AutoExportKuldemeny:
                        tmp = bm.GetKuldemenyAutoExpOszlopSorrend();
                        break;
                    case ImportTipus.Kuldemeny:
                        tmp = bm.GetKuldemenyExpOszlopSorrend();
                        break;
                    case ImportTipus.AutoExportNemzetkoziKuldemeny:
                        tmp = bm.GetNemzetkoziKuldemenyAutoExpOszlopSorrend();
                        break;
                    case ImportTipus.NemzetkoziKuldemeny:
                        tmp = bm.GetNemzetkoziKuldemenyExpOszlopSorrend();
                        break;
                    case ImportTipus.Partner:
                        tmp = bm.GetPartnerExpOszlopSorrend();
                        break;
                    case ImportTipus.NemzetkoziPartner:
                        tmp = bm.GetNemzetkoziPartnerExpOszlopSorrend();
                        break;
                }
            }

            // One serializer for OszlopHelper is reused for every piece of the stored text.
            XmlSerializer xm = new XmlSerializer(typeof(OszlopHelper));
            // The pieces are turned into bytes with Windows code page 1250 before being handed to
            // the serializer as a stream.
            Encoding encoding = Encoding.GetEncoding(1250);
            if (!string.IsNullOrEmpty(tmp))
            {
                // Splitting on ';' reverses the join in ExpOszlopSorrendMent; the trailing ';'
                // yields a final empty piece that the next check skips.
                foreach (var item in tmp.Split(';'))
                {
                    // Empty pieces, from the trailing separator or from doubled separators, are
                    // passed over instead of being deserialized.
                    if (!string.IsNullOrEmpty(item))
                    {
                        using (System.IO.MemoryStream ms = new System.IO.MemoryStream(encoding.GetBytes(item)))
                        {
                            // A piece that is not valid OszlopHelper XML makes Deserialize throw;
                            // nothing here catches it, so it reaches the caller, and in Betoltes
                            // it ends the load.
                            OszlopHelper t = (OszlopHelper)xm.Deserialize(ms);
                            // Items are added in the stored order, so the collection matches the
                            // order it was saved in.
                            oszlopLista.Add(t);
                        }
                    }
                }
            }
            // Always a new collection, empty when nothing was stored, never null.
            return oszlopLista;
        }

        #endregion

        #region Privát metódusok

        /// <summary>
        /// Paraméterezett import szerkezet betöltése
        /// </summary>
        private void Betoltes()
        {
            // Reset first so that a missing saved structure or a failure during the load leaves
            // the flag false.
            IsMentettSzerkezet = false;
            try
            {                
                // All the reads for one type share this manager; it is disposed once the switch
                // ends or an exception leaves the block.
                using (BeallitasokManager bm = new BeallitasokManager())
                {                    
                    switch (mimprtTipus)
                    {
                        case ImportTipus.Kuldemeny:
                        case ImportTipus.AutoExportKuldemeny:
                            // The file names and the column order are read before the structure
                            // check, so they are filled even when no structure was saved.
                            MentettEXPFileName = bm.GetKuldemenyExpFileName();
                            MentettIMPFileName = bm.GetKuldemenyImpFileName();
                            // Both shipment types load the order stored under Kuldemeny, not the
                            // one stored under AutoExportKuldemeny.
                            mOszlopSorrend = GetExpOszlopSorrendMent(ImportTipus.Kuldemeny);
                            mkuldimpszerk = bm.GetKuldemenyImportSzerkezet();
                            // A stored structure counts as saved only when its Tomeg value is not
                            // null; otherwise the map keeps the column list's own values.
                            if (mkuldimpszerk != null && mkuldimpszerk.Tomeg != null)
                            {
                                // Each key is overwritten only if the map has it, so saved fields
                                // for columns not in the current list are dropped; these pairs
                                // must stay the reverse of those in Mentes.
                                SetOszlopAzonosito("nev", mkuldimpszerk.Nev);
                                SetOszlopAzonosito("iranyitoszam", mkuldimpszerk.Irszam);
                                SetOszlopAzonosito("telepules", mkuldimpszerk.Telepules);
                                SetOszlopAzonosito("cim", mkuldimpszerk.Cim);
                                SetOszlopAzonosito("tomeg", mkuldimpszerk.Tomeg);
                                SetOszlopAzonosito("alapdij", mkuldimpszerk.Alapdij);
                                SetOszlopAzonosito("erteknyilvanitas", mkuldimpszerk.ENY);
                                SetOszlopAzonosito("arufizetes", mkuldimpszerk.UV);
                                SetOszlopAzonosito("szolgaltatasok", mkuldimpszerk.Kulonszolg);
                                SetOszlopAzonosito("ugyfeladat1", mkuldimpszerk.Ugyfel1);
                                SetOszlopAzonosito("ugyfeladat2", mkuldimpszerk.Ugyfel2);
                                SetOszlopAzonosito("megjegyzes", mkuldimpszerk.Megj);
                                SetOszlopAzonosito("email", mkuldimpszerk.EMail);
                                SetOszlopAzonosito("telefon", mkuldimpszerk.Telszam);
                                SetOszlopAzonosito("partnerkod", mkuldimpszerk.Partnerkod);
                                SetOszlopAzonosito("cimzett_kozterulet_nev", mkuldimpszerk.CimKoztNev);
                                SetOszlopAzonosito("cimzett_kozterulet_jelleg", mkuldimpszerk.CimKoztJelleg);
                                SetOszlopAzonosito("cimzett_kozterulet_hsz", mkuldimpszerk.CimKoztHsz);
                                SetOszlopAzonosito("kezbesito_hely", mkuldimpszerk.KezbesitoHely);
                                SetOszlopAzonosito("meretX", mkuldimpszerk.MeretX);
                                SetOszlopAzonosito("meretY", mkuldimpszerk.MeretY);
                                SetOszlopAzonosito("meretZ", mkuldimpszerk.MeretZ);
                                SetOszlopAzonosito("masolatok_szama", mkuldimpszerk.MasolatokSzama);
                                SetOszlopAzonosito("inverz_masolat", mkuldimpszerk.InverzMasolatokSzama);
                                SetOszlopAzonosito("fix_kezbesitesi_nap", mkuldimpszerk.Fixnap);
                                SetOszlopAzonosito("hulladek", mkuldimpszerk.Hulladek);
                                // Set only after every field has been copied, so a throw in the
                                // middle leaves the flag false.
                                IsMentettSzerkezet = true;
                            }
                            break;
                        case ImportTipus.NemzetkoziKuldemeny:
                        case ImportTipus.AutoExportNemzetkoziKuldemeny:
                            // International shipments read their own file names, shared by the
                            // plain and auto-export values.
                            MentettEXPFileName = bm.GetNemzetkoziKuldemenyExpFileName();
                            MentettIMPFileName = bm.GetNemzetkoziKuldemenyImpFileName();
                            // Both international shipment types load the order saved under
                            // NemzetkoziKuldemeny.
                            mOszlopSorrend = GetExpOszlopSorrendMent(ImportTipus.NemzetkoziKuldemeny);
                            mnemzetkozikuldimpszerk = bm.GetNemzetkoziKuldemenyImportSzerkezet();
                            // As for domestic shipments, a null Tomeg means no international
                            // shipment mapping was saved.
                            if (mnemzetkozikuldimpszerk != null && mnemzetkozikuldimpszerk.Tomeg != null)
                            {
                                // The same key-to-property pairs as in the international branch of
                                // Mentes; a changed key on one side only would load the value into
                                // another column.
                                SetOszlopAzonosito("sorszam", mnemzetkozikuldimpszerk.Sorszam);
                                SetOszlopAzonosito("partnerkod", mnemzetkozikuldimpszerk.CimzettPartnerkod);
                                SetOszlopAzonosito("nev", mnemzetkozikuldimpszerk.CimzettNev);
                                SetOszlopAzonosito("szervezet", mnemzetkozikuldimpszerk.CimzettSzervezet);
                                SetOszlopAzonosito("orszag", mnemzetkozikuldimpszerk.CimzettOrszag);
                                SetOszlopAzonosito("cimzett_cim", mnemzetkozikuldimpszerk.CimzettCim);
                                SetOszlopAzonosito("iranyitoszam", mnemzetkozikuldimpszerk.CimzettIrszam);
                                SetOszlopAzonosito("telepules", mnemzetkozikuldimpszerk.CimzettTelepules);
                                SetOszlopAzonosito("email", mnemzetkozikuldimpszerk.CimzettEMail);
                                SetOszlopAzonosito("telefon", mnemzetkozikuldimpszerk.CimzettTelefonszam);
                                SetOszlopAzonosito("fax", mnemzetkozikuldimpszerk.CimzettFax);
                                SetOszlopAzonosito("ugyfeladat1", mnemzetkozikuldimpszerk.CimzettUgyfeladat1);
                                SetOszlopAzonosito("ugyfeladat2", mnemzetkozikuldimpszerk.CimzettUgyfeladat2);
                                SetOszlopAzonosito("kuldtip", mnemzetkozikuldimpszerk.KuldemenyTipus);
                                SetOszlopAzonosito("tomeg", mnemzetkozikuldimpszerk.Tomeg);
                                SetOszlopAzonosito("kezbesithetetlenseg_rendelkezes", mnemzetkozikuldimpszerk.KezbesithetetlensegRendelkezes);
                                SetOszlopAzonosito("kezbesithetetlenseg_rendelkezes_parameter", mnemzetkozikuldimpszerk.KezbesithetetlensegRendelkezesParameter);
                                SetOszlopAzonosito("kezbesithetetlenseg_rendelkezes_szallmod", mnemzetkozikuldimpszerk.KezbesithetetlensegRendelkezesSzallitasiMod);
                                SetOszlopAzonosito("erteknyilvanitas", mnemzetkozikuldimpszerk.Erteknyilvanitas);
                                SetOszlopAzonosito("arufizetes", mnemzetkozikuldimpszerk.UVOsszeg);
                                SetOszlopAzonosito("kulonszolgaltatasok", mnemzetkozikuldimpszerk.Kulonszolgaltatasok);
                                SetOszlopAzonosito("megjegyzes", mnemzetkozikuldimpszerk.Megjegyzes);
                                SetOszlopAzonosito("masolatok_szama", mnemzetkozikuldimpszerk.MasolatokSzama);
                                SetOszlopAzonosito("vam_ertek", mnemzetkozikuldimpszerk.ValutaErtek);
                                SetOszlopAzonosito("valutanem", mnemzetkozikuldimpszerk.Valutanem);
                                SetOszlopAzonosito("expengedelyszam", mnemzetkozikuldimpszerk.ExportEngedelySzam);
                                SetOszlopAzonosito("aru_tartalom", mnemzetkozikuldimpszerk.AruTartalom);
                                SetOszlopAzonosito("print_pack", mnemzetkozikuldimpszerk.EMSPrintPack);
                                SetOszlopAzonosito("aru_nev", mnemzetkozikuldimpszerk.VamTetelAruNev);
                                SetOszlopAzonosito("aru_db", mnemzetkozikuldimpszerk.VamTetelAruDarab);
                                SetOszlopAzonosito("aru_ertek", mnemzetkozikuldimpszerk.VamTetelAruErtek);
                                SetOszlopAzonosito("vam_tarifakod", mnemzetkozikuldimpszerk.VamTetelAruVamTarifaKod);
                                SetOszlopAzonosito("aru_orszag", mnemzetkozikuldimpszerk.VamTetelAruOrszag);
                                SetOszlopAzonosito("aru_mennyisegi_egyseg", mnemzetkozikuldimpszerk.VamTetelAruMennyisegiEgyseg);
                                SetOszlopAzonosito("aru_suly", mnemzetkozikuldimpszerk.VamTetelAruSuly);
                                SetOszlopAzonosito("dokumentum_azonositoszam", mnemzetkozikuldimpszerk.DokumentumEngedelySzam);
                                SetOszlopAzonosito("dokumentum_tipus", mnemzetkozikuldimpszerk.DokumentumTipus);
                                // The order of these calls does not matter, since each one writes
                                // a different key.
                                SetOszlopAzonosito("nyomtatvany_szam", mnemzetkozikuldimpszerk.DokumentumNev);
                                IsMentettSzerkezet = true;
                            }
                            break;
                        case ImportTipus.Partner:
                            MentettEXPFileName = bm.GetPartnerExpFileName();
                            MentettIMPFileName = bm.GetPartnerImpFileName();
                            // Partners load the order stored under Partner, the same value
                            // ExpOszlopSorrendMent writes for that type.
                            mOszlopSorrend = GetExpOszlopSorrendMent(ImportTipus.Partner);
                            mpartimpszerk = bm.GetPartnerImportSzerkezet();
                            // For partners the marker of a saved mapping is a non-null Nev rather
                            // than Tomeg.
                            if (mpartimpszerk != null && mpartimpszerk.Nev != null)
                            {
                                // Copies each saved partner field back under the key Mentes read
                                // it from.
                                SetOszlopAzonosito("sorszam", mpartimpszerk.Sorszam);
                                SetOszlopAzonosito("nev", mpartimpszerk.Nev);
                                SetOszlopAzonosito("telepules", mpartimpszerk.Telepules);
                                SetOszlopAzonosito("kezbesitesi_mod", mpartimpszerk.KezbesitesiMod);
                                SetOszlopAzonosito("cim", mpartimpszerk.Cim);
                                SetOszlopAzonosito("irsz", mpartimpszerk.Irszam);
                                SetOszlopAzonosito("telefonszam", mpartimpszerk.Telszam);
                                SetOszlopAzonosito("email", mpartimpszerk.EMail);
                                SetOszlopAzonosito("ugyfeladat_1", mpartimpszerk.Ugyfel1);
                                SetOszlopAzonosito("ugyfeladat_2", mpartimpszerk.Ugyfel2);
                                SetOszlopAzonosito("partnerkod", mpartimpszerk.Partnerkod);
                                SetOszlopAzonosito("kozterulet_nev", mpartimpszerk.KozteruletNev);
                                SetOszlopAzonosito("kozterulet_jelleg", mpartimpszerk.KozteruletJelleg);
                                SetOszlopAzonosito("kozterulet_hsz", mpartimpszerk.Hazszam);
                                SetOszlopAzonosito("kezbesito_hely", mpartimpszerk.KezbesitoHely);                                                                           
                                SetOszlopAzonosito("megjegyzes", mpartimpszerk.CimadatMegjegyzes);
                                IsMentettSzerkezet = true;
                            }
                            break;
                        case ImportTipus.NemzetkoziPartner:
                            MentettEXPFileName = bm.GetNemzetkoziPartnerExpFileName();
                            MentettIMPFileName = bm.GetNemzetkoziPartnerImpFileName();
                            // International partners load the order stored under their own type.
                            mOszlopSorrend = GetExpOszlopSorrendMent(ImportTipus.NemzetkoziPartner);
                            mnempartimpszerk = bm.GetNemzetkoziPartnerImportSzerkezet();
                            // A null Nev in the international partner structure leaves the map as
                            // built from the column list.
                            if (mnempartimpszerk != null && mnempartimpszerk.Nev != null)
                            {
                                // Copies the fourteen saved international partner fields back into
                                // the map under the same keys Mentes used.
                                SetOszlopAzonosito("sorszam", mnempartimpszerk.Sorszam);
                                SetOszlopAzonosito("nev", mnempartimpszerk.Nev);
                                SetOszlopAzonosito("szervezetnev", mnempartimpszerk.SzervezetNev);
                                SetOszlopAzonosito("orszagkod", mnempartimpszerk.OrszagKod);
                                SetOszlopAzonosito("telepules", mnempartimpszerk.Telepules);
                                SetOszlopAzonosito("cim", mnempartimpszerk.Cim);
                                SetOszlopAzonosito("irsz", mnempartimpszerk.Irszam);
                                SetOszlopAzonosito("telefonszam", mnempartimpszerk.Telszam);
                                SetOszlopAzonosito("fax", mnempartimpszerk.Fax);
                                SetOszlopAzonosito("email", mnempartimpszerk.EMail);
                                SetOszlopAzonosito("ugyfeladat_1", mnempartimpszerk.Ugyfel1);
                                SetOszlopAzonosito("ugyfeladat_2", mnempartimpszerk.Ugyfel2);
                                SetOszlopAzonosito("partnerkod", mnempartimpszerk.Partnerkod);
                                SetOszlopAzonosito("megjegyzes", mnempartimpszerk.CimadatMegjegyzes);
                                IsMentettSzerkezet = true;
                            }
                            break;
                    }
                }
            }
            catch (System.Exception exp)
            {
                // The error is passed to Logolas.Instance.Error and the constructor goes on;
                // values read before the exception, such as file names or the column order, stay
                // set.
                Logolas.Instance.Error(exp);
            }
        }

        /// <summary>
        /// Oszlop-név (ObservableCollection) -> Dictionary (Xml serializálás miatt)
        /// </summary>
        /// <returns></returns>
        private Dictionary<string, string> OszlopokSzerkezethez()
        {
            // Null is returned when no column list was given, and the map then stays null for the
            // life of the instance.
            Dictionary<string, string> tmp = null;
            if (mOszlopLista != null)
            {
                // Keys come from OszlopAzon and values from OszlopExcel; two items with the same
                // OszlopAzon, or a null one, make ToDictionary throw, which the constructor does
                // not catch.
                tmp = mOszlopLista.ToDictionary(x => x.OszlopAzon, x => x.OszlopExcel);
            }
            return tmp;
        }

        #endregion
    }
}
