/*
 * A modal Krypton dialog embeds a WPF panel through an ElementHost. The panel is kept on the
 * shared Ecotech object and is created there only if it does not exist yet. OpenDialog attaches
 * the panel, sizes it and shows the dialog. OK copies the panel's equipment and calculation data
 * into the first project, switches Ecotech to its HWKB view and disposes the dialog. Cancel only
 * detaches the panel and disposes. Resizing the form or returning from the OIB settings fits the
 * panel to the host again.
 */
using ComponentFactory.Krypton.Toolkit;
namespace NorriRio
{
    public class eawGUIDlg : KryptonForm
    {
        #region Properties
        /// <summary>
        /// Holds the panel reference taken from _elmeTia at construction, which may be null until
        /// OpenDialog asks Ecotech to create it.
        /// </summary>
        private TORRODOR.ECTEPBD2011GUI.ECTEPBD2011BerechnungGUI _eawGUI;
        private Globals _globals;
        internal System.Windows.Forms.Integration.ElementHost ehEAW;
        private Ecotech _elmeTia;

        #endregion
        private System.ComponentModel.IContainer components;
        private KryptonPanel kryptonPanel;        private KryptonButton btCancel;
        private KryptonButton btOK;
        internal KryptonButton btOIBSettings;


        #region GUIUpdateMethods
        /// <summary>
        /// InitializeComponent runs first so that ehEAW and the buttons exist before the shared
        /// references are captured.
        /// </summary>
        public eawGUIDlg(Ecotech elmetia)
        {
            this.InitializeComponent();

            _elmeTia = elmetia;

            _globals = _elmeTia._globals;
            _eawGUI = _elmeTia.eawGUI;
        }
        #endregion

        public System.Windows.Forms.DialogResult OpenDialog()
        {
            try
            {
                Cursor = System.Windows.Forms.Cursors.WaitCursor;
                // The field is only a copy taken at construction, so after InitEAWGUI it is read
                // again from _elmeTia to pick up the new panel.
                if (_eawGUI == null)
                {
                    _elmeTia.InitEAWGUI(false, true);
                    _eawGUI = _elmeTia.eawGUI;
                }

                // The panel is shared through _elmeTia, so it is attached only when this host does
                // not already hold it.
                if (ehEAW.Child == null)
                {
                    ehEAW.Child = _eawGUI;
                }

                // Fit the panel to the host before it is shown.
                _eawGUI.ResizeControl(ehEAW.Width, ehEAW.Height);
                _eawGUI.OwnerFormActivated();

                // Reset the cursor before ShowDialog, which blocks until the dialog closes.
                Cursor = System.Windows.Forms.Cursors.Default;
                return ShowDialog();
            }
            catch (System.Exception ex)
            {
                Cursor = System.Windows.Forms.Cursors.Default;
                _elmeTia._globals.SendTraceMsg("Error in EAW Dialog: " + ex.Message);
                KryptonMessageBox.Show("Error in EAW Dialog: \n" + ex.Message, Properties.Resources.Title_Error, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);

                // Retry tells the caller that setup failed, as distinct from OK or Cancel.
                return System.Windows.Forms.DialogResult.Retry;
            }
        }

        private void btOK_Click(object sender, System.EventArgs e)
        {
            // Only the first project receives the equipment and calculation settings.
            _elmeTia.GeoData.Projects[0].energyEquipment = _eawGUI.AnlageXMLStr;
            _elmeTia.GeoData.Projects[0].energySettings = _elmeTia.CombineCalcDataAndProjectData(_eawGUI.CalcDataStr, _eawGUI.ProjectDataStr);

            // Detach the shared panel before disposing so a later dialog's host can take it.
            ehEAW.Child = null;

            //Change to HWKB ui
            _elmeTia.InitHWKB();

            // The DialogResult of OK set in InitializeComponent is what the ShowDialog call in
            // OpenDialog returns.
            Dispose();
        }

        private void btCancel_Click(object sender, System.EventArgs e)
        {
            ehEAW.Child = null;
            Dispose();
        }

        private void btOIBSettings_Click(object sender, System.EventArgs e)
        {
            _elmeTia.OIBSettings(_elmeTia.GeoData);
            // Refit the panel to the host after the settings dialog returns.
            _eawGUI.ResizeControl(ehEAW.Width, ehEAW.Height);
        }

        private void eawGUIDlg_Resize(object sender, System.EventArgs e)
        {
            _eawGUI.ResizeControl(ehEAW.Width, ehEAW.Height);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Sizes, positions and button texts come from the form's resource file. Each button's
        /// Click is wired to its handler here, and the form's Resize is wired to eawGUIDlg_Resize.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(eawGUIDlg));
            this.kryptonPanel = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            this.btOIBSettings = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.btCancel = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.btOK = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.ehEAW = new System.Windows.Forms.Integration.ElementHost();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonPanel)).BeginInit();
            this.kryptonPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // kryptonPanel
            // 
            this.kryptonPanel.Controls.Add(this.btOIBSettings);
            this.kryptonPanel.Controls.Add(this.btCancel);
            this.kryptonPanel.Controls.Add(this.btOK);
            this.kryptonPanel.Controls.Add(this.ehEAW);
            resources.ApplyResources(this.kryptonPanel, "kryptonPanel");
            this.kryptonPanel.Name = "kryptonPanel";
            // 
            // btOIBSettings
            // 
            resources.ApplyResources(this.btOIBSettings, "btOIBSettings");
            this.btOIBSettings.Name = "btOIBSettings";
            this.btOIBSettings.Values.Text = resources.GetString("btOIBSettings.Values.Text");
            this.btOIBSettings.Click += new System.EventHandler(this.btOIBSettings_Click);
            // 
            // btCancel
            // 
            resources.ApplyResources(this.btCancel, "btCancel");
            this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btCancel.Name = "btCancel";
            this.btCancel.Values.Text = resources.GetString("btCancel.Values.Text");
            this.btCancel.Click += new System.EventHandler(this.btCancel_Click);
            // 
            // btOK
            // 
            resources.ApplyResources(this.btOK, "btOK");
            this.btOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btOK.Name = "btOK";
            this.btOK.Values.Text = resources.GetString("btOK.Values.Text");
            this.btOK.Click += new System.EventHandler(this.btOK_Click);
            // 
            // ehEAW
            // 
            resources.ApplyResources(this.ehEAW, "ehEAW");
            this.ehEAW.Name = "ehEAW";
            this.ehEAW.Child = null;
            // 
            // eawGUIDlg
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ControlBox = false;
            this.Controls.Add(this.kryptonPanel);
            this.Name = "eawGUIDlg";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Resize += new System.EventHandler(this.eawGUIDlg_Resize);
            ((System.ComponentModel.ISupportInitialize)(this.kryptonPanel)).EndInit();
            this.kryptonPanel.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }
}
