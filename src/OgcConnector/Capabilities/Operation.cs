/*
 * Parses one operation element of a capabilities document into an Operation holding its response
 * formats, its schema description language and the DCPType with per-method endpoints.
 * Request.ReadFrom calls ReadFrom with the reader on the operation's start element, whose name
 * equals an OperationName member, and the loop reads until the matching end element. Format
 * children and the child elements of a ResultFormat both add to Formats. HttpGetOnlineResource and
 * HttpPostOnlineResource then look up the Get or Post entry in DcpType.Http.Methods and return
 * null when any link is absent.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using OgcConnector.Exceptions;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Represents WMS Operations.
    /// </summary>
    public class Operation
    {
         /// <summary>
         /// Set only by the constructor and exposed only through the read-only OperationName
         /// property.
         /// </summary>
         private OperationName _operationName;

        /// <summary>
        /// Initializes a new instance of the <see cref="Operation"/> class.
        /// </summary>
        /// <param name="operationName">OperationName of the operation.</param>
        public Operation(OperationName operationName)
        {
            _operationName = operationName;
        }

        /// <summary>
        /// The DcpType property contains the HTTP Get and Post object.
        /// </summary>
        public DcpType DcpType;

        /// <summary>
        /// The Formats property contains a list of supported reponse formats, e.g. image/png.
        /// </summary>
        public List<string> Formats = new List<string>();

        /// <summary>
        /// Gets the operation name.
        /// </summary>
        public OperationName OperationName
        {
            get { return _operationName; }
        }

        /// <summary>
        /// Gets the http get operations online resource.
        /// </summary>
        public string HttpGetOnlineResource
        {
            get
            {
                // Each link is checked in turn, so a missing DCPType, a missing Http part or no
                // Get entry all give null instead of an exception.
                if ((DcpType != null) &&
                    (DcpType.Http != null) &&
                    (DcpType.Http.Methods.ContainsKey(MethodName.Get)))
                {
                    return DcpType.Http.Methods[MethodName.Get].OnlineResource;
                }
                return null;
            }
        }

        /// <summary>
        /// Gets the http post operations online resource.
        /// </summary>
        public string HttpPostOnlineResource
        {
            get
            {
                // Same lookup as HttpGetOnlineResource, keyed on Post.
                if ((DcpType != null) &&
                    (DcpType.Http != null) &&
                    (DcpType.Http.Methods.ContainsKey(MethodName.Post)))
                {
                    return DcpType.Http.Methods[MethodName.Post].OnlineResource;
                }
                return null;
            }
        }

        /// <summary>
        /// Gets the schema description language (XMLSchema etc.).
        /// </summary>
        public string SchemaDescriptionLanguage = null;

        /// <summary>
        /// Reads a Operation from reader.
        /// </summary>
        /// <param name="reader">OgcXmlReader to read from.</param>
        /// <param name="operationName">OperationName to read from the current XmlNode.</param>
        /// <returns>Read Operation object.</returns>
        public static Operation ReadFrom(OgcXmlReader reader, OperationName operationName)
        {
            // The enum name is also the element name, e.g. GetMap, so the end-element test below
            // compares against it.
            string name = operationName.ToString();
            try
            {
                Operation operation = new Operation(operationName);
                // An empty element such as <GetMap/> has no end element, so the loop is skipped
                // and the result has no formats and a null DcpType.
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    // The Read at the end of each pass moves past whatever node the handled child
                    // left the reader on.
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == name))
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            // Reckognize known elements
                            switch (reader.Name)
                            {
                                case "Format":
                                    // Formats is only appended to, so repeated Format children all
                                    // count and duplicates are kept.
                                    operation.Formats.Add(reader.ReadString());
                                    break;

                                // WMS 1.0.0
                                case "ResultFormat":
                                    // Here each format is a child element whose name is the
                                    // format, so a child <PNG/> adds PNG to Formats rather than
                                    // any text.
                                    ReadResultFormat(reader, operation);
                                    break;

                                case "SchemaDescriptionLanguage":
                                    // As with ResultFormat, the value comes from a child element's
                                    // name and not from text content.
                                    ReadSchemaDescriptionLanguage(reader, operation);
                                    break;

                                case "DCPType":
                                    // A second DCPType replaces the first, so only the last one's
                                    // methods are reachable through the online-resource
                                    // properties.
                                    operation.DcpType = OgcConnector.Capabilities.DcpType.ReadFrom(reader);
                                    break;
                            }
                        }

                        reader.Read();
                    }
                }

                return operation;
            }
            catch (Exception exception)
            {
                // Do not recatch OgcConnectorExceptions
                if (exception is OgcConnectorException)
                {
                    // An exception that a nested reader has already wrapped passes through as it
                    // is, so its message still names the innermost element.
                    throw exception;
                }
                else
                {
                    // Any other failure is wrapped with the operation's element name, e.g. "Could
                    // not read GetMap element."
                    throw new OgcConnectorException(string.Format("Could not read {0} element.", name), exception);
                }
            }
        }

        /// <summary>
        /// Expects the reader on SchemaDescriptionLanguage and sets the field to the name of each
        /// element inside it in turn, so with several children the last one wins and an empty
        /// element leaves the field null.
        /// </summary>
        private static void ReadSchemaDescriptionLanguage(OgcXmlReader reader, Operation operation)
        {
            try
            {
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == "SchemaDescriptionLanguage"))
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            operation.SchemaDescriptionLanguage = reader.Name;
                        }

                        reader.Read();
                    }
                }
            }
            catch (Exception exception)
            {
                // Every exception is wrapped here, and the caller's catch then rethrows the
                // wrapped exception unchanged.
                throw new OgcConnectorException("Could not read SchemaDescriptionLanguage element.", exception);
            }
        }

        /// <summary>
        /// Expects the reader on ResultFormat and adds the name of every element inside it, so
        /// &lt;ResultFormat&gt;&lt;GIF/&gt;&lt;JPEG/&gt;&lt;/ResultFormat&gt; adds GIF, then JPEG.
        /// </summary>
        private static void ReadResultFormat(OgcXmlReader reader, Operation operation)
        {
            try
            {
                if (!reader.IsEmptyElement)
                {
                    // Next node
                    reader.Read();
                    while (!(reader.NodeType == XmlNodeType.EndElement && reader.Name == "ResultFormat"))
                    {
                        if (reader.NodeType == XmlNodeType.Element)
                        {
                            operation.Formats.Add(reader.Name);
                        }

                        reader.Read();
                    }
                }
            }
            catch (Exception exception)
            {
                throw new OgcConnectorException("Could not read ResultFormat element.", exception);
            }
        }
    }
}
