/*
 * Wraps an OGC server's service exception report as an exception, copying its entries into Data.
 */
using System;
using System.Runtime.Serialization;

namespace OgcConnector.Exceptions
{
    public class OgcServerException : Exception
    {
        public OgcServerException() { }
        public OgcServerException(string message) : base(message) { }
        protected OgcServerException(
            SerializationInfo info,
            StreamingContext context) : base(info, context) { }
        public OgcServerException(string message, Exception inner) : base(message, inner) { }

        /// <summary>
        /// The message takes only the first entry, so the report needs at least one; each entry
        /// then goes into Data keyed by its index from 0.
        /// </summary>
        public OgcServerException(ServiceExceptionReport report) : base("OGC Server - " + report.ServiceExceptions[0])
        {
            for (int i = 0; i < report.ServiceExceptions.Count; i++)
            {
                Data.Add(i, report.ServiceExceptions[i]);
            }
        }
    }
}
