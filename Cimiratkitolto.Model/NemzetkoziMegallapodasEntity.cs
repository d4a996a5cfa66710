/*
 * Two linked records: NemzetkoziFelvevohelyEntity and NemzetkoziMegallapodasEntity each hold a
 * collection of the other. The agreement also links to a TorzsadatVerziokEntity through TorzsId.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Cimiratkitolto.Model
{
    public class NemzetkoziFelvevohelyEntity
    {
        [Key]
        public long id
        {
            get;
            set;
        }
        public string Nev
        {
            get;
            set;
        }
        public string Irsz
        {
            get;
            set;
        }
        public virtual ICollection<NemzetkoziMegallapodasEntity> Megallapodasok
        {
            get;
            set;
        }

    }

    public class NemzetkoziMegallapodasEntity
    {
        [Key]
        public long Id
        {
            get;
            set;
        }
        public string Azonosito
        {
            get;
            set;
        }
        public bool IsExtra
        {
            get;
            set;
        }

        /// <summary>
        /// Computed on every read and never stored. It is true only when the current user's
        /// Azonosito starts with "99999" and this record's Azonosito starts with "9999", so the
        /// same record can give different results for different users.
        /// </summary>
        public bool IsPostaszolgalati
        {
            get { return FelhasznaloEntity.AktualisFelhasznalo.Azonosito.StartsWith("99999") && Azonosito.StartsWith("9999"); }            
        }
       
        public bool IsBarholFelveheto
        {
            get;
            set;
        }
        public virtual ICollection<NemzetkoziFelvevohelyEntity> Felvevohelyek
        {
            get;
            set;
        }
        public long TorzsId
        {
            get;
            set;
        }
        /// <summary>
        /// ForeignKey ties this navigation property to the TorzsId value, so both describe the same
        /// link.
        /// </summary>
        [ForeignKey("TorzsId")]
        public virtual TorzsadatVerziokEntity TorzsadatVerzio
        {
            get;
            set;
        }
    }
}
