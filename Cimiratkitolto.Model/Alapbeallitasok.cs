using System;
using System.Collections.Generic;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// General settings as a single object; it holds no defaults, so a fresh instance has null
    /// strings and zero counts until it is loaded.
    /// </summary>
    public class Alapbeallitasok
    {
        public Boolean SzallitasiDij { get; set; }
        public string UtanvetelKezelese { get; set; }
        public Boolean SzallitmanyEgyuttesKezbesitese { get; set; }

        public int UtolsoTomeg { get; set; }
        public string OrzesiIdo { get; set; }

        /// <summary>
        /// Külön szolgáltatások listája.
        /// </summary>
        public List<string> Kulonszolgaltatasok { get; set; }

        public Boolean Ugyfeladat1 { get; set; }
        public Boolean Ugyfeladat2 { get; set; }
        public bool AutomatikusTomeg { get; set; }
        public bool TertivevenyNyomtatasa { get; set; }

        public bool CsokkentettCimEllenorzes { get; set; }
        /// <summary>
        /// Ha a beallitás true, akkor a új címek felvitelekor a partnertörzsben is létrejön a partner.
        /// </summary>
        public bool PartnertorzsEpites { get; set; }

        /// <summary>
        /// Zero is the default, so a run interval of zero must be handled by whoever schedules
        /// archiving.
        /// </summary>
        public int ArchivalasXNaponta { get; set; }
        /// <summary>
        /// Mentési útvonal.
        /// </summary>
        public string ArchivMappa { get; set; }
        /// <summary>
        /// Archiválás X nappal ezelöttiekre.
        /// </summary>
        public int ArchivalasXNapnalRegebbiekre { get; set; }

        /// <summary>
        /// X naponként futtatjuk.
        /// </summary>
        public int BiztonsagiMentesXNaponta { get; set; }

        /// <summary>
        /// Biztonsági mentés mappa.
        /// </summary>
        public string BiztonsagiMentesMappa { get; set; }

        /// <summary>
        /// Utolsó automatikus mentési időpontja.
        /// </summary>
        public DateTime UtolsoAutomatikusBiztonsagimentesIdopontja { get; set; }

        /// <summary>
        /// Ügyfélfájlok mappája. 
        /// </summary>
        public string UgyfelfileokMappa { get; set; }
        /// <summary>
        /// Like the backup timestamp, this is DateTime.MinValue until first set.
        /// </summary>
        public DateTime UtolsoArchivalasIdopontja { get; set; }
        public double EUtDijFelar { get; set; }
        /// <summary>
        /// Külön szolgáltatások beimportálás alapból legyek e beimportálva vagy sem
        /// </summary>
        public bool AlapertelmezettKulonszolgaltatasokImport { get; set; }

        /// <summary>
        /// Auto-import reads from this folder, writes results to the output folder and routes
        /// failures to the error folder; all three are plain paths with no checks here.
        /// </summary>
        public string AutoImportBemMappa { get; set; }
        /// <summary>
        /// A kimenetek erre a mappába kerülnek
        /// </summary>
        public string AutoImportKimMappa { get; set; }
        public string AutoImportHibaMappa { get; set; }

        public bool TobbFelhasznalosUzemmod { get; set; }

        /// <summary>
        /// Only a stored string here; nothing in this class ties it to multi-user mode.
        /// </summary>
        public string HostMachineName { get; set; }
        public string NetCsomagDijazas { get; set; }

        public bool AutoJegyzekExport { get; set; }

        public string AutoJegyzekExportMappa { get; set; }
    }
}
