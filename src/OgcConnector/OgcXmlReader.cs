/*
 * Wraps an existing XmlReader, forwarding each overridden member to it, and adds a capabilities
 * version split into major and minor numbers plus a helper for xlink:href links. The wrapper keeps
 * no position of its own, so reading through it or through the inner reader moves the same cursor.
 * The caller must set the version after construction; until then it is empty and both numbers are
 * zero.
 */
using System.Xml;

namespace OgcConnector
{
    /// <summary>
    /// XmlReader over another reader that also carries the version of the capabilities being read,
    /// so nested readers such as BoundingBox can choose the axis order.
    /// </summary>
    public class OgcXmlReader : XmlReader
    {
        private XmlReader _reader;
        private string _version = "";

        /// <summary>
        /// Stay 0 until Version is set.
        /// </summary>
        public int Mayor;
        public int Minor;

        public OgcXmlReader(XmlReader reader)
        {
            _reader = reader;
        }

        /// <summary>
        /// Setting the version, e.g. "1.3.0", also sets Mayor and Minor.
        /// </summary>
        public string Version
        {
            get { return _version; }
            set
            {
                _version = value;
                // For "1.3.0" the split gives "1", "3" and "0", so Mayor is 1 and Minor is 3; the
                // third part is ignored.
                string[] vers = _version.Split('.');

                // A value with no dot, such as "1", throws at vers[1], and non-numeric parts throw
                // from int.Parse. Both happen after _version has already been changed.
                Mayor = int.Parse(vers[0]);
                Minor = int.Parse(vers[1]);
            }
        }

        /// <summary>
        /// Reads the xlink:href attribute of the current OnlineResource element. The reader stays
        /// on the element; null when the attribute is absent.
        /// </summary>
        public string ReadOnlineResource()
        {
            // Looks up href in the XLink namespace first, which matches whatever prefix the
            // document binds to that namespace.
            string href = _reader.GetAttribute("href", "http://www.w3.org/1999/xlink");
            if (href == null)
                href = _reader.GetAttribute("xlink:href");
            return href;
        }

        #region XmlReader
        public override int AttributeCount { get { return _reader.AttributeCount; } }
        public override string BaseURI { get { return _reader.BaseURI; } }
        public override int Depth { get { return _reader.Depth; } }
        public override bool EOF { get { return _reader.EOF; } }
        public override bool HasValue { get { return _reader.HasValue; } }
        public override bool IsEmptyElement { get { return _reader.IsEmptyElement; } }
        public override string LocalName { get { return _reader.LocalName; } }
        public override string Name { get { return _reader.Name; } }
        public override string NamespaceURI { get { return _reader.NamespaceURI; } }
        public override XmlNameTable NameTable { get { return _reader.NameTable; } }
        public override XmlNodeType NodeType { get { return _reader.NodeType; } }
        public override string Prefix { get { return _reader.Prefix; } }
        public override ReadState ReadState { get { return _reader.ReadState; } }
        public override string Value { get { return _reader.Value; } }

        public override void Close() { _reader.Close(); }
        public override string GetAttribute(int i) { return _reader.GetAttribute(i); }
        public override string GetAttribute(string name) { return _reader.GetAttribute(name); }
        public override string GetAttribute(string name, string namespaceURI) { return _reader.GetAttribute(name, namespaceURI); }
        public override string LookupNamespace(string prefix) { return _reader.LookupNamespace(prefix); }
        public override bool MoveToAttribute(string name) { return _reader.MoveToAttribute(name); }
        public override bool MoveToAttribute(string name, string ns) { return _reader.MoveToAttribute(name, ns); }
        public override bool MoveToElement() { return _reader.MoveToElement(); }
        public override bool MoveToFirstAttribute() { return _reader.MoveToFirstAttribute(); }
        public override bool MoveToNextAttribute() { return _reader.MoveToNextAttribute(); }
        /// <summary>
        /// Read and ReadString move the inner reader, so position changes made by nested ReadFrom
        /// methods are visible to their callers.
        /// </summary>
        public override bool Read() { return _reader.Read(); }
        public override bool ReadAttributeValue() { return _reader.ReadAttributeValue(); }
        public override string ReadContentAsString() { return _reader.ReadContentAsString(); }
        public override string ReadString() { return _reader.ReadString(); }
        public override void ResolveEntity() { _reader.ResolveEntity(); }
        #endregion
    }
}
