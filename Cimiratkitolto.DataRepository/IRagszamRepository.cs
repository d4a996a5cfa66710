/*
 * Manages RagszamEntity number ranges per integer category: the active range, the usable count, a
 * range history, and a check against a percentage limit.
 */
using Cimiratkitolto.Model;
using System.Collections.Generic;

namespace Cimiratkitolto.DataRepository
{
    public interface IRagszamRepository
    {
        void Add(RagszamEntity entity);
        RagszamEntity GetAktivRagszam(int iRagszamKategoria);
        int GetFelhasznalhatoRagszamok(int iRagszamKategoria);
        bool CheckNeedUpdateRagszam(int pRagszamLimitPercentage, int iRagszamKategoria);
        IEnumerable<RagszamTartomany> GetRagszamHistory(int iRagszamKategoria);
        /// <summary>
        /// Results come back through three ref bools, which callers must initialise before the
        /// call, as ref requires.
        /// </summary>
        void CheckNewRagszamTartomany(ref bool bMustInsert, ref bool bHibas, ref bool bUpdated,
                                    int Kezdo, int Zaro, System.DateTime ErvTol, System.DateTime ErvIg, int iRagszamKategoria);
        void RagszamTartomanyokLezarasa();
    }
}
