/*
 * Wraps a MegallapodasEntity and adds fee and service data that is valid on one examined date,
 * VizsgaltDatum. Simple properties read and write the wrapped entity directly. Each fee and
 * parameter table is fetched on first read through its own UnitOfWorkLocalDb and then kept for the
 * life of the object. Several yes/no properties are derived from the special-service fee list and
 * cached as well. ErtelmezettKezbhelyek combines the base fee list with a list of service codes.
 * Repo must be assigned before LoadFelvevohelyek is called.
 */
namespace Cimiratkitolto.Logic
{
    using Cimiratkitolto.DataRepository;
    using Cimiratkitolto.Model;
    using ClsStr1;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel.DataAnnotations;
    using System.Linq;

    public class Megallapodas
    {
        #region Private fields

        /// <summary>
        /// The wrapped record; LoadEntity makes sure it is never null, so the pass-through
        /// properties read it without checks.
        /// </summary>
        private MegallapodasEntity _entity;
        /// <summary>
        /// Cached flags where null means not yet computed; they are filled on first read from
        /// KulonszolgDijak and never reset.
        /// </summary>
        private bool? _isInverzIgenybeVeheto;
        private bool? _isCsereIgenybeVeheto;
        private bool? _isKezpenzesUtanvetelEngedelyzve;
        private bool? _isLehivasosIgenbeveheto;

        /// <summary>
        /// Cached lists from the local database. Each stays null until its property is first read
        /// and is not refreshed afterwards, so a later change of VizsgaltDatum or Azonosito does
        /// not reload them.
        /// </summary>
        private IList<SzamlaszamEntity> _szamlaszamok;
        private ICollection<sclsKulonszolgDij> _sclsKulonszolgDijs;
        private ICollection<sclsAlapszolgDij> _sclsAlapszolgDijs;
        private ICollection<sclsSzorzosDij> _sclsSzorzosDijs;
        private ICollection<sclsLepcsosDij> _sclsLepcsosDijs;
        private ICollection<sclsSzolgFelt> _sclsSzolgFelts;
        private ICollection<sclsSzolgParam> _sclsSzolgParams;
        private ICollection<sclsAFAKulcs> _sclsAfaKulcss;

        /// <summary>
        /// Both arguments are optional: a null entity becomes a new empty MegallapodasEntity and a
        /// null date becomes today. Only the date part is kept, so 14:30 on a given day is stored
        /// as midnight of that day, and table lookups compare whole days.
        /// </summary>
        public Megallapodas(MegallapodasEntity pEntity = null, DateTime? pVizsgaltDatum = null)
        {
            if (pVizsgaltDatum == null)
            {
                VizsgaltDatum = DateTime.Now.Date;
            }
            else
            {
                VizsgaltDatum = pVizsgaltDatum.Value.Date;
            }

            LoadEntity(pEntity);
        }

        /// <summary>
        /// Held on this object itself, not on the wrapped entity.
        /// </summary>
        virtual public ICollection<FeladojegyzekEntity> Feladojegyzekek { get; set; }

        #endregion Private fields

        #region Public properties

        public long Id { get { return _entity.Id; } }

        public string Azonosito
        {
            get { return _entity.Azonosito; }
            set { _entity.Azonosito = value; }
        }

        /// <summary>
        /// Used only by LoadFelvevohelyek; nothing here assigns it, so the caller must set it
        /// first.
        /// </summary>
        public IFeladojegyzekRepository Repo { get; set; }

        public bool IsExtra
        {
            get { return _entity.IsExtra; }
            set { _entity.IsExtra = value; }
        }

        public DateTime VizsgaltDatum { get; set; }

        public bool IsBarholFelveheto
        {
            get { return _entity.IsBarholFelveheto; }
            set { _entity.IsBarholFelveheto = value; }
        }

        public bool Postaszolgalati { get { return _entity.IsPostaszolgalati; } }

        public IList<SzamlaszamEntity> Szamlaszamok
        {
            get
            {
                // Loads the SzamlaszamEntity list only when the special-service fees contain a
                // K_UVT entry of document type UV_AT whose sMegallFuggo holds neither "2" nor "9".
                // Otherwise it returns null, and the check is repeated on every read until a list
                // is loaded. SzamlaszamManager keeps its own static copy, so every instance gets
                // the same list.
                if (_szamlaszamok == null && KulonszolgDijak != null
                    && KulonszolgDijak.FirstOrDefault(k => k.sSzolg == "K_UVT" && k.sBizTipus == "UV_AT"
                    && !k.sMegallFuggo.Contains("2") && !k.sMegallFuggo.Contains("9")) != null)
                {
                    using (var szamlaszamManager = new SzamlaszamManager())
                    {
                        _szamlaszamok = szamlaszamManager.ListSzamlaszamok();
                    }
                }
                return _szamlaszamok;
            }
        }

        public bool IsKezpenzesUtanvetelEngedelyzve
        {
            get
            {
                // Computed once: true only when a K_UVT entry of document type UV_KP exists whose
                // sMegallFuggo holds neither "2" nor "9". A null fee list yields false, and that
                // false is kept.
                if (_isKezpenzesUtanvetelEngedelyzve == null)
                {
                    if (KulonszolgDijak != null && KulonszolgDijak.FirstOrDefault(k => k.sSzolg == "K_UVT" && k.sBizTipus == "UV_KP"
                    && !k.sMegallFuggo.Contains("2") && !k.sMegallFuggo.Contains("9")) != null)
                    {
                        _isKezpenzesUtanvetelEngedelyzve = true;
                    }
                    else
                    {
                        _isKezpenzesUtanvetelEngedelyzve = false;
                    }
                }

                return _isKezpenzesUtanvetelEngedelyzve.Value;
            }
        }

        public ICollection<FelvevohelyEntity> Felvevohelyek
        {
            get { return _entity.Felvevohelyek; }
            set { _entity.Felvevohelyek = value; }
        }

        #endregion Public properties

        #region Public methods

        public ICollection<sclsKulonszolgDij> KulonszolgDijak
        {
            get
            {
                // The first read opens a local unit of work and asks for the special-service table
                // valid on VizsgaltDatum for this Azonosito. A null result is not cached, so the
                // query runs again on the next read.
                if (_sclsKulonszolgDijs == null)
                {
                    using (var unitOfWork = new UnitOfWorkLocalDb())
                    {
                        IFeladojegyzekRepository repo = unitOfWork.JegyzekRepo;
                        _sclsKulonszolgDijs = repo.GetErvenyesDijTorzs<sclsKulonszolgDij>(TorzsadatVerzioTipus.KulonszolgDij, VizsgaltDatum, Azonosito);
                    }
                }

                return _sclsKulonszolgDijs;
            }
        }

        public ICollection<sclsAlapszolgDij> AlapszolgDijak
        {
            get
            {
                // Same lazy pattern as KulonszolgDijak, also filtered by Azonosito.
                if (_sclsAlapszolgDijs == null)
                {
                    using (var unitOfWork = new UnitOfWorkLocalDb())
                    {
                        IFeladojegyzekRepository repo = unitOfWork.JegyzekRepo;
                        _sclsAlapszolgDijs = repo.GetErvenyesDijTorzs<sclsAlapszolgDij>(TorzsadatVerzioTipus.AlapszolgDij, VizsgaltDatum, Azonosito);
                    }
                }

                return _sclsAlapszolgDijs;
            }
        }

        public ICollection<sclsSzorzosDij> SzorzosDijak
        {
            get
            {
                // Loaded and cached like KulonszolgDijak, also filtered by Azonosito.
                if (_sclsSzorzosDijs == null)
                {
                    using (var unitOfWork = new UnitOfWorkLocalDb())
                    {
                        IFeladojegyzekRepository repo = unitOfWork.JegyzekRepo;
                        _sclsSzorzosDijs = repo.GetErvenyesDijTorzs<sclsSzorzosDij>(TorzsadatVerzioTipus.SzorzosDij, VizsgaltDatum, Azonosito);
                    }
                }

                return _sclsSzorzosDijs;
            }
        }

        public ICollection<sclsLepcsosDij> LepcsosDijak
        {
            get
            {
                // Loaded and cached like KulonszolgDijak, also filtered by Azonosito.
                if (_sclsLepcsosDijs == null)
                {
                    using (var unitOfWork = new UnitOfWorkLocalDb())
                    {
                        IFeladojegyzekRepository repo = unitOfWork.JegyzekRepo;
                        _sclsLepcsosDijs = repo.GetErvenyesDijTorzs<sclsLepcsosDij>(TorzsadatVerzioTipus.LepcsosDij, VizsgaltDatum, Azonosito);
                    }
                }

                return _sclsLepcsosDijs;
            }
        }

        public ICollection<sclsSzolgFelt> SzolgFelt
        {
            get
            {
                if (_sclsSzolgFelts == null)
                {
                    using (var unitOfWork = new UnitOfWorkLocalDb())
                    {
                        IFeladojegyzekRepository repo = unitOfWork.JegyzekRepo;
                        // Unlike the fee tables, this lookup passes only the date, not Azonosito.
                        _sclsSzolgFelts = repo.GetErvenyesDijTorzs<sclsSzolgFelt>(TorzsadatVerzioTipus.SzolgFelt, VizsgaltDatum);
                    }
                }

                return _sclsSzolgFelts;
            }
        }

        public ICollection<sclsSzolgParam> SzolgParams
        {
            get
            {
                if (_sclsSzolgParams == null)
                {
                    using (UnitOfWorkLocalDb unitOfWork = new UnitOfWorkLocalDb())
                    {
                        IFeladojegyzekRepository repo = unitOfWork.JegyzekRepo;
                        // Looked up by date only, like SzolgFelt.
                        _sclsSzolgParams = repo.GetErvenyesDijTorzs<sclsSzolgParam>(TorzsadatVerzioTipus.SzolgParam, VizsgaltDatum);
                    }
                }

                return _sclsSzolgParams;
            }
        }

        public ICollection<sclsAFAKulcs> AFAKulcsok
        {
            get
            {
                if (_sclsAfaKulcss == null)
                {
                    using (UnitOfWorkLocalDb unitOfWork = new UnitOfWorkLocalDb())
                    {
                        IFeladojegyzekRepository repo = unitOfWork.JegyzekRepo;
                        // Looked up by date only, like SzolgFelt.
                        _sclsAfaKulcss = repo.GetErvenyesDijTorzs<sclsAFAKulcs>(TorzsadatVerzioTipus.AfaKulcs, VizsgaltDatum);
                    }
                }

                return _sclsAfaKulcss;
            }
        }

        public bool IsKulfoldiAdoalany { get; set; }

        public bool IsLehivasIgenybeveheto
        {
            get
            {
                // While KulonszolgDijak is null the flag stays null and false is returned, so the
                // check is retried on the next read; once the list exists the result is cached.
                // The flag is true when at least one entry whose upper-cased sSzolg equals K_LEH
                // has an sMegallFuggo containing '0' or '1'.
                if (_isLehivasosIgenbeveheto == null && KulonszolgDijak != null)
                {
                    var dijak = KulonszolgDijak.Where(x => x.sSzolg.ToUpper().Equals("K_LEH"));
                    _isLehivasosIgenbeveheto = dijak.Any() && dijak.FirstOrDefault(d => (d.sMegallFuggo.Contains('0') || d.sMegallFuggo.Contains('1'))) != null;
                }

                return (_isLehivasosIgenbeveheto == null) ? false : _isLehivasosIgenbeveheto.Value;
            }
        }

        public bool IsInverzIgenybeveheto
        {
            get
            {
                // Same rule as IsLehivasIgenybeveheto, for entries whose sSzolg is K_INV.
                if (_isInverzIgenybeVeheto == null && KulonszolgDijak != null)
                {
                    var dijak = KulonszolgDijak.Where(x => x.sSzolg.ToUpper().Equals("K_INV"));
                    _isInverzIgenybeVeheto = dijak.Any() && dijak.FirstOrDefault(d => (d.sMegallFuggo.Contains('0') || d.sMegallFuggo.Contains('1'))) != null;
                }

                return (_isInverzIgenybeVeheto == null) ? false : _isInverzIgenybeVeheto.Value;
            }
        }

        public bool IsCsereIgenybeveheto
        {
            get
            {
                // Same rule as IsLehivasIgenybeveheto, for entries whose sSzolg is K_CSE.
                if (_isCsereIgenybeVeheto == null && KulonszolgDijak != null)
                {
                    var dijak = KulonszolgDijak.Where(x => x.sSzolg.ToUpper().Equals("K_CSE"));
                    _isCsereIgenybeVeheto = dijak.Any() && dijak.FirstOrDefault(d => (d.sMegallFuggo.Contains('0') || d.sMegallFuggo.Contains('1'))) != null;
                }

                return (_isCsereIgenybeVeheto == null) ? false : _isCsereIgenybeVeheto.Value;
            }
        }

        /// <summary>
        /// Reading this can trigger the lazy load of up to four tables. It stops at the first one
        /// that is not null, in the order written.
        /// </summary>
        public bool VanDijAdat { get { return AlapszolgDijak != null || KulonszolgDijak != null || SzorzosDijak != null || LepcsosDijak != null; } }

        public bool IsPostaszolgalati
        {
            get
            {
                // Checks prefixes only: the logged-in user's Azonosito must start with "99999" and
                // this agreement's Azonosito must start with "9999". This is separate from
                // Postaszolgalati, which reads the stored flag.
                return FelhasznaloEntity.AktualisFelhasznalo.Azonosito.StartsWith("99999") && Azonosito.StartsWith("9999");
            }
        }

        public IEnumerable<string> ErtelmezettKezbhelyek(List<string> lehetsegesAlapszolgalatasok)
        {
            List<string> lehetsegesSzolgCsopKodok;
            // With no input, the group code defaults to A_175. Otherwise only codes that start
            // with A_17 and are exactly nine characters long count; they are cut to their first
            // five characters and made distinct. For example, A_1751234 and A_1759999 both give
            // A_175, while a bare A_175 is dropped. If nothing matches, no sKezbHely values are
            // returned.
            if (lehetsegesAlapszolgalatasok == null || lehetsegesAlapszolgalatasok.Count == 0)
                lehetsegesSzolgCsopKodok = new List<string> { "A_175" };
            else
                lehetsegesSzolgCsopKodok = (from s in lehetsegesAlapszolgalatasok where s.StartsWith("A_17") && s.Length == 9 select s.Substring(0, 5))
                .GroupBy(s => s).Select(g => g.Key).ToList();

            List<string> kezbhelyek = new List<string>();

            // Takes the distinct sKezbHely values of base fees whose sSzolg begins with one of
            // those five-character codes. Every sSzolg needs at least five characters for
            // Substring to succeed.
            var temp = AlapszolgDijak
                .Where(a => lehetsegesSzolgCsopKodok.Contains(a.sSzolg.Substring(0, 5)))
                .GroupBy(a => a.sKezbHely)
                .Select(g => g.Key);

            kezbhelyek.AddRange(temp);

            // RA is kept only when IsExtra is set; the values are already distinct, so a single
            // Remove drops it entirely.
            if (kezbhelyek.Contains("RA") && !IsExtra)
            {
                kezbhelyek.Remove("RA");
            }

            return kezbhelyek;
        }

        public MegallapodasEntity GetEntity()
        {
            // Returns the same instance the setters write to, not a copy.
            return _entity;
        }

        #endregion Public methods

        #region Private methods

        private void LoadEntity(MegallapodasEntity pEntity)
        {
            _entity = pEntity ?? new MegallapodasEntity();
        }

        public void LoadFeladok()
        {
        }

        public void LoadFelvevohelyek()
        {
            // Passes the wrapped entity itself to Repo.
            Repo.LoadFelvevohelyek(_entity);
        }

        #endregion Private methods
    }
}
