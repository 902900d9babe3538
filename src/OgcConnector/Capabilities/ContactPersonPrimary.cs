/*
 * Builds a ContactPersonPrimary from the reader's current start tag, keeping the text of its
 * ContactPerson and ContactOrganization children and ignoring other nodes. It returns with the
 * reader on its own end tag, which the ContactInformation loop expects before its next Read.
 */
using System;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Represents ContactPersonPrimary element.
    /// </summary>
    public class ContactPersonPrimary
    {
        /// <summary>
        /// The name of the XML element that represents ContactPersonPrimary.
        /// </summary>
        public const string XmlName = "ContactPersonPrimary";

        public string ContactPerson = null;

        public string ContactOrganization = null;

        /// <summary>
        /// Reads a ContactPersonPrimary from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <returns>Read ContactPersonPrimary object.</returns>
        public static ContactPersonPrimary ReadFrom(OgcXmlReader reader)
        {
            // Fields whose elements are absent stay null.
            try
            {
                ContactPersonPrimary contactPersonPrimary = new ContactPersonPrimary();
                // With <ContactPersonPrimary/> nothing is consumed and the reader is not moved.
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    // The loop ends only at an end tag named ContactPersonPrimary; end tags of its
                    // children and of unknown elements are passed over.
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == XmlName))
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            switch (reader.Name)
                            {
                                case "ContactPerson":
                                    // ReadString gives the child's text and leaves the reader on
                                    // that child's end tag.
                                    contactPersonPrimary.ContactPerson = reader.ReadString();
                                    break;

                                case "ContactOrganization":
                                    contactPersonPrimary.ContactOrganization = reader.ReadString();
                                    break;
                            }
                        }
                        reader.Read();
                    }
                }
                return contactPersonPrimary;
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
                    // The original error is kept as the inner exception, and ContactInformation
                    // rethrows this exception as is.
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", ContactPersonPrimary.XmlName), exception);
                }
            }
        }
    }
}
