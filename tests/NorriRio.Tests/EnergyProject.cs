/*
 * Builds the project that the energy tests share. The constructor writes parts, areas and openings
 * into a scratch window's new project, saves it and opens the file in a fresh MainForm, so the
 * tests work on data that has gone through a save and a load. Construction and WindowDoor
 * serialize one part each to XML, Part turns that XML into a BuildingParts row, and Area and
 * Opening add geometry through DataRowFactory, copying the part's name and XML onto the row.
 */
using System;
using System.IO;
using System.Linq;
using GeometryDB;
using TORRODOR.BelriVan;

namespace NorriRio.Tests
{
    /// <summary>
    /// A project with parts, areas and openings, opened in a main window: the wall part C1 on the
    /// wall A1 and the window part W1 on its opening O1; the unused roof part C2; the roof A2, the
    /// floor A3 and the opening O2 without parts; a deleted area.
    /// </summary>
    public class EnergyProject
    {
        public readonly MainForm Window;
        /// <summary>
        /// Window is made on these Globals, so results the calculation stores there, such as
        /// EcoEAWResult, belong to this project.
        /// </summary>
        public readonly Globals Globals = TestGlobals.Create();
        public GeometryDataSet Geo { get { return Window.GeoData; } }
        public Ecotech Ecotech { get { return Window.Ecotech; } }

        public EnergyProject(string country = "Austria")
        {
            MainForm builder = TestGlobals.NewWindow();
            builder.NewProject();
            GeometryDataSet geo = builder.GeoData;
            // The random suffix gives each project a different name.
            geo.Projects[0].ProjectName = "Energy house " + Path.GetRandomFileName();
            geo.Projects[0].Country = country;
            DataRowFactory rows = new DataRowFactory(geo);
            GeometryDataSet.BuildingPartsRow wallPart = Part(geo, Construction("C1", "Wall", ENUMConstructionType.EXTERNAL_WALL, 0.3f, 2020));
            Part(geo, Construction("C2", "Roof", ENUMConstructionType.ROOF, 0.2f, 2020));
            GeometryDataSet.BuildingPartsRow windowPart = Part(geo, WindowDoor("W1", "Window", 1.3f, 2020));
            // Triangles are separated by ';', points by spaces and coordinates by commas. By the
            // tests' figures the unit is the centimetre, so this 1000 × 300 wall is 30 m².
            GeometryDataSet.AreasRow wall = Area(rows, wallPart, 2, "0,0,0 1000,0,0 1000,0,300;0,0,0 1000,0,300 0,0,300");
            wall.UValue = "0.3";
            // Area 1 is the roof (type 4, inclination 0) and area 2 the floor (type 1, inclination
            // 180); each covers 1000 × 800, that is 80 m².
            Area(rows, null, 4, "0,0,300 1000,0,300 1000,800,300;0,0,300 1000,800,300 0,800,300").Inclination = 0;
            Area(rows, null, 1, "0,0,0 1000,0,0 1000,800,0;0,0,0 1000,800,0 0,800,0").Inclination = 180;
            Area(rows, null, 2, "0,0,0 10,0,0 10,0,10").GeoPropertiesRow.Deleted = true;
            // The window opening is 123 × 148, the same 1.23 × 1.48 m as W1's body. The second
            // opening is 100 × 100, that is 1 m², with its own U-value of 1.1.
            Opening(rows, wall, windowPart, "100,0,100 223,0,100 223,0,248;100,0,100 223,0,248 100,0,248");
            Opening(rows, wall, null, "500,0,100 600,0,100 600,0,200;500,0,100 600,0,200 500,0,200").UValue = "1.1";
            string file = Path.GetTempFileName();
            builder.SaveProject(file);
            Window = new MainForm(Globals);
            Window.OpenProject(file);
            // The temporary file is only needed for the round trip and is removed once it has been
            // opened.
            File.Delete(file);
        }

        public GeometryDataSet.AreasRow Area(int index) { return Geo.Areas[index]; }
        public GeometryDataSet.OpeningsRow Opening(int index) { return Geo.Openings[index]; }
        public GeometryDataSet.BuildingPartsRow PartRow(string uid) { return Geo.BuildingParts.FirstOrDefault(p => p.UID == uid); }

        public static string Construction(string uid, string name, ENUMConstructionType type, float u, int year)
        {
            // DateChanged is set to 1 January of the given year, and saved parts with the same ID
            // are compared by this date when they merge.
            ECTConstruction construction = new ECTConstruction { UniqueID = uid, Name = name, CounstructionType = type, DateChanged = new DateTime(year, 1, 1) };
            construction.Addons.Physics.u = u;
            BelriVan document = new BelriVan();
            document.AddECTConstruction(construction);
            return document.Serialize();
        }

        public static string WindowDoor(string uid, string name, float u, int year)
        {
            ECTWindowDoor window = new ECTWindowDoor { UniqueID = uid, Name = name, WindowDoorType = ENUMWindowDoorType.EXTERNALWINDOW, DateChanged = new DateTime(year, 1, 1) };
            window.Addons.Physics.u = u;
            window.Addons.Body.Width = 1.23f;
            window.Addons.Body.Height = 1.48f;
            BelriVan document = new BelriVan();
            document.AddECTWindowDoor(window);
            return document.Serialize();
        }

        private static GeometryDataSet.BuildingPartsRow Part(GeometryDataSet geo, string xml)
        {
            GeometryDataSet.BuildingPartsRow row = geo.BuildingParts.NewBuildingPartsRow();
            BelriVan document = BelriVan.Deserialize(xml);
            // A construction document gives its first construction's ID and name; otherwise the
            // first window or door is used.
            row.UID = document.ECTConstructions != null ? document.ECTConstructions[0].UniqueID : document.ECTWindowDoors[0].UniqueID;
            row.Name = document.ECTConstructions != null ? document.ECTConstructions[0].Name : document.ECTWindowDoors[0].Name;
            row.XML = xml;
            geo.BuildingParts.AddBuildingPartsRow(row);
            return row;
        }

        private static GeometryDataSet.AreasRow Area(DataRowFactory rows, GeometryDataSet.BuildingPartsRow part, int type, string triangles)
        {
            GeometryDataSet.AreasRow area = rows.Area(part);
            area.AreaTypeID = type;
            // Inclination defaults to 90, and the constructor overwrites it for the roof and the
            // floor.
            area.Inclination = 90;
            area.GeoPropertiesRow.Triangs3D = triangles;
            if (part != null)
            {
                area.EnergyParam1 = part.Name;
                area.EnergyParam2 = part.XML;
            }
            return area;
        }

        private static GeometryDataSet.OpeningsRow Opening(DataRowFactory rows, GeometryDataSet.AreasRow area, GeometryDataSet.BuildingPartsRow part, string triangles)
        {
            GeometryDataSet.OpeningsRow opening = rows.Opening(area);
            // Replaces the part the factory took from the area, so the opening O2, given no part,
            // ends up with none instead of the wall's C1.
            opening.GeoPropertiesRow.BuildingPartsRow = part;
            opening.GeoPropertiesRow.Triangs3D = triangles;
            opening.Orientation = 180;
            if (part != null)
            {
                opening.EnergyParam1 = part.Name;
                opening.EnergyParam2 = part.XML;
            }
            return opening;
        }
    }
}
