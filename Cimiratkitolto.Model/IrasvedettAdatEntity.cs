using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// One loaded client or master-data file: its name, its dates and, in Tartalom, the
    /// comma-separated list of the data kinds it brought (e.g. "TA_DIJADATOK,TA_UGYFEL_ADATOK").
    /// </summary>
    public class IrasvedettAdatEntity
    {
        [Key]
        public long Id
        {
            get;
            set;
        }
        public string FajlNev
        {
            get;
            set;
        }
        /// <summary>
        /// When the file was made by its issuer.
        /// </summary>
        public DateTime EloallitasDatuma
        {
            get;
            set;
        }
        /// <summary>
        /// When the file arrived on this machine (the file's creation time).
        /// </summary>
        public DateTime LetoltesDatuma
        {
            get;
            set;
        }
        /// <summary>
        /// When the file was loaded into the database.
        /// </summary>
        public DateTime BetoltesDatuma
        {
            get;
            set;
        }
        public string Tartalom
        {
            get;
            set;
        }
        /// <summary>
        /// Mapped only in the local database; the global context ignores it.
        /// </summary>
        public virtual ICollection<TorzsadatVerziokEntity> TorzsadatVerziok
        {
            get;
            set;
        }
    }
}
