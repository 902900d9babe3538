using System;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Type meta data about the WMS service.
    /// </summary>
    public class Service
    {
        /// <summary>
        /// The name of the XML element that represents Service.
        /// </summary>
        public const string XmlName = "Service";

        /// <summary>
        /// The Abstract of the service.
        /// </summary>
        public string Abstract = null;

        /// <summary>
        /// The AccessConstraints restricted set imposed in accessing the service, or blank if none.
        /// </summary>
        public string AccessContraints = null;

        /// <summary>
        /// The Fees imposed in connection to using the service, or blank if none.
        /// </summary>
        public string Fees = null;

        /// <summary>
        /// The Name of service.
        /// </summary>
        public string Name = null;

        /// <summary>
        /// The Title of service.
        /// </summary>
        public string Title = null;

        /// <summary>
        /// The OnlineResource, a URL giving online information about the service.
        /// </summary>
        public string OnlineResource = null;

        /// <summary>
        /// The KeywordList that hold a list of keywords relevant to the service.
        /// </summary>
        public KeywordList KeywordList = null;

        /// <summary>
        /// The ContactInformation for the service.
        /// </summary>
        public ContactInformation ContactInformation = null;

        /// <summary>
        /// Reads a Service from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read service object.</returns>
        public static Service ReadFrom(OgcXmlReader reader)
        {
            // Reads the Service block. The reader must start on its start tag, and it ends on the
            // closing tag, or stays on the start tag when the block is empty.
            try
            {
                Service service = new Service();
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == XmlName))
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            // Element names are matched exactly and case-sensitively. Unmatched
                            // elements are stepped into, not skipped, so a Name or Title nested
                            // inside one overwrites the service's own value.
                            switch (reader.Name)
                            {
                                case "Abstract":
                                    // Fields whose elements are absent stay null, not empty.
                                    service.Abstract = reader.ReadString();
                                    break;

                                case "AccessConstraints":
                                    service.AccessContraints = reader.ReadString();
                                    break;

                                case "Fees":
                                    service.Fees = reader.ReadString();
                                    break;

                                case "Name":
                                    service.Name = reader.ReadString();
                                    break;

                                case "Title":
                                    service.Title = reader.ReadString();
                                    break;

                                case "OnlineResource":
                                    service.OnlineResource = reader.ReadOnlineResource();
                                    break;

                                case "KeywordList":
                                    service.KeywordList = OgcConnector.Capabilities.KeywordList.ReadFrom(reader);
                                    break;

                                case "ContactInformation":
                                    service.ContactInformation = OgcConnector.Capabilities.ContactInformation.ReadFrom(reader);
                                    break;
                            }
                        }
                        // Advances past the node the branch stopped on, including a closing tag
                        // left by a nested reader.
                        reader.Read();
                    }
                }
                return service;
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
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", Service.XmlName), exception);
                }
            }
        }
    }
}
