namespace OgcConnector
{
    /// <summary>
    /// Proxy used by OgcConnection for its requests. Nothing goes through it while Enable is false.
    /// </summary>
    public class ProxySettings
    {
        public bool Enable = false;
        public string Server = "";
        public string Port = "";
        public string User = "";
        public string Pass = "";
        /// <summary>
        /// Addresses that skip the proxy, separated by ';'.
        /// </summary>
        public string BypassList = "";

        /// <summary>
        /// The proxy address as "server:port".
        /// </summary>
        public string getProxyURL()
        {
            return Server + ":" + Port;
        }
    }
}
