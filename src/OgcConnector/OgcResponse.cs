namespace OgcConnector
{
    /// <summary>
    /// Represents a successful response from an OGC server.
    /// </summary>
    public abstract class OgcResponse
    {

    }
}
