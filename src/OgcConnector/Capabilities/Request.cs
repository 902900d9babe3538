using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Holds the request information about available WMS operations.
    /// </summary>
    public class Request
    {
        /// <summary>
        /// The name of the XML element that represents Request.
        /// </summary>
        public const string XmlName = "Request";

        /// <summary>
        /// The Operations property contains a list of all supported wms operation types.
        /// </summary>
        public Dictionary<OperationName, Operation> Operations = new Dictionary<OperationName, Operation>();

        /// <summary>
        /// Reads a Request from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read request object.</returns>
        public static Request ReadFrom(OgcXmlReader reader)
        {
            // Get all operation names.
            List<string> operationNames = new List<string>(Enum.GetNames(typeof(OperationName)));

            try
            {
                Request request = new Request();
                if (!reader.IsEmptyElement)
                {
                    reader.Read();
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == XmlName))
                    {
                        // Only children whose names exactly match an OperationName member are
                        // read. Other elements are stepped into and passed over.
                        if (reader.NodeType == XmlNodeType.Element &&
                            operationNames.IndexOf(reader.Name) >=0)
                        {
                            // Parse cannot fail here because the name was taken from the enum's
                            // own list.
                            OperationName operationName = (OperationName)Enum.Parse(typeof(OperationName), reader.Name);
                            // The Operation is parsed first. A repeated operation element then
                            // makes Add throw, which surfaces as an OgcConnectorException naming
                            // Request.
                            request.Operations.Add(operationName, Operation.ReadFrom(reader, operationName));
                        }
                        reader.Read();
                    }
                }
                return request;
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
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", Request.XmlName), exception);
                }
            }
        }
    }
}
