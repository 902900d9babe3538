/*
 * Each member's name is also the XML element name that Method.ReadFrom looks for.
 */
namespace OgcConnector.Capabilities
{
    public enum MethodName
    {
        Get,
        Post
    }
}
