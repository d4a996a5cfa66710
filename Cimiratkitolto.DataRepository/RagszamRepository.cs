/*
 * Manages ranges of consecutive ragszám numbers per category in the local database. A range read
 * from master data first goes through CheckNewRagszamTartomany, which picks one of three outcomes:
 * update the validity of an identical range, reject it as overlapping, or ask for an insert, which
 * Add then performs. Active ranges have numbers left and a validity that covers the current
 * moment, and they are ordered by expiry. These active ranges feed the current-range lookup, the
 * free and total counts, and the refill check. GetRagszamHistory does not use the repositories: it
 * reads the current user's SQLite file with raw SQL.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Cimiratkitolto.Model;
using System.Data.SQLite;


namespace Cimiratkitolto.DataRepository
{
    public class RagszamRepository : IRagszamRepository 
    {
        private readonly LocalRepositoryBase<RagszamEntity> _RagszamRepo;
        private LocalRepositoryBase<BeallitasokEntity> _BeallitasokRepo;
        private LocalRepositoryBase<IrasvedettAdatEntity> _IrasvedettAdatRepo; 
        private LocalRepositoryBase<TorzsadatVerziokEntity> _TorzsadatRepo;
        private ILocalDbContextHandle _ctx;
        /// <summary>
        /// Each row is a range with the load date of its IrasvedettAdat record and the overlap of
        /// its own validity with its version's validity, taking the later start and the earlier
        /// end. Both joins are outer. A range with no version fails both comparisons, so it keeps
        /// its own dates and gets a null load date. Rows are sorted by load date, then start, then
        /// end.
        /// </summary>
        private readonly string cRagszamHistrorySelect
            = "SELECT i.Betoltesdatuma, (case when t.ervtol > r.ervtol then t.ervtol else r.ervtol end) ervtol, (case when t.ervig < r.ervig then t.ervig else r.ervig end) ervig " +
              ", r.kezdo , r.zaro , r.Kategoria FROM ragszamok r left outer join Torzsadatverziok t on (r.Torzsadatverzioid = t.id) left outer join IrasvedettAdat i on (t.IrasvedettAdatId = i.Id) order by 1,2,3";

        #region Konstruktor

        public RagszamRepository(ILocalDbContextHandle pCtx)
        {
            _ctx = pCtx;
            _RagszamRepo = new LocalRepositoryBase<RagszamEntity>(pCtx);
            _BeallitasokRepo = new LocalRepositoryBase<BeallitasokEntity>(pCtx);
            _TorzsadatRepo = new LocalRepositoryBase<TorzsadatVerziokEntity>(pCtx);
            _IrasvedettAdatRepo = new LocalRepositoryBase<IrasvedettAdatEntity>(pCtx);
        }

        #endregion Konstruktor
        /// <summary>
        /// Beszúrás
        /// </summary>
        public void Add(RagszamEntity entity)
        {
            _RagszamRepo.Insert(entity);
        }

        public void RagszamTartomanyokLezarasa()
        {
            // Setting Utolso to Zaro marks every stored range as used up, so
            // CollectAktivRagszamok, which requires Utolso < Zaro, stops returning any of them.
            var lsRagszamok = _RagszamRepo.GetAll().ToList();
            foreach (var lsRagszam in lsRagszamok)
            {
                lsRagszam.Utolso = lsRagszam.Zaro;
            }
        }

        /// <summary>
        /// The three flags are cleared first and at most one is set. bUpdated means an identical
        /// range got new dates, bHibas means an overlap, and bMustInsert means the range is new.
        /// With all three false, an identical range already exists with the same dates.
        /// </summary>
        public void  CheckNewRagszamTartomany(ref bool bMustInsert, ref bool bHibas, ref bool bUpdated, int Kezdo, int Zaro, DateTime ErvTol, DateTime ErvIg, int iRagszamKategoria)
        {
            bMustInsert = false;
            bHibas = false;
            bUpdated = false;

            List<RagszamEntity> iRagszamTartomanyok = new List<RagszamEntity>();

            DateTime Mikor = DateTime.Now;
            // Only ranges of the same category whose validity ended less than a year ago, or ends
            // later, take part. An older range with the same numbers neither matches nor counts as
            // an overlap.
            Mikor = Mikor.AddYears(-1);

            iRagszamTartomanyok = _RagszamRepo.GetAll().Where(r => r.ErvIg >= Mikor).Where(r => r.Kategoria == iRagszamKategoria).ToList();
            //Teljesen megegyező van e?
            bool bTrue = false;
            foreach (RagszamEntity iRagszamTartomany in iRagszamTartomanyok)
            {
                // An exact match means the same start and end number. Only the first match is
                // used, and its dates are overwritten in place on the loaded entity when either
                // one differs.
                if ((iRagszamTartomany.Kezdo == Kezdo) &&
                    (iRagszamTartomany.Zaro == Zaro))
                {
                    bTrue = true;
                    //Van, de érvényesség nem egyezik
                    if ((iRagszamTartomany.ErvIg != ErvIg) ||
                        (iRagszamTartomany.ErvTol != ErvTol))
                    {
                        //ERvényesség frissítése
                        iRagszamTartomany.ErvIg = ErvIg;
                        iRagszamTartomany.ErvTol = ErvTol;
                        bUpdated = true;
                    }
                    break;
                }
            }
            if (bTrue) return; 
            //Tehát van ilyen tartomány nem kell insert, és nem is hibás

            //Készlet eleji ütközés vizsgálat
            bool bUtkozik = false;
            // Example: against an existing 100–199, a new 150–250 collides through its start,
            // 50–120 through its end, and 50–250 by enclosing it, while 200–250 passes.
            foreach (RagszamEntity iRagszamTartomany in iRagszamTartomanyok)
            {
                // Overlap is tested by checking whether the new start or the new end falls inside
                // an existing range, or the new range encloses it, with all bounds inclusive.
                if (((Kezdo >= iRagszamTartomany.Kezdo) && (Kezdo <= iRagszamTartomany.Zaro)) ||
                    ((Zaro >= iRagszamTartomany.Kezdo) && (Zaro <= iRagszamTartomany.Zaro)) ||
                    ((Kezdo <= iRagszamTartomany.Kezdo) && (Zaro >= iRagszamTartomany.Zaro))
                    )
                {
                    bUtkozik = true;
                    bHibas = true;
                    break;
                }
            }
            //Volt ütközés vizsgálat kilépés
            if (bUtkozik) return;

            //Insert kell
            bMustInsert = true;
        }

        /// <summary>
        /// Returns the active range that expires first, or null when the category has none.
        /// </summary>
        public RagszamEntity GetAktivRagszam(int iRagszamKategoria)
        {
            return CollectAktivRagszamok(iRagszamKategoria).FirstOrDefault();
        }

        /// <summary>
        /// Sums Zaro − Utolso over the active ranges. An Utolso of 0 is read as nothing used yet
        /// and is rewritten on the entity to Kezdo − 1. So an unused 100–199 gives 100, and with
        /// Utolso 150 it gives 49.
        /// </summary>
        public int GetFelhasznalhatoRagszamok(int iRagszamKategoria)
        {
            int iRendelkezesre = 0;

            var iRagszamTartomanyok = CollectAktivRagszamok(iRagszamKategoria);
            foreach (var iRagszamTartomany in iRagszamTartomanyok)
            {
                if (iRagszamTartomany.Utolso == 0)
                    iRagszamTartomany.Utolso = iRagszamTartomany.Kezdo-1;
                iRendelkezesre += iRagszamTartomany.Zaro - iRagszamTartomany.Utolso;
            }
            return iRendelkezesre;
        }

        /// <summary>
        /// With no active range, the answer is always true. Otherwise the threshold is total / 100
        /// * percentage in integer arithmetic, with the division done first. A total of 1000 at 20
        /// gives 200, so a refill is needed below 200 free numbers. A total of 150 at 20 gives 20.
        /// </summary>
        public bool CheckNeedUpdateRagszam(int pRagszamLimitPercentage, int iRagszamKategoria)
        {
            if (GetAktivRagszam(iRagszamKategoria) == null) return true;
            var iOsszes = GetOsszesRagszamok(iRagszamKategoria) / 100 * pRagszamLimitPercentage;
            
            return GetFelhasznalhatoRagszamok(iRagszamKategoria) < iOsszes;
        }

        public IEnumerable<RagszamTartomany> GetRagszamHistory(int iRagszamKategoria)
        {
            List<RagszamTartomany> rt1 = new List<RagszamTartomany>();
            AdatbazisManager _ad = new AdatbazisManager();
            // Opens a separate SQLite connection to the current user's data file instead of using
            // the shared context, and the using block closes it.
            using (SQLiteConnection conn = _ad.GetConnection(FelhasznaloEntity.AktualisFelhasznalo.AdatFajl))
            {
                conn.Open();
                DataTable dt = _ad.ExecuteStringQuery(cRagszamHistrorySelect, conn, null);

                for (int i = 0; i<dt.Rows.Count; i++) 
                {
                    DateTime dtBetoltesideje = dt.Rows[i].IsNull(0) ? DateTime.MinValue : todate( dt.Rows[i][0]);
                    DateTime dtErvTol = dt.Rows[i].IsNull(1) ? DateTime.MinValue : todate(dt.Rows[i][1]);
                    DateTime dtErvIg = dt.Rows[i].IsNull(2) ? DateTime.MinValue : todate(dt.Rows[i][2]);
                    // SQLite hands integer columns back as Int64, hence Field<long>. A null number
                    // becomes 0 and a null date becomes DateTime.MinValue.
                    long iKezdo = dt.Rows[i].IsNull(3) ? 0 : dt.Rows[i].Field<long>(3);
                    long iZaro = dt.Rows[i].IsNull(4) ? 0 : dt.Rows[i].Field<long >(4);
                    long iKategoria = dt.Rows[i].IsNull(5) ? 0 : dt.Rows[i].Field<long>(5);
                    // The category filter runs here, after every row has been read, because the
                    // query has no WHERE clause.
                    if (iKategoria == iRagszamKategoria)
                        rt1.Add(new RagszamTartomany(dtBetoltesideje, dtErvTol, dtErvIg, iKezdo, iZaro, iKategoria));
                }
            }
            return rt1;
        }

        /// <summary>
        /// Active means numbers are left (Utolso &lt; Zaro), ErvTol and ErvIg enclose the current
        /// moment inclusively, and the category matches. Ordering by ErvIg puts the
        /// soonest-expiring range first.
        /// </summary>
        private List<RagszamEntity> CollectAktivRagszamok(int iRagszamKategoria)
        {
            DateTime Mikor = DateTime.Now;
            return _RagszamRepo.GetAll().Where(r => r.Utolso < r.Zaro).Where(r => r.ErvTol <= Mikor)
                .Where(r => r.ErvIg >= Mikor).Where(r => r.Kategoria == iRagszamKategoria).OrderBy(f => f.ErvIg).ToList();
        }

        /// <summary>
        /// Adds Zaro − Kezdo for each active range, so 100–199 counts as 99. It also applies the
        /// same Utolso rewrite to unused ranges.
        /// </summary>
        public int GetOsszesRagszamok(int iRagszamKategoria)
        {
            int iRendelkezesre = 0;

            var iRagszamTartomanyok = CollectAktivRagszamok(iRagszamKategoria);
            foreach (var iRagszamTartomany in iRagszamTartomanyok)
            {
                if (iRagszamTartomany.Utolso == 0)
                    iRagszamTartomany.Utolso = iRagszamTartomany.Kezdo-1;
                iRendelkezesre += iRagszamTartomany.Zaro - iRagszamTartomany.Kezdo;
            }
            return iRendelkezesre;
        }

        /// <summary>
        /// A DateTime value passes through unchanged. A string needs at least 19 characters, with
        /// the year at positions 0–3, month at 5–6, day at 8–9, hour at 11–12, minute at 14–15 and
        /// second at 17–18. Separators are not checked and anything after position 18 is ignored.
        /// Any other input, a shorter string, or a failed conversion gives DateTime.MinValue.
        /// </summary>
        private DateTime todate(object input)
        {
            if (input is DateTime) return (DateTime)input;
            if (input == null || !(input is string)) return DateTime.MinValue;
            string result = (string)input;
            if (string.IsNullOrEmpty(result) || result.Length < 19) return DateTime.MinValue;
            try
            {
                return
                    new DateTime(
                        Convert.ToInt32(result.Substring(0, 4)),
                        Convert.ToInt32(result.Substring(5, 2)),
                        Convert.ToInt32(result.Substring(8, 2)),
                        Convert.ToInt32(result.Substring(11, 2)),
                        Convert.ToInt32(result.Substring(14, 2)),
                        Convert.ToInt32(result.Substring(17, 2))
                    );
            }
            catch
            {
                return DateTime.MinValue;
            }
        }

    }
}
