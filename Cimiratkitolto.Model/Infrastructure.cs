using System;

namespace Cimiratkitolto.Model
{
    /// <summary>
    /// Facts about the installation that every part needs.
    /// </summary>
    public static class Infrastructure
    {
        /// <summary>
        /// The folder the program runs from, without a trailing separator, so callers can append
        /// "\adatbazisok", "\USER\..." and the like.
        /// </summary>
        public static string ApplicationInstallPath
        {
            get { return AppDomain.CurrentDomain.BaseDirectory.TrimEnd('\\', '/'); }
        }
    }
}
