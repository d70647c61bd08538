/*
 * Edits and reads per-opening shading settings, which are stored as serialized XML in each opening
 * row's ShadowSettings. ShowShadowDialog edits several openings at once: it starts from the first
 * opening's settings and writes the result to all of them. GetShadowSettingsFromOpening parses the
 * stored XML into a settings object, with zero or default values wherever parsing fails.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
using System.Xml.XPath;
using ComponentFactory.Krypton.Toolkit;
using TORRODOR.ECTBuildingpartsGUI;
using TORRODOR.ECTCatalogueCntrl;
using TORRODOR.BelriVan;
using TORRODOR.ECTEPBD2011;
using TORRODOR.ECTEPBD2011GUI;
using TORRODOR.ECTEPBD2011HWKB;
using NorriRio.Properties;
using GeometryDB;
using XPathPlus;

namespace NorriRio
{
    public partial class Ecotech
    {
        #region XML
        #region Shadow
        /// <summary>
        /// An empty list returns false at once. The first orientation or inclination that differs
        /// from the first row's asks once for confirmation; after a Yes no further prompt appears,
        /// and a No cancels. The dialog uses the first row's orientation and inclination.
        /// </summary>
        public bool ShowShadowDialog(List<GeometryDataSet.OpeningsRow> oRows)
        {
            if (oRows.Count == 0) return false;
            float orientation = (float)oRows[0].Orientation;
            float inclination = (float)oRows[0].AreasRow.Inclination;
            bool differenceAccepted = false;
            foreach (GeometryDataSet.OpeningsRow row in oRows)
            {
                if ((float)row.Orientation != orientation && !differenceAccepted)
                {
                    if (KryptonMessageBox.Show(Resources.MsgShadowDifferentOI, Resources.Title_Hint,
                        MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.No)
                        return false;
                    differenceAccepted = true;
                }
                if ((float)row.AreasRow.Inclination != inclination && !differenceAccepted)
                {
                    if (KryptonMessageBox.Show(Resources.MsgShadowDifferentOI, Resources.Title_Hint,
                        MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.No)
                        return false;
                    differenceAccepted = true;
                }
            }
            try
            {
                ECTShadowSetting shadowSetting = GetShadowSettingsFromOpening(oRows[0]);
                if (ECTEPBD2011VerschattungGUI.DisplayOk(orientation, inclination, ref shadowSetting, true))
                {
                    foreach (GeometryDataSet.OpeningsRow row in oRows)
                    {
                        // Every selected opening receives the same serialized string.
                        row.ShadowSettings = shadowSetting.Serialize();
                    }
                    return true;
                }
            }
            catch (Exception ex)
            {
                _globals.LogException(ex, "Error in Detailed Shadow Dialog", false);
            }
            return false;
        }

        public double GetShadowValue(GeometryDataSet.OpeningsRow oRow)
        {
            double ret = 0;
            ECTShadowSetting shadowSetting = GetShadowSettingsFromOpening(oRow);
            var shadowCalc = new TORRODOR.ECTEPBD2011HWKB.ECTVerschattung_B_8110_6_2010M.ECTVerschattung_B_8110_6_2010();
            return ret;
        }

        /// <summary>
        /// Every field starts at zero or its default. A missing node throws inside the try, and the
        /// catch returns the object as filled so far; if SideAngel is missing, HorizontalAngel
        /// keeps its parsed value and the rest stay zero.
        /// </summary>
        private ECTShadowSetting GetShadowSettingsFromOpening(GeometryDataSet.OpeningsRow oRow)
        {
            ECTShadowSetting shadowSetting = new ECTShadowSetting();
            shadowSetting.DirectInput_F_s_Summer = 0f;
            shadowSetting.DirectInput_F_s_Winter = 0f;
            shadowSetting.HorizontalAngel = 0;
            shadowSetting.OverhangAngel = 0;
            shadowSetting.SideAngel = 0;
            shadowSetting.InputType = default(ENUMShadowInputType);
            try
            {
                if (!oRow.IsShadowSettingsNull() && !string.IsNullOrWhiteSpace(oRow.ShadowSettings))
                {
                    XmlDocument doc = new XmlDocument { XmlResolver = null };
                    doc.LoadXml(oRow.ShadowSettings);
                    XPathNavigator nav = doc.CreateNavigator();
                    int intValue = 0;
                    // A value that does not parse leaves 0.
                    int.TryParse(nav.SelectSingleNode("ECTShadowSetting/HorizontalAngel").Value, out intValue);
                    shadowSetting.HorizontalAngel = intValue;
                    intValue = 0;
                    int.TryParse(nav.SelectSingleNode("ECTShadowSetting/SideAngel").Value, out intValue);
                    shadowSetting.SideAngel = intValue;
                    intValue = 0;
                    int.TryParse(nav.SelectSingleNode("ECTShadowSetting/OverhangAngel").Value, out intValue);
                    shadowSetting.OverhangAngel = intValue;
                    float floatValue = 0f;
                    float.TryParse(nav.SelectSingleNode("ECTShadowSetting/DirectInput_F_s_Summer").Value, out floatValue);
                    shadowSetting.DirectInput_F_s_Summer = floatValue;
                    floatValue = 0f;
                    float.TryParse(nav.SelectSingleNode("ECTShadowSetting/DirectInput_F_s_Winter").Value, out floatValue);
                    shadowSetting.DirectInput_F_s_Winter = floatValue;
                    string inputType = nav.SelectSingleNode("ECTShadowSetting/InputType").Value;
                    // "direct" in any letter case selects direct input; any other text gives the
                    // default type.
                    if (inputType.ToLower() == "direct")
                        shadowSetting.InputType = ENUMShadowInputType.Direct;
                    else
                        shadowSetting.InputType = default(ENUMShadowInputType);
                }
            }
            catch
            {
            }
            return shadowSetting;
        }
        #endregion
        #endregion
    }
}
