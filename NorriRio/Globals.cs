using System;
using System.Globalization;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;

namespace NorriRio
{
    /// <summary>
    /// Features of NorriRio that are switched on one by one.
    /// </summary>
    [Flags]
    public enum norririoFeatures
    {
        None = 0,
        /// <summary>Writes the project's certificate inputs to the debug folder.</summary>
        Export_Norririo = 1
    }

    /// <summary>
    /// The program's settings, kept in settings.xml in the application data folder.
    /// </summary>
    public class AppSettings
    {
        [XmlIgnore]
        public string FileName { get; set; }

        public string App_Country { get; set; } = "Austria";
        public bool App_EnableDebugMode { get; set; }
        public string App_DefaultU_LU_BuildingType { get; set; } = "";
        public string App_DefaultU_LU_BuildingYear { get; set; } = "";
        public string App_DefaultU_LU_ConstructionType { get; set; } = "";
        public string App_DefaultU_LU_Province { get; set; } = "";
        public string App_DefaultU_LU_Provision { get; set; } = "";
        public norririoFeatures App_EnabledFeatures { get; set; }

        public static AppSettings Load(string fileName)
        {
            AppSettings settings = new AppSettings();
            if (File.Exists(fileName))
            {
                using (XmlReader reader = XmlReader.Create(fileName, new XmlReaderSettings { XmlResolver = null }))
                    settings = (AppSettings)new XmlSerializer(typeof(AppSettings)).Deserialize(reader);
            }
            settings.FileName = fileName;
            return settings;
        }

        public void Save()
        {
            using (StreamWriter writer = new StreamWriter(FileName, false, Encoding.UTF8))
                new XmlSerializer(typeof(AppSettings)).Serialize(writer, this);
        }
    }

    /// <summary>
    /// NorriRio's application object: its folders (below a per-user folder), settings, log,
    /// and file helpers.
    /// </summary>
    public class Globals
    {
        /// <summary>
        /// The per-user folder is the local application data folder's "NorriRio", or the folder
        /// given.
        /// </summary>
        public Globals(string userFolder = null)
        {
            string root = userFolder ?? Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "NorriRio");
            AppDataPath = Path.GetFullPath(root) + Path.DirectorySeparatorChar;
            TempPath = Path.Combine(AppDataPath, "Temp");
            Directory.CreateDirectory(TempPath);
            AppSettings = AppSettings.Load(AppDataPath + "settings.xml");
        }

        public AppSettings AppSettings { get; private set; }

        /// <summary>The per-user folder, ending with a separator.</summary>
        public string AppDataPath { get; private set; }
        public string TempPath { get; private set; }
        public string AppExePath { get { return Application.StartupPath; } }
        public string LogFile { get { return AppDataPath + "norririo.log"; } }

        /// <summary>The BelriVan export of the open project for the certificate.</summary>
        public string EcoEAWClasslib { get { return Path.Combine(TempPath, "EcoEAWClasslib.xml"); } }
        /// <summary>The equipment ("Anlage") document of the open project.</summary>
        public string EcoEAWAnlage { get { return Path.Combine(TempPath, "EcoEAWAnlage.xml"); } }
        /// <summary>The certificate settings document of the open project.</summary>
        public string EcoEAWSettings { get { return Path.Combine(TempPath, "EcoEAWSettings.xml"); } }
        /// <summary>The last certificate result.</summary>
        public XmlDocument EcoEAWResult { get; set; }

        public IFormatProvider NumberFormat { get { return CultureInfo.InvariantCulture; } }

        public bool Is64BitOperatingSystem { get { return Environment.Is64BitOperatingSystem; } }

        public bool IsFeatureEnabled(norririoFeatures feature)
        {
            return (AppSettings.App_EnabledFeatures & feature) == feature;
        }

        /// <summary>
        /// A folder for the debug copies of a project, created when missing.
        /// </summary>
        public string DebugPath(string projectName)
        {
            string path = Path.Combine(AppDataPath, "Debug", projectName);
            Directory.CreateDirectory(path);
            return path;
        }

        private void Log(string kind, string message)
        {
            try
            {
                File.AppendAllText(LogFile, DateTime.Now.ToString("s") + " " + kind + " " + message + Environment.NewLine);
            }
            catch (IOException)
            {
            }
        }

        /// <summary>
        /// Logs the exception; with showMessage the user is told too.
        /// </summary>
        public void LogException(Exception ex, string message, bool showMessage)
        {
            Log("ERROR", message + ": " + ex);
            if (showMessage)
                MessageBox.Show(message + Environment.NewLine + ex.Message, "NorriRio", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }

        public void SendTraceMsg(string message) { Log("TRACE", message); }

        public void SendDebugMsg(string message)
        {
            if (AppSettings.App_EnableDebugMode)
                Log("DEBUG", message);
        }

        public string LoadStringFromFile(string fileName) { return File.ReadAllText(fileName); }

        /// <summary>
        /// Writes the text; without overwrite an existing file is kept.
        /// </summary>
        public void SaveStringToFile(string text, string fileName, bool overwrite)
        {
            if (overwrite || !File.Exists(fileName))
                File.WriteAllText(fileName, text);
        }

        public string XmlDocument2String(XmlDocument document) { return document.OuterXml; }

        public string GetMD5Hash(string text)
        {
            using (MD5 md5 = MD5.Create())
                return BitConverter.ToString(md5.ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("-", "").ToLowerInvariant();
        }

        /// <summary>
        /// A string value under HKEY_LOCAL_MACHINE, or "" when there is none.
        /// </summary>
        public string GetRegistryStringValueLM(string key, string value)
        {
            try
            {
                using (Microsoft.Win32.RegistryKey k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(key))
                    return k == null ? "" : Convert.ToString(k.GetValue(value) ?? "");
            }
            catch (Exception)
            {
                return "";
            }
        }
    }
}
