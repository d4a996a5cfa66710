/*
 * Lists MegallapodasEntity items active on a date and loads their Felvevohely data;
 * IFeladojegyzekRepository declares both again.
 */
using Cimiratkitolto.Model;
using ClsStr1;
using System;
using System.Collections.Generic;



namespace Cimiratkitolto.DataRepository
{
    public interface IMegallapodasokRepository
    {
        IList<MegallapodasEntity> ListAktivMegallapodasok(DateTime pDate);
        MegallapodasEntity LoadFelvevohelyek(MegallapodasEntity entity);
    }
}
