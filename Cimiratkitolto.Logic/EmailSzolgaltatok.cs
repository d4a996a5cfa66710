/*
 * Reads the email service list from the global database through a unit of work that each instance
 * creates and owns, so callers must dispose the instance afterwards.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;

namespace Cimiratkitolto.Logic
{
    public class EmailSzolgaltatok : IDisposable
    {
        private readonly IEmailSzolgaltatokRepository _repo;
        private readonly UnitOfWorkGlobalDb _uow;

        public EmailSzolgaltatok()
        {
            _uow = new UnitOfWorkGlobalDb();
            _repo = _uow.EmailSzolgaltatok;
        }

        public IList<EmailSzolgaltatokEntity> GetLista()
        {
            return _repo.GetAll();
        }

        public void Dispose()
        {
            _uow.Dispose();
        }
    }
}
