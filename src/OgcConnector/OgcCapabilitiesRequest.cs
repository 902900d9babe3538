using System.Text;
using OgcConnector.Capabilities;

namespace OgcConnector
{
    /// <summary>
    /// GetCapabilities request. The constructor fixes the operation, and the caller chooses the
    /// service type.
    /// </summary>
    public class OgcCapabilitiesRequest : OgcRequest
    {

        /// <summary>
        /// Only used by WMS
        /// The mime-type of the capabilities required, e.g. "application/vnd.ogc.wms_xml".
        /// </summary>
        public string Format;

        /// <summary>
        /// Only used by WFS
        /// The update sequence which indicates the version number of the capabilities document.
        /// </summary>
        public string UpdateSequence;

        public OgcCapabilitiesRequest(ServiceType serviceType)
        {
            this.ServiceType = serviceType;
            OperationName = OperationName.GetCapabilities;
        }

        /// <summary>
        /// Gets the URL encoded string of this OgcCapabilitiesRequest.
        /// </summary>
        /// <returns>The URL encoded string of this OgcCapabilitiesRequest.</returns>
        public override string ToUrlEncodedString()
        {
            StringBuilder builder = new StringBuilder();
            
            builder.AppendFormat(base.ToUrlEncodedString());
            // Format and UpdateSequence are appended as given, only when non-empty. They must
            // already be fit for a query string.
            if (!string.IsNullOrEmpty(Format))
                builder.Append("&FORMAT=" + Format);
            if (!string.IsNullOrEmpty(UpdateSequence))
                builder.Append("&UPDATESEQUENCE=" + UpdateSequence);
            return builder.ToString();
        }
    }
}
