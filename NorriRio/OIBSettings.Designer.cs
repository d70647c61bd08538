namespace NorriRio
{
    partial class OIBSettings
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(OIBSettings));
            this.gbCadastralSettings = new ComponentFactory.Krypton.Toolkit.KryptonGroupBox();
            this.btChooseKG = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.lCadastralDistrict = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.tbCadastralDistrict = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lCadastralNumber = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lSeaHeightUnit = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.tbCadastralNumber = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.tbSeaHeight = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lSeaHeight = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.gbProjectSettings = new ComponentFactory.Krypton.Toolkit.KryptonGroupBox();
            this.lPropertyNumber = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.tbPropertyNumber = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lBuildingPart = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.tbBuildingPart = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lGWRNumber = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.tbGWRNumber = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lStreet = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.tbStreet = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.tbCity = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lHouseNumber = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lCity = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.tbHouseNumber = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.tbZipCode = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lZipCode = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lProjectName = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.tbProjectName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.gbOIBSettings = new ComponentFactory.Krypton.Toolkit.KryptonGroupBox();
            this.lProvisionAddendum = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.cbProvince = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.lProvince = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lBuildingType = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lConstructionType = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lProvision = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.cbBuildingType = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.cbConstructionType = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.cbProvision = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.lBuildingYear = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.tbBuildingYear = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.gbUserSettings = new ComponentFactory.Krypton.Toolkit.KryptonGroupBox();
            this.lUSerCompany = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.tbUserCompany = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lUserFirstName = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.tbUserFirstName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lUserTitle = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.tbUserTitle = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.dtpValidUntil = new ComponentFactory.Krypton.Toolkit.KryptonDateTimePicker();
            this.lValidUntil = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.dtpIssueDate = new ComponentFactory.Krypton.Toolkit.KryptonDateTimePicker();
            this.lIssueDate = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lLastModification = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lUserName = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.tbUserName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.oibMainPanel = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            this.btLoadDefaults = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.btSaveDefaults = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.btCancel = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.btOK = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.dtpLastModification = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            ((System.ComponentModel.ISupportInitialize)(this.gbCadastralSettings)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gbCadastralSettings.Panel)).BeginInit();
            this.gbCadastralSettings.Panel.SuspendLayout();
            this.gbCadastralSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gbProjectSettings)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gbProjectSettings.Panel)).BeginInit();
            this.gbProjectSettings.Panel.SuspendLayout();
            this.gbProjectSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gbOIBSettings)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gbOIBSettings.Panel)).BeginInit();
            this.gbOIBSettings.Panel.SuspendLayout();
            this.gbOIBSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cbProvince)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cbBuildingType)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cbConstructionType)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cbProvision)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gbUserSettings)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gbUserSettings.Panel)).BeginInit();
            this.gbUserSettings.Panel.SuspendLayout();
            this.gbUserSettings.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.oibMainPanel)).BeginInit();
            this.oibMainPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // gbCadastralSettings
            // 
            this.gbCadastralSettings.CaptionOverlap = 1D;
            resources.ApplyResources(this.gbCadastralSettings, "gbCadastralSettings");
            this.gbCadastralSettings.Name = "gbCadastralSettings";
            // 
            // gbCadastralSettings.Panel
            // 
            this.gbCadastralSettings.Panel.Controls.Add(this.btChooseKG);
            this.gbCadastralSettings.Panel.Controls.Add(this.lCadastralDistrict);
            this.gbCadastralSettings.Panel.Controls.Add(this.tbCadastralDistrict);
            this.gbCadastralSettings.Panel.Controls.Add(this.lCadastralNumber);
            this.gbCadastralSettings.Panel.Controls.Add(this.lSeaHeightUnit);
            this.gbCadastralSettings.Panel.Controls.Add(this.tbCadastralNumber);
            this.gbCadastralSettings.Panel.Controls.Add(this.tbSeaHeight);
            this.gbCadastralSettings.Panel.Controls.Add(this.lSeaHeight);
            this.gbCadastralSettings.Values.Heading = resources.GetString("gbCadastralSettings.Values.Heading");
            // 
            // btChooseKG
            // 
            resources.ApplyResources(this.btChooseKG, "btChooseKG");
            this.btChooseKG.Name = "btChooseKG";
            this.btChooseKG.Values.Text = resources.GetString("btChooseKG.Values.Text");
            this.btChooseKG.Click += new System.EventHandler(this.btChooseKG_Click);
            // 
            // lCadastralDistrict
            // 
            resources.ApplyResources(this.lCadastralDistrict, "lCadastralDistrict");
            this.lCadastralDistrict.Name = "lCadastralDistrict";
            this.lCadastralDistrict.Values.Text = resources.GetString("lCadastralDistrict.Values.Text");
            // 
            // tbCadastralDistrict
            // 
            resources.ApplyResources(this.tbCadastralDistrict, "tbCadastralDistrict");
            this.tbCadastralDistrict.Name = "tbCadastralDistrict";
            this.tbCadastralDistrict.ReadOnly = true;
            this.tbCadastralDistrict.TabStop = false;
            this.tbCadastralDistrict.TextChanged += new System.EventHandler(this.TextBox_TextChanged);
            // 
            // lCadastralNumber
            // 
            resources.ApplyResources(this.lCadastralNumber, "lCadastralNumber");
            this.lCadastralNumber.Name = "lCadastralNumber";
            this.lCadastralNumber.Values.Text = resources.GetString("lCadastralNumber.Values.Text");
            // 
            // lSeaHeightUnit
            // 
            resources.ApplyResources(this.lSeaHeightUnit, "lSeaHeightUnit");
            this.lSeaHeightUnit.Name = "lSeaHeightUnit";
            this.lSeaHeightUnit.Values.Text = resources.GetString("lSeaHeightUnit.Values.Text");
            // 
            // tbCadastralNumber
            // 
            resources.ApplyResources(this.tbCadastralNumber, "tbCadastralNumber");
            this.tbCadastralNumber.Name = "tbCadastralNumber";
            this.tbCadastralNumber.ReadOnly = true;
            this.tbCadastralNumber.TabStop = false;
            this.tbCadastralNumber.TextChanged += new System.EventHandler(this.TextBox_TextChanged);
            // 
            // tbSeaHeight
            // 
            resources.ApplyResources(this.tbSeaHeight, "tbSeaHeight");
            this.tbSeaHeight.Name = "tbSeaHeight";
            this.tbSeaHeight.ReadOnly = true;
            this.tbSeaHeight.TabStop = false;
            this.tbSeaHeight.TextChanged += new System.EventHandler(this.TextBox_TextChanged);
            // 
            // lSeaHeight
            // 
            resources.ApplyResources(this.lSeaHeight, "lSeaHeight");
            this.lSeaHeight.Name = "lSeaHeight";
            this.lSeaHeight.Values.Text = resources.GetString("lSeaHeight.Values.Text");
            // 
            // gbProjectSettings
            // 
            this.gbProjectSettings.CaptionOverlap = 1D;
            resources.ApplyResources(this.gbProjectSettings, "gbProjectSettings");
            this.gbProjectSettings.Name = "gbProjectSettings";
            // 
            // gbProjectSettings.Panel
            // 
            this.gbProjectSettings.Panel.Controls.Add(this.lPropertyNumber);
            this.gbProjectSettings.Panel.Controls.Add(this.tbPropertyNumber);
            this.gbProjectSettings.Panel.Controls.Add(this.lBuildingPart);
            this.gbProjectSettings.Panel.Controls.Add(this.tbBuildingPart);
            this.gbProjectSettings.Panel.Controls.Add(this.lGWRNumber);
            this.gbProjectSettings.Panel.Controls.Add(this.tbGWRNumber);
            this.gbProjectSettings.Panel.Controls.Add(this.lStreet);
            this.gbProjectSettings.Panel.Controls.Add(this.tbStreet);
            this.gbProjectSettings.Panel.Controls.Add(this.tbCity);
            this.gbProjectSettings.Panel.Controls.Add(this.lHouseNumber);
            this.gbProjectSettings.Panel.Controls.Add(this.lCity);
            this.gbProjectSettings.Panel.Controls.Add(this.tbHouseNumber);
            this.gbProjectSettings.Panel.Controls.Add(this.tbZipCode);
            this.gbProjectSettings.Panel.Controls.Add(this.lZipCode);
            this.gbProjectSettings.Panel.Controls.Add(this.lProjectName);
            this.gbProjectSettings.Panel.Controls.Add(this.tbProjectName);
            this.gbProjectSettings.Values.Heading = resources.GetString("gbProjectSettings.Values.Heading");
            // 
            // lPropertyNumber
            // 
            resources.ApplyResources(this.lPropertyNumber, "lPropertyNumber");
            this.lPropertyNumber.Name = "lPropertyNumber";
            this.lPropertyNumber.Values.Text = resources.GetString("lPropertyNumber.Values.Text");
            // 
            // tbPropertyNumber
            // 
            this.tbPropertyNumber.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            resources.ApplyResources(this.tbPropertyNumber, "tbPropertyNumber");
            this.tbPropertyNumber.Name = "tbPropertyNumber";
            // 
            // lBuildingPart
            // 
            resources.ApplyResources(this.lBuildingPart, "lBuildingPart");
            this.lBuildingPart.Name = "lBuildingPart";
            this.lBuildingPart.Values.Text = resources.GetString("lBuildingPart.Values.Text");
            // 
            // tbBuildingPart
            // 
            this.tbBuildingPart.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            resources.ApplyResources(this.tbBuildingPart, "tbBuildingPart");
            this.tbBuildingPart.Name = "tbBuildingPart";
            // 
            // lGWRNumber
            // 
            resources.ApplyResources(this.lGWRNumber, "lGWRNumber");
            this.lGWRNumber.Name = "lGWRNumber";
            this.lGWRNumber.Values.Text = resources.GetString("lGWRNumber.Values.Text");
            // 
            // tbGWRNumber
            // 
            this.tbGWRNumber.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            resources.ApplyResources(this.tbGWRNumber, "tbGWRNumber");
            this.tbGWRNumber.Name = "tbGWRNumber";
            this.tbGWRNumber.TextChanged += new System.EventHandler(this.TextBox_TextChanged);
            // 
            // lStreet
            // 
            resources.ApplyResources(this.lStreet, "lStreet");
            this.lStreet.Name = "lStreet";
            this.lStreet.Values.Text = resources.GetString("lStreet.Values.Text");
            // 
            // tbStreet
            // 
            this.tbStreet.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            resources.ApplyResources(this.tbStreet, "tbStreet");
            this.tbStreet.Name = "tbStreet";
            this.tbStreet.TextChanged += new System.EventHandler(this.TextBox_TextChanged);
            // 
            // tbCity
            // 
            resources.ApplyResources(this.tbCity, "tbCity");
            this.tbCity.Name = "tbCity";
            this.tbCity.TextChanged += new System.EventHandler(this.TextBox_TextChanged);
            // 
            // lHouseNumber
            // 
            resources.ApplyResources(this.lHouseNumber, "lHouseNumber");
            this.lHouseNumber.Name = "lHouseNumber";
            this.lHouseNumber.Values.Text = resources.GetString("lHouseNumber.Values.Text");
            // 
            // lCity
            // 
            resources.ApplyResources(this.lCity, "lCity");
            this.lCity.Name = "lCity";
            this.lCity.Values.Text = resources.GetString("lCity.Values.Text");
            // 
            // tbHouseNumber
            // 
            this.tbHouseNumber.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            resources.ApplyResources(this.tbHouseNumber, "tbHouseNumber");
            this.tbHouseNumber.Name = "tbHouseNumber";
            this.tbHouseNumber.TextChanged += new System.EventHandler(this.TextBox_TextChanged);
            // 
            // tbZipCode
            // 
            resources.ApplyResources(this.tbZipCode, "tbZipCode");
            this.tbZipCode.Name = "tbZipCode";
            this.tbZipCode.TextChanged += new System.EventHandler(this.TextBox_TextChanged);
            // 
            // lZipCode
            // 
            resources.ApplyResources(this.lZipCode, "lZipCode");
            this.lZipCode.Name = "lZipCode";
            this.lZipCode.Values.Text = resources.GetString("lZipCode.Values.Text");
            // 
            // lProjectName
            // 
            resources.ApplyResources(this.lProjectName, "lProjectName");
            this.lProjectName.Name = "lProjectName";
            this.lProjectName.Values.Text = resources.GetString("lProjectName.Values.Text");
            // 
            // tbProjectName
            // 
            resources.ApplyResources(this.tbProjectName, "tbProjectName");
            this.tbProjectName.Name = "tbProjectName";
            this.tbProjectName.TextChanged += new System.EventHandler(this.TextBox_TextChanged);
            // 
            // gbOIBSettings
            // 
            this.gbOIBSettings.CaptionOverlap = 1D;
            resources.ApplyResources(this.gbOIBSettings, "gbOIBSettings");
            this.gbOIBSettings.Name = "gbOIBSettings";
            // 
            // gbOIBSettings.Panel
            // 
            this.gbOIBSettings.Panel.Controls.Add(this.lProvisionAddendum);
            this.gbOIBSettings.Panel.Controls.Add(this.cbProvince);
            this.gbOIBSettings.Panel.Controls.Add(this.lProvince);
            this.gbOIBSettings.Panel.Controls.Add(this.lBuildingType);
            this.gbOIBSettings.Panel.Controls.Add(this.lConstructionType);
            this.gbOIBSettings.Panel.Controls.Add(this.lProvision);
            this.gbOIBSettings.Panel.Controls.Add(this.cbBuildingType);
            this.gbOIBSettings.Panel.Controls.Add(this.cbConstructionType);
            this.gbOIBSettings.Panel.Controls.Add(this.cbProvision);
            this.gbOIBSettings.Panel.Controls.Add(this.lBuildingYear);
            this.gbOIBSettings.Panel.Controls.Add(this.tbBuildingYear);
            this.gbOIBSettings.Values.Heading = resources.GetString("gbOIBSettings.Values.Heading");
            // 
            // lProvisionAddendum
            // 
            resources.ApplyResources(this.lProvisionAddendum, "lProvisionAddendum");
            this.lProvisionAddendum.Name = "lProvisionAddendum";
            this.lProvisionAddendum.Values.Text = resources.GetString("lProvisionAddendum.Values.Text");
            // 
            // cbProvince
            // 
            this.cbProvince.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbProvince.DropDownWidth = 121;
            resources.ApplyResources(this.cbProvince, "cbProvince");
            this.cbProvince.Name = "cbProvince";
            // 
            // lProvince
            // 
            resources.ApplyResources(this.lProvince, "lProvince");
            this.lProvince.Name = "lProvince";
            this.lProvince.Values.Text = resources.GetString("lProvince.Values.Text");
            // 
            // lBuildingType
            // 
            resources.ApplyResources(this.lBuildingType, "lBuildingType");
            this.lBuildingType.Name = "lBuildingType";
            this.lBuildingType.Values.Text = resources.GetString("lBuildingType.Values.Text");
            // 
            // lConstructionType
            // 
            resources.ApplyResources(this.lConstructionType, "lConstructionType");
            this.lConstructionType.Name = "lConstructionType";
            this.lConstructionType.Values.Text = resources.GetString("lConstructionType.Values.Text");
            // 
            // lProvision
            // 
            resources.ApplyResources(this.lProvision, "lProvision");
            this.lProvision.Name = "lProvision";
            this.lProvision.Values.Text = resources.GetString("lProvision.Values.Text");
            // 
            // cbBuildingType
            // 
            this.cbBuildingType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbBuildingType.DropDownWidth = 121;
            resources.ApplyResources(this.cbBuildingType, "cbBuildingType");
            this.cbBuildingType.Name = "cbBuildingType";
            // 
            // cbConstructionType
            // 
            this.cbConstructionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbConstructionType.DropDownWidth = 121;
            resources.ApplyResources(this.cbConstructionType, "cbConstructionType");
            this.cbConstructionType.Name = "cbConstructionType";
            // 
            // cbProvision
            // 
            this.cbProvision.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbProvision.DropDownWidth = 121;
            resources.ApplyResources(this.cbProvision, "cbProvision");
            this.cbProvision.Name = "cbProvision";
            // 
            // lBuildingYear
            // 
            resources.ApplyResources(this.lBuildingYear, "lBuildingYear");
            this.lBuildingYear.Name = "lBuildingYear";
            this.lBuildingYear.Values.Text = resources.GetString("lBuildingYear.Values.Text");
            // 
            // tbBuildingYear
            // 
            resources.ApplyResources(this.tbBuildingYear, "tbBuildingYear");
            this.tbBuildingYear.Maximum = new decimal(new int[] {
            2100,
            0,
            0,
            0});
            this.tbBuildingYear.Minimum = new decimal(new int[] {
            1650,
            0,
            0,
            0});
            this.tbBuildingYear.Name = "tbBuildingYear";
            this.tbBuildingYear.Value = new decimal(new int[] {
            2010,
            0,
            0,
            0});
            // 
            // gbUserSettings
            // 
            this.gbUserSettings.CaptionOverlap = 1D;
            resources.ApplyResources(this.gbUserSettings, "gbUserSettings");
            this.gbUserSettings.Name = "gbUserSettings";
            // 
            // gbUserSettings.Panel
            // 
            this.gbUserSettings.Panel.Controls.Add(this.dtpLastModification);
            this.gbUserSettings.Panel.Controls.Add(this.lUSerCompany);
            this.gbUserSettings.Panel.Controls.Add(this.tbUserCompany);
            this.gbUserSettings.Panel.Controls.Add(this.lUserFirstName);
            this.gbUserSettings.Panel.Controls.Add(this.tbUserFirstName);
            this.gbUserSettings.Panel.Controls.Add(this.lUserTitle);
            this.gbUserSettings.Panel.Controls.Add(this.tbUserTitle);
            this.gbUserSettings.Panel.Controls.Add(this.dtpValidUntil);
            this.gbUserSettings.Panel.Controls.Add(this.lValidUntil);
            this.gbUserSettings.Panel.Controls.Add(this.dtpIssueDate);
            this.gbUserSettings.Panel.Controls.Add(this.lIssueDate);
            this.gbUserSettings.Panel.Controls.Add(this.lLastModification);
            this.gbUserSettings.Panel.Controls.Add(this.lUserName);
            this.gbUserSettings.Panel.Controls.Add(this.tbUserName);
            this.gbUserSettings.Values.Heading = resources.GetString("gbUserSettings.Values.Heading");
            // 
            // lUSerCompany
            // 
            resources.ApplyResources(this.lUSerCompany, "lUSerCompany");
            this.lUSerCompany.Name = "lUSerCompany";
            this.lUSerCompany.Values.Text = resources.GetString("lUSerCompany.Values.Text");
            // 
            // tbUserCompany
            // 
            this.tbUserCompany.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            resources.ApplyResources(this.tbUserCompany, "tbUserCompany");
            this.tbUserCompany.Name = "tbUserCompany";
            // 
            // lUserFirstName
            // 
            resources.ApplyResources(this.lUserFirstName, "lUserFirstName");
            this.lUserFirstName.Name = "lUserFirstName";
            this.lUserFirstName.Values.Text = resources.GetString("lUserFirstName.Values.Text");
            // 
            // tbUserFirstName
            // 
            resources.ApplyResources(this.tbUserFirstName, "tbUserFirstName");
            this.tbUserFirstName.Name = "tbUserFirstName";
            // 
            // lUserTitle
            // 
            resources.ApplyResources(this.lUserTitle, "lUserTitle");
            this.lUserTitle.Name = "lUserTitle";
            this.lUserTitle.Values.Text = resources.GetString("lUserTitle.Values.Text");
            // 
            // tbUserTitle
            // 
            this.tbUserTitle.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            resources.ApplyResources(this.tbUserTitle, "tbUserTitle");
            this.tbUserTitle.Name = "tbUserTitle";
            // 
            // dtpValidUntil
            // 
            this.dtpValidUntil.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            resources.ApplyResources(this.dtpValidUntil, "dtpValidUntil");
            this.dtpValidUntil.Name = "dtpValidUntil";
            // 
            // lValidUntil
            // 
            resources.ApplyResources(this.lValidUntil, "lValidUntil");
            this.lValidUntil.Name = "lValidUntil";
            this.lValidUntil.Values.Text = resources.GetString("lValidUntil.Values.Text");
            // 
            // dtpIssueDate
            // 
            this.dtpIssueDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            resources.ApplyResources(this.dtpIssueDate, "dtpIssueDate");
            this.dtpIssueDate.Name = "dtpIssueDate";
            // 
            // lIssueDate
            // 
            resources.ApplyResources(this.lIssueDate, "lIssueDate");
            this.lIssueDate.Name = "lIssueDate";
            this.lIssueDate.Values.Text = resources.GetString("lIssueDate.Values.Text");
            // 
            // lLastModification
            // 
            resources.ApplyResources(this.lLastModification, "lLastModification");
            this.lLastModification.Name = "lLastModification";
            this.lLastModification.Values.Text = resources.GetString("lLastModification.Values.Text");
            // 
            // lUserName
            // 
            resources.ApplyResources(this.lUserName, "lUserName");
            this.lUserName.Name = "lUserName";
            this.lUserName.Values.Text = resources.GetString("lUserName.Values.Text");
            // 
            // tbUserName
            // 
            resources.ApplyResources(this.tbUserName, "tbUserName");
            this.tbUserName.Name = "tbUserName";
            this.tbUserName.TextChanged += new System.EventHandler(this.TextBox_TextChanged);
            // 
            // oibMainPanel
            // 
            this.oibMainPanel.Controls.Add(this.btLoadDefaults);
            this.oibMainPanel.Controls.Add(this.btSaveDefaults);
            this.oibMainPanel.Controls.Add(this.gbUserSettings);
            this.oibMainPanel.Controls.Add(this.gbCadastralSettings);
            this.oibMainPanel.Controls.Add(this.gbProjectSettings);
            this.oibMainPanel.Controls.Add(this.gbOIBSettings);
            this.oibMainPanel.Controls.Add(this.btCancel);
            this.oibMainPanel.Controls.Add(this.btOK);
            resources.ApplyResources(this.oibMainPanel, "oibMainPanel");
            this.oibMainPanel.Name = "oibMainPanel";
            // 
            // btLoadDefaults
            // 
            resources.ApplyResources(this.btLoadDefaults, "btLoadDefaults");
            this.btLoadDefaults.Name = "btLoadDefaults";
            this.btLoadDefaults.Values.Text = resources.GetString("btLoadDefaults.Values.Text");
            this.btLoadDefaults.Click += new System.EventHandler(this.btLoadDefaults_Click);
            // 
            // btSaveDefaults
            // 
            resources.ApplyResources(this.btSaveDefaults, "btSaveDefaults");
            this.btSaveDefaults.Name = "btSaveDefaults";
            this.btSaveDefaults.Values.Text = resources.GetString("btSaveDefaults.Values.Text");
            this.btSaveDefaults.Click += new System.EventHandler(this.btSaveDefaults_Click);
            // 
            // btCancel
            // 
            resources.ApplyResources(this.btCancel, "btCancel");
            this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btCancel.Name = "btCancel";
            this.btCancel.Values.Text = resources.GetString("btCancel.Values.Text");
            // 
            // btOK
            // 
            resources.ApplyResources(this.btOK, "btOK");
            this.btOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btOK.Name = "btOK";
            this.btOK.Values.Text = resources.GetString("btOK.Values.Text");
            this.btOK.Click += new System.EventHandler(this.btOK_Click);
            // 
            // dtpLastModification
            // 
            this.dtpLastModification.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            resources.ApplyResources(this.dtpLastModification, "dtpLastModification");
            this.dtpLastModification.Name = "dtpLastModification";
            // 
            // OIBSettings
            // 
            this.AcceptButton = this.btOK;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btCancel;
            this.ControlBox = false;
            this.Controls.Add(this.oibMainPanel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "OIBSettings";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.OIBSettings_FormClosing);
            this.Load += new System.EventHandler(this.ProjectSettings_Load);
            this.Shown += new System.EventHandler(this.OIBSettings_Shown);
            ((System.ComponentModel.ISupportInitialize)(this.gbCadastralSettings.Panel)).EndInit();
            this.gbCadastralSettings.Panel.ResumeLayout(false);
            this.gbCadastralSettings.Panel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gbCadastralSettings)).EndInit();
            this.gbCadastralSettings.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gbProjectSettings.Panel)).EndInit();
            this.gbProjectSettings.Panel.ResumeLayout(false);
            this.gbProjectSettings.Panel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gbProjectSettings)).EndInit();
            this.gbProjectSettings.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gbOIBSettings.Panel)).EndInit();
            this.gbOIBSettings.Panel.ResumeLayout(false);
            this.gbOIBSettings.Panel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gbOIBSettings)).EndInit();
            this.gbOIBSettings.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.cbProvince)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cbBuildingType)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cbConstructionType)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cbProvision)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gbUserSettings.Panel)).EndInit();
            this.gbUserSettings.Panel.ResumeLayout(false);
            this.gbUserSettings.Panel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gbUserSettings)).EndInit();
            this.gbUserSettings.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.oibMainPanel)).EndInit();
            this.oibMainPanel.ResumeLayout(false);
            this.ResumeLayout(false);

        }

		#endregion
				
		private ComponentFactory.Krypton.Toolkit.KryptonPanel oibMainPanel;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lProvince;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lBuildingType;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lProvision;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lConstructionType;
		private ComponentFactory.Krypton.Toolkit.KryptonButton btCancel;
		private ComponentFactory.Krypton.Toolkit.KryptonButton btOK;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lBuildingYear;
        internal ComponentFactory.Krypton.Toolkit.KryptonComboBox cbProvision;
        internal ComponentFactory.Krypton.Toolkit.KryptonComboBox cbConstructionType;
        internal ComponentFactory.Krypton.Toolkit.KryptonComboBox cbBuildingType;
        internal ComponentFactory.Krypton.Toolkit.KryptonComboBox cbProvince;
        internal ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown tbBuildingYear;
		private ComponentFactory.Krypton.Toolkit.KryptonButton btChooseKG;
		private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbHouseNumber;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lHouseNumber;
		private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbCadastralDistrict;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lCadastralDistrict;
		private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbStreet;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lStreet;
		private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbCity;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lCity;
		private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbZipCode;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lZipCode;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lSeaHeightUnit;
		private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbSeaHeight;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lSeaHeight;
		private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbCadastralNumber;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lCadastralNumber;
        private ComponentFactory.Krypton.Toolkit.KryptonGroupBox gbOIBSettings;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbProjectName;
		private ComponentFactory.Krypton.Toolkit.KryptonLabel lProjectName;
        private ComponentFactory.Krypton.Toolkit.KryptonGroupBox gbCadastralSettings;
        private ComponentFactory.Krypton.Toolkit.KryptonGroupBox gbProjectSettings;
        private ComponentFactory.Krypton.Toolkit.KryptonGroupBox gbUserSettings;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lLastModification;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lUserName;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbUserName;
        private ComponentFactory.Krypton.Toolkit.KryptonDateTimePicker dtpValidUntil;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lValidUntil;
        private ComponentFactory.Krypton.Toolkit.KryptonDateTimePicker dtpIssueDate;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lIssueDate;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lGWRNumber;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbGWRNumber;
        internal ComponentFactory.Krypton.Toolkit.KryptonButton btLoadDefaults;
        internal ComponentFactory.Krypton.Toolkit.KryptonButton btSaveDefaults;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lBuildingPart;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbBuildingPart;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lProvisionAddendum;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lUSerCompany;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbUserCompany;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lUserFirstName;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbUserFirstName;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lUserTitle;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbUserTitle;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lPropertyNumber;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox tbPropertyNumber;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox dtpLastModification;
    }
}
