/*
 * Drives the building-part catalogue of an EnergyProject window the way a user would. Parts finds
 * the list box of catalogue leaves, Select sets its selection by part ID, and Press clicks a
 * main-window button while Dialogs answers the modal dialogs it opens. Each test then checks that
 * listing, showing, deleting, editing, copying, creating, saving and assigning parts reach both
 * the project's BuildingParts rows and the part files on disk.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using GeometryDB;
using TORRODOR.ECTBuildingpartsGUI;
using TORRODOR.ECTCatalogueCntrl;
using Xunit;

namespace NorriRio.Tests
{
    public class CatalogueTests
    {
        private static ListBox Parts(EnergyProject project)
        {
            return (ListBox)Dialogs.Find(project.Ecotech.BTCatalogueCntrl, c => c.Name == "parts");
        }

        private static string PartFile(EnergyProject project, string uid)
        {
            // A leaf's PrimKeyCondition is its part file's path. The match is by file name without
            // extension, so the ID C1 matches a file named C1 with any extension, and a part that
            // is not listed gives null.
            return Parts(project).Items.Cast<BTCatalogueLeaf>().Select(l => l.PrimKeyCondition.ToString()).SingleOrDefault(f => Path.GetFileNameWithoutExtension(f) == uid);
        }

        private static void Select(EnergyProject project, string uid)
        {
            ListBox parts = Parts(project);
            // Single throws when no leaf, or more than one, has that ID, so a test fails at once
            // if the part is not listed.
            parts.SelectedItem = parts.Items.Cast<BTCatalogueLeaf>().Single(l => Path.GetFileNameWithoutExtension(l.PrimKeyCondition.ToString()) == uid);
        }

        private static void Press(EnergyProject project, string button, params System.Action<Form>[] answers)
        {
            using (Dialogs dialogs = new Dialogs(answers))
            {
                Dialogs.Click(project.Window, button);
                // Every queued answer must have been used: a dialog that never opened leaves a
                // handler in the queue and fails the test.
                Assert.Equal(0, dialogs.Unanswered);
            }
        }

        [Fact]
        public void SelectingShowsThePartAndDeletingRefusesAUsedOne()
        {
            EnergyProject project = new EnergyProject();
            // These are the three parts of EnergyProject, sorted by their display text.
            Assert.Equal(new[] { "Roof", "Wall", "Window" }, Parts(project).Items.Cast<BTCatalogueLeaf>().Select(l => l.ToString()).OrderBy(s => s).ToArray());
            Select(project, "C2");
            Assert.Contains("Roof", Dialogs.Find(project.Ecotech.BtCatalogueInfoCntrl, c => c.Name == "info").Text);

            Select(project, "C1");
            // C1 is the wall's part, so deleting it opens one message, answered OK, and both its
            // row and its file stay.
            Press(project, "delete", Dialogs.Press("OK"));
            Assert.NotNull(project.PartRow("C1"));
            Assert.True(File.Exists(PartFile(project, "C1")));

            string roof = PartFile(project, "C2");
            Select(project, "C2");
            // The roof part C2 is used by no area, so it is deleted with no dialog, and the row,
            // the file and the list entry all go.
            Press(project, "delete");
            Assert.Null(project.PartRow("C2"));
            Assert.False(File.Exists(roof));
            Assert.Null(PartFile(project, "C2"));

            // A session restarted as KillECTSession says lists the project's parts again; without
            // a project the list drops them.
            project.Ecotech.KillECTSession();
            project.Ecotech.InitECTSession();
            project.Ecotech.ExportBuildingPartsXMLToDirectory(true);
            Assert.NotNull(PartFile(project, "C1"));
            project.Ecotech.GeoData = null;
            Assert.Null(PartFile(project, "C1"));
        }

        [Fact]
        public void ChangingACopyingAndANewPartReachTheProject()
        {
            EnergyProject project = new EnergyProject();
            // Changing the wall part's U-value updates the area that uses it.
            Select(project, "C1");
            // The edit dialog's U-value box gets 0.22. Area 0 is the wall that uses C1, so its
            // U-value follows the part.
            Press(project, "edit", Dialogs.Fill("U-value [W/m²K]", "0.22"));
            Assert.Equal("0.22", project.Area(0).UValue);
            Assert.Contains("<u>0.22</u>", project.PartRow("C1").XML);

            // A part file the project does not hold yet is imported by copying it.
            string folder = Path.GetDirectoryName(PartFile(project, "C1"));
            // The new file goes into the folder of C1's file, which RefreshCatalogue then reads
            // again so that C9 can be selected.
            File.WriteAllText(Path.Combine(folder, "C9.xml"), EnergyProject.Construction("C9", "Cellar ceiling", TORRODOR.BelriVan.ENUMConstructionType.INTERMEDIATE_FLOOR_NO_HEATFLOW, 0.4f, 2021));
            project.Ecotech.RefreshCatalogue();
            Select(project, "C9");
            Press(project, "copy");
            Assert.Equal("Cellar ceiling", project.PartRow("C9").Name);
            // Copying takes the part into the project without writing a second file beside it.
            Assert.False(File.Exists(Path.Combine(folder, "C9-copy.xml")));

            // A new part made in its dialog is added; Cancel adds nothing.
            int parts = project.Geo.BuildingParts.Count;
            // Counted before the cancelled dialog, so listed + 1 below also shows that Cancel
            // added no list entry.
            int listed = Parts(project).Items.Count;
            using (new Dialogs(Dialogs.Press("cancel")))
                project.Ecotech.NewECOBuildingPart(BuildingpartType.Window, System.IntPtr.Zero);
            Assert.Equal(parts, project.Geo.BuildingParts.Count);
            using (new Dialogs(Dialogs.Fill("Name", "Flat roof", "U-value [W/m²K]", "0.15")))
                project.Ecotech.NewECOBuildingPart(BuildingpartType.Roof, System.IntPtr.Zero);
            GeometryDataSet.BuildingPartsRow added = project.Geo.BuildingParts.Single(p => p.Name == "Flat roof");
            Assert.Equal("0.15", project.Ecotech.GetUValueFromEnergyParam(added.XML));
            Assert.Equal(PrimitiveType.ROOF, project.Ecotech.GetDragDropTypeFromXML(added.XML));
            Assert.Equal(listed + 1, Parts(project).Items.Count);
        }

        [Fact]
        public void SavingAPartMergesByIDAndDate()
        {
            EnergyProject project = new EnergyProject();
            // Newer: announced once, and it replaces the part in the model.
            using (Dialogs dialogs = new Dialogs(Dialogs.Press("OK")))
                project.Ecotech.SaveBuildingPartToDB(EnergyProject.Construction("C1", "Wall 2021", TORRODOR.BelriVan.ENUMConstructionType.EXTERNAL_WALL, 0.25f, 2021), false);
            Assert.Equal("Wall 2021", project.PartRow("C1").Name);
            Assert.Equal("0.25", project.Area(0).UValue);
            Assert.Equal("1", project.Geo.GetTagValue(project.PartRow("C1").Tags, GeoPropertyTags.EnergyPartUpdateAnnounced));

            // Older: announced, and the project keeps its version.
            using (Dialogs dialogs = new Dialogs(Dialogs.Press("OK")))
            {
                // 2019 is older than the project's 2020 roof: the dialog still opens and is
                // answered, but the row keeps the name Roof.
                project.Ecotech.SaveBuildingPartToDB(EnergyProject.Construction("C2", "Old roof", TORRODOR.BelriVan.ENUMConstructionType.ROOF, 0.9f, 2019), false);
                Assert.Equal(0, dialogs.Unanswered);
            }
            Assert.Equal("Roof", project.PartRow("C2").Name);

            // A still newer one replaces it again, now without announcement; one without a date
            // counts as the oldest.
            project.Ecotech.SaveBuildingPartToDB(EnergyProject.Construction("C1", "Wall 2022", TORRODOR.BelriVan.ENUMConstructionType.EXTERNAL_WALL, 0.2f, 2022), false);
            Assert.Equal("Wall 2022", project.PartRow("C1").Name);
            // Removing the DateChanged element leaves a part with the same ID and no date. The
            // call returns the row already held, unchanged.
            string undated = System.Text.RegularExpressions.Regex.Replace(EnergyProject.Construction("C2", "Undated roof", TORRODOR.BelriVan.ENUMConstructionType.ROOF, 0.5f, 2021), "<DateChanged>.*</DateChanged>", "");
            Assert.Same(project.PartRow("C2"), project.Ecotech.SaveBuildingPartToDB(undated, false));
            Assert.Equal("Roof", project.PartRow("C2").Name);

            // A new ID adds a row.
            project.Ecotech.SaveBuildingPartToDB(EnergyProject.WindowDoor("W7", "Door", 1.7f, 2022), false);
            Assert.Equal("Door", project.PartRow("W7").Name);
        }

        [Fact]
        public void AssigningAPartLinksTheAreaAndTakesItsUValue()
        {
            EnergyProject project = new EnergyProject();
            GeometryDataSet.AreasRow roof = project.Area(1);
            // Links area 1, the roof, to C2 by its row ID. The area then takes the part's name and
            // its U-value of 0.2, and C2 counts as used in the project.
            project.Ecotech.AddEnergyParam(roof, project.PartRow("C2").BuildingPartID);
            Assert.Same(project.PartRow("C2"), roof.GeoPropertiesRow.BuildingPartsRow);
            Assert.Equal("Roof", roof.EnergyParam1);
            Assert.Equal("0.2", roof.UValue);
            Assert.True(project.Ecotech.BuildingPartUIDUsedInProject("C2"));
        }
    }
}
