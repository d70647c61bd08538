using TORRODOR.ECTEPBD2011GUI;

namespace NorriRio
{
    public partial class Ecotech
    {
        /// <summary>
        /// Builds the certificate panel once and hands it the project (its BelriVan export) and
        /// the project's equipment, calculation and project data as they stand in the project
        /// row; with recalculate the project is exported again first.
        /// </summary>
        internal void InitEAWGUI(bool showUI, bool recalculate)
        {
            if (_geoData == null || _geoData.Projects.Count == 0)
                return;
            if (recalculate || lBelriVan == null)
                InitEAWCalculation();
            if (!InitHWKB())
                return;
            if (eawGUI == null)
                eawGUI = new ECTEPBD2011BerechnungGUI();
            eawGUI.XMLFilesPath = _globals.AppSettings.App_EnableDebugMode ? _globals.DebugPath(_geoData.Projects[0].ProjectName) : null;
            eawGUI.AnlageXMLStr = _geoData.Projects[0].energyEquipment;
            eawGUI.CalcDataStr = lECTEPBD2011HWKB.CalcData.Serialize();
            eawGUI.ProjectDataStr = lECTEPBD2011HWKB.ProjectData.Serialize();
            eawGUI.lBelriVan = lBelriVan;
            if (showUI)
                eawGUI.OwnerFormActivated();
        }
    }
}
