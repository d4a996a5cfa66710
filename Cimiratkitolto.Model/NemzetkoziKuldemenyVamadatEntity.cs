/*
 * One NemzetkoziKuldemenyVamadatEntity row: AruMennyiseg and its unit, AruMegnevezes, AruErtek,
 * VamTarifakod, SzarmazasiOrszag and NettoTomegMennyisegiEgyseg, tied to its owner by KuldemenyId
 * and the Kuldemeny navigation property. Clone copies every scalar including Id and leaves
 * Kuldemeny for the owner's Clone to set. A shared comparer treats two rows as equal when
 * KuldemenyId and all eight data fields match, ignoring Id and Kuldemeny, and hashes the same
 * fields.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    public class NemzetkoziKuldemenyVamadatEntity : ICloneable
    {
        #region Fields

        /// <summary>
        /// Backing field of Id. The constructor sets it to 0, which is also its default.
        /// </summary>
        private long _id;

        #endregion

        #region Constructors
        
        public NemzetkoziKuldemenyVamadatEntity()
        {
            _id = 0;            
        }

        #endregion

        #region Properties

        /// <summary>
        /// The Key attribute marks Id as the primary key. The comparer ignores it.
        /// </summary>
        [System.ComponentModel.DataAnnotations.Key]
        public long Id 
        {
            get { return _id; }
            set { _id = value; }
        }

        public long KuldemenyId
        {
            get;
            set;
        }

        public decimal AruMennyiseg
        {
            get;
            set;
        }

        public string AruMennyisegEgysege
        {
            get;
            set;
        }

        public string AruMegnevezes
        {
            get;
            set;
        }

        public decimal AruErtek
        {
            get;
            set;
        }

        public string VamTarifakod
        {
            get;
            set;
        }

        public string SzarmazasiOrszag
        {
            get;
            set;
        }

        public decimal NettoTomegMennyisegiEgyseg 
        {
            get;
            set;
        }

        /// <summary>
        /// Clone leaves this null. NemzetkoziKuldemenyEntity.Clone assigns the new parent
        /// afterwards.
        /// </summary>
        public virtual NemzetkoziKuldemenyEntity Kuldemeny
        {
            get;
            set;
        }

        #endregion

        #region ICloneable Members

        /// <summary>
        /// Id is copied too, so the clone keeps the source's key unless the caller resets it.
        /// </summary>
        public object Clone()
        {
            var marsVamadat = new NemzetkoziKuldemenyVamadatEntity
                                  {                                                  
                                      Id = Id,
                                      KuldemenyId = KuldemenyId,
                                      AruMennyiseg = AruMennyiseg,
                                      AruMennyisegEgysege = AruMennyisegEgysege,
                                      AruMegnevezes = AruMegnevezes,
                                      AruErtek = AruErtek,
                                      VamTarifakod = VamTarifakod,
                                      SzarmazasiOrszag = SzarmazasiOrszag,
                                      NettoTomegMennyisegiEgyseg = NettoTomegMennyisegiEgyseg
                                  };

            return marsVamadat;
        }

        #endregion

        #region EqualityComparer

        /// <summary>
        /// One comparer instance is created once and shared through the static property. It holds
        /// no state.
        /// </summary>
        private static readonly IEqualityComparer<NemzetkoziKuldemenyVamadatEntity>
        NemzetkoziKuldemenyVamadatEntityComparerInstance = new NemzetkoziKuldemenyVamadatEntityEqualityComparer();

        public static IEqualityComparer<NemzetkoziKuldemenyVamadatEntity>NemzetkoziKuldemenyVamadatEntityComparer
        {
            get { return NemzetkoziKuldemenyVamadatEntityComparerInstance; }
        }  
      
        private sealed class NemzetkoziKuldemenyVamadatEntityEqualityComparer : IEqualityComparer<NemzetkoziKuldemenyVamadatEntity>
        {
            #region IEqualityComparer<NemzetkoziKuldemenyVamadatEntity> Members

            /// <summary>
            /// Two nulls or the same reference are equal, and a single null is unequal. Different
            /// runtime types are unequal even with matching fields. Decimal fields compare by
            /// numeric value, so 1.0m equals 1.00m, and strings compare ordinally with two nulls
            /// equal.
            /// </summary>
            public bool Equals(NemzetkoziKuldemenyVamadatEntity x, NemzetkoziKuldemenyVamadatEntity y)
            {
                if (ReferenceEquals(x, y)) return true;
                if (ReferenceEquals(x, null)) return false;
                if (ReferenceEquals(y, null)) return false;
                if (x.GetType() != y.GetType()) return false;

                return x.KuldemenyId == y.KuldemenyId
                       && x.AruMennyiseg == y.AruMennyiseg
                       && String.Equals(x.AruMennyisegEgysege, y.AruMennyisegEgysege)
                       && String.Equals(x.AruMegnevezes, y.AruMegnevezes)
                       && x.AruErtek == y.AruErtek
                       && String.Equals(x.VamTarifakod, y.VamTarifakod)
                       && String.Equals(x.SzarmazasiOrszag, y.SzarmazasiOrszag)
                       && x.NettoTomegMennyisegiEgyseg == y.NettoTomegMennyisegiEgyseg;
            }

            /// <summary>
            /// Every field that Equals compares also feeds the hash, so rows that are equal hash
            /// alike. Unchecked lets the repeated multiplication by 397 wrap on overflow, and a
            /// null string contributes 0. A null obj throws NullReferenceException.
            /// </summary>
            public int GetHashCode(NemzetkoziKuldemenyVamadatEntity obj)
            {
                unchecked
                {
                    // The hash starts from KuldemenyId's hash. Each later line multiplies the
                    // running value by 397 and XORs in the next field's hash.
                    int result = obj.KuldemenyId.GetHashCode();
                    result = (result * 397) ^ obj.AruMennyiseg.GetHashCode();
                    result = (result*397) ^ (obj.AruMennyisegEgysege != null ? obj.AruMennyisegEgysege.GetHashCode() : 0);
                    result = (result*397) ^ (obj.AruMegnevezes != null ? obj.AruMegnevezes.GetHashCode() : 0);
                    result = (result*397) ^ obj.AruErtek.GetHashCode();
                    result = (result*397) ^ (obj.VamTarifakod != null ? obj.VamTarifakod.GetHashCode() : 0);
                    result = (result*397) ^ (obj.SzarmazasiOrszag != null ? obj.SzarmazasiOrszag.GetHashCode() : 0);
                    result = (result*397) ^ obj.NettoTomegMennyisegiEgyseg.GetHashCode();

                    return result;
                }
            }

            #endregion
        }

        #endregion
    }
}
