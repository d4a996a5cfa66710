/*
 * Configures the Entity Framework 6 model for a database whose schema must already exist. The
 * context exposes DbSets for querying, and OnModelCreating binds each entity type to a fixed table
 * name and declares its keys and relationships. Entities with and without the Nemzetkozi prefix
 * each get separate tables, join tables and foreign keys. TorzsadatVerziokEntity sits at the
 * centre: it owns MegallapodasEntity rows, RagszamEntity rows and the scls tables, and it is
 * itself owned by IrasvedettAdatEntity. Many parent-child links switch off cascade delete, so
 * their children must be removed before the parent.
 */
using System.Data.Entity;
using System.Data.Common;
using Cimiratkitolto.Model;
using ClsStr1;
using Cimiratkitolto.Model.Nemzetkozi;

namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// Derives from ContextBase, which receives the connection; this class only adds the DbSets and
    /// the model mapping.
    /// </summary>
    public class LocalDataContext : ContextBase
    {
        /// <summary>
        /// Despite its name, the parameter is an already-built DbConnection. Passing null to
        /// SetInitializer turns off database initialization for this context type, so EF neither
        /// creates nor checks the schema. The tables and columns named in OnModelCreating must
        /// already exist as mapped, or queries fail at run time.
        /// </summary>
        public LocalDataContext(DbConnection pConnectionString)
            : base(pConnectionString)
        {
            Database.SetInitializer<LocalDataContext>(null);
        }
        /// <summary>
        /// Each scls row carries a TorzsadatVerzioId that ties it to one TorzsadatVerziokEntity, as
        /// declared at the end of OnModelCreating.
        /// </summary>
        public DbSet<sclsAlapszolgDij> sclsAlapszolgDij { get; set; }
        public DbSet<sclsKulonszolgDij> sclsKulonszolgDij { get; set; }
        public DbSet<sclsLepcsosDij> sclsLepcsosDij { get; set; }
        public DbSet<sclsSzorzosDij> sclsSzorzosDij { get; set; }
        public DbSet<sclsSzolgFelt> sclsSzolgFelt { get; set; }
        public DbSet<sclsSzolgParam> sclsSzolgParam { get; set; }

        public DbSet<FeladojegyzekEntity> Feladojegyzek { get; set; }
        public DbSet<NemzetkoziFeladojegyzekEntity> NemzetkoziFeladojegyzek { get; set; }
        public DbSet<MegallapodasEntity> Megallapodasok { get; set; }
        public DbSet<NemzetkoziMegallapodasEntity> NemzetkoziMegallapodasok { get; set; }
        public DbSet<FelvevohelyEntity> Felvevohelyek { get; set; }
        public DbSet<NemzetkoziFelvevohelyEntity> NemzetkoziFelvevohelyek { get; set; }
        public DbSet<SzamlaszamEntity> Szamlaszamok { get; set; }
        public DbSet<BeallitasokEntity> Beallitasok { get; set; }
        public DbSet<PartnerEntity> Partnerek { get; set; }
        public DbSet<NemzetkoziPartnerEntity> NemzetkoziPartner { get; set; }
        public DbSet<CimekEntity> Cimek { get; set; }
        public DbSet<NemzetkoziCimekEntity> NemzetkoziCimek { get; set; }
        public DbSet<KuldemenyEntity> Kuldemenyek { get; set; }
        public DbSet<NemzetkoziKuldemenyEntity> NemzetkoziKuldemenyek { get; set; }
        public DbSet<SzallitmanyEntity> Szallitmanyok { get; set; }
        public DbSet<sclsAFAKulcs> sclsAfaKulcs { get; set; }
        public DbSet<LockEntity> Lock { get; set; }
        /// <summary>
        /// SessionEntity has a DbSet but no ToTable call in OnModelCreating, so its table name
        /// comes from the naming conventions in effect rather than from an explicit mapping.
        /// </summary>
        public DbSet<SessionEntity> Session { get; set; }
        public DbSet<IrasvedettAdatEntity> IrasvedettAdatok { get; set; }
        public DbSet<TorzsadatVerziokEntity> TorzsadatVerziok { get; set; }
        public DbSet<NemzetkoziKuldemenyVamadatEntity> NemzetkoziKuldemenyVamadatok { get; set; }
        public DbSet<NemzetkoziKuldemenyDokumentumEntity> NemzetkoziKuldemenyDokumentumok { get; set; }
        /// <summary>
        /// EF runs this once per context type when it first builds the model and caches the result,
        /// so edits here only take effect in a new process.
        /// </summary>
        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            // Table names are spelled out explicitly and must match the existing database exactly;
            // the casing varies between tables, for example feladojegyzekek versus Megallapodasok.
            modelBuilder.Entity<sclsAlapszolgDij>().ToTable("sclsAlapszolgDij");
            modelBuilder.Entity<sclsKulonszolgDij>().ToTable("sclsKulonszolgDij");
            modelBuilder.Entity<sclsLepcsosDij>().ToTable("sclsLepcsosDij");
            modelBuilder.Entity<sclsSzolgFelt>().ToTable("sclsSzolgFelt");
            modelBuilder.Entity<sclsSzolgParam>().ToTable("sclsSzolgParam");
            modelBuilder.Entity<sclsSzorzosDij>().ToTable("sclsSzorzosDij");
            modelBuilder.Entity<FeladojegyzekEntity>().ToTable("feladojegyzekek");
            modelBuilder.Entity<NemzetkoziFeladojegyzekEntity>().ToTable("nemzetkozifeladojegyzekek");
            modelBuilder.Entity<MegallapodasEntity>().ToTable("Megallapodasok");
            modelBuilder.Entity<NemzetkoziMegallapodasEntity>().ToTable("NemzetkoziMegallapodasok");
            modelBuilder.Entity<FelvevohelyEntity>().ToTable("Felvevohelyek");
            modelBuilder.Entity<NemzetkoziFelvevohelyEntity>().ToTable("NemzetkoziFelvevohelyek");
            // FeladokEntity and RagszamEntity are mapped to tables but have no DbSet here; they are
            // reached through Set<T>() or navigation properties.
            modelBuilder.Entity<FeladokEntity>().ToTable("Feladok");
            modelBuilder.Entity<SzamlaszamEntity>().ToTable("Szamlaszamok");
            modelBuilder.Entity<PartnerEntity>().ToTable("Partnerek");
            modelBuilder.Entity<NemzetkoziPartnerEntity>().ToTable("NemzetkoziPartnerek");
            modelBuilder.Entity<CimekEntity>().ToTable("Cimek");
            modelBuilder.Entity<NemzetkoziCimekEntity>().ToTable("NemzetkoziCimek");
            modelBuilder.Entity<KuldemenyEntity>().ToTable("kuldemenyek");
            modelBuilder.Entity<NemzetkoziKuldemenyEntity>().ToTable("nemzetkozikuldemenyek");
            modelBuilder.Entity<SzallitmanyEntity>().ToTable("Szallitmanyok");
            modelBuilder.Entity<BeallitasokEntity>().ToTable("Beallitasok");
            modelBuilder.Entity<sclsAFAKulcs>().ToTable("sclsAFAKulcs");
            modelBuilder.Entity<RagszamEntity>().ToTable("Ragszamok");
            modelBuilder.Entity<LockEntity>().ToTable("Lock");
            modelBuilder.Entity<IrasvedettAdatEntity>().ToTable("IrasvedettAdat");
            modelBuilder.Entity<TorzsadatVerziokEntity>().ToTable("TorzsadatVerziok");
            modelBuilder.Entity<NemzetkoziKuldemenyVamadatEntity>().ToTable("nemzetkozikuldemenyekvamdatok");
            modelBuilder.Entity<NemzetkoziKuldemenyDokumentumEntity>().ToTable("nemzetkozikuldemenyekdokumentumok");
            


            // This is a required one-to-many link: every MegallapodasEntity must reference a
            // TorzsadatVerziokEntity through TorzsId. It is the only link to
            // TorzsadatVerziokEntity whose key is not named TorzsadatVerzioId. Because cascade is
            // off, deleting a version that still has MegallapodasEntity rows fails on the foreign
            // key unless those rows are removed or re-pointed first.
            modelBuilder.Entity<TorzsadatVerziokEntity>().HasMany<MegallapodasEntity>(u => u.Megallapodasok)
            .WithRequired(q => q.TorzsadatVerzio)
            .HasForeignKey(q => q.TorzsId)
            .WillCascadeOnDelete(false);

            modelBuilder.Entity<TorzsadatVerziokEntity>().HasMany<RagszamEntity>(u => u.Ragszamok)
            .WithRequired(q => q.TorzsadatVerzio)
            .HasForeignKey(q => q.TorzsadatVerzioId)
            .WillCascadeOnDelete(false);

            // This link is optional. A KuldemenyEntity may belong to no SzallitmanyEntity, and
            // then SzallitmanyId is null. Deleting a SzallitmanyEntity does not cascade to its
            // KuldemenyEntity rows.
            modelBuilder.Entity<SzallitmanyEntity>().HasMany<KuldemenyEntity>(s => s.Kuldemenyek)
            .WithOptional(k => k.Szallitmany)
            .HasForeignKey(k => k.SzallitmanyId)
            .WillCascadeOnDelete(false);

            // KuldemenyEntity therefore has two parents: this required FeladojegyzekEntity and the
            // optional SzallitmanyEntity above. SzallitmanyEntity also requires a
            // FeladojegyzekEntity. Since none of these links cascade, a FeladojegyzekEntity can be
            // deleted only after its KuldemenyEntity and SzallitmanyEntity rows are gone.
            modelBuilder.Entity<FeladojegyzekEntity>().HasMany<KuldemenyEntity>(u => u.Kuldemenyek)
            .WithRequired(q => q.Feladojegyzek)
            .HasForeignKey(q => q.FeladojegyzekId)
            .WillCascadeOnDelete(false);
            modelBuilder.Entity<FeladojegyzekEntity>().HasMany<SzallitmanyEntity>(u => u.Szallitmanyok)
            .WithRequired(q => q.Feladojegyzek)
            .HasForeignKey(q => q.FeladojegyzekId)
            .WillCascadeOnDelete(false);
            // The Nemzetkozi side has no SzallitmanyEntity level. Its NemzetkoziKuldemenyEntity
            // rows hang directly off NemzetkoziFeladojegyzekEntity, and the Vamadat and Dokumentum
            // rows below hang off each NemzetkoziKuldemenyEntity, again without cascade.
            modelBuilder.Entity<NemzetkoziFeladojegyzekEntity>().HasMany<NemzetkoziKuldemenyEntity>(u => u.Kuldemenyek)
            .WithRequired(q => q.Feladojegyzek)
            .HasForeignKey(q => q.FeladojegyzekId)
            .WillCascadeOnDelete(false);

            modelBuilder.Entity<NemzetkoziKuldemenyEntity>().HasMany<NemzetkoziKuldemenyVamadatEntity>(u => u.Vamadatok)
           .WithRequired(q => q.Kuldemeny)
           .HasForeignKey(q => q.KuldemenyId)
           .WillCascadeOnDelete(false);

            modelBuilder.Entity<NemzetkoziKuldemenyEntity>().HasMany<NemzetkoziKuldemenyDokumentumEntity>(u => u.Dokumentumok)
           .WithRequired(q => q.Kuldemeny)
           .HasForeignKey(q => q.KuldemenyId)
           .WillCascadeOnDelete(false);

            // Every CimekEntity requires a PartnerEntity through PartnerId. The Nemzetkozi pair
            // below mirrors this with its own tables.
            modelBuilder.Entity<PartnerEntity>().HasMany<CimekEntity>(u => u.Cimek)
            .WithRequired(q => q.Partner)
            .HasForeignKey(q => q.PartnerId)
            .WillCascadeOnDelete(false);

            modelBuilder.Entity<NemzetkoziPartnerEntity>().HasMany<NemzetkoziCimekEntity>(u => u.Cimek)
           .WithRequired(q => q.Partner)
           .HasForeignKey(q => q.PartnerId)
           .WillCascadeOnDelete(false);

            // WithRequired() with no argument means the scls entities have no navigation back,
            // only the TorzsadatVerzioId column. These links do not call
            // WillCascadeOnDelete(false), so their delete behaviour follows the conventions in
            // effect rather than being switched off.
            modelBuilder.Entity<TorzsadatVerziokEntity>().HasMany<sclsKulonszolgDij>(t => t.KulonszolgDijak).WithRequired().HasForeignKey(x => x.TorzsadatVerzioId);
            modelBuilder.Entity<TorzsadatVerziokEntity>().HasMany<sclsAFAKulcs>(t => t.AfaKulcsok).WithRequired().HasForeignKey(x => x.TorzsadatVerzioId);
            modelBuilder.Entity<TorzsadatVerziokEntity>().HasMany<sclsAlapszolgDij>(t => t.AlapszolgDijak).WithRequired().HasForeignKey(x => x.TorzsadatVerzioId);
            modelBuilder.Entity<TorzsadatVerziokEntity>().HasMany<sclsLepcsosDij>(t => t.LepcsosDijak).WithRequired().HasForeignKey(x => x.TorzsadatVerzioId);
            modelBuilder.Entity<TorzsadatVerziokEntity>().HasMany<sclsSzorzosDij>(t => t.SzorzosDijak).WithRequired().HasForeignKey(x => x.TorzsadatVerzioId);
            modelBuilder.Entity<TorzsadatVerziokEntity>().HasMany<sclsSzolgFelt>(t => t.SzolgFelt).WithRequired().HasForeignKey(x => x.TorzsadatVerzioId);
            modelBuilder.Entity<TorzsadatVerziokEntity>().HasMany<sclsSzolgParam>(t => t.SzolgParams).WithRequired().HasForeignKey(x => x.TorzsadatVerzioId);

            // This is a many-to-many link through the join table FelvevohelyMegallapodas.
            // MapLeftKey names the column that holds the MegallapodasEntity key, and MapRightKey
            // the column for the FelvevohelyEntity key. EF manages that table itself: adding an
            // item to either collection inserts a join row on save. The Nemzetkozi pair below
            // reuses the same column names in a separate table.
            modelBuilder.Entity<MegallapodasEntity>().HasMany(m => m.Felvevohelyek).WithMany(p => p.Megallapodasok).Map(f =>
            {
                f.ToTable("FelvevohelyMegallapodas");
                f.MapLeftKey("MegallapodasId");
                f.MapRightKey("FelvevohelyId");
            });

            modelBuilder.Entity<NemzetkoziMegallapodasEntity>().HasMany(m => m.Felvevohelyek).WithMany(p => p.Megallapodasok).Map(f =>
            {
                f.ToTable("NemzetkoziFelvevohelyMegallapodas");
                f.MapLeftKey("MegallapodasId");
                f.MapRightKey("FelvevohelyId");
            });

            // Each TorzsadatVerziokEntity requires an IrasvedettAdatEntity through
            // IrasvedettAdatId, again with no back-navigation and no cascade override.
            modelBuilder.Entity<IrasvedettAdatEntity>().HasMany<TorzsadatVerziokEntity>(m => m.TorzsadatVerziok).WithRequired().HasForeignKey(x => x.IrasvedettAdatId);

            // Ignored properties are never read from or written to the database, so any value they
            // hold is lost when the entity is loaded again. Sorszam is ignored only on
            // NemzetkoziKuldemenyEntity.
            modelBuilder.Entity<KuldemenyEntity>().Ignore(x => x.isDummySorszam);
            modelBuilder.Entity<NemzetkoziKuldemenyEntity>().Ignore(x => x.Sorszam);
            modelBuilder.Entity<NemzetkoziKuldemenyEntity>().Ignore(x => x.isDummySorszam);
            modelBuilder.Entity<MegallapodasEntity>().Ignore(x => x.IsPostaszolgalati);
            modelBuilder.Entity<NemzetkoziMegallapodasEntity>().Ignore(x => x.IsPostaszolgalati);
        }
    }
}
