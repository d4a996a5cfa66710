/*
 * Session record holding a machine name, an IP address, creation and last-update times, an active
 * flag, a PId string and a user name, keyed by a 64-bit Id.
 */
using System;
using System.ComponentModel.DataAnnotations;

namespace Cimiratkitolto.Model
{
    public class SessionEntity
    {
        [Key]
        public Int64 Id
        {
            get;
            set;
        }
        public string GepNev
        {
            get;
            set;
        }
        public string IpCim
        {
            get;
            set;
        }
        /// <summary>
        /// Created and LastUpdate are non-nullable DateTime, so an unset value reads as
        /// DateTime.MinValue.
        /// </summary>
        public DateTime Created
        {
            get;
            set;
        }
        public DateTime LastUpdate
        {
            get;
            set;
        }
        public bool IsAktiv
        {
            get;
            set;
        }
        public string PId
        {
            get;
            set;
        }
        public string UserName
        {
            get;
            set;
        }
       
    }
}
