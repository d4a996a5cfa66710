/*
 * Reads the SzamlaszamEntity list from the local database once and keeps it in a static field
 * shared by all instances. Disposing a manager therefore does not drop the cached list.
 */
namespace Cimiratkitolto.Logic
{
    using System;
    using System.Collections.Generic;
    using Cimiratkitolto.DataRepository;
    using Cimiratkitolto.Model;

    public class SzamlaszamManager : IDisposable
    {
        #region Private fields

        private static IList<SzamlaszamEntity> _szamlaszamok;

        #endregion Private fields

        #region Implementation of IDisposable

        public void Dispose()
        {
        }

        #endregion Implementation of IDisposable

        #region Public methods

        public IList<SzamlaszamEntity> ListSzamlaszamok(bool isUjratolt = false)
        {
            // Reloads when nothing is cached or isUjratolt is true; a reload replaces the list for
            // every caller that asks afterwards.
            if (_szamlaszamok == null | isUjratolt)
            {
                using (var unitOfWork = new UnitOfWorkLocalDb())
                {
                    _szamlaszamok = unitOfWork.SzamlaszamRepo.ListSzamlaszamok();
                }
            }

            return _szamlaszamok;
        }

        #endregion Public methods
    }
}
