using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Security;
using System.Security.Permissions;
using System.Runtime.Serialization;

namespace ba
{
    /// <summary>
    /// Serializable so an instance can cross an AppDomain boundary.
    /// </summary>
    [Serializable]
    internal class ModuleLoadException : Exception
    {

	    /// <summary>String appended to a ModuleLoadException instance's message when the exception it contains is itself a ModuleLoadException.</summary>
	    public const string Nested = "A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n";

        /// <summary>ModuleLoadException instances are serialized using the .NET framework's serialization functionality, in case an instance of ModuleLoadException breaches the containing AppDomain boundary.</summary>
        protected ModuleLoadException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>Initializes a new instance of the ModuleLoadException class.</summary>
        /// <param name="message">A message string that explains the exception, and should give a client program enough information to take appropriate action.</param>
        /// <param name="innerException">A reference to an inner Exception instance (possibly null).</param>
        public ModuleLoadException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        /// <summary>Initializes a new instance of the ModuleLoadException class.</summary>
        /// <param name="message">A message string that explains the exception, and should give a client program enough information to take appropriate action.</param>
        public ModuleLoadException(string message)
            : base(message)
        {
        }

    }

}
