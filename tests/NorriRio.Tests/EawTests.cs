/*
 * Checks the energy certificate side of a project. Addressed gives EnergyProject an address and
 * U-values, while Picture and Figure run the calculation and read its result picture and named
 * figures; these are compared with values worked out from EnergyProject's geometry. Other tests
 * cover projects too incomplete to calculate, printing, the certificate and project-data dialogs,
 * and how stored settings follow the project row.
 */
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using GeometryDB;
using Xunit;

namespace NorriRio.Tests
{
    public class EawTests
    {
        /// <summary>
        /// The project of EnergyProject with an address at 400 m, the roof at U 0.2 and the floor
        /// at U 0.4, its settings brought up to date as the project settings form does.
        /// </summary>
        private static EnergyProject Addressed()
        {
            EnergyProject project = new EnergyProject();
            GeometryDataSet.ProjectsRow row = project.Geo.Projects[0];
            row.Street = "Hauptstrasse";
            row.HouseNumber = "7";
            row.ZIP = "6020";
            row.City = "Innsbruck";
            row.SeaHeight = "400";
            // Areas 1 and 2 are the roof and the floor, which EnergyProject leaves without parts.
            project.Area(1).UValue = "0.2";
            project.Area(2).UValue = "0.4";
            project.Ecotech.UpdateECTSettings();
            return project;
        }

        private static double Figure(EnergyProject project, string name)
        {
            // Reads the named child of the result document's root, parsed with the invariant
            // culture so a decimal point is read the same under any locale.
            return double.Parse(project.Globals.EcoEAWResult.DocumentElement[name].InnerText, CultureInfo.InvariantCulture);
        }

        private static Bitmap Picture(EnergyProject project)
        {
            project.Ecotech.InitEAWGUI(false, true);
            // Picture calls InitEAWGUI every time, and the test below relies on this to pick up a
            // changed U-value.
            return project.Ecotech.GetEAWResultPicture(400, 250, true, false, true);
        }

        [Fact]
        public void ResultPictureShowsFiguresCalculatedFromTheProject()
        {
            EnergyProject project = Addressed();
            Bitmap label = Picture(project);
            // A request for 400 × 250 comes back 4 pixels smaller in each direction.
            Assert.Equal(new Size(396, 246), label.Size);
            // Wall 30 m² less its window (1.23 x 1.48 m, U 1.3) and opening (1 m², U 1.1) at 0.3,
            // roof 80 m² at 0.2, floor 80 m² at 0.4.
            double ht = 0.3 * (30 - 1.23 * 1.48 - 1) + 1.3 * 1.23 * 1.48 + 1.1 + 0.2 * 80 + 0.4 * 80;
            // Worked out, this is 0.3 × 27.18 + 2.37 + 1.1 + 16 + 32 ≈ 59.62.
            Assert.Equal(ht, Figure(project, "HT"), 2);
            Assert.Equal(80, Figure(project, "BGF"), 3);
            Assert.Equal(-13, Figure(project, "theta_ne"), 3);
            // The Heizlast figure is asserted to equal HT times 33, to one decimal.
            Assert.Equal(ht * 33, Figure(project, "Heizlast"), 1);

            project.Area(1).UValue = "0.3";
            Bitmap changed = Picture(project);
            // Raising the 80 m² roof from U 0.2 to 0.3 adds 0.1 × 80 = 8 to HT, and the picture's
            // PNG bytes change with it.
            Assert.Equal(ht + 8, Figure(project, "HT"), 2);
            Assert.NotEqual(Pixels(label), Pixels(changed));
        }

        private static string Pixels(Bitmap bitmap)
        {
            // Encodes the PNG bytes as text so that two pictures compare as strings.
            using (MemoryStream stream = new MemoryStream())
            {
                bitmap.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
                return System.Convert.ToBase64String(stream.ToArray());
            }
        }

        [Fact]
        public void ProjectWithoutAreasOrAddressGetsTheUnfinishedPicture()
        {
            MainForm window = TestGlobals.NewWindow();
            window.NewProject();
            // This address has no house number, and the new project has no areas.
            window.GeoData.Projects[0].Street = "Hauptstrasse";
            window.GeoData.Projects[0].ZIP = "6020";
            window.GeoData.Projects[0].City = "Innsbruck";
            window.Ecotech.UpdateECTSettings();
            window.Ecotech.InitEAWGUI(false, true);
            Bitmap noAreas = window.Ecotech.GetEAWResultPicture(300, 200, true, false, true);
            // Although 300 × 200 is asked for, the picture comes back at 400 × 250, and at (200,
            // 30) it differs from the EAWUnfinished resource.
            Assert.Equal(new Size(400, 250), noAreas.Size);
            Assert.NotEqual(Resources().GetPixel(200, 30), noAreas.GetPixel(200, 30));
            Assert.False(window.Ecotech.PrintEAW(Path.GetTempFileName(), true));

            EnergyProject unaddressed = new EnergyProject();
            Assert.False(unaddressed.Ecotech.CheckProjectDataStatus(false));
            // Without an address, the data check fails, the picture matches the EAWUnfinished
            // resource at (200, 30), and no result is stored.
            Assert.Equal(Resources().GetPixel(200, 30), unaddressed.Ecotech.GetEAWResultPicture(300, 200, true, false, true).GetPixel(200, 30));
            Assert.Null(unaddressed.Globals.EcoEAWResult);
            // Stored settings that are no XML can't be loaded.
            unaddressed.Geo.Projects[0].energySettings = "no settings";
            unaddressed.Ecotech.lECTEPBD2011HWKB = null;
            Assert.False(unaddressed.Ecotech.CheckProjectDataStatus(false));
        }

        private static Bitmap Resources()
        {
            return (Bitmap)NorriRio.Properties.Resources.ResourceManager.GetObject("EAWUnfinished");
        }

        [Fact]
        public void PrintWritesTheProjectDataAndFigures()
        {
            EnergyProject project = Addressed();
            string file = Path.GetTempFileName();
            project.Ecotech.InitEAWGUI(false, true);
            // PrintEAW returns true once InitEAWGUI has set up an addressed project with areas.
            Assert.True(project.Ecotech.PrintEAW(file, true));
            string printed = File.ReadAllText(file);
            Assert.Contains(project.Geo.Projects[0].ProjectName, printed);
            Assert.Contains("Hauptstrasse 7", printed);
            Assert.Contains("6020 Innsbruck", printed);
            Assert.Contains("Floor area [m²]: 80", printed);
        }

        [Fact]
        public void CertificateDialogOKStoresTheEquipmentAndSettings()
        {
            EnergyProject project = Addressed();
            string pellets = "<ECTAnlage><Heizung><Energietraeger>Pellets</Energietraeger></Heizung></ECTAnlage>";
            project.Ecotech.InitEAWGUI(false, true);
            // The handler sets the equipment XML in the open dialog before pressing Cancel, so the
            // check below shows that Cancel discards it.
            using (new Dialogs(f => { project.Ecotech.eawGUI.AnlageXMLStr = pellets; Dialogs.Click(f, "btCancel"); }))
                Assert.Equal(DialogResult.Cancel, project.Ecotech.ShowEAWDialog(true));
            Assert.DoesNotContain("Pellets", project.Geo.Projects[0].energyEquipment);
            // OK disposes the dialog in its click handler, so under Mono it reports Cancel.
            using (new Dialogs(f => { project.Ecotech.eawGUI.AnlageXMLStr = pellets; Dialogs.Click(f, "btOK"); }))
                project.Ecotech.ShowEAWDialog(true);
            Assert.Equal(pellets, project.Geo.Projects[0].energyEquipment);
            // OK also writes the project data and the calculation data into energySettings.
            Assert.Contains("<ProjectData><Name>" + project.Geo.Projects[0].ProjectName + "</Name><Strasse>Hauptstrasse</Strasse>", project.Geo.Projects[0].energySettings);
            Assert.Contains("<CalcData><theta_i>20</theta_i>", project.Geo.Projects[0].energySettings);

            // A dialog opened before the calculation panel exists makes it.
            project.Ecotech.eawGUI = null;
            using (new Dialogs(f => f.Close()))
                Assert.Equal(DialogResult.Cancel, new eawGUIDlg(project.Ecotech).OpenDialog());
        }

        [Fact]
        public void ProjectDataDialogAndSettingsFollowTheProjectRow()
        {
            EnergyProject project = new EnergyProject();
            Assert.False(project.Ecotech.CheckProjectDataStatus(false));
            // Fill writes each named box and then clicks ok, so the dialog returns OK.
            using (new Dialogs(Dialogs.Fill("Name", "Haus Nord", "Street", "Nordweg", "ZIP", "4020", "City", "Linz", "Building year", "1995", "Construction type", "normal", "Province", "Oberösterreich", "Provision", "keine", "Building type", "Einfamilienhaus")))
                Assert.Equal(DialogResult.OK, project.Ecotech.OIBSettings(project.Geo));
            GeometryDataSet.ProjectsRow row = project.Geo.Projects[0];
            Assert.Equal("Haus Nord", row.ProjectName);
            Assert.Equal("Linz", row.City);
            Assert.Equal("1995", row.BuildingYear);
            Assert.Contains("<Ort>Linz</Ort>", row.energySettings);
            Assert.True(project.Ecotech.CheckProjectDataStatus(false));
            // The default U-values follow the data: the roof at 0.2 x 1.4 (1980-1999).
            Assert.Equal("0.28", project.Area(1).UValue);

            row.City = "Wels";
            // After the row changes, UpdateECTSettings rewrites the stored settings.
            project.Ecotech.UpdateECTSettings();
            Assert.Contains("<Ort>Wels</Ort>", row.energySettings);
            project.Ecotech.ChangeProjectName("Haus Süd");
            Assert.Equal("Haus Süd", project.Ecotech.lECTEPBD2011HWKB.ProjectData.Name);

            Assert.False(project.Ecotech.IsEcotechInstalled());
            // Ecotech is not installed here, and the version check must still return without
            // throwing.
            project.Ecotech.CheckEcotechVersion();
        }
    }
}
