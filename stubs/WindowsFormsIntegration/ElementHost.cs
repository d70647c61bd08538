// Stand-in for WPF's WindowsFormsIntegration, which does not exist under Mono: ElementHost is a
// plain WinForms control that holds the WPF element it is given (Child) and shows its name.
using System.Drawing;
using System.Windows.Forms;

namespace System.Windows.Forms.Integration
{
    public class ElementHost : Control
    {
        private System.Windows.UIElement _child;

        public System.Windows.UIElement Child
        {
            get { return _child; }
            set { _child = value; Invalidate(); }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (_child != null)
                e.Graphics.DrawString(_child.ToString(), Font, SystemBrushes.ControlText, 4, 4);
        }
    }
}
