// Stand-in for the maker's certificate calculator (TORRODOR.ECTEPBD2011) and its message list
// (ECOKRNL_NET_BASE), which are not to be had. It computes plain figures from the BelriVan document
// and the settings it is given: the transmission heat loss H_T = Σ U·A over the areas and their
// windows/doors, the heated floor area (the floors' areas), H_T per floor area, the design outside
// temperature from the altitude, and the heating load H_T·(θi − θne).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Xml;
using ECOKRNL_NET_BASE;
using TORRODOR.BelriVan;
using TORRODOR.ECTEPBD2011HWKB;

namespace ECOKRNL_NET_BASE
{
    public enum ENUMECTMessageType { Info, Warning, Error }

    /// <summary>
    /// The messages of a calculation.
    /// </summary>
    public class ECTMessagesF
    {
        internal readonly List<KeyValuePair<ENUMECTMessageType, string>> Messages = new List<KeyValuePair<ENUMECTMessageType, string>>();

        public int CountMessagesForType(ENUMECTMessageType type) { return Messages.Count(m => m.Key == type); }

        internal void Add(ENUMECTMessageType type, string text) { Messages.Add(new KeyValuePair<ENUMECTMessageType, string>(type, text)); }
    }
}

namespace TORRODOR.ECTEPBD2011
{
    public class ECTEPBD2011Calc
    {
        private double _altitude;

        public ECTEPBD2011Calc(bool background) { LabelEAW = new LabelEAW(this); }

        public string AnlageXMLStr { get; set; }
        public string AnlagenDBPath { get; set; }
        public string CataloguesPath { get; set; }
        public string XMLFilesPath { get; set; }
        public bool GenerateXMLFiles { get; set; }
        public ECTEPBD2011HWKBCalcData lCalcData { get; set; }
        public TORRODOR.BelriVan.BelriVan lBelriVan { get; set; }
        public ECTEPBD2011HWKBProjectData lProjectData { get; set; }
        /// <summary>
        /// The figures of the last calculation (an EEBResult document).
        /// </summary>
        public XmlDocument lEEBResult { get; private set; }
        public ECTMessagesF lECTMessages { get; private set; }
        public LabelEAW LabelEAW { get; private set; }

        public void OwnerFormActivated() { }

        /// <summary>
        /// Links the document's areas to their constructions and windows/doors.
        /// </summary>
        public void SetReferencedWindows() { lBelriVan.SetReferences(); }

        /// <summary>
        /// Floor heating changes nothing in these figures.
        /// </summary>
        public void UpdateFlaechenheizung() { }

        /// <summary>
        /// Takes the climate of the place; here only its altitude counts.
        /// </summary>
        public void InitKlima(string kgnr, float seehoehe, string plz) { _altitude = seehoehe; }

        /// <summary>
        /// θne = −12 °C up to 200 m above sea level, 0.5 K colder for each 100 m above that.
        /// </summary>
        public double getNormAussentemperatur() { return -12.0 - 0.005 * Math.Max(0, _altitude - 200); }

        private static string Setting(IEnumerable<XmlElement> elements, string name)
        {
            XmlElement element = (elements ?? new XmlElement[0]).FirstOrDefault(e => e.Name == name);
            return element == null ? null : element.InnerText;
        }

        private static double Number(string text, double fallback)
        {
            double value;
            return double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out value) ? value : fallback;
        }

        /// <summary>
        /// Calculates the figures; a document without areas or without floor area is an error.
        /// </summary>
        public bool Calculate_OK(bool a, bool b, ref ECTMessagesF messages, ref bool rechenfehlerMitNothingToDo)
        {
            lECTMessages = messages = new ECTMessagesF();
            ECTGeometryArea[] areas = (lBelriVan.ECTGeometries ?? new ECTGeometry[0]).SelectMany(g => g.ECTGeometryAreas ?? new ECTGeometryArea[0]).ToArray();
            if (areas.Length == 0)
            {
                messages.Add(ENUMECTMessageType.Error, "The project has no areas.");
                return false;
            }
            double ht = 0, floor = 0;
            foreach (ECTGeometryArea area in areas)
            {
                double gross = (area.BruttoArea ?? new ECTGeometryShape[0]).Sum(s => (double)s.Area);
                double openings = 0;
                foreach (ECTGeometryAreaWindowDoor placed in area.WindowsDoors ?? new ECTGeometryAreaWindowDoor[0])
                {
                    ECTWindowDoor windowDoor = lBelriVan.FindECTWindowDoor(placed.ECTWindowDoorUniqueID);
                    if (windowDoor == null)
                        continue;
                    double size = windowDoor.Addons.Body.Width * windowDoor.Addons.Body.Height * placed.Count;
                    openings += size;
                    ht += windowDoor.Addons.Physics.u * size;
                }
                ECTConstruction construction = lBelriVan.FindECTConstruction(area.ECTConstructionUniqueID);
                if (construction == null)
                {
                    messages.Add(ENUMECTMessageType.Error, "Area " + area.UniqueID + " has no construction.");
                    continue;
                }
                ht += construction.Addons.Physics.u * Math.Max(0, gross - openings);
                switch (construction.CounstructionType)
                {
                    case ENUMConstructionType.GROUND_FLOOR:
                    case ENUMConstructionType.SLAB_OVER_THOROUGHFARE:
                    case ENUMConstructionType.INTERMEDIATE_FLOOR_NO_HEATFLOW:
                    case ENUMConstructionType.INTERMEDIATE_FLOOR_HEATFLOW_UPWARDS:
                    case ENUMConstructionType.INTERMEDIATE_FLOOR_HEATFLOW_DOWNWARDS:
                        floor += gross;
                        break;
                }
            }
            if (floor <= 0)
                messages.Add(ENUMECTMessageType.Error, "The project has no floor area.");
            if (messages.CountMessagesForType(ENUMECTMessageType.Error) > 0)
                return false;

            IEnumerable<XmlElement> project = lProjectData == null ? null : lProjectData.Other;
            InitKlima(Setting(project, "KGNR"), (float)Number(Setting(project, "Seehoehe"), 0), lProjectData == null ? "" : lProjectData.Plz);
            double thetaNe = getNormAussentemperatur();
            double thetaI = Number(Setting(lCalcData == null ? null : lCalcData.Settings, "theta_i"), 20);
            double load = ht * (thetaI - thetaNe);
            lEEBResult = new XmlDocument();
            XmlElement result = lEEBResult.CreateElement("EEBResult");
            lEEBResult.AppendChild(result);
            Action<string, double> add = (name, value) => result.AppendChild(lEEBResult.CreateElement(name)).InnerText = value.ToString("0.###", CultureInfo.InvariantCulture);
            result.AppendChild(lEEBResult.CreateElement("ProjectName")).InnerText = lProjectData == null ? "" : lProjectData.Name;
            add("HT", ht);
            add("BGF", floor);
            add("HTproBGF", ht / floor);
            add("theta_i", thetaI);
            add("theta_ne", thetaNe);
            add("Heizlast", load);
            add("HeizlastProBGF", load / floor);
            return true;
        }

        /// <summary>
        /// The figures of the last calculation as "label: value" lines.
        /// </summary>
        internal string[] Figures()
        {
            if (lEEBResult == null)
                return new string[0];
            string[] labels = { "H_T [W/K]", "Floor area [m²]", "H_T per floor area [W/m²K]", "θi [°C]", "θne [°C]", "Heating load [W]", "Heating load per floor area [W/m²]" };
            string[] names = { "HT", "BGF", "HTproBGF", "theta_i", "theta_ne", "Heizlast", "HeizlastProBGF" };
            return names.Select((n, i) => labels[i] + ": " + lEEBResult.DocumentElement[n].InnerText).ToArray();
        }
    }

    /// <summary>
    /// The certificate's label.
    /// </summary>
    public class LabelEAW
    {
        private readonly ECTEPBD2011Calc _calc;

        internal LabelEAW(ECTEPBD2011Calc calc) { _calc = calc; }

        /// <summary>
        /// Draws the title and the figures of the last calculation onto a white bitmap of the
        /// given size; the other arguments (margins and proportions of the original label) are
        /// not used.
        /// </summary>
        public Bitmap CreateLabelBitmap(int width, int height, int a, int b, int c, int d, int e, bool f, double g, double h, int i, bool j)
        {
            Bitmap label = new Bitmap(width, height);
            string[] lines = new[] { "Energy certificate" }.Concat(_calc.Figures()).ToArray();
            using (Graphics graphics = Graphics.FromImage(label))
            using (Font font = new Font(FontFamily.GenericSansSerif, Math.Max(6, height / (lines.Length + 2) * 0.6f), GraphicsUnit.Pixel))
            {
                graphics.Clear(Color.White);
                float lineHeight = height / (float)(lines.Length + 1);
                for (int k = 0; k < lines.Length; k++)
                    graphics.DrawString(lines[k], font, k == 0 ? Brushes.DarkGreen : Brushes.Black, 4, 4 + k * lineHeight);
            }
            return label;
        }
    }
}
