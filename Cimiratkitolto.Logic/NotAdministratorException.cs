/*
 * Marker exception with no message, identified by its type alone.
 */
using System;

namespace Cimiratkitolto.Logic
{
    public class NotAdministratorException : ApplicationException
    {
        public NotAdministratorException() { }
    }
}
