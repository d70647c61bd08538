using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Media.Media3D;
using GeometryDB;
using Xunit;

namespace NorriRio.Tests
{
    public class ViewerTests
    {
        private static GeometryDataSet.AreasRow Area(DataRowFactory rows, string triangles, string contours = null, bool visible = true, bool deleted = false)
        {
            GeometryDataSet.AreasRow area = rows.Area(null);
            Shape(area.GeoPropertiesRow, triangles, contours, visible, deleted);
            return area;
        }

        private static void Shape(GeometryDataSet.GeoPropertiesRow geo, string triangles, string contours, bool visible, bool deleted)
        {
            if (triangles != null) geo.Triangs3D = triangles;
            if (contours != null) geo.Points3D = contours;
            geo.Is3DVisible = visible;
            geo.Deleted = deleted;
            geo.NormalVector = "0,-1,0";
            geo.Color = unchecked((int)0xFF808080);
        }

        /// <summary>
        /// A project in the main window: two walls, a hidden and a deleted area, an area without
        /// triangles, and two openings, one of them deleted.
        /// </summary>
        private static MainForm OpenedProject()
        {
            MainForm form = TestGlobals.NewWindow();
            form.NewProject();
            DataRowFactory rows = new DataRowFactory(form.GeoData);
            GeometryDataSet.AreasRow wall = Area(rows, "0,0,0 100,0,0 100,0,50;0,0,0 100,0,50 0,0,50", "0,0,0 100,0,0 100,0,50 0,0,50");
            Area(rows, "0,0,0 0,80,0 100,80,0");
            Area(rows, "1000,1000,1000 1010,1000,1000 1010,1010,1000", visible: false);
            Area(rows, "-500,0,0 0,0,0 0,0,10", deleted: true);
            Area(rows, null);
            Shape(rows.Opening(wall).GeoPropertiesRow, "20,0,10 40,0,10 40,0,30", null, true, false);
            Shape(rows.Opening(wall).GeoPropertiesRow, "-900,0,10 40,0,10 40,0,30", null, true, true);
            string file = Path.GetTempFileName();
            form.SaveProject(file);
            MainForm opened = TestGlobals.NewWindow();
            Assert.True(opened.OpenProject(file));
            File.Delete(file);
            return opened;
        }

        private static T Field<T>(GLGeoControl viewer, string name)
        {
            return (T)typeof(GLGeoControl).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(viewer);
        }

        [Fact]
        public void SceneHoldsTheVisibleUndeletedFacesScaled()
        {
            MainForm project = OpenedProject();
            Scene scene = project.Viewer.glScene;
            Assert.Equal(4, scene.Elements.Count);
            Assert.Equal(new[] { true, true, false, true }, scene.Elements.Select(e => e.IsEnabled).ToArray());
            Assert.Equal(new Point3D(10, 0, 5), scene.Elements[0].Triangles[0][2]);
            Assert.Equal(4, scene.Elements[0].Contours[0].Count);
            Assert.Equal(new Vector3D(0, -1, 0), scene.Elements[3].NormalVector);
            Assert.Equal(0, scene.MinX);
            Assert.Equal(10, scene.MaxX);
            Assert.Equal(8, scene.LengthY);
            Assert.Equal(new Point3D(5, 4, 2.5), scene.CenterPoint);
            Assert.Equal(5, scene.Radius);

            // An opening whose area has no geometry properties is drawn too.
            GeometryDataSet.AreasRow bare = (GeometryDataSet.AreasRow)project.GeoData.Areas.NewRow();
            project.GeoData.Areas.Rows.Add(bare);
            GeometryDataSet.OpeningsRow opening = (GeometryDataSet.OpeningsRow)project.GeoData.Openings.NewRow();
            opening.GeoPropertiesRow = new DataRowFactory(project.GeoData).GeoProperty(null);
            opening.AreasRow = bare;
            project.GeoData.Openings.Rows.Add(opening);
            Shape(opening.GeoPropertiesRow, "0,0,0 10,0,0 10,0,10", null, true, false);
            Assert.Equal(5, new GeoSceneBuilder(project.GeoData).BuildScene().Elements.Count);
        }

        [Fact]
        public void ZoomExtentsFitsTheSceneAndRotateToTurnsToTheView()
        {
            MainForm window = OpenedProject();
            GLGeoControl viewer = window.Viewer;
            // Opening a project zooms to its extents: Radius / sin(22.5 degrees), plus one radius.
            Vector3D eye = Field<Vector3D>(viewer, "eyeOffset");
            Assert.Equal(0, eye.X, 4);
            Assert.Equal(5 / Math.Sin(Math.PI / 8) + 5, eye.Z, 4);
            Assert.Equal(35f, Field<float>(viewer, "angleX"));

            viewer.RotateTo(new Vector3D(0, -1, 0));
            Assert.Equal(0f, Field<float>(viewer, "angleX"));
            Assert.Equal(270f, Field<float>(viewer, "angleY"));
            // Tilted up by 36.87 degrees from the front view.
            viewer.RotateTo(new Vector3D(0, -0.6, 0.8));
            Assert.Equal(0f, Field<float>(viewer, "angleX"));
            Assert.Equal(323.13, Field<float>(viewer, "angleY"), 2);
            Assert.Equal(5 / Math.Sin(Math.PI / 8) + 5, Field<Vector3D>(viewer, "eyeOffset").Z, 4);

            // Back, shown and animated at 100 frames a second: 53 steps, each drawn, take 0.53 s.
            window.Show();
            int frames = 0;
            Field<System.Windows.Forms.Control>(viewer, "glCGeo").Paint += delegate { frames++; };
            System.Diagnostics.Stopwatch watch = System.Diagnostics.Stopwatch.StartNew();
            viewer.RotateTo(new Vector3D(0, -1, 0), 100);
            // Closed at once, so that its pipe does not answer the connector test.
            window.Close();
            Assert.InRange(watch.ElapsedMilliseconds, 520, 5000);
            Assert.InRange(frames, 53, 200);
            Assert.Equal(270f, Field<float>(viewer, "angleY"));

            // Each resize rebuilds the GL control; the viewer keeps one Resize handler of its own.
            GLGeoControl resized = new GLGeoControl();
            for (int i = 1; i <= 3; i++)
                Field<System.Windows.Forms.Control>(resized, "glCGeo").Size = new System.Drawing.Size(100 + i, 100);
            object resizeKey = typeof(System.Windows.Forms.Control).GetField("ResizeEvent", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            System.ComponentModel.EventHandlerList events = (System.ComponentModel.EventHandlerList)typeof(System.ComponentModel.Component).GetProperty("Events", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(resized);
            Assert.Single(events[resizeKey].GetInvocationList());
        }
    }
}
