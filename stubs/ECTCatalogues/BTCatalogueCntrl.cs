// Part of the stand-in for the maker's building-parts catalogue GUI library: the catalogue control
// (the project's and the catalogue's part files, one part per file, with Edit, Delete and Copy to
// project), its info panel, and the "new building part" dialog, which makes a part of the
// requested type from a name and a U-value.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ECOKRNL_NET_GUI;
using TORRODOR.BelriVan;
using TORRODOR.ECTCatalogueCntrl;

namespace TORRODOR.ECTCatalogueCntrl
{
    public enum BuildingpartType { ExternalWall, InternalWall, Roof, GroundFloor, Ceiling, Window, Door }
}

namespace TORRODOR.ECTBuildingpartsGUI
{
    using BelriVanDocument = TORRODOR.BelriVan.BelriVan;

    /// <summary>
    /// A part file of the catalogue; PrimKeyCondition is its path. A file that holds no part
    /// throws.
    /// </summary>
    public class BTCatalogueLeaf
    {
        private readonly string _name;

        internal BTCatalogueLeaf(string file)
        {
            PrimKeyCondition = file;
            BelriVanDocument document = new BelriVanFactory().LoadBelriVanFromFile(file);
            _name = document.ECTConstructions != null ? document.ECTConstructions[0].Name : document.ECTWindowDoors[0].Name;
        }

        public object PrimKeyCondition { get; private set; }

        /// <summary>
        /// The part's name, type, U-value, ID and date, as text.
        /// </summary>
        public object GetInfoContainer()
        {
            BelriVanDocument document = new BelriVanFactory().LoadBelriVanFromFile(PrimKeyCondition.ToString());
            ECTConstruction construction = document.ECTConstructions == null ? null : document.ECTConstructions[0];
            if (construction != null)
                return string.Format(CultureInfo.InvariantCulture, "{0}\r\n{1}\r\nU = {2:0.00} W/m²K\r\n{3}\r\n{4:s}", construction.Name, construction.CounstructionType, construction.Addons.Physics.u, construction.UniqueID, construction.DateChanged);
            ECTWindowDoor windowDoor = document.ECTWindowDoors[0];
            return string.Format(CultureInfo.InvariantCulture, "{0}\r\n{1}\r\nU = {2:0.00} W/m²K\r\n{3}\r\n{4:s}", windowDoor.Name, windowDoor.WindowDoorType, windowDoor.Addons.Physics.u, windowDoor.UniqueID, windowDoor.DateChanged);
        }

        /// <summary>
        /// The part's name, as the catalogue lists it.
        /// </summary>
        public override string ToString() { return _name; }
    }

    public class BtCatalogueInfoCntrl : UserControl
    {
        private readonly TextBox _text = new TextBox { Name = "info", Multiline = true, ReadOnly = true, Dock = DockStyle.Fill };
        private object _info;

        public BtCatalogueInfoCntrl() { Controls.Add(_text); }

        public object InfoContainer
        {
            get { return _info; }
            set { _info = value; _text.Text = value == null ? "" : value.ToString(); }
        }
    }

    /// <summary>
    /// The parts of the session's project folder, then those of its catalogue folder; files that
    /// hold no part are left out.
    /// </summary>
    public class BTCatalogueCntrl : UserControl
    {
        public delegate void BTSelectedEventHandler(BTCatalogueLeaf Bt);
        public delegate void BTChangedEventHandler(BTCatalogueLeaf Bt);
        public delegate void BTDeleteEventHandler(BTCatalogueLeaf Bt);
        public delegate void BTCopiedEventHandler(BTCatalogueLeaf Bt);

        public event BTSelectedEventHandler BTSelected;
        public event BTChangedEventHandler BTChanged;
        public event BTDeleteEventHandler BTDelete;
        public event BTCopiedEventHandler BTCopied;

        private readonly ListBox _parts = new ListBox { Name = "parts", Dock = DockStyle.Fill };

        public BTCatalogueCntrl()
        {
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 32 };
            buttons.Controls.Add(Button("edit", "Edit...", EditSelected));
            buttons.Controls.Add(Button("delete", "Delete", delegate { if (Selected != null && BTDelete != null) BTDelete(Selected); }));
            buttons.Controls.Add(Button("copy", "Copy to project", CopySelected));
            Controls.Add(_parts);
            Controls.Add(buttons);
            _parts.SelectedIndexChanged += delegate { if (Selected != null && BTSelected != null) BTSelected(Selected); };
        }

        public ECTBuildingpartsSession ECTBuildingpartsSession { get; private set; }

        private BTCatalogueLeaf Selected { get { return _parts.SelectedItem as BTCatalogueLeaf; } }

        public void Init(ECTBuildingpartsSession session, bool reload)
        {
            ECTBuildingpartsSession = session;
            if (reload)
                Refresh();
        }

        public override void Refresh()
        {
            base.Refresh();
            _parts.Items.Clear();
            if (ECTBuildingpartsSession == null)
                return;
            foreach (string folder in new[] { ECTBuildingpartsSession.ProjectPath, ECTBuildingpartsSession.CataloguesPath })
            {
                if (!string.IsNullOrEmpty(folder) && Directory.Exists(folder))
                {
                    foreach (string file in Directory.GetFiles(folder, "*.xml").OrderBy(f => f, StringComparer.Ordinal))
                    {
                        try
                        {
                            _parts.Items.Add(new BTCatalogueLeaf(file));
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
        }

        public void SelectNode(string filePath)
        {
            _parts.SelectedItem = _parts.Items.Cast<BTCatalogueLeaf>().FirstOrDefault(l => Path.GetFullPath(l.PrimKeyCondition.ToString()) == Path.GetFullPath(ECTBuildingpartsSession.Native(filePath)));
        }

        private static Button Button(string name, string text, EventHandler click)
        {
            Button button = new Button { Name = name, Text = text, AutoSize = true };
            button.Click += click;
            return button;
        }

        /// <summary>
        /// Edits the part's name and U-value in its file, marks it changed and reports it.
        /// </summary>
        private void EditSelected(object sender, EventArgs e)
        {
            BTCatalogueLeaf leaf = Selected;
            if (leaf == null)
                return;
            string file = leaf.PrimKeyCondition.ToString();
            BelriVanDocument document = new BelriVanFactory().LoadBelriVanFromFile(file);
            if (!ECTBuildingpartsGUI.EditPart(document))
                return;
            document.SaveToFile(file);
            if (BTChanged != null)
                BTChanged(leaf);
        }

        /// <summary>
        /// Writes a copy of a catalogue part into the project folder and reports the copy.
        /// </summary>
        private void CopySelected(object sender, EventArgs e)
        {
            BTCatalogueLeaf leaf = Selected;
            if (leaf == null || ECTBuildingpartsSession == null)
                return;
            string copy = Path.Combine(ECTBuildingpartsSession.ProjectPath, Path.GetFileNameWithoutExtension(leaf.PrimKeyCondition.ToString()) + "-copy.xml");
            File.Copy(leaf.PrimKeyCondition.ToString(), copy, true);
            if (BTCopied != null)
                BTCopied(new BTCatalogueLeaf(copy));
        }
    }

    public static class ECTBuildingpartsGUI
    {
        /// <summary>
        /// Asks for a name and a U-value and fills the document with a part of that type and one
        /// material; on Cancel the document is left empty.
        /// </summary>
        public static void NewBuildingpart(ECTBuildingpartsSession session, BuildingpartType type, ref BelriVanDocument document, IntPtr owner)
        {
            BelriVanDocument part = new BelriVanDocument();
            ECTMaterial material = new ECTMaterial { Name = type.ToString() };
            if (type == BuildingpartType.Window || type == BuildingpartType.Door)
            {
                ECTWindowDoor windowDoor = new ECTWindowDoor { Name = "New " + type, WindowDoorType = type == BuildingpartType.Window ? ENUMWindowDoorType.EXTERNALWINDOW : ENUMWindowDoorType.EXTERNALDOOR };
                windowDoor.Addons.Body.Width = 1.23f;
                windowDoor.Addons.Body.Height = type == BuildingpartType.Window ? 1.48f : 2.1f;
                windowDoor.Addons.Body.GlasMaterialUniqueID = material.UniqueID;
                part.AddECTWindowDoor(windowDoor);
            }
            else
            {
                ENUMConstructionType[] types = { ENUMConstructionType.EXTERNAL_WALL, ENUMConstructionType.INTERNAL_WALL, ENUMConstructionType.ROOF, ENUMConstructionType.GROUND_FLOOR, ENUMConstructionType.INTERMEDIATE_FLOOR_NO_HEATFLOW };
                ECTConstruction construction = new ECTConstruction { Name = "New " + type, CounstructionType = types[(int)type], Addons = new ECTConstructionAddons { InputType = ENUMConstructionInputType.UWERT } };
                construction.Addons.Physics.thickness = 0.3f;
                part.AddECTConstruction(construction);
            }
            if (!EditPart(part))
                return;
            part.AddECTMaterial(material);
            document = part;
        }

        /// <summary>
        /// Edits the name and the U-value of the document's construction or window/door, and
        /// marks it changed now.
        /// </summary>
        internal static bool EditPart(BelriVanDocument document)
        {
            CultureInfo c = CultureInfo.InvariantCulture;
            ECTConstruction construction = document.ECTConstructions == null ? null : document.ECTConstructions[0];
            ECTWindowDoor windowDoor = construction == null ? document.ECTWindowDoors[0] : null;
            string[] values = construction != null
                ? new[] { construction.Name, construction.Addons.Physics.u.ToString(c) }
                : new[] { windowDoor.Name, windowDoor.Addons.Physics.u.ToString(c) };
            if (!ValueDialog.Edit("Building part", new[] { "Name", "U-value [W/m²K]" }, values))
                return false;
            float u = float.Parse(values[1], c);
            if (construction != null)
            {
                construction.Name = values[0];
                construction.Addons.Physics.u = u;
                construction.DateChanged = DateTime.Now;
            }
            else
            {
                windowDoor.Name = values[0];
                windowDoor.Addons.Physics.u = u;
                windowDoor.DateChanged = DateTime.Now;
            }
            return true;
        }
    }
}
