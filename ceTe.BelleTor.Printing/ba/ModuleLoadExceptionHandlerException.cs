using System;
using System.Runtime.Serialization;
using System.Security;

namespace ba
{

    [Serializable]
    internal class ModuleLoadExceptionHandlerException : ModuleLoadException
    {

	    /// <summary>
	    /// Arguments are the type, the message, the primary (inner) exception and the nested
	    /// exception, each substituted as text.
	    /// </summary>
	    private const string formatString = "\n{0}: {1}\n--- Start of primary exception ---\n{2}\n--- End of primary exception ---\n\n--- Start of nested exception ---\n{3}\n--- End of nested exception ---\n";

        private Exception m_nestedException;

        /// <summary>ModuleLoadExceptionHandlerExceptions are serializable using the .NET framework's serialization
        /// functionality, in case an instance of ModuleLoadException breaches the containing AppDomain boundary.</summary>
        protected ModuleLoadExceptionHandlerException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Must match the key written in GetObjectData, or deserialization fails.
            NestedException = (Exception)info.GetValue("NestedException", typeof(Exception));
        }

        /// <summary>Initializes a new instance of the ModuleLoadExceptionHandlerException class, along with an inner
        /// Exceptionand a "nested" Exception, to indicate that this instance was caused by another exception, which itself
        /// caused a different exception.</summary>
        public ModuleLoadExceptionHandlerException(string message, Exception innerException, Exception nestedException)
            : base(message, innerException)
        {
            NestedException = nestedException;
        }

        public Exception NestedException
        {
            get
            {
                return m_nestedException;
            }
            set
            {
                m_nestedException = value;
            }
        }

        public override string ToString()
        {
            string innerException = null;
            if (InnerException != null)
                innerException = InnerException.ToString();
            else
                innerException = String.Empty;

            string nestedException = null;
            if (NestedException != null)
                nestedException = NestedException.ToString();
            else
                nestedException = String.Empty;

            // Null message, inner or nested exceptions are formatted as empty strings.
            return String.Format(formatString, GetType(), Message != null ? Message : String.Empty, innerException != null ? innerException : String.Empty, nestedException != null ? nestedException : String.Empty);
        }

	    /// <summary>Members are serialized with their current values, and passed to the SerializationInfo constructor later, upon deserialization.</summary>
        [SecurityCritical]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            // Adds the nested exception after the base data so that it survives the round trip
            // through the serialization constructor.
            info.AddValue("NestedException", NestedException, typeof(Exception));
        }
    }
}
