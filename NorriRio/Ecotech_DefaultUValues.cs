/*
 * Fills default U-values into areas and openings that have no assigned part XML in EnergyParam2;
 * for some openings it also fills the g-value and the glass share. The project's country selects
 * the method. Germany uses fixed numbers chosen by AreaTypeID. Austria maps the project's building
 * year, construction type, building type, province and provision onto a default-value request,
 * runs it through the library calculator and copies the result for each surface type. Every value
 * is stored as a string formatted with _globals.NumberFormat.
 */
using System;
using System.Data;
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
using TORRODOR.ECTEPBD2011;
using System.Data.OleDb;
using XML_Schemas;
using EPBDBauteildaten;

namespace NorriRio
{
    public partial class Ecotech
    {
        #region Methods
        /// <summary>
        /// Weist Standard-U-Werte anhand des Datums (und Gebäudetyps) zu.
        /// Deshalb sollte diese Funktion nach Änderung des ProjektUm-Datums (Projektumschlags) ausgeführt werden
        /// </summary>
        /// <param name="geoData">Die bereinigte Datenbasis</param>
        /// <param name="forceOverwrite">Bei true werden existierende Werte überschrieben, Standard: true</param>
        public void AssignDefaultUValues(GeometryDataSet geoData, bool forceOverwrite = true)
        {
            // The country is compared in lower case; any other country changes nothing. The
            // dataset must contain a project.
            switch (geoData.Projects[0].Country.ToLower())
            {
                case "austria":
                    AssignDefaultUValuesAT(geoData, forceOverwrite);
                    break;
                case "germany":
                    AssignDefaultUValuesDE(geoData, forceOverwrite);
                    break;
            }
        }
        /// <summary>
        /// Values depend on AreaTypeID; for types 2 and 3, a NeighborRoomID of -1 selects the first
        /// of the two values. A wall (type 2) with NeighborRoomID -1 gets 0.20, any other wall
        /// 0.25.
        /// </summary>
        private void AssignDefaultUValuesDE(GeometryDataSet geoData, bool forceOverwrite = true)
        {
            foreach (GeometryDataSet.AreasRow row in geoData.Areas)
            {
                // Elements that carry a part's XML keep the U-value that came from that part.
                if (string.IsNullOrEmpty(row.EnergyParam2))
                {
                    switch (row.AreaTypeID)
                    {
                        case 1: //Floor
                            row.UValue = (0.28).ToString(_globals.NumberFormat);
                            break;
                        case 8: //Ceiling
                            row.UValue = (0.20).ToString(_globals.NumberFormat);
                            break;
                        case 4: //Roof
                            row.UValue = (0.20).ToString(_globals.NumberFormat);
                            break;
                        case 2: //Wall
                            if (row.NeighborRoomID == -1)
                                row.UValue = (0.20).ToString(_globals.NumberFormat);
                            else
                                row.UValue = (0.25).ToString(_globals.NumberFormat);
                            break;
                        case 9:
                            row.UValue = (0.25).ToString(_globals.NumberFormat);
                            break;
                        case 3: //Others
                            if (row.NeighborRoomID == -1)
                                row.UValue = (0.35).ToString(_globals.NumberFormat);
                            else
                                row.UValue = (0.25).ToString(_globals.NumberFormat);
                            break;
                    }
                }
            }
            // Openings of AreaTypeID 6 get 1.85 and keep their g-value; all others get 1.3 and a
            // g-value of 0.6.
            foreach (GeometryDataSet.OpeningsRow row in geoData.Openings)
            {
                if (string.IsNullOrEmpty(row.EnergyParam2))
                {
                    if (row.AreaTypeID == 6)
                        row.UValue = (1.850).ToString(_globals.NumberFormat);
                    else
                    {
                        row.UValue = (1.300).ToString(_globals.NumberFormat);
                        row.GValue = (0.6).ToString(_globals.NumberFormat);
                    }
                }
            }
        }
        private void AssignDefaultUValuesAT(GeometryDataSet geoData, bool forceOverwrite = true)
        {
            var proj = geoData.Projects[0];
            XML_Schemas.BauteildatenEingabe xsIn = new BauteildatenEingabe();
            XML_Schemas.BauteildatenAusgabe xsOut = new BauteildatenAusgabe();
            xsIn.Defaultwertparameter = new XML_Schemas.BauteildatenEingabeDefaultwertparameter();
            xsIn.Defaultwertparameter.Baujahr = proj.BuildingYear;

            // The project strings are compared in lower case. An unmatched construction type,
            // building type or provision leaves that request field at its default, while an
            // unmatched province is set explicitly to Unbekannt.
            switch (proj.ConstructionType.ToLower())
            {
                case "montage":
                    xsIn.Defaultwertparameter.Bauweise = TBauteilDatenBauweise.montage;
                    break;
                case "normal":
                    xsIn.Defaultwertparameter.Bauweise = TBauteilDatenBauweise.konventionell;
                    break;
                case "system":
                    xsIn.Defaultwertparameter.Bauweise = TBauteilDatenBauweise.system;
                    break;
            }

            switch (proj.BuildingType.ToLower())
            {
                case "einfamilienhaus":
                    xsIn.Defaultwertparameter.Gebaeudeart = XML_Schemas.TBauteilDatenGebaeudeart.einfamilienhaus;
                    break;
                case "mehrfamilienhaus":
                    xsIn.Defaultwertparameter.Gebaeudeart = XML_Schemas.TBauteilDatenGebaeudeart.mehrfamilienhaus;
                    break;
            }

            switch (proj.Province.ToLower())
            {
                case "burgenland":
                    xsIn.Defaultwertparameter.Bundesland = TBundesland.Burgenland;
                    break;
                case "kärnten":
                    xsIn.Defaultwertparameter.Bundesland = TBundesland.Kaernten;
                    break;
                case "niederösterreich":
                    xsIn.Defaultwertparameter.Bundesland = TBundesland.Niederoesterreich;
                    break;
                case "oberösterreich":
                    xsIn.Defaultwertparameter.Bundesland = TBundesland.Oberoesterreich;
                    break;
                case "salzburg":
                    xsIn.Defaultwertparameter.Bundesland = TBundesland.Salzburg;
                    break;
                case "steiermark":
                    xsIn.Defaultwertparameter.Bundesland = TBundesland.Steiermark;
                    break;
                case "tirol":
                    xsIn.Defaultwertparameter.Bundesland = TBundesland.Tirol;
                    break;
                case "wien":
                    xsIn.Defaultwertparameter.Bundesland = TBundesland.Wien;
                    break;
                case "vorarlberg":
                    xsIn.Defaultwertparameter.Bundesland = TBundesland.Vorarlberg;
                    break;
                default:
                    xsIn.Defaultwertparameter.Bundesland = TBundesland.Unbekannt;
                    break;
            }

            switch (proj.Provision.ToLower())
            {
                case "wohnbauförderung":
                    xsIn.Defaultwertparameter.Foerderung = TBauteilDatenFoerderung.Wohnbaufoerderung;
                    break;
                case "zusatzförderung für niedrigenergiehaus":
                    xsIn.Defaultwertparameter.Foerderung = TBauteilDatenFoerderung.ZusatzfoerderungNiedrigenergiehaus;
                    break;
                case "keine":
                    xsIn.Defaultwertparameter.Foerderung = TBauteilDatenFoerderung.keine;
                    break;
            }

            EPBDBauteildatenC bauteilDaten = new EPBDBauteildatenC();
            // The calculator's output replaces the empty result object created above.
            xsOut = bauteilDaten.rechnen(xsIn);

            foreach (GeometryDataSet.AreasRow row in geoData.Areas)
            {
                if (string.IsNullOrEmpty(row.EnergyParam2))
                {
                    // Areas are filled only when their U-value is blank, unless forceOverwrite is
                    // true.
                    if (string.IsNullOrWhiteSpace(row.UValue) || forceOverwrite)
                    {
                        switch (row.AreaTypeID)
                        {
                            case 1: //Floor
                                MapUValues(row, TFlaechenTyp.ALLG_FUSSBODEN_ERDBERUEHRT, xsOut, geoData);
                                break;
                            case 8: //Ceiling
                                MapUValues(row, TFlaechenTyp.DECKE_OBERGESCHOSS, xsOut, geoData);
                                break;
                            case 4: //Roof
                                MapUValues(row, TFlaechenTyp.DECKE_SCHRAEGE, xsOut, geoData);
                                break;
                            case 2: //Wall
                                if (row.NeighborRoomID == -1)
                                    MapUValues(row, TFlaechenTyp.DECKE_SCHRAEGE, xsOut, geoData);
                                else
                                    MapUValues(row, TFlaechenTyp.WAND_INNEN, xsOut, geoData);
                                break;
                            case 9:
                                MapUValues(row, TFlaechenTyp.WAND_INNEN, xsOut, geoData);
                                break;
                            case 3: //Others
                                if (row.NeighborRoomID == -1)
                                    MapUValues(row, TFlaechenTyp.KELLERDECKE, xsOut, geoData);
                                else
                                    MapUValues(row, TFlaechenTyp.WAND_INNEN, xsOut, geoData);
                                break;
                        }
                    }
                }
            }
            foreach (GeometryDataSet.OpeningsRow row in geoData.Openings)
            {
                if (string.IsNullOrEmpty(row.EnergyParam2))
                {
                    if (row.AreaTypeID == 6)
                        MapUValues(row, TFlaechenTyp.FENSTER_EINFACH, xsOut, geoData);
                    else
                        MapUValues(row, TFlaechenTyp.FENSTER_DOPPELT, xsOut, geoData);
                }
            }
        }

        /// <summary>
        /// Rows with a non-blank EnergyParam1 (a part name) are skipped. The column is named
        /// through the Areas table, which for openings relies on the Openings table using the same
        /// column name. Each matching result entry is written in turn, so the last entry of that
        /// surface type wins.
        /// </summary>
        private void MapUValues(DataRow row, TFlaechenTyp areaType, XML_Schemas.BauteildatenAusgabe xsOut, GeometryDataSet geoData)
        {
            if (!string.IsNullOrWhiteSpace(row[geoData.Areas.EnergyParam1Column.ColumnName].ToString())) return;

            for (int i = 1; i < xsOut.Bauteile.Length; i++)
            {
                XML_Schemas.BauteildatenAusgabeBauteil tBA=xsOut.Bauteile[i];
                if (tBA.FlaechenTyp == areaType)
                {
                    if (row is GeometryDataSet.AreasRow)
                        row[geoData.Areas.UValueColumn.ColumnName] = ((XML_Schemas.TBauteilDaten)tBA.Item).UWert.ToString(_globals.NumberFormat);
                    else
                    {
                       row[geoData.Openings.UValueColumn.ColumnName] = ((TFensterTuerDaten)tBA.Item).UWert.ToString(_globals.NumberFormat);

                        // g-value and glass share come as percentages and are stored as fractions;
                        // 60 becomes 0.6.
                        row[geoData.Openings.GValueColumn.ColumnName] = (((TFensterTuerDaten)tBA.Item).gWert/100.0f).ToString(_globals.NumberFormat);
                        row[geoData.Openings.GlassFactorColumn.ColumnName] = (((TFensterTuerDaten)tBA.Item).Glasanteil/100.0f).ToString(_globals.NumberFormat);
                    }
                }
            }
        }
        #endregion
    }
}
