/*
 * Parses the root element of a capabilities response into its Capability and Service sections and
 * records the server version. The version attribute is stored on the OgcXmlReader before any child
 * element is read, so the child readers handed that reader can consult it. Any exception that is
 * not already an OgcConnectorException is wrapped with the element name.
 */
using System.Xml;
using OgcConnector.Capabilities;

namespace OgcConnector
{
    public class OgcCapabilities : OgcResponse
    {
        public Capability Capability;
        /// <summary>
        /// The version of the OGC server, for example 1.1.1.
        /// </summary>
        public string Version;

        /// <summary>
        /// The name of the XML element associated with this object.
        /// </summary>
        public string XmlName;

        public Service Service;



        #region Static Methods
        /// <summary>
        /// Reads a OgcCapabilities class from the specified XmlReader.
        /// </summary>
        /// <param name="xmlReader">The XmlReader to read.</param>
        /// <returns>The OgcCapabilities class.</returns>
        public static OgcCapabilities ReadFrom(XmlReader xmlReader)
        {
            // Used in the error message if reading fails before the root element's name is known.
            string xmlName = "Capabilities";
            try
            {
                // A plain XmlReader is wrapped so the child ReadFrom methods get the OgcXmlReader
                // type they require.
                OgcXmlReader ogcXmlReader = xmlReader as OgcXmlReader;

                if (ogcXmlReader == null) ogcXmlReader = new OgcXmlReader(xmlReader);

                OgcCapabilities capabilities = new OgcCapabilities();
                // The root's own name, such as WMS_Capabilities or WFS_Capabilities, is the end
                // tag that stops the loop below.
                xmlName = ogcXmlReader.Name;

                if (ogcXmlReader.HasAttributes)
                {
                    while (ogcXmlReader.MoveToNextAttribute())
                    {
                        string content = ogcXmlReader.ReadContentAsString();
                        if ((content.Length > 0) && (ogcXmlReader.Name == "version"))
                        {
                            capabilities.Version = content;
                            // Set here because child sections are read after this point.
                            ogcXmlReader.Version = content;
                        }
                    }
                    ogcXmlReader.MoveToElement();
                }


                // An empty root element returns capabilities whose Capability and Service stay
                // null.
                if (!ogcXmlReader.IsEmptyElement)
                {
                    ogcXmlReader.Read();
                    // Elements other than Capability and Service are not skipped as a whole; the
                    // reader moves through them node by node until the root's end tag.
                    while (ogcXmlReader.NodeType != XmlNodeType.EndElement ||
                      ogcXmlReader.Name != xmlName)
                    {
                        if (ogcXmlReader.NodeType == XmlNodeType.Element)
                        {
                            switch (ogcXmlReader.Name)
                            {
                                case "Capability":
                                    capabilities.Capability = Capability.ReadFrom(ogcXmlReader);
                                    break;
                                case "Service":
                                    capabilities.Service = Service.ReadFrom(ogcXmlReader);
                                    break;
                            }
                        }
                        // Advances from wherever the reader was left, including after a child
                        // ReadFrom returns.
                        ogcXmlReader.Read();
                    }
                }

                capabilities.XmlName = xmlName;
                return capabilities;
            }
            catch (System.Exception ex)
            {
                if (ex is Exceptions.OgcConnectorException)
                    throw ex;
                throw new Exceptions.OgcConnectorException(string.Format("Could not read {0} element.", xmlName), ex);
            }
        }
        #endregion
    }
}
