using System;
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// One latch row of the Lock table (local or global database). RW tells an exclusive latch
    /// from a shared one; latches taken together share one TranId.
    /// </summary>
    public class LockEntity
    {
        /// <summary>
        /// RW value of an exclusive (write) latch: it conflicts with every other latch on the same
        /// Nev and Param.
        /// </summary>
        public const string LockTipusExclusive = "W";

        /// <summary>
        /// RW value of a shared (read) latch: it conflicts only with an exclusive one.
        /// </summary>
        public const string LockTipusNonExclusive = "R";

        [Key]
        public long Id
        {
            get;
            set;
        }
        public string Nev
        {
            get;
            set;
        }
        public string Param
        {
            get;
            set;
        }
        public string RW
        {
            get;
            set;
        }
        public Guid TranId
        {
            get;
            set;
        }
        public long SessionId
        {
            get;
            set;
        }
        public DateTime Date
        {
            get;
            set;
        }
    }
}
