using System;
using System.Collections.Generic;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// Class to manage the Application Settings (local or global database)
    /// </summary>
    class BeallitasokRepository : IBeallitasokRepository
    {
        private readonly GlobalRepositoryBase<BeallitasokEntity> _globalRepo;
        private readonly LocalRepositoryBase<BeallitasokEntity> _localRepo;
        private IDbContextHandle _ctx;
        /// <summary>
        /// Exactly one of _localRepo and _globalRepo is set, depending on which constructor is
        /// used. Every method uses the local one when it is present.
        /// </summary>
        public BeallitasokRepository(ILocalDbContextHandle ctx)
        {
            _ctx = ctx;
            _localRepo = new LocalRepositoryBase<BeallitasokEntity>(ctx);
        }

        public BeallitasokRepository(IGlobalDbContextHandle ctx)
        {
            _ctx = ctx;
            _globalRepo = new GlobalRepositoryBase<BeallitasokEntity>(ctx);
        }
        /// <summary>
        /// Returns the BeallitasokEntity
        /// </summary>
        /// <param name="kulcs">Key value to search</param>
        /// <returns>BeallitrasokEntity</returns>
        public BeallitasokEntity GetBeallitas(string kulcs)
        {
            BeallitasokEntity _elem = null;
            if(_localRepo != null)
            {
               // The key match ignores case, so "Nyelv" and "NYELV" find the same row. A null
               // Kulcs on either side would throw.
               _elem = _localRepo.FirstOrDefault(b => b.Kulcs.ToUpper()==kulcs.ToUpper());
            }
            else
            {
                _elem = _globalRepo.FirstOrDefault(b => b.Kulcs.ToUpper() == kulcs.ToUpper());   
            }
            return _elem;
        }

        /// <summary>
        /// Function to search for settings
        /// </summary>
        /// <param name="where">kulcs</param>
        public IList<BeallitasokEntity> Find(System.Linq.Expressions.Expression<Func<BeallitasokEntity, bool>> where)
        {
            if (_localRepo != null)
            {
                return _localRepo.Find(where);
            }
            return _globalRepo.Find(where);
        }

        /// <summary>
        /// Insert or Update a key value to the database(local or global)
        /// </summary>
        public void InsertOrUpdate(string kulcs, string ertek)
        {
            BeallitasokEntity elem = null;

            elem = this.GetBeallitas(kulcs);
            if(elem == null)
            {
                // New keys are added through the repository's Insert. Nothing is saved here;
                // persisting is left to the context's owner.
                elem = new BeallitasokEntity() { Kulcs = kulcs, Ertek = ertek };

                if (_localRepo != null)
                {
                    _localRepo.Insert(elem);
                }
                else
                {
                    _globalRepo.Insert(elem);
                }
            }
            else
            {
                // An existing entity is changed in place and relies on the context's change
                // tracking; no explicit update call is made.
                elem.Ertek = ertek;
            }
        }
        /// <summary>
        /// Returns the Value of a key from the Database (Local or Global)
        /// </summary>
        /// <typeparam name="T">Type Of the Value</typeparam>
        /// <param name="kulcs">Key Value</param>
        /// <param name="defaultValue">DefaultValue of the type</param>
        public T GetErtek<T>(string kulcs, T defaultValue)
        {
            BeallitasokEntity beallitasEntity = this.GetBeallitas(kulcs);
            T ret;
            // A missing key or a null value returns defaultValue without attempting a conversion.
            if (beallitasEntity == null || beallitasEntity.Ertek == null)
            {
                return defaultValue;
            }
            try
            {
                // Convert.ChangeType uses the current culture, so for example "1,5" converts to a
                // double only where the comma is the decimal separator. Nullable types and enums
                // fail to convert and fall back to defaultValue.
                ret = (T)Convert.ChangeType(beallitasEntity.Ertek, typeof(T));
            }
            catch
            {
                ret = defaultValue;
            }
            return ret;
            

        }

    }
}
