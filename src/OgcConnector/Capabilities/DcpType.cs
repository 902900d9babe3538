using System;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Represents DCPType element, the distributed computing platform of an operation.
    /// </summary>
    public class DcpType
    {
        /// <summary>
        /// The name of the XML element that represents DCPType.
        /// </summary>
        public const string XmlName = "DCPType";

        /// <summary>
        /// The Http property contains the HTTP Get and Post addresses.
        /// </summary>
        public Http Http = null;

        /// <summary>
        /// Reads a DcpType from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read DcpType object.</returns>
        public static DcpType ReadFrom(OgcXmlReader reader)
        {
            try
            {
                DcpType dcpType = new DcpType();
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == XmlName))
                    {
                        if (reader.NodeType == XmlNodeType.Element && reader.Name == Http.XmlName)
                        {
                            dcpType.Http = OgcConnector.Capabilities.Http.ReadFrom(reader);
                        }
                        reader.Read();
                    }
                }
                return dcpType;
            }
            catch (Exception exception)
            {
                // Do not recatch OgcConnectorExceptions
                if (exception is OgcConnectorException)
                {
                    throw exception;
                }
                else
                {
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", DcpType.XmlName), exception);
                }
            }
        }
    }
}
