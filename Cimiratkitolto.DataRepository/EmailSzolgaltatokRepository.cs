/*
 * Returns all EmailSzolgaltatokEntity rows of the global database through a GlobalRepositoryBase
 * built on the caller's global context handle.
 */
using System.Collections.Generic;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// E-mail szolg repo
    /// </summary>
    internal class EmailSzolgaltatokRepository : IEmailSzolgaltatokRepository
    {
        private readonly GlobalRepositoryBase<EmailSzolgaltatokEntity> _repo;

        private IGlobalDbContextHandle _ctx;

        public EmailSzolgaltatokRepository(IGlobalDbContextHandle ctx)
        {
            _ctx = ctx;
            _repo = new GlobalRepositoryBase<EmailSzolgaltatokEntity>(ctx);
        }

        public IList<EmailSzolgaltatokEntity> GetAll()
        {
            return _repo.GetAll();
        }
    }
}
