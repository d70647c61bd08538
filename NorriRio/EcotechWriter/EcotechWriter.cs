/*
 * Turns the GeometryDataSet into a BelriVan document and saves it, then saves the dataset itself
 * next to it. WriteProject deserializes each building part's XML once, keeps it in a dictionary by
 * row and adds it to the document, so ConstructionOf and WindowDoorOf can link a part's first
 * construction or window/door. Only when a part has none do they build one from the row's own type
 * and U-value. SquareMetres and Extent both read the shape's triangles through Triangles and
 * convert the centimetre coordinates into m² and, in WindowDoorOf, metres.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Media.Media3D;
using GeometryDB;
using TORRODOR.BelriVan;

namespace EcotechWriter
{
    /// <summary>
    /// Writes the open project as a BelriVan document for the energy certificate: the parts'
    /// constructions, windows/doors and materials, and one geometry with an inside and an
    /// outside unit and the project's areas (gross area, linked construction, openings). An area
    /// or opening without a part gets a construction or window of its own U-value. Coordinates
    /// are taken as centimetres. The project itself is written beside it as a ".norririo" file.
    /// </summary>
    public class EcotechWriter
    {
        /// <summary>
        /// Target path of the BelriVan file; its extension is swapped for ".norririo" for the
        /// dataset copy.
        /// </summary>
        private readonly string _outFile;
        /// <summary>
        /// Supplies the number format used to parse U-value text.
        /// </summary>
        private readonly NorriRio.Globals _globals;

        public EcotechWriter(string outFile, NorriRio.Globals globals)
        {
            _outFile = outFile;
            _globals = globals;
        }

        /// <summary>
        /// Relies on the dataset's relations, since areas, openings and parts are reached through
        /// their parent rows. Areas and openings whose GeoProperties row is missing or flagged
        /// Deleted are left out, and openings are only written under an area that is written.
        /// </summary>
        public void WriteProject(GeometryDataSet geo)
        {
            BelriVan document = new BelriVan();
            // Keyed by row, so a part's deserialized document is found again when an area or
            // opening uses that part; any part reached through BuildingPartsRow is a row of
            // geo.BuildingParts and so is in this dictionary.
            Dictionary<GeometryDataSet.BuildingPartsRow, BelriVan> parts = new Dictionary<GeometryDataSet.BuildingPartsRow, BelriVan>();
            foreach (GeometryDataSet.BuildingPartsRow part in geo.BuildingParts)
            {
                parts[part] = BelriVan.Deserialize(part.XML);
                document.AddBelriVan(parts[part]);
            }

            // With no project row the geometry gets an empty name.
            ECTGeometry geometry = new ECTGeometry { Name = geo.Projects.Count > 0 ? geo.Projects[0].ProjectName : "", UniqueID = "G1" };
            // Every area is written between these two units, U1 inside and U2 outside, whatever
            // its type.
            geometry.ECTGeometryUnits = new[]
            {
                new ECTGeometryUnit { Name = "Inside", UniqueID = "U1", Type = ENUMECTGeometryUnitType.Interior, Heated = true },
                new ECTGeometryUnit { Name = "Outside", UniqueID = "U2", Type = ENUMECTGeometryUnitType.Exterior }
            };
            foreach (GeometryDataSet.AreasRow area in geo.Areas)
            {
                if (area.GeoPropertiesRow == null || area.GeoPropertiesRow.Deleted)
                    continue;
                // AreasRow has no AreaID property, so the key is read by column name; it feeds the
                // ids "A"+id and, for a new construction, "AREA-"+id.
                string id = area["AreaID"].ToString();
                // Inclination is checked with IsNull first because the typed getter throws on a
                // null double; a null becomes a pitch of 0.
                ECTGeometryArea geometryArea = new ECTGeometryArea
                {
                    Name = area.EnergyParam1,
                    UniqueID = "A" + id,
                    ECTConstructionUniqueID = ConstructionOf(document, parts, area, id),
                    ECTGeometryUnit1UniqueID = "U1",
                    ECTGeometryUnit2UniqueID = "U2",
                    Pitch = (float)(area.IsNull("Inclination") ? 0 : area.Inclination)
                };
                // The gross area is the shape's triangle area in m², not a value stored on the
                // row.
                geometryArea.AddBruttoArea(new ECTGeometryShape { Name = "A" + id, Area = (float)SquareMetres(geo, area.GeoPropertiesRow) });
                // Only openings whose AreaID points at this area are found through Areas_Openings,
                // and each is attached with a count of 1.
                foreach (GeometryDataSet.OpeningsRow opening in area.GetChildRows("Areas_Openings").Cast<GeometryDataSet.OpeningsRow>())
                {
                    if (opening.GeoPropertiesRow == null || opening.GeoPropertiesRow.Deleted)
                        continue;
                    string openingId = opening["OpeningID"].ToString();
                    geometryArea.AddWindowDoor(new ECTGeometryAreaWindowDoor { UniqueID = "O" + openingId, ECTWindowDoorUniqueID = WindowDoorOf(document, parts, geo, opening, openingId), Count = 1 });
                }
                // ECTGeometryAreas starts out null; Append copies it into a new array one item
                // longer for every area.
                geometry.ECTGeometryAreas = Append(geometry.ECTGeometryAreas, geometryArea);
            }
            document.AddECTGeometry(geometry);
            // The dataset copy is written only after this save returns, so if SaveToFile throws no
            // .norririo file is written by this call.
            document.SaveToFile(_outFile);
            // Path.ChangeExtension turns "house.xml" into "house.norririo"; WriteSchema stores the
            // table layout with the data so the column types come back when the file is read.
            geo.WriteXml(Path.ChangeExtension(_outFile, ".norririo"), XmlWriteMode.WriteSchema);
        }

        private static T[] Append<T>(T[] items, T item)
        {
            return (items ?? new T[0]).Concat(new[] { item }).ToArray();
        }

        /// <summary>
        /// Text that does not parse in the globals' number format, including the "" a null U-value
        /// reads as, becomes 0 rather than an error.
        /// </summary>
        private float UValue(string value)
        {
            float u;
            return float.TryParse(value, NumberStyles.Float, _globals.NumberFormat, out u) ? u : 0;
        }

        /// <summary>
        /// The construction of the area's part, or a new one of the area's type and U-value.
        /// </summary>
        private string ConstructionOf(BelriVan document, Dictionary<GeometryDataSet.BuildingPartsRow, BelriVan> parts, GeometryDataSet.AreasRow area, string id)
        {
            // A GeoProperties row without a BuildingPartID has no parent part, so part is null and
            // the construction is built from the area.
            GeometryDataSet.BuildingPartsRow part = area.GeoPropertiesRow.BuildingPartsRow;
            // Only the part's first construction is linked; a part with none, or with a null list,
            // falls through to a new one.
            ECTConstruction linked = part == null ? null : (parts[part].ECTConstructions ?? new ECTConstruction[0]).FirstOrDefault();
            if (linked != null)
                return linked.UniqueID;
            ENUMConstructionType type;
            // A null AreaTypeID is treated as 2, which no case names, so it ends up as an external
            // or internal wall.
            switch (area.IsNull("AreaTypeID") ? 2 : area.AreaTypeID)
            {
                case 1: type = ENUMConstructionType.GROUND_FLOOR; break;
                case 4: type = ENUMConstructionType.ROOF; break;
                case 8: type = ENUMConstructionType.INTERMEDIATE_FLOOR_NO_HEATFLOW; break;
                // A NeighborRoomID of -1, the column's default, gives an external wall; any other
                // value gives an internal one.
                default: type = area.NeighborRoomID == -1 ? ENUMConstructionType.EXTERNAL_WALL : ENUMConstructionType.INTERNAL_WALL; break;
            }
            ECTConstruction construction = new ECTConstruction { Name = "Area " + id, UniqueID = "AREA-" + id, CounstructionType = type };
            // Only the input type and Physics.u are set on the new construction's Addons.
            construction.Addons.InputType = ENUMConstructionInputType.UWERT;
            construction.Addons.Physics.u = UValue(area.UValue);
            document.AddECTConstruction(construction);
            return construction.UniqueID;
        }

        /// <summary>
        /// The window/door of the opening's part, or a new one of the opening's size and U-value.
        /// </summary>
        private string WindowDoorOf(BelriVan document, Dictionary<GeometryDataSet.BuildingPartsRow, BelriVan> parts, GeometryDataSet geo, GeometryDataSet.OpeningsRow opening, string id)
        {
            GeometryDataSet.BuildingPartsRow part = opening.GeoPropertiesRow.BuildingPartsRow;
            ECTWindowDoor linked = part == null ? null : (parts[part].ECTWindowDoors ?? new ECTWindowDoor[0]).FirstOrDefault();
            if (linked != null)
                return linked.UniqueID;
            // AreaTypeID is read without a null check, so every opening written this way needs it
            // set; 6 makes a door, any other value a window.
            ECTWindowDoor windowDoor = new ECTWindowDoor { Name = "Opening " + id, UniqueID = "OPENING-" + id, WindowDoorType = opening.AreaTypeID == 6 ? ENUMWindowDoorType.EXTERNALDOOR : ENUMWindowDoorType.EXTERNALWINDOW };
            double area = SquareMetres(geo, opening.GeoPropertiesRow);
            // Extent is in centimetres, so dividing by 100 gives metres.
            double height = Extent(geo, opening.GeoPropertiesRow) / 100.0;
            // A shape with no triangles or no height gives 0, and 1 is used instead so the width
            // stays finite.
            windowDoor.Addons.Body.Height = (float)(height > 0 ? height : 1);
            // Width is chosen so width × height equals the measured area: a 2.4 m² opening 200 cm
            // tall gives height 2 and width 1.2; with the fallback height 1 the width equals the
            // area.
            windowDoor.Addons.Body.Width = (float)(area / windowDoor.Addons.Body.Height);
            windowDoor.Addons.Physics.u = UValue(opening.UValue);
            document.AddECTWindowDoor(windowDoor);
            return windowDoor.UniqueID;
        }

        private static ArrayList Triangles(GeometryDataSet geo, GeometryDataSet.GeoPropertiesRow shape)
        {
            // A null Triangs3D counts as no triangles, so area and extent come out 0 instead of
            // throwing.
            return shape.IsTriangs3DNull() ? new ArrayList() : geo.DeSerializePoint3DCollectionArrayList(shape.Triangs3D);
        }

        /// <summary>
        /// The area of the shape's triangles, in m².
        /// </summary>
        private static double SquareMetres(GeometryDataSet geo, GeometryDataSet.GeoPropertiesRow shape)
        {
            double sum = 0;
            foreach (Point3DCollection points in Triangles(geo, shape))
            {
                // Each collection is split into a fan from its first point, triangles (p0, pi,
                // pi+1), and half the cross product's length is each triangle's area; a collection
                // of fewer than three points adds nothing.
                for (int i = 1; i + 1 < points.Count; i++)
                    sum += Vector3D.CrossProduct(points[i] - points[0], points[i + 1] - points[0]).Length / 2;
            }
            // Coordinates are centimetres, so cm² are divided by 10000: the triangle
            // (0,0,0),(100,0,0),(0,100,0) has a cross product of length 10000, area 5000 cm²,
            // giving 0.5 m².
            return sum / 10000.0;
        }

        /// <summary>
        /// The shape's height (its extent along z), in cm.
        /// </summary>
        private static double Extent(GeometryDataSet geo, GeometryDataSet.GeoPropertiesRow shape)
        {
            // Gathers z of every point of every collection, so the extent spans the whole shape,
            // not one triangle.
            double[] z = Triangles(geo, shape).Cast<Point3DCollection>().SelectMany(p => p).Select(p => p.Z).ToArray();
            // Max and Min would throw on an empty array, hence the 0 for a shape without points.
            return z.Length == 0 ? 0 : z.Max() - z.Min();
        }
    }
}
