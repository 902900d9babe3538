using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Represents Layer element.
    /// </summary>
    public class Layer
    {
        /// <summary>
        /// The name of the XML element that represents Layer.
        /// </summary>
        public const string XmlName = "Layer";

        /// <summary>
        /// The Abstract property contains an abstract describing the layer.
        /// </summary>
        public string Abstract = null;

        /// <summary>
        /// The BoundingBoxes property contains bounding boxes in different CRS/SRS. This property may be empty because it is not mandatory.
        /// </summary>
        public BoundingBoxes BoundingBoxes = new BoundingBoxes();

        /// <summary>
        /// The Name property contains the name of the layer.
        /// </summary>
        public string Name = null;

        /// <summary>
        /// The Queryable property determines whether the GetFeatureInfo wms operation may be used on this layer or not.
        /// </summary>
        public bool Queryable = false;

        /// <summary>
        /// The Title property contains the title of the layer.
        /// </summary>
        public string Title = null;

        /// <summary>
        /// The ScaleHint property contains the scale interval recommended by the server of use.
        /// </summary>
        public ScaleHint ScaleHint = null;

        /// <summary>
        /// The LatLonBoundingBox property contains a bounding box written in latitude and longitude coordinates.
        /// </summary>
        public LatLonBoundingBox LatLonBoundingBox = null;

        /// <summary>
        /// The KeywordList property contains the keywords related to the layer.
        /// </summary>
        public KeywordList KeywordList = null;

        /// <summary>
        /// The Layers property contains nested children layers.
        /// </summary>
        public List<Layer> Layers = new List<Layer>();

        /// <summary>
        /// The SRS property contains a list of layer SRS (Spacial Reference System).
        /// </summary>
        public List<string> SRS = new List<string>();

        /// <summary>
        /// The Style property contains the style object associated to this layer if it exists.
        /// </summary>
        public Style Style = null;

        /// <summary>
        /// Reads a Layer from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read Layer object.</returns>
        public static Layer ReadFrom(OgcXmlReader reader)
        {
            // Reads one Layer element. The reader must start on its start tag, and it ends on the
            // closing tag, or stays on the start tag when the element is empty.
            try
            {
                Layer layer = new Layer();
                // Loop through the attributes.
                if (reader.HasAttributes)
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string value = reader.ReadContentAsString();
                        if (value.Length > 0)
                        {
                            if (reader.Name=="queryable")
                            {
                                // Only the exact text "1" sets Queryable; "0", "true" or anything
                                // else leaves it false. An empty attribute is skipped and keeps
                                // the default.
                                layer.Queryable = value == "1";
                            }
                        }
                    }
                    // Move the reader back to the element node.
                    reader.MoveToElement();
                }
                // IsEmptyElement only means something on the element node, which is why the reader
                // was moved back from the last attribute before this check.
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    // Nested layers consume their own end tag, and the Read at the bottom steps
                    // past it, so an inner </Layer> never ends this loop.
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == XmlName))
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            // Unrecognised elements are skipped as a whole, so a Name or Title
                            // nested inside one, e.g. Attribution, is not read as the layer's own.
                            switch (reader.Name)
                            {
                                case "Abstract":
                                    layer.Abstract = reader.ReadString();
                                    break;

                                case "Name":
                                    layer.Name = reader.ReadString();
                                    break;

                                case "SRS":
                                case "CRS":
                                    // Splits on single spaces and drops empty pieces, so
                                    // "EPSG:4326  EPSG:3857" gives two codes. SRS and CRS add to
                                    // one list and duplicates are kept.
                                    string[] SRS_tab = reader.ReadString().Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);
                                    for (int i = SRS_tab.GetLowerBound(0); i <= SRS_tab.GetUpperBound(0); i++)
                                    {
                                        layer.SRS.Add(SRS_tab[i]);
                                    }
                                    break;

                                case "Title":
                                    layer.Title = reader.ReadString();
                                    break;

                                case "BoundingBox":
                                    layer.BoundingBoxes.Add(BoundingBox.ReadFrom(reader));
                                    break;

                                case "ScaleHint":
                                    // A ScaleHint element replaces the whole object and discards
                                    // bounds set by earlier denominator elements.
                                    layer.ScaleHint = ScaleHint.ReadFrom(reader);
                                    break;

                                case "MinScaleDenominator":
                                    // Created on demand so separate min and max elements fill one
                                    // shared ScaleHint. Empty or non-numeric text leaves the bound
                                    // unchanged.
                                    if (layer.ScaleHint == null) layer.ScaleHint = new ScaleHint();
                                    string MinScale = reader.ReadString();
                                    if (MinScale != "" && Utils.IsNumeric(MinScale))
                                    {
                                        layer.ScaleHint.min = Utils.PunComa(MinScale);
                                    }
                                    break;
                                case "MaxScaleDenominator":
                                    if (layer.ScaleHint == null) layer.ScaleHint = new ScaleHint();
                                    string MaxScale = reader.ReadString();
                                    if (MaxScale != "" && Utils.IsNumeric(MaxScale))
                                    {
                                        layer.ScaleHint.max = Utils.PunComa(MaxScale);
                                    }
                                    break;

                                case "KeywordList":
                                    layer.KeywordList = OgcConnector.Capabilities.KeywordList.ReadFrom(reader);
                                    break;

                                case "LatLonBoundingBox":
                                    layer.LatLonBoundingBox = OgcConnector.Capabilities.LatLonBoundingBox.ReadFrom(reader);
                                    break;
                                // Both bounding box forms write the same field, so the last one
                                // read wins.
                                case "EX_GeographicBoundingBox":
                                    layer.LatLonBoundingBox = OgcConnector.Capabilities.LatLonBoundingBox.Read130(reader);
                                    break;

                                // Add this layers nested child layer.
                                case XmlName:
                                    layer.Layers.Add(ReadFrom(reader));
                                    break;

                                // Style
                                case "Style":
                                    // Each Style replaces the previous one, so only a layer's last
                                    // Style is kept.
                                    layer.Style = OgcConnector.Capabilities.Style.ReadFrom(reader);
                                    break;

                                // Skip leaves the reader on the node after the element, so the
                                // loop's check comes before any further Read.
                                default:
                                    reader.Skip();
                                    continue;
                            }
                        }

                        reader.Read();
                    }
                }

                return layer;
            }
            catch (Exception exception)
            {
                // Errors already wrapped by a nested reader pass through so the message names the
                // innermost element. Anything else is wrapped with this element's name.
                if (exception is OgcConnectorException)
                {
                    throw exception;
                }
                else
                {
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", Layer.XmlName), exception);
                }
            }
        }
    }
}
