// Stand-in for the maker's certificate calculator (TORRODOR.ECTEPBD2011) and its message list
// (ECOKRNL_NET_BASE), which are not to be had.
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Xml;
using ECOKRNL_NET_BASE;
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
    }
}

namespace TORRODOR.ECTEPBD2011
{
    public class ECTEPBD2011Calc
    {
        public ECTEPBD2011Calc(bool background) { LabelEAW = new LabelEAW(this); }

        public string AnlageXMLStr { get; set; }
        public string AnlagenDBPath { get; set; }
        public string CataloguesPath { get; set; }
        public string XMLFilesPath { get; set; }
        public bool GenerateXMLFiles { get; set; }
        public ECTEPBD2011HWKBCalcData lCalcData { get; set; }
        public TORRODOR.BelriVan.BelriVan lBelriVan { get; set; }
        public ECTEPBD2011HWKBProjectData lProjectData { get; set; }
        public XmlDocument lEEBResult { get; private set; }
        public ECTMessagesF lECTMessages { get; private set; }
        public LabelEAW LabelEAW { get; private set; }

        public void OwnerFormActivated() { }

        public void SetReferencedWindows() { }

        public void UpdateFlaechenheizung() { }

        public void InitKlima(string kgnr, float seehoehe, string plz) { }

        public double getNormAussentemperatur() { return 0; }

        public bool Calculate_OK(bool a, bool b, ref ECTMessagesF messages, ref bool rechenfehlerMitNothingToDo)
        {
            lECTMessages = messages = new ECTMessagesF();
            return false;
        }
    }

    public class LabelEAW
    {
        private readonly ECTEPBD2011Calc _calc;

        internal LabelEAW(ECTEPBD2011Calc calc) { _calc = calc; }

        public Bitmap CreateLabelBitmap(int width, int height, int a, int b, int c, int d, int e, bool f, double g, double h, int i, bool j)
        {
            return new Bitmap(width, height);
        }
    }
}
