using System;
using System.IO;
using System.Windows.Forms;

namespace NorriRio.Tests
{
    /// <summary>
    /// NorriRio's application object over a fresh per-user folder of its own.
    /// </summary>
    public static class TestGlobals
    {
        static TestGlobals()
        {
            // The project settings form reads Data\<Country>.xml beside the running program, which
            // under the test runner is the test host: the test's copy of Data is put there.
            string data = Path.Combine(Application.StartupPath, "Data");
            Directory.CreateDirectory(data);
            foreach (string file in Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")))
                File.Copy(file, Path.Combine(data, Path.GetFileName(file)), true);
        }

        public static Globals Create()
        {
            return new Globals(Path.Combine(Path.GetTempPath(), "norririo-test-" + Path.GetRandomFileName()));
        }

        public static MainForm NewWindow()
        {
            return new MainForm(Create());
        }
    }
}
