/*
 * Gives one data-access object over the local database for dispatch lists (FeladojegyzekEntity),
 * their shipments and consignments, agreements, and date-bounded master-data versions. Five
 * generic repositories are built on the one ILocalDbContextHandle passed in, so every query,
 * insert and delete here goes through that same context. Reads either include related collections
 * in the query or load them afterwards with LoadRelation. Lookups by validity date compare the
 * date against ErvTol and ErvIg inclusively. The class serves both IFeladojegyzekRepository and
 * IMegallapodasokRepository.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.Model;
using System.Linq.Expressions;

namespace Cimiratkitolto.DataRepository
{
    internal class FeladojegyzekRepository : IFeladojegyzekRepository, IMegallapodasokRepository
    {

        private readonly LocalRepositoryBase<TorzsadatVerziokEntity> _TorzsadatRepo;
        private readonly LocalRepositoryBase<FeladojegyzekEntity> _jegyzekRepo;
        private readonly LocalRepositoryBase<KuldemenyEntity> _kuldemenyRepo;
        private readonly LocalRepositoryBase<MegallapodasEntity> _megallRepo;
        private readonly LocalRepositoryBase<SzallitmanyEntity> _szallitmanyRepo;
        /// <summary>
        /// Kept only for reference; the repositories below were already built from the same handle
        /// in the constructor.
        /// </summary>
        private ILocalDbContextHandle _ctx;

        public FeladojegyzekRepository(ILocalDbContextHandle ctx)
        {
            _ctx = ctx;
            _megallRepo = new LocalRepositoryBase<MegallapodasEntity>(ctx);
            _jegyzekRepo = new LocalRepositoryBase<FeladojegyzekEntity>(ctx);
            _kuldemenyRepo = new LocalRepositoryBase<KuldemenyEntity>(ctx);
            _szallitmanyRepo = new LocalRepositoryBase<SzallitmanyEntity>(ctx);
            _TorzsadatRepo = new LocalRepositoryBase<TorzsadatVerziokEntity>(ctx);
        }


        /// <summary>
        /// Returns the first open list whose IsLehivasos flag matches the argument, with
        /// Megallapodas and Kuldemenyek included, or null if there is none.
        /// </summary>
        public FeladojegyzekEntity GetNyitottFeladojegyzek(bool pIsLehivasos)
        {
            return _jegyzekRepo.FirstOrDefault(f => f.Allapot == (int)FeladojegyzekAllapot.Nyitott &&
                                                     f.IsLehivasos==pIsLehivasos, f=>f.Megallapodas,f=>f.Kuldemenyek);           
        }

        /// <summary>
        /// Ignores IsLehivasos, so an open list of either kind counts.
        /// </summary>
        public bool VanNyitottFeladojegyzek()
        {
            return _jegyzekRepo.FirstOrDefault(f => f.Allapot ==
                                     (int)FeladojegyzekAllapot.Nyitott) != null;
        }

        public IList<FeladojegyzekEntity> GetJegyzekek(FeladojegyzekAllapot allapot)
        {
            return _jegyzekRepo.Find(f => f.Allapot == (int)allapot);
        }

        public void LoadMegallapodas(FeladojegyzekEntity jegyzek)
        {
            _jegyzekRepo.LoadRelation(jegyzek, ent => ent.Megallapodas);
        }

        /// <summary>
        /// Loads Szallitmanyok and Kuldemenyek into the given list, which must be tracked by this
        /// context.
        /// </summary>
        public void LoadKuldemenyek(FeladojegyzekEntity jegyzek)
        {
            _jegyzekRepo.LoadRelation(jegyzek, ent => ent.Szallitmanyok);
            _jegyzekRepo.LoadRelation(jegyzek, ent => ent.Kuldemenyek);
        }

        /// <summary>
        /// Each pass re-reads the first element of torlendo, so the loop moves on only as long as
        /// removing items makes torlendo shorter. Items with Id 0 are not issued a database delete;
        /// they are only detached from the list. The item's own Kuldemenyek collection is cleared
        /// as well.
        /// </summary>
        public void DeleteSzallitmanyokFromJegyzek(FeladojegyzekEntity jegyzek, IEnumerable<SzallitmanyEntity> torlendo)
        {
            if (jegyzek == null)
            {
                throw new ArgumentNullException("jegyzek");
            }
            if (torlendo != null)
            {
                while (torlendo.Count() > 0)
                {
                    var szall = torlendo.First();
                    if (szall.Id != 0)
                    {
                        _szallitmanyRepo.Delete(szall, szall.Id);
                    }
                    jegyzek.Szallitmanyok.Remove(szall);
                    if (szall.Kuldemenyek != null)
                    {
                        szall.Kuldemenyek.Clear();
                    }
                }
            }
        }

        /// <summary>
        /// torlendo is copied into a new list first, so removing from jegyzek.Kuldemenyek does not
        /// break the enumeration even when torlendo is that same collection. Unlike the shipment
        /// path, every item gets a delete, whatever its Id.
        /// </summary>
        public void DeleteKuldmenyekFromJegyzek(FeladojegyzekEntity jegyzek, IEnumerable<KuldemenyEntity> torlendo)
        {
            if (jegyzek == null)
            {
                throw new ArgumentNullException("jegyzek");
            }
            if (torlendo != null)
            {
                foreach (var kuld in new List<KuldemenyEntity>(torlendo))
                {
                    jegyzek.Kuldemenyek.Remove(kuld);
                    _kuldemenyRepo.Delete(kuld, kuld.Id);
                }
            }
        }

        public void AddJegyzek(FeladojegyzekEntity jegyzek)
        {
            if (jegyzek == null)
            {
                throw new ArgumentNullException("jegyzek");
            }

            _jegyzekRepo.Insert(jegyzek);            
        }

        /// <summary>
        /// Looks the list up again by Id and deletes the instance found, not the one passed in. An
        /// Id with no row does nothing.
        /// </summary>
        public void DeleteJegyzek(FeladojegyzekEntity jegyzek)
        {
            if (jegyzek == null)
            {
                throw new ArgumentNullException("jegyzek");
            }
            var torlendo = _jegyzekRepo.Find(j => j.Id == jegyzek.Id).FirstOrDefault();
            if (torlendo != null)
            {
                _jegyzekRepo.Delete(torlendo, torlendo.Id);
            }
        }
        
        /// <summary>
        /// Szallitmanyok and Megallapodas are included in the query, and Kuldemenyek is loaded in a
        /// second step only when the list exists. A missing Id returns null.
        /// </summary>
        public FeladojegyzekEntity Get(long pId)
        {
            FeladojegyzekEntity ret = _jegyzekRepo.Find(f => f.Id == pId,f=>f.Szallitmanyok, f=>f.Megallapodas).FirstOrDefault();
            if (ret != null)
            {
                _jegyzekRepo.LoadRelation(ret, f => f.Kuldemenyek);
            }
            return ret;
        }


        /// <summary>
        /// An agreement is active when its master-data version has the Megallapodas type and pDate
        /// lies within ErvTol..ErvIg, both ends included. Agreements with no version are left out.
        /// </summary>
        public IList<MegallapodasEntity> ListAktivMegallapodasok(DateTime pDate)
        {
            return _megallRepo.Find(s => s.TorzsadatVerzio != null && s.TorzsadatVerzio.Tipus==(int)TorzsadatVerzioTipus.Megallapodas
                                                    && pDate >= s.TorzsadatVerzio.ErvTol && pDate <= s.TorzsadatVerzio.ErvIg, m=>m.Felvevohelyek).ToList();
        }

        public MegallapodasEntity GetMegallapodas(long id)
        {
            // The agreement whose Azonosito is "NET_CSOMAG_TEMPLATE" is never returned, even when
            // its Id is requested.
            return _megallRepo.FirstOrDefault(m => m.Id == id && m.Azonosito.Equals("NET_CSOMAG_TEMPLATE") == false, x => x.Felvevohelyek);                
        }

        /// <summary>
        /// Only entity.Id is read. The result is the agreement that the query returns with
        /// Felvevohelyek included, or null if the Id is not found.
        /// </summary>
        public MegallapodasEntity LoadFelvevohelyek(MegallapodasEntity entity)
        {
            return _megallRepo.FirstOrDefault(m => m.Id == entity.Id, x => x.Felvevohelyek);                
        }

        public MegallapodasEntity GetNetCsomagTechnikaiMegallapodas()
        {
            return null;
        }

        /// <summary>
        /// Returns the rows of one master-data version valid on pDate, cast to T, or null if no
        /// version matches. For the four fee types the version must also have MegallAzon equal to
        /// pMegallAzon, and the highest Id wins: with valid versions 5 and 7, the rows of 7 come
        /// back. Cast&lt;T&gt; throws InvalidCastException when T does not match the row type.
        /// </summary>
        public List<T> GetErvenyesDijTorzs<T>(TorzsadatVerzioTipus dijTipus, DateTime pDate, string pMegallAzon = null)
        {
            List<T> reval = null;
            TorzsadatVerziokEntity reentity = null;
            switch (dijTipus)
            {
                case TorzsadatVerzioTipus.AlapszolgDij:
                    reentity = _TorzsadatRepo.Find(s => s.Tipus == (int)TorzsadatVerzioTipus.AlapszolgDij && pDate >= s.ErvTol && pDate <= s.ErvIg && s.MegallAzon==pMegallAzon, x=>x.AlapszolgDijak).OrderByDescending(y => y.Id).FirstOrDefault();
                    if (reentity == null)
                    {
                        return null;
                    }
                    reval = reentity.AlapszolgDijak.Cast<T>().ToList();
                    break;
                case TorzsadatVerzioTipus.KulonszolgDij:
                    reentity = _TorzsadatRepo.Find(s => s.Tipus == (int)TorzsadatVerzioTipus.KulonszolgDij && pDate >= s.ErvTol && pDate <= s.ErvIg && s.MegallAzon == pMegallAzon, x => x.KulonszolgDijak).OrderByDescending(y => y.Id).FirstOrDefault();
                    if (reentity == null)
                    {
                        return null;
                    }                    
                    reval = reentity.KulonszolgDijak.Cast<T>().ToList();
                    break;
                case TorzsadatVerzioTipus.LepcsosDij:
                    reentity = _TorzsadatRepo.Find(s => s.Tipus == (int)TorzsadatVerzioTipus.LepcsosDij && pDate >= s.ErvTol && pDate <= s.ErvIg && s.MegallAzon == pMegallAzon, x => x.LepcsosDijak).OrderByDescending(y => y.Id).FirstOrDefault();
                    if (reentity == null)
                    {
                        return null;
                    }
                    reval = reentity.LepcsosDijak.Cast<T>().ToList();
                    break;
                case TorzsadatVerzioTipus.SzorzosDij:
                    reentity = _TorzsadatRepo.Find(s => s.Tipus == (int)TorzsadatVerzioTipus.SzorzosDij && pDate >= s.ErvTol && pDate <= s.ErvIg && s.MegallAzon == pMegallAzon, x => x.SzorzosDijak).OrderByDescending(y=>y.Id).FirstOrDefault();
                    if (reentity == null)
                    {
                        return null;
                    }
                    reval = reentity.SzorzosDijak.Cast<T>().ToList();
                    break;
                // SzolgParam, SzolgFelt and AfaKulcs do not filter on pMegallAzon, and they take
                // the first match without ordering by Id.
                case TorzsadatVerzioTipus.SzolgParam:         
                    reentity = _TorzsadatRepo.FirstOrDefault(s => s.Tipus == (int)TorzsadatVerzioTipus.SzolgParam&& pDate >= s.ErvTol && pDate <= s.ErvIg, x => x.SzolgParams);         
                    if (reentity == null)
                    {
                        return null;
                    }
                    reval = reentity.SzolgParams.Cast<T>().ToList();
                    break;
                case TorzsadatVerzioTipus.SzolgFelt:                
                    reentity = _TorzsadatRepo.FirstOrDefault(s => s.Tipus == (int)TorzsadatVerzioTipus.SzolgFelt && pDate >= s.ErvTol && pDate <= s.ErvIg, x => x.SzolgFelt);         
                    if (reentity == null)
                    {
                        return null;
                    }
                    reval = reentity.SzolgFelt.Cast<T>().ToList();
                    break;
                case TorzsadatVerzioTipus.AfaKulcs:
                    reentity = _TorzsadatRepo.FirstOrDefault(s => s.Tipus == (int)TorzsadatVerzioTipus.AfaKulcs && pDate >= s.ErvTol && pDate <= s.ErvIg, x => x.AfaKulcsok);  
                    if (reentity == null)
                    {
                        return null;
                    }
                    reval = reentity.AfaKulcsok.Cast<T>().ToList();
                    break;
            }
            // A dijTipus with no case here leaves reval null, so the caller gets null, just as it
            // does when nothing matches.
            return reval;
        }


        public void AddMegallapodas(MegallapodasEntity megallapodas)
        {
            _megallRepo.Insert(megallapodas);
        }


        public IList<KuldemenyEntity> GetKuldemenyek()
        {
            return _kuldemenyRepo.GetAll();
        }

        /// <summary>
        /// Id 0 marks a list not yet stored, so it is inserted. Any other Id is updated in place.
        /// </summary>
        public void AddOrUpdate(FeladojegyzekEntity feladojegyzek)
        {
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
