using System;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// The geographic bounding box of a layer: LatLonBoundingBox before WMS 1.3, and
    /// EX_GeographicBoundingBox from 1.3 on.
    /// </summary>
    public class LatLonBoundingBox : BoundingBox
    {
        /// <summary>
        /// The name of the XML element associated with this object.
        /// </summary>
        public new const string XmlName = "LatLonBoundingBox";

        /// <summary>
        /// The name of the WMS 1.3 XML element associated with this object.
        /// </summary>
        public const string XmlName130 = "EX_GeographicBoundingBox";

        /// <summary>
        /// Reads a LatLonBoundingBox element (coordinates in attributes).
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read LatLonBoundingBox object.</returns>
        public static new LatLonBoundingBox ReadFrom(OgcXmlReader reader)
        {
            return (LatLonBoundingBox)ReadFrom(reader, new LatLonBoundingBox(), XmlName);
        }

        /// <summary>
        /// Reads an EX_GeographicBoundingBox element (coordinates in child elements), labelled
        /// CRS:84.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read LatLonBoundingBox object.</returns>
        public static LatLonBoundingBox Read130(OgcXmlReader reader)
        {
            try
            {
                LatLonBoundingBox boundingBox = new LatLonBoundingBox();
                boundingBox.SRS = "CRS:84";
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == XmlName130))
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            switch (reader.Name)
                            {
                                case "westBoundLongitude":
                                    boundingBox.MinX = Utils.PunComa(reader.ReadString());
                                    break;
                                case "eastBoundLongitude":
                                    boundingBox.MaxX = Utils.PunComa(reader.ReadString());
                                    break;
                                case "southBoundLatitude":
                                    boundingBox.MinY = Utils.PunComa(reader.ReadString());
                                    break;
                                case "northBoundLatitude":
                                    boundingBox.MaxY = Utils.PunComa(reader.ReadString());
                                    break;
                            }
                        }
                        reader.Read();
                    }
                }
                return boundingBox;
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
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", XmlName130), exception);
                }
            }
        }
    }
}
