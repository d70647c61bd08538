/*
 * Connects the project's geometry dataset to an external building-part catalogue. Each
 * building-part row's XML is written as a file into a per-project folder under the temp path, and
 * a catalogue session is opened on that folder. Change, delete and copy events from the catalogue
 * control flow back into the dataset rows. Assigning GeoData reruns the whole chain in a fixed
 * order: choose the folder, open the session, load the certificate settings, export the parts.
 * WriteEcotechProjectXML builds the combined project export. Further methods locate the installed
 * external program, read its file version and compare it with a minimum version.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Diagnostics;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Xml.XPath;
using ComponentFactory.Krypton.Toolkit;
using NorriRio.Properties;
using EcotechWriter;
using TORRODOR.ECTBuildingpartsGUI;
using TORRODOR.ECTCatalogueCntrl;
using TORRODOR.BelriVan;
using TORRODOR.ECTEPBD2011GUI;
using TORRODOR.ECTEPBD2011HWKB;
using TORRODOR.ECTEPBD2011;
using GeometryDB;
using System.Security.Cryptography;

namespace NorriRio
{
    public partial class Ecotech
    {
        #region internal members
        /// <summary>
        /// Null until InitECTSession succeeds, and KillECTSession sets it back to null; several
        /// methods reopen it lazily when they find it null.
        /// </summary>
        private ECTBuildingpartsSession _ectSession = null;
        /// <summary>
        /// Set from _globals.EcoEAWSettings on the first InitHWKB call and kept from then on; the
        /// settings XML is written there so the factory can load it from a file.
        /// </summary>
        private string SettingsPath = null;
        /// <summary>
        /// Set from _globals.EcoEAWAnlage on the first InitHWKB call; the equipment XML is written
        /// there and read back by GetEAWResultPicture.
        /// </summary>
        private string AnlagePath = null;
        /// <summary>
        /// Always ends with a backslash, because ExportSingleBuildingPartXMLToDirectory appends the
        /// file name directly to it.
        /// </summary>
        private string _ecoBuildingspartPath = null;
        private string _ecoDBPath = null;
        /// <summary>
        /// Set only for the countries "austria" and "germany" in SetECTPaths; for any other country
        /// it and the textures path stay null.
        /// </summary>
        private string _ecoCataloguesPath = null;
        private string _ecoTexturesPath = null;
        private string _ecoRessourcePath = null;
        #endregion
        #region public Events
        /// <summary>
        /// Raised by UpdateDBItems after area or opening rows have taken over changed building-part
        /// values.
        /// </summary>
        public event EcoDBEventHandler ecoBAEvent;
        private void SendEcoDBEvent(EcoDBEventArgs args) { if (ecoBAEvent != null) ecoBAEvent(this, args); }
        #endregion

        #region Properties
        /// <summary>
        /// Loaded by InitHWKB from the row's energySettings, or created empty; stays null while no
        /// project is open.
        /// </summary>
        public ECTEPBD2011HWKB lECTEPBD2011HWKB = null;
        private BelriVan lBelriVan = null;

        internal Globals _globals = null;
        /// <summary>
        /// Global Geometry Dataset (access to datamodel)
        /// </summary>
        private GeometryDataSet _geoData = null;

        /// <summary>
        /// The setter runs its steps in order. InitECTSession creates the folder chosen by
        /// SetBuildingPartPath, and ExportBuildingPartsXMLToDirectory(true) then lists that
        /// folder's files, which would fail on a folder that does not yet exist. The constructor
        /// assigns the field directly and skips this chain.
        /// </summary>
        public GeometryDataSet GeoData
        {
            get
            {
                return _geoData;
            }
            set
            {
                _geoData = value;
                SetBuildingPartPath();
                InitECTSession(_ecoBuildingspartPath);
                InitHWKB();
                ExportBuildingPartsXMLToDirectory(true);
            }
        }

        public TORRODOR.ECTBuildingpartsGUI.BTCatalogueCntrl BTCatalogueCntrl { get; private set; }
        public TORRODOR.ECTBuildingpartsGUI.BtCatalogueInfoCntrl BtCatalogueInfoCntrl { get; private set; }
        public ECTEPBD2011BerechnungGUI eawGUI = null;
        private ECTEPBD2011Calc _ecCalc = null;
        /// <summary>
        /// Taken from the loaded settings in InitHWKB and written into the document that
        /// CombineCalcDataAndProjectData builds.
        /// </summary>
        private string ECTEPBD2011HWKB_SchemaVersion = null;
        /// <summary>
        /// Both flags are true only while the dialog or the calculation runs, so other code can
        /// tell that one of them is active.
        /// </summary>
        public bool eawDialogIsActive = false;
        public bool eawCalcIsActive = false;

        /// <summary>
        /// Parsed by Version for the comparison and also turned into the download file name, where
        /// "3.3.1030" becomes "3_3_1030".
        /// </summary>
        private static string _minEcotechVersion = "3.3.1030";
        #endregion

        #region Constructor

        /// <summary>
        /// The paths are set first because SetBuildingPartPath and InitECTSession need
        /// _globals.TempPath and the catalogue paths. The catalogue control is created before
        /// InitECTSession, which calls BTCatalogueCntrl.Init. An exception inside the try is logged
        /// and construction still completes; SetECTPaths runs outside the try, so its exceptions
        /// propagate.
        /// </summary>
        public Ecotech(Globals glob, GeometryDataSet geoData)
        {
            _globals = glob;
            _geoData = geoData;
            SetECTPaths();

            try
            {
                SetBuildingPartPath();
                BTCatalogueCntrl = new BTCatalogueCntrl();
                BTCatalogueCntrl.BTSelected += new TORRODOR.ECTBuildingpartsGUI.BTCatalogueCntrl.BTSelectedEventHandler(BTCatalogueCntrl_BtSelected);
                BTCatalogueCntrl.BTChanged += new TORRODOR.ECTBuildingpartsGUI.BTCatalogueCntrl.BTChangedEventHandler(BTCatalogueCntrl_BTChanged);
                BTCatalogueCntrl.BTDelete += new BTCatalogueCntrl.BTDeleteEventHandler(BTCatalogueCntrl_BTDelete);
                BTCatalogueCntrl.BTCopied += new BTCatalogueCntrl.BTCopiedEventHandler(BTCatalogueCntrl_BTCopied);

                BtCatalogueInfoCntrl = new BtCatalogueInfoCntrl();

                InitECTSession(_ecoBuildingspartPath);

            }
            catch (Exception ex)
            {
                _globals.LogException(ex, "Error loading Ecotech Components", false);
            }
        }

        #endregion

        /// <summary>
        /// With completeProject the writer targets a temp file, and fileName gets one XML wrapped
        /// in ECTEPBDProject. That XML joins the equipment file, calc data, project data and
        /// geometry export. Without completeProject the writer's output goes straight to fileName.
        /// The certificate settings are loaded first when they are not yet.
        /// </summary>
        public bool WriteEcotechProjectXML(string fileName, bool completeProject = true)
        {
            // The certificate settings are needed only for the wrapped export; when they cannot be
            // loaded nothing is written and false is returned.
            if (completeProject && lECTEPBD2011HWKB == null && !InitHWKB()) return false;
            // Path.GetTempFileName creates an empty file, which the writer then fills.
            string outFile = completeProject ? Path.GetTempFileName() : fileName;
            EcotechWriter.EcotechWriter writer = new EcotechWriter.EcotechWriter(outFile, _globals);
            try
            {
                writer.WriteProject(GeoData);
            }
            catch (Exception ex)
            {
                _globals.LogException(ex, "Error generating Exportfile", false);
                // Only the temp file is removed here; in the direct mode the writer's target is
                // fileName itself.
                if (completeProject) File.Delete(outFile);
                return false;
            }

            if (completeProject && lECTEPBD2011HWKB != null)
            {
                // The parts go in this order: equipment file, calc data, project data, writer
                // output. Each embedded XML declaration is removed by an exact string match (the
                // equipment file's declaration carries encoding="utf-8"); a declaration written
                // differently would stay in the combined text.
                string newStr = "<ECTEPBDProject>";
                newStr += _globals.LoadStringFromFile(_globals.EcoEAWAnlage).Replace("<?xml version=\"1.0\" encoding=\"utf-8\"?>", "");
                newStr += lECTEPBD2011HWKB.CalcData.Serialize().Replace("<?xml version=\"1.0\"?>", "");
                newStr += lECTEPBD2011HWKB.ProjectData.Serialize().Replace("<?xml version=\"1.0\"?>", "");
                newStr += _globals.LoadStringFromFile(outFile).Replace("<?xml version=\"1.0\"?>", "");
                newStr += "</ECTEPBDProject>";

                _globals.SaveStringToFile(newStr, fileName, true);
                File.Delete(outFile);
            }

            // Debug mode moves the .norririo file that sits next to the temp output so it lands
            // beside fileName. That file is expected to be there, so a failed move returns false
            // even though the main export already succeeded.
            if (_globals.AppSettings.App_EnableDebugMode)
            {
                if (completeProject)
                {
                    try
                    {
                        if (File.Exists(Path.ChangeExtension(fileName, ".norririo")))
                            File.Delete(Path.ChangeExtension(fileName, ".norririo"));
                        File.Move(Path.ChangeExtension(outFile, ".norririo"), Path.ChangeExtension(fileName, ".norririo"));
                    }
                    catch (Exception ex)
                    {
                        _globals.LogException(ex, "Error copying norririo Exportfile", false);
                        return false;
                    }
                }
            }
            return true;
        }
        #region private/ECTSessionMethoden

        /// <summary>
        /// When there is no dataset or no project, a random folder name under TempPath is used.
        /// Otherwise the first project's name is used. An existing folder with that name is deleted
        /// and recreated empty, so part files from an earlier session do not appear again. A new
        /// random folder is not created here; InitECTSession creates it.
        /// </summary>
        private void SetBuildingPartPath()
        {
            if (_geoData == null)
            {
                _ecoBuildingspartPath = _globals.TempPath + @"\" + Path.GetRandomFileName() + @"\";
            }
            else
            {
                if (_geoData.Projects.Count == 0)
                {
                    _ecoBuildingspartPath = _globals.TempPath + @"\" + Path.GetRandomFileName() + @"\";
                }
                else
                {
                    _ecoBuildingspartPath = _globals.TempPath + @"\" + _geoData.Projects[0].ProjectName + @"\";
                    // A project name such as "..\Other" resolves outside TempPath, so a random
                    // folder name replaces it.
                    if (!IsBelowTempPath(_ecoBuildingspartPath))
                        _ecoBuildingspartPath = _globals.TempPath + @"\" + Path.GetRandomFileName() + @"\";
                    if (Directory.Exists(_ecoBuildingspartPath))
                    {
                        Directory.Delete(_ecoBuildingspartPath, true);
                        Directory.CreateDirectory(_ecoBuildingspartPath);
                    }
                }
            }
        }

        /// <summary>
        /// Both paths are resolved with GetFullPath and compared without regard to case. The base
        /// gets a trailing backslash, so with TempPath "C:\T" the path "C:\T\Proj\" passes and
        /// "C:\TX\" does not. The path must be strictly longer than the base, so TempPath itself
        /// does not count. Any exception, such as one from invalid characters, gives false.
        /// </summary>
        private bool IsBelowTempPath(string path)
        {
            try
            {
                string basePath = Path.GetFullPath(_globals.TempPath + @"\");
                string fullPath = Path.GetFullPath(path);
                return fullPath.Length > basePath.Length &&
                    fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// The catalogue database lives under the common application-data folder. The country
        /// setting is compared in lower case; a country not matched leaves the catalogue and
        /// texture paths null, and they reach the session that way.
        /// </summary>
        private void SetECTPaths()
        {
            _ecoDBPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\" + "ECTCatalogue";
            _ecoRessourcePath = _globals.AppExePath + @"\" + @"bin\res\";

            switch (_globals.AppSettings.App_Country.ToLower())
            {

                case "austria":
                    // When the external program is installed its own AT catalogue is shared.
                    // Otherwise a separate "_norririo" copy is used, while textures always come
                    // from the AT folder.
                    if (IsEcotechInstalled())      //Use Daten from Ecotech AT
                        _ecoCataloguesPath = _ecoDBPath + "\\" + "AT" + @"\";
                    else
                        _ecoCataloguesPath = _ecoDBPath + "\\" + "AT" + @"_norririo\";
                    _ecoTexturesPath = _ecoDBPath + "\\" + "AT" + @"\" + "textures" + @"\";
                    break;
                case "germany":
                    _ecoCataloguesPath = _ecoDBPath + "\\" + "DE" + @"\";
                    _ecoTexturesPath = _ecoDBPath + "\\" + "DE" + @"\" + "textures" + @"\";
                    break;
            }
            _globals.SendTraceMsg("ECTCataloguesPath set to: " + _ecoCataloguesPath);
            _globals.SendTraceMsg("ECTTexturesPath set to: " + _ecoTexturesPath);
        }

        /// <summary>
        /// Starte ECT Session (nur ein mal aufrufen)
        /// </summary>
        public void InitECTSession(string ProjectPath = "")
        {
            // A null or empty argument keeps the folder chosen earlier.
            if (!string.IsNullOrEmpty(ProjectPath))
                _ecoBuildingspartPath = ProjectPath;

            if (!Directory.Exists(_ecoBuildingspartPath))
                Directory.CreateDirectory(_ecoBuildingspartPath);
            try
            {
                // The session gets the folder without trailing separators, while the field keeps
                // its backslash for building file names. If the constructor throws, the assignment
                // does not happen, the previous session stays and the error is only logged.
                _ectSession = new ECTBuildingpartsSession(_ecoCataloguesPath,
                    _ecoBuildingspartPath.TrimEnd('\\', '/'), _ecoTexturesPath);
                //Catalog initial reload
                BTCatalogueCntrl.Init(_ectSession, true);
            }
            catch (Exception ex)
            {
                _globals.LogException(ex, "Error initializing ECTSession", false);
            }
        }

        /// <summary>
        /// Sperre ECT Session (wegen Ressourceneigenschaften von ECT)
        /// <para>Für gespererten Zugriff Sperre aufheben und mit InitECTSession neuen Pfad angeben</para>
        /// </summary>
        public void KillECTSession()
        {
            // The control stays, so InitECTSession can hand it the new session.
            _ectSession = null;
        }
        #endregion



        #region Catalogue Events

        /// <summary>
        /// The changed part's file path decides what happens. A path that contains the temp path is
        /// a project part, and its XML is pushed into the dataset at once. Any other path is a
        /// catalogue part: if a dataset row has the same UID, the user is asked first, and on Yes
        /// the row is updated with reSave so the file is rewritten in the project folder.
        /// </summary>
        private void BTCatalogueCntrl_BTChanged(TORRODOR.ECTBuildingpartsGUI.BTCatalogueLeaf Bt)
        {
            var myExportString = "";
            string filePath = Bt.PrimKeyCondition.ToString();
            // Backslashes are removed from both strings before the test, so "C:\Temp\P\a.xml"
            // becomes "C:TempPa.xml", which contains "C:Temp".
            bool isProjectPart = filePath.Replace("\\","").Contains(_globals.TempPath.Replace("\\",""));

            try
            {
                StreamReader tx = new StreamReader(filePath);
                myExportString = tx.ReadToEnd();
                tx.Close();
            }
            catch (Exception exc)
            {
                _globals.LogException(exc, "Failed to read BuildingPart from file: " + filePath, false);
                myExportString = "";
            }

            // An unreadable file leaves an empty string, and then nothing in the dataset changes.
            if (!string.IsNullOrEmpty(myExportString))
            {
                if (isProjectPart)
                {
                    UpdateDBItems(myExportString);
                }
                else
                {
                    if (_geoData == null) return;
                    string uid = GetUIDFromEnergyParam(myExportString);
                    bool isInDB = false;
                    foreach (GeometryDataSet.BuildingPartsRow row in _geoData.BuildingParts)
                    {
                        if (row.UID == uid)
                        {
                            isInDB = true;
                            break;
                        }
                    }
                    if (isInDB)
                    {
                        if (KryptonMessageBox.Show(Resources.Msg_ElmeTiaUpdateProjectPart,
                            GetNameFromEcotechDragEventString(myExportString),
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                        {
                            UpdateDBItems(myExportString, true);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// BTDelete calls this with null. Bt.GetInfoContainer then throws, the exception is logged
        /// and the info panel is cleared, unless the exception's Source is the one named below.
        /// </summary>
        private void BTCatalogueCntrl_BtSelected(TORRODOR.ECTBuildingpartsGUI.BTCatalogueLeaf Bt)
        {
            try
            {
                BtCatalogueInfoCntrl.InfoContainer = Bt.GetInfoContainer();
            }
            catch (Exception ex)
            {
                _globals.LogException(ex, "Error in ECTGUI", false);
                if (ex.Source != "BelriVanToARCHline")
                    BtCatalogueInfoCntrl.InfoContainer = null;
            }
        }

        /// <summary>
        /// Deletion is refused while the part's UID is referenced by a geo property. Otherwise the
        /// dataset row, if any, is removed, the file is deleted, the catalogue is refreshed and the
        /// info panel is cleared. When the file cannot be read, the UID is "", which matches no
        /// row.
        /// </summary>
        private void BTCatalogueCntrl_BTDelete(BTCatalogueLeaf Bt)
        {
            var myExportString = "";
            string filePath = Bt.PrimKeyCondition.ToString();

            try
            {
                StreamReader tx = new StreamReader(filePath);
                myExportString = tx.ReadToEnd();
                tx.Close();
            }
            catch (Exception exc)
            {
                _globals.LogException(exc, "Failed to read BuildingPart from file: " + filePath, false);
                myExportString = "";
            }

            var uid = GetUIDFromEnergyParam(myExportString);
            if (BuildingPartUIDUsedInProject(uid))
            {
                KryptonMessageBox.Show(Resources.Msg_ElmeTia_CantDeleteUsedPart,
                    Resources.Title_Hint, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            if (BuildingPartUIDExistsInDB(uid))
            {
                // Single quotes are doubled for the DataTable filter syntax, so the UID a'b
                // becomes 'a''b'.
                DataRow[] bpRows = _geoData.BuildingParts.Select("UID='" + uid.Replace("'", "''") + "'");
                GeometryDataSet.BuildingPartsRow bpRow = bpRows[0] as GeometryDataSet.BuildingPartsRow;
                _geoData.BuildingParts.RemoveBuildingPartsRow(bpRow);
            }
            File.Delete(filePath);
            RefreshCatalogue();
            BTCatalogueCntrl_BtSelected(null);
        }

        /// <summary>
        /// A copy that lands in the project folder is removed as a file and imported again through
        /// SaveBuildingPartToDB. For a new UID that call adds a row and writes the file again under
        /// the UID-based name. Copies outside the project folder are left alone.
        /// </summary>
        private void BTCatalogueCntrl_BTCopied(BTCatalogueLeaf Bt)
        {
            var myExportString = "";
            if (Bt == null) return;
            string filePath = Bt.PrimKeyCondition.ToString();
            bool isProjectPart = filePath.Replace("\\", "").Contains(_globals.TempPath.Replace("\\", ""));

            try
            {
                StreamReader tx = new StreamReader(filePath);
                myExportString = tx.ReadToEnd();
                tx.Close();
            }
            catch (Exception exc)
            {
                _globals.LogException(exc, "Failed to read BuildingPart from file: " + filePath, false);
                myExportString = "";
            }

            if (isProjectPart)
            {
                File.Delete(filePath);
                SaveBuildingPartToDB(myExportString, false);
            }
        }

        #endregion

        #region Export EnergyParam
        /// <summary>
        /// Exportiere alle BauteileTypen in spez. Datei im Temp-Verzeichns
        /// </summary>
        /// <param name="refresh">Aktuallisiert den Katalog (auch wenn dieser nicht initialisiert ist)</param>
        public void ExportBuildingPartsXMLToDirectory(bool refresh)
        {
            // Delete the xml files in the dir
            if (refresh)
            {
                // Only files with the .xml extension are deleted, so parts removed from the
                // dataset also vanish from the folder before the rows are written out again.
                DirectoryInfo di = new DirectoryInfo(_ecoBuildingspartPath);
                foreach (FileInfo file in di.GetFiles())
                {
                    if (file.Extension == ".xml")
                        file.Delete();
                }
            }
            if (_geoData != null)
            foreach (GeometryDataSet.BuildingPartsRow row in _geoData.BuildingParts)
            {
                ExportSingleBuildingPartXMLToDirectory(row, false);
            }
            // With no dataset or no parts there is nothing to refresh, and only the Init below
            // reloads the control.
            if (_geoData == null || _geoData.BuildingParts.Count == 0)
                refresh = false;
            // The session is opened if it is missing. The control is refreshed only when refresh
            // is still true and the control already holds a session. Init then reloads the control
            // with the current session.
            if (_ectSession == null) InitECTSession(_ecoBuildingspartPath);
            if (refresh && BTCatalogueCntrl.ECTBuildingpartsSession != null) BTCatalogueCntrl.Refresh();
            if (_ectSession != null) BTCatalogueCntrl.Init(_ectSession, true);
        }

        /// <summary>
        /// The file name is the UID with every invalid file-name and path character removed, plus
        /// ".xml"; "a/b:c" becomes "abc.xml". UIDs that differ only in removed characters map to
        /// the same file, and the later write replaces the earlier one.
        /// </summary>
        public void ExportSingleBuildingPartXMLToDirectory(GeometryDataSet.BuildingPartsRow bRow, bool refresh)
        {
            if (_ectSession == null) InitECTSession(_ecoBuildingspartPath);
            // Get List of all Invalid File Characters
            string strInvalidChars = new string(Path.GetInvalidFileNameChars()) + new string(Path.GetInvalidPathChars());
            // Regex.Escape keeps characters such as the backslash literal inside the character
            // class.
            System.Text.RegularExpressions.Regex objInvalidCharsRegex = new System.Text.RegularExpressions.Regex(string.Format("[{0}]", System.Text.RegularExpressions.Regex.Escape(strInvalidChars)));
            string filName = objInvalidCharsRegex.Replace(bRow.UID, "");
            filName = filName + ".xml";
            filName = System.IO.Path.GetFullPath(_ecoBuildingspartPath + filName);

            // StreamWriter replaces any existing file with the row's XML.
            StreamWriter tx = new StreamWriter(filName);
            tx.Write(bRow.XML);
            tx.Close();
            // After a refresh, the node of the file just written is selected; refresh errors are
            // only logged.
            if (refresh && BTCatalogueCntrl.ECTBuildingpartsSession != null)
            {
                try
                {
                    BTCatalogueCntrl.Refresh();
                    BTCatalogueCntrl.SelectNode(filName);
                }
                catch (Exception exc)
                {
                    _globals.LogException(exc, "Error Refreshing Catalogue", false);
                }
            }
        }

        /// <summary>
        /// Looks under Program Files first, or under Program Files (x86) on a 64-bit system. If the
        /// file is not there, the install path is read from the local-machine registry. That
        /// fallback is returned even when it does not exist either, so callers test the result with
        /// File.Exists.
        /// </summary>
        private string GetEcotechPath()
        {
            string ret = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) + "\\" + "ECOTECH" + "\\" + "Ecotech32.exe";
            if (_globals.Is64BitOperatingSystem)
                ret = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) + "\\" + "ECOTECH" + "\\" + "Ecotech32.exe";
            if (!File.Exists(ret))
                ret = _globals.GetRegistryStringValueLM(@"SOFTWARE\ECOTECH\ECOTECH", "programmpfad") + "\\" + "Ecotech32.exe";
            return ret;
        }

        public bool IsEcotechInstalled(bool logme = true)
        {
            if (logme)
                _globals.SendTraceMsg("Check for Ecotech in: " + GetEcotechPath());
            return File.Exists(GetEcotechPath());
        }

        /// <summary>
        /// Returns null when the program is not found. The file-version string is parsed by
        /// Version, which throws if it is not a dotted number.
        /// </summary>
        private Version GetEcotechVersion()
        {
            if (!IsEcotechInstalled(false)) return null;
            else
                return new Version(FileVersionInfo.GetVersionInfo(GetEcotechPath()).FileVersion.ToString());
        }

        /// <summary>
        /// Compares with the minimum version; 3.3.1029 against 3.3.1030 gives false.
        /// </summary>
        private bool IsEcotechVersionActual()
        {
            Version ec = GetEcotechVersion();
            Version mv = new Version(_minEcotechVersion);
            return ec>=mv;
        }

        /// <summary>
        /// Does nothing when the program is not installed. For an outdated version, a warning is
        /// shown and, after it is closed, the download address is opened through the shell.
        /// </summary>
        public void CheckEcotechVersion()
        {
            if (!IsEcotechInstalled()) return;
            _globals.SendTraceMsg("Installed Ecotech Version: " + GetEcotechVersion().ToString());
            _globals.SendTraceMsg("Minimum Ecotech Version as defined: " + _minEcotechVersion);
            if (!IsEcotechVersionActual())
            {
                string msg = string.Format(Resources.elmetia_EcotechVersionOutdated, GetEcotechVersion().ToString(), _minEcotechVersion);
                KryptonMessageBox.Show(msg, Resources.Title_Hint, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                Process p = new Process();
                p.StartInfo.UseShellExecute = true;
                p.StartInfo.FileName = GetEcotechDownloadPath();
                p.Start();
            }
        }

        /// <summary>
        /// The file name is formed from the minimum version with its dots replaced by underscores.
        /// </summary>
        public string GetEcotechDownloadPath()
        {
            string downdir = _minEcotechVersion.Replace(".", "_");
            return "http://updates.example/Download/Release/patch_" + downdir + ".exe";
        }
        #endregion
    }
}
