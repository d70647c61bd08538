using System;
using System.Windows.Forms;

namespace NorriRio
{
    static class Program
    {
        /// <summary>
        /// Opens the main window with the project file given as first argument, or with a new
        /// project when there is none or it can't be read.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            MainForm form = new MainForm(new Globals());
            if (!form.OpenCommandLine(args))
                form.NewProject();
            Application.Run(form);
        }
    }
}
