// A stand-in for BruTile's generated WMTS capabilities classes, for running this plug-in here:
// only the members OGCConnections.WMTSServiceInfo reads, filled by XmlSerializer.
using System.Xml.Serialization;

namespace BruTile.Wmts.Generated
{
    static class Ns
    {
        public const string Wmts = "http://www.opengis.net/wmts/1.0";
        public const string Ows = "http://www.opengis.net/ows/1.1";
    }

    /// <summary>
    /// XmlSerializer fills this stub's Capabilities with only the version, ServiceIdentification
    /// and ServiceProvider elements and skips the rest. BruTile's generated class also maps
    /// Contents and the other parts of the response.
    /// </summary>
    [XmlRoot("Capabilities", Namespace = Ns.Wmts)]
    public class Capabilities
    {
        [XmlAttribute] public string version;
        [XmlElement(Namespace = Ns.Ows)] public ServiceIdentification ServiceIdentification;
        [XmlElement(Namespace = Ns.Ows)] public ServiceProvider ServiceProvider;
    }

    [XmlType(Namespace = Ns.Ows)]
    public class ServiceIdentification
    {
        [XmlElement("Title")] public LanguageStringType[] Title;
        [XmlElement("Abstract")] public LanguageStringType[] Abstract;
    }

    [XmlType(Namespace = Ns.Ows)]
    public class LanguageStringType
    {
        [XmlText] public string Value;
    }

    [XmlType(Namespace = Ns.Ows)]
    public class CodeType
    {
        [XmlText] public string Value;
    }

    [XmlType(Namespace = Ns.Ows)]
    public class ServiceProvider
    {
        public string ProviderName;
        public ResponsiblePartySubsetType ServiceContact;
    }

    [XmlType(Namespace = Ns.Ows)]
    public class ResponsiblePartySubsetType
    {
        public string IndividualName;
        public CodeType Role;
        public ContactType ContactInfo;
    }

    [XmlType(Namespace = Ns.Ows)]
    public class ContactType
    {
        public TelephoneType Phone;
        public AddressType Address;
    }

    [XmlType(Namespace = Ns.Ows)]
    public class TelephoneType
    {
        [XmlElement("Voice")] public string[] Voice;
        [XmlElement("Facsimile")] public string[] Facsimile;
    }

    [XmlType(Namespace = Ns.Ows)]
    public class AddressType
    {
        [XmlElement("DeliveryPoint")] public string[] DeliveryPoint;
        public string City;
        public string AdministrativeArea;
        public string PostalCode;
        public string Country;
        [XmlElement("ElectronicMailAddress")] public string[] ElectronicMailAddress;
    }
}
