/*
 * Checks the ecoConnect helper against a running main window. EcoConnect starts it under mono from
 * the test folder and returns its exit code, while a second window runs its message loop on its
 * own STA thread. A saved file makes the running window open it and the helper exit 0; a missing
 * file gives 1 and leaves the window's project as it was.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace NorriRio.Tests
{
    public class ConnectorTests
    {
        private static int EcoConnect(params string[] args)
        {
            ProcessStartInfo start = new ProcessStartInfo("mono", "ecoConnect.exe " + string.Join(" ", args)) { UseShellExecute = false };
            start.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory;
            using (Process p = Process.Start(start))
            {
                p.WaitForExit(20000);
                return p.ExitCode;
            }
        }

        [Fact]
        public void EcoConnectOpensAProjectInTheRunningWindowAndRefusesAMissingFile()
        {
            MainForm saved = TestGlobals.NewWindow();
            saved.NewProject();
            saved.GeoData.Projects[0].ProjectName = "Piped";
            string file = Path.GetTempFileName();
            saved.SaveProject(file);

            MainForm form = null;
            ManualResetEvent shown = new ManualResetEvent(false);
            Thread ui = new Thread(() =>
            {
                form = TestGlobals.NewWindow();
                form.NewProject();
                form.Shown += delegate { shown.Set(); };
                Application.Run(form);
            });
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            try
            {
                // Waits up to 20 seconds for the window's Shown event, which fires on the UI
                // thread.
                Assert.True(shown.WaitOne(20000));
                Assert.Equal(0, EcoConnect(file));
                Assert.Equal(file, form.ProjectFile);
                // The title is read through Invoke because the form belongs to the UI thread.
                Assert.Equal("NorriRio - Piped", (string)form.Invoke(new Func<string>(() => form.Text)));
                Assert.Equal(1, EcoConnect(file + ".missing"));
                Assert.Equal(file, form.ProjectFile);
            }
            finally
            {
                form.Invoke(new Action(form.Close));
                ui.Join(10000);
                File.Delete(file);
            }
            // By now the window is closed and the file deleted, and the helper again exits 1.
            Assert.Equal(1, EcoConnect(file));
        }
    }
}
