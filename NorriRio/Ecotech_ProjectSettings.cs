/*
 * Keeps the certificate settings and the project row in step, both when the project is renamed and
 * when the OIB settings dialog runs. An accepted dialog writes its values back into the row's
 * fields and energySettings and reassigns default U-values with overwrite. Germany gets no dialog;
 * its fields are set to fixed values before the German defaults are applied.
 */
using System;
using System.Windows.Forms;
using System.Xml.XPath;
using XPathPlus;
using ComponentFactory.Krypton.Toolkit;
using TORRODOR.ECTEPBD2011GUI;
using TORRODOR.ECTEPBD2011HWKB;
using GeometryDB;
using NorriRio.Properties;
using TORRODOR.ECTBuildingpartsGUI;
using TORRODOR.BelriVan;
using TORRODOR.ECTCatalogueCntrl;
using System.Data.Common;
using System.Windows.Forms.VisualStyles;
using System.IO;
using TORRODOR.ECTEPBD2011;
using System.Data.OleDb;

namespace NorriRio
{
    /// <summary>
    /// Lade/Berechne EAW für eine spezifische Konstellation. (zB HWB-Berechnung)
    /// Das Grundkonzept eines Konstellationswechsels (zB durch die Änderung der
    /// U-Werte bzw Einfügen neuer Bauteile) wird in folgender Weise umgesetzt:
    /// 
    /// Alle Bauteilen des Projektes zugewiesen sind müssen an die ECT-Klasslib
    /// automatisch weitergegeben werden, ebenso ruft die Untenstehende Funktion
    /// alle benötigten Bilder ab, exportiert Anlage, berechnet, exportiert
    /// die Dokumentation etc.
    /// 
    /// Loaded eine Anlagendatei (welche mit dem ECT-Anlagenerstellungsmenüp erstellt
    /// wurde, erstellt bzw öffnet die ClassLib mit allen notwendigen Berechnungs-
    /// infos)
    /// </summary>

    public partial class Ecotech
    {
        #region private/Ecotechfunktionen

        /// <summary>
        /// Loads the settings first if needed and writes the name only when it differs.
        /// </summary>
        public void ChangeProjectName(string newName)
        {
            if (lECTEPBD2011HWKB == null) InitHWKB();
            if (lECTEPBD2011HWKB.ProjectData.Name != newName)
                lECTEPBD2011HWKB.ProjectData.Name = newName;
        }
        public DialogResult OIBSettings(GeometryDataSet geoData)
        {

            if (geoData.Projects.Count == 0)
            {
                KryptonMessageBox.Show(Resources.Msg_NoProjectOpened, Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Error);

                return DialogResult.Abort;
            }
            // The GUI is built first because CombineCalcDataAndProjectData below reads
            // eawGUI.CalcDataStr.
            if (eawGUI == null)
            {
                InitEAWGUI(true, false);
            }

            GeometryDataSet.ProjectsRow eprojRow = geoData.Projects[0];
            if (geoData.Projects[0].Country.ToLower() != "germany")
            {
                ECTEPBD2011ProjectGUI eawPrj = new ECTEPBD2011ProjectGUI();

                if (lECTEPBD2011HWKB == null) InitHWKB();
                var ectData = lECTEPBD2011HWKB.ProjectData;
                // The dataset's project name is pushed into the settings before the dialog opens.
                if (ectData.Name != eprojRow.ProjectName) ectData.Name = eprojRow.ProjectName;
                bool a = false;
                try
                {
                    a = eawPrj._DisplayOk(
                        ref ectData,
                        Path.GetDirectoryName(_globals.AppDataPath),
                        true);
                }
                catch (Exception exc)
                {
                    _globals.LogException(exc, "Error calling ProjectDataGUI", false);
                    a = false;
                }

                if (a)
                {
                    {
                        lECTEPBD2011HWKB.ProjectData = ectData;
                        eprojRow.energySettings = CombineCalcDataAndProjectData(eawGUI.CalcDataStr, ectData.Serialize());
                        eprojRow.BuildingYear = ectData.OIBDefaultUValues.Baujahr.ToString();

                        eprojRow.ConstructionType = ectData.OIBDefaultUValues.Bauweise.ToString();
                        eprojRow.Province = ectData.OIBDefaultUValues.Bundesland.ToString();
                        eprojRow.Provision = ectData.OIBDefaultUValues.Foerderung.ToString();
                        eprojRow.BuildingType = ectData.OIBDefaultUValues.Gebaeudetyp.ToString();
                        eprojRow.ZIP = ectData.Plz;
                        eprojRow.City = ectData.Ort;
                        eprojRow.Street = ectData.Strasse;
                        eprojRow.HouseNumber = ectData.Hausnummer;
                        eprojRow.ProjectName = ectData.Name;

                        // Runs with overwrite enabled, so earlier default values on unassigned
                        // areas are replaced.
                        AssignDefaultUValues(geoData);

                        return DialogResult.OK;
                    }
                }
                // After a cancelled or failed dialog, only row fields that are still null take the
                // settings' defaults, and Abort is returned.
                if (eprojRow.IsBuildingYearNull())
                    eprojRow.BuildingYear = ectData.OIBDefaultUValues.Baujahr.ToString();
                if (eprojRow.IsConstructionTypeNull())
                    eprojRow.ConstructionType = ectData.OIBDefaultUValues.Bauweise.ToString();
                if (eprojRow.IsProvinceNull())
                    eprojRow.Province = ectData.OIBDefaultUValues.Bundesland.ToString();
                if (eprojRow.IsProvisionNull())
                    eprojRow.Provision = ectData.OIBDefaultUValues.Foerderung.ToString();
                if (eprojRow.IsBuildingTypeNull())
                    eprojRow.BuildingType = ectData.OIBDefaultUValues.Gebaeudetyp.ToString();

                return DialogResult.Abort;
            }
            else
            {
                //Germany
                eprojRow.BuildingYear = "2000";
                // The German defaults do not read these fields; Abort is returned even though
                // values were assigned.
                eprojRow.BuildingType = "";
                eprojRow.ConstructionType = "";
                eprojRow.Province = "";
                eprojRow.Provision = "";

                AssignDefaultUValues(geoData);

                return DialogResult.Abort;
            }
        }
        #endregion
    }
}
