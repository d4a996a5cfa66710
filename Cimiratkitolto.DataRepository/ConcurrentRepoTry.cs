/*
 * Runs each database operation as a command object through one retry loop, so SQLite errors with
 * code 5 are waited out instead of surfacing at once. Every public method wraps its arguments in a
 * matching command, hands it to TryToExec and casts the returned object with 'as', so a result of
 * another type comes back as null. TryToExec retries after a random pause until 120 seconds have
 * passed since the first attempt, then gives up with RepositoryConcurrentException. The class
 * holds no state besides that time limit.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Entity;
using System.Data.Entity.Infrastructure;
using System.Data.Entity.Core;
using System.Data.SQLite;
using System.Linq;
using System.Linq.Expressions;
using System.Threading;
using Cimiratkitolto.DataRepository.Common;

namespace Cimiratkitolto.DataRepository
{
    /// <summary>
    /// Thread biztos adatbázis kezelés, SQLite zárolás hibakezeléssel
    /// </summary>
    internal class ConcurrentRepoTry
        // static nem azért kell, hogy mindegyik repo saját példányt használjon
        // ez csak azért static, hogy ne minden repoban kelljen megvalósítani
        // és így architectúrálisan is megmaradhat a közös ősosztály
    {
        /// <summary>
        /// Maximális ideig fog próbálkozni
        /// </summary>
        private static readonly long MAX_WAIT_TIME_SEC = 120;

        /// <summary>
        /// Lokális adatbázis
        /// </summary>
        public static ILocalDbContextHandle openLocalDb(string filename)
        {
            // A null or non-ILocalDbContextHandle result comes back as null; UnitOfWorkLocalDb
            // checks for this and throws.
            return TryToExec(new ConcurrentRepoOpenLocalCmd(filename))
                as ILocalDbContextHandle;
        }

        /// <summary>
        /// Globális adatbázis
        /// </summary>
        public static IGlobalDbContextHandle openGlobalDb()
        {
            return TryToExec(new ConcurrentRepoOpenGlobalCmd())
                 as IGlobalDbContextHandle;
        }

        public static void SaveChanges(DbContext db)
        {
            TryToExec(new ConcurrentRepoSavechangesCmd(db));
        }

        /// <summary>
        /// The List returned by the command satisfies the IList&lt;E&gt; cast, so the whole query
        /// result is materialized here.
        /// </summary>
        public static IList<E> Lekerdez<E>(IQueryable<E> query) where E : class
        {
            return TryToExec(new ConcurrentRepoToListCmd<E>(query))
                as IList<E>;
        }

        public static E First<E>(IQueryable<E> query, Expression<Func<E, bool>> where)
            where E : class
        {
            return TryToExec(new ConcurrentRepoFirstCmd<E>(query, where)) as E;
        }

        public static E FirstOrDefault<E>(IQueryable<E> query, Expression<Func<E, bool>> where)
            where E : class
        {
            return TryToExec(new ConcurrentRepoFirstOrDefaultCmd<E>(query, where)) as E;
        }

        public static E Single<E>(IQueryable<E> query, Expression<Func<E, bool>> where)
            where E : class
        {
            return TryToExec(new ConcurrentRepoSingleCmd<E>(query, where)) as E;
        }

        public static E SingleOrDefault<E>(IQueryable<E> query, Expression<Func<E, bool>> where)
            where E : class
        {
            return TryToExec(new ConcurrentRepoSingleOrDefaultCmd<E>(query, where)) as E;
        }

        /// <summary>
        /// The two Load overloads pick the collection or reference command by the entry type passed
        /// in; both return nothing because the entry is filled in place.
        /// </summary>
        public static void Load<E, R>(DbCollectionEntry<E, R> entry) where E : class
        {
            TryToExec(new ConcurrentRepoLoadCollCmd<E, R>(entry));
        }

        public static void Load<E, R>(DbReferenceEntry<E, R> entry) where E : class
        {
            TryToExec(new ConcurrentRepoLoadRelCmd<E, R>(entry));
        }

        public static E Find<E>(DbSet<E> table, object[] keyValues) where E : class
        {
            return TryToExec(new ConcurrentRepoFindCmd<E>(table, keyValues)) as E;
        }

        /// <summary>
        /// Egy parancsot végrehajt
        /// </summary>
        private static object TryToExec(IConcurrentRepoCommand cmd)
        {
            // The start time is taken once, so the 120 second limit covers all attempts and pauses
            // together, not each attempt.
            var started = DateTime.Now;
            while (true)
            {
                try
                {
                    // meddig próbálkozik
                    var elapsed = DateTime.Now - started;
                    // Checked before each attempt, not during it: an attempt starting at 119.9 s
                    // still runs in full, so the total can pass 120 s; since each pause lasts at
                    // least 200 ms, no more than about 600 retries fit.
                    if (elapsed.TotalSeconds >= MAX_WAIT_TIME_SEC)
                    {
                        // This throw is inside the try, so the general catch below logs and
                        // rethrows it; the message is the command's full type name plus
                        // '.Lekerdez', e.g.
                        // Cimiratkitolto.DataRepository.ConcurrentRepoSavechangesCmd.Lekerdez.
                        throw new RepositoryConcurrentException(
                            cmd.GetType().FullName + ".Lekerdez", null);
                    }

                    // execute command
                    return cmd.Execute();
                }

                // fetch hiba kezelés
                catch (EntityException x)
                {
                    // adatbazis hiba
                    Logolas.Instance.Error("Adatbázis hiba!", x);

                    var rnd = new Random();

                    // sqlite 
                    var y = x.InnerException as SQLiteException;
                    // Only the direct inner exception is checked here; an SQLite error wrapped one
                    // level deeper is not matched and is rethrown.
                    if (y != null && y.ErrorCode == 5)
                    {
                        // Pauses 200 to 499 ms (the upper bound is exclusive), then the loop
                        // re-checks the time limit and runs the same command again.
                        Thread.Sleep(rnd.Next(200, 500));
                        continue;
                    }
                    throw;
                }

                // mentési hiba (zárolt adatbázis esetén újrapróbálja)
                catch (DbUpdateException x)
                {
                    Logolas.Instance.Error("Adatbázis hiba!", x);

                    // Unlike the EntityException branch, this looks at the innermost exception, so
                    // an SQLite error nested at any depth under the update error counts.
                    var y = x.GetBaseException() as SQLiteException;
                    if (y != null && y.ErrorCode == 5)
                    {
                        Thread.Sleep(new Random().Next(200, 500));
                        continue;
                    }
                    throw;
                }

                // egyéb hiba (kimehet felsőbb szintre)
                catch (Exception x)
                {
                    // adatbazis hiba
                    Logolas.Instance.Error("Adatbázis hiba!", x);

                    // Any exception other than EntityException or DbUpdateException goes straight
                    // to the caller after logging.
                    throw x;
                }
            }
        }
    }
}
