/*
 * Wraps a PartnerEntity so its fields can be read and written through plain properties. Every
 * property except KivalasztottCim forwards straight to the wrapped entity. The constructor either
 * adopts the given entity or creates an empty one, and GetPartnerEntity produces a separate entity
 * carrying the scalar fields. The selected address is held only on the wrapper.
 */
using Cimiratkitolto.Model;
using System.Collections.Generic;

namespace Cimiratkitolto.Logic
{
    public class Partner
    {
        private PartnerEntity _entity;

        /// <summary>
        /// Passing an entity shares it, so later property sets change the same object the caller
        /// holds.
        /// </summary>
        public Partner(PartnerEntity pEntity = null)
        {
            LoadEntity(pEntity);
        }

        public long Id {
            get { return _entity.Id; }
            set { _entity.Id = value; }
        }

        public string Nev {
            get { return _entity.Nev; }
            set { _entity.Nev = value; }
        }

        public string Email
        {
            get { return _entity.Email; }
            set { _entity.Email = value; }
        }

        public string Telefonszam
        {
            get { return _entity.Telefonszam; }
            set { _entity.Telefonszam = value; }
        }

        public string Fax
        {
            get { return _entity.Fax; }
            set { _entity.Fax = value; }
        }

        public string SzervezetNev
        {
            get { return _entity.SzervezetNev; }
            set { _entity.SzervezetNev = value; }
        }

        public string Ugyfeladat1
        {
            get { return _entity.Ugyfeladat1; }
            set { _entity.Ugyfeladat1 = value; }
        }

        public string Ugyfeladat2
        {
            get { return _entity.Ugyfeladat2; }
            set { _entity.Ugyfeladat2 = value; }
        }

        public string PartnerKod
        {
            get { return _entity.PartnerKod; }
            set { _entity.PartnerKod = value; }
        }

        public ICollection<CimekEntity> Cimek
        {
            get { return _entity.Cimek; }
            set { _entity.Cimek = value; }
        }

        public CimekEntity KivalasztottCim { get; set; }

        /// <summary>
        /// The returned entity is a new object with the scalar fields copied. Cimek is left out, so
        /// neither the addresses nor the selected address are carried over.
        /// </summary>
        public PartnerEntity GetPartnerEntity()
        {
            return new PartnerEntity
            {
                Id = Id,
                PartnerKod = PartnerKod,
                Nev = Nev,
                Email = Email,
                Telefonszam = Telefonszam,
                Fax = Fax,
                SzervezetNev = SzervezetNev,
                Ugyfeladat1 = Ugyfeladat1,
                Ugyfeladat2 = Ugyfeladat2
            };
        }

        private void LoadEntity(PartnerEntity pEntity = null)
        {
            // A null argument gives a fresh empty entity, so the properties never dereference
            // null.
            if (pEntity != null)
            {
                _entity = pEntity;
                return;
            }

            _entity = new PartnerEntity();
        }
    }
}
