/*
 * A DbContext base that turns off automatic change detection, lazy loading and proxy creation, and
 * so detects changes itself at save time. SaveChanges runs DetectChanges and, when the configured
 * flag is on, prints each added, deleted or modified entry to the console before the base save.
 * PrintPropertyValues and GetKeyPropertyNames serve that logging: one writes name/value lines and
 * walks into complex properties, the other reads key names from the ObjectContext state manager.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.Entity.Infrastructure;
using System.Linq;

namespace Cimiratkitolto.DataRepository
{
    public class ContextBase : DbContext
    {
        #region Ctor

        /// <summary>
        /// With contextOwnsConnection true, disposing the context also disposes the passed
        /// connection, so callers must not reuse it afterwards.
        /// </summary>
        public ContextBase(DbConnection connection)
            : base(connection, contextOwnsConnection: true)
        {
            InitConnection();
        }

        public ContextBase(string name)
            : base(name)
        {
            InitConnection();
        }

        #endregion

        #region Public tulajdonságok

        /// <summary>
        /// Read from Config on every access, so a change to the setting takes effect at the next
        /// save.
        /// </summary>
        public bool LogChangesDuringSave { get { return Config.Database.LogChangesDuringSave; } }

        #endregion

        #region Privát methodok

        private void InitConnection()
        {
            var logSql = LogChangesDuringSave;

            // With automatic detection off, edits to tracked entities are noticed only when
            // DetectChanges runs; with lazy loading and proxies off, related data must be loaded
            // eagerly or explicitly, e.g. with the Load commands in ConcurrentRepoTry.
            Configuration.AutoDetectChangesEnabled = false;
            Configuration.LazyLoadingEnabled = false;
            Configuration.ProxyCreationEnabled = false;
        }

        #endregion

        #region Public methodok

        public override int SaveChanges()
        {
            // Needed because AutoDetectChangesEnabled is false: without this call, edits to
            // tracked entities would not be seen as Modified and would be neither logged nor
            // saved.
            ChangeTracker.DetectChanges();
            if (LogChangesDuringSave)
            {
                // Deferred query, enumerated by the foreach below after DetectChanges, so the
                // states it sees are current.
                var changes = from e in ChangeTracker.Entries()
                              where e.State != EntityState.Unchanged
                              select e;
                var c = changes.Any();

                foreach (var change in changes)
                {
                    var state = change.State;
                    switch (state)
                    {
                        case EntityState.Added:
                            System.Console.WriteLine(
                                ">>>>>>>>>>>>Adding a {0}", change.Entity.GetType());
                            PrintPropertyValues(
                                change.CurrentValues, change.CurrentValues.PropertyNames);
                            break;
                        case EntityState.Deleted: //must use original values
                            System.Console.WriteLine(
                                ">>>>>>>>>>>>Deleting a {0}", change.Entity.GetType());
                            PrintPropertyValues(change.OriginalValues,
                                                GetKeyPropertyNames(change.Entity));
                            break;
                        case EntityState.Modified: //Must use current values
                            System.Console.WriteLine(
                                ">>>>>>>>>>>>Modifying a {0}", change.Entity.GetType());
                            // Modified entries print key names first and then only the changed
                            // properties; e.g. key Id with a changed Nev column prints Id, then
                            // Nev.
                            var modifiedPropertyNames = from propertyName in change.CurrentValues.PropertyNames
                                                        where change.Property(propertyName).IsModified
                                                        select propertyName;
                            PrintPropertyValues(change.CurrentValues, GetKeyPropertyNames(change.Entity).Concat(modifiedPropertyNames));
                            break;
                    }
                }
            }
            return base.SaveChanges();
        }

        /// <summary>
        /// Recurses into complex properties with indent + 1; PadLeft on an empty string gives
        /// indent spaces, so indent 1 prints ' - Nev: x' and a nested property is printed two
        /// spaces in.
        /// </summary>
        public void PrintPropertyValues(DbPropertyValues values, IEnumerable<string> propertiesToPrint, int indent = 1)
        {
            foreach (var name in propertiesToPrint)
            {
                var value = values[name];
                var nestedValues = value as DbPropertyValues;
                if (nestedValues != null)
                {
                    System.Console.WriteLine(
                        "{0}- Complex Property: {1}", string.Empty.PadLeft(indent), name);
                    PrintPropertyValues(nestedValues, nestedValues.PropertyNames, indent + 1);
                }
                else
                {
                    System.Console.WriteLine(
                        "{0}- {1}: {2}", string.Empty.PadLeft(indent), name, values[name]);
                }
            }
        }

        public IEnumerable<string> GetKeyPropertyNames(object entity)
        {
            // The entity must be tracked by this context, since its key names come from its state
            // manager entry's EntityKeyValues.
            return from k in ((IObjectContextAdapter)this).ObjectContext.ObjectStateManager.GetObjectStateEntry(entity).EntityKey.EntityKeyValues
                   select k.Key;
        }

        #endregion
    }
}
