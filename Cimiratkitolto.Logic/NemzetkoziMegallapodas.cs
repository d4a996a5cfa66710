/*
 * Wraps a NemzetkoziMegallapodasEntity and exposes its fields, plus fee and service tables that
 * are valid on VizsgaltDatum. Each table property loads on first read through its own short-lived
 * UnitOfWorkLocalDb and stays cached on the instance. Flags such as
 * IsKezpenzesUtanvetelEngedelyzve, IsLehivasIgenybeveheto and IsInverzIgenybeveheto are derived
 * from the KulonszolgDijak rows and kept in nullable fields. ErtelmezettKezbhelyek picks sKezbHely
 * values out of AlapszolgDijak. GetUtanvetelValutanemByOrszag picks a currency code out of
 * SzolgFelt.
 */
using Cimiratkitolto.DataRepository;
using Cimiratkitolto.Model;
using ClsStr1;
using ZallaZa;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Cimiratkitolto.Logic
{
    public class NemzetkoziMegallapodas
    {
        private NemzetkoziMegallapodasEntity _entity;

        /// <summary>
        /// Null means not yet computed. Once a value is stored, later reads return it without
        /// looking at the fee rows again.
        /// </summary>
        private bool? _isInverzIgenybeVeheto;
        private bool? _isKezpenzesUtanvetelEngedelyzve;
        private bool? _isLehivasosIgenbeveheto;

        /// <summary>
        /// Stays null unless a matching K_UVT row was found, so a getter that finds none checks
        /// again on every read.
        /// </summary>
        private IList<SzamlaszamEntity> _szamlaszamok;

        /// <summary>
        /// Each table is null until its first successful load. If the repository returns null, the
        /// next read queries again.
        /// </summary>
        private ICollection<sclsKulonszolgDij> _sclsKulonszolgDijs;
        private ICollection<sclsAlapszolgDij> _sclsAlapszolgDijs;
        private ICollection<sclsSzorzosDij> _sclsSzorzosDijs;
        private ICollection<sclsLepcsosDij> _sclsLepcsosDijs;
        private ICollection<sclsSzolgFelt> _sclsSzolgFelts;
        private ICollection<sclsSzolgParam> _sclsSzolgParams;
        private ICollection<sclsAFAKulcs> _sclsAfaKulcss;

        /// <summary>
        /// The date is truncated to midnight, for example 14:30 on a day becomes 00:00 of that day.
        /// A null entity is replaced by a new empty one, so the pass-through properties never read
        /// from null.
        /// </summary>
        public NemzetkoziMegallapodas(NemzetkoziMegallapodasEntity pEntity = null, DateTime? pVizsgaltDatum = null)
        {

            if (!pVizsgaltDatum.HasValue)
                VizsgaltDatum = DateTime.Now.Date;
            else
                VizsgaltDatum = pVizsgaltDatum.Value.Date;

            this.LoadEntity(pEntity);
        }

        #region Property

        public virtual ICollection<NemzetkoziFeladojegyzekEntity> Feladojegyzekek { get; set; }

        public long Id
        {
            get { return _entity.Id; }
        }
        public string Azonosito
        {
            get
            {
                return _entity.Azonosito;
            }
            set
            {
                _entity.Azonosito = value;
            }
        }

        /// <summary>
        /// Not set by the constructor; it must be assigned before LoadFelvevohelyek is called.
        /// </summary>
        public INemzetkoziFeladojegyzekRepository Repo
        {
            get;
            set;
        }

        public bool IsExtra
        {
            get { return _entity.IsExtra; }
            set { _entity.IsExtra = value; }
        }

        /// <summary>
        /// Used as the validity key only when a table first loads. Changing it afterwards does not
        /// refresh tables that are already cached.
        /// </summary>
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
                // Loads the account list only when KulonszolgDijak holds a K_UVT row of type
                // UV_AT. Each row's sMegallFuggo must be non-null, because Contains is called on
                // it. A row whose sMegallFuggo contains "2" or "9" is ignored.
                if (_szamlaszamok == null && KulonszolgDijak != null)
                {
                    var kapasSzolg = KulonszolgDijak.FirstOrDefault(k => k.sSzolg == "K_UVT" && k.sBizTipus == "UV_AT" &&
                    !(k.sMegallFuggo.Contains("2") || k.sMegallFuggo.Contains("9")));

                    if (kapasSzolg != null)
                    {
                        using (var repoSzamlaszammanager = new SzamlaszamManager())
                        {
                            _szamlaszamok = repoSzamlaszammanager.ListSzamlaszamok(false);
                        }
                    }
                }
                return _szamlaszamok;
            }
        }

        public bool IsKezpenzesUtanvetelEngedelyzve
        {
            get
            {
                // Caches false when KulonszolgDijak is null. It needs a K_UVT row of type UV_KP
                // whose sMegallFuggo contains neither "2" nor "9". For example, "01" gives true
                // and "29" gives false.
                if (!_isKezpenzesUtanvetelEngedelyzve.HasValue)
                {
                    if (KulonszolgDijak != null)
                    {
                        var kapasSzolg = KulonszolgDijak.FirstOrDefault(k => k.sSzolg == "K_UVT" && k.sBizTipus == "UV_KP" &&
                        !(k.sMegallFuggo.Contains("2") || k.sMegallFuggo.Contains("9")));

                        if (kapasSzolg != null)
                        {
                            _isKezpenzesUtanvetelEngedelyzve = true;
                        }
                        else
                        {
                            _isKezpenzesUtanvetelEngedelyzve = false;
                        }
                    }
                    else
                    {
                        _isKezpenzesUtanvetelEngedelyzve = false;
                    }

                }
                return _isKezpenzesUtanvetelEngedelyzve.Value;

            }
        }

        public ICollection<NemzetkoziFelvevohelyEntity> Felvevohelyek
        {
            get { return _entity.Felvevohelyek; }
            set { _entity.Felvevohelyek = value; }
        }

        public ICollection<sclsKulonszolgDij> KulonszolgDijak
        {
            get
            {
                // The using block disposes the unit of work right after the query, so the rows are
                // held only in this field.
                if (_sclsKulonszolgDijs == null)
                {
                    using (var uow = new UnitOfWorkLocalDb())
                    {
                        var repo = uow.NemzetkoziJegyzekRepo;
                        // The fee tables are filtered by this agreement's Azonosito. SzolgFelt,
                        // SzolgParams and AFAKulcsok pass null instead.
                        _sclsKulonszolgDijs = repo.GetErvenyesDijTorzs<sclsKulonszolgDij>(TorzsadatVerzioTipus.KulonszolgDij, VizsgaltDatum, this.Azonosito);
                    }
                }
                return _sclsKulonszolgDijs;
            }
        }

        public ICollection<sclsAlapszolgDij> AlapszolgDijak
        {
            get
            {
                if (_sclsAlapszolgDijs == null)
                {
                    using (var uow = new UnitOfWorkLocalDb())
                    {
                        var repo = uow.NemzetkoziJegyzekRepo;
                        _sclsAlapszolgDijs = repo.GetErvenyesDijTorzs<sclsAlapszolgDij>(TorzsadatVerzioTipus.AlapszolgDij, VizsgaltDatum, this.Azonosito);
                    }
                }
                return _sclsAlapszolgDijs;
            }

        }

        public ICollection<sclsSzorzosDij> SzorzosDijak
        {
            get
            {
                if (_sclsSzorzosDijs == null)
                {
                    using (var uow = new UnitOfWorkLocalDb())
                    {
                        var repo = uow.NemzetkoziJegyzekRepo;
                        _sclsSzorzosDijs = repo.GetErvenyesDijTorzs<sclsSzorzosDij>(TorzsadatVerzioTipus.SzorzosDij, VizsgaltDatum, this.Azonosito);
                    }
                }
                return _sclsSzorzosDijs;
            }

        }

        public ICollection<sclsLepcsosDij> LepcsosDijak
        {
            get
            {
                if (_sclsLepcsosDijs == null)
                {
                    using (var uow = new UnitOfWorkLocalDb())
                    {
                        var repo = uow.NemzetkoziJegyzekRepo;
                        _sclsLepcsosDijs = repo.GetErvenyesDijTorzs<sclsLepcsosDij>(TorzsadatVerzioTipus.LepcsosDij, VizsgaltDatum, this.Azonosito);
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
                    using (var uow = new UnitOfWorkLocalDb())
                    {
                        var repo = uow.NemzetkoziJegyzekRepo;
                        _sclsSzolgFelts = repo.GetErvenyesDijTorzs<sclsSzolgFelt>(TorzsadatVerzioTipus.SzolgFelt, VizsgaltDatum, null);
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
                    using (var uow = new UnitOfWorkLocalDb())
                    {
                        var repo = uow.NemzetkoziJegyzekRepo;
                        _sclsSzolgParams = repo.GetErvenyesDijTorzs<sclsSzolgParam>(TorzsadatVerzioTipus.SzolgParam, VizsgaltDatum, null);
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
                    using (var uow = new UnitOfWorkLocalDb())
                    {
                        var repo = uow.NemzetkoziJegyzekRepo;
                        _sclsAfaKulcss = repo.GetErvenyesDijTorzs<sclsAFAKulcs>(TorzsadatVerzioTipus.AfaKulcs, VizsgaltDatum, null);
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
                // The sSzolg match ignores case through ToUpper, while the K_UVT checks above
                // compare exactly. When KulonszolgDijak is null, nothing is cached and false is
                // returned.
                if (!_isLehivasosIgenbeveheto.HasValue && KulonszolgDijak != null)
                {
                    // True only when a K_LEH row has 0 or 1 in sMegallFuggo; the Any check adds
                    // nothing beyond that.
                    var lehivas = KulonszolgDijak.Where(x => x.sSzolg.ToUpper().Equals("K_LEH"));
                    _isLehivasosIgenbeveheto = lehivas.Any() && lehivas.FirstOrDefault(d => d.sMegallFuggo.Contains('0') || d.sMegallFuggo.Contains('1')) != null;
                }
                return _isLehivasosIgenbeveheto ?? false;
            }
        }

        public bool IsInverzIgenybeveheto
        {
            get
            {
                if (!_isInverzIgenybeVeheto.HasValue && KulonszolgDijak != null)
                {
                    // Same rule as IsLehivasIgenybeveheto, but for K_INV rows. It is true only if
                    // such a row has '0' or '1' in sMegallFuggo.
                    var inverz = KulonszolgDijak.Where(x => x.sSzolg.ToUpper().Equals("K_INV"));

                    _isInverzIgenybeVeheto = inverz.Any() && inverz.FirstOrDefault(d => d.sMegallFuggo.Contains('0') || d.sMegallFuggo.Contains('1')) != null;
                }
                return _isInverzIgenybeVeheto ?? false;
            }
        }

        public bool VanDijAdat
        {
            get
            {
                // Stops at the first non-null table, so a read may trigger between one and four
                // loads.
                return AlapszolgDijak != null || KulonszolgDijak != null || SzorzosDijak != null || LepcsosDijak != null;
            }
        }

        public bool IsPostaszolgalati
        {
            get
            {
                // Computed from the current user's Azonosito prefix and this agreement's Azonosito
                // prefix. Postaszolgalati, by contrast, only reads the stored entity flag.
                return FelhasznaloEntity.AktualisFelhasznalo.Azonosito.StartsWith("99999") && this.Azonosito.StartsWith("9999");
            }
        }
        #endregion

        #region Functions

        /// <summary>
        /// Example: the input ["A_1751234", "A_1759999", "A_1760000", "B_1"] keeps the three
        /// nine-character A_17 codes and reduces them to the prefixes "A_175" and "A_176". The
        /// AlapszolgDijak rows whose sSzolg starts with either prefix then supply their distinct
        /// sKezbHely values.
        /// </summary>
        public IEnumerable<string> ErtelmezettKezbhelyek(List<string> lehetsegesAlapszolgalatasok)
        {
            List<string> lehetsegesSzolgCsopKodok;
            if (lehetsegesAlapszolgalatasok == null || lehetsegesAlapszolgalatasok.Count == 0)
            {
                // if empty
                // az alapmegállapodás csak "A_175:elsődleges" kódot adta vissza - ilyen kezdetű szolgálatokban gondolkodunk csak
                lehetsegesSzolgCsopKodok = new List<string> { "A_175" };
            }
            else
            {
                // az elsődleges szolgálatokat 5 karakteres csopkódokra bontjuk, azon 9 karakterteshosszúakat visszük tovább
                lehetsegesSzolgCsopKodok = lehetsegesAlapszolgalatasok
                                .Where(s => s.StartsWith("A_17") && s.Length == 9)
                                .GroupBy(s => s.Substring(0, 5))
                                .Select(g => g.Key)
                                .ToList();
            }
            List<string> szolgak = new List<string>();

            // Every sSzolg must have at least five characters, because Substring(0, 5) is taken.
            // GroupBy leaves each sKezbHely only once.
            var szolgNevek = AlapszolgDijak.Where(a => lehetsegesSzolgCsopKodok.Contains(a.sSzolg.Substring(0, 5))).GroupBy(a => a.sKezbHely).Select(g => g.Key);

            szolgak.AddRange(szolgNevek);

            // The keys are distinct, so a single Remove is enough to take out "RA" entirely when
            // IsExtra is false.
            if (szolgak.Contains("RA") && !IsExtra)
            {
                szolgak.Remove("RA");
            }
            return szolgak;
        }


        public NemzetkoziMegallapodasEntity GetEntity()
        {
            return this._entity;
        }

        private void LoadEntity(NemzetkoziMegallapodasEntity pEntity)
        {
            _entity = pEntity != null ? pEntity : new NemzetkoziMegallapodasEntity();
        }

        public void LoadFeladok()
        {

        }

        public void LoadFelvevohelyek()
        {
            // Repo fills the Felvevohelyek of the wrapped entity in place.
            Repo.LoadFelvevohelyek(_entity);
        }

        /// <summary>
        /// Returns an empty string when kuldemenyTipus is empty or no SzolgFelt row fits. Example:
        /// with kuldemenyTipus "A_1751234", a K_UVT row whose sSzolgCsopKod is "A_175", sRelacio is
        /// "K", sOrszag equals orszag and sFKod1 is "EUR" yields "EUR".
        /// </summary>
        internal string GetUtanvetelValutanemByOrszag(string orszag, string kuldemenyTipus)
        {
            if (string.IsNullOrEmpty(kuldemenyTipus)) return "";
            var szolgParam =
            SzolgFelt.Where(sz =>
            {
                // IndexOf equal to 0 means kuldemenyTipus starts with sSzolgCsopKod. An empty
                // sSzolgCsopKod therefore matches any type. Rows whose sRelacio is neither "K" nor
                // empty are skipped.
                if (sz.sSzolg == "K_UVT" && kuldemenyTipus.IndexOf(sz.sSzolgCsopKod) == 0)
                {
                    if (sz.sRelacio == "K" || sz.sRelacio == "")
                    {
                        return sz.sOrszag == orszag;
                    }
                }
                return false;
            }).FirstOrDefault();
            if (szolgParam == null) return "";
            // The marker value "def" is turned into "HUF"; any other sFKod1 is returned as stored.
            if (szolgParam.sFKod1 == "def")
            {
                return "HUF";
            }
            return szolgParam.sFKod1;

        }
        #endregion
    }
}
