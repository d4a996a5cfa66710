/*
 * Defines the Entity Framework context for the shared reference data: postal services, postcodes,
 * settings, address data, countries, currencies and similar lists. The constructor passes
 * "GlobalDataContext" to ContextBase and switches off database initialization, so the tables must
 * already exist. OnModelCreating binds entity types to table names. It also sets up the
 * postcode-to-street relationship and leaves one navigation property out of the model.
 */
using Cimiratkitolto.Model;
using ClsStr1;
using System.Data.Entity;


namespace Cimiratkitolto.DataRepository
{
    public class GlobalDataContext : ContextBase
    {
        public GlobalDataContext()
            : base("GlobalDataContext")
        {
            // A null initializer stops Entity Framework from creating, checking or altering the
            // schema for this context.
            Database.SetInitializer<GlobalDataContext>(null);
        }

        public DbSet<sclsSzolgaltatas> sclsSzolgaltatas { get; set; }
        public DbSet<sclsKulonSzolg> sclsKulonszolg { get; set; }
        public DbSet<sclsSzolgValtozat> sclsSzolgValtozat { get; set; }
        public DbSet<sclsPostaiTermek> sclsPostaiTermek { get; set; }
        public DbSet<IrszamEntity> Irszam { get; set; }
        public DbSet<sclsKorzetSzam> sclsKorzetSzam { get; set; }
        public DbSet<sclsTipusXSzolg> sclsTipusXSzolg { get; set; }
        public DbSet<sclsBOFelsorolasok> sclsBOFelsorolasok { get; set; }

        public DbSet<BeallitasokEntity> Beallitasok { get; set; }
        public DbSet<CimadatokEntity> Cimadatok { get; set; }
        public DbSet<JellegEntity> Jellegek { get; set; }
        public DbSet<EmailSzolgaltatokEntity> EmailSzolgaltatok { get; set; }
        public DbSet<IrasvedettAdatEntity> IrasvedettAdatok { get; set; }
        public DbSet<HulladekEntity> Hulladekok { get; set; }
        public DbSet<OrszagEntity> Orszagok { get; set; }
        public DbSet<ValutaEntity> Valutak { get; set; }
        public DbSet<ValasztasEntity> Valasztasok { get; set; }

        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            // sclsSzolgaltatas has no ToTable call here, so its table name comes from the Entity
            // Framework conventions in effect.
            modelBuilder.Entity<sclsKulonSzolg>().ToTable("sclsKulonSzolg");
            modelBuilder.Entity<sclsSzolgValtozat>().ToTable("sclsSzolgValtozat");
            modelBuilder.Entity<sclsPostaiTermek>().ToTable("sclsPostaiTermek");
            modelBuilder.Entity<IrszamEntity>().ToTable("irszam");
            modelBuilder.Entity<sclsKorzetSzam>().ToTable("sclsKorzetSzam");
            modelBuilder.Entity<sclsTipusXSzolg>().ToTable("sclsTipusXSzolg");
            modelBuilder.Entity<sclsBOFelsorolasok>().ToTable("sclsBOFelsorolasok");


            modelBuilder.Entity<BeallitasokEntity>().ToTable("Beallitasok");
            modelBuilder.Entity<CimadatokEntity>().ToTable("Cimadatok");
            modelBuilder.Entity<JellegEntity>().ToTable("Jellegek");
            // KozteruletEntity, IdoablakEntity, FelhasznaloEntity, SessionEntity and LockEntity
            // have no DbSet property. Mapping them here still puts them in the model, under these
            // table names.
            modelBuilder.Entity<KozteruletEntity>().ToTable("Kozteruletek");
            modelBuilder.Entity<IdoablakEntity>().ToTable("Idoablakok");
            modelBuilder.Entity<HulladekEntity>().ToTable("Hulladekok");
            modelBuilder.Entity<OrszagEntity>().ToTable("Orszagok");
            modelBuilder.Entity<ValutaEntity>().ToTable("Valutak");
            modelBuilder.Entity<EmailSzolgaltatokEntity>().ToTable("EmailSzolgaltatok");
            modelBuilder.Entity<FelhasznaloEntity>().ToTable("Felhasznalok");
            modelBuilder.Entity<IrasvedettAdatEntity>().ToTable("IrasvedettAdat");
            modelBuilder.Entity<SessionEntity>().ToTable("Session");
            modelBuilder.Entity<LockEntity>().ToTable("Lock");
            modelBuilder.Entity<ValasztasEntity>().ToTable("Valasztasok");

            // Each street (Kozteruletek) must belong to exactly one postcode row, through
            // IrszamId. With cascade delete off, removing a postcode does not remove its streets.
            // A postcode that still has streets cannot be deleted until they are removed or moved.
            modelBuilder.Entity<IrszamEntity>()
              .HasMany<KozteruletEntity>(u => u.Kozteruletek)
                .WithRequired(q => q.Telepules)
              .HasForeignKey<long>(q => q.IrszamId).WillCascadeOnDelete(false);

            // TorzsadatVerziok is left out of the model, so it is neither read from nor saved to
            // the database.
            modelBuilder.Entity<IrasvedettAdatEntity>().Ignore(x => x.TorzsadatVerziok);
        }



    }

}
