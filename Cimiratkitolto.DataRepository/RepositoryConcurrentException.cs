/*
 * Thrown by ConcurrentRepoTry when retries run out, with the command type name as the message and
 * no inner exception.
 */
using System;

namespace Cimiratkitolto.DataRepository
{
	/// <summary>
    /// Hozzáférési hiba
	/// </summary>
    public class RepositoryConcurrentException : ApplicationException
	{
        public RepositoryConcurrentException(string message, Exception innerex)
            : base(message, innerex)
		{
		}
	}
}
