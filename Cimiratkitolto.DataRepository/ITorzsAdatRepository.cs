/*
 * Reads price and service parameter tables, their version records and NetCsomag template price
 * tables, and can replace any whole table.
 */
using Cimiratkitolto.Model;
using ClsStr1;
using System;
using System.Collections.Generic;

namespace Cimiratkitolto.DataRepository
{

    public interface ITorzsAdatRepository
    {
        IList<sclsAlapszolgDij> ListSclsAlapszolgDij();
        IList<sclsKulonszolgDij> ListSclsKulonSzolgDij();
        IList<sclsLepcsosDij> ListSclsLepcsosDij();
        IList<sclsSzolgFelt> ListSclsSzolgFelt();
        IList<sclsSzolgParam> ListSclsSzolgParam();
        IList<TorzsadatVerziokEntity> ListTorzsadatVerziok();
        /// <summary>
        /// This overload narrows the version list to one TorzsadatVerzioTipus and one agreement
        /// code.
        /// </summary>
        IList<TorzsadatVerziokEntity> ListTorzsadatVerziok(TorzsadatVerzioTipus pTipus, string pMegallAzon);
        /// <summary>
        /// Generic over any reference type, so one method serves whichever table matches T.
        /// </summary>
        void ReplaceTable<T>(IList<T> mentendo) where T : class;

        IList<sclsKulonszolgDij> GetTemplateNetCsomagKulonSzolgDijak();
        IList<sclsAlapszolgDij> GetTemplateNetCsomagAlapSzolgDijak();
        IList<sclsSzorzosDij> GetTemplateNetCsomagSzorosDijak();
        IList<sclsLepcsosDij> GetTemplateNetCsomagLepcsosDijak();

        IList<sclsSzolgParam> ListSzolgParam(DateTime mikor, string paramNev);
    }
}
