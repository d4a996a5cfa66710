/*
 * Loads shipments for a date range from the local database and, when the current user's archive
 * file exists, from that archive as well. Each record is wrapped together with its registry and
 * then filtered with the caller's predicate. The constructor reads the archive folder from the
 * base settings and opens one local unit of work per database, and each wrapped registry keeps the
 * unit of work it was loaded through. Errors are logged. A failing archive query only leaves out
 * the archive rows, while a failing main query returns null.
 */
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Logic.Common;
using System.Linq.Expressions;

namespace Cimiratkitolto.Logic
{
    public class KuldemenyManager
    {
        private readonly IKuldemenyRepository _repo;
        private readonly IKuldemenyRepository _repoArch;
        private readonly UnitOfWorkLocalDb _uow;
        private readonly UnitOfWorkLocalDb _uowArch;
        private readonly string _archivePath;

        public KuldemenyManager()
        {
            BeallitasokManager beallitasokManager = new BeallitasokManager();
            Alapbeallitasok beallitasok = beallitasokManager.GetAlapbeallitasok();
            // The archive file is named arch_ plus the current user's identifier with a .dat
            // extension, inside the configured archive folder.
            _archivePath = String.Format("{0}\\arch_{1}.dat", beallitasok.ArchivMappa, FelhasznaloEntity.AktualisFelhasznalo.Azonosito);
            _uow = new UnitOfWorkLocalDb((string)null);
            _uowArch = new UnitOfWorkLocalDb(_archivePath);
            _repo = _uow.KuldemenyRepo;
            _repoArch = _uowArch.KuldemenyRepo;
        }

        //fetch data from local database of Kuldemenys
        public System.Collections.Generic.IList<Kuldemeny> GetKuldemenyek(DateTime kezdoDatum, DateTime zaroDatum, Expression<Func<Kuldemeny, bool>> predicate)
        {
            try
            {

                var kuldemenyek = _repo.GetKuldemenyekJegyzekekkel(kezdoDatum,zaroDatum)
                    .Select(k => Kuldemeny.GetUjKuldemeny(new Feladojegyzek(k.Feladojegyzek, _uow), k ) )
                    .Where(predicate.Compile()).ToList();
                if (System.IO.File.Exists(_archivePath))
                {
                    try
                    {
                        var archiv_kuldemenyek = _repoArch.GetKuldemenyekJegyzekekkel(kezdoDatum, zaroDatum)
                            .Select(k => Kuldemeny.GetUjKuldemeny(new Feladojegyzek(k.Feladojegyzek, _uowArch), k))
                            .Where(predicate.Compile()).ToList();
                        if (archiv_kuldemenyek != null)
                        {
                            kuldemenyek.AddRange(archiv_kuldemenyek);
                        }

                    }
                    catch (Exception exc)
                    {
                        Logolas.Instance.Error("Nem sikerült az archív adatbázis elérése!", exc);
                    }
                }
                return kuldemenyek;
            }
            catch (Exception exc)
            {
                Logolas.Instance.Error("Nem sikerült az adatbázis elérése!", exc);
                return null;
            }
        }
    }
}
