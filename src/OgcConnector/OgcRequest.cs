/*
 * Base for OGC requests: holds the service type, operation name and version, and builds the
 * SERVICE, REQUEST and VERSION query parameters that subclasses append to. Setting Version also
 * splits it into numeric parts that subclasses use to choose between pre-1.3.0 and later parameter
 * forms.
 */
using System.Text;
using OgcConnector.Capabilities;

namespace OgcConnector
{
    public abstract class OgcRequest
    {
        private Capabilities.OperationName _operationName = Capabilities.OperationName.GetCapabilities;
        private ServiceType _serviceType;
        /// <summary>
        /// Empty, so VERSION is left out of the query until a value is set.
        /// </summary>
        private string _Version = "";

        public int Mayor;
        public int Minor;
        public int Revision;
        
        public string Version
        {
            get { return _Version; }

            set
            {
                _Version = value;
                // Expects three dot-separated integers: "1.3.0" gives Mayor 1, Minor 3, Revision
                // 0. A value such as "1.3" throws when reading the third part, non-numeric parts
                // throw, and _Version is already assigned before parsing fails.
                string[] vers = _Version.Split('.');

                Mayor = int.Parse(vers[0]);
                Minor = int.Parse(vers[1]);
                Revision = int.Parse(vers[2]);
            }
        }

        /// <summary>
        /// The OGC service type (e.g. WFS or WMS).
        /// </summary>
        public ServiceType ServiceType
        {
            get { return _serviceType; }
            protected set { _serviceType = value; }
        }

        /// <summary>
        /// The OGC operation (e.g. GetCapabilities or GetMap).
        /// </summary>
        public Capabilities.OperationName OperationName
        {
            get { return _operationName; }
            protected set
            {
                _operationName = value;
            }
        }

        public virtual string ToUrlEncodedString()
        {
            StringBuilder builder = new StringBuilder();
            // Values are written as given, without URL encoding.
            builder.AppendFormat("SERVICE={0}&REQUEST={1}", _serviceType, _operationName);
            if (!string.IsNullOrEmpty(Version))
                builder.Append("&VERSION=" + Version);
            return builder.ToString();
        }
    }
}
