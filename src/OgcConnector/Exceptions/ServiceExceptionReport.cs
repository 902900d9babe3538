using System;
using System.Collections.Generic;
using System.Xml;

namespace OgcConnector.Exceptions
{
    /// <summary>
    /// An error report sent by the server instead of the requested document.
    /// </summary>
    public class ServiceExceptionReport
    {
        /// <summary>
        /// The name of the XML element that represents ServiceExceptionReport.
        /// </summary>
        public const string XmlName = "ServiceExceptionReport";

        /// <summary>
        /// The text of each ServiceException, trimmed, in report order.
        /// </summary>
        public List<string> ServiceExceptions = new List<string>();

        /// <summary>
        /// Reads a ServiceExceptionReport from reader, which must be on its start tag.
        /// </summary>
        /// <param name="reader">XmlReader to read from.</param>
        /// <returns>Read ServiceExceptionReport object.</returns>
        public static ServiceExceptionReport ReadFrom(XmlReader reader)
        {
            try
            {
                ServiceExceptionReport report = new ServiceExceptionReport();
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == XmlName))
                    {
                        if (reader.NodeType == XmlNodeType.Element && reader.Name == "ServiceException")
                        {
                            report.ServiceExceptions.Add(reader.ReadString().Trim());
                        }
                        reader.Read();
                    }
                }
                return report;
            }
            catch (Exception exception)
            {
                throw new OgcConnectorException(string.Format("Could not read {0} element.", XmlName), exception);
            }
        }
    }
}
