// Part of the stand-ins for the certificate libraries: the one plain dialog that their project
// data, shading and cadastral dialogs show, a label and a text box for each value.
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace ECOKRNL_NET_GUI
{
    public class ValueDialog : Form
    {
        private readonly List<TextBox> _boxes = new List<TextBox>();

        private ValueDialog(string title, string[] labels, string[] values)
        {
            Text = title;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(420, 28 * labels.Length + 50);
            for (int i = 0; i < labels.Length; i++)
            {
                Controls.Add(new Label { Text = labels[i], Location = new Point(10, 12 + 28 * i), Size = new Size(180, 20) });
                TextBox box = new TextBox { Name = labels[i], Text = values[i] ?? "", Location = new Point(200, 10 + 28 * i), Size = new Size(200, 20) };
                _boxes.Add(box);
                Controls.Add(box);
            }
            Button ok = new Button { Name = "ok", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(240, 18 + 28 * labels.Length) };
            Button cancel = new Button { Name = "cancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(325, 18 + 28 * labels.Length) };
            Controls.Add(ok);
            Controls.Add(cancel);
            AcceptButton = ok;
            CancelButton = cancel;
        }

        /// <summary>
        /// Shows the values for editing; OK writes the edited ones back and returns true.
        /// </summary>
        public static bool Edit(string title, string[] labels, string[] values)
        {
            using (ValueDialog dialog = new ValueDialog(title, labels, values))
            {
                if (dialog.ShowDialog() != DialogResult.OK)
                    return false;
                for (int i = 0; i < values.Length; i++)
                    values[i] = dialog._boxes[i].Text;
                return true;
            }
        }
    }
}
