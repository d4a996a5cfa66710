/*
 * Read-only access returning every EmailSzolgaltatokEntity record in one list.
 */
using Cimiratkitolto.Model;
using System.Collections.Generic;

namespace Cimiratkitolto.DataRepository
{
    public interface IEmailSzolgaltatokRepository
    {
        IList<EmailSzolgaltatokEntity> GetAll();
    }
}
