using System.IO;
using GeometryDB;
using Xunit;

namespace NorriRio.Tests
{
    public class ProjectFileTests
    {
        [Fact]
        public void SavedProjectOpensWithItsRowsAndParentRows()
        {
            MainForm form = TestGlobals.NewWindow();
            form.NewProject();
            GeometryDataSet geo = form.GeoData;
            geo.Projects[0].ProjectName = "Haus Berger";
            geo.Projects[0].IssueDate = new System.DateTime(2024, 3, 1);
            GeometryDataSet.BuildingPartsRow part = geo.BuildingParts.NewBuildingPartsRow();
            part.UID = "bp-1";
            part.Name = "Wall";
            geo.BuildingParts.AddBuildingPartsRow(part);
            DataRowFactory rows = new DataRowFactory(geo);
            GeometryDataSet.AreasRow area = rows.Area(part);
            area.UValue = "0.35";
            GeometryDataSet.OpeningsRow opening = rows.Opening(area);
            opening.Orientation = 180;
            string file = Path.GetTempFileName();
            form.SaveProject(file);

            MainForm other = TestGlobals.NewWindow();
            Assert.True(other.OpenProject(file));
            GeometryDataSet read = other.GeoData;
            Assert.Equal("NorriRio - Haus Berger", other.Text);
            Assert.Equal(new System.DateTime(2024, 3, 1), read.Projects[0].IssueDate);
            Assert.True(read.Projects[0].IsCityNull());
            Assert.Equal("Wall", read.Areas[0].GeoPropertiesRow.BuildingPartsRow.Name);
            Assert.Equal("0.35", read.Openings[0].AreasRow.UValue);
            Assert.Equal(180.0, read.Openings[0].Orientation);
            Assert.Same(read.BuildingParts[0], read.Openings[0].GeoPropertiesRow.BuildingPartsRow);
            Assert.Equal(part.BuildingPartID, read.Areas[0].GeoPropertiesRow.BuildingPartID);
            File.Delete(file);
        }

        [Fact]
        public void MissingOrUnreadableFileLeavesTheOpenProject()
        {
            MainForm form = TestGlobals.NewWindow();
            form.NewProject();
            GeometryDataSet before = form.GeoData;
            string bad = Path.GetTempFileName();
            File.WriteAllText(bad, "no project <");
            Assert.False(form.OpenCommandLine(new[] { bad + ".missing" }));
            Assert.False(form.OpenCommandLine(new[] { bad }));
            Assert.Same(before, form.GeoData);
            Assert.Equal("NorriRio - New project", form.Text);
            File.Delete(bad);
        }
    }
}
