/*
 * Exercises the catalogue interface against a small catalogue written to a fresh temporary folder
 * for each test: parts.xml with two materials, two windows or doors and two constructions, a stray
 * notes.xml, and three item files under type-named folders. Each test calls one of the interface's
 * Show…Catalogue methods through WithDialog. WithDialog answers the modal list dialog from a
 * Windows Forms timer by reading its entries, optionally setting the thickness box, and clicking
 * ok or cancel. The tests then check which entries were listed and what came back, either as
 * returned text or through the ref arguments. The constructor has to run before each test and
 * Dispose after it, as xUnit does, because the folder is created and deleted there.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TORRODOR.BelriVan;
using TORRODOR.ECTBuildingpartsGUI;
using TORRODOR.ECTCatalogueGBRInterface;
using Xunit;
using CatalogueItemType = TORRODOR.ECTCatalogueGBRInterface.ECTCatalogueGBRInterface.enum_CatalogueItemType;

// The dialogs are driven on the test thread's message loop, one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ECTCatalogueGBRInterface.Tests
{
    public class CatalogueTests : IDisposable
    {
        /// <summary>
        /// A new folder name per instance; xUnit builds one instance per test, so no two tests
        /// share or delete each other's folder.
        /// </summary>
        private readonly string _catalogue = Path.Combine(Path.GetTempPath(), "catalogue-" + Guid.NewGuid().ToString("N"));
        private readonly TORRODOR.ECTCatalogueGBRInterface.ECTCatalogueGBRInterface _interface = new TORRODOR.ECTCatalogueGBRInterface.ECTCatalogueGBRInterface();

        public CatalogueTests()
        {
            Directory.CreateDirectory(_catalogue);
            // The cross-references in this catalogue drive the assertions below: door W2 names M2
            // as its frame material, and wall C1 has two layers pointing at M1 and M2, while roof
            // C2 and window W1 are there to be filtered out.
            File.WriteAllText(Path.Combine(_catalogue, "parts.xml"), @"<BelriVan>
  <ECTMaterials>
    <Item><Name>Brick</Name><UniqueID>M1</UniqueID><Addons><Types><Item>BRICK</Item></Types></Addons></Item>
    <Item><Name>Wool</Name><UniqueID>M2</UniqueID><Addons><Types><Item>ISOLATION</Item></Types></Addons></Item>
  </ECTMaterials>
  <ECTWindowDoors>
    <Item><WindowDoorType>EXTERNALWINDOW</WindowDoorType><Name>Window</Name><UniqueID>W1</UniqueID></Item>
    <Item><WindowDoorType>EXTERNALDOOR</WindowDoorType><Name>Door</Name><UniqueID>W2</UniqueID><Addons><Body><FrameMaterialUniqueID>M2</FrameMaterialUniqueID></Body></Addons></Item>
  </ECTWindowDoors>
  <ECTConstructions>
    <Item><CounstructionType>EXTERNAL_WALL</CounstructionType><Name>Wall</Name><UniqueID>C1</UniqueID><Addons><Layers>
      <Item><Materials><Item><MaterialUniqueID>M1</MaterialUniqueID></Item></Materials></Item>
      <Item><Materials><Item><MaterialUniqueID>M2</MaterialUniqueID></Item></Materials></Item>
    </Layers></Addons></Item>
    <Item><CounstructionType>ROOF</CounstructionType><Name>Roof</Name><UniqueID>C2</UniqueID></Item>
  </ECTConstructions>
  <SchemaVersion>SchemaVersion_36</SchemaVersion>
</BelriVan>");
            // An .xml file that is not a catalogue lies beside parts.xml, so the tests also run
            // with such a file in the folder.
            File.WriteAllText(Path.Combine(_catalogue, "notes.xml"), "not a catalogue");
            // Each item file sits in a folder named after its item type and holds its own relative
            // path as its text, which the HVAC test matches against the returned value.
            foreach (string item in new[] { "Waermepumpe_2011/Heat pump A.txt", "Heizkessel_2011/Boiler B.txt", "Photovoltaic_2011/PV roof.txt" })
            {
                Directory.CreateDirectory(Path.Combine(_catalogue, Path.GetDirectoryName(item)));
                File.WriteAllText(Path.Combine(_catalogue, item), "item " + item);
            }
        }

        public void Dispose()
        {
            // Recursive, because the folder holds subfolders as well as files.
            Directory.Delete(_catalogue, true);
        }

        /// <summary>
        /// Runs show while a timer answers the catalogue dialog it opens: the listed entries are
        /// handed to answer, which returns the entry to choose (or null to cancel) and may set the
        /// thickness box.
        /// </summary>
        private static T WithDialog<T>(Func<T> show, Func<string[], NumericUpDown, string> answer)
        {
            // A Windows Forms timer ticks on this thread's message loop, so it still fires while
            // show is blocked inside the modal dialog's loop; 50 ms is only the polling rate.
            Timer timer = new Timer { Interval = 50 };
            timer.Tick += delegate
            {
                Form dialog = Application.OpenForms.OfType<CatalogueListDialog>().FirstOrDefault();
                // Ticks that come before the dialog opens do nothing, and the timer keeps polling.
                if (dialog == null)
                    return;
                // Stopped before answering so that a tick arriving while the dialog closes cannot
                // answer it a second time; only the first dialog opened is answered.
                timer.Stop();
                ListBox list = (ListBox)dialog.Controls.Find("entries", true)[0];
                NumericUpDown thickness = (NumericUpDown)dialog.Controls.Find("thickness", true).FirstOrDefault();
                // The thickness box counts as absent when it is not found or has no parent, so
                // answer gets null for dialogs that do not show it.
                string choice = answer(list.Items.Cast<string>().ToArray(), thickness != null && thickness.Parent != null ? thickness : null);
                // A null choice leaves the selection alone, and cancel is clicked instead of ok.
                if (choice != null)
                    list.SelectedItem = choice;
                ((Button)dialog.Controls.Find(choice != null ? "ok" : "cancel", true)[0]).PerformClick();
            };
            timer.Start();
            try
            {
                return show();
            }
            finally
            {
                // Disposed even when show throws, so no stray tick can answer a dialog opened by a
                // later test.
                timer.Dispose();
            }
        }

        [Fact]
        public void BuildingPartCatalogueSkipsFilterElementZeroAndReturnsTheChosenPart()
        {
            ENUMConstructionType[] constructions = { ENUMConstructionType.ROOF, ENUMConstructionType.EXTERNAL_WALL };
            ENUMWindowDoorType[] windowDoors = { ENUMWindowDoorType.EXTERNALWINDOW, ENUMWindowDoorType.EXTERNALDOOR };
            string[] listed = null;
            // Element 0 of each filter (ROOF, EXTERNALWINDOW) is expected to be skipped, so only
            // Wall (EXTERNAL_WALL) and Door (EXTERNALDOOR) are listed. Choosing Door returns a
            // document with W2, no constructions, and its frame material M2.
            string part = WithDialog(() => _interface.ShowBTCatalogue(_catalogue, "", ref constructions, ref windowDoors), (entries, thickness) => { listed = entries; return "Door"; });
            Assert.Equal(new[] { "Wall", "Door" }, listed);
            BelriVan document = BelriVan.Deserialize(part);
            Assert.Equal("W2", document.ECTWindowDoors.Single().UniqueID);
            Assert.Null(document.ECTConstructions);
            Assert.Equal("M2", document.ECTMaterials.Single().UniqueID);

            // The chosen wall comes with the materials of its layers, and links to them.
            document = BelriVan.Deserialize(WithDialog(() => _interface.ShowBTCatalogue(_catalogue, "", ref constructions, ref windowDoors), (entries, thickness) => "Wall"));
            // SetReferences links each layer's MaterialUniqueID to its material, so M1 resolves to
            // Brick and M2 to Wool.
            document.SetReferences();
            ECTConstructionAddonsLayer[] layers = document.ECTConstructions.Single().Addons.Layers;
            Assert.Equal(new[] { "Brick", "Wool" }, layers.Select(l => l.Materials[0].Material.Name).ToArray());
            Assert.Equal(2, document.ECTMaterials.Length);

            ENUMConstructionType[] none = { ENUMConstructionType.EXTERNAL_WALL, ENUMConstructionType.INTERNAL_WALL };
            ENUMWindowDoorType[] noDoors = { ENUMWindowDoorType.EXTERNALDOOR, ENUMWindowDoorType.INTERNALDOOR };
            // Once element 0 is dropped, only INTERNAL_WALL and INTERNALDOOR remain, and the
            // catalogue has neither, so the list is empty and cancelling returns null.
            Assert.Null(WithDialog(() => _interface.ShowBTCatalogue(_catalogue, "", ref none, ref noDoors), (entries, thickness) => { listed = entries; return null; }));
            Assert.Empty(listed);
        }

        [Fact]
        public void MaterialCatalogueHandsBackTheMaterialAndItsThickness()
        {
            ENUMConstructionType[] constructions = null;
            ENUMWindowDoorType[] windowDoors = null;
            // Element 0 is skipped, and the repeated BRICK collapses.
            ECTMaterialAddonsMaterialType[] materials = { ECTMaterialAddonsMaterialType.ISOLATION, ECTMaterialAddonsMaterialType.BRICK, ECTMaterialAddonsMaterialType.BRICK };
            string document = null;
            float thickness = 0;
            decimal preset = 0;
            string[] listed = null;
            // The returned value is null. The chosen material arrives through the document ref and
            // the box value through thickness, and the box starts from the 0.25 passed in.
            Assert.Null(WithDialog(() => _interface.ShowBSCatalogue(_catalogue, "", ref constructions, ref windowDoors, ref materials, ref document, ref thickness, 0.25f, true),
                (entries, box) => { listed = entries; preset = box.Value; box.Value = 0.3M; return "Brick"; }));
            Assert.Equal(new[] { "Brick" }, listed);
            Assert.Equal(0.25M, preset);
            Assert.Equal("M1", BelriVan.Deserialize(document).ECTMaterials.Single().UniqueID);
            Assert.Equal(0.3f, thickness);

            // Cancel leaves both; without the thickness box every material is listed.
            ECTMaterialAddonsMaterialType[] all = null;
            // With a null filter and false as the last argument, the dialog shows no thickness box
            // and lists every material; cancelling keeps the 0.3 thickness from the first call.
            WithDialog(() => _interface.ShowBSCatalogue(_catalogue, "", ref constructions, ref windowDoors, ref all, ref document, ref thickness, 0.1f, false),
                (entries, box) => { listed = entries; Assert.Null(box); return null; });
            Assert.Equal(new[] { "Brick", "Wool" }, listed);
            Assert.Equal(0.3f, thickness);
        }

        [Fact]
        public void DuplicateBuildingPartFilterValueIsRefused()
        {
            ENUMConstructionType[] constructions = { ENUMConstructionType.ROOF, ENUMConstructionType.ROOF, ENUMConstructionType.ROOF };
            ENUMWindowDoorType[] windowDoors = null;
            // Skipping element 0 still leaves ROOF twice, which the test expects to be refused
            // with ArgumentException.
            Assert.Throws<ArgumentException>(() => _interface.ShowBTCatalogue(_catalogue, "", ref constructions, ref windowDoors));
        }

        [Fact]
        public void HvacCatalogueListsTheItemsOfTheGivenTypes()
        {
            CatalogueItemType[] types = { CatalogueItemType.Waermepumpe_2011, CatalogueItemType.Photovoltaic_2011 };
            string[] listed = null;
            // Unlike the building-part filters, element 0 (Waermepumpe_2011) is listed here too;
            // the Heizkessel_2011 item is left out because its type is not given.
            string item = WithDialog(() => _interface.ShowHVACCatalogue(_catalogue, ref types, new System.Windows.Controls.ContentControl(), true),
                (entries, thickness) => { listed = entries; return entries[1]; });
            Assert.Equal(new[] { "Waermepumpe_2011: Heat pump A", "Photovoltaic_2011: PV roof" }, listed);
            // Choosing an item returns the text of its file.
            Assert.Equal("item Photovoltaic_2011/PV roof.txt", item);
        }
    }
}
