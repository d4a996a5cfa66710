/*
 * Builds one XML-serializable international parcel record from a shipment (kuld) and its dispatch
 * list (jegyzek), turning numbers and codes into the strings the XML expects. When atfordit is
 * true, sender and recipient swap roles: sender contact details come from the shipment's
 * recipient, the recipient address comes from the dispatch list's sender, customer data is blanked
 * and SecId takes the inverse parent's identifier. For services other than A_125_HAR and
 * A_125_HAI, the constructor also builds the undeliverability instruction code and the customs and
 * document arrays. The XmlElement Order values fix the element sequence under the
 * nemzetkozi_csomag root.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using Cimiratkitolto.Model;
using System.Globalization;

namespace Cimiratkitolto.Logic.Efj
{
    [XmlRoot("nemzetkozi_csomag")]
    public class NemzetkoziCsomag
    {
        /// <summary>
        /// Fills every serialized property in one pass; only properties assigned on the path taken
        /// get a value, the rest stay null and are left out of the XML.
        /// </summary>
        public NemzetkoziCsomag(NemzetkoziKuldemeny kuld, NemzetkoziFeladojegyzek jegyzek, ISorszamProvider sorszamProvider, bool atfordit)
        {
            // Both sender numbers are formatted up front because either branch uses them: as
            // sender contact when not swapped, and as recipient contact when swapped.
            PartnerEllenorzes.FormazottTelefonszam feladoTelefonFormazott = PartnerEllenorzes.TelefonszamFormazas(jegyzek.FeladoTelefonszam);
            PartnerEllenorzes.FormazottTelefonszam feladoFaxFormazott = PartnerEllenorzes.TelefonszamFormazas(jegyzek.FeladoFax);

            // Without a provider the sequence number is always 1; otherwise the provider supplies
            // it.
            Sorszam = sorszamProvider == null ? 1 : sorszamProvider.GetSorszam();
            Azonosito = kuld.Azonosito;
            FeladoEmail = atfordit ? kuld.CimzettEmail : jegyzek.FeladoEmail;

            if (atfordit)
            {
                // Shipment numbers get a "+" prepended, so "361234" becomes "+361234"; a null or
                // empty number gives "" rather than a lone "+".
                FeladoTelefon = string.IsNullOrEmpty(kuld.CimzettTelefon) ? "" : "+" + kuld.CimzettTelefon;
                FeladoFax = string.IsNullOrEmpty(kuld.CimzettFax) ? "" : "+" + kuld.CimzettFax;
            }
            else
            {
                // The formatted value is used as it is, with no "+" added; a null result becomes
                // "".
                FeladoTelefon = string.IsNullOrEmpty(feladoTelefonFormazott.BRITEVIAFormatumErtek) ? "" : feladoTelefonFormazott.BRITEVIAFormatumErtek;
                FeladoFax = string.IsNullOrEmpty(feladoFaxFormazott.BRITEVIAFormatumErtek) ? "" : feladoFaxFormazott.BRITEVIAFormatumErtek;
            }
            // SecId stays empty unless the record is swapped and the shipment has an inverse
            // parent.
            SecId = string.Empty;
            if (atfordit && kuld.InverzApa != null)
            {
                SecId = kuld.InverzApa.Azonosito;
            }

            CimzettNev = atfordit ? jegyzek.FeladoNev : kuld.CimzettNev;
            CimzettSzervezet = atfordit ? jegyzek.FeladoCegMegnevezes : kuld.CimzettSzervezet;
            CimzettOrszagkod = atfordit ? jegyzek.FeladoOrszagKod : kuld.CimzettOrszag;

            CimzettIrsz = atfordit ? jegyzek.FeladoIranyitoszam : kuld.CimzettIranyitoszam;
            CimzettHely = atfordit ? jegyzek.FeladoTelepules : kuld.CimzettTelepules;
            CimzettKozelebbiCim = atfordit ? jegyzek.FeladoTeljeKozelebbiCim : kuld.CimzettCim;
            // Longer addresses are cut to their first 64 characters, so a 70-character address
            // keeps characters 0 to 63.
            if (CimzettKozelebbiCim.Length > 64)
            {
                CimzettKozelebbiCim = CimzettKozelebbiCim.Substring(0, 64);
            }
            CimzettEmail = atfordit ? jegyzek.FeladoEmail : kuld.CimzettEmail;

            // Mirrors the sender telephone block with the sources reversed, so the two numbers
            // move to the recipient side when swapped.
            if (atfordit)
            {
                CimzettTelefon = string.IsNullOrEmpty(feladoTelefonFormazott.BRITEVIAFormatumErtek) ? "" : feladoTelefonFormazott.BRITEVIAFormatumErtek;
                CimzettFax = string.IsNullOrEmpty(feladoFaxFormazott.BRITEVIAFormatumErtek) ? "" : feladoFaxFormazott.BRITEVIAFormatumErtek;
            }
            else
            {
                CimzettTelefon = string.IsNullOrEmpty(kuld.CimzettTelefon) ? "" : "+" + kuld.CimzettTelefon;
                CimzettFax = string.IsNullOrEmpty(kuld.CimzettFax) ? "" : "+" + kuld.CimzettFax;

            }

            // Customer data fields are emptied when swapped.
            Ugyfeladat1 = atfordit ? "" : kuld.UgyfelAdat1;
            Ugyfeladat2 = atfordit ? "" : kuld.UgyfelAdat2;
            // The "2" fields copy the recipient values after truncation, so CimzettKozelebbiCim2
            // is also at most 64 characters.
            CimzettNev2 = CimzettNev;
            CimzettSzervezet2 = CimzettSzervezet;
            CimzettOrszagkod2 = CimzettOrszagkod;
            CimzettIrsz2 = CimzettIrsz;
            CimzettHely2 = CimzettHely;
            CimzettKozelebbiCim2 = CimzettKozelebbiCim;
            Alapszolg = kuld.Alapszolgaltatas;
            // Invariant culture gives a '.' decimal separator, for example 1.5 stays "1.5"
            // whatever the machine's locale.
            Suly = kuld.Tomeg.ToString(CultureInfo.InvariantCulture);
            // Doubled commas are collapsed and commas at both ends are trimmed, so ",K_A,,K_B,"
            // becomes "K_A,K_B".
            Kulonszolgok = kuld.Szolgaltatasok.Replace(",,", ",").Trim(new char[] { ',' });

            // When IsFizDijalNoveltUv is set, the cash-on-delivery amount that includes the fee is
            // used; otherwise the plain amount is used.
            var valodiUtanvetel = kuld.IsFizDijalNoveltUv ? kuld.FizDijjalNoveltUv : kuld.Utanvetel;
            // A zero amount gives an empty string; any other amount gets three decimals and a
            // comma separator with no grouping, so 1234.5 becomes "1234,500", unlike the '.' used
            // by the other amounts.
            UvOsszeg = valodiUtanvetel == 0m ? string.Empty : valodiUtanvetel.ToString("F",
                       new NumberFormatInfo() { NumberDecimalDigits = 3, NumberDecimalSeparator = "," });
            // The currency is written only when there is a nonzero cash-on-delivery amount.
            UvDevizanem = valodiUtanvetel == 0M ? "" : kuld.UtanvetelValutanem;
            // A zero declared value gives an empty string; any other value uses invariant
            // formatting.
            EnyOsszeg = kuld.Ertek == 0m ? string.Empty : kuld.Ertek.ToString(CultureInfo.InvariantCulture);

            // Only A_13_EMS gets a size: EMSPrintPakk equal to 1 gives "PRINT", and any other
            // value gives "PACK".
            if (Alapszolg == "A_13_EMS")
            {
                NemzMeret = kuld.EMSPrintPakk == 1 ? "PRINT" : "PACK";
            }
            else
            {
                NemzMeret = "";
            }

            // Contains is a substring test, so any service list that includes "K_BER" sends "0" as
            // the fee instead of FizDij.
            FeladasiDij = kuld.Szolgaltatasok.Contains("K_BER") ? "0" : kuld.FizDij.ToString(CultureInfo.InvariantCulture);

            Potlapszam = kuld.Potlapszam.ToString();

            // The customs value is blank only when it is zero and the destination is in the
            // Schengen area; a zero value to any other country is sent as "0".
            if (kuld.Vamertek == 0m && kuld.CimzettOrszagShengeni)
                Vamertek = "";
            else
                Vamertek = kuld.Vamertek.ToString(CultureInfo.InvariantCulture);
            
            ExportEngedely = kuld.ExportEngedelyszam;
            EgyebMegjegyzes = kuld.Megjegyzes;
            Valutanem = kuld.Valutanem;
            // Esemeny and NemzKezbHely are always empty; NemzKezbMod takes the shipment's KezbHely
            // value.
            Esemeny = string.Empty;
            NemzKezbHely = "";
            NemzKezbMod = kuld.KezbHely; 

            // Each known category maps to a fixed content code; any other value leaves Arutartalom
            // null, so XmlSerializer writes no aru_tartalom element.
            switch ((Cimiratkitolto.Model.NemzetkoziKuldemenyEntity.KuldemenyKategoriak)kuld.KuldemenyKategoria)
            {
                case Cimiratkitolto.Model.NemzetkoziKuldemenyEntity.KuldemenyKategoriak.Ajandek:
                    Arutartalom = "31";
                    break;
                case Cimiratkitolto.Model.NemzetkoziKuldemenyEntity.KuldemenyKategoriak.Dokumentum:
                    Arutartalom = "91";
                    break;
                case Cimiratkitolto.Model.NemzetkoziKuldemenyEntity.KuldemenyKategoriak.KereskedelmiMinta:
                    Arutartalom = "32";
                    break;
                case Cimiratkitolto.Model.NemzetkoziKuldemenyEntity.KuldemenyKategoriak.Visszaru:
                    Arutartalom = "21";
                    break;
                case Cimiratkitolto.Model.NemzetkoziKuldemenyEntity.KuldemenyKategoriak.EladottAru:
                    Arutartalom = "11";
                    break;
                case Cimiratkitolto.Model.NemzetkoziKuldemenyEntity.KuldemenyKategoriak.Egyeb:
                    // The "other" category carries the free-text explanation after a space, so an
                    // explanation of "tools" gives "999 tools".
                    Arutartalom = "999 " + kuld.KuldemenyKategoriaMagyarazat;
                    break;
                default:                    
                    break;
            }

            // For A_125_HAR and A_125_HAI this whole block is skipped, so FeladoMegjegyzes,
            // Vamadatok and Dokumentumok stay null and no customs or document elements are
            // written.
            if (kuld.Alapszolgaltatas != "A_125_HAR" && kuld.Alapszolgaltatas != "A_125_HAI")
            {
                // The instruction is encoded only when the shipment marks it as interpreted.
                if (kuld.KezbesithetetlensegRendelkezesErtelmezett)
                {
                    // Codes 0 to 4 set FeladoMegjegyzes; any other value leaves it null.
                    switch (kuld.KezbesithetetlensegRendelkezes)
                    {
                        case 0:
                            FeladoMegjegyzes = "";
                            break;
                        case 1:
                            FeladoMegjegyzes = "R";
                            // The parameter is parsed as an integer and padded to two digits, so
                            // "5" gives "R05"; wider numbers are kept whole ("120" gives "R120"),
                            // and a non-numeric parameter makes int.Parse throw a FormatException.
                            FeladoMegjegyzes += int.Parse(kuld.KezbesithetetlensegRendelkezesParameter).ToString("D2");
                            
                            // The transport suffix is "s" for mode 0 and "a" for mode 1; any other
                            // mode adds nothing, so "5" with mode 1 gives "R05a".
                            switch (kuld.KezbesithetetlensegRendelkezesSzallitasiMod)
                            {
                                case 0:
                                    FeladoMegjegyzes += "s";
                                    break;
                                case 1:
                                    FeladoMegjegyzes += "a";
                                    break;
                            }            
                            break;
                        case 2:
                            // Here the suffix comes first and the raw, unparsed parameter follows
                            // after a space, so mode 0 with parameter "AB1" gives "RABs AB1".
                            FeladoMegjegyzes = "RAB";
                            switch (kuld.KezbesithetetlensegRendelkezesSzallitasiMod)
                            {
                                case 0:
                                    FeladoMegjegyzes += "s";
                                    break;
                                case 1:
                                    FeladoMegjegyzes += "a";
                                    break;
                            }
                            FeladoMegjegyzes += " " + kuld.KezbesithetetlensegRendelkezesParameter;                           
                            break;
                        case 3:
                            // The parameter is not used for this code; only the transport suffix
                            // is appended.
                            FeladoMegjegyzes = "RTS";
                            switch (kuld.KezbesithetetlensegRendelkezesSzallitasiMod)
                            {
                                case 0:
                                    FeladoMegjegyzes += "s";
                                    break;
                                case 1:
                                    FeladoMegjegyzes += "a";
                                    break;
                            }
                            break;
                        case 4:
                            FeladoMegjegyzes = "TAA";
                            break;
                    }
                }

                // Each customs line is converted to strings with invariant formatting; a null
                // collection yields an empty array rather than null.
                var vamadatok = new List<Vamadatok>();

                if (kuld.NemzetkoziKuldemenyVamadatok != null)
                {
                    foreach (NemzetkoziKuldemenyVamadat item in kuld.NemzetkoziKuldemenyVamadatok)
                    {
                        Vamadatok itemToAdd = new Vamadatok()
                        {
                            AruDarab = item.AruMennyiseg.ToString(CultureInfo.InvariantCulture),
                            AruErtek = item.AruErtek.ToString(CultureInfo.InvariantCulture),
                            AruNev = item.AruMegnevezes,
                            AruOrszag = item.SzarmazasiOrszag,
                            AruSuly = item.NettoTomegMennyisegiEgyseg.ToString(CultureInfo.InvariantCulture),
                            VamTarifaKod = item.VamTarifakod
                        };
                        vamadatok.Add(itemToAdd);
                    }
                }

                // With XmlElement on an array, each item is written as its own vam_adatok element
                // with no wrapper, and an empty array writes none.
                this.Vamadatok = vamadatok.ToArray();

                // Documents follow the same pattern, taking the EFJ document type as the name and
                // the document identifier as the permit number.
                var docList = new List<Dokumentumok>();
                if (kuld.NemzetkoziKuldemenyDokumentumok != null)
                {
                    foreach (NemzetkoziKuldemenyDokumentum item in kuld.NemzetkoziKuldemenyDokumentumok)
                    {
                        Dokumentumok itemToAdd = new Dokumentumok()
                        {
                            DokumentumNeve = item.DokumentumTipusEFJ,
                            EngedelySzama = item.DokumentumAzonositoSzam
                        };
                        docList.Add(itemToAdd);
                    }
                }

                this.Dokumentumok = docList.ToArray();


            }

        }

        /// <summary>
        /// XmlSerializer needs a parameterless constructor to create instances when deserializing.
        /// </summary>
        public NemzetkoziCsomag()
        {
        }

        /// <summary>
        /// Once any member sets Order, XmlSerializer requires every serialized member to set it as
        /// well, so a new element must be given the next number.
        /// </summary>
        [XmlElement("sorszam", Order = 1)]
        public int Sorszam { get; set; }

        [XmlElement("azonosito", Order = 2)]
        public string Azonosito { get; set; }

        [XmlElement("felado_email", Order = 3)]
        public string FeladoEmail { get; set; }

        [XmlElement("felado_telefon", Order = 4)]
        public string FeladoTelefon { get; set; }

        [XmlElement("felado_fax", Order = 5)]
        public string FeladoFax { get; set; }

        [XmlElement("cimzett_nev", Order = 6)]
        public string CimzettNev { get; set; }

        [XmlElement("cimzett_szervezet", Order = 7)]
        public string CimzettSzervezet { get; set; }

        [XmlElement("cimzett_orszagkod", Order = 8)]
        public string CimzettOrszagkod { get; set; }

        [XmlElement("cimzett_nemz_irsz", Order = 9)]
        public string CimzettIrsz { get; set; }

        [XmlElement("cimzett_hely", Order = 10)]
        public string CimzettHely { get; set; }

        [XmlElement("cimzett_kozelebbi_cim", Order = 11)]
        public string CimzettKozelebbiCim { get; set; }

        [XmlElement("cimzett_email", Order = 12)]
        public string CimzettEmail { get; set; }

        [XmlElement("cimzett_telefon", Order = 13)]
        public string CimzettTelefon { get; set; }

        [XmlElement("cimzett_fax", Order = 14)]
        public string CimzettFax { get; set; }

        [XmlElement("ugyfeladat1", Order = 15)]
        public string Ugyfeladat1 { get; set; }

        [XmlElement("ugyfeladat2", Order = 16)]
        public string Ugyfeladat2 { get; set; }

        [XmlElement("cimzett_nev2", Order = 17)]
        public string CimzettNev2 { get; set; }

        [XmlElement("cimzett_szervezet2", Order = 18)]
        public string CimzettSzervezet2 { get; set; }

        [XmlElement("cimzett_orszagkod2", Order = 19)]
        public string CimzettOrszagkod2 { get; set; }

        [XmlElement("cimzett_irsz2", Order = 20)]
        public string CimzettIrsz2 { get; set; }

        [XmlElement("cimzett_hely2", Order = 21)]
        public string CimzettHely2 { get; set; }

        [XmlElement("cimzett_kozelebbi_cim2", Order = 22)]
        public string CimzettKozelebbiCim2 { get; set; }

        [XmlElement("alapszolg", Order = 23)]
        public string Alapszolg { get; set; }

        [XmlElement("suly", Order = 24)]
        public string Suly { get; set; }

        [XmlElement("kulonszolgok", Order = 25)]
        public string Kulonszolgok { get; set; }

        /// <summary>
        /// Holds the comma-separated, three-decimal text built in the constructor, not an invariant
        /// number.
        /// </summary>
        [XmlElement("uv_osszeg", Order = 26)]
        public string UvOsszeg { get; set; }

        [XmlElement("uv_devizanem", Order = 27)]
        public string UvDevizanem { get; set; }

        [XmlElement("eny_osszeg", Order = 28)]
        public string EnyOsszeg { get; set; }

        [XmlElement("nemz_meret", Order = 29)]
        public string NemzMeret { get; set; }

        [XmlElement("feladasi_dij", Order = 30)]
        public string FeladasiDij { get; set; }

        [XmlElement("potlapszam", Order = 31)]
        public string Potlapszam { get; set; }

        [XmlElement("vam_ertek", Order = 32)]
        public string Vamertek { get; set; }

        [XmlElement("export_eng", Order = 33)]
        public string ExportEngedely { get; set; }

        [XmlElement("egyeb_megj", Order = 34)]
        public string EgyebMegjegyzes { get; set; }

        [XmlElement("sec_id", Order = 35)]
        public string SecId { get; set; }

        [XmlElement("valutanem", Order = 36)]
        public string Valutanem { get; set; }

        [XmlElement("esemeny", Order = 37)]
        public string Esemeny { get; set; }

        [XmlElement("nemz_kezb_hely", Order = 38)]
        public string NemzKezbHely { get; set; }

        [XmlElement("nemz_kezb_mod", Order = 39)]
        public string NemzKezbMod { get; set; }

        [XmlElement("aru_tartalom", Order = 40)]
        public string Arutartalom { get; set; }

        /// <summary>
        /// Null when the service is A_125_HAR or A_125_HAI, in which case no customs elements
        /// appear.
        /// </summary>
        [XmlElement("vam_adatok", Order = 41)]
        public Vamadatok[] Vamadatok { get; set; }

        [XmlElement("documents", Order = 42)]
        public Dokumentumok[] Dokumentumok { get; set; }

        /// <summary>
        /// Computed in the constructor but excluded from the XML output.
        /// </summary>
        [XmlIgnore]
        public string FeladoMegjegyzes { get; set; }

    }
}
