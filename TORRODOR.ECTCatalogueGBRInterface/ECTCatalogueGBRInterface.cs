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
    /// The GUIDs here must match ClassId, InterfaceId and EventsId below and the Guid attributes,
    /// or COM registration and existing clients break.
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
            /// DispIds are what late-bound COM callers bind to; keep them stable when adding or
            /// reordering members.
            /// </summary>
            [DispId(1)]
            string ShowBSCatalogue(string pCataloguesPath, string pTexturesPath, ref ENUMConstructionType[] pConstructionTypeFilter, ref ENUMWindowDoorType[] pWindowDoorTypeFilter, ref ECTMaterialAddonsMaterialType[] pMaterialTypeFilter, ref string retBelriVanStr, ref float retDicke, float pPreselectedDicke, bool pShowThickness);

            [DispId(2)]
            string ShowBTCatalogue(string pCataloguesPath, string pTexturesPath, ref ENUMConstructionType[] pConstructionTypeFilter, ref ENUMWindowDoorType[] pWindowDoorTypeFilter);

            [DispId(3)]
            string ShowHVACCatalogue(string pCataloguesPath, ref enum_CatalogueItemType[] CatalogueItemTypes, ContentControl pOwner = null, bool pIsNorririo = false);
        }

        public const string ClassId = "F10C99DC-EAF8-49A6-B16B-57253ADF5500";
        public const string InterfaceId = "3581C7CB-1A2E-4B0B-9066-148F9D703A3B";
        public const string EventsId = "408F1ACD-FB96-4F8A-B164-880908794C11";

        public string ShowBSCatalogue(string pCataloguesPath, string pTexturesPath, ref ENUMConstructionType[] pConstructionTypeFilter, ref ENUMWindowDoorType[] pWindowDoorTypeFilter, ref ECTMaterialAddonsMaterialType[] pMaterialTypeFilter, ref string retBelriVanStr, ref float retDicke, float pPreselectedDicke, bool pShowThickness)
        {
            string @string = default;
            // The second argument is always passed as an empty string.
            ECTBuildingpartsSession ECTBuildingpartsGlobals = new ECTBuildingpartsGUI.ECTBuildingpartsSession(pCataloguesPath, "", pTexturesPath);
            int i;
            HashSet<ENUMConstructionType> constructionTypeFilterHS = new HashSet<ENUMConstructionType>();
            HashSet<ENUMWindowDoorType> windowDoorTypeFilterHS = new HashSet<ENUMWindowDoorType>();
            HashSet<ECTMaterialAddonsMaterialType> materialTypeFilterHS = new HashSet<ECTMaterialAddonsMaterialType>();

            // A null filter array leaves the set empty rather than failing. Duplicate entries
            // collapse because the target is a HashSet.
            if (pConstructionTypeFilter != null)
            {
                int loopTo = pConstructionTypeFilter.Length - 1;
                // Starts at index 1, so element 0 of each filter array is never read; an array of
                // length 1 gives an empty filter. The other two filter loops below skip index 0
                // the same way.
                for (i = 1; i <= loopTo; i++)
                    constructionTypeFilterHS.Add(pConstructionTypeFilter[i]);
            }

            if (pWindowDoorTypeFilter != null)
            {
                int loopTo1 = pWindowDoorTypeFilter.Length - 1;
                for (i = 1; i <= loopTo1; i++)
                    windowDoorTypeFilterHS.Add(pWindowDoorTypeFilter[i]);
            }

            if (pMaterialTypeFilter != null)
            {
                int loopTo2 = pMaterialTypeFilter.Length - 1;
                for (i = 1; i <= loopTo2; i++)
                    materialTypeFilterHS.Add(pMaterialTypeFilter[i]);
            }

            {
                BSCatalogueFRM withBlock = new BSCatalogueFRM();
                withBlock.Display(ECTBuildingpartsGlobals, ref retBelriVanStr, ref retDicke, constructionTypeFilterHS, windowDoorTypeFilterHS, materialTypeFilterHS, pPreselectedDicke, pShowThickness, false, null, false);
            }

            // Always returns null: the selection comes back through retBelriVanStr and the
            // thickness through retDicke, both filled by Display.
            return @string;
        }


        public string ShowBTCatalogue(string pCataloguesPath, string pTexturesPath, ref ENUMConstructionType[] pConstructionTypeFilter, ref ENUMWindowDoorType[] pWindowDoorTypeFilter)
        {
            string @string = default;
            ECTBuildingpartsSession ECTBuildingpartsGlobals = new ECTBuildingpartsGUI.ECTBuildingpartsSession(pCataloguesPath, "", pTexturesPath);
            int i;
            Collection constructionTypeFilterColl = new Collection();
            Collection windowDoorTypeFilterColl = new Collection();

            if (pConstructionTypeFilter != null)
            {
                int loopTo = pConstructionTypeFilter.Length - 1;
                // Same 1-based start as the BS filters, so element 0 is skipped.
                for (i = 1; i <= loopTo; i++)
                    constructionTypeFilterColl.Add(pConstructionTypeFilter[i], Conversions.ToString((int)pConstructionTypeFilter[i]));
            }

            if (pWindowDoorTypeFilter != null)
            {
                int loopTo1 = pWindowDoorTypeFilter.Length - 1;
                for (i = 1; i <= loopTo1; i++)
                    windowDoorTypeFilterColl.Add(pWindowDoorTypeFilter[i], Conversions.ToString((int)pWindowDoorTypeFilter[i]));
            }

            {
                var withBlock = new TORRODOR.ECTBuildingpartsGUI.BTCatalogueFRM();
                // Unlike ShowBSCatalogue, the selection is the return value of Display.
                @string = withBlock.Display(ECTBuildingpartsGlobals, constructionTypeFilterColl, windowDoorTypeFilterColl, null, false);
            }

            return @string;
        }

        public string ShowHVACCatalogue(string pCataloguesPath, ref enum_CatalogueItemType[] CatalogueItemTypes, ContentControl pOwner = null, bool pIsNorririo = false)
        {
            string @string = default;
            // Only the catalogue path is given; the first and third arguments are always empty
            // strings.
            BelriVanGlobals BelriVanGlobals = new BelriVanGlobals("", pCataloguesPath, "");
            {
                var withBlock = new TORRODOR.ECTHVACCatalogue.ECTHVACCatalogue();
                ECTHVACCatalogueItemType[] EcTHVACCatalogueItemTypes;
                // Sized from the upper bound, so it has exactly as many slots as
                // CatalogueItemTypes, e.g. an upper bound of 2 gives 3 elements.
                // Information.UBound throws when CatalogueItemTypes is null, so this method needs
                // a non-null array.
                EcTHVACCatalogueItemTypes = new ECTHVACCatalogueItemType[Information.UBound(CatalogueItemTypes, 1) + 1];
                int i, UBound;
                UBound = Information.UBound(CatalogueItemTypes, 1);

                // Unlike the building-part filters, this loop starts at index 0 and maps every
                // element.
                for (i = 0; i <= UBound; i++)
                    EcTHVACCatalogueItemTypes[i] = mapCatalogueItemTypeToECTHVACCatalogueCatalogueItemType(CatalogueItemTypes[i]);

                @string = withBlock.Display(BelriVanGlobals, EcTHVACCatalogueItemTypes, pOwner, pIsNorririo);
            }

            return @string;
        }

        /// <summary>
        /// Translates the COM-facing enum into the catalogue library's enum by name, one case per
        /// member.
        /// </summary>
        private ECTHVACCatalogueItemType mapCatalogueItemTypeToECTHVACCatalogueCatalogueItemType(enum_CatalogueItemType penum_CatalogueItemType)
        {
            // Any input value outside the cases below keeps this default, so an unknown integer
            // maps to Heizkessel_2011 instead of failing.
            ECTHVACCatalogueItemType ECTHVACCatalogueItemType = ECTHVACCatalogueItemType.Heizkessel_2011;

            switch (penum_CatalogueItemType)
            {
                case enum_CatalogueItemType.Waermepumpe_2011:
                    {
                        ECTHVACCatalogueItemType = ECTHVACCatalogueItemType.Waermepumpe_2011;
                        break;
                    }

                case enum_CatalogueItemType.Lueftungsgeraet_2011:
                    {
                        ECTHVACCatalogueItemType = ECTHVACCatalogueItemType.Lueftungsgeraet_2011;
                        break;
                    }

                case enum_CatalogueItemType.Lueftungsgeraet_2007:
                    {
                        ECTHVACCatalogueItemType = ECTHVACCatalogueItemType.Lueftungsgeraet_2007;
                        break;
                    }

                case enum_CatalogueItemType.Heizkessel_2011:
                    {
                        ECTHVACCatalogueItemType = ECTHVACCatalogueItemType.Heizkessel_2011;
                        break;
                    }

                case enum_CatalogueItemType.Solarthermie_2011:
                    {
                        ECTHVACCatalogueItemType = ECTHVACCatalogueItemType.Solarthermie_2011;
                        break;
                    }

                case enum_CatalogueItemType.Photovoltaic_2011:
                    {
                        ECTHVACCatalogueItemType = ECTHVACCatalogueItemType.Photovoltaic_2011;
                        break;
                    }
            }

            return ECTHVACCatalogueItemType;
        }

        /// <summary>
        /// COM callers pass these as integers, so the explicit values from 0 to 5 are part of the
        /// interface contract and must not be renumbered.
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
