/*
 * Record with a Torzs string, a validity window from ErvTol to ErvIg, a Tipus code and related
 * identifiers. It owns navigation collections to several ClsStr1 types, to MegallapodasEntity and
 * NemzetkoziMegallapodasEntity rows, and to RagszamEntity rows.
 */
using System;
using System.Collections.Generic;
using ClsStr1;
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    public class TorzsadatVerziokEntity
    {
        /// <summary>
        /// No Key attribute is used here; Entity Framework's naming convention treats a property
        /// named Id as the primary key.
        /// </summary>
        public Int64 Id
        {
            get;
            set;
        }
        public String Torzs
        {
            get;
            set;
        }
        public DateTime ErvTol
        {
            get;
            set;
        }
        public DateTime ErvIg
        {
            get;
            set;
        }
        public String MegallAzon
        {
            get;
            set;
        }
        public String ModositoIrasvedettAdatId
        {
            get;
            set;
        }
        public int Tipus
        {
            get;
            set;
        }
        public Int64 IrasvedettAdatId
        {
            get;
            set;
        }
       
        /// <summary>
        /// These collections are virtual so Entity Framework can load related rows lazily. None is
        /// created here, so each is null on a new instance.
        /// </summary>
        public virtual ICollection<sclsKulonszolgDij> KulonszolgDijak { get; set; }
        public virtual ICollection<sclsAlapszolgDij> AlapszolgDijak { get; set; }
        public virtual ICollection<sclsLepcsosDij> LepcsosDijak { get; set; }
        public virtual ICollection<sclsSzorzosDij> SzorzosDijak { get; set; }
        public virtual ICollection<sclsSzolgFelt> SzolgFelt { get; set; }
        public virtual ICollection<sclsSzolgParam> SzolgParams { get; set; }
        public virtual ICollection<sclsAFAKulcs> AfaKulcsok { get; set; }
        public virtual ICollection<MegallapodasEntity> Megallapodasok { get; set; }
        public virtual ICollection<NemzetkoziMegallapodasEntity> NemzetkoziMegallapodasok { get; set; }
        public virtual ICollection<RagszamEntity> Ragszamok { get; set; }
    }
}
