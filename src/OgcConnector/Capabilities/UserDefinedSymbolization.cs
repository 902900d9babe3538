using System;
using System.Linq;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Represents SLD Support Element from GetCapabilities responses.
    /// </summary>
    public class UserDefinedSymbolization
    {
        /// <summary>
        /// The name of the XML element that represents UserDefinedSymbolization.
        /// </summary>
        public const string XmlName = "UserDefinedSymbolization";

        /// <summary>
        /// The SupportSLD property determines if the server supports the SLD format speicification or not.
        /// </summary>
        public bool SupportSld = false;

        /// <summary>
        /// The UserLayer property determines if the server supports named layer references to a named layer or not.
        /// </summary>
        public bool UserLayer = false;

        /// <summary>
        /// The UserStyle property determines if the server supports user defined styles specified in an sld file or not.
        /// </summary>
        public bool UserStyle = false;

        /// <summary>
        /// The RemoteWfs property determines if the server supports remote wfs layers for GetMap requests or not.
        /// </summary>
        public bool RemoteWfs = false;

        /// <summary>
        /// Reads a UserDefinedSymbolization from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read UserDefinedSymbolization object.</returns>
        public static UserDefinedSymbolization ReadFrom(OgcXmlReader reader)
        {
            // Only attributes are read. Child content is not consumed, and the reader is left on
            // the start tag, so the caller's loop steps into any children.
            try
            {
                UserDefinedSymbolization userDefinedSymbolization = new UserDefinedSymbolization();

                // Loop through the attributes.
                if (reader.HasAttributes)
                {
                    while (reader.MoveToNextAttribute())
                    {
                        string value = reader.ReadContentAsString();
                        if (value.Length > 0)
                        {
                            // Attribute names are matched case-sensitively: RemoteWFS in the
                            // document fills RemoteWfs.
                            switch (reader.Name)
                            {
                                case "SupportSLD":
                                    // "1", or "true" as newer versions write it, means true; "0",
                                    // "false" or other text gives false. An empty attribute is
                                    // skipped and keeps false.
                                    userDefinedSymbolization.SupportSld = (value == "1" || value == "true");
                                    break;

                                case "UserLayer":
                                    userDefinedSymbolization.UserLayer = (value == "1" || value == "true");
                                    break;

                                case "UserStyle":
                                    userDefinedSymbolization.UserStyle = (value == "1" || value == "true");
                                    break;

                                case "RemoteWFS":
                                    userDefinedSymbolization.RemoteWfs = (value == "1" || value == "true");
                                    break;
                            }
                        }
                    }
                    // Move the reader back to the element node.
                    reader.MoveToElement();
                }

                return userDefinedSymbolization;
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
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", UserDefinedSymbolization.XmlName), exception);
                }
            }
        }
    }
}
