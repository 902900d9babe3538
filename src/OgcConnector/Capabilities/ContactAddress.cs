/*
 * Builds a ContactAddress from the reader's current ContactAddress start tag. It copies the text
 * of six known child elements into string fields and ignores other nodes. It returns with the
 * reader on the closing tag, so the caller's next Read moves past it. Any error that is not
 * already an OgcConnectorException is wrapped in one that names this element.
 */
using System;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Represents ContactAddress element.
    /// </summary>
    public class ContactAddress
    {
        /// <summary>
        /// The name of the XML element that represents ContactAddress.
        /// </summary>
        public const string XmlName = "ContactAddress";

        /// <summary>
        /// These six fields are filled only by ReadFrom, and a child that appears twice keeps its
        /// later text.
        /// </summary>
        public string AddressType = null;

        public string Address = null;

        public string City = null;

        public string StateOrProvince = null;

        public string PostCode = null;

        public string Country = null;

        /// <summary>
        /// Reads a ContactAddress from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read ContactAddress object.</returns>
        public static ContactAddress ReadFrom(OgcXmlReader reader)
        {
            // Fields whose elements are absent stay null.
            try
            {
                ContactAddress contactAddress = new ContactAddress();
                // A self-closing <ContactAddress/> skips the loop and returns an empty object,
                // with the reader still on that tag.
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    // Unknown children are walked through node by node rather than skipped whole,
                    // so an element with a field's name anywhere below them is still read into
                    // that field.
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == XmlName))
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            switch (reader.Name)
                            {
                                case "AddressType":
                                    // ReadString returns the child's text and stops on the child's
                                    // end tag, which the Read at the bottom of the loop then
                                    // passes.
                                    contactAddress.AddressType = reader.ReadString();
                                    break;

                                case "Address":
                                    contactAddress.Address = reader.ReadString();
                                    break;

                                case "City":
                                    contactAddress.City = reader.ReadString();
                                    break;

                                case "StateOrProvince":
                                    contactAddress.StateOrProvince = reader.ReadString();
                                    break;

                                case "PostCode":
                                    contactAddress.PostCode = reader.ReadString();
                                    break;

                                case "Country":
                                    contactAddress.Country = reader.ReadString();
                                    break;
                            }
                        }
                        reader.Read();
                    }
                }
                return contactAddress;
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
                    // The message reads "Could not read ContactAddress element.", and the reader's
                    // own error is kept as the inner exception.
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", ContactAddress.XmlName), exception);
                }
            }
        }
    }
}
