/*
 * Builds a ContactInformation from the reader's current start tag. Four children are read as plain
 * text, while ContactPersonPrimary and ContactAddress are handed to their own ReadFrom methods.
 * Each nested reader consumes its element up to its own end tag, and the shared Read at the bottom
 * of the loop steps past that tag, so the outer loop resumes after the nested element. Errors come
 * out as OgcConnectorException.
 */
using System;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Represents ContactInformation element, the people to contact about the service.
    /// </summary>
    public class ContactInformation
    {
        /// <summary>
        /// The name of the XML element that represents ContactInformation.
        /// </summary>
        public const string XmlName = "ContactInformation";

        /// <summary>
        /// Holds a nested object built by ContactPersonPrimary.ReadFrom, not text.
        /// </summary>
        public ContactPersonPrimary ContactPersonPrimary = null;

        public string ContactPosition = null;

        public ContactAddress ContactAddress = null;

        public string ContactVoiceTelephone = null;

        public string ContactFacsimileTelephone = null;

        public string ContactElectronicMailAddress = null;

        /// <summary>
        /// Reads a ContactInformation from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read ContactInformation object.</returns>
        public static ContactInformation ReadFrom(OgcXmlReader reader)
        {
            // Fields whose elements are absent stay null.
            try
            {
                ContactInformation contactInformation = new ContactInformation();
                // An empty element returns at once and leaves the reader on the self-closing tag
                // for the caller to pass.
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
                                case "ContactPersonPrimary":
                                    // The nested call starts on the child's start tag and returns
                                    // on its end tag, or on that same tag if the child is empty.
                                    // Either way, the Read below moves on to the next sibling.
                                    contactInformation.ContactPersonPrimary = OgcConnector.Capabilities.ContactPersonPrimary.ReadFrom(reader);
                                    break;

                                case "ContactPosition":
                                    // A repeated text child overwrites the earlier value.
                                    contactInformation.ContactPosition = reader.ReadString();
                                    break;

                                case "ContactAddress":
                                    contactInformation.ContactAddress = OgcConnector.Capabilities.ContactAddress.ReadFrom(reader);
                                    break;

                                case "ContactVoiceTelephone":
                                    contactInformation.ContactVoiceTelephone = reader.ReadString();
                                    break;

                                case "ContactFacsimileTelephone":
                                    contactInformation.ContactFacsimileTelephone = reader.ReadString();
                                    break;

                                case "ContactElectronicMailAddress":
                                    contactInformation.ContactElectronicMailAddress = reader.ReadString();
                                    break;
                            }
                        }
                        reader.Read();
                    }
                }
                return contactInformation;
            }
            catch (Exception exception)
            {
                // Do not recatch OgcConnectorExceptions
                if (exception is OgcConnectorException)
                {
                    // A failure inside ContactPersonPrimary or ContactAddress arrives here already
                    // wrapped and is rethrown unchanged. The message then names the inner element,
                    // e.g. ContactAddress, rather than ContactInformation.
                    throw exception;
                }
                else
                {
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", ContactInformation.XmlName), exception);
                }
            }
        }
    }
}
