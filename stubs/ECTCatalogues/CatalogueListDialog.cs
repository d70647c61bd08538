// Part of the stand-ins for the maker's catalogue libraries: the one plain list dialog that the
// building-part, material and HVAC catalogues show.
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace TORRODOR.ECTBuildingpartsGUI
{
    /// <summary>
    /// A modal list of catalogue entries with OK and Cancel, and a thickness box when asked.
    /// </summary>
    public class CatalogueListDialog : Form
    {
        private readonly ListBox _list = new ListBox { Name = "entries", Dock = DockStyle.Fill };
        private readonly NumericUpDown _thickness = new NumericUpDown { Name = "thickness", DecimalPlaces = 3, Increment = 0.01M, Maximum = 100, Dock = DockStyle.Right };
        private readonly Button _ok = new Button { Name = "ok", Text = "OK", DialogResult = DialogResult.OK, Enabled = false, Dock = DockStyle.Right };

        private CatalogueListDialog(string title, IEnumerable<string> entries, float? thickness)
        {
            Text = title;
            ClientSize = new Size(420, 360);
            StartPosition = FormStartPosition.CenterScreen;
            foreach (string entry in entries)
                _list.Items.Add(entry);
            _list.SelectedIndexChanged += delegate { _ok.Enabled = _list.SelectedIndex >= 0; };
            Panel buttons = new Panel { Dock = DockStyle.Bottom, Height = 30 };
            Button cancel = new Button { Name = "cancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Right };
            buttons.Controls.Add(_ok);
            buttons.Controls.Add(cancel);
            if (thickness.HasValue)
            {
                _thickness.Value = (decimal)thickness.Value;
                buttons.Controls.Add(_thickness);
                buttons.Controls.Add(new Label { Text = "Thickness [m]", Dock = DockStyle.Right, TextAlign = ContentAlignment.MiddleRight });
            }
            Controls.Add(_list);
            Controls.Add(buttons);
            AcceptButton = _ok;
            CancelButton = cancel;
        }

        /// <summary>
        /// The index of the chosen entry, or -1 on Cancel. With a thickness, the box is shown
        /// preset to it and OK hands back its value.
        /// </summary>
        public static int Choose(string title, IEnumerable<string> entries, ref float? thickness)
        {
            using (CatalogueListDialog dialog = new CatalogueListDialog(title, entries, thickness))
            {
                if (dialog.ShowDialog() != DialogResult.OK || dialog._list.SelectedIndex < 0)
                    return -1;
                if (thickness.HasValue)
                    thickness = (float)dialog._thickness.Value;
                return dialog._list.SelectedIndex;
            }
        }
    }
}
