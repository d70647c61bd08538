// Stand-in for the maker's building-parts catalogue GUI library (TORRODOR.ECTBuildingpartsGUI),
// which is not to be had. The catalogue is the BelriVan documents (*.xml) in the session's
// catalogue folder; the catalogue forms list its parts in a plain dialog and return the chosen
// one as a BelriVan document.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.VisualBasic;
using TORRODOR.BelriVan;

namespace TORRODOR.ECTBuildingpartsGUI
{
    using BelriVanDocument = TORRODOR.BelriVan.BelriVan;

    public class ECTBuildingpartsSession
    {
        public ECTBuildingpartsSession(string cataloguesPath, string projectPath, string texturesPath)
        {
            CataloguesPath = Native(cataloguesPath);
            ProjectPath = Native(projectPath);
            TexturesPath = Native(texturesPath);
        }

        /// <summary>
        /// The program joins paths with backslashes; off Windows they become separators.
        /// </summary>
        internal static string Native(string path)
        {
            return path == null ? null : path.Replace('\\', Path.DirectorySeparatorChar);
        }

        public string CataloguesPath { get; private set; }
        public string ProjectPath { get; private set; }
        public string TexturesPath { get; private set; }

        /// <summary>
        /// The BelriVan documents in a folder, in file name order; files that are no such document
        /// are left out.
        /// </summary>
        internal static List<BelriVanDocument> Documents(string folder)
        {
            List<BelriVanDocument> documents = new List<BelriVanDocument>();
            if (string.IsNullOrEmpty(folder) || !Directory.Exists(folder))
                return documents;
            foreach (string file in Directory.GetFiles(folder, "*.xml").OrderBy(f => f, StringComparer.Ordinal))
            {
                try
                {
                    BelriVanDocument document = new BelriVanFactory().LoadBelriVanFromFile(file);
                    if (document != null)
                        documents.Add(document);
                }
                catch (Exception)
                {
                }
            }
            return documents;
        }
    }

    /// <summary>
    /// The building-part catalogue: constructions and windows/doors.
    /// </summary>
    public class BTCatalogueFRM
    {
        /// <summary>
        /// The filters hold type values keyed by their number; an empty one lets all through.
        /// Returns the chosen part as a BelriVan document, with the catalogue's materials that it
        /// names, or null on Cancel.
        /// </summary>
        public string Display(ECTBuildingpartsSession session, Collection constructionTypeFilter, Collection windowDoorTypeFilter, object owner, bool isNorririo)
        {
            List<string> names = new List<string>();
            List<BelriVanDocument> parts = new List<BelriVanDocument>();
            List<BelriVanDocument> documents = ECTBuildingpartsSession.Documents(session.CataloguesPath);
            foreach (BelriVanDocument document in documents)
            {
                foreach (ECTConstruction construction in document.ECTConstructions ?? new ECTConstruction[0])
                {
                    if (Passes(constructionTypeFilter, (int)construction.CounstructionType))
                    {
                        BelriVanDocument part = new BelriVanDocument();
                        part.AddECTConstruction(construction);
                        names.Add(construction.Name);
                        parts.Add(part);
                    }
                }
                foreach (ECTWindowDoor windowDoor in document.ECTWindowDoors ?? new ECTWindowDoor[0])
                {
                    if (Passes(windowDoorTypeFilter, (int)windowDoor.WindowDoorType))
                    {
                        BelriVanDocument part = new BelriVanDocument();
                        part.AddECTWindowDoor(windowDoor);
                        names.Add(windowDoor.Name);
                        parts.Add(part);
                    }
                }
            }
            float? noThickness = null;
            int chosen = CatalogueListDialog.Choose("Building parts", names, ref noThickness);
            if (chosen < 0)
                return null;
            HashSet<string> named = new HashSet<string>(MaterialIDs(parts[chosen]));
            foreach (ECTMaterial material in documents.SelectMany(d => d.ECTMaterials ?? new ECTMaterial[0]).Where(m => named.Contains(m.UniqueID)))
                parts[chosen].AddECTMaterial(material);
            return parts[chosen].Serialize();
        }

        /// <summary>
        /// The IDs of the materials that the part's construction layers or window/door body name,
        /// the links that SetReferences makes.
        /// </summary>
        private static IEnumerable<string> MaterialIDs(BelriVanDocument part)
        {
            foreach (ECTConstruction construction in part.ECTConstructions ?? new ECTConstruction[0])
            {
                foreach (ECTConstructionAddonsLayer layer in construction.Addons.Layers ?? new ECTConstructionAddonsLayer[0])
                {
                    foreach (ECTConstructionAddonsLayersMaterial material in layer.Materials ?? new ECTConstructionAddonsLayersMaterial[0])
                    {
                        yield return material.MaterialUniqueID;
                        yield return material.BinderMaterialUniqueID;
                    }
                    foreach (ECTConstructionAddonsLayersInhomogeneousSettingsMaterials material in layer.InhomogeneousSettings?.Material ?? new ECTConstructionAddonsLayersInhomogeneousSettingsMaterials[0])
                        yield return material.MaterialUniqueID;
                }
            }
            foreach (ECTWindowDoor windowDoor in part.ECTWindowDoors ?? new ECTWindowDoor[0])
            {
                ECTWindowDoorAddonsBody body = windowDoor.Addons.Body;
                yield return body.GlasMaterialUniqueID;
                yield return body.FrameMaterialUniqueID;
                yield return body.WindowbarMaterialUniqueID;
                foreach (ECTWindowDoorAddonsBodyMaterial material in body.Materials ?? new ECTWindowDoorAddonsBodyMaterial[0])
                    yield return material.MaterialUniqueID;
            }
        }

        private static bool Passes(Collection filter, int type)
        {
            return filter == null || filter.Count == 0 || filter.Contains(type.ToString());
        }
    }

    /// <summary>
    /// The material catalogue, with the thickness of the chosen material.
    /// </summary>
    public class BSCatalogueFRM
    {
        /// <summary>
        /// Lists the materials whose types the material filter lets through (an empty filter lets
        /// all through). OK sets retBelriVanStr to a BelriVan document holding the chosen material
        /// and retDicke to the thickness (pPreselectedDicke when the box is not shown); Cancel
        /// leaves both. pFlag is passed as false by its caller, and its use is not known.
        /// </summary>
        public void Display(ECTBuildingpartsSession session, ref string retBelriVanStr, ref float retDicke, HashSet<ENUMConstructionType> constructionTypeFilter, HashSet<ENUMWindowDoorType> windowDoorTypeFilter, HashSet<ECTMaterialAddonsMaterialType> materialTypeFilter, float pPreselectedDicke, bool pShowThickness, bool pFlag, object owner, bool isNorririo)
        {
            List<ECTMaterial> materials = new List<ECTMaterial>();
            foreach (BelriVanDocument document in ECTBuildingpartsSession.Documents(session.CataloguesPath))
            {
                materials.AddRange((document.ECTMaterials ?? new ECTMaterial[0]).Where(m =>
                    materialTypeFilter.Count == 0 || (m.Addons.Types ?? new ECTMaterialAddonsMaterialType[0]).Any(materialTypeFilter.Contains)));
            }
            float? thickness = pShowThickness ? pPreselectedDicke : (float?)null;
            int chosen = CatalogueListDialog.Choose("Materials", materials.Select(m => m.Name), ref thickness);
            if (chosen < 0)
                return;
            BelriVanDocument part = new BelriVanDocument();
            part.AddECTMaterial(materials[chosen]);
            retBelriVanStr = part.Serialize();
            retDicke = thickness ?? pPreselectedDicke;
        }
    }
}
