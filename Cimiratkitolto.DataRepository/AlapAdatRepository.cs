/*
 * Gives read access to reference tables through one GlobalRepositoryBase per entity type, all
 * sharing the context passed to the constructor. Most list methods keep their first non-null
 * result in a static field, so every instance and every later call gets that same list object
 * without querying again, even if built on another context. ListsclsHulladekok, ListsclsOrszagok,
 * ListsclsValutak and ListsclsValasztasok are not cached: each call reads all rows and copies them
 * field by field into new scls objects. The Valasztas and BOFelsorolasok tables are each exposed
 * twice, through independently cached or filtered lists.
 */
using System.Collections.Generic;
using ClsStr1;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.DataRepository
{
    class AlapAdatRepository : IAlapAdatRepository
    {
        /// <summary>
        /// Each field wraps the shared context for one table; some type arguments are scls classes
        /// used directly as entities, so their lists are returned without mapping.
        /// </summary>
        private readonly GlobalRepositoryBase<IrszamEntity> _irszamEntity;
        private readonly GlobalRepositoryBase<sclsBOFelsorolasok> _sclsBOFelsorolasok;
        private readonly GlobalRepositoryBase<IdoablakEntity> _sclsIdoablak; 
        private readonly GlobalRepositoryBase<HulladekEntity> _sclsHulladek;
        private readonly GlobalRepositoryBase<OrszagEntity> _sclsOrszag;
        private readonly GlobalRepositoryBase<ValutaEntity> _sclsValuta;
        private readonly GlobalRepositoryBase<sclsKorzetSzam> _sclsKorzetSzam;
        private readonly GlobalRepositoryBase<sclsKulonSzolg> _sclsKulonSzolg;
        private readonly GlobalRepositoryBase<sclsPostaiTermek> _sclsPostaiTermek;
        private readonly GlobalRepositoryBase<sclsSzolgValtozat> _sclsSzolgValtozat;
        private readonly GlobalRepositoryBase<sclsSzolgaltatas> _sclsSzolgaltatas;
        private readonly GlobalRepositoryBase<sclsTipusXSzolg> _sclsTipusXSzolg;
        private readonly GlobalRepositoryBase<ValasztasEntity> _sclsValasztas;

        private IGlobalDbContextHandle _ctx;

        /// <summary>
        /// All repositories are built on the same ctx, so they read the same database through the
        /// same handle.
        /// </summary>
        public AlapAdatRepository(IGlobalDbContextHandle ctx)
        {
            _ctx = ctx;
            _sclsSzolgaltatas = new GlobalRepositoryBase<sclsSzolgaltatas>(ctx);
            _sclsKulonSzolg = new GlobalRepositoryBase<sclsKulonSzolg>(ctx);
            _sclsSzolgValtozat = new GlobalRepositoryBase<sclsSzolgValtozat>(ctx);
            _sclsPostaiTermek = new GlobalRepositoryBase<sclsPostaiTermek>(ctx);
            _irszamEntity = new GlobalRepositoryBase<IrszamEntity>(ctx);
            _sclsKorzetSzam = new GlobalRepositoryBase<sclsKorzetSzam>(ctx);
            _sclsTipusXSzolg = new GlobalRepositoryBase<sclsTipusXSzolg>(ctx);
             _sclsBOFelsorolasok = new GlobalRepositoryBase<sclsBOFelsorolasok>(ctx);
            _sclsIdoablak = new GlobalRepositoryBase<IdoablakEntity>(ctx);
            _sclsHulladek = new GlobalRepositoryBase<HulladekEntity>(ctx);
            _sclsOrszag = new GlobalRepositoryBase<OrszagEntity>(ctx);
            _sclsValuta = new GlobalRepositoryBase<ValutaEntity>(ctx);
            _sclsValasztas = new GlobalRepositoryBase<ValasztasEntity>(ctx);
        }

        /// <summary>
        /// Returns the Valasztasok
        /// </summary>
        private static IList<ValasztasEntity> _valasztasok;
        /// <summary>
        /// Returns the cached entity list itself, not a copy; a caller that adds or removes items
        /// changes what every later caller sees, and the list is never refreshed while the process
        /// runs.
        /// </summary>
        public IList<ValasztasEntity> ListValasztas()
        {
            if(_valasztasok == null)
            {
                _valasztasok = _sclsValasztas.GetAll();
            }
            return _valasztasok;
        }

        /// <summary>
        /// Get the sclsIdoablakok list.
        /// </summary>
        /// <returns>(HOMOLYTAB) idoablak.</returns>
        private static IList<sclsIdoablak> _sclsIdoablaks;
        /// <summary>
        /// On the first call every IdoablakEntity is mapped into a new sclsIdoablak and the mapped
        /// list is cached, so later calls skip both the query and the copying.
        /// </summary>
        public IList<sclsIdoablak> ListsclsIdoablakok()
        {
            if (_sclsIdoablaks == null)
            {
                IList<IdoablakEntity> list = _sclsIdoablak.GetAll();

                IList<sclsIdoablak> _sclsIdoablakok = new List<sclsIdoablak>();
                foreach (var entity in list)
                {
                    sclsIdoablak _sclsIdoablak = new sclsIdoablak();
                    // Copies intervallum, oraszam and soronkkezb into the matching s-prefixed
                    // properties; any other entity columns are not carried over.
                    _sclsIdoablak.sIntervallum = entity.intervallum;
                    _sclsIdoablak.sOraszam = entity.oraszam;
                    _sclsIdoablak.sSoronKKezb = entity.soronkkezb;
                    _sclsIdoablakok.Add(_sclsIdoablak);
                }
                _sclsIdoablaks = _sclsIdoablakok;
            }
            return _sclsIdoablaks;
        }

        /// <summary>
        /// Get the sclsHulladekok list.
        /// </summary>
        /// <returns> (HULLADEK) Hulladekok.</returns>
        public IList<sclsHulladek> ListsclsHulladekok()
        {
            // Not cached: each call queries all rows again and returns a new list, so changes in
            // the table show up on the next call.
            IList<HulladekEntity> list = _sclsHulladek.GetAll();

            IList<sclsHulladek> _sclsHulladekok = new List<sclsHulladek>();
            foreach (var entity in list)
            {
                sclsHulladek _sclsHulladek = new sclsHulladek();
                _sclsHulladek.sEWCKod = entity.ewckod;
                _sclsHulladek.sMegnevezes = entity.megnevezes;
                _sclsHulladek.sRovidNev = entity.rovidnev;
                _sclsHulladekok.Add(_sclsHulladek);
            }
            return _sclsHulladekok;
        }

        /// <summary>
        /// Get the sclsOrszagok list.
        /// </summary>
        /// <returns>(KULONORSZAG) Orszagok.</returns>
        public IList<sclsOrszag> ListsclsOrszagok()
        {
            // Not cached: reads every country row on each call and copies each of the ten fields
            // listed below into a fresh sclsOrszag.
            IList<OrszagEntity> list = _sclsOrszag.GetAll();

            IList<sclsOrszag> _sclsOrszagok = new List<sclsOrszag>();
            foreach (var entity in list)
            {
                sclsOrszag _sclsOrszag = new sclsOrszag();
                _sclsOrszag.sOrszId = entity.sOrszId;
                _sclsOrszag.sNev = entity.sNev;
                _sclsOrszag.sLevVszlt = entity.sLevVszlt;
                _sclsOrszag.sCsomVszlt = entity.sCsomVszlt;
                _sclsOrszag.sEMSVszlt = entity.sEMSVszlt;
                _sclsOrszag.sFaxVszlt = entity.sFaxVszlt;
                _sclsOrszag.sTavVszlt = entity.sTavVszlt;
                _sclsOrszag.sHivoKod = entity.sHivoKod;
                _sclsOrszag.bShengeni = entity.bShengeni;
                _sclsOrszag.sNevA = entity.sNevA;
               _sclsOrszagok.Add(_sclsOrszag);
            }
            return _sclsOrszagok;
        }

        /// <summary>
        /// Get the sclsValuta list.
        /// </summary>
        /// <returns>(VALUTANEM) Valuta.</returns>
        public IList<sclsValuta> ListsclsValutak()
        {
            // Not cached: each call rebuilds the currency list from a fresh read of all rows.
            IList<ValutaEntity> list = _sclsValuta.GetAll();

            IList<sclsValuta> _sclsValutak = new List<sclsValuta>();
            foreach (var entity in list)
            {
                sclsValuta _sclsValuta = new sclsValuta();
                _sclsValuta.sValutanemId = entity.sValutanemId;
                _sclsValuta.sNev = entity.sNev;
                _sclsValuta.sTipus = entity.sTipus;
                _sclsValuta.sJel = entity.sJel;
                _sclsValutak.Add(_sclsValuta);
            }
            return _sclsValutak;
        }

        /// <summary>
        /// Get the sclsValasztas list.
        /// </summary>
        /// <returns>(VALASZTAS) - Valasztas.</returns>
        public IList<sclsValasztas> ListsclsValasztasok()
        {
            // Reads the same repository as ListValasztas, but uncached and mapped into
            // sclsValasztas; changes show up here on the next call, while ListValasztas keeps its
            // first list.
            IList<ValasztasEntity> list = _sclsValasztas.GetAll();
            IList<sclsValasztas> _sclsValasztasok = new List<sclsValasztas>();
            
            foreach (var entity in list)
            {
                sclsValasztas _sclsValasztas = new sclsValasztas();
                _sclsValasztas.sLista = entity.sLista;
                _sclsValasztas.sKod = entity.sKod;
                _sclsValasztas.sNev = entity.sNev;
                _sclsValasztas.sRovNev = entity.sRovNev;
                _sclsValasztas.sParam = entity.sParam;
                _sclsValasztasok.Add(_sclsValasztas);
            }
            return _sclsValasztasok;
        }

        /// <summary>
        /// Get the sclsBOFelsorolasok list.
        /// </summary>
        /// <returns>(BOFELSOROL) Bizonylat Opciok.</returns>
        private static IList<sclsBOFelsorolasok> _boFelsorolasoks;
        public IList<sclsBOFelsorolasok> ListsclsBOFelsorolasok()
        {
            if (_boFelsorolasoks == null)
            {
                // The assignment inside the return stores the result in the static cache and
                // returns it in one step; the same pattern repeats in the cached getters below.
                return _boFelsorolasoks = _sclsBOFelsorolasok.GetAll();
            }
            return _boFelsorolasoks;
        }

        /// <summary>
        /// Get the sclsTipusXSzolg list.
        /// </summary>
        /// <returns>(TIPUSXSZOLG) XSZOLG.</returns>
        private static IList<sclsTipusXSzolg> _tipusXSzolgs;
        /// <summary>
        /// Cached in a static field like the other getters, so a list read once serves all
        /// instances until the process ends.
        /// </summary>
        public IList<sclsTipusXSzolg> ListsclsTipusXSzolg()
        {
            if (_tipusXSzolgs == null)
            {
                return _tipusXSzolgs = _sclsTipusXSzolg.GetAll();
            }
            return _tipusXSzolgs;
        }

        /// <summary>
        /// Get the Korzetszam list.
        /// </summary>
        /// <returns>(KORZETSZAM) </returns>
        private static  IList<sclsKorzetSzam> _korzetSzams;
        public IList<sclsKorzetSzam> ListKorzetSzam()
        {
            if (_korzetSzams == null)
            {
                return _korzetSzams = _sclsKorzetSzam.GetAll();
            }
            return _korzetSzams;
        }

        /// <summary>
        /// Get the IRSZAM list.
        /// </summary>
        /// <returns>(IRSZAM) IRSZAM.</returns>
        private static IList<IrszamEntity> _irszamEntitys;
        /// <summary>
        /// The cached postal code list is returned as loaded, as entities with no mapping step.
        /// </summary>
        public IList<IrszamEntity> ListIrszam()
        {
            if (_irszamEntitys == null)
            {
                return _irszamEntitys = _irszamEntity.GetAll();
            }
            return _irszamEntitys;
        }

        /// <summary>
        /// Get the sclsPostaiTermek list.
        /// </summary>
        /// <returns>sclsPostaiTermek.</returns>
        private static IList<sclsPostaiTermek> _postaiTermeks;
        public IList<sclsPostaiTermek> ListsclsPostaiTermek()
        {
            if (_postaiTermeks == null)
            {
                return _postaiTermeks = _sclsPostaiTermek.GetAll();
            }
            return _postaiTermeks;
        }

        /// <summary>
        /// Get the sclsKulonSzolg list.
        /// </summary>
        /// <returns>(KULSZOLG) sclsKulonSzolg.</returns>
        private static  IList<sclsKulonSzolg> _kulonSzolgs;
        public IList<sclsKulonSzolg> ListsclsKulonSzolg()
        {
            if (_kulonSzolgs == null)
            {
                return _kulonSzolgs = _sclsKulonSzolg.GetAll();
            }
            return _kulonSzolgs;
        }

        /// <summary>
        /// Get the sclsSzolgaltatas list.
        /// </summary>
        /// <returns>(SZOLGALTATAS) sclsSzolgaltatas.</returns>
        private static  IList<sclsSzolgaltatas> _sclsSzolgaltatases;
        public IList<sclsSzolgaltatas> ListsclsSzolgaltatas()
        {
            if (_sclsSzolgaltatases == null)
            {
                return _sclsSzolgaltatases = _sclsSzolgaltatas.GetAll();
            }
            return _sclsSzolgaltatases;
        }

        /// <summary>
        /// Get the sclsSzolgValtozat list.
        /// </summary>
        /// <returns>(SZOLGVALTOZAT) sclsSzolgValtozat.</returns>
        private static  IList<sclsSzolgValtozat> _sclsSzolgValtozats;
        public IList<sclsSzolgValtozat> ListsclsSzolgValtozat()
        {
            if (_sclsSzolgValtozats == null)
            {
                return _sclsSzolgValtozats = _sclsSzolgValtozat.GetAll();
            }
            return _sclsSzolgValtozats;
        }

        /// <summary>
        /// Get the sclsBOFelsorolasok list. (MERETNET)
        /// </summary>
        /// <returns>(BOFELSOROL) Bizonylat Opciok.</returns>
        private static IList<sclsBOFelsorolasok> _boMeretekBoFelsorolasoks;
        /// <summary>
        /// Uses its own cache separate from ListsclsBOFelsorolasok, so the filtered and unfiltered
        /// lists are loaded and frozen independently.
        /// </summary>
        public IList<sclsBOFelsorolasok> ListMeretekSclsBOFelsorolasok()
        {
            if (_boMeretekBoFelsorolasoks == null)
            {
                // Keeps only rows whose sLista equals MERETNET exactly; rows with any other list
                // code are excluded.
                return _boMeretekBoFelsorolasoks = _sclsBOFelsorolasok.GetAll(x => x.sLista.Equals("MERETNET"));
            }
            return _boMeretekBoFelsorolasoks;
        }

    }
}
