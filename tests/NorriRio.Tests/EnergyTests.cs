/*
 * Tests of the energy project's export, default U-values, shading dialog and project settings
 * form. Each test builds a fresh EnergyProject and drives it through its Ecotech member. A Dialogs
 * object answers the modal windows a call opens: its timer fills named boxes or presses buttons
 * while the call blocks on the test thread. Reflection reaches the settings form's private save
 * and load methods.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using GeometryDB;
using TORRODOR.BelriVan;
using Xunit;

namespace NorriRio.Tests
{
    public class EnergyTests
    {
        [Fact]
        public void ExportWritesTheProjectAsABelriVanDocument()
        {
            EnergyProject project = new EnergyProject();
            // GetTempFileName creates an empty file, which the export then overwrites; the same
            // name is reused for the whole-project export below.
            string file = Path.GetTempFileName();
            Assert.True(project.Ecotech.WriteEcotechProjectXML(file, false));
            BelriVan document = new BelriVanFactory().LoadBelriVanFromFile(file);
            // Single throws unless the document holds exactly one geometry, so this also checks
            // that the export produces no extra geometries.
            ECTGeometryArea[] areas = document.ECTGeometries.Single().ECTGeometryAreas;
            Assert.Equal(3, areas.Length);
            Assert.Equal("C1", areas[0].ECTConstructionUniqueID);
            // The last argument is a precision of three decimal places, so small rounding in the
            // stored area still passes.
            Assert.Equal(30.0f, areas[0].BruttoArea[0].Area, 3);
            // Array equality compares element by element, so the order of the area's windows and
            // doors matters, not just which ones they are.
            Assert.Equal(new[] { "W1", "OPENING-2" }, areas[0].WindowsDoors.Select(w => w.ECTWindowDoorUniqueID).ToArray());
            Assert.Equal(1.1f, document.FindECTWindowDoor("OPENING-2").Addons.Physics.u);
            // Only the product of width and height is checked, to three places, so the body may
            // split the area of 1.0 in any way.
            Assert.Equal(1.0f, document.FindECTWindowDoor("OPENING-2").Addons.Body.Width * document.FindECTWindowDoor("OPENING-2").Addons.Body.Height, 3);
            // Construction is read only after this call, which resolves the areas' unique IDs into
            // the objects they link.
            document.SetReferences();
            Assert.Equal(ENUMConstructionType.ROOF, areas[1].Construction.CounstructionType);
            // The side file has the export's name with its extension changed.
            Assert.True(File.Exists(Path.ChangeExtension(file, ".norririo")));

            // The whole project joins the equipment and the settings around it, which are loaded
            // when they are not yet.
            project.Ecotech.lECTEPBD2011HWKB = null;
            Assert.True(project.Ecotech.WriteEcotechProjectXML(file));
            XmlDocument whole = new XmlDocument();
            whole.Load(file);
            // The root element tells the whole-project wrapper apart from the bare BelriVan
            // document written above.
            Assert.Equal("ECTEPBDProject", whole.DocumentElement.Name);
            Assert.NotNull(whole.SelectSingleNode("/ECTEPBDProject/ECTAnlage"));
            Assert.NotNull(whole.SelectSingleNode("/ECTEPBDProject/BelriVan/ECTGeometries"));
        }

        [Fact]
        public void DefaultUValuesFollowTheCountry()
        {
            EnergyProject austria = new EnergyProject();
            GeometryDataSet.ProjectsRow project = austria.Geo.Projects[0];
            project.BuildingYear = "1975";
            project.Provision = "Wohnbauförderung";
            project.ConstructionType = "normal";
            project.BuildingType = "Einfamilienhaus";
            project.Province = "Wien";
            austria.Ecotech.AssignDefaultUValues(austria.Geo);
            // The rule of the calculator stand-in: base value x 2.0 (before 1980) x 0.9 (funding).
            Assert.Equal("0.36", austria.Area(1).UValue);
            // By the rule above, 0.36 / (2.0 × 0.9) = 0.2 and 0.72 / 1.8 = 0.4, so the two areas
            // start from different base values.
            Assert.Equal("0.72", austria.Area(2).UValue);
            Assert.Equal("0.3", austria.Area(0).UValue);
            // 2.52 / 1.8 = 1.4 for the opening.
            Assert.Equal("2.52", austria.Opening(1).UValue);
            Assert.Equal("0.6", austria.Opening(1).GValue);
            Assert.Equal("0.7", austria.Opening(1).GlassFactor);

            // This project is built with a country name and gets no building year or funding, so
            // none of the factors above appear in its values.
            EnergyProject germany = new EnergyProject("Germany");
            germany.Ecotech.AssignDefaultUValues(germany.Geo);
            Assert.Equal("0.2", germany.Area(1).UValue);
            Assert.Equal("0.28", germany.Area(2).UValue);
            Assert.Equal("1.3", germany.Opening(1).UValue);
        }

        [Fact]
        public void ShadingIsStoredOnTheChosenOpenings()
        {
            EnergyProject project = new EnergyProject();
            List<GeometryDataSet.OpeningsRow> openings = project.Geo.Openings.ToList();
            // Dialogs finds controls by Name, so these strings are the names of the dialog's
            // boxes; Fill then clicks the control named "ok".
            using (new Dialogs(Dialogs.Fill("Horizon angle [°]", "15", "F_s winter", "0.8")))
                Assert.True(project.Ecotech.ShowShadowDialog(openings));
            // Assert.All shows the one dialog wrote its horizon angle into every opening in the
            // list.
            Assert.All(openings, o => Assert.Contains("<HorizontalAngel>15</HorizontalAngel>", o.ShadowSettings));
            Assert.Contains("<DirectInput_F_s_Winter>0.8</DirectInput_F_s_Winter>", openings[0].ShadowSettings);

            // Openings that face different ways: the user declines to shade them alike.
            openings[1].Orientation = 90;
            // Press clicks the button whose name or text is "No".
            using (new Dialogs(Dialogs.Press("No")))
                Assert.False(project.Ecotech.ShowShadowDialog(openings));
        }

        private static T Control<T>(Form form, string name) where T : Control
        {
            // Find returns null when no control matches, so the cast passes and the failure shows
            // up as a NullReferenceException at the caller.
            return (T)Dialogs.Find(form, c => c.Name == name);
        }

        [Fact]
        public void ProjectSettingsFormFillsSavesAndLoadsDefaultsAndWritesTheProject()
        {
            EnergyProject project = new EnergyProject();
            OIBSettings form = new OIBSettings(project.Ecotech);
            Assert.Equal(9, Control<ComboBox>(form, "cbProvince").Items.Count);
            Assert.Equal("Austria", project.Geo.Projects[0].Country);

            // The cadastral lookup wants a ZIP first; then it takes the values looked up.
            using (Dialogs dialogs = new Dialogs(Dialogs.Press("OK")))
            {
                // With no ZIP code a message appears; Unanswered dropping to 0 proves it was shown
                // and answered.
                Dialogs.Click(form, "btChooseKG");
                Assert.Equal(0, dialogs.Unanswered);
            }
            Control<TextBox>(form, "tbZipCode").Text = "1010";
            using (new Dialogs(Dialogs.Fill("Cadastral number", "01004", "Cadastral district", "Innere Stadt", "Sea height [m]", "171")))
                Dialogs.Click(form, "btChooseKG");
            Assert.Equal("Innere Stadt", Control<TextBox>(form, "tbCadastralDistrict").Text);
            Assert.Equal("171", Control<TextBox>(form, "tbSeaHeight").Text);

            // Defaults saved to an .epd document load into another form.
            Control<TextBox>(form, "tbStreet").Text = "Ringstrasse";
            Control<ComboBox>(form, "cbProvince").Text = "Wien";
            // The ampersand and angle brackets check that the .epd text escapes and restores XML
            // special characters.
            Control<TextBox>(form, "tbUserCompany").Text = "Bau & <Partner>";
            string epd = (string)typeof(OIBSettings).GetMethod("SaveDataToXML", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, null);
            OIBSettings other = new OIBSettings(project.Ecotech);
            // Loading shows a message box, which the OK handler closes.
            using (new Dialogs(Dialogs.Press("OK")))
                typeof(OIBSettings).GetMethod("LoadFromXML", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(other, new object[] { epd });
            Assert.Equal("Wien", Control<ComboBox>(other, "cbProvince").Text);
            Assert.Equal("Innere Stadt", Control<TextBox>(other, "tbCadastralDistrict").Text);
            Assert.Equal("Bau & <Partner>", Control<TextBox>(other, "tbUserCompany").Text);

            // OK writes the project row and the program's defaults.
            using (new Dialogs(f => Dialogs.Click(f, "btOK")))
                Assert.Equal(DialogResult.OK, form.ShowDialog());
            Assert.Equal("Ringstrasse", project.Geo.Projects[0].Street);
            Assert.Equal("01004", project.Geo.Projects[0].CadastralNumber);
            Assert.Contains("<App_DefaultU_LU_Province>Wien</App_DefaultU_LU_Province>", File.ReadAllText(project.Globals.AppDataPath + "settings.xml"));
            Assert.Contains("<Strasse>Ringstrasse</Strasse>", project.Geo.Projects[0].energySettings);
        }
    }
}
