/*
 * Shows a modal list of project rows and returns the ones the user selects. Choose builds the
 * dialog, shows it over the owner, reads the selection and disposes the form. Each row must come
 * from a table that has the EnergyParam1 and UValue columns, or labelling it fails.
 */
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace NorriRio
{
    /// <summary>
    /// A dialog that picks areas or openings of the project.
    /// </summary>
    public class RowChooser : Form
    {
        /// <summary>
        /// Holds the DataRow objects themselves, so the selection gives rows back without any
        /// lookup.
        /// </summary>
        private readonly ListBox _rows = new ListBox { Name = "rows", Dock = DockStyle.Fill, FormattingEnabled = true };

        private RowChooser(string title, IList<DataRow> rows, bool multiple)
        {
            Text = title;
            ClientSize = new Size(380, 320);
            StartPosition = FormStartPosition.CenterParent;
            _rows.SelectionMode = multiple ? SelectionMode.MultiExtended : SelectionMode.One;
            // Format changes only the displayed text, not the stored item.
            _rows.Format += (sender, e) => e.Value = Label((DataRow)e.ListItem);
            foreach (DataRow row in rows)
                _rows.Items.Add(row);
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 34, FlowDirection = FlowDirection.RightToLeft };
            Button cancel = new Button { Name = "cancel", Text = "Cancel", DialogResult = DialogResult.Cancel };
            Button ok = new Button { Name = "ok", Text = "OK", DialogResult = DialogResult.OK };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            // The filling list is added before the bottom panel, so it is laid out last and takes
            // only the space the buttons leave.
            Controls.Add(_rows);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
        }

        /// <summary>
        /// "Area 3: Wall U=0.30" or "Opening 2: Window U=1.30".
        /// </summary>
        public static string Label(DataRow row)
        {
            // Any table name other than "Areas" is labelled as an opening.
            string kind = row.Table.TableName == "Areas" ? "Area" : "Opening";
            return kind + " " + row[0] + ": " + row["EnergyParam1"] + " U=" + row["UValue"];
        }

        /// <summary>
        /// The rows chosen, none on Cancel.
        /// </summary>
        public static List<DataRow> Choose(IWin32Window owner, string title, IList<DataRow> rows, bool multiple)
        {
            using (RowChooser chooser = new RowChooser(title, rows, multiple))
            {
                // Closing the window also counts as Cancel and gives an empty list.
                if (chooser.ShowDialog(owner) != DialogResult.OK)
                    return new List<DataRow>();
                // Rows come back in list order, not in the order they were clicked.
                return chooser._rows.SelectedItems.Cast<DataRow>().ToList();
            }
        }
    }
}
