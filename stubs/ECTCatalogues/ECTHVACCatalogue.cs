// Stand-in for the maker's HVAC catalogue library (TORRODOR.ECTHVACCatalogue), which is not to be
// had. The catalogue is a plain folder per item type under the globals' catalogue path, one file
// per item; the chosen item's file content is returned.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Controls;
using TORRODOR.BelriVan;
using TORRODOR.ECTBuildingpartsGUI;

namespace TORRODOR.ECTHVACCatalogue
{
    public enum ECTHVACCatalogueItemType
    {
        Waermepumpe_2011,
        Lueftungsgeraet_2011,
        Lueftungsgeraet_2007,
        Heizkessel_2011,
        Solarthermie_2011,
        Photovoltaic_2011
    }

    public class ECTHVACCatalogue
    {
        /// <summary>
        /// Lists the items of the given types and returns the chosen one, or null on Cancel.
        /// </summary>
        public string Display(BelriVanGlobals globals, ECTHVACCatalogueItemType[] itemTypes, ContentControl owner, bool isNorririo)
        {
            string root = FindFolder(globals.DefinedPaths[BelriVanGlobals.CATALOGUESPATH]);
            List<string> files = new List<string>();
            List<string> names = new List<string>();
            foreach (ECTHVACCatalogueItemType type in itemTypes.Distinct())
            {
                string folder = root == null ? null : FindFolder(Path.Combine(root, type.ToString()));
                if (folder == null)
                    continue;
                foreach (string file in Directory.GetFiles(folder).OrderBy(f => f, StringComparer.Ordinal))
                {
                    files.Add(file);
                    names.Add(type + ": " + Path.GetFileNameWithoutExtension(file));
                }
            }
            float? noThickness = null;
            int chosen = CatalogueListDialog.Choose("HVAC catalogue", names, ref noThickness);
            return chosen < 0 ? null : File.ReadAllText(files[chosen]);
        }

        /// <summary>
        /// The globals upper-case the paths they are given, which a Windows file system ignores:
        /// the folder is found whatever the case of its names, or null.
        /// </summary>
        private static string FindFolder(string path)
        {
            if (string.IsNullOrEmpty(path) || Directory.Exists(path))
                return string.IsNullOrEmpty(path) ? null : path;
            string current = Path.GetPathRoot(path);
            foreach (string name in path.Substring(current.Length).Split(new[] { '/', '\\' }, StringSplitOptions.RemoveEmptyEntries))
            {
                current = Directory.Exists(current) ? Directory.GetDirectories(current).FirstOrDefault(d => string.Equals(Path.GetFileName(d), name, StringComparison.OrdinalIgnoreCase)) : null;
                if (current == null)
                    return null;
            }
            return current;
        }
    }
}
