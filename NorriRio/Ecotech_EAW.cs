/*
 * Runs the energy-certificate workflow. InitEAWCalculation writes the geometry export and loads it
 * into a BelriVan object. InitHWKB writes the project's equipment and settings XML to files and
 * loads the settings object. GetEAWResultPicture calculates and renders a label bitmap, and
 * UpdateECTSettings copies project-row fields into the stored settings XML. CheckProjectDataStatus
 * guards the dialog, picture and print paths by demanding complete project data and opens the
 * project-data dialog when allowed. The fields lECTEPBD2011HWKB, lBelriVan and _ecCalc and the
 * cached _globals.EcoEAWResult carry state between these calls, and the row's energySettings and
 * energyEquipment strings are kept in step with them.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using NorriRio.Properties;
using ECOKRNL_NET_GUI;
using TORRODOR.ECTEPBD2011GUI;
using TORRODOR.ECTEPBD2011HWKB;
using TORRODOR.ECTEPBD2011;
using TORRODOR.BelriVan;
using GeometryDB;
using System.Xml.XPath;
using XPathPlus;
using ComponentFactory.Krypton.Toolkit;
using XML_Schemas;
using EPBDBauteildaten;
using ECOKRNL_NET_BASE;

namespace NorriRio
{
    public partial class Ecotech
    {
        #region Berechnungs- und GUI-Funktionen
        /// <summary>
        /// Daten für Energieausweis in BelriVanXML-Datei exportieren
        /// </summary>
        public void InitEAWCalculation()
        {
            // Writes the unwrapped export straight to the classlib file; the result is not
            // checked, so a file left from an earlier run is what gets loaded below.
            WriteEcotechProjectXML(_globals.EcoEAWClasslib, false);

            // Debug mode copies the export and the .norririo file next to it into the project's
            // debug folder; copy errors are only logged.
            if (_globals.AppSettings.App_EnableDebugMode)
            {
                try
                {
                    if (File.Exists(_globals.EcoEAWClasslib))
                        File.Copy(
                            _globals.EcoEAWClasslib,
                            _globals.DebugPath(_geoData.Projects[0].ProjectName) + @"\BelriVanExport.xml", true);
                    else
                        _globals.SendDebugMsg("EcoEAWClasslib doesn't exist: " + _globals.EcoEAWClasslib);
                    if(File.Exists(Path.ChangeExtension(_globals.EcoEAWClasslib, ".norririo")))
                    File.Copy(
                        Path.ChangeExtension(_globals.EcoEAWClasslib, ".norririo"),
                        _globals.DebugPath(_geoData.Projects[0].ProjectName) + @"\BelriVanExport.norririo", true);
                }
                catch (Exception exc)
                {
                    _globals.LogException(exc, "Error copying Exportfiles to DebugDirectory", false);
                }
            }
            //LADE BelriVan aus Ecotech Project File
            BelriVanFactory lBelriVanFactory = new BelriVanFactory();

            try
            {
                if (File.Exists(_globals.EcoEAWClasslib))
                {
                    // Picture paths are set from the report resources below the bin\res folder.
                    lBelriVan = lBelriVanFactory.LoadBelriVanFromFile(_globals.EcoEAWClasslib);
                    string lPicturePath = _ecoRessourcePath + @"\Reports\EPBD2011\";
                    lBelriVan.initPictures(lPicturePath);
                }
                else
                    _globals.SendTraceMsg("Error creating BelriVan - file doesn't exist (" + _globals.EcoEAWClasslib + ")");
            }
            catch (Exception exc)
            {
                _globals.LogException(exc, "Error creating BelriVan from file (" + _globals.EcoEAWClasslib + ")", false);
            }
            // The settings are loaded here when no earlier call has loaded them.
            if (lECTEPBD2011HWKB == null) InitHWKB();
        }

        /// <summary>
        /// Zeige den Berechnungs-Dialog
        /// </summary>
        /// <param name="recalculate">neu-Berrechnung auf false setzen, wenn Werte nach einer einmaligen Berechnung angepasst oder 
        /// ergänzt werden sollen.</param>
        public DialogResult ShowEAWDialog(bool recalculate = false, bool showOIBButton = true)
        {
            // Incomplete project data cancels before the GUI is built.
            if (!CheckProjectDataStatus(true)) return DialogResult.Cancel;
            Cursor.Current = Cursors.WaitCursor;
            InitEAWGUI(false, recalculate);
            eawGUIDlg frmeaw = new eawGUIDlg(this);
            frmeaw.btOIBSettings.Visible = showOIBButton;

            Cursor.Current = Cursors.Default;
            eawDialogIsActive = true;
            DialogResult ret = frmeaw.OpenDialog();
            // Retry from the dialog rebuilds the GUI with UI shown and recalculation.
            if (ret == DialogResult.Retry) InitEAWGUI(true, true);
            eawDialogIsActive = false;
            return ret;
        }

        public void EAWDialogActivateOwnerForm()
        {
            if (eawGUI != null)
                eawGUI.OwnerFormActivated();
        }

        /// <summary>
        /// Without a project, or with incomplete data, the placeholder image is returned. The
        /// calculation runs when asked for or when no cached result or calculator exists. If it
        /// reports errors, their count is drawn over the placeholder. Otherwise the label is drawn
        /// by the calculator; the cached result is only checked for null.
        /// </summary>
        public Bitmap GetEAWResultPicture(int width, int height, bool recalculate = false, bool skipOnMissingSettings = false, bool backGround = true)
        {
            if (_geoData == null || _geoData.Projects.Count == 0)
                return Resources.EAWUnfinished;
            // The project-data dialog may open only when skipOnMissingSettings and backGround are
            // both false.
            if (!CheckProjectDataStatus(!skipOnMissingSettings && !backGround))
                return Resources.EAWUnfinished;
            Bitmap ret = new Bitmap(width, height);
            if (recalculate || _globals.EcoEAWResult == null || _ecCalc == null)
            {
                try
                {
                    InitEAWCalculation();
                    _ecCalc = new ECTEPBD2011Calc(backGround);
                    if (!backGround)
                        _ecCalc.OwnerFormActivated();
                    _ecCalc.AnlageXMLStr = _globals.LoadStringFromFile(AnlagePath);
                    _ecCalc.AnlagenDBPath = _globals.AppDataPath + "epbd2011" + @"\";
                    _ecCalc.CataloguesPath = _ecoCataloguesPath;
                    _ecCalc.XMLFilesPath = eawGUI.XMLFilesPath;
                    // Intermediate XML files are produced only in debug mode and only when the GUI
                    // supplies a path.
                    _ecCalc.GenerateXMLFiles = _globals.AppSettings.App_EnableDebugMode && _ecCalc.XMLFilesPath != null;
                    _ecCalc.lCalcData = lECTEPBD2011HWKB.CalcData.Clone();
                    _ecCalc.lBelriVan = lBelriVan;
                    _ecCalc.SetReferencedWindows();
                    _ecCalc.lProjectData = lECTEPBD2011HWKB.ProjectData;
                    _ecCalc.UpdateFlaechenheizung();
                    ECTMessagesF messages = null;
                    bool RechenfehlerMitNothingToDo = false;
                    eawCalcIsActive = true;
                    // Only a successful calculation replaces the cached result; after a failure
                    // the previous result stays.
                    if (_ecCalc.Calculate_OK(true, false, ref messages, ref RechenfehlerMitNothingToDo))
                        _globals.EcoEAWResult = (XmlDocument)_ecCalc.lEEBResult;
                }
                catch (Exception exc)
                {
                    _globals.LogException(exc, "Error calculating EAW", false);
                }
                finally
                {
                    eawCalcIsActive = false;
                    // The stored equipment and settings XML are dumped for diagnosis whether the
                    // calculation succeeded or failed.
                    if (_globals.IsFeatureEnabled(norririoFeatures.Export_Norririo))
                    {
                        File.WriteAllText(_globals.DebugPath(_geoData.Projects[0].ProjectName) + @"\norririoAnlage.xml", _geoData.Projects[0].energyEquipment);
                        File.WriteAllText(_globals.DebugPath(_geoData.Projects[0].ProjectName) + @"\norririoEinstellungen.xml", _geoData.Projects[0].energySettings);
                    }
                }
                int countError = 0;
                // A calculator with no message list counts as zero errors.
                if(_ecCalc.lECTMessages!=null)
                    countError = _ecCalc.lECTMessages.CountMessagesForType(ENUMECTMessageType.Error);
                if (countError > 0)
                {
                    string msg = string.Format(Resources.Msg_ElmeTia_SingleErrorInEAWCalculation, countError);
                    if (countError > 1)
                        msg = string.Format(Resources.Msg_ElmeTia_MultipleErrorsInEAWCalculation, countError);
                    ret.Dispose();
                    ret = Resources.EAWUnfinished;
                    using (Graphics g = Graphics.FromImage(ret))
                    {
                        using (Brush b = new SolidBrush(Color.FromArgb(128, 0, 0, 0)))
                        {
                            g.FillRectangle(b, 0, 0, ret.Width, ret.Height);
                        }
                        using (StringFormat sFormat = new StringFormat())
                        {
                            sFormat.Alignment = StringAlignment.Center;
                            sFormat.LineAlignment = StringAlignment.Center;
                            // The font size is an eighth of the height... with a 120-pixel-high
                            // image, 120/12 gives a size of 10.
                            int size = ret.Height/12;
                            using (Font font = new Font("Tahoma", size))
                                g.DrawString(msg, font, Brushes.LightGreen, new RectangleF(0, 0, ret.Width, ret.Height), sFormat);
                        }
                    }
                    return ret;
                }
            }
            try
            {
                XmlDocument XeEEBResult = _globals.EcoEAWResult;
                // With no cached result, null is returned rather than the placeholder.
                if (XeEEBResult == null) { ret.Dispose(); return null; }
                // The arguments use integer division; for width 400 and height 250 they become
                // 396, 246, 3, 62 ((400/8*5)/4), 10, 10 and 4 (250/100*2).
                Bitmap label = _ecCalc.LabelEAW.CreateLabelBitmap(
                    (int)(width - 4),
                    (int)(height - 4), 3,
                    (int)((width / 8 * 5) / 4), height / 25, height / 25, height / 100 * 2, true, 0.45, 0.85, height / 25, false);
                ret.Dispose();
                ret = label;
            }
            catch (Exception exc)
            {
                _globals.SendTraceMsg("Error generating EAW picture: " + exc.Message);
            }
            return ret;
        }

        public void EAWCalcActivateOwnerForm()
        {
            if (_ecCalc != null)
                _ecCalc.OwnerFormActivated();
        }


        #endregion

        #region Update Datamodel
        /// <summary>
        /// The stored settings are loaded, or the default resource when they are missing or
        /// invalid. Each non-blank project field is written into the matching ProjectData element.
        /// When a calculator exists, the climate is initialised from the values just written and
        /// the outside design temperature is stored. Finally the equipment XML is normalised the
        /// same way.
        /// </summary>
        public void UpdateECTSettings()
        {
            XmlDocument ss = new XmlDocument { XmlResolver = null };
            if (!_geoData.Projects[0].IsenergySettingsNull())
            {
                try
                {
                    ss = new XmlDocument { XmlResolver = null };
                    ss.LoadXml(_geoData.Projects[0].energySettings);
                }
                catch
                {
                    ss.LoadXml(Resources.ECTSettings);
                }
            }
            else
            {
                ss.LoadXml(Resources.ECTSettings);
            }
            try
            {
                XPathNavigator navigator = ss.CreateNavigator();
                XPathNavigatorPlus nav = new XPathNavigatorPlus(navigator);

                string tempName = "";

                ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/Name", true)).SetValue(_geoData.Projects[0].ProjectName);
                if (!_geoData.Projects[0].IsBuildingPartNull() && !string.IsNullOrWhiteSpace(_geoData.Projects[0].BuildingPart))
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/GebaeudeGebaeudeTeil", true)).SetValue(_geoData.Projects[0].BuildingPart);
                if (!_geoData.Projects[0].IsStreetNull() && !string.IsNullOrWhiteSpace(_geoData.Projects[0].Street))
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/Strasse", true)).SetValue(_geoData.Projects[0].Street);
                if (!_geoData.Projects[0].IsHouseNumberNull() && !string.IsNullOrWhiteSpace(_geoData.Projects[0].HouseNumber))
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/Hausnummer", true)).SetValue(_geoData.Projects[0].HouseNumber);
                if (!_geoData.Projects[0].IsPropertyNumberNull() && !string.IsNullOrWhiteSpace(_geoData.Projects[0].PropertyNumber))
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/GrundstuecksNummer", true)).SetValue(_geoData.Projects[0].PropertyNumber);
                if (!_geoData.Projects[0].IsZIPNull() && !string.IsNullOrWhiteSpace(_geoData.Projects[0].ZIP))
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/Plz", true)).SetValue(_geoData.Projects[0].ZIP);
                if (!_geoData.Projects[0].IsCityNull() && !string.IsNullOrWhiteSpace(_geoData.Projects[0].City))
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/Ort", true)).SetValue(_geoData.Projects[0].City);
                if (!_geoData.Projects[0].IsBuildingYearNull() && !string.IsNullOrWhiteSpace(_geoData.Projects[0].BuildingYear))
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/Baujahr", true)).SetValue(_geoData.Projects[0].BuildingYear);
                if (!_geoData.Projects[0].IsCadastralDistrictNull() && !string.IsNullOrWhiteSpace(_geoData.Projects[0].CadastralDistrict))
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/KGName", true)).SetValue(_geoData.Projects[0].CadastralDistrict);
                if (!_geoData.Projects[0].IsCadastralNumberNull() && !string.IsNullOrWhiteSpace(_geoData.Projects[0].CadastralNumber))
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/KGNR", true)).SetValue(_geoData.Projects[0].CadastralNumber);
                if (!_geoData.Projects[0].IsSeaHeightNull() && !string.IsNullOrWhiteSpace(_geoData.Projects[0].SeaHeight))
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/Seehoehe", true)).SetValue(_geoData.Projects[0].SeaHeight);
                if (!_geoData.Projects[0].IsGWRNumberNull() && !string.IsNullOrWhiteSpace(_geoData.Projects[0].GWRNumber))
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/GWRZahl", true)).SetValue(_geoData.Projects[0].GWRNumber);
                if (!_geoData.Projects[0].IsIssueDateNull())
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/AusstellungsDatum", true)).SetValue(_geoData.Projects[0].IssueDate.ToShortDateString());
                if (!_geoData.Projects[0].IsLastModificationDateNull())
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/LetzteVeraenderung", true)).SetValue(
                        _geoData.Projects[0].LastModificationDate
                        );
                if (!_geoData.Projects[0].IsValidityDateNull())
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/GueltigkeitsDatum", true)).SetValue(_geoData.Projects[0].ValidityDate.ToShortDateString());
                if (!_geoData.Projects[0].IsUserCompanyNull())
                {
                    tempName = tempName + _geoData.Projects[0].UserCompany + " ";
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/ErstellerInFirma", true)).SetValue(_geoData.Projects[0].UserCompany);
                }
                if (!_geoData.Projects[0].IsUserTitleNull())
                {
                    tempName = tempName + _geoData.Projects[0].UserTitle + " ";
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/ErstellerInTitel", true)).SetValue(_geoData.Projects[0].UserTitle);
                }
                if (!_geoData.Projects[0].IsUserFirstNameNull())
                {
                    tempName = tempName + _geoData.Projects[0].UserFirstName + " ";
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/ErstellerInVorname", true)).SetValue(_geoData.Projects[0].UserFirstName);
                }
                if (!_geoData.Projects[0].IsUserNameNull())
                {
                    tempName = tempName + _geoData.Projects[0].UserName + " ";
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/ErstellerInNachname", true)).SetValue(_geoData.Projects[0].UserName);
                }
                ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/ErstellerIn", true)).SetValue(tempName.Trim());
                string theta_e = "";
                if (_ecCalc != null)
                {
                    // The cadastral number, height and ZIP are read back from the document, so
                    // fields left blank in the row keep their stored values here.
                    _ecCalc.InitKlima(
                        ((XPathItem)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/KGNR", false)).Value,
                        (float)((XPathItem)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/Seehoehe", false)).ValueAsDouble,
                        ((XPathItem)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/Plz", false)).Value);
                    theta_e = _ecCalc.getNormAussentemperatur().ToString(_globals.NumberFormat);
                    ((XPathNavigator)nav.SelectSingleNode("ECTEPBD2011HWKB/ProjectData/theta_e", false)).SetValue(theta_e);
                }

                _geoData.Projects[0].energySettings = _globals.XmlDocument2String(ss);

                ss = new XmlDocument { XmlResolver = null };
                if (!_geoData.Projects[0].IsenergyEquipmentNull())
                {
                    try
                    {
                        ss = new XmlDocument { XmlResolver = null };
                        ss.LoadXml(_geoData.Projects[0].energyEquipment);
                    }
                    catch
                    {
                        ss.LoadXml(Resources.ECTAnlage);
                    }
                }
                else
                {
                    ss.LoadXml(Resources.ECTAnlage);
                }
                _geoData.Projects[0].energyEquipment = _globals.XmlDocument2String(ss);
            }
            catch (Exception ex)
            {
                _globals.LogException(ex, "Exception updating ECT Settings", false);
            }
        }
        #endregion

        #region Printing EAW PDF

        /// <summary>
        /// </summary>
        /// <param name="fileName">Gibt den vollständigen Pfad der PDF-Datei wieder</param>
        /// <param name="recalculate">Berechung notwendig (bei nachträglichen Änderungen)</param>
        /// <returns></returns>
        public bool PrintEAW(string fileName, bool recalculate = false)
        {
            // Called for its side effects, which load the settings and may show the project-data
            // dialog; printing continues whatever it returns.
            CheckProjectDataStatus();
            bool ret;
            bool showUI = false;
            // recalculate is passed as InitEAWGUI's second argument, as ShowEAWDialog does.
            bool backgroundMode = recalculate;

            InitEAWGUI(showUI, backgroundMode);
            ret = false;
            try
            {
                ret = eawGUI.PrintForNorririo(ref fileName);
            }
            catch (Exception exc)
            {
                _globals.LogException(exc, "Exception on preparing EAW PDF", false);
                ret = false;
            }
            return ret;
        }
        #endregion
        #region private/ECTSessionMethoden
        /// <summary>
        /// Builds an ECTEPBD2011HWKB document by hand. The inner XML of the settings root goes into
        /// ProjectData and the inner XML of the calc data root into CalcData. SchemaVersion is the
        /// one read by InitHWKB, or "SchemaVersion_19" when none was read. Note the parameter
        /// order: calc data first, settings second.
        /// </summary>
        internal string CombineCalcDataAndProjectData(string CalcData, string SettingsData)
        {
            string ret = "<?xml version=\"1.0\"?>";
            ret += "<ECTEPBD2011HWKB xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" xmlns:xsd=\"http://www.w3.org/2001/XMLSchema\">";
            XmlDocument xDoc = new XmlDocument { XmlResolver = null };
            xDoc.LoadXml(SettingsData);
            ret += "<ProjectData>";
            ret += xDoc.DocumentElement.InnerXml;
            ret += "</ProjectData>";

            xDoc = new XmlDocument { XmlResolver = null };
            xDoc.LoadXml(CalcData);
            ret += "<CalcData>";
            ret += xDoc.DocumentElement.InnerXml;
            ret += "</CalcData>";
            string CurrentSchemaVersion = "SchemaVersion_19";
            if (!string.IsNullOrWhiteSpace(ECTEPBD2011HWKB_SchemaVersion))
                CurrentSchemaVersion = ECTEPBD2011HWKB_SchemaVersion;
            ret += "<SchemaVersion>" + CurrentSchemaVersion + "</SchemaVersion>";
            ret += "</ECTEPBD2011HWKB>";
            return ret;
        }

        /// <summary>
        /// For HW-Prüfung and Berechnung
        /// </summary>
        internal bool InitHWKB()
        {
            // Returns false with no dataset or project and leaves lECTEPBD2011HWKB as it was.
            if (_geoData == null || _geoData.Projects.Count == 0) return false;

            // Both file paths are fixed on first use.
            if (AnlagePath == null) AnlagePath = _globals.EcoEAWAnlage;

            var docAnlage = new XmlDocument { XmlResolver = null };
            if (!_geoData.Projects[0].IsenergyEquipmentNull())
            {
                try
                {
                    docAnlage.LoadXml(_geoData.Projects[0].energyEquipment);
                }
                catch
                {
                    docAnlage.LoadXml(Resources.ECTAnlage);
                }
            }
            else
            {
                docAnlage.LoadXml(Resources.ECTAnlage);
            }
            // The equipment XML is written to the file the calculation reads and also stored back
            // into the row in normalised form.
            using (TextWriter writer = new StreamWriter(AnlagePath, false, System.Text.Encoding.UTF8))
            {
                docAnlage.Save(writer);
            }
            _geoData.Projects[0].energyEquipment = _globals.XmlDocument2String(docAnlage);


            #region "Load"
            // Without stored settings, an empty object with new ProjectData is created and nothing
            // is written to SettingsPath.
            bool ProjData_NewCreation = false; //Flag zeigt an, dass eine neue Projektdatei erstezt werden konnte
            if (_geoData.Projects[0].IsenergySettingsNull()) ProjData_NewCreation = true;

            if (SettingsPath == null) SettingsPath = _globals.EcoEAWSettings;
            try
            {
                if (!ProjData_NewCreation)
                {
                    XmlDocument xDoc = new XmlDocument { XmlResolver = null };
                    xDoc.LoadXml(GeoData.Projects[0].energySettings);
                    // The settings pass through a file because the factory loads from a path.
                    using (TextWriter writer = new StreamWriter(SettingsPath, false, System.Text.Encoding.UTF8))
                    {
                        xDoc.Save(writer);
                    }
                    ECTEPBD2011HWKBFactory lECTEPBD2011HWKBFactory = new ECTEPBD2011HWKBFactory();
                    lECTEPBD2011HWKB = lECTEPBD2011HWKBFactory.LoadECTEPBD2011HWKBFromFile(SettingsPath);
                }
                else
                {
                    lECTEPBD2011HWKB = new ECTEPBD2011HWKB();
                    lECTEPBD2011HWKB.ProjectData = new ECTEPBD2011HWKBProjectData();
                }
                // The schema version is kept for CombineCalcDataAndProjectData.
                ECTEPBD2011HWKB_SchemaVersion = lECTEPBD2011HWKB.SchemaVersion.ToString();
                ECTEPBD2011HWKPM.EcotechPath = _globals.AppDataPath;
            }
            catch (Exception exc)
            {
                _globals.LogException(exc, "Error reading/writing SettingsDOC", false);
                return false;
            }
            #endregion
            if (lECTEPBD2011HWKB == null) return false;
            return true;
        }

        /// <summary>
        /// No project gives an error box and false, even when showDialog is false. Germany always
        /// gives false. For other countries, valid input gives true; otherwise, if allowed, the
        /// dialog opens, and when it is accepted the edited data goes back into the settings and
        /// the project row and is checked again.
        /// </summary>
        public bool CheckProjectDataStatus(bool showDialog = true)
        {
            if (_geoData.Projects.Count == 0)
            {
                KryptonMessageBox.Show(Resources.Msg_NoProjectOpened, Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            var eprojRow = _geoData.Projects[0];

            if (_geoData.Projects[0].Country.ToLower() != "germany")
            {/*EAW AT/DEFAULT*/
                if (lECTEPBD2011HWKB == null && !InitHWKB()) return false;
                var ectData = lECTEPBD2011HWKB.ProjectData;
                if (ectData.IsInputOk()) return true;
                if (showDialog)
                {
                    ECTEPBD2011ProjectGUI eawPrj = new ECTEPBD2011ProjectGUI();
                    try
                    {
                        if (eawPrj._DisplayOk(ref ectData, Path.GetDirectoryName(_globals.AppDataPath), true))
                        {
                            lECTEPBD2011HWKB.ProjectData = ectData;
                            // Uses eawGUI.CalcDataStr, so the certificate GUI must already exist
                            // when this branch runs.
                            eprojRow.energySettings = CombineCalcDataAndProjectData(eawGUI.CalcDataStr, ectData.Serialize());
                            eprojRow.BuildingYear = ectData.OIBDefaultUValues.Baujahr;
                            eprojRow.ConstructionType = ectData.OIBDefaultUValues.Bauweise.ToString();
                            eprojRow.Province = ectData.OIBDefaultUValues.Bundesland.ToString();
                            eprojRow.Provision = ectData.OIBDefaultUValues.Foerderung.ToString();
                            eprojRow.BuildingType = ectData.OIBDefaultUValues.Gebaeudetyp.ToString();
                            eprojRow.ZIP = ectData.Plz;
                            eprojRow.City = ectData.Ort;
                            eprojRow.Street = ectData.Strasse;
                            eprojRow.HouseNumber = ectData.Hausnummer;
                            return ectData.IsInputOk();
                        }
                        else return false;
                    }
                    catch (Exception ex)
                    {
                        _globals.LogException(ex, "Error calling ProjectDataGUI", false);
                        return false;
                    }
                }
                else return false;
            }
            else
            {/*GERMANY*/
                return false;
            }
        }
        #endregion
    }
}
