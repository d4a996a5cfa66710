/*
 * Address reference data built from IrszamEntity, CimadatokEntity, KozteruletEntity, JellegEntity,
 * OrszagEntity and area-code rows. Callers check address parts, search by postcode and settlement,
 * and load or replace whole tables. The checking methods return a bool, and some of them also hand
 * back a value through an out parameter.
 */
using Cimiratkitolto.Model;
using ClsStr1;
using System.Collections.Generic;


namespace Cimiratkitolto.DataRepository
{
    public interface ICimadatokRepository
    {
        IList<IrszamEntity> Iranyitoszamok();
        IList<CimadatokEntity> ListCimadatok(CimadatokEntity.Tipus tipus);
        /// <summary>
        /// Besides the bool result, the out parameter returns a second form of the public-space
        /// type to the caller.
        /// </summary>
        bool ErvenyesKozteruletJelleg(string KozteruletJelleg, out string JavitottKozteruletJelleg);
        bool ErvenyesTelepules(string telepules);
        bool IranyitoszamEsTelepulesLetezik(string Iranyitoszam, string Telepules, out string JavitottTelepules);
        bool IranyitoszamHozTartozoCimTipusLetezik(string Iranyitoszam, string Telepules, string PostanMaradoCim, int CimTipus);
        IList<CimadatokEntity> SearchCimmadatokEntity(int CimadatTipus, string Iranyitoszam, string Telepules);
        IList<IrszamEntity> SearchIrszamEntity(string Iranyitoszam, string Telepules, string KezbesitesiMod);
        IList<KozteruletEntity> SearchKozteruletEntity(string Iranyitoszam, string Telepules, string Kozterulet);
        IList<JellegEntity> OsszesKozteruletJellegEntity();
        IList<OrszagEntity> GetOsszesOrszag();
        IrszamEntity GetIrszamEntityByIrszAndTelepules(string Iranyitoszam, string Telepules);
        IrszamEntity GetIrszamEntityByIrsz(string Iranyitoszam);
        IList<KozteruletEntity> GetOsszesKozterulet();
        /// <summary>
        /// Each Inser method takes one entity list per table; the Replace group below covers the
        /// same tables, plus time windows, waste types, countries, currencies and choices.
        /// </summary>
        void InserCimadatok(List<CimadatokEntity> pCimadatok);
        void InserIrszamok(List<IrszamEntity> pIrszamok);
        void InserJellegek(List<JellegEntity> pJellegek);
        void InserKozteruletek(List<KozteruletEntity> pKozteruletek);
        void InserKorzetszamok(List<sclsKorzetSzam> pKorzetszamok);
        void ReplaceCimadatok(List<CimadatokEntity> cimadatok);
        void ReplaceIdoablakok(List<IdoablakEntity> idoablakok);
        /// <summary>
        /// Public spaces come as Kozterulet_tempPOCO objects and are handled together with
        /// postcodes in one call, while the Inser methods take them separately.
        /// </summary>
        void ReplaceKozterEsIrsz(List<Kozterulet_tempPOCO> kozteruletek, List<IrszamEntity> irszamok);
        void ReplaceJellegek(List<JellegEntity> jellegek);
        void ReplaceKorzetszamok(List<sclsKorzetSzam> korzetSzamok);
        void ReplaceHulladek(List<HulladekEntity> hulladekok);
        void ReplaceOrszag(List<OrszagEntity> orszagok);
        void ReplaceValuta(List<ValutaEntity> valutak);
        void ReplaceValasztasok(List<ValasztasEntity> valasztasok);
    }
}
