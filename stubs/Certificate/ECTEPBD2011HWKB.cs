// Stand-in for the maker's certificate settings library (TORRODOR.ECTEPBD2011HWKB), which is not
// to be had: the settings document (ProjectData, CalcData, SchemaVersion) with the members
// NorriRio calls, read and written with the XmlSerializer.
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace TORRODOR.ECTEPBD2011HWKB
{
    public class ECTEPBD2011HWKB
    {
        public ECTEPBD2011HWKBProjectData ProjectData { get; set; }
        public ECTEPBD2011HWKBCalcData CalcData { get; set; } = new ECTEPBD2011HWKBCalcData();
        public string SchemaVersion { get; set; } = "SchemaVersion_19";
    }

    public class ECTEPBD2011HWKBFactory
    {
        public ECTEPBD2011HWKB LoadECTEPBD2011HWKBFromFile(string path)
        {
            using (XmlReader reader = XmlReader.Create(path, new XmlReaderSettings { XmlResolver = null }))
                return (ECTEPBD2011HWKB)new XmlSerializer(typeof(ECTEPBD2011HWKB)).Deserialize(reader);
        }
    }

    /// <summary>
    /// Serializes an object of the settings document as its own XML document.
    /// </summary>
    public static class HWKBXml
    {
        public static string Serialize(object value)
        {
            using (MemoryStream stream = new MemoryStream())
            {
                new XmlSerializer(value.GetType()).Serialize(stream, value);
                stream.Seek(0, SeekOrigin.Begin);
                return new StreamReader(stream).ReadToEnd();
            }
        }

        public static T Deserialize<T>(string xml)
        {
            using (XmlReader reader = XmlReader.Create(new StringReader(xml), new XmlReaderSettings { XmlResolver = null }))
                return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
        }
    }

    /// <summary>
    /// The calculation settings. Their elements are kept as they are read.
    /// </summary>
    public class ECTEPBD2011HWKBCalcData
    {
        [XmlAnyElement]
        public XmlElement[] Settings { get; set; }

        public string Serialize() { return HWKBXml.Serialize(this); }

        public ECTEPBD2011HWKBCalcData Clone() { return HWKBXml.Deserialize<ECTEPBD2011HWKBCalcData>(Serialize()); }
    }

    /// <summary>
    /// The project data of the certificate; the elements it has no member for are kept as read.
    /// </summary>
    public class ECTEPBD2011HWKBProjectData
    {
        public string Name { get; set; } = "";
        public string Strasse { get; set; } = "";
        public string Hausnummer { get; set; } = "";
        public string Plz { get; set; } = "";
        public string Ort { get; set; } = "";
        public ECTEPBD2011HWKBOIBDefaultUValues OIBDefaultUValues { get; set; } = new ECTEPBD2011HWKBOIBDefaultUValues();
        [XmlAnyElement]
        public XmlElement[] Other { get; set; }

        /// <summary>
        /// The certificate needs a name and an address.
        /// </summary>
        public bool IsInputOk()
        {
            return !string.IsNullOrWhiteSpace(Name) && !string.IsNullOrWhiteSpace(Strasse) && !string.IsNullOrWhiteSpace(Plz) && !string.IsNullOrWhiteSpace(Ort);
        }

        public string Serialize() { return HWKBXml.Serialize(this); }
    }

    /// <summary>
    /// The inputs of the OIB default U-values, as the texts of the project settings lists.
    /// </summary>
    public class ECTEPBD2011HWKBOIBDefaultUValues
    {
        public string Baujahr { get; set; } = "";
        public string Bauweise { get; set; } = "";
        public string Bundesland { get; set; } = "";
        public string Foerderung { get; set; } = "";
        public string Gebaeudetyp { get; set; } = "";
    }

    public static class ECTEPBD2011HWKPM
    {
        public static string EcotechPath;
    }

    public static class ECTVerschattung_B_8110_6_2010M
    {
        /// <summary>
        /// The ÖNORM B 8110-6 shading calculator; NorriRio creates it and uses nothing of it.
        /// </summary>
        public class ECTVerschattung_B_8110_6_2010
        {
        }
    }
}
