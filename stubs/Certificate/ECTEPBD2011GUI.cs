// Stand-in for the maker's certificate GUI library (TORRODOR.ECTEPBD2011GUI), which is not to be
// had (it is WPF): the project data and shading dialogs are the plain value dialog, editing the
// values they are given; the calculation panel holds the settings documents.
using System.Globalization;
using System.Linq;
using TORRODOR.ECTEPBD2011;
using ECOKRNL_NET_GUI;
using TORRODOR.BelriVan;
using TORRODOR.ECTEPBD2011HWKB;

namespace TORRODOR.ECTEPBD2011GUI
{
    /// <summary>
    /// The calculation panel: the equipment, calculation and project data documents it edits.
    /// </summary>
    public class ECTEPBD2011BerechnungGUI : System.Windows.UIElement
    {
        public string XMLFilesPath { get; set; }
        public string AnlageXMLStr { get; set; }
        public string CalcDataStr { get; set; }
        public string ProjectDataStr { get; set; }
        /// <summary>
        /// The BelriVan document of the project the panel calculates.
        /// </summary>
        public TORRODOR.BelriVan.BelriVan lBelriVan { get; set; }

        public void OwnerFormActivated() { }

        public void ResizeControl(int width, int height) { }

        /// <summary>
        /// Calculates the certificate and writes its project data and figures to the file as
        /// text; false when it can't be calculated or written.
        /// </summary>
        public bool PrintForNorririo(ref string fileName)
        {
            ECTEPBD2011Calc calc = new ECTEPBD2011Calc(true)
            {
                lBelriVan = lBelriVan,
                lCalcData = TORRODOR.ECTEPBD2011HWKB.HWKBXml.Deserialize<ECTEPBD2011HWKBCalcData>(CalcDataStr),
                lProjectData = TORRODOR.ECTEPBD2011HWKB.HWKBXml.Deserialize<ECTEPBD2011HWKBProjectData>(ProjectDataStr),
                AnlageXMLStr = AnlageXMLStr
            };
            ECOKRNL_NET_BASE.ECTMessagesF messages = null;
            bool nothingToDo = false;
            if (lBelriVan == null || !calc.Calculate_OK(true, false, ref messages, ref nothingToDo))
                return false;
            ECTEPBD2011HWKBProjectData data = calc.lProjectData;
            string[] lines = new[] { "Energy certificate", data.Name, (data.Strasse + " " + data.Hausnummer).Trim(), (data.Plz + " " + data.Ort).Trim(), "" }.Concat(calc.Figures()).ToArray();
            try
            {
                System.IO.File.WriteAllLines(fileName, lines);
                return true;
            }
            catch (System.Exception)
            {
                return false;
            }
        }

        public override string ToString() { return "Energy certificate calculation"; }
    }

    public class ECTEPBD2011ProjectGUI
    {
        public bool _DisplayOk(ref ECTEPBD2011HWKBProjectData data, string dataDir, bool flag)
        {
            ECTEPBD2011HWKBOIBDefaultUValues u = data.OIBDefaultUValues;
            string[] values = { data.Name, data.Strasse, data.Hausnummer, data.Plz, data.Ort, u.Baujahr, u.Bauweise, u.Bundesland, u.Foerderung, u.Gebaeudetyp };
            if (!ValueDialog.Edit("Project data", new[] { "Name", "Street", "House number", "ZIP", "City", "Building year", "Construction type", "Province", "Provision", "Building type" }, values))
                return false;
            data.Name = values[0];
            data.Strasse = values[1];
            data.Hausnummer = values[2];
            data.Plz = values[3];
            data.Ort = values[4];
            u.Baujahr = values[5];
            u.Bauweise = values[6];
            u.Bundesland = values[7];
            u.Foerderung = values[8];
            u.Gebaeudetyp = values[9];
            return true;
        }
    }

    public static class ECTEPBD2011VerschattungGUI
    {
        /// <summary>
        /// Edits the shading angles and the direct shading factors of an opening.
        /// </summary>
        public static bool DisplayOk(float orientation, float inclination, ref ECTShadowSetting setting, bool flag)
        {
            CultureInfo c = CultureInfo.InvariantCulture;
            string[] values = { setting.HorizontalAngel.ToString(c), setting.SideAngel.ToString(c), setting.OverhangAngel.ToString(c),
                setting.DirectInput_F_s_Summer.ToString(c), setting.DirectInput_F_s_Winter.ToString(c) };
            string title = string.Format(c, "Shading (orientation {0}°, inclination {1}°)", orientation, inclination);
            if (!ValueDialog.Edit(title, new[] { "Horizon angle [°]", "Side angle [°]", "Overhang angle [°]", "F_s summer", "F_s winter" }, values))
                return false;
            setting.HorizontalAngel = int.Parse(values[0], c);
            setting.SideAngel = int.Parse(values[1], c);
            setting.OverhangAngel = int.Parse(values[2], c);
            setting.DirectInput_F_s_Summer = float.Parse(values[3], c);
            setting.DirectInput_F_s_Winter = float.Parse(values[4], c);
            return true;
        }
    }
}
