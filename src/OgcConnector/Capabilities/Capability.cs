using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Represents Capability element: the operations, exception formats and layers of the server.
    /// </summary>
    public class Capability
    {
        /// <summary>
        /// The name of the XML element that represents Capability.
        /// </summary>
        public const string XmlName = "Capability";

        /// <summary>
        /// The Request property contains the operations the server offers.
        /// </summary>
        public Request Request = null;

        /// <summary>
        /// The ExceptionFormats property contains the formats the server can report errors in.
        /// </summary>
        public List<string> ExceptionFormats = new List<string>();

        /// <summary>
        /// The UserDefinedSymbolization property contains the server's SLD support.
        /// </summary>
        public UserDefinedSymbolization UserDefinedSymbolization = null;

        /// <summary>
        /// The Layer property contains the top layer, which holds the others nested.
        /// </summary>
        public Layer Layer = null;

        /// <summary>
        /// Reads a Capability from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read Capability object.</returns>
        public static Capability ReadFrom(OgcXmlReader reader)
        {
            try
            {
                Capability capability = new Capability();
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == XmlName))
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            switch (reader.Name)
                            {
                                case "Request":
                                    capability.Request = OgcConnector.Capabilities.Request.ReadFrom(reader);
                                    break;

                                case "Exception":
                                    ReadExceptionFormats(reader, capability);
                                    break;

                                case "UserDefinedSymbolization":
                                    capability.UserDefinedSymbolization = OgcConnector.Capabilities.UserDefinedSymbolization.ReadFrom(reader);
                                    break;

                                case "Layer":
                                    capability.Layer = OgcConnector.Capabilities.Layer.ReadFrom(reader);
                                    break;
                            }
                        }

                        reader.Read();
                    }
                }
                return capability;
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
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", Capability.XmlName), exception);
                }
            }
        }

        /// <summary>
        /// Adds the text of each Format child of Exception, e.g. "application/vnd.ogc.se_xml".
        /// </summary>
        private static void ReadExceptionFormats(OgcXmlReader reader, Capability capability)
        {
            if (!reader.IsEmptyElement)
            {
                // Next node
                reader.Read();
                while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == "Exception"))
                {
                    if (reader.NodeType == XmlNodeType.Element && reader.Name == "Format")
                    {
                        capability.ExceptionFormats.Add(reader.ReadString());
                    }

                    reader.Read();
                }
            }
        }
    }
}
