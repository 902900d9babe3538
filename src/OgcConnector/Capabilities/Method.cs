using System;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Represents HTTP Get and Post element.
    /// </summary>
    public class Method
    {
        private MethodName _methodName;

        /// <summary>
        /// Initializes a new instance of the <see cref="Method"/> class.
        /// </summary>
        /// <param name="methodName">HTTP method of the element.</param>
        public Method(MethodName methodName)
        {
            _methodName = methodName;
        }

        /// <summary>
        /// Gets the HTTP method.
        /// </summary>
        public MethodName MethodName
        {
            get { return _methodName; }
        }
        /// <summary>
        /// The OnlineResource property contains a URI description of an http connection method.
        /// </summary>
        public string OnlineResource = null;

        /// <summary>
        /// Reads a Method from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <param name="methodName">MethodName to read from the current XmlNode.</param>
        /// <returns>Read Method object.</returns>
        public static Method ReadFrom(OgcXmlReader reader, MethodName methodName)
        {
            // The enum name doubles as the element name, so MethodName.Get ends the loop at
            // </Get>. The match is case-sensitive.
            string name = methodName.ToString();
            try
            {
                Method httpMethod = new Method(methodName);
                // An empty element yields a Method whose OnlineResource is null.
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == name))
                    {
                        // Only OnlineResource is read and other children are passed over. A
                        // repeated OnlineResource overwrites the earlier one.
                        if ((reader.NodeType == XmlNodeType.Element) && (reader.Name == "OnlineResource"))
                        {
                            httpMethod.OnlineResource = reader.ReadOnlineResource();
                        }
                        reader.Read();
                    }
                }
                return httpMethod;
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
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", name), exception);
                }
            }
        }
    }
}
