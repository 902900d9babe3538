/*
 * Defines the connector's general exception type, with the standard constructors for no message, a
 * message, an inner exception and serialization.
 */
using System;
using System.Runtime.Serialization;

namespace OgcConnector.Exceptions
{
    public class OgcConnectorException : Exception
    {
        public OgcConnectorException() { }

        public OgcConnectorException(string message) : base(message) { }

        protected OgcConnectorException(
            SerializationInfo info,
            StreamingContext context) : base(info, context) { }

        public OgcConnectorException(string message, Exception inner) : base(message, inner) { }
    }
}
