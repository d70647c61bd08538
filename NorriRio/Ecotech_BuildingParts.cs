/*
 * Building-part rows in the dataset hold the part XML produced by the catalogue, keyed by a UID
 * read from that XML. Parts are looked up by UID and imported, with DateChanged deciding whether
 * an incoming part replaces a stored one. A part's name and U-value are copied onto areas and
 * openings, and edited XML is pushed to every element that references the part. The XML readers
 * use fixed XPath paths. They choose the window/door branch or the construction branch through
 * GetDragDropTypeFromXML, and fall back to fixed defaults or an MD5 hash when a node is missing.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using ComponentFactory.Krypton.Toolkit;
using TORRODOR.ECTBuildingpartsGUI;
using TORRODOR.BelriVan;
using GeometryDB;
using NorriRio.Properties;
using System.Xml.XPath;
using TORRODOR.ECTCatalogueCntrl;

namespace NorriRio
{
    public partial class Ecotech
    {
        /// <summary>
        /// Returns false without a dataset; otherwise it runs a quoted filter on the building-parts
        /// table.
        /// </summary>
        public bool BuildingPartUIDExistsInDB(string UID)
        {
            if (_geoData == null) return false;
            DataRow[] bpRows;
            bpRows = _geoData.BuildingParts.Select("UID='" + UID.Replace("'", "''") + "'");
            return bpRows.Length > 0;
        }

        /// <summary>
        /// Checks if the Building Part (DB) is used in the Project (Datamodel)
        /// </summary>
        /// <param name="UID"></param>
        /// <returns></returns>
        public bool BuildingPartUIDUsedInProject(string UID)
        {
            if (BuildingPartUIDExistsInDB(UID))
            {
                DataRow[] bpRows;
                bpRows = _geoData.BuildingParts.Select("UID='" + UID.Replace("'", "''") + "'");
                GeometryDataSet.BuildingPartsRow bpRow = bpRows[0] as GeometryDataSet.BuildingPartsRow;
                BindingSource refBinder = new BindingSource(_geoData, _geoData.GeoProperties.TableName);
                refBinder.Filter = "";
                refBinder.Filter = "BuildingPartID=" + bpRow.BuildingPartID.ToString();
                return refBinder.Count > 0;
            }
            return false;
        }

        /// <summary>
        /// Importiert BuidingPart von Ext. Source z.B. Ecotech oder anderem GeometryDataset
        /// </summary>
        /// <param name="XML">XML-Inhalt export (Ecotech)</param>
        public GeometryDataSet.BuildingPartsRow SaveBuildingPartToDB(string XML, bool refresh)
        {
            if (_geoData == null) return null;
            var uid = GetUIDFromEnergyParam(XML);
            DataRow[] bpRows;
            bpRows = _geoData.BuildingParts.Select("UID='" + uid.Replace("'", "''") + "'");
            if (bpRows.Length > 0)
            {
                var row = bpRows[0] as GeometryDataSet.BuildingPartsRow;
                // Without a DateChanged element the date getter returns an MD5 hash instead, which
                // does not parse and counts as the oldest date.
                DateTime dbDate, newDate;
                // A failed parse leaves DateTime.MinValue, so a part with a parseable date counts
                // as newer than one without.
                DateTime.TryParse(GetLastChangedFromEnergyParam(row.XML), out dbDate);
                DateTime.TryParse(GetLastChangedFromEnergyParam(XML), out newDate);
                string Tag = "";
                if(!row.IsTagsNull())
                    Tag = row.Tags;
                // The warning is shown only while the tag is missing, so each row warns once; the
                // update runs whether or not the warning is shown.
                if (newDate > dbDate)
                {
                    if (_geoData.GetTagValue(Tag, GeoPropertyTags.EnergyPartUpdateAnnounced) == null)
                    {
                        KryptonMessageBox.Show(Resources.Msg_ElmeTia_FoundUpdatedPart, Resources.Title_Hint, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        Tag = _geoData.AddTag(Tag, GeoPropertyTags.EnergyPartUpdateAnnounced, "1");
                    }
                    UpdateDBItems(XML, true);
                }
                if (dbDate > newDate && _geoData.GetTagValue(Tag, GeoPropertyTags.EnergyPartUpdateAnnounced) == null)
                {
                    KryptonMessageBox.Show(Resources.Msg_ElmeTia_PartInProjectIsNewer, Resources.Title_Hint, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    Tag = _geoData.AddTag(Tag, GeoPropertyTags.EnergyPartUpdateAnnounced, "1");
                }
                // The tag string is written back in every branch for an existing row, even when it
                // did not change.
                row.Tags = Tag;
                return row;
            }
            else
            {
                var newRow = _geoData.BuildingParts.NewBuildingPartsRow();
                newRow.XML = XML;
                newRow.UID = uid;
                newRow.Name = GetNameFromEcotechDragEventString(XML);
                try
                {
                    _geoData.BuildingParts.AddBuildingPartsRow(newRow);
                    ExportSingleBuildingPartXMLToDirectory(newRow, true);
                    return newRow;
                }
                catch (Exception ex)
                {
                    _globals.LogException(ex, "Error saving BuildingsPart", false);
                    return null;
                }
            }
        }

        /// <summary>
        /// Fügt Parameter eines Bauteils oder andereren Energierelevante Infos aus Ecotech direkt im die Datenbasis ein.
        /// </summary>
        /// <param name="row">Datarow (GeometryDataset)</param>
        /// <param name="buildingPartID"></param>
        public void AddEnergyParam(DataRow row, int buildingPartID)
        {
            if (row is GeometryDataSet.OpeningsRow)
            {
                var oRow = (GeometryDataSet.OpeningsRow)row;
                oRow.GeoPropertiesRow.BuildingPartID = buildingPartID;
                oRow.EnergyParam1 = oRow.GeoPropertiesRow.BuildingPartsRow.Name;
                oRow.UValue = GetUValueFromEnergyParam(oRow.GeoPropertiesRow.BuildingPartsRow.XML);
            }
            else
            {
                var aRow = (GeometryDataSet.AreasRow)row;
                aRow.GeoPropertiesRow.BuildingPartID = buildingPartID;
                aRow.EnergyParam1 = aRow.GeoPropertiesRow.BuildingPartsRow.Name;
                aRow.UValue = GetUValueFromEnergyParam(aRow.GeoPropertiesRow.BuildingPartsRow.XML);
            }
        }
        /// <summary>
        /// Fügt Parameter eines Bauteils oder andereren Energierelevante Infos aus Ecotech direkt im die Datenbasis ein.
        /// </summary>
        /// <param name="row">Datarow (GeometryDataset)</param>
        /// <param name="param"></param>
        public void AddEnergyParam(DataRow row, string param)
        {
            try
            {
                var newBP = SaveBuildingPartToDB(param, false);
                if (row is GeometryDataSet.OpeningsRow)
                {
                    var oRow = (GeometryDataSet.OpeningsRow)row;
                    oRow.GeoPropertiesRow.BuildingPartsRow = newBP;
                    oRow.EnergyParam1 = newBP.Name;
                    oRow.UValue = GetUValueFromEnergyParam(param);
                }
                else
                {
                    var aRow = (GeometryDataSet.AreasRow)row;
                    aRow.GeoPropertiesRow.BuildingPartsRow = newBP;
                    aRow.EnergyParam1 = newBP.Name;
                    aRow.UValue = GetUValueFromEnergyParam(param);
                }
            }
            catch (Exception ex)
            {
                _globals.LogException(ex, "Error assignig paramter to element", false);
                KryptonMessageBox.Show("Error assigning Parameter to Element",
                    Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Updates the datamodel whuth DB-BuildPartsrow changes
        /// </summary>
        /// <param name="xml"></param>
        private void UpdateDBItems(string xml, bool reSave = false)
        {
            if (_geoData == null) return;
            if (_geoData.Projects.Count == 0) return;
            // -1 marks that no row with this UID was found.
            int itemId = -1;
            string uValue = GetUValueFromEnergyParam(xml);
            string name = GetNameFromEcotechDragEventString(xml);
            string uid = GetUIDFromEnergyParam(xml);
            foreach (GeometryDataSet.BuildingPartsRow bpRow in _geoData.BuildingParts)
            {
                if (bpRow.UID == uid)
                {
                    bpRow.XML = xml;
                    bpRow.Name = name;
                    itemId = bpRow.BuildingPartID;
                    if (reSave) ExportSingleBuildingPartXMLToDirectory(bpRow, true);
                    break;
                }
            }

            if (itemId >= 0)
            {
                var prim = GetDragDropTypeFromXML(xml);

                if (prim == PrimitiveType.RECTANGULAR ||
                    prim == PrimitiveType.ROUNDED_WINDOW)
                {
                    foreach (GeometryDataSet.OpeningsRow pOpening in _geoData.Openings)
                    {
                        if (!pOpening.GeoPropertiesRow.IsBuildingPartIDNull() && pOpening.GeoPropertiesRow.BuildingPartID == itemId)
                        {
                            pOpening.UValue = uValue;
                            pOpening.EnergyParam1 = name;
                            // EnergyParam2 holds the full part XML; the default U-value code
                            // treats a non-empty EnergyParam2 as an element with an assigned part
                            // and leaves it alone.
                            pOpening.EnergyParam2 = xml;
                        }
                    }
                }
                else
                {
                    foreach (GeometryDataSet.AreasRow pArea in _geoData.Areas)
                    {
                        if (!pArea.GeoPropertiesRow.IsBuildingPartIDNull() && pArea.GeoPropertiesRow.BuildingPartID == itemId)
                        {
                            pArea.UValue = uValue;
                            pArea.EnergyParam1 = name;
                            pArea.EnergyParam2 = xml;
                        }
                    }
                }
                // Listeners are told to refresh their view of the dataset.
                SendEcoDBEvent(new EcoDBEventArgs(EcoDBEvent.DoRefreshEcoDB));
            }
        }

        /// <summary>
        /// Without a session the control has nothing to reload, so the call does nothing.
        /// </summary>
        public void RefreshCatalogue()
        {
            if (_ectSession != null) BTCatalogueCntrl.Refresh();
        }

        /// <summary>
        /// Needs an open project. The new part's serialized XML goes through SaveBuildingPartToDB,
        /// which adds the row and writes its file; then the catalogue is refreshed.
        /// </summary>
        public void NewECOBuildingPart(BuildingpartType bType, IntPtr windowHandle)
        {
            if (_geoData == null || _geoData.Projects.Count == 0)
            {
                KryptonMessageBox.Show(Resources.Msg_NoProjectNewEnergyPart, Resources.Msg_NoProjectOpened, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // This local object is separate from the lBelriVan field that InitEAWCalculation
            // loads.
            BelriVan lBelriVan = new BelriVan();


            try
            {
                // The dialog fills lBelriVan through ref. A null material set means the user
                // cancelled.
                ECTBuildingpartsGUI.NewBuildingpart(_ectSession, bType, ref lBelriVan, windowHandle);
                if (lBelriVan.ECTMaterials == null) return;

                SaveBuildingPartToDB(lBelriVan.Serialize(), true);
                BTCatalogueCntrl.Refresh();
            }
            catch (Exception ex)
            {
                _globals.LogException(ex, "Exception catched while calling NewBuildingPart", false);
            }
        }
        #region XML-Methoden
        /// <summary>
        /// Construction types map to WALL, INT_WALL, ROOF, GROUND_FLOOR or CEILING; external and
        /// internal doors map to ROUNDED_WINDOW, windows to RECTANGULAR, and anything else to
        /// OTHER. Invalid XML throws here, as does a present section without its type node; the
        /// readers below catch this inside their try blocks.
        /// </summary>
        public PrimitiveType GetDragDropTypeFromXML(string xml)
        {
            StringReader sLoad = new StringReader(xml);
            var doc = new XPathDocument(XmlReader.Create(sLoad));
            XPathNavigator nav = doc.CreateNavigator();
            XPathNodeIterator itWall = nav.Select("/BelriVan/ECTConstructions");
            if (itWall.Count > 0)
            { // Article Construction
                var it = nav.SelectSingleNode("/BelriVan/ECTConstructions/Item/CounstructionType");

                if (it.Value == "EXTERNAL_WALL_TO_EARTH" ||
                    it.Value == "EXTERNAL_WALL_REAR_VENTILATED" ||
                    it.Value == "EXTERNAL_WALL" ||
                    it.Value == "EXTERNAL_WALL_TO_EARTH")
                {  //Wall
                    return PrimitiveType.WALL;
                }
                else if (it.Value == "INTERNAL_WALL")
                {
                    return PrimitiveType.INT_WALL;
                }
                else
                    if (it.Value == "ROOF" ||
                        it.Value == "ROOF_REAR_VENTILATED")
                {  //Roof
                    return PrimitiveType.ROOF;
                }
                else if (it.Value == "GROUND_FLOOR" ||
                         it.Value == "SLAB_OVER_THOROUGHFARE")
                {  //Ground Floor
                    return PrimitiveType.GROUND_FLOOR;
                }
                else if (it.Value == "INTERMEDIATE_FLOOR_NO_HEATFLOW" ||
                         it.Value == "INTERMEDIATE_FLOOR_HEATFLOW_UPWARDS" ||
                         it.Value == "INTERMEDIATE_FLOOR_HEATFLOW_DOWNWARDS")
                {  //Ceiling
                    return PrimitiveType.CEILING;
                }
                else
                    return PrimitiveType.OTHER;
            }
            else
            { // Windows/Doors
                itWall = nav.Select("/BelriVan/ECTWindowDoors");
                if (itWall.Count > 0)
                {
                    var it = nav.SelectSingleNode("/BelriVan/ECTWindowDoors/Item/WindowDoorType");
                    if (it.Value == "EXTERNALDOOR" ||
                        it.Value == "INTERNALDOOR")
                    {
                        return PrimitiveType.ROUNDED_WINDOW;
                    }
                    else
                        if (it.Value == "EXTERNALWINDOW" ||
                            it.Value == "INTERNALWINDOW")
                    {
                        return PrimitiveType.RECTANGULAR;
                    }
                    return PrimitiveType.OTHER;
                }
            }
            return PrimitiveType.OTHER;
        }
        /// <summary>
        /// Reads the construction name first. A missing node makes SelectSingleNode return null,
        /// and the resulting exception sends the lookup on to the window/door name; "" comes back
        /// when both are missing. The XML is parsed before the try, so invalid XML still throws.
        /// </summary>
        public string GetNameFromEcotechDragEventString(string xml)
        {
            StringReader sLoad = new StringReader(xml);
            var doc = new XPathDocument(XmlReader.Create(sLoad));
            XPathNavigator nav = doc.CreateNavigator();
            try
            {
                var it = nav.SelectSingleNode("/BelriVan/ECTConstructions/Item/Name");
                return it.Value;
            }
            catch
            {
                try
                {
                    var it = nav.SelectSingleNode("/BelriVan/ECTWindowDoors/Item/Name");
                    return it.Value;
                }
                catch
                {
                    return "";
                }
            }
        }
        /// <summary>
        /// Returns the u node as a string from the branch matching the part type, or "0" when the
        /// node is missing or the type cannot be read.
        /// </summary>
        public string GetUValueFromEnergyParam(string xml)
        {
            StringReader sLoad = new StringReader(xml);
            var doc = new XPathDocument(XmlReader.Create(sLoad));
            XPathNavigator nav = doc.CreateNavigator();

            try
            {
                PrimitiveType dtype = GetDragDropTypeFromXML(xml);
                if (dtype == PrimitiveType.RECTANGULAR ||
                    dtype == PrimitiveType.ROUNDED_WINDOW)
                {
                    var it = nav.SelectSingleNode("/BelriVan/ECTWindowDoors/Item/Addons/Physics/u");
                    return it.Value;
                }
                else
                {
                    var it = nav.SelectSingleNode("/BelriVan/ECTConstructions/Item/Addons/Physics/u");
                    return it.Value;
                }
            }
            catch
            {
                return "0";
            }
        }

        /// <summary>
        /// Returns 1.90 when the node is missing or its text is not a number.
        /// </summary>
        public double GetOpeningHeightFromEnergyParam(string xml)
        {
            StringReader sLoad = new StringReader(xml);
            var doc = new XPathDocument(XmlReader.Create(sLoad));
            XPathNavigator nav = doc.CreateNavigator();
            try
            {
                var it = nav.SelectSingleNode("/BelriVan/ECTWindowDoors/Item/Addons/Body/Height");
                return it.ValueAsDouble;
            }
            catch
            {
                return 1.90;
            }
        }
        /// <summary>
        /// Same rule as the height reader: 1.90 when the node is missing or not a number.
        /// </summary>
        public double GetOpeningWidthFromEnergyParam(string xml)
        {
            StringReader sLoad = new StringReader(xml);
            var doc = new XPathDocument(XmlReader.Create(sLoad));
            XPathNavigator nav = doc.CreateNavigator();
            try
            {
                var it = nav.SelectSingleNode("/BelriVan/ECTWindowDoors/Item/Addons/Body/Width");
                return it.ValueAsDouble;
            }
            catch
            {
                return 1.90;
            }
        }
        /// <summary>
        /// Blank input gives "". A missing UniqueID gives the MD5 hash of the whole XML, so
        /// identical XML always gets the same UID, and any edit to it gives a different one.
        /// </summary>
        public string GetUIDFromEnergyParam(string xml)
        {
            if (string.IsNullOrWhiteSpace(xml)) return "";
            StringReader sLoad = new StringReader(xml);
            var doc = new XPathDocument(XmlReader.Create(sLoad));
            XPathNavigator nav = doc.CreateNavigator();
            try
            {
                PrimitiveType dtype = GetDragDropTypeFromXML(xml);
                if (dtype == PrimitiveType.RECTANGULAR ||
                    dtype == PrimitiveType.ROUNDED_WINDOW)
                {
                    var it = nav.SelectSingleNode("/BelriVan/ECTWindowDoors/Item/UniqueID");
                    return it.Value;
                }
                else
                {
                    var it = nav.SelectSingleNode("/BelriVan/ECTConstructions/Item/UniqueID");
                    return it.Value;
                }
            }
            catch
            {
                return _globals.GetMD5Hash(xml);  //if no unique ID attribute given, generate one by md5-hash.
            }
        }
        /// <summary>
        /// Reads DateChanged from the branch matching the part type.
        /// </summary>
        public string GetLastChangedFromEnergyParam(string xml)
        {
            StringReader sLoad = new StringReader(xml);
            var doc = new XPathDocument(XmlReader.Create(sLoad));
            XPathNavigator nav = doc.CreateNavigator();
            try
            {
                PrimitiveType dtype = GetDragDropTypeFromXML(xml);
                if (dtype == PrimitiveType.RECTANGULAR ||
                    dtype == PrimitiveType.ROUNDED_WINDOW)
                {
                    var it = nav.SelectSingleNode("/BelriVan/ECTWindowDoors/Item/DateChanged");
                    return it.Value;
                }
                else
                {
                    var it = nav.SelectSingleNode("/BelriVan/ECTConstructions/Item/DateChanged");
                    return it.Value;
                }
            }
            catch
            {
                // The hash is not a date, so SaveBuildingPartToDB takes such parts as the oldest.
                return _globals.GetMD5Hash(xml);  //if no DateChanged attribute given, generate one by md5-hash.
            }
        }
        #endregion
    }
}
