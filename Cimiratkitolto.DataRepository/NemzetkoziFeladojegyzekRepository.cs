/*
 * Gives data access for NemzetkoziFeladojegyzekEntity objects and their related Kuldemeny,
 * Dokumentum, Vamadat, Megallapodas and TorzsadatVerziok rows by delegating its queries and writes
 * to six LocalRepositoryBase instances built over the same ILocalDbContextHandle. Lookups filter
 * by state, Id or validity date and pull related collections either as include paths on the query
 * or afterwards through LoadRelation. Delete helpers first remove each child from its parent's
 * navigation collection and then delete it through the child's own repository, keyed by Id.
 * GetErvenyesDijTorzs picks one TorzsadatVerziok row valid on a date and returns its fee or
 * parameter collection cast to the requested type.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.Model;
using System.Data.Entity;

namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// One object serves both the jegyzek and the Megallapodas interfaces, so both read through the
    /// same context handle.
    /// </summary>
    class NemzetkoziFeladojegyzekRepository : INemzetkoziFeladojegyzekRepository, INemzetkoziMegallapodasokRepository
    {
        private readonly LocalRepositoryBase<TorzsadatVerziokEntity> _TorzsadatRepo;
        private readonly LocalRepositoryBase<NemzetkoziFeladojegyzekEntity> _jegyzekRepo;
        private readonly LocalRepositoryBase<NemzetkoziKuldemenyEntity> _kuldemenyRepo;
        private readonly LocalRepositoryBase<NemzetkoziMegallapodasEntity> _megallRepo;
        private readonly LocalRepositoryBase<NemzetkoziKuldemenyDokumentumEntity> _dokuRepo;
        private readonly LocalRepositoryBase<NemzetkoziKuldemenyVamadatEntity> _vamadatRepo;
        private ILocalDbContextHandle _ctx;

        public NemzetkoziFeladojegyzekRepository(ILocalDbContextHandle ctx)
        {
            _ctx = ctx;
            // All six repositories get the same ctx, so they work on one shared context handle.
            _megallRepo = new LocalRepositoryBase<NemzetkoziMegallapodasEntity>(ctx);
            _jegyzekRepo = new LocalRepositoryBase<NemzetkoziFeladojegyzekEntity>(ctx);
            _kuldemenyRepo = new LocalRepositoryBase<NemzetkoziKuldemenyEntity>(ctx);
            _TorzsadatRepo = new LocalRepositoryBase<TorzsadatVerziokEntity>(ctx);
            _dokuRepo = new LocalRepositoryBase<NemzetkoziKuldemenyDokumentumEntity>(ctx);
            _vamadatRepo = new LocalRepositoryBase<NemzetkoziKuldemenyVamadatEntity>(ctx);
        }

        public NemzetkoziFeladojegyzekEntity GetNyitottFeladojegyzek(bool pIsLehivasos)
        {
            // Returns the first open jegyzek with the requested IsLehivasos flag, with
            // Megallapodas and Kuldemenyek included, or null when none is open.
            return _jegyzekRepo.FirstOrDefault(f => f.Allapot == (int)FeladojegyzekAllapot.Nyitott && f.IsLehivasos == pIsLehivasos, f => f.Megallapodas, f => f.Kuldemenyek);
        }

        public bool VanNyitottFeladojegyzek()
        {
            // Unlike GetNyitottFeladojegyzek, any open jegyzek counts here, whatever its
            // IsLehivasos flag.
            return _jegyzekRepo.FirstOrDefault(f => f.Allapot == (int)FeladojegyzekAllapot.Nyitott) != null;
        }

        public IList<NemzetkoziFeladojegyzekEntity> GetJegyzekek(FeladojegyzekAllapot allapot)
        {
            // No relations are included; LoadMegallapodas or LoadKuldemenyek can fill them on the
            // results.
            return _jegyzekRepo.Find(f => f.Allapot == (int)allapot);
        }

        public void LoadMegallapodas(NemzetkoziFeladojegyzekEntity jegyzek)
        {
            _jegyzekRepo.LoadRelation(jegyzek, f => f.Megallapodas);
        }

        public void LoadKuldemenyek(NemzetkoziFeladojegyzekEntity jegyzek)
        {
            // The Kuldemenyek collection has to be loaded before the loop enumerates it; each item
            // then gets its Vamadatok and Dokumentumok loaded one at a time, so n items mean 2n
            // further loads.
            _jegyzekRepo.LoadRelation(jegyzek, f => f.Kuldemenyek);

            foreach (var kuldemeny in jegyzek.Kuldemenyek)
            {
                _kuldemenyRepo.LoadRelation(kuldemeny, f => f.Vamadatok);
                _kuldemenyRepo.LoadRelation(kuldemeny, f => f.Dokumentumok);
            }
        }

        public void DeleteKuldmenyekFromJegyzek(NemzetkoziFeladojegyzekEntity jegyzek, IEnumerable<NemzetkoziKuldemenyEntity> torlendo)
        {
            if (jegyzek == null)
                throw new ArgumentNullException("jegyzek");

            if (torlendo != null)
            {
                // Iterates over a copy because torlendo may be jegyzek.Kuldemenyek itself, and
                // removing from a collection while enumerating it would throw
                // InvalidOperationException. A null torlendo deletes nothing.
                foreach (var torlendoKuldemeny in new List<NemzetkoziKuldemenyEntity>(torlendo))
                {
                    // Removal from the parent collection comes first, then the row is deleted by
                    // its Id through the child repository.
                    jegyzek.Kuldemenyek.Remove(torlendoKuldemeny);
                    _kuldemenyRepo.Delete(torlendoKuldemeny, torlendoKuldemeny.Id);
                }
            }
        }

        public void DeleteDokumentumokFromKuldmeny(NemzetkoziKuldemenyEntity kuldemeny, IEnumerable<NemzetkoziKuldemenyDokumentumEntity> torlendo)
        {
            if (kuldemeny == null)
                throw new ArgumentNullException("kuldemeny");

            if (torlendo != null)
            {
                // Same copy-then-remove pattern as for Kuldemenyek, so kuldemeny.Dokumentumok
                // itself can be passed as torlendo.
                foreach (var torlendoDokumentum in new List<NemzetkoziKuldemenyDokumentumEntity>(torlendo))
                {
                    kuldemeny.Dokumentumok.Remove(torlendoDokumentum);
                    _dokuRepo.Delete(torlendoDokumentum, torlendoDokumentum.Id);
                }
            }
        }

        public void DeleteVamadatokFromKuldmeny(NemzetkoziKuldemenyEntity kuldemeny, IEnumerable<NemzetkoziKuldemenyVamadatEntity> torlendo)
        {
            if (kuldemeny == null)
                throw new ArgumentNullException("kuldemeny");

            if (torlendo != null)
            {
                // Copied first for the same reason; each Vamadat is removed from
                // kuldemeny.Vamadatok and deleted by Id.
                foreach (var torlendoVamadat in new List<NemzetkoziKuldemenyVamadatEntity>(torlendo))
                {
                    kuldemeny.Vamadatok.Remove(torlendoVamadat);
                    _vamadatRepo.Delete(torlendoVamadat, torlendoVamadat.Id);
                }
            }
        }

        public void AddJegyzek(NemzetkoziFeladojegyzekEntity jegyzek)
        {
            if (jegyzek == null)
                throw new ArgumentNullException("jegyzek");

            _jegyzekRepo.Insert(jegyzek);
        }

        public void DeleteJegyzek(NemzetkoziFeladojegyzekEntity jegyzek)
        {
            if (jegyzek == null)
                throw new ArgumentNullException("jegyzek");

            // Re-reads the jegyzek by Id and deletes the instance the repository returns, not the
            // one passed in; if no row has that Id, nothing is deleted.
            NemzetkoziFeladojegyzekEntity torlendo = _jegyzekRepo.Find(j => j.Id == jegyzek.Id).FirstOrDefault();
            if (torlendo != null)
            {
                _jegyzekRepo.Delete(torlendo, torlendo.Id);
            }
        }

        public NemzetkoziFeladojegyzekEntity Get(long pId)
        {
            // Only Megallapodas is included in the query; Kuldemenyek is loaded afterwards, and
            // only when a row was found, without their Vamadatok or Dokumentumok, which
            // LoadKuldemenyek would load.
            var result = _jegyzekRepo.Find(f => f.Id == pId, f => f.Megallapodas).FirstOrDefault();
            if(result != null)
                _jegyzekRepo.LoadRelation(result, f => f.Kuldemenyek);

            return result;
        }

        public IList<NemzetkoziMegallapodasEntity> ListAktivMegallapodasok(DateTime pDate)
        {
            // A Megallapodas is active when its TorzsadatVerzio exists, has the Megallapodas type
            // and pDate lies in the inclusive range from ErvTol to ErvIg, so a pDate equal to
            // ErvIg still matches; Felvevohelyek are included.
            return _megallRepo.Find(s => s.TorzsadatVerzio != null &&
                s.TorzsadatVerzio.Tipus == (int)TorzsadatVerzioTipus.Megallapodas &&
                pDate >= s.TorzsadatVerzio.ErvTol && pDate <= s.TorzsadatVerzio.ErvIg, m => m.Felvevohelyek).ToList();
        }

        public NemzetkoziMegallapodasEntity GetMegallapodas(long id)
        {
            // The row whose Azonosito is NET_CSOMAG_TEMPLATE is not returned here, even when its
            // Id is asked for.
            return _megallRepo.FirstOrDefault(m => m.Id == id && !m.Azonosito.Equals("NET_CSOMAG_TEMPLATE"), x => x.Felvevohelyek);
        }

        public NemzetkoziMegallapodasEntity LoadFelvevohelyek(NemzetkoziMegallapodasEntity entity)
        {
            // Returns a freshly queried entity with Felvevohelyek included rather than filling the
            // one passed in; only its Id is used, and the result is null when no row has it.
            return _megallRepo.FirstOrDefault(m => m.Id == entity.Id, m => m.Felvevohelyek);
        }

        public NemzetkoziMegallapodasEntity GetNetCsomagTechnikaiMegallapodas()
        {
            return null;
        }

        // BLG_765 dijtorzs lekeresek egy generikusra
        public List<T> GetErvenyesDijTorzs<T>(TorzsadatVerzioTipus dijTipus, DateTime pDate, string pMegallAzon = null)
        {
            // For the four Dij types the version must match pMegallAzon and be valid on pDate, and
            // of several matches the one with the highest Id wins: with valid versions of Id 5 and
            // 8, version 8 supplies the list. For SzolgParam, SzolgFelt and AfaKulcs pMegallAzon
            // is ignored and the first valid row is taken without any ordering. No valid version,
            // or a type outside these seven cases, gives null.
            List<T> dijTorzs = null;
            TorzsadatVerziokEntity verzio = null;
            switch (dijTipus)
            {
                case TorzsadatVerzioTipus.AlapszolgDij:
                    verzio = _TorzsadatRepo.Find(s => s.Tipus == (int)TorzsadatVerzioTipus.AlapszolgDij
                        && pDate >= s.ErvTol
                        && pDate <= s.ErvIg
                        && s.MegallAzon == pMegallAzon,
                        x => x.AlapszolgDijak).OrderByDescending(y => y.Id).FirstOrDefault();

                    if (verzio == null)
                        return null;

                    // Cast<T> throws InvalidCastException during ToList if T is not the element
                    // type of the chosen collection; the same holds in every case below.
                    dijTorzs = verzio.AlapszolgDijak.Cast<T>().ToList();
                    break;
                case TorzsadatVerzioTipus.KulonszolgDij:
                    verzio = _TorzsadatRepo.Find(s => s.Tipus == (int)TorzsadatVerzioTipus.KulonszolgDij
                        && pDate >= s.ErvTol
                        && pDate <= s.ErvIg
                        && s.MegallAzon == pMegallAzon,
                        x => x.KulonszolgDijak).OrderByDescending(y => y.Id).FirstOrDefault();

                    if (verzio == null)
                        return null;

                    dijTorzs = verzio.KulonszolgDijak.Cast<T>().ToList();
                    break;
                case TorzsadatVerzioTipus.LepcsosDij:
                    verzio = _TorzsadatRepo.Find(s => s.Tipus == (int)TorzsadatVerzioTipus.LepcsosDij
                        && pDate >= s.ErvTol
                        && pDate <= s.ErvIg
                        && s.MegallAzon == pMegallAzon,
                        x => x.LepcsosDijak).OrderByDescending(y => y.Id).FirstOrDefault();

                    if (verzio == null)
                        return null;

                    dijTorzs = verzio.LepcsosDijak.Cast<T>().ToList();
                    break;
                case TorzsadatVerzioTipus.SzorzosDij:
                    verzio = _TorzsadatRepo.Find(s => s.Tipus == (int)TorzsadatVerzioTipus.SzorzosDij
                        && pDate >= s.ErvTol
                        && pDate <= s.ErvIg
                        && s.MegallAzon == pMegallAzon,
                        x => x.SzorzosDijak).OrderByDescending(y => y.Id).FirstOrDefault();

                    if (verzio == null)
                        return null;

                    dijTorzs = verzio.SzorzosDijak.Cast<T>().ToList();
                    break;
                case TorzsadatVerzioTipus.SzolgParam:
                    verzio = _TorzsadatRepo.FirstOrDefault(s => s.Tipus == (int)TorzsadatVerzioTipus.SzolgParam
                        && pDate >= s.ErvTol
                        && pDate <= s.ErvIg,
                        x => x.SzolgParams);

                    if (verzio == null)
                        return null;

                    dijTorzs = verzio.SzolgParams.Cast<T>().ToList();
                    break;
                case TorzsadatVerzioTipus.SzolgFelt:
                    verzio = _TorzsadatRepo.FirstOrDefault(s => s.Tipus == (int)TorzsadatVerzioTipus.SzolgFelt
                        && pDate >= s.ErvTol
                        && pDate <= s.ErvIg,
                        x => x.SzolgFelt);

                    if (verzio == null)
                        return null;

                    dijTorzs = verzio.SzolgFelt.Cast<T>().ToList();
                    break;
                case TorzsadatVerzioTipus.AfaKulcs:
                    verzio = _TorzsadatRepo.FirstOrDefault(s => s.Tipus == (int)TorzsadatVerzioTipus.AfaKulcs
                        && pDate >= s.ErvTol
                        && pDate <= s.ErvIg,
                        x => x.AfaKulcsok);

                    if (verzio == null)
                        return null;

                    dijTorzs = verzio.AfaKulcsok.Cast<T>().ToList();
                    break;
            }

            return dijTorzs;
        }

        public void AddMegallapodas(NemzetkoziMegallapodasEntity megallapodas)
        {
            _megallRepo.Insert(megallapodas);
        }

        public IList<NemzetkoziKuldemenyEntity> GetKuldemenyek()
        {
            // Returns every Kuldemeny without any related collections included.
            return _kuldemenyRepo.GetAll();
        }

        public void AddOrUpdate(NemzetkoziFeladojegyzekEntity feladojegyzek)
        {
            // An Id of 0 marks an entity not yet saved, which is inserted; any other Id is treated
            // as an existing row and updated.
            if (feladojegyzek.Id == 0)
            {
                _jegyzekRepo.Insert(feladojegyzek);
            }
            else
            {
                _jegyzekRepo.Update(feladojegyzek);
            }
        }
    }
}
