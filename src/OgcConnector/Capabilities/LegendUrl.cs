using System;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Represents LegendURL element, holding the location of an explicit legend graphic.
    /// </summary>
    public class LegendUrl
    {
        /// <summary>
        /// The name of the XML element that represens LegendURL.
        /// </summary>
        public const string XmlName = "LegendURL";

        /// <summary>
        /// The Width property contains the widt of the graphic representation, in pixels.
        /// </summary>
        public int Width = 0;

        /// <summary>
        /// The Height property contains the height of the graphic representation, in pixels.
        /// </summary>
        public int Height = 0;

        /// <summary>
        /// The Format property contains a MIME format definition for the graphic
        /// resource, e.g. image/gif.
        /// </summary>
        public string Format = null;

        /// <summary>
         /// The OnlineResource property contains a URI description for the online resource.
        /// </summary>
        public string OnlineResource = null;

        /// <summary>
        /// Reads the LegendUrl from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read legend URL object.</returns>
        public static LegendUrl ReadFrom(OgcXmlReader reader)
        {
            // Reads one LegendURL element. Width and height come from attributes, and Format and
            // OnlineResource come from child elements. The reader ends on the closing tag, or
            // stays on the start tag when the element is empty.
            try
            {
                LegendUrl legendUrl = new LegendUrl();

                // Loop through the attributes.
                if (reader.HasAttributes)
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string value = reader.ReadContentAsString();
                        if (value.Length > 0)
                        {
                            switch (reader.Name)
                            {
                                case "width":
                                    // Non-integer text such as "12.5" throws FormatException, and
                                    // values outside the int range throw OverflowException. Both
                                    // surface as an OgcConnectorException naming LegendURL. An
                                    // absent attribute leaves 0.
                                    legendUrl.Width = Convert.ToInt32(value);                                    
                                    break;

                                case "height":
                                    legendUrl.Height = Convert.ToInt32(value);
                                    break;
                            }
                        }
                    }
                    // Move the reader back to the element node.
                    reader.MoveToElement();
                }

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
                                case "Format":
                                    // A repeated Format or OnlineResource overwrites the earlier
                                    // value.
                                    legendUrl.Format = reader.ReadString();
                                    break;

                                case "OnlineResource":
                                    legendUrl.OnlineResource = reader.ReadOnlineResource();
                                    break;
                            }
                        }

                        reader.Read();
                    }
                }

                return legendUrl;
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
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", LegendUrl.XmlName), exception);
                }
            }
        }
    }
}
