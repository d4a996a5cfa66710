/*
 * Builds comparable partner-and-address pairs from shipments and reads shipments for a date range
 * from the local database and, if it exists, the user's archive database.
 * NemzetkoziPartnerEsCimadat copies a shipment's recipient fields into a partner entity and an
 * address entity and compares pairs by an upper-cased joined string. NemzetkoziKuldemenyManager
 * opens both local units of work in its constructor and merges their results in GetKuldemenyek.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Cimiratkitolto.Logic.Common;
using Cimiratkitolto.Model;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model.Nemzetkozi;

namespace Cimiratkitolto.Logic
{
    public class NemzetkoziPartnerEsCimadat
    {
        /// <summary>
        /// Public fields set by the constructor; ToString, Equals and GetHashCode read them.
        /// </summary>
        public NemzetkoziCimekEntity cim;
        public NemzetkoziPartnerEntity partner;

        public NemzetkoziPartnerEsCimadat(NemzetkoziKuldemeny kuldemeny)
        {
            // Partner

            partner = new NemzetkoziPartnerEntity() { PartnerKod = kuldemeny.Partnerkod, Nev = kuldemeny.CimzettNev, SzervezetNev = kuldemeny.CimzettSzervezet, Email = kuldemeny.CimzettEmail , Telefonszam = kuldemeny.CimzettTelefon , Fax = kuldemeny.CimzettFax , Ugyfeladat1 = kuldemeny.UgyfelAdat1 , Ugyfeladat2 = kuldemeny.UgyfelAdat2 };

            // KezbesitesiMod is copied but is not part of ToString, so pairs that differ only in
            // it compare equal.
            cim = new NemzetkoziCimekEntity() { KezbesitesiMod = kuldemeny.KezbHely , Megnevezes = kuldemeny.CimadatMegnevezes , OrszagKod = kuldemeny.CimzettOrszag , Irsz = kuldemeny.CimzettIranyitoszam , Telepules = kuldemeny.CimzettTelepules , Cim = kuldemeny.CimzettCim };
        }

        /// <summary>
        /// Two pairs are equal when their upper-cased strings match, so differences in letter case
        /// are ignored; null or any other type gives false.
        /// </summary>
        public override bool Equals(object obj)
        {
            bool xbReturn = false;

            if (obj is NemzetkoziPartnerEsCimadat)
            {
                NemzetkoziPartnerEsCimadat xobj = (NemzetkoziPartnerEsCimadat)obj;

                if (this.ToString() == xobj.ToString())
                {
                    xbReturn = true;
                }
                
            }
            return xbReturn;
        }

        /// <summary>
        /// Hashes the same string Equals compares, so equal pairs share a hash code when used as
        /// dictionary or set keys.
        /// </summary>
        public override int GetHashCode()
        {
            return this.ToString().GetHashCode();
        }

        /// <summary>
        /// Joins 13 fields in a fixed order, separated by ';', then upper-cases the result with the
        /// current culture. A null field becomes an empty segment.
        /// </summary>
        public override string ToString()
        {
            return string.Format("{0};{1};{2};{3};{4};{5};{6};{7};{8};{9};{10};{11};{12}", this.partner.PartnerKod, this.partner.Nev, this.partner.SzervezetNev, this.partner.Email, this.partner.Telefonszam, this.partner.Fax, this.partner.Ugyfeladat1, this.partner.Ugyfeladat2, this.cim.Megnevezes, this.cim.OrszagKod , this.cim.Irsz , this.cim.Telepules , this.cim.Cim).ToUpper();

        }
    }
    
    public class NemzetkoziKuldemenyManager {
        private readonly string _archivePath;
        private readonly INemzetkoziKuldemenyRepository _repo;
        private readonly INemzetkoziKuldemenyRepository _repoArch;
        private readonly UnitOfWorkLocalDb _uow;
        private readonly UnitOfWorkLocalDb _uowArch;

        /// <summary>
        /// The archive path is the configured archive folder plus "arch_" and the current user's
        /// identifier plus ".dat", so FelhasznaloEntity.AktualisFelhasznalo must be set before
        /// construction. Both units of work are created here and kept for the manager's lifetime.
        /// </summary>
        public NemzetkoziKuldemenyManager() {
            var manager = new BeallitasokManager();
            var alapbeallitasok = manager.GetAlapbeallitasok();
            this._archivePath = $"{alapbeallitasok.ArchivMappa}\\arch_{FelhasznaloEntity.AktualisFelhasznalo.Azonosito}.dat";
            this._uow = new UnitOfWorkLocalDb();
            this._uowArch = new UnitOfWorkLocalDb(this._archivePath);
            this._repo = this._uow.NemzetkoziKuldemenyRepo;
            this._repoArch = this._uowArch.NemzetkoziKuldemenyRepo;
        }

        
        /// <summary>
        /// Returns the main-database matches first and appends archive matches for the same range
        /// and predicate. Each shipment wraps its manifest with the unit of work it was read from.
        /// A failure in the main query is logged and returns null, so callers must handle null.
        /// </summary>
        public IList<NemzetkoziKuldemeny> GetKuldemenyek(DateTime kezdoDatum, DateTime zaroDatum,
            System.Linq.Expressions.Expression<Func<NemzetkoziKuldemeny, bool>> predicate)
        {
            try
            {
                var result = this._repo.GetKuldemenyekJegyzekekkel(kezdoDatum, zaroDatum)
                 .Select(k => NemzetkoziKuldemeny.GetUjKuldemeny(new NemzetkoziFeladojegyzek(k.Feladojegyzek,_uow), k))
                 .Where(predicate.Compile()).ToList();

                

                // The archive is read only when its file exists; an archive failure is logged and
                // the main results are still returned.
                if (File.Exists(this._archivePath))
                {
                    try
                    {
                        var result2 = this._repoArch.GetKuldemenyekJegyzekekkel(kezdoDatum, zaroDatum)
                            .Select(k => NemzetkoziKuldemeny.GetUjKuldemeny(new NemzetkoziFeladojegyzek(k.Feladojegyzek,_uowArch), k))
                            .Where(predicate.Compile()).ToList();
                        if (result2 != null)
                            result.AddRange(result2);
                    }
                    catch (Exception ex)
                    {
                        Logolas.Instance.Error("Nem sikerült az archív adatbázis elérése!", ex);
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                Logolas.Instance.Error("Nem sikerült az adatbázis elérése!", ex);
                return null;
            }
        }
    }
}
