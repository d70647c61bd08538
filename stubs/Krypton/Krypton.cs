// Stand-in for the Krypton toolkit (ComponentFactory.Krypton.Toolkit), a third-party themed
// WinForms library that is not to be had here. Its controls are the plain WinForms controls with
// the extra members NorriRio calls (Values.Text, Values.Heading, the group box panel,
// StateCommon.Back.Color1); KryptonMessageBox shows a MessageBox.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ComponentFactory.Krypton.Toolkit
{
    /// <summary>
    /// The Values of a control: Text is the control's text, Heading a group box's caption.
    /// </summary>
    public class KryptonValues
    {
        private readonly Control _owner;

        internal KryptonValues(Control owner) { _owner = owner; }

        public string Text { get { return _owner.Text; } set { _owner.Text = value; } }
        public string Heading { get { return _owner.Text; } set { _owner.Text = value; } }
    }

    public static class KryptonMessageBox
    {
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return MessageBox.Show(text, caption, buttons, icon);
        }
    }

    public class KryptonForm : Form
    {
    }

    public class KryptonButton : Button
    {
        public KryptonButton() { Values = new KryptonValues(this); }

        public KryptonValues Values { get; private set; }

        /// <summary>
        /// The Click handlers run before the button's DialogResult closes the form, as on
        /// Windows (Mono's WinForms closes it first).
        /// </summary>
        protected override void OnClick(System.EventArgs e)
        {
            Form form = FindForm();
            DialogResult result = DialogResult;
            DialogResult = DialogResult.None;
            base.OnClick(e);
            DialogResult = result;
            if (form != null && result != DialogResult.None)
                form.DialogResult = result;
        }
    }

    public class KryptonLabel : Label
    {
        public KryptonLabel() { Values = new KryptonValues(this); AutoSize = true; }

        public KryptonValues Values { get; private set; }
    }

    public class KryptonPanel : Panel, ISupportInitialize
    {
        public void BeginInit() { }

        public void EndInit() { }
    }

    public class KryptonGroupPanel : KryptonPanel
    {
    }

    /// <summary>
    /// A captioned group whose content goes into its Panel, which fills it.
    /// </summary>
    public class KryptonGroupBox : GroupBox, ISupportInitialize
    {
        public KryptonGroupBox()
        {
            Values = new KryptonValues(this);
            Panel = new KryptonGroupPanel();
            Controls.Add(Panel);
        }

        public KryptonValues Values { get; private set; }
        public KryptonGroupPanel Panel { get; private set; }
        public double CaptionOverlap { get; set; }

        public void BeginInit() { }

        public void EndInit() { }

        /// <summary>
        /// The panel fills the group below its caption, also when the group is sized while its
        /// layout is suspended.
        /// </summary>
        protected override void OnSizeChanged(System.EventArgs e)
        {
            base.OnSizeChanged(e);
            Panel.Bounds = DisplayRectangle;
        }
    }

    /// <summary>
    /// The colours of a text box; Back.Color1 is its background.
    /// </summary>
    public class KryptonTextBoxState
    {
        internal KryptonTextBoxState(TextBox owner) { Back = new KryptonBack(owner); }

        public KryptonBack Back { get; private set; }
    }

    public class KryptonBack
    {
        private readonly Control _owner;

        internal KryptonBack(Control owner) { _owner = owner; }

        public Color Color1 { get { return _owner.BackColor; } set { _owner.BackColor = value; } }
    }

    public class KryptonTextBox : TextBox
    {
        public KryptonTextBox() { StateCommon = new KryptonTextBoxState(this); }

        public KryptonTextBoxState StateCommon { get; private set; }
    }

    public class KryptonComboBox : ComboBox, ISupportInitialize
    {
        public void BeginInit() { }

        public void EndInit() { }
    }

    public class KryptonNumericUpDown : NumericUpDown
    {
    }

    public class KryptonDateTimePicker : DateTimePicker
    {
    }
}
