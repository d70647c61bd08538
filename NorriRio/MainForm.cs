/*
 * Keeps one open project and hands it to every part of the window. The constructor builds an
 * Ecotech object, the menus, the catalogue controls and the 3D viewer, and subscribes to Ecotech's
 * refresh event. NewProject, OpenProject and OpenCommandLine all end in SetProject, which shares
 * one GeometryDataSet among the window, Ecotech and the viewer. The Energy menu handlers then run
 * Ecotech jobs on that dataset, and the certificate jobs call InitEAWGUI first. OnLoad creates the
 * Connector, whose callback opens command lines on the UI thread, and OnFormClosed disposes it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using System.Windows.Media.Media3D;
using GeometryDB;
using TORRODOR.ECTBuildingpartsGUI;
using TORRODOR.ECTCatalogueCntrl;

namespace NorriRio
{
    /// <summary>
    /// NorriRio's main window: holds the open project, shows its building-parts catalogue and 3D
    /// view, offers the energy jobs, and serves the connector while it is shown.
    /// </summary>
    public class MainForm : Form
    {
        /// <summary>
        /// Created in OnLoad and disposed in OnFormClosed, so the connector is served only while
        /// the window is shown.
        /// </summary>
        private Connector _connector;
        private readonly GLGeoControl _viewer = new GLGeoControl { Dock = DockStyle.Fill };
        /// <summary>
        /// Set by the catalogue's BTSelected event and null until a part is picked, in which case
        /// AssignSelectedPart does nothing.
        /// </summary>
        private BTCatalogueLeaf _selectedPart;
        /// <summary>
        /// FixedPanel.Panel1 keeps the catalogue panel's width when the window is resized, so only
        /// the viewer panel grows or shrinks.
        /// </summary>
        private readonly SplitContainer _split = new SplitContainer { Dock = DockStyle.Fill, FixedPanel = FixedPanel.Panel1 };

        /// <summary>
        /// Set only through SetProject, so it must hold a project before the Energy menu handlers
        /// that read it run.
        /// </summary>
        public GeometryDataSet GeoData { get; private set; }
        public string ProjectFile { get; private set; }
        public GLGeoControl Viewer { get { return _viewer; } }
        public Ecotech Ecotech { get; private set; }

        private readonly Globals _globals;

        public MainForm(Globals globals)
        {
            _globals = globals;
            Ecotech = new Ecotech(globals, null);
            // Only DoRefreshEcoDB causes a refresh, and every other event kind is ignored.
            Ecotech.ecoBAEvent += (sender, e) => { if (e.Event == EcoDBEvent.DoRefreshEcoDB) RefreshProject(); };
            ClientSize = new Size(1024, 700);
            MainMenuStrip = new MenuStrip();
            ToolStripMenuItem file = new ToolStripMenuItem("&File");
            file.DropDownItems.Add("&Open...", null, delegate { OpenWithDialog(); });
            file.DropDownItems.Add("Save &as...", null, delegate { SaveWithDialog(); });
            file.DropDownItems.Add("E&xit", null, delegate { Close(); });
            MainMenuStrip.Items.Add(file);
            MainMenuStrip.Items.Add(ViewMenu());
            MainMenuStrip.Items.Add(EnergyMenu());
            // The catalogue controls are placed only when Ecotech supplies them; without them the
            // left panel stays empty and the Assign job never gets a selected part.
            if (Ecotech.BTCatalogueCntrl != null)
            {
                Ecotech.BTCatalogueCntrl.Dock = DockStyle.Fill;
                Ecotech.BTCatalogueCntrl.BTSelected += leaf => _selectedPart = leaf;
                Ecotech.BtCatalogueInfoCntrl.Dock = DockStyle.Bottom;
                Ecotech.BtCatalogueInfoCntrl.Height = 110;
                _split.Panel1.Controls.Add(Ecotech.BTCatalogueCntrl);
                // The bottom-docked info control is added after the fill-docked catalogue, so it
                // is laid out first and the catalogue fills the height that is left.
                _split.Panel1.Controls.Add(Ecotech.BtCatalogueInfoCntrl);
            }
            _split.Panel2.Controls.Add(_viewer);
            // The split is added before the menu strip for the same reason: the menu strip is laid
            // out first at the top and the split fills the rest.
            Controls.Add(_split);
            Controls.Add(MainMenuStrip);
        }

        private ToolStripMenuItem EnergyMenu()
        {
            ToolStripMenuItem energy = new ToolStripMenuItem("&Energy");
            ToolStripMenuItem newPart = new ToolStripMenuItem("&New building part");
            // Each loop pass captures its own type value, so every menu item creates a building
            // part of its own type.
            foreach (BuildingpartType type in Enum.GetValues(typeof(BuildingpartType)))
                newPart.DropDownItems.Add(type.ToString(), null, delegate { Ecotech.NewECOBuildingPart(type, Handle); });
            energy.DropDownItems.Add(newPart);
            energy.DropDownItems.Add("&Assign selected part...", null, delegate { AssignSelectedPart(); });
            energy.DropDownItems.Add("&Default U-values", null, delegate { Ecotech.AssignDefaultUValues(GeoData); RefreshProject(); });
            energy.DropDownItems.Add("&Project settings...", null, delegate
            {
                using (OIBSettings settings = new OIBSettings(Ecotech))
                    settings.ShowDialog(this);
            });
            energy.DropDownItems.Add("&Shading of openings...", null, delegate
            {
                // Only openings that are not deleted are offered, and the cast to OpeningsRow
                // holds because only Openings rows are in the list.
                List<DataRow> openings = RowChooser.Choose(this, "Openings", VisibleRows(GeoData.Openings), true);
                Ecotech.ShowShadowDialog(openings.Cast<GeometryDataSet.OpeningsRow>().ToList());
            });
            energy.DropDownItems.Add("&Export Ecotech project...", null, delegate
            {
                using (SaveFileDialog dlg = new SaveFileDialog { Filter = "Ecotech project|*.xml", DefaultExt = "xml" })
                {
                    // Nothing is written when the dialog is cancelled; a false return from
                    // WriteEcotechProjectXML shows the error.
                    if (dlg.ShowDialog(this) == DialogResult.OK && !Ecotech.WriteEcotechProjectXML(dlg.FileName))
                        MessageBox.Show(this, "The project could not be exported.", Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            });
            energy.DropDownItems.Add(new ToolStripSeparator());
            // The certificate jobs check the project data before they refresh the certificate
            // settings from the project row, so the window refreshes them first.
            energy.DropDownItems.Add("Energy &certificate...", null, delegate { Ecotech.InitEAWGUI(false, true); Ecotech.ShowEAWDialog(true); });
            energy.DropDownItems.Add("Certificate &result...", null, delegate { ShowEAWResult(); });
            energy.DropDownItems.Add("&Print certificate...", null, delegate
            {
                using (SaveFileDialog dlg = new SaveFileDialog { Filter = "Text|*.txt", DefaultExt = "txt" })
                {
                    // The certificate settings are refreshed before the dialog opens, even if the
                    // user then cancels.
                    Ecotech.InitEAWGUI(false, true);
                    if (dlg.ShowDialog(this) == DialogResult.OK && !Ecotech.PrintEAW(dlg.FileName, true))
                        MessageBox.Show(this, "The certificate could not be printed.", Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            });
            energy.DropDownItems.Add("Certificate project &data...", null, delegate { Ecotech.OIBSettings(GeoData); });
            energy.DropDownItems.Add("Check &Ecotech installation", null, delegate
            {
                Ecotech.CheckEcotechVersion();
                MessageBox.Show(this, Ecotech.IsEcotechInstalled() ? "Ecotech is installed." : "Ecotech is not installed.", Text);
            });
            return energy;
        }

        /// <summary>
        /// Calculates the certificate and shows its label.
        /// </summary>
        private void ShowEAWResult()
        {
            Ecotech.InitEAWGUI(false, true);
            // The label is drawn at the same 400 by 250 size as the window's client area, so
            // CenterImage shows it without cropping.
            Bitmap picture = Ecotech.GetEAWResultPicture(400, 250, true, false, false);
            using (Form result = new Form { Text = "Energy certificate", ClientSize = new Size(400, 250), StartPosition = FormStartPosition.CenterParent })
            {
                result.Controls.Add(new PictureBox { Image = picture, Dock = DockStyle.Fill, SizeMode = PictureBoxSizeMode.CenterImage });
                result.ShowDialog(this);
            }
        }

        /// <summary>
        /// The project's areas or openings that are not deleted.
        /// </summary>
        private static List<DataRow> VisibleRows(DataTable table)
        {
            // Each row's parent is found through the relation named "GeoProperties_" plus its
            // table name; for the Areas table, for example, that is "GeoProperties_Areas". A row
            // is kept only when that parent is a GeoPropertiesRow whose Deleted is false.
            return table.Rows.Cast<DataRow>().Where(r => r.GetParentRow(r.Table.ParentRelations["GeoProperties_" + r.Table.TableName]) is GeometryDataSet.GeoPropertiesRow g && !g.Deleted).ToList();
        }

        /// <summary>
        /// Gives the part chosen in the catalogue to an area or opening.
        /// </summary>
        private void AssignSelectedPart()
        {
            if (_selectedPart == null)
                return;
            // The part's definition is read as XML text from the file whose path is the text of
            // its PrimKeyCondition.
            string xml = File.ReadAllText(_selectedPart.PrimKeyCondition.ToString());
            // Areas come first and openings follow. FirstOrDefault takes the first chosen row and
            // gives null when the user picks nothing.
            DataRow row = RowChooser.Choose(this, "Assign " + _selectedPart, VisibleRows(GeoData.Areas).Concat(VisibleRows(GeoData.Openings)).ToList(), false).FirstOrDefault();
            if (row == null)
                return;
            Ecotech.AddEnergyParam(row, xml);
            RefreshProject();
        }

        /// <summary>
        /// Shows the project anew after its parts or U-values changed.
        /// </summary>
        private void RefreshProject()
        {
            // The current dataset is handed to the viewer again, and then the catalogue is
            // refreshed.
            _viewer.GeoData = GeoData;
            Ecotech.RefreshCatalogue();
        }

        private ToolStripMenuItem ViewMenu()
        {
            ToolStripMenuItem view = new ToolStripMenuItem("&View");
            view.DropDownItems.Add("Zoom &extents", null, delegate { _viewer.ZoomExtents(); });
            view.DropDownItems.Add("Zoom &in", null, delegate { _viewer.ZoomIn(); });
            view.DropDownItems.Add("Zoom &out", null, delegate { _viewer.ZoomOut(); });
            ToolStripMenuItem rotate = new ToolStripMenuItem("&Rotate to");
            // Each view passes a unit vector along one axis: Top and Bottom on Z, Front and Back
            // on Y with Front negative, Left and Right on X.
            rotate.DropDownItems.Add("Top", null, delegate { _viewer.RotateTo(new Vector3D(0, 0, 1)); });
            rotate.DropDownItems.Add("Bottom", null, delegate { _viewer.RotateTo(new Vector3D(0, 0, -1)); });
            rotate.DropDownItems.Add("Front", null, delegate { _viewer.RotateTo(new Vector3D(0, -1, 0)); });
            rotate.DropDownItems.Add("Back", null, delegate { _viewer.RotateTo(new Vector3D(0, 1, 0)); });
            rotate.DropDownItems.Add("Left", null, delegate { _viewer.RotateTo(new Vector3D(-1, 0, 0)); });
            rotate.DropDownItems.Add("Right", null, delegate { _viewer.RotateTo(new Vector3D(1, 0, 0)); });
            view.DropDownItems.Add(rotate);
            view.DropDownItems.Add("&Background colour...", null, delegate
            {
                using (ColorDialog dlg = new ColorDialog { Color = _viewer.BackgroundColor })
                {
                    if (dlg.ShowDialog(this) == DialogResult.OK)
                        _viewer.BackgroundColor = dlg.Color;
                }
                // The viewer is updated even when the colour dialog is cancelled.
                _viewer.Update();
            });
            // The menu starts ticked while the handler flips the viewer's flag, so the tick
            // matches the viewer only if DrawAxis and DrawOutLines start as true.
            view.DropDownItems.Add(new ToolStripMenuItem("&Axis", null, delegate { _viewer.DrawAxis = !_viewer.DrawAxis; _viewer.Update(); }) { Checked = true, CheckOnClick = true });
            view.DropDownItems.Add(new ToolStripMenuItem("Out&lines", null, delegate { _viewer.DrawOutLines = !_viewer.DrawOutLines; _viewer.Update(); }) { Checked = true, CheckOnClick = true });
            view.DropDownItems.Add("Save &screenshot...", null, delegate
            {
                using (SaveFileDialog dlg = new SaveFileDialog { Filter = "PNG image|*.png", DefaultExt = "png" })
                {
                    if (dlg.ShowDialog(this) == DialogResult.OK)
                        _viewer.GrabScreenShot().Save(dlg.FileName, ImageFormat.Png);
                }
            });
            view.DropDownItems.Add("OpenGL &information", null, delegate { MessageBox.Show(this, _viewer.GetGLInfo(), Text); });
            return view;
        }

        /// <summary>
        /// The command line of a start: its first argument is a project file to open; without
        /// one a new project is started.
        /// </summary>
        public bool OpenCommandLine(string[] args)
        {
            // With no arguments a new project is started and the result is true. Otherwise only
            // the first argument is used, and the result is false when that file cannot be read.
            if (args.Length == 0)
            {
                NewProject();
                return true;
            }
            return OpenProject(args[0]);
        }

        public void NewProject()
        {
            GeometryDataSet geo = new GeometryDataSet();
            // The row is added to the table before its fields are set, because they are written
            // through the Projects[0] indexer.
            geo.Projects.Rows.Add(geo.Projects.NewRow());
            geo.Projects[0].ProjectName = "New project";
            // A new project takes its country from the settings, which gives "Austria" when
            // settings.xml does not set one.
            geo.Projects[0].Country = _globals.AppSettings.App_Country;
            SetProject(geo, null);
        }

        /// <summary>
        /// Opens a project file; a missing or unreadable file leaves the open project as it is.
        /// </summary>
        public bool OpenProject(string fileName)
        {
            GeometryDataSet geo = new GeometryDataSet();
            try
            {
                // IgnoreSchema reads data into the dataset's own typed tables and does not take a
                // schema from the file. Any exception returns false, and because geo is local the
                // open project is left untouched.
                geo.ReadXml(fileName, XmlReadMode.IgnoreSchema);
            }
            catch (Exception)
            {
                return false;
            }
            SetProject(geo, fileName);
            return true;
        }

        public void SaveProject(string fileName)
        {
            // The schema is written with the data, and OpenProject ignores it on reading.
            // ProjectFile changes only after the write succeeds.
            GeoData.WriteXml(fileName, XmlWriteMode.WriteSchema);
            ProjectFile = fileName;
        }

        private void SetProject(GeometryDataSet geo, string fileName)
        {
            GeoData = geo;
            ProjectFile = fileName;
            // The window, Ecotech and the viewer all hold this same instance, so a change made
            // through one of them is seen by the others.
            Ecotech.GeoData = geo;
            _viewer.GeoData = geo;
            _viewer.ZoomExtents();
            // The title uses the project name and otherwise the file name; for example, a file
            // named house.xml with no project name gives "NorriRio - house".
            Text = "NorriRio - " + (geo.Projects.Count > 0 && !geo.Projects[0].IsProjectNameNull() ? geo.Projects[0].ProjectName : Path.GetFileNameWithoutExtension(fileName));
        }

        private void OpenWithDialog()
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                // A cancelled dialog changes nothing, and only a file that fails to read shows the
                // message.
                if (dlg.ShowDialog(this) == DialogResult.OK && !OpenProject(dlg.FileName))
                    MessageBox.Show(this, "The project file could not be read.", Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void SaveWithDialog()
        {
            using (SaveFileDialog dlg = new SaveFileDialog())
            {
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    SaveProject(dlg.FileName);
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // With FixedPanel set to Panel1, the catalogue panel keeps this width of 280 pixels.
            _split.SplitterDistance = 280;
            // The connector's callback goes through Invoke, which runs OpenCommandLine on the
            // window's thread, blocks until it returns and gives back its boxed bool. Invoke needs
            // a window handle, and one exists by the time OnLoad runs.
            _connector = new Connector(args => (bool)Invoke(new Func<string[], bool>(OpenCommandLine), new object[] { args }));
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            // The connector is disposed before the base handler runs, so it stops serving once the
            // window has closed.
            _connector.Dispose();
            base.OnFormClosed(e);
        }
    }
}
