using System;
using System.Data;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using System.Windows.Media.Media3D;
using GeometryDB;

namespace NorriRio
{
    /// <summary>
    /// NorriRio's main window: holds the open project and serves the connector while it is shown.
    /// </summary>
    public class MainForm : Form
    {
        private Connector _connector;
        private readonly GLGeoControl _viewer = new GLGeoControl { Dock = DockStyle.Fill };

        public GeometryDataSet GeoData { get; private set; }
        public string ProjectFile { get; private set; }
        public GLGeoControl Viewer { get { return _viewer; } }

        public MainForm()
        {
            ClientSize = new Size(1024, 700);
            MainMenuStrip = new MenuStrip();
            ToolStripMenuItem file = new ToolStripMenuItem("&File");
            file.DropDownItems.Add("&Open...", null, delegate { OpenWithDialog(); });
            file.DropDownItems.Add("Save &as...", null, delegate { SaveWithDialog(); });
            file.DropDownItems.Add("E&xit", null, delegate { Close(); });
            MainMenuStrip.Items.Add(file);
            MainMenuStrip.Items.Add(ViewMenu());
            Controls.Add(_viewer);
            Controls.Add(MainMenuStrip);
        }

        private ToolStripMenuItem ViewMenu()
        {
            ToolStripMenuItem view = new ToolStripMenuItem("&View");
            view.DropDownItems.Add("Zoom &extents", null, delegate { _viewer.ZoomExtents(); });
            view.DropDownItems.Add("Zoom &in", null, delegate { _viewer.ZoomIn(); });
            view.DropDownItems.Add("Zoom &out", null, delegate { _viewer.ZoomOut(); });
            ToolStripMenuItem rotate = new ToolStripMenuItem("&Rotate to");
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
                _viewer.Update();
            });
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
            geo.Projects.Rows.Add(geo.Projects.NewRow());
            geo.Projects[0].ProjectName = "New project";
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
            GeoData.WriteXml(fileName, XmlWriteMode.WriteSchema);
            ProjectFile = fileName;
        }

        private void SetProject(GeometryDataSet geo, string fileName)
        {
            GeoData = geo;
            ProjectFile = fileName;
            _viewer.GeoData = geo;
            _viewer.ZoomExtents();
            Text = "NorriRio - " + (geo.Projects.Count > 0 && !geo.Projects[0].IsProjectNameNull() ? geo.Projects[0].ProjectName : Path.GetFileNameWithoutExtension(fileName));
        }

        private void OpenWithDialog()
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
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
            _connector = new Connector(args => (bool)Invoke(new Func<string[], bool>(OpenCommandLine), new object[] { args }));
        }

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            _connector.Dispose();
            base.OnFormClosed(e);
        }
    }
}
