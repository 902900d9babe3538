using System.IO;
using System.Net;
using System.Xml;
using OgcConnector.Capabilities;
using OgcConnector.Exceptions;

namespace OgcConnector
{
    /// <summary>
    /// Represents a connection to an OGC server.
    /// </summary>
    public class OgcConnection
    {
        #region Variables i constants
        private string _url;
        private string _user;
        private string _password;

        private ServiceType _serviceType;
        private OgcCapabilities _capabilities;
        /// <summary>
        /// Replaced only when a non-null ProxySettings is passed to the constructor.
        /// </summary>
        private ProxySettings _ProxySettings = new ProxySettings();
        #endregion
        #region Constructors
        /// <summary>
        /// Initialises a new instance of the OgcConnection class without user credentials.
        /// </summary>
        /// <param name="url">The URL of the OGC server.</param>
        public OgcConnection(string url) : this(url, null, null, null, ServiceType.WMS)
        {
        }

        /// <summary>
        /// Initialises a new instance of the OgcConnection class without user credentials.
        /// </summary>
        /// <param name="url">The URL of the OGC server.</param>
        public OgcConnection(string url, ServiceType serviceType) : this(url, null, null, null, serviceType)
        {
        }

        /// <summary>
        /// Initialises a new instance of the OgcConnection class without user credentials.
        /// </summary>
        /// <param name="url">The URL of the OGC server.</param>
        public OgcConnection(string url, ProxySettings ProxySettings) : this(url, ProxySettings, null, null, ServiceType.WMS)
        {
        }

        /// <summary>
        /// Initialises a new instance of the OgcConnection class without user credentials.
        /// </summary>
        /// <param name="url">The URL of the OGC server.</param>
        public OgcConnection(string url, ProxySettings ProxySettings, ServiceType serviceType) : this(url, ProxySettings, null, null, serviceType)
        {
        }
        
        /// <summary>
        /// Initialises a new instance of the OgcConnection class.
        /// </summary>
        /// <param name="url">The URL of the OGC server.</param>
        /// <param name="user">The user ID to use for authentication.</param>
        /// <param name="password">The password to use for authentication.</param>
        public OgcConnection(string url, ProxySettings ProxySettings, string user, string password)
            : this(url, ProxySettings, user, password, ServiceType.WMS)
        {
        }

        /// <summary>
        /// The constructor contacts the server. The fields must be set first, because Send reads
        /// the URL, credentials and proxy from them. Any network or parsing failure throws, so no
        /// instance exists without capabilities.
        /// </summary>
        public OgcConnection(string url, ProxySettings ProxySettings, string user, string password, ServiceType serviceType)
        {
            _url = url;
            _user = user;
            _password = password;
            _serviceType = serviceType;

            if (ProxySettings != null)
                _ProxySettings = ProxySettings;
            
            // _capabilities is still null here, so Send takes the bootstrap path and issues a GET
            // to the base URL.
            WebResponse result = Send(new OgcCapabilitiesRequest(serviceType));

            _capabilities = Receive(result) as OgcCapabilities;
        }
        #endregion
        #region Properties
        /// <summary>
        /// Gets the capabilities of the OGC server.
        /// </summary>
        /// <exception cref="System.Net.WebException">An error occurred when making the request to the OGC server.</exception>
        /// <exception cref="OgcConnectorException">The response received from the server is invalid.</exception>
        public OgcCapabilities Capabilities
        {
            get { return _capabilities; }
        }
		
		/// <summary>
		/// Gets the password used for when making requests to the OGC server.
		/// </summary>
		public string Password
		{
		    get { return _password; }
		}	
        /// <summary>
        /// Gets the OGC service type.
        /// </summary>
        public ServiceType ServiceType
        {
            get { return _serviceType; }
        }
		/// <summary>
		/// Gets the URL of the OGC server.
		/// </summary>
		public string Url
		{
		    get { return _url; }
		}

		/// <summary>
		/// Gets the user ID used for when making requests to the OGC server.
		/// </summary>
		public string User
		{
		    get { return _user; }
		}
		#endregion

        /// <summary>
        /// Gets a map image from the connection's OGC server.
        /// </summary>
        /// <param name="request">The mapping request.</param>
        /// <returns>The bytes of the image returned by the server.</returns>
        /// <exception cref="OgcConnectorException">The bytes returned from the server were not an image.</exception>
        public byte[] GetMap(OgcMapRequest request)
        {
            // The request is modified in place. Setting Version also sets Mayor and Minor, which
            // choose the BBOX axis order and SRS or CRS.
            if (string.IsNullOrEmpty(request.Version))
                request.Version = _capabilities.Version;

            WebResponse wresult = Send(request);

            // The content type must equal Format exactly. For example, "image/png;mode=8bit" does
            // not match "image/png".
            if (wresult.ContentType == request.Format)
            {
                return ReceiveImage(wresult);
            }
            else
            {
                // Receive turns a ServiceExceptionReport body into OgcServerException carrying the
                // server's message. Other unknown bodies raise OgcConnectorException. The generic
                // error below is reached only when the body parses as capabilities.
                this.Receive(wresult);
                throw new OgcConnectorException("The OGC server did not return a map image");
            }

        }

        /// <summary>
        /// Gets a map image from the connection's OGC server.
        /// </summary>
        /// <param name="request">The mapping request.</param>
        /// <param name="asPost">Indicates if the image has to be posted.</param>
        /// <returns>The bytes of the image returned by the server.</returns>
        /// <exception cref="OgcConnectorException">The bytes returned from the server were not an image.</exception>
        public byte[] GetMap(OgcMapRequest request, bool asPost)
        {
            if (string.IsNullOrEmpty(request.Version))
                request.Version = _capabilities.Version;

            // asPost matters only when the server lists a POST endpoint for GetMap. Otherwise a
            // GET is sent.
            WebResponse wresult = Send(request, asPost);

            if (wresult.ContentType == request.Format)
            {
                return ReceiveImage(wresult);
            }
            else
            {
                this.Receive(wresult);
                throw new OgcConnectorException("The OGC server did not return a map image");
            }

        }
        /// <summary>
        /// Receive the image stream.
        /// </summary>
        /// <param name="webResponse">The web response with the stream to read.</param>
        /// <returns>An array of bytes if image.</returns>
        /// <exception cref="OgcConnectorException">The image does not exists.</exception>
        public byte[] ReceiveImage(WebResponse webResponse)
        {
            // Reads the whole body into memory in 4096-byte chunks. An empty body gives an empty
            // array.
            byte[] buffer = new byte[4096];
            int actual = 0;
            BinaryReader binaryReader = new BinaryReader(webResponse.GetResponseStream());
            MemoryStream ms = new MemoryStream();
            try
            {
                while ((actual = binaryReader.Read(buffer, 0, 4096)) > 0)
                {
                    ms.Write(buffer, 0, actual);
                }
            }
            finally
            {
                // Closing the reader also closes the response stream, on an error too.
                binaryReader.Close();
            }
            return ms.ToArray();
        }
        /// <summary>
        /// Receive the response.
        /// </summary>
        /// <param name="webResponse">The web response with the stream to read.</param>
        /// <returns>The response class content stream.</returns>
        /// <exception cref="OgcConnectorException">Unsupported type response.</exception>
        public OgcResponse Receive(WebResponse webResponse)
        {
            OgcResponse ogcResponse = null;

            try
            {
                XmlTextReader reader = new XmlTextReader(webResponse.GetResponseStream());
                // With no resolver, external DTDs and entities are not fetched while parsing.
                reader.XmlResolver = null;

                // Skips the declaration and whitespace to the root element, whose name picks the
                // parser below.
                reader.MoveToContent();
                switch (reader.Name)
                {
                    case "ServiceExceptionReport":
                        Exceptions.ServiceExceptionReport serviceExceptionReport = Exceptions.ServiceExceptionReport.ReadFrom(reader);
                        if (serviceExceptionReport.ServiceExceptions.Count > 0)
                        {
                            throw new Exceptions.OgcServerException(serviceExceptionReport);
                        }
                        else
                        {
                            throw new Exceptions.OgcServerException("OGC Server - Error reported");
                        }
                    // All three capabilities root names go to the same parser.
                    case "WMT_MS_Capabilities":
                    case "WFS_Capabilities":
                    case "WMS_Capabilities":
                        ogcResponse = OgcCapabilities.ReadFrom(reader);
                        webResponse.Close();
                        break;
                    default:
                        throw new OgcConnectorException("Unsupported response received from OGC server: " + reader.Name);
                }
            }
            catch (System.Exception ex)
            {
                // Exceptions that are OgcConnectorException or OgcServerException pass through
                // unchanged. Anything else, including XML errors, is wrapped.
                if (ex is OgcConnectorException || ex is OgcServerException)
                    throw ex;
                throw new OgcConnectorException("Could not receive OGC server response", ex);
            }
            finally
            {
                webResponse.Close();
            }
            return ogcResponse;
        }

        /// <summary>
        /// Sends an OGC request to the server using POST method if indicated.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <param name="asPost">Indicates if the image has to be posted.</param>
        /// <returns>The HTTP response.</returns>
        public WebResponse Send(OgcRequest request, bool asPost)
        {
            // Before capabilities are known, GetCapabilities goes by GET to the base URL. Every
            // other request needs the server's operation list.
            if (request.OperationName == OperationName.GetCapabilities && _capabilities == null)
                return Send(this._url, request.ToUrlEncodedString(), false, false);

            if (!_capabilities.Capability.Request.Operations.ContainsKey(request.OperationName))
                throw new OgcConnectorException(string.Format("The OGC server does not support the {0} operation.", request.OperationName));
            Operation operation = this._capabilities.Capability.Request.Operations[request.OperationName];

            // The POST endpoint is preferred when the server lists one. With asPost false, the
            // query is still sent to that endpoint, but as a GET with a query string.
            string httpPostOnlineResource = operation.HttpPostOnlineResource;

            if (httpPostOnlineResource != null)
                return Send(httpPostOnlineResource, request.ToUrlEncodedString(), asPost, false);
            else
                return Send(operation.HttpGetOnlineResource, request.ToUrlEncodedString(), false, false);
        }
        /// <summary>
        /// Sends an OGC request to the server, using POST method when the server offers it.
        /// </summary>
        /// <param name="request">The request.</param>
        /// <returns>The HTTP response.</returns>
        public WebResponse Send(OgcRequest request)
        {
            if (request.OperationName == OperationName.GetCapabilities && _capabilities == null)
                return Send(this._url, request.ToUrlEncodedString(), false, false);

            if (!_capabilities.Capability.Request.Operations.ContainsKey(request.OperationName))
                throw new OgcConnectorException(string.Format("The OGC server does not support the {0} operation.", request.OperationName));
            Operation operation = this._capabilities.Capability.Request.Operations[request.OperationName];

            // Unlike the overload above, this one always POSTs when the server lists a POST
            // endpoint, and uses GET otherwise.
            string httpPostOnlineResource = operation.HttpPostOnlineResource;

            if (httpPostOnlineResource != null)
                return Send(httpPostOnlineResource, request.ToUrlEncodedString(), true, false);
            else
                return Send(operation.HttpGetOnlineResource, request.ToUrlEncodedString(), false, false);
        }

        /// <summary>
        /// Sends a query to the connection's server and checks the response.
        /// </summary>
        /// <param name="query">The query.</param>
        /// <returns>A WebResponse.</returns>
        /// <exception cref="System.Net.WebException">The request resulted in an error.</exception>
        public WebResponse Send(string query)
        {
            return Send(this._url, query, false, false);
        }

        /// <summary>
        /// Sends a query to the connection's server and checks the response.
        /// </summary>
        /// <param name="query">The query.</param>
        /// <param name="asPost">Whether the request should be made as a POST.</param>
        /// <returns>A WebResponse.</returns>
        /// <exception cref="System.Net.WebException">The request resulted in an error.</exception>
        public WebResponse Send(string query, bool asPost)
        {
            return Send(this._url, query, asPost, false);
        }

        /// <summary>
        /// Sends a query to the connection's server and checks the response.
        /// </summary>
        /// <param name="query">The query.</param>
        /// <param name="asPost">Whether the request should be made as a POST.</param>
        /// <param name="asXml">Whether the request is in XML format.</param>
        /// <returns>A WebResponse.</returns>
        /// <exception cref="System.Net.WebException">The request resulted in an error.</exception>
        public WebResponse Send(string query, bool asPost, bool asXml)
        {
            return Send(this._url, query, asPost, asXml);
        }

        /// <summary>
        /// Sends a query to the connection's server and checks the response.
        /// </summary>
        /// <param name="url">The url of the server.</param>
        /// <param name="data">The request data.</param>
        /// <param name="asPost">Whether the request should be made as a POST.</param>
        /// <param name="asXml">Whether the request is in XML format.</param>
        /// <returns>A WebResponse.</returns>
        /// <exception cref="System.Net.WebException">The request resulted in an error.</exception>
        private WebResponse Send(string url, string data, bool asPost, bool asXml)
        {
            WebResponse wr = null;

            try
            {
                WebRequest wreq;
                
                //-- Use get or post parameter
                string separador = "&";
                if (url.IndexOf("?") > 0)
                    separador = "&";
                else
                    separador = "?";

                // For POST the URL is used unchanged and the data goes in the body.
                string myurl = (asPost) ? url : string.Format("{0}" + separador + "{1}", url, data);
                
                wreq = WebRequest.Create(myurl);

                //--Proxy
                if (_ProxySettings.Enable)
                {
                    wreq.PreAuthenticate = true;

                    if (_ProxySettings.BypassList != "")
                    {
                        // BypassList is split on ';'. The true argument bypasses the proxy for
                        // local addresses.
                        wreq.Proxy = new WebProxy(_ProxySettings.getProxyURL(), true, _ProxySettings.BypassList.Split(new char[] { ';' }));
                    }
                    else
                    {
                        wreq.Proxy = new WebProxy(_ProxySettings.getProxyURL(), true);
                    }
                    // Proxy credentials are set whenever the proxy is enabled, even when User or
                    // Pass is empty.
                    wreq.Proxy.Credentials = new NetworkCredential(_ProxySettings.User, _ProxySettings.Pass);
                }

                //--Login and pass WMS
                if (_user != null && _password != null)
                {
                    wreq.PreAuthenticate = true;
                    wreq.Credentials = new NetworkCredential(_user, _password);
                }
                // This setting is process-wide and is applied on every call, so it affects every
                // other connection in the process.
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12 | System.Net.SecurityProtocolType.Tls11;
                //--Si es Post
                if (asPost)
                {
                    wreq.Method = "POST";
                    wreq.ContentType = (asXml) ? "text/xml" : "application/x-www-form-urlencoded";
                    // StreamWriter writes UTF-8 by default. It is closed before GetResponse so the
                    // body is complete when the request is sent.
                    StreamWriter requestWriter = new StreamWriter(wreq.GetRequestStream());
                    requestWriter.Write(data);
                    requestWriter.Close();
                }
                wr = wreq.GetResponse();
            }
            catch (System.Exception ex)
            {
                // WebException, which GetResponse raises for HTTP error statuses, is wrapped too.
                // Callers therefore see OgcConnectorException rather than WebException.
                throw new OgcConnectorException("Unable to communicate with the OGC server", ex);
            }

            return wr;
        }
    }
}
