/*
 * Lists NemzetkoziMegallapodasEntity items active on a date and loads their Felvevohely data,
 * mirroring IMegallapodasokRepository.
 */
using Cimiratkitolto.Model;
using System;
using System.Collections.Generic;

namespace Cimiratkitolto.DataRepository
{
    public interface INemzetkoziMegallapodasokRepository
    {
        IList<NemzetkoziMegallapodasEntity> ListAktivMegallapodasok(DateTime pDate);
        NemzetkoziMegallapodasEntity LoadFelvevohelyek(NemzetkoziMegallapodasEntity entity);
    }
}
