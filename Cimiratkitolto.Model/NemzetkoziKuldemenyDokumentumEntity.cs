/*
 * One document row belonging to a NemzetkoziKuldemenyEntity, keyed by Id and linked to its owner
 * through KuldemenyId and the Kuldemeny navigation property. Clone copies the scalar fields only,
 * and the owner's Clone then sets the back reference on each copied document. A shared comparer
 * defines value equality over KuldemenyId and three document fields and ignores Id, so a stored
 * row and an unsaved row with the same data compare equal. The nested DokumentumTipusok enum gives
 * names to a set of integer codes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel;

namespace Cimiratkitolto.Model
{
    public class NemzetkoziKuldemenyDokumentumEntity : ICloneable
    {
        #region Fields

        /// <summary>
        /// Backing field of Id. The constructor sets it to 0, which is also its default.
        /// </summary>
        private long _id;

        #endregion

        #region Constructors

        public NemzetkoziKuldemenyDokumentumEntity()
        {
            _id = 0;
        }

        #endregion

        #region Properties

        /// <summary>
        /// The Key attribute marks Id as the primary key of the row.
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

        public string DokumentumAzonositoSzam
        {
            get;
            set;
        }

        public Int32 DokumentumTipus
        {
            get;
            set;
        }

        public String NyomtatvanySzam
        {
            get;
            set;
        }

        /// <summary>
        /// Clone does not copy this reference. NemzetkoziKuldemenyEntity.Clone assigns it after
        /// cloning each document.
        /// </summary>
        public virtual NemzetkoziKuldemenyEntity Kuldemeny
        {
            get;
            set;
        }

        #endregion

        #region ICloneable Members

        /// <summary>
        /// Id is copied along with the data fields, so the clone has the same key as its source
        /// unless the caller changes it. Kuldemeny stays null.
        /// </summary>
        public object Clone()
        {
            var marsDokumentum = new NemzetkoziKuldemenyDokumentumEntity
                                     {
                                         Id = Id,
                                         KuldemenyId = KuldemenyId,
                                         DokumentumAzonositoSzam = DokumentumAzonositoSzam,
                                         DokumentumTipus = DokumentumTipus,
                                         NyomtatvanySzam = NyomtatvanySzam
                                     };

            return marsDokumentum;
        }

        #endregion

        #region Events

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion

        #region Methods

        /// <summary>
        /// The null check skips the call when no handler is subscribed, because invoking a null
        /// delegate would throw.
        /// </summary>
        protected void OnPropertyChanged(String propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        #endregion

        #region EqualityComparer

        /// <summary>
        /// One comparer instance is created once and shared through the static property. It holds
        /// no state, so sharing it is harmless.
        /// </summary>
        private static readonly IEqualityComparer<NemzetkoziKuldemenyDokumentumEntity>
            NemzetkoziKuldemenyDokumentumEntityComparerInstance = new NemzetkoziKuldemenyDokumentumEntityEqualityComparer();

        public static IEqualityComparer<NemzetkoziKuldemenyDokumentumEntity> NemzetkoziKuldemenyDokumentumEntityComparer
        {
            get { return NemzetkoziKuldemenyDokumentumEntityComparerInstance; }
        }

        private sealed class NemzetkoziKuldemenyDokumentumEntityEqualityComparer :
            IEqualityComparer<NemzetkoziKuldemenyDokumentumEntity>
        {
            #region IEqualityComparer<NemzetkoziKuldemenyDokumentumEntity> Members

            /// <summary>
            /// Two nulls or the same reference are equal, and a single null is unequal. Objects of
            /// different runtime types are unequal even when their fields match, because of the
            /// GetType check. Id and Kuldemeny are not compared, and the static String.Equals
            /// treats two null strings as equal.
            /// </summary>
            public bool Equals(NemzetkoziKuldemenyDokumentumEntity x, NemzetkoziKuldemenyDokumentumEntity y)
            {
                if (ReferenceEquals(x, y)) return true;
                if (ReferenceEquals(x, null)) return false;
                if (ReferenceEquals(y, null)) return false;
                if (x.GetType() != y.GetType()) return false;

                // Equals with two int arguments cannot bind to this class's entity overload, so it
                // resolves to the static object.Equals and compares the two int values.
                return x.KuldemenyId == y.KuldemenyId && String.Equals(x.DokumentumAzonositoSzam, y.DokumentumAzonositoSzam) &&
                       Equals(x.DokumentumTipus, y.DokumentumTipus) && String.Equals(x.NyomtatvanySzam, y.NyomtatvanySzam);
            }

            /// <summary>
            /// Hashes exactly the fields that Equals compares, so equal rows get equal hashes. Each
            /// step multiplies the running value by 397 and XORs in the next field's hash, and a
            /// null string contributes 0. Unchecked lets the multiplication wrap on overflow
            /// instead of throwing in a checked build.
            /// </summary>
            public int GetHashCode(NemzetkoziKuldemenyDokumentumEntity obj)
            {
                unchecked
                {
                    int result = obj.KuldemenyId.GetHashCode();
                    result = (result*397) ^ (obj.DokumentumAzonositoSzam != null ? obj.DokumentumAzonositoSzam.GetHashCode() : 0);
                    result = (result*397) ^ obj.DokumentumTipus.GetHashCode();
                    result = (result*397) ^ (obj.NyomtatvanySzam != null ? obj.NyomtatvanySzam.GetHashCode() : 0);

                    return result;
                }
            }

            #endregion
        }

        #endregion

        //nemzetkozi egyszerűsített vámeljárás dokumentum összes típusa
        public enum DokumentumTipusok
        {
            /// <summary>
            /// The explicit values fix the integer behind each name, so casting 380 to this enum
            /// gives KereskedelmiSzamla, while an integer not listed gives an unnamed value.
            /// </summary>
            ProformaSzamla = 325,
            KereskedelmiSzamla = 380,
            KiviteliEngedely = 811,
            SzarmazasiTanusitvany = 861,
            BehozataliEngedely = 911
        }
    }
}
