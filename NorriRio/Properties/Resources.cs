/*
 * Gives typed access to named strings and one image kept in the assembly's embedded resources.
 * Each property looks its value up by name through one shared ResourceManager, which is created on
 * first use and reused after that. Strings are read for the current UI culture.
 */
using System.Drawing;
using System.Resources;

namespace NorriRio.Properties
{
    /// <summary>
    /// NorriRio's strings, XML templates and images (Resources.resx).
    /// </summary>
    internal static class Resources
    {
        /// <summary>
        /// Null until the first property read.
        /// </summary>
        private static ResourceManager _resourceManager;

        internal static ResourceManager ResourceManager
        {
            // The base name must match the embedded resource's name, or every lookup throws
            // MissingManifestResourceException.
            get { return _resourceManager ?? (_resourceManager = new ResourceManager("NorriRio.Properties.Resources", typeof(Resources).Assembly)); }
        }

        /// <summary>
        /// Each getter reads its value again on every call and caches nothing. A name missing from
        /// the resources gives null rather than an error.
        /// </summary>
        internal static string Title_Hint { get { return ResourceManager.GetString("Title_Hint"); } }
        internal static string Title_Error { get { return ResourceManager.GetString("Title_Error"); } }
        internal static string Msg_ElmeTiaUpdateProjectPart { get { return ResourceManager.GetString("Msg_ElmeTiaUpdateProjectPart"); } }
        internal static string Msg_ElmeTia_CantDeleteUsedPart { get { return ResourceManager.GetString("Msg_ElmeTia_CantDeleteUsedPart"); } }
        internal static string elmetia_EcotechVersionOutdated { get { return ResourceManager.GetString("elmetia_EcotechVersionOutdated"); } }
        internal static string Msg_ElmeTia_FoundUpdatedPart { get { return ResourceManager.GetString("Msg_ElmeTia_FoundUpdatedPart"); } }
        internal static string Msg_ElmeTia_PartInProjectIsNewer { get { return ResourceManager.GetString("Msg_ElmeTia_PartInProjectIsNewer"); } }
        internal static string Msg_NoProjectNewEnergyPart { get { return ResourceManager.GetString("Msg_NoProjectNewEnergyPart"); } }
        internal static string Msg_NoProjectOpened { get { return ResourceManager.GetString("Msg_NoProjectOpened"); } }
        internal static string Msg_ElmeTia_SingleErrorInEAWCalculation { get { return ResourceManager.GetString("Msg_ElmeTia_SingleErrorInEAWCalculation"); } }
        internal static string Msg_ElmeTia_MultipleErrorsInEAWCalculation { get { return ResourceManager.GetString("Msg_ElmeTia_MultipleErrorsInEAWCalculation"); } }
        internal static string MsgShadowDifferentOI { get { return ResourceManager.GetString("MsgShadowDifferentOI"); } }
        internal static string Msg_InputZIP { get { return ResourceManager.GetString("Msg_InputZIP"); } }
        internal static string ECTSettings { get { return ResourceManager.GetString("ECTSettings"); } }
        internal static string ECTAnlage { get { return ResourceManager.GetString("ECTAnlage"); } }

        /// <summary>
        /// The picture shown while the energy certificate can't be made; a new Bitmap each time.
        /// </summary>
        internal static Bitmap EAWUnfinished { get { return (Bitmap)ResourceManager.GetObject("EAWUnfinished"); } }
    }
}
