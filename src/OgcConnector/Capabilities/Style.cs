using System;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Represents Style element.
    /// </summary>
    public class Style
    {
        /// <summary>
        /// The name of the XML element that represens Style.
        /// </summary>
        public const string XmlName = "Style";

        /// <summary>
        /// The Abstract property contains an abstract describing the style.
        /// </summary>
        public string Abstract = null;

        /// <summary>
        /// The LegendUrl property contains the URL to fetch an explicit request for a legend graphic associated with a stylename for a layer.
        /// </summary>
        public LegendUrl LegendUrl = null;

        /// <summary>
        /// The Name property contains the name of the style.
        /// </summary>
        public string Name = null;

        /// <summary>
        /// The Title property contains the title of the style.
        /// </summary>
        public string Title = null;

        /// <summary>
        /// Reads a Style from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read style object.</returns>
        public static Style ReadFrom(OgcXmlReader reader)
        {
            // Reads one Style element. An empty element yields a Style with every field null.
            try
            {
                Style style = new Style();

                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == XmlName))
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            // Unmatched children are stepped into, so a Name or Title nested below
                            // one of them replaces the style's own.
                            switch (reader.Name)
                            {
                                case "Abstract":
                                    style.Abstract = reader.ReadString();
                                    break;

                                case "Name":
                                    style.Name = reader.ReadString();
                                    break;

                                case "Title":
                                    style.Title = reader.ReadString();
                                    break;

                                case "LegendURL":
                                    // LegendUrl.ReadFrom consumes the whole LegendURL element, so
                                    // its Format and OnlineResource never reach this switch. A
                                    // second LegendURL replaces the first.
                                    style.LegendUrl = OgcConnector.Capabilities.LegendUrl.ReadFrom(reader);
                                    break;
                            }
                        }

                        reader.Read();
                    }
                }

                return style;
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
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", Style.XmlName), exception);
                }
            }
        }
    }
}
