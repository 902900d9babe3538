using System;

namespace OgcConnector.Capabilities
{
    /// <summary>
    /// Enum representation of all WMS Operations.
    /// </summary>
    public enum OperationName
    {
        /// <summary>
        /// Names must match capability element names exactly, because parsing compares against
        /// them.
        /// </summary>
        DescribeFeatureType,
        DescribeLayer,
        GetCapabilities,
        GetFeature,
        GetFeatureInfo,
        GetFeatureWithLock,
        GetLegendGraphic,
        GetMap,
        LockFeature,
        Transaction
    }
}
