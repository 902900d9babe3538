using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Represents KeywordList element.
    /// </summary>
    public class KeywordList
    {
        /// <summary>
        /// The name of the XML element that represents KeywordList.
        /// </summary>
        public const string XmlName = "KeywordList";

        /// <summary>
        /// The Keywords property contains the keywords in document order.
        /// </summary>
        public List<string> Keywords = new List<string>();

        /// <summary>
        /// Reads a KeywordList from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read KeywordList object.</returns>
        public static KeywordList ReadFrom(OgcXmlReader reader)
        {
            try
            {
                KeywordList keywordList = new KeywordList();
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == XmlName))
                    {
                        if (reader.NodeType == XmlNodeType.Element && reader.Name == "Keyword")
                        {
                            keywordList.Keywords.Add(reader.ReadString());
                        }
                        reader.Read();
                    }
                }
                return keywordList;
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
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", KeywordList.XmlName), exception);
                }
            }
        }
    }
}
