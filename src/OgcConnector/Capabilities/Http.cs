using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Represents HTTP element, holding the Get and Post methods of an operation.
    /// </summary>
    public class Http
    {
        /// <summary>
        /// The name of the XML element that represents HTTP.
        /// </summary>
        public const string XmlName = "HTTP";

        /// <summary>
        /// The Methods property contains the HTTP methods offered, by name.
        /// </summary>
        public Dictionary<MethodName, Method> Methods = new Dictionary<MethodName, Method>();

        /// <summary>
        /// Reads a Http from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read Http object.</returns>
        public static Http ReadFrom(OgcXmlReader reader)
        {
            try
            {
                Http http = new Http();
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == XmlName))
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            // A repeated method replaces the earlier one.
                            switch (reader.Name)
                            {
                                case "Get":
                                    http.Methods[MethodName.Get] = Method.ReadFrom(reader, MethodName.Get);
                                    break;

                                case "Post":
                                    http.Methods[MethodName.Post] = Method.ReadFrom(reader, MethodName.Post);
                                    break;
                            }
                        }
                        reader.Read();
                    }
                }
                return http;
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
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", Http.XmlName), exception);
                }
            }
        }
    }
}
