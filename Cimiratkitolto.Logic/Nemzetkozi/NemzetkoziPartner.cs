/*
 * Wraps a NemzetkoziPartnerEntity so that callers read and write partner fields through properties
 * that go straight to the wrapped entity. It also holds a selected-address slot that lives only on
 * the wrapper, and it can produce a detached entity with just the scalar fields.
 */
using Cimiratkitolto.Model.Nemzetkozi;
using System.Collections.Generic;

namespace Cimiratkitolto.Logic.Nemzetkozi
{
    public class NemzetkoziPartner
	{
		#region fields
		/// <summary>
		/// Never null after construction, because LoadEntity either keeps the caller's entity or
		/// creates an empty one, so the properties need no null checks.
		/// </summary>
		private NemzetkoziPartnerEntity _entity;

        #endregion
        #region public interface

        /// <summary>
        /// A passed entity is kept by reference, not copied, so the setters here also change the
        /// caller's object; null gives a fresh empty entity.
        /// </summary>
        public NemzetkoziPartner(NemzetkoziPartnerEntity pEntity = null)
		{			
			this.LoadEntity(pEntity);
		}		

		public long Id
		{
			get => this._entity.Id;
			set => this._entity.Id = value;
		}

		public string Nev
		{
			get => this._entity.Nev;
			set => this._entity.Nev = value;
		}

		public string SzervezetNev
		{
			get => this._entity.SzervezetNev;
			set => this._entity.SzervezetNev = value;
		}

		public string Email
		{
			get => this._entity.Email;
			set => this._entity.Email = value;
		}

		public string Telefonszam
		{
			get => this._entity.Telefonszam;
			set => this._entity.Telefonszam = value;
		}

		public string Fax
		{
			get => this._entity.Fax;
			set => this._entity.Fax = value;
		}

		public string Ugyfeladat1
		{
			get => this._entity.Ugyfeladat1;
			set => this._entity.Ugyfeladat1 = value;
		}

		public string Ugyfeladat2
		{
			get => this._entity.Ugyfeladat2;
			set => this._entity.Ugyfeladat2 = value;
		}

		public string PartnerKod
		{
			get => this._entity.PartnerKod;
			set => this._entity.PartnerKod = value;
		}

		public ICollection<NemzetkoziCimekEntity> Cimek
		{
			get => this._entity.Cimek;
			set => this._entity.Cimek = value;
		}

        /// <summary>
        /// Not stored in the entity, so GetPartnerEntity and anything that saves the entity ignore
        /// it.
        /// </summary>
        public NemzetkoziCimekEntity KivalasztottCim { get; set; }

        public NemzetkoziPartnerEntity GetPartnerEntity()
		{			
			// Builds a new entity from the scalar properties only. Cimek is left out, so the
			// result carries no addresses, and later edits to the result do not reach the wrapped
			// entity.
			return new NemzetkoziPartnerEntity() { Id = this.Id, PartnerKod = this.PartnerKod, Nev = this.Nev, SzervezetNev = this.SzervezetNev, Email = this.Email, Telefonszam = this.Telefonszam, Fax = this.Fax, Ugyfeladat1 = this.Ugyfeladat1, Ugyfeladat2 = this.Ugyfeladat2 };
		}

        

        #endregion
        #region private implementation
        private void LoadEntity(NemzetkoziPartnerEntity pEntity = null)
		{
			if (pEntity != null)
			{
				this._entity = pEntity;
				return;
			}

			this._entity = new NemzetkoziPartnerEntity();
		}
		#endregion
	}
}
