using System;
using System.Runtime.Serialization;

namespace SolbeLia.Exceptions
{
    /// <summary>
    /// Raised by a data source when a parameter does not apply to the selection it is read from.
    /// </summary>
    [Serializable]
    public class DataAdapterException : Exception
    {
        public DataAdapterException(string message) : base(message) { }

        public DataAdapterException(string message, Exception inner) : base(message, inner) { }

        protected DataAdapterException(SerializationInfo info, StreamingContext context) : base(info, context) { }
    }
}
