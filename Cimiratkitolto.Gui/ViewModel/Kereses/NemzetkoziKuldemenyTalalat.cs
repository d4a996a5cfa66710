/*
 * Wraps one NemzetkoziKuldemeny as a read-only row for the search result list, so each property
 * reads straight from the wrapped item every time it is asked. A few properties derive their
 * values instead of passing them through: a shortened identifier, the cash-on-delivery amount with
 * the fee added when the item's flag asks for it, and a content code built from the category.
 * FillExportDataRow copies these values into a DataRow by column name, so the export table must
 * have each column it writes. The wrapper keeps no state of its own beyond the wrapped item, so a
 * change to that item shows up on the next read.
 */
using System;
using System.Data;
using Cimiratkitolto.Logic;

namespace Cimiratkitolto.Gui.ViewModel.Kereses
{
    /// <summary>
    /// EKR szins küldemény table adarow, panelview wrappere
    /// ezt bindoljuk listbah-ban gui-ban
    /// </summary>
    internal class NemzetkoziKuldemenyTalalat
    {
        /// <summary>
        /// The wrapped item; every property below reads from it, so it must not be null.
        /// </summary>
        private readonly NemzetkoziKuldemeny _kuldemeny;

        public NemzetkoziKuldemenyTalalat(NemzetkoziKuldemeny kuld)
        {
            _kuldemeny = kuld;
        }

        public NemzetkoziKuldemeny Kuldemeny { get { return _kuldemeny; } }
        /// <summary>
        /// The full identifier, as written to the ragszam export column.
        /// </summary>
        public string Ragszam { get { return _kuldemeny.Azonosito; } }
        public string RagszamRovid
        {
            get
            {
                // Returns the first 13 characters; an identifier shorter than 13 characters makes
                // Substring throw ArgumentOutOfRangeException.
                return _kuldemeny.Azonosito.Substring(0, 13);
            }
        }
        public string KuldemenyTipus { get { return _kuldemeny.KuldemenyTipusMegnevezes; } }
        /// <summary>
        /// Feladas, FeladojegyzekNev and IsLezartJegyzek all read through the item's Feladojegyzek.
        /// </summary>
        public DateTime FeladasDatuma { get { return _kuldemeny.Feladojegyzek.Feladas; } }
        public string CimzettPartnerKod { get { return _kuldemeny.Partnerkod; } }
        public string CimzettNev { get { return _kuldemeny.CimzettNev; } }
        public string CimzettSzervezet { get { return _kuldemeny.CimzettSzervezet; } }
   
        public string Orszag { get { return _kuldemeny.CimzettOrszag; } }
        public string Iranyitoszam { get { return _kuldemeny.CimzettIranyitoszam; } }
        public string Telepules { get { return _kuldemeny.CimzettTelepules; } }
        public string CimzettCim { get { return _kuldemeny.CimzettCim; } }
        public string Megjegyzes { get { return _kuldemeny.Megjegyzes; } }

        public int KuldemenyKategoria { get { return _kuldemeny.KuldemenyKategoria; } }
        public string KuldemenyKategoriaMagyarazat { get { return _kuldemeny.KuldemenyKategoriaMagyarazat; } }
        public int KezbesithetetlensegRendelkezes { get { return _kuldemeny.KezbesithetetlensegRendelkezes; } }
        public string KezbesithetetlensegRendelkezesParameter { get { return _kuldemeny.KezbesithetetlensegRendelkezesParameter; } }
        public int KezbesithetetlensegRendelkezesSzallitasiMod { get { return _kuldemeny.KezbesithetetlensegRendelkezesSzallitasiMod; } }
        public decimal Tomeg { get { return _kuldemeny.Tomeg; } }
        public decimal ErtekNyilvanitas { get { return _kuldemeny.Ertek; } }
        public decimal Utanvetel
        {
            get
            {
                // When IsFizDijalNoveltUv is set the fee is added: Utanvetel 5000 and FizDij 800
                // give 5800, otherwise 5000.
                return _kuldemeny.IsFizDijalNoveltUv ? _kuldemeny.Utanvetel + _kuldemeny.FizDij : _kuldemeny.Utanvetel;
            }
        }

        /// <summary>
        /// Always an empty string, whatever the wrapped item holds.
        /// </summary>
        public string Tertiveveny { get { return ""; } }
        public decimal Dij { get { return _kuldemeny.FizDij; } }
        public decimal Alapdij { get { return _kuldemeny.AlapDij; } }
        public string Kulonszolgaltatasok { get { return _kuldemeny.Kulonszolgstring; } }
        public decimal KulonszolgaltatasokDija { get { return _kuldemeny.KulonszolgDij; } }
        public string PrintPack { get { return _kuldemeny.PrintPackText; } }

        public decimal Vamertek { get { return _kuldemeny.Vamertek; } }
        public string Valutanem { get { return _kuldemeny.Valutanem; } }
        public int Potlapszam { get { return _kuldemeny.Potlapszam; } }

        public string ExportEngedelySzama { get { return _kuldemeny.ExportEngedelyszam; } }

        public string AruTartalom
        {
            get
            {
                var s = string.Empty;
                // Categories 11, 21, 31, 32 and 91 give just the number, e.g. "31"; 999 also adds
                // the explanation after a comma, e.g. "999,X" for explanation "X"; any other
                // category gives an empty string.
                switch (KuldemenyKategoria)
                {
                    case 31:
                    case 91:
                    case 32:
                    case 21:
                    case 11:
                        s = KuldemenyKategoria.ToString();
                        break;
                    case 999:
                        s = string.Format("{0},{1}", KuldemenyKategoria, KuldemenyKategoriaMagyarazat);
                        break;
                }
                return s;
            }
        }

        public string KiseroOkiratokEngedelySzamai { get { return _kuldemeny.KiseroOkiratokEngedelySzamai; } }
        public string KiseroOkiratokAzonositoi { get { return _kuldemeny.KiseroOkiratokNevei; } }

        public string KuldemenyKategoriaMegnevezes { get { return _kuldemeny.KuldemenyKategoriaMegnevezes; } }
        public string KezbesithetetlensegRendelkezesMegnevezes { get { return _kuldemeny.KezbesithetetlensegRendelkezesMegnevezes; } }
        public string KezbesithetetlensegRendelkezesSzallitasiModMegnevezes { get { return _kuldemeny.KezbesithetetlensegRendelkezesSzallitasiModMegnevezes; } }
        public string Ugyfeladat1 { get { return _kuldemeny.UgyfelAdat1; } }
        public string Ugyfeladat2 { get { return _kuldemeny.UgyfelAdat2; } }
        public string Email { get { return _kuldemeny.CimzettEmail; } }
        public string Telefonszam { get { return _kuldemeny.Telefonszam; } }
        public string Fax { get { return _kuldemeny.CimzettFax; } }
        public string FeladojegyzekNev { get { return _kuldemeny.Feladojegyzek.Nev; } }
        /// <summary>
        /// Closed state of the dispatch list; UgyfelRendelkezesCommand in the search view model
        /// uses it to enable its action.
        /// </summary>
        public bool IsLezartJegyzek { get { return _kuldemeny.Feladojegyzek.IsLezart; } }

        /// <summary>
        /// Writes one export row by column name; the row's table must have every column listed here
        /// or the DataRow indexer throws. The ref row is only indexed and never reassigned, so the
        /// caller's variable keeps the same row.
        /// </summary>
        public void FillExportDataRow(ref DataRow dr, int iInd)
        {
            // The caller supplies the running number, so numbering is decided outside this method.
            dr["sorszam"] = iInd;
            dr["partnerkod"] = CimzettPartnerKod;
            dr["nev"] = CimzettNev;
            dr["szervezet"] = CimzettSzervezet;
            dr["orszag"] = Orszag;
            dr["cimzett_cim"] = CimzettCim;  
            dr["iranyitoszam"] = Iranyitoszam;
            dr["telepules"] = Telepules;
            dr["email"] = Email;
            dr["telefon"] = Telefonszam;
            dr["fax"] = Fax;
            dr["ugyfeladat1"] = Ugyfeladat1;
            dr["ugyfeladat2"] = Ugyfeladat2;
            dr["kuldtip"] = KuldemenyTipus;
            dr["tomeg"] = Tomeg;
            dr["kezbesithetetlenseg_rendelkezes"] = KezbesithetetlensegRendelkezes;
            dr["kezbesithetetlenseg_rendelkezes_parameter"] = KezbesithetetlensegRendelkezesParameter;
            dr["kezbesithetetlenseg_rendelkezes_szallmod"] = KezbesithetetlensegRendelkezesSzallitasiMod;
            dr["alapdij"] = Alapdij;
            dr["erteknyilvanitas"] = ErtekNyilvanitas;
            // The exported cash-on-delivery amount is the Utanvetel property, so it already
            // includes the fee when the item's flag is set.
            dr["arufizetes"] = Utanvetel;
            dr["kulonszolgaltatasok"] = Kulonszolgaltatasok;
            dr["szolgaltatasok_dij"] = KulonszolgaltatasokDija;
            dr["ragszam"] = Ragszam;
            dr["jegyzeknev"] = FeladojegyzekNev;
            dr["megjegyzes"] = Megjegyzes;
            // This column and the goods and document columns from aru_nev onward are always filled
            // with empty strings, not taken from the item.
            dr["masolatok_szama"] = "";
            dr["vam_ertek"] = Vamertek;
            dr["valutanem"] = Valutanem;
            dr["expengedelyszam"] = ExportEngedelySzama;
            // Exports the derived content code, which is empty for categories outside the listed
            // set.
            dr["aru_tartalom"] = AruTartalom;
            dr["print_pack"] = PrintPack;
            dr["aru_nev"] = "";
            dr["aru_db"] = "";
            dr["aru_ertek"] = "";
            dr["vam_tarifakod"] = "";
            dr["aru_orszag"] = "";
            dr["aru_mennyisegi_egyseg"] = "";
            dr["aru_suly"] = "";
            dr["dokumentum_azonositoszam"] = "";
            dr["nyomtatvany_szam"] = "";
            dr["dokumentum_tipus"] = "";
        }
    }
}
