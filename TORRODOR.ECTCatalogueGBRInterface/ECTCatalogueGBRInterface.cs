/*
 * Lets a COM client open three catalogue dialogs: a building-parts selection that also returns a
 * thickness, a second building-parts catalogue, and an HVAC catalogue. Each method builds a
 * session or globals object from the given catalogue path, turns the caller's enum arrays into the
 * filter containers its form expects, and passes both to that form's Display call. Results come
 * back either as the string Display returns or through ref parameters. No state is kept between
 * calls, since every call creates a new session and form.
 */
using TORRODOR.ECTBuildingpartsGUI;
using TORRODOR.BelriVan;
using TORRODOR.ECTHVACCatalogue;
using System;
using System.Collections.Generic;
using System.Windows.Controls;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.InteropServices;


namespace TORRODOR.ECTCatalogueGBRInterface
{
    /// <summary>
    /// These three GUIDs are the class, interface and events identifiers; they must stay equal to
    /// the constants below and to the Guid attributes on the class and interface.
    /// </summary>
    [ComClass("F10C99DC-EAF8-49A6-B16B-57253ADF5500", "3581C7CB-1A2E-4B0B-9066-148F9D703A3B", "408F1ACD-FB96-4F8A-B164-880908794C11")]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("F10C99DC-EAF8-49A6-B16B-57253ADF5500")]
    public class ECTCatalogueGBRInterface : ECTCatalogueGBRInterface._ECTCatalogueGBRInterface
    {
        [ComVisible(true)]
        [Guid("3581C7CB-1A2E-4B0B-9066-148F9D703A3B")]
        public interface _ECTCatalogueGBRInterface
        {
            /// <summary>
            /// Late-bound COM callers find each method by its dispatch id, so changing or reusing a
            /// number breaks existing callers.
            /// </summary>
            [DispId(1)]
            string ShowBSCatalogue(string pCataloguesPath, string pTexturesPath, ref ENUMConstructionType[] pConstructionTypeFilter, ref ENUMWindowDoorType[] pWindowDoorTypeFilter, ref ECTMaterialAddonsMaterialType[] pMaterialTypeFilter, ref string retBelriVanStr, ref float retDicke, float pPreselectedDicke, bool pShowThickness);

            [DispId(2)]
            string ShowBTCatalogue(string pCataloguesPath, string pTexturesPath, ref ENUMConstructionType[] pConstructionTypeFilter, ref ENUMWindowDoorType[] pWindowDoorTypeFilter);

            [DispId(3)]
            string ShowHVACCatalogue(string pCataloguesPath, ref enum_CatalogueItemType[] CatalogueItemTypes, ContentControl pOwner = null, bool pIsNorririo = false);
        }

        /// <summary>
        /// These repeat the GUIDs in the attributes above; if any of them changes, keep all copies
        /// in step.
        /// </summary>
        public const string ClassId = "F10C99DC-EAF8-49A6-B16B-57253ADF5500";
        public const string InterfaceId = "3581C7CB-1A2E-4B0B-9066-148F9D703A3B";
        public const string EventsId = "408F1ACD-FB96-4F8A-B164-880908794C11";

        public string ShowBSCatalogue(string pCataloguesPath, string pTexturesPath, ref ENUMConstructionType[] pConstructionTypeFilter, ref ENUMWindowDoorType[] pWindowDoorTypeFilter, ref ECTMaterialAddonsMaterialType[] pMaterialTypeFilter, ref string retBelriVanStr, ref float retDicke, float pPreselectedDicke, bool pShowThickness)
        {
            // A new session is made on each call, with an empty second argument, so nothing loaded
            // by an earlier call is reused.
            ECTBuildingpartsSession session = new ECTBuildingpartsSession(pCataloguesPath, "", pTexturesPath);
            HashSet<ENUMConstructionType> constructionTypeFilterHS = new HashSet<ENUMConstructionType>();
            HashSet<ENUMWindowDoorType> windowDoorTypeFilterHS = new HashSet<ENUMWindowDoorType>();
            HashSet<ECTMaterialAddonsMaterialType> materialTypeFilterHS = new HashSet<ECTMaterialAddonsMaterialType>();

            if (pConstructionTypeFilter != null)
            {
                // Copying starts at index 1, so element 0 never reaches the filter; a
                // three-element array adds only elements 1 and 2. The HashSet drops repeated
                // values, and a null array leaves the set empty.
                for (int i = 1; i < pConstructionTypeFilter.Length; i++)
                    constructionTypeFilterHS.Add(pConstructionTypeFilter[i]);
            }

            if (pWindowDoorTypeFilter != null)
            {
                // Same index-1 start, duplicate dropping and null handling as the
                // construction-type filter.
                for (int i = 1; i < pWindowDoorTypeFilter.Length; i++)
                    windowDoorTypeFilterHS.Add(pWindowDoorTypeFilter[i]);
            }

            if (pMaterialTypeFilter != null)
            {
                // Same index-1 start, duplicate dropping and null handling as the
                // construction-type filter.
                for (int i = 1; i < pMaterialTypeFilter.Length; i++)
                    materialTypeFilterHS.Add(pMaterialTypeFilter[i]);
            }

            // The last four arguments are fixed. retBelriVanStr and retDicke are passed by
            // reference, so the form can write the user's choice into the caller's variables.
            new BSCatalogueFRM().Display(session, ref retBelriVanStr, ref retDicke, constructionTypeFilterHS, windowDoorTypeFilterHS, materialTypeFilterHS, pPreselectedDicke, pShowThickness, false, null, false);

            // Always returns null: the selection comes back through retBelriVanStr and the
            // thickness through retDicke, both filled by Display.
            return null;
        }


        public string ShowBTCatalogue(string pCataloguesPath, string pTexturesPath, ref ENUMConstructionType[] pConstructionTypeFilter, ref ENUMWindowDoorType[] pWindowDoorTypeFilter)
        {
            ECTBuildingpartsSession session = new ECTBuildingpartsSession(pCataloguesPath, "", pTexturesPath);
            Collection constructionTypeFilterColl = new Collection();
            Collection windowDoorTypeFilterColl = new Collection();

            if (pConstructionTypeFilter != null)
            {
                // This loop also starts at index 1. Each item is keyed by its integer value as a
                // string, e.g. value 4 gets key "4". Collection.Add throws ArgumentException when
                // a key repeats, so any value that appears twice from index 1 on makes this method
                // throw.
                for (int i = 1; i < pConstructionTypeFilter.Length; i++)
                    constructionTypeFilterColl.Add(pConstructionTypeFilter[i], Conversions.ToString((int)pConstructionTypeFilter[i]));
            }

            if (pWindowDoorTypeFilter != null)
            {
                // Keyed the same way, so a window or door type repeated from index 1 on also
                // throws.
                for (int i = 1; i < pWindowDoorTypeFilter.Length; i++)
                    windowDoorTypeFilterColl.Add(pWindowDoorTypeFilter[i], Conversions.ToString((int)pWindowDoorTypeFilter[i]));
            }

            // Unlike ShowBSCatalogue, the result here is the value Display returns.
            return new BTCatalogueFRM().Display(session, constructionTypeFilterColl, windowDoorTypeFilterColl, null, false);
        }

        public string ShowHVACCatalogue(string pCataloguesPath, ref enum_CatalogueItemType[] CatalogueItemTypes, ContentControl pOwner = null, bool pIsNorririo = false)
        {
            BelriVanGlobals globals = new BelriVanGlobals("", pCataloguesPath, "");
            // Information.UBound throws when CatalogueItemTypes is null, so this method needs a
            // non-null array.
            int upperBound = Information.UBound(CatalogueItemTypes, 1);
            // Sized from the upper bound, so it has exactly as many slots as CatalogueItemTypes,
            // e.g. an upper bound of 2 gives 3 elements.
            ECTHVACCatalogueItemType[] itemTypes = new ECTHVACCatalogueItemType[upperBound + 1];

            // Unlike the building-part methods, this loop starts at 0, so every element is mapped,
            // including the first.
            for (int i = 0; i <= upperBound; i++)
                itemTypes[i] = MapCatalogueItemType(CatalogueItemTypes[i]);

            // pOwner may stay null, as its default allows; it and pIsNorririo go to Display
            // unchanged.
            return new ECTHVACCatalogue.ECTHVACCatalogue().Display(globals, itemTypes, pOwner, pIsNorririo);
        }

        /// <summary>
        /// Translates between the two separate enum types by matching member names.
        /// </summary>
        private ECTHVACCatalogueItemType MapCatalogueItemType(enum_CatalogueItemType itemType)
        {
            // The starting value is the fallback: an input outside the six cases, such as a caller
            // passing integer 9, comes back as Heizkessel_2011 instead of failing.
            ECTHVACCatalogueItemType mapped = ECTHVACCatalogueItemType.Heizkessel_2011;

            switch (itemType)
            {
                case enum_CatalogueItemType.Waermepumpe_2011:
                    {
                        mapped = ECTHVACCatalogueItemType.Waermepumpe_2011;
                        break;
                    }

                case enum_CatalogueItemType.Lueftungsgeraet_2011:
                    {
                        mapped = ECTHVACCatalogueItemType.Lueftungsgeraet_2011;
                        break;
                    }

                case enum_CatalogueItemType.Lueftungsgeraet_2007:
                    {
                        mapped = ECTHVACCatalogueItemType.Lueftungsgeraet_2007;
                        break;
                    }

                case enum_CatalogueItemType.Heizkessel_2011:
                    {
                        mapped = ECTHVACCatalogueItemType.Heizkessel_2011;
                        break;
                    }

                case enum_CatalogueItemType.Solarthermie_2011:
                    {
                        mapped = ECTHVACCatalogueItemType.Solarthermie_2011;
                        break;
                    }

                case enum_CatalogueItemType.Photovoltaic_2011:
                    {
                        mapped = ECTHVACCatalogueItemType.Photovoltaic_2011;
                        break;
                    }
            }

            return mapped;
        }

        /// <summary>
        /// COM callers pass these as integers 0 to 5, so renumbering a member changes what an
        /// existing caller's value selects.
        /// </summary>
        public enum enum_CatalogueItemType
        {
            Waermepumpe_2011 = 0,
            Lueftungsgeraet_2011 = 1,
            Lueftungsgeraet_2007 = 2,
            Heizkessel_2011 = 3,
            Solarthermie_2011 = 4,
            Photovoltaic_2011 = 5
        }
    }
}
