#pragma warning disable 1591

namespace SolbeLia.Scripting
{
    using System;
    using System.Runtime.Serialization;
    using System.Security.Permissions;

    /// <summary>
    /// WScript is not supported on 64-bit OS exception
    /// </summary>
    [Serializable]
    public class WScriptNotSupportedOn64bitOSException : SolbeLia.Interfaces.Scripting.ScriptHostException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="WScriptNotSupportedOn64bitOSException"/> class.
        /// </summary>
        public WScriptNotSupportedOn64bitOSException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="WScriptNotSupportedOn64bitOSException"/> class.
        /// </summary>
        /// <param name="message">message to be carried in the exception</param>
        public WScriptNotSupportedOn64bitOSException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the class WScriptNotSupportedOn64bitOSException, specifying a
        /// reference to the inner exception that is the cause of this exception.
        /// </summary>
        /// <param name="message">message to be carried in the exception</param>
        /// <param name="inner">inner or cause exception</param>
        public WScriptNotSupportedOn64bitOSException(string message, Exception inner)
            : base(message, inner)
        {
        }

        /// <summary>
        /// Initializes a new instance of the class WScriptNotSupportedOn64bitOSException, specifying
        /// serialized data for object having been passed across domain
        /// </summary>
        /// <param name="info">
        /// The System.Runtime.Serialization.SerializationInfo containing data to be used serializing the object
        /// </param>
        /// <param name="context">
        /// The System.Runtime.Serialization.StreamingContext containing the source and destination of serialized stream associated with the object
        /// </param>
        [SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
        protected WScriptNotSupportedOn64bitOSException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
#pragma warning restore 1591
