/*
 * Builds named latches and records them as LockEntity rows in the local or global database, so
 * that operations in different sessions exclude each other. The factory methods build LockBase
 * objects, each with an exclusive list and a non-exclusive list of latches. LockBase calls AddLock
 * when it acquires and ReleaseLock when it releases. AddLock merges both lists by name, stamps
 * every row with one new transaction Guid and the Id of the static Session, and hands them to the
 * lock repository in a single unit of work. ReleaseLock removes the same rows. When
 * IsMultiUserEnabled is false, both calls skip the database.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Cimiratkitolto.DataRepository.Common;
using Cimiratkitolto.Model;

namespace Cimiratkitolto.DataRepository
{
    public class LockManager
    {
        #region Globális Lockok

        /// <summary>
        /// These latch names are used only by the factories that build global-type locks (login and
        /// update).
        /// </summary>
        internal class GlobalLockNevek
        {
            internal static readonly string LOGIN = "LOGIN";
            internal static readonly string UPDATE = "UPDATE";
        }

        #endregion

        #region Lokális Lockok

        /// <summary>
        /// Latch names for locks of type Local; each name ends up in LockEntity.Nev, next to an
        /// optional Param.
        /// </summary>
        internal class LocalLockNevek
        {
            internal static readonly string ROGZITES = "ROGZ";
            internal static readonly string PARTNER_IMPORT = "PAIM";
            internal static readonly string NEMZETKOZIPARTNER_IMPORT = "NPAIM";
            internal static readonly string KULDEMENY_IMPORT = "KUIM";
            internal static readonly string JEGYZEK_ZARAS = "JELE";
            internal static readonly string JEGYZEK_NYOMTAT = "NYOM";
            internal static readonly string RAGSZAM_KIOSZTAS = "RAG";
            internal static readonly string BIZTONSAGI_MENTES = "BAKUP";
            internal static readonly string SZALLITMANY_ROGZ = "SZALL";
            internal static readonly string KULDEMENY_TORLES = "KUTO";
        }


        #endregion

        /// <summary>
        /// Must be assigned before any latch is taken. AddLock returns null while it is null, and
        /// releaseOsszesSzallitmanyLock reads Session.Id directly.
        /// </summary>
        public static SessionEntity Session;
        /// <summary>
        /// Serializes AddLock and ReleaseLock within this process. Exclusion between sessions rests
        /// on what the lock repository does with the stored rows.
        /// </summary>
        private static readonly object syncronization = new object();

        /// <summary>
        /// When false, AddLock returns a handle with no entities and ReleaseLock returns true, and
        /// neither touches a database.
        /// </summary>
        public static bool IsMultiUserEnabled = true;

		/// <summary>
		/// Gives the Param that separates latches of the same name by isLehivasos: true yields
		/// "LEHIVAS", false yields "NORMAL".
		/// </summary>
		private static String lehivasLockParameter(Boolean isLehivasos)
		{
			return isLehivasos ? "LEHIVAS" : "NORMAL";
		}

		#region Lock factory methods
        /// <summary>
        /// A single exclusive latch with null Param.
        /// </summary>
        public static ILock createRagszamLock()
        {
            return new LockBase("RagszamLock", LockBase.LockType.Local

                                , new[]
                                      {
                                          new LatchNameParam(LocalLockNevek.RAGSZAM_KIOSZTAS, null),
                                      }

                                , null
                );
        }

        /// <summary>
        /// The Param joins the list id and the address text with '#'. For example, jegyzekId 12 and
        /// cimadat "X" give "12#X".
        /// </summary>
        public static ILock createSzallitmanyLock(string cimadat, int jegyzekId)
        {
            return new LockBase("SzallitmanyLock", LockBase.LockType.Local

                                , new[]
                                      {
                                          new LatchNameParam(LocalLockNevek.SZALLITMANY_ROGZ, string.Format("{0}#{1}", jegyzekId, cimadat)),
                                      }

                                , null
                );
        }

        /// <summary>
        /// Frees SZALLITMANY_ROGZ rows of the current session using a template whose Param is only
        /// the jegyzekId (for example "12"), not the "12#cimadat" form that createSzallitmanyLock
        /// stores. How the template matches rows is left to RemoveLockByTipus. The method runs
        /// outside the syncronization lock and commits before returning the repository's result.
        /// </summary>
        public static bool releaseOsszesSzallitmanyLock(Int64 jegyzekId)
        {
            LockEntity el = new LockEntity();
            el.Nev = LocalLockNevek.SZALLITMANY_ROGZ;
            el.Param = jegyzekId.ToString();
            el.SessionId = Session.Id;

            using (var uow = new UnitOfWorkLocalDb())
            {
                bool result = uow.LockRepo.RemoveLockByTipus(el);
                uow.Commit();
                return result;
            }
        }

        /// <summary>
        /// Has only non-exclusive latches, so null is passed as the exclusive list; LockBase
        /// accepts this because the other list is not empty. It holds the latches that deletion,
        /// import, printing and closing take exclusively or share.
        /// </summary>
        public static ILock createRogzitesLock(bool isLehivasos)
        {
            return new LockBase("RogzitesLock", LockBase.LockType.Local,
                                null

                                , new[]
                                      {
                                          new LatchNameParam(LocalLockNevek.PARTNER_IMPORT, null),
                                          new LatchNameParam(LocalLockNevek.KULDEMENY_IMPORT, lehivasLockParameter(isLehivasos)),
                                          new LatchNameParam(LocalLockNevek.JEGYZEK_NYOMTAT, lehivasLockParameter(isLehivasos)),
                                          new LatchNameParam(LocalLockNevek.JEGYZEK_ZARAS, lehivasLockParameter(isLehivasos)),
                                          new LatchNameParam(LocalLockNevek.KULDEMENY_TORLES, lehivasLockParameter(isLehivasos)),
                                      }
                );
        }

        /// <summary>
        /// Takes KULDEMENY_TORLES exclusively, the latch that createRogzitesLock holds
        /// non-exclusively. The remaining latches are shared. All except PARTNER_IMPORT carry the
        /// same isLehivasos Param.
        /// </summary>
        public static ILock createTorlesLock(bool isLehivasos)
        {
            return new LockBase("TorlesLock", LockBase.LockType.Local

                                , new[]
                                      {
                                          new LatchNameParam(LocalLockNevek.KULDEMENY_TORLES, lehivasLockParameter(isLehivasos)),
                                      }

                                , new[]
                                      {
                                          new LatchNameParam(LocalLockNevek.PARTNER_IMPORT, null),
                                          new LatchNameParam(LocalLockNevek.KULDEMENY_IMPORT, lehivasLockParameter(isLehivasos)),
                                          new LatchNameParam(LocalLockNevek.JEGYZEK_NYOMTAT, lehivasLockParameter(isLehivasos)),
                                          new LatchNameParam(LocalLockNevek.JEGYZEK_ZARAS, lehivasLockParameter(isLehivasos)),
                                      }
                );
        }

        /// <summary>
        /// Takes JEGYZEK_NYOMTAT exclusively with the isLehivasos Param, and shares the import and
        /// closing latches.
        /// </summary>
        public static ILock createNyomtatasLock(bool isLehivasos)
        {
            return new LockBase("NyomtatasLock", LockBase.LockType.Local

                                , new[]
                                      {
                                          new LatchNameParam(LocalLockNevek.JEGYZEK_NYOMTAT, lehivasLockParameter(isLehivasos)),
                                      }

                                , new[]
                                      {
                                          new LatchNameParam(LocalLockNevek.PARTNER_IMPORT, null),
                                          new LatchNameParam(LocalLockNevek.KULDEMENY_IMPORT, lehivasLockParameter(isLehivasos)),
                                          new LatchNameParam(LocalLockNevek.JEGYZEK_ZARAS, lehivasLockParameter(isLehivasos)),
                                      }
                );
        }

        /// <summary>
        /// An exclusive PARTNER_IMPORT latch with null Param; several other locks list this latch
        /// as non-exclusive.
        /// </summary>
        public static ILock createPartnerImportLock()
        {
            return new LockBase("PartnerImportLock", LockBase.LockType.Local
                                , new[]
                                      {
                                          new LatchNameParam(LocalLockNevek.PARTNER_IMPORT, null),
                                      }
                                , null
                );
        }

        /// <summary>
        /// An exclusive NEMZETKOZIPARTNER_IMPORT latch with null Param; no other factory here lists
        /// this name.
        /// </summary>
        public static ILock createNemzetkoziPartnerImportLock()
        {
            return new LockBase("NemzetkoziPartnerImportLock", LockBase.LockType.Local

                                , new[]
                                      {
                                          new LatchNameParam(LocalLockNevek.NEMZETKOZIPARTNER_IMPORT, null),
                                      }

                                , null
                );
        }

        /// <summary>
        /// Takes KULDEMENY_IMPORT exclusively and shares ROGZITES, PARTNER_IMPORT, JEGYZEK_NYOMTAT
        /// and JEGYZEK_ZARAS. Every latch except PARTNER_IMPORT carries the isLehivasos Param.
        /// </summary>
        public static ILock createKuldemenyImportLock(bool isLehivasos)
        {
            return new LockBase("KuldemenyImportLock", LockBase.LockType.Local
                                , new[]
                                      {
                                          new LatchNameParam(LocalLockNevek.KULDEMENY_IMPORT, lehivasLockParameter(isLehivasos)),
                                      }
                                , new[]
                                      {
                                          new LatchNameParam(LocalLockNevek.ROGZITES, lehivasLockParameter(isLehivasos)),
                                          new LatchNameParam(LocalLockNevek.PARTNER_IMPORT, null),
                                          new LatchNameParam(LocalLockNevek.JEGYZEK_NYOMTAT, lehivasLockParameter(isLehivasos)),
                                          new LatchNameParam(LocalLockNevek.JEGYZEK_ZARAS, lehivasLockParameter(isLehivasos)),
                                      }

                );
        }

        /// <summary>
        /// Takes JEGYZEK_ZARAS exclusively and shares ROGZITES, KULDEMENY_IMPORT and
        /// JEGYZEK_NYOMTAT, all with the same isLehivasos Param.
        /// </summary>
        public static ILock createjegyzekZarasLock(bool isLehivasos)
        {
            return new LockBase("JegyzekZarasLock", LockBase.LockType.Local

                                , new[]
                                      {
                                          new LatchNameParam(LocalLockNevek.JEGYZEK_ZARAS, lehivasLockParameter(isLehivasos)),
                                      }

                                , new[]
                                      {
                                          new LatchNameParam(LocalLockNevek.ROGZITES, lehivasLockParameter(isLehivasos)),
                                          new LatchNameParam(LocalLockNevek.KULDEMENY_IMPORT, lehivasLockParameter(isLehivasos)),
                                          new LatchNameParam(LocalLockNevek.JEGYZEK_NYOMTAT, lehivasLockParameter(isLehivasos)),
                                      }
                );
        }

        /// <summary>
        /// Opening a list uses exactly the same latch set as closing it, including the public name
        /// "JegyzekZarasLock".
        /// </summary>
        public static ILock createjegyzekNyitasLock(bool isLehivasos)
        {
            return createjegyzekZarasLock(isLehivasos);
        }

        /// <summary>
        /// An exclusive BIZTONSAGI_MENTES latch with null Param, in the local database.
        /// </summary>
        public static ILock createBiztonsagiMentesLock()
        {
            return new LockBase("BiztonsagiMentesLock", LockBase.LockType.Local
                , new[]
                      {
                          new LatchNameParam(LocalLockNevek.BIZTONSAGI_MENTES, null),
                      }
                , null
                );
        }


        /// <summary>
        /// Holds LOGIN non-exclusively in the global database, while createUpdateLock takes LOGIN
        /// exclusively.
        /// </summary>
        public static ILock createLoginLock()
        {
            return new LockBase("LoginLock", LockBase.LockType.Global
                                , null
                                , new[]
                                      {
                                          new LatchNameParam(GlobalLockNevek.LOGIN, null),
                                      }
                );
        }

        /// <summary>
        /// Takes both LOGIN and UPDATE exclusively in the global database.
        /// </summary>
        public static ILock createUpdateLock()
        {
            return new LockBase("UpdateLock", LockBase.LockType.Global

                                , new[]
                                      {
                                          new LatchNameParam(GlobalLockNevek.LOGIN, null),
                                          new LatchNameParam(GlobalLockNevek.UPDATE, null),
                                      }

                                , null
                );
        }
		#endregion

        /// <summary>
        /// Returns null when both lists are empty, when Session is null, or when the repository
        /// refuses the rows. Otherwise it returns a handle that ReleaseLock can later undo.
        /// </summary>
        public static LockHandle AddLock(LockBase.LockType type, LatchNameParam[] exclusiveLocks, LatchNameParam[] nonExclusiveLocks)
        {
            if (IsMultiUserEnabled)
            {
                if (exclusiveLocks == null || exclusiveLocks.Length == 0)
                {
                    if (nonExclusiveLocks == null || nonExclusiveLocks.Length == 0)
                    {
                        Logolas.Instance.Error("Üres lock???");
                        return null;
                    }
                }

                // The rows need a SessionId, so this check comes before anything is built.
                if (Session == null)
                {
                    Logolas.Instance.Error("Lockoláshoz előbb kell egy session!");
                    return null;
                }

                lock (syncronization)
                {
                    List<LockEntity> locks = new List<LockEntity>();
                    if (exclusiveLocks != null)
                    {
                        // The exclusive list is merged first, so a name that also appears in the
                        // non-exclusive list stays exclusive. For example, RAG in both lists
                        // yields one exclusive entity.
                        foreach (var item in exclusiveLocks)
                        {
                            // A repeated name keeps only its first occurrence together with that
                            // occurrence's Param.
                            if (locks.Where(l => l.Nev == item.Name).FirstOrDefault() == null)
                            {
                                locks.Add(new LockEntity() { Nev = item.Name, RW = LockEntity.LockTipusExclusive, Param = item.Param });
                            }
                        }
                    }

                    if (nonExclusiveLocks != null)
                    {
                        foreach (var item in nonExclusiveLocks)
                        {
                            if (locks.Where(l => l.Nev == item.Name).FirstOrDefault() == null)
                                locks.Add(new LockEntity() { Nev = item.Name, RW = LockEntity.LockTipusNonExclusive, Param = item.Param });
                        }
                    }

                    // Rows are handed to the repository, and later to ReleaseLock, in ascending
                    // Nev order.
                    var orderedLocks = locks.OrderBy(x => x.Nev);


                    IUnitOfWork uow = null;

                    try
                    {
                        ILockRepository lockRepo = null;
                        if (type == LockBase.LockType.Local)
                        {
                            uow = new UnitOfWorkLocalDb();
                            lockRepo = (uow as UnitOfWorkLocalDb).LockRepo;
                        }
                        else
                        {
                            uow = new UnitOfWorkGlobalDb();
                            lockRepo = (uow as UnitOfWorkGlobalDb).LockRepo;
                        }

                        // One Guid per acquisition; ReleaseLock requires every entity in a handle
                        // to carry it.
                        Guid tranId = Guid.NewGuid();

                        foreach (var item in orderedLocks)
                        {
                            item.TranId = tranId;
                            item.SessionId = Session.Id;
                        }

                        // If the repository refuses the rows, the method returns null without
                        // Commit, and the finally block still disposes the unit of work.
                        if (!lockRepo.AddLock(orderedLocks))
                        {
                            return null;
                        }

                        uow.Commit();
                    }
                    finally
                    {
                        // Disposes the unit of work of the type that was created above, whether
                        // the method returns or throws.
                        if (type == LockBase.LockType.Local)
                        {
                            (uow as UnitOfWorkLocalDb).Dispose();
                            uow = null;
                        }
                        else
                        {
                            (uow as UnitOfWorkGlobalDb).Dispose();
                            uow = null;
                        }
                    }

                    // The handle keeps the ordered entities and records whether they live in the
                    // local database, which is what ReleaseLock needs to choose the right unit of
                    // work.
                    return new LockHandle(orderedLocks, type == LockBase.LockType.Local);
                }
            }
            else
            {
                // An empty, already-ordered sequence, so the handle has the same shape as in
                // multi-user mode but holds nothing.
                var orderedLocks = (new List<LockEntity>()).OrderBy(x => x.Nev);
                return new LockHandle(orderedLocks, type == LockBase.LockType.Local);
            }
        }
        
        /// <summary>
        /// Removes every entity in the handle inside one unit of work. The result becomes false if
        /// any single removal fails, yet the remaining removals still run and are committed. It
        /// throws if the entities carry differing TranIds.
        /// </summary>
        public static bool ReleaseLock(LockHandle lockHandle)
        {
            bool result = true;
            if (IsMultiUserEnabled)
            {
                // Guid.Empty marks that no TranId has been seen yet; the first entity sets the
                // value the others are checked against.
                Guid tranId = Guid.Empty;

                lock (syncronization)
                {
                    IUnitOfWork uow = null;

                    try
                    {
                        ILockRepository lockRepo = null;
                        if (lockHandle.LocalDb)
                        {
                            uow = new UnitOfWorkLocalDb();
                            lockRepo = (uow as UnitOfWorkLocalDb).LockRepo;
                        }
                        else
                        {
                            uow = new UnitOfWorkGlobalDb();
                            lockRepo = (uow as UnitOfWorkGlobalDb).LockRepo;
                        }


                        foreach (var item in lockHandle.LockEntitasok)
                        {
                            if (tranId == Guid.Empty)
                                tranId = item.TranId;
                            else if (item.TranId != tranId)
                                throw new ApplicationException("ReleaseLock: eltérő tranzakció id!" + item.TranId.ToString());

                            if (!lockRepo.RemoveLock(item))
                            {
                                result = false;
                            }
                        }

                        // Committed even when some removals returned false, so the removals that
                        // succeeded are kept.
                        uow.Commit();
                    }
                    finally
                    {
                        if (lockHandle.LocalDb)
                        {
                            (uow as UnitOfWorkLocalDb).Dispose();
                            uow = null;
                        }
                        else
                        {
                            (uow as UnitOfWorkGlobalDb).Dispose();
                            uow = null;
                        }
                    }
                }
            }
            // Without multi-user mode nothing was stored, so release always reports success.
            return result;
        }
    }
}
