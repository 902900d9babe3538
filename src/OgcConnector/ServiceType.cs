using System;

namespace OgcConnector
{
    /// <summary>
    /// Enum representation of possible suppported services<br/>
    /// Valid service are WMS for Wms Server and wfs for Wfs Server
    /// </summary>
    public enum ServiceType
    {
        /// <summary>
        /// Declaration order fixes the underlying values: WMS is 0, WFS is 1.
        /// </summary>
        WMS,
        WFS
    }
}
