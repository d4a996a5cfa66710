using System.ComponentModel.DataAnnotations.Schema;
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    //nemzetkozi küldemény összes importált mező
    public class NemzetkoziKuldemenyImportSzerkezet
    {
        /// <summary>
        /// Raw spreadsheet row: every field is kept as text, and parsing or validation happens only
        /// when it is mapped onto the entities.
        /// </summary>
        public string Sorszam { get; set; }
        public string CimzettPartnerkod { get; set; }
        public string CimzettNev { get; set; }
        public string CimzettSzervezet { get; set; }
        public string CimzettOrszag { get; set; }
        public string CimzettCim { get; set; }
        public string CimzettIrszam { get; set; }
        public string CimzettTelepules { get; set; }
        public string CimzettEMail { get; set; }
        public string CimzettTelefonszam { get; set; }
        public string CimzettFax { get; set; }
        public string CimzettUgyfeladat1 { get; set; }
        public string CimzettUgyfeladat2 { get; set; }

        /// <summary>
        /// 11-11 eseten a KuldemenyKategoria, tehat 1-es.
        /// 11-21 eseten a KuldemenyKategoria tehat 2-es.
        /// tehat az elso szam mindig a derivalt tipus, a masidik szam a KuldemenyKategoria 
        /// </summary>
        public string KuldemenyTipus { get; set; }
        /// <summary>
        /// Text here; NemzetkoziKuldemenyEntity.Suly is a decimal, so the value has to be parsed
        /// when it is mapped.
        /// </summary>
        public string Tomeg { get; set; }
        public string KezbesithetetlensegRendelkezes { get; set; }
        public string KezbesithetetlensegRendelkezesParameter { get; set; }
        public string KezbesithetetlensegRendelkezesSzallitasiMod { get; set; }
        public string Erteknyilvanitas { get; set; }
        public string UVOsszeg { get; set; }
        public string Kulonszolgaltatasok { get; set; }       
        public string Megjegyzes { get; set; }
        public string MasolatokSzama { get; set; }

        /*
         * variális vonalkód
         * aktuálisan nem használjuk
         */
        public string ValutaErtek { get; set;} 
        public string Valutanem { get; set; }

        /*
         * vámeljárás mezők
         */
        public string ExportEngedelySzam { get; set; }

        /*
         * OBLIGAT, OPCIONALIS, betuerheto csak
         */
        public string AruTartalom { get; set; }

        /*
         * OBLIGAT, már bemskatolás közben
         * Y, N, karakterek vehetőek csak fel
         */
        public string EMSPrintPack { get; set; }

        /**
         * VÁMTÉTEL ADATAI
         */

        /*
         * OBLIGAT
         */
        public string VamTetelAruNev { get; set; }

        /*
         * OBLIGAT, sztring
         */
        public string VamTetelAruDarab { get; set; }

        /*
         * OBLIGAT, double
         */
        public string VamTetelAruErtek { get; set; }

        /*
         * OBLIGAT, tarifa kó
         * Kisbetús
         */
        public string VamTetelAruVamTarifaKod { get; set; }

        /*
         * OBLIGAT, ISO 3166-1-alpha2 kód
         * Kisbetús
         */
        public string VamTetelAruOrszag { get; set; }

        /*
         * OBLIGAT, EMS MENNYISEGI EGYSEG - VAM KODJA (VÁM STATISZTIKAI EGYSÉG, lásd később)
         */
        public string VamTetelAruMennyisegiEgyseg { get; set; }

        /*
         * Eltérő tömeg vámnyomtatványon feltüntetve - VÁM - if Vam_AruSuly = <blank> then send
         * Nettó tömeg
         */
        public string VamTetelAruSuly { get; set; }

        /**
         * VÁM DOKUMENTUM ADATAI
         */
        public string DokumentumEngedelySzam { get; set; }
        /// <summary>
        /// Text here; NemzetkoziKuldemenyDokumentumEntity.DokumentumTipus is an Int32, so the value
        /// must parse to a number such as a DokumentumTipusok value.
        /// </summary>
        public string DokumentumNev { get; set; }
        public string DokumentumTipus { get; set; }
    }
}
