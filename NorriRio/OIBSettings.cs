/*
 * Backs a modal dialog that edits the single project record at index 0 of the GeoData projects
 * table, plus a few application-wide defaults. The constructor fills empty record fields with
 * defaults, loads the four combo lists from a per-country XML file under the Data folder, and
 * copies every record field into a control, so the record is changed before the user does
 * anything. OK writes all controls back to the record and stores the combo and year choices as new
 * app defaults; FormClosing then re-runs the default assignment on the _ect object. Separate
 * buttons save or load the same fields as a small XML file. Text boxes are highlighted while
 * required ones are empty.
 */
using System;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Security;
using System.Windows.Forms;
using System.Xml;
using System.Xml.XPath;
using ComponentFactory.Krypton.Toolkit;
using NorriRio.Properties;
using ECOKRNL_NET;
using XPathPlus;

namespace NorriRio
{
    public partial class OIBSettings : KryptonForm
    {
        // Class to set the default OIB settings

        #region Declarations
        private Ecotech _ect;
        /// <summary>
        /// Same object as _ect._globals, cached in the constructor; the code reaches app settings
        /// through both paths interchangeably.
        /// </summary>
        private Globals _globals;
        #endregion

        #region OIB Settings Dialog
        /// <summary>
        /// Requires that ect.GeoData.Projects holds at least one row, since every step indexes row
        /// 0. The order matters: Country must be resolved before the list file path is built. Each
        /// combo list is filled before its Text is set, so the stored value replaces the first-item
        /// selection that FillComboBox makes.
        /// </summary>
        public OIBSettings(Ecotech ect)
        {
            _ect = ect;
            _globals = ect._globals;

            InitializeComponent();

            // A missing country is taken from the app setting and written into the row, so the
            // lookup file below and later opens use the same country.
            if (_ect.GeoData.Projects[0].IsCountryNull())
                _ect.GeoData.Projects[0].Country = _globals.AppSettings.App_Country;

            // Opens Data\<Country>.xml below the startup folder; XPathDocument throws if the file
            // is absent, so each country value in use needs such a file.
            XPathDocument defaultFile = new XPathDocument(Application.StartupPath + "\\Data\\" + _ect.GeoData.Projects[0].Country + ".xml");
            XPathNavigator nav = defaultFile.CreateNavigator();

            // Each list gets the text of every child element under its group, in document order;
            // an empty group leaves that combo disabled.
            FillComboBox(cbProvince, nav.Select("/EcoProjectSettingValues/Provinces/*"));
            FillComboBox(cbConstructionType, nav.Select("/EcoProjectSettingValues/ConstructionTypes/*"));
            FillComboBox(cbBuildingType, nav.Select("/EcoProjectSettingValues/BuildingTypes/*"));
            FillComboBox(cbProvision, nav.Select("/EcoProjectSettingValues/Provisions/*"));
            // Building year can be edited for any country except the exact string "Germany"; the
            // value is still loaded and saved below either way.
            tbBuildingYear.Enabled = _ect.GeoData.Projects[0].Country != "Germany";

            // An empty building year takes the saved app default, or the current year as invariant
            // digits when that default is blank or whitespace. The value lands in a numeric box
            // that the designer limits to 1650 through 2100.
            if (_ect.GeoData.Projects[0].IsBuildingYearNull())
                _ect.GeoData.Projects[0].BuildingYear = string.IsNullOrWhiteSpace(_globals.AppSettings.App_DefaultU_LU_BuildingYear) ? DateTime.Now.Year.ToString(CultureInfo.InvariantCulture) : _globals.AppSettings.App_DefaultU_LU_BuildingYear;
            tbBuildingYear.Text = _ect.GeoData.Projects[0].BuildingYear;

            // Building type, construction type, province and provision each fall back to the app
            // defaults that SaveData wrote on the last OK, so a new project starts from the
            // previous choices.
            if (_ect.GeoData.Projects[0].IsBuildingTypeNull())
                _ect.GeoData.Projects[0].BuildingType = _ect._globals.AppSettings.App_DefaultU_LU_BuildingType;
            cbBuildingType.Text = _ect.GeoData.Projects[0].BuildingType;

            if (_ect.GeoData.Projects[0].IsConstructionTypeNull())
                _ect.GeoData.Projects[0].ConstructionType = _ect._globals.AppSettings.App_DefaultU_LU_ConstructionType;
            cbConstructionType.Text = _ect.GeoData.Projects[0].ConstructionType;

            if (_ect.GeoData.Projects[0].IsProvinceNull())
                _ect.GeoData.Projects[0].Province = _ect._globals.AppSettings.App_DefaultU_LU_Province;
            cbProvince.Text = _ect.GeoData.Projects[0].Province;

            if (_ect.GeoData.Projects[0].IsProvisionNull())
                _ect.GeoData.Projects[0].Provision = _ect._globals.AppSettings.App_DefaultU_LU_Provision;
            cbProvision.Text = _ect.GeoData.Projects[0].Provision;

            // Null address and identification fields become empty strings, so after this dialog
            // opens the row holds no nulls for them and the text boxes get a plain value.
            if (_ect.GeoData.Projects[0].IsProjectNameNull()) _ect.GeoData.Projects[0].ProjectName = "";
            tbProjectName.Text = _ect.GeoData.Projects[0].ProjectName;
            if (_ect.GeoData.Projects[0].IsBuildingPartNull()) _ect.GeoData.Projects[0].BuildingPart = "";
            tbBuildingPart.Text = _ect.GeoData.Projects[0].BuildingPart;
            if (_ect.GeoData.Projects[0].IsZIPNull()) _ect.GeoData.Projects[0].ZIP = "";
            tbZipCode.Text = _ect.GeoData.Projects[0].ZIP;
            if (_ect.GeoData.Projects[0].IsCityNull()) _ect.GeoData.Projects[0].City = "";
            tbCity.Text = _ect.GeoData.Projects[0].City;
            if (_ect.GeoData.Projects[0].IsStreetNull()) _ect.GeoData.Projects[0].Street = "";
            tbStreet.Text = _ect.GeoData.Projects[0].Street;
            if (_ect.GeoData.Projects[0].IsHouseNumberNull()) _ect.GeoData.Projects[0].HouseNumber = "";
            tbHouseNumber.Text = _ect.GeoData.Projects[0].HouseNumber;
            if (_ect.GeoData.Projects[0].IsPropertyNumberNull()) _ect.GeoData.Projects[0].PropertyNumber = "";
            tbPropertyNumber.Text = _ect.GeoData.Projects[0].PropertyNumber;
            if (_ect.GeoData.Projects[0].IsGWRNumberNull()) _ect.GeoData.Projects[0].GWRNumber = "";
            tbGWRNumber.Text = _ect.GeoData.Projects[0].GWRNumber;

            // Here whitespace-only values are reset as well; user name alone falls back to the
            // logged-in account name from Environment.UserName instead of an empty string.
            if (_ect.GeoData.Projects[0].IsUserTitleNull() || string.IsNullOrWhiteSpace(_ect.GeoData.Projects[0].UserTitle))
                _ect.GeoData.Projects[0].UserTitle = "";
            tbUserTitle.Text = _ect.GeoData.Projects[0].UserTitle;
            if (_ect.GeoData.Projects[0].IsUserFirstNameNull() || string.IsNullOrWhiteSpace(_ect.GeoData.Projects[0].UserFirstName))
                _ect.GeoData.Projects[0].UserFirstName = "";
            tbUserFirstName.Text = _ect.GeoData.Projects[0].UserFirstName;
            if (_ect.GeoData.Projects[0].IsUserNameNull() || string.IsNullOrWhiteSpace(_ect.GeoData.Projects[0].UserName))
                _ect.GeoData.Projects[0].UserName = Environment.UserName;
            tbUserName.Text = _ect.GeoData.Projects[0].UserName;
            if (_ect.GeoData.Projects[0].IsUserCompanyNull() || string.IsNullOrWhiteSpace(_ect.GeoData.Projects[0].UserCompany))
                _ect.GeoData.Projects[0].UserCompany = "";
            tbUserCompany.Text = _ect.GeoData.Projects[0].UserCompany;

            DateTime temp;
            // LastModificationDate is a string column. A null gets today's short date; an existing
            // value is parsed and rewritten in the current culture's short date format, and if
            // parsing fails the stored text is kept unchanged.
            if (_ect.GeoData.Projects[0].IsLastModificationDateNull())
            {
                _ect.GeoData.Projects[0].LastModificationDate = DateTime.Now.ToShortDateString();
            }
            else
            {
                try
                {
                    temp = DateTime.Parse(_ect.GeoData.Projects[0].LastModificationDate);
                    _ect.GeoData.Projects[0].LastModificationDate = temp.ToShortDateString();
                }
                catch {/*probably wrong format in project record*/}
            }
            // dtpLastModification is a plain text box with AccessibleRole None in the designer, so
            // it is exempt from the empty-field check and the date is shown and saved back as
            // typed text.
            dtpLastModification.Text = _ect.GeoData.Projects[0].LastModificationDate;
            if (_ect.GeoData.Projects[0].IsIssueDateNull())
                _ect.GeoData.Projects[0].IssueDate = DateTime.Now;
            dtpIssueDate.Value = _ect.GeoData.Projects[0].IssueDate;
            // A missing validity date is derived from the issue date just set: issue year Y gives
            // a validity date in year Y + 10 on the same day and month.
            if (_ect.GeoData.Projects[0].IsValidityDateNull())
                _ect.GeoData.Projects[0].ValidityDate = _ect.GeoData.Projects[0].IssueDate.AddYears(10);
            dtpValidUntil.Value = _ect.GeoData.Projects[0].ValidityDate;

            // The designer makes the cadastral boxes read-only, so they change only through
            // btChooseKG_Click or LoadFromXML.
            if (_ect.GeoData.Projects[0].IsCadastralDistrictNull()) _ect.GeoData.Projects[0].CadastralDistrict = "";
            tbCadastralDistrict.Text = _ect.GeoData.Projects[0].CadastralDistrict;
            if (_ect.GeoData.Projects[0].IsCadastralNumberNull()) _ect.GeoData.Projects[0].CadastralNumber = "";
            tbCadastralNumber.Text = _ect.GeoData.Projects[0].CadastralNumber;
            if (_ect.GeoData.Projects[0].IsSeaHeightNull()) _ect.GeoData.Projects[0].SeaHeight = "";
            tbSeaHeight.Text = _ect.GeoData.Projects[0].SeaHeight;

            // Called after all null fields are filled, so it sees the completed row. Nothing in
            // this class restores the previous row values on Cancel.
            _ect.UpdateECTSettings();
        }

        private void ProjectSettings_Load(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Replaces the combo's items with each node's string value from the iterator, selects the
        /// first entry when there is one, and disables the combo when the list is empty. Example:
        /// three Province elements give three items with index 0 selected; none gives an empty,
        /// disabled list.
        /// </summary>
        private void FillComboBox(KryptonComboBox cb, XPathNodeIterator xPath)
        {
            cb.Items.Clear();
            while (xPath.MoveNext())
            {
                cb.Items.Add(xPath.Current.Value);
            }
            if (cb.Items.Count > 0)
                cb.SelectedIndex = 0;
            cb.Enabled = cb.Items.Count > 0;
        }

        /// <summary>
        /// Copies every dialog control into project row 0, then records the four combo texts and
        /// the building year as app defaults and saves the settings. Those defaults are what the
        /// constructor uses for a later project whose fields are null. Runs from btOK_Click before
        /// the dialog closes, so FormClosing already sees the updated row.
        /// </summary>
        private void SaveData()
        {
            _ect.GeoData.Projects[0].ProjectName = tbProjectName.Text;
            _ect.GeoData.Projects[0].BuildingPart = tbBuildingPart.Text;
            _ect.GeoData.Projects[0].ZIP = tbZipCode.Text;
            _ect.GeoData.Projects[0].City = tbCity.Text;
            _ect.GeoData.Projects[0].Street = tbStreet.Text;
            _ect.GeoData.Projects[0].HouseNumber = tbHouseNumber.Text;
            _ect.GeoData.Projects[0].PropertyNumber = tbPropertyNumber.Text;
            _ect.GeoData.Projects[0].GWRNumber = tbGWRNumber.Text;
            _ect.GeoData.Projects[0].UserTitle = tbUserTitle.Text;
            _ect.GeoData.Projects[0].UserFirstName = tbUserFirstName.Text;
            _ect.GeoData.Projects[0].UserName = tbUserName.Text;
            _ect.GeoData.Projects[0].UserCompany = tbUserCompany.Text;
            // Stored as free text from the text box, without being parsed here.
            _ect.GeoData.Projects[0].LastModificationDate = dtpLastModification.Text;
            _ect.GeoData.Projects[0].IssueDate = dtpIssueDate.Value;
            _ect.GeoData.Projects[0].ValidityDate = dtpValidUntil.Value;
            _ect.GeoData.Projects[0].CadastralDistrict = tbCadastralDistrict.Text;
            _ect.GeoData.Projects[0].CadastralNumber = tbCadastralNumber.Text;
            _ect.GeoData.Projects[0].SeaHeight = tbSeaHeight.Text;

            _ect.GeoData.Projects[0].BuildingType = cbBuildingType.Text;
            _ect.GeoData.Projects[0].BuildingYear = tbBuildingYear.Text;
            _ect.GeoData.Projects[0].ConstructionType = cbConstructionType.Text;
            _ect.GeoData.Projects[0].Province = cbProvince.Text;
            _ect.GeoData.Projects[0].Provision = cbProvision.Text;

            // store default values gloabally
            _ect._globals.AppSettings.App_DefaultU_LU_BuildingType = cbBuildingType.Text;
            _ect._globals.AppSettings.App_DefaultU_LU_BuildingYear = tbBuildingYear.Text;
            _ect._globals.AppSettings.App_DefaultU_LU_ConstructionType = cbConstructionType.Text;
            _ect._globals.AppSettings.App_DefaultU_LU_Province = cbProvince.Text;
            _ect._globals.AppSettings.App_DefaultU_LU_Provision = cbProvision.Text;
            _ect._globals.AppSettings.Save();
        }

        /// <summary>
        /// Saves the energy settings to an xml document
        /// </summary>
        /// <returns></returns>
        private string SaveDataToXML()
        {
            // Builds the document by string concatenation. Each value passes through
            // SecurityElement.Escape so markup characters become entities; for example, "A & B" is
            // written as "A &amp; B". Element names here must match those read in LoadFromXML
            // (ZipCode, not the row's ZIP). Dates and country are not written.
            string xml = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n<ProjectEnergySettings>\n";

            xml += "	<ProjectName>" + SecurityElement.Escape(tbProjectName.Text) + "</ProjectName>\n";
            xml += "	<BuildingPart>" + SecurityElement.Escape(tbBuildingPart.Text) + "</BuildingPart>\n";
            xml += "	<ZipCode>" + SecurityElement.Escape(tbZipCode.Text) + "</ZipCode>\n";
            xml += "	<City>" + SecurityElement.Escape(tbCity.Text) + "</City>\n";
            xml += "	<Street>" + SecurityElement.Escape(tbStreet.Text) + "</Street>\n";
            xml += "	<HouseNumber>" + SecurityElement.Escape(tbHouseNumber.Text) + "</HouseNumber>\n";
            xml += "	<PropertyNumber>" + SecurityElement.Escape(tbPropertyNumber.Text) + "</PropertyNumber>\n";
            xml += "	<GWRNumber>" + SecurityElement.Escape(tbGWRNumber.Text) + "</GWRNumber>\n";
            xml += "	<UserTitle>" + SecurityElement.Escape(tbUserTitle.Text) + "</UserTitle>\n";
            xml += "	<UserFirstName>" + SecurityElement.Escape(tbUserFirstName.Text) + "</UserFirstName>\n";
            xml += "	<UserName>" + SecurityElement.Escape(tbUserName.Text) + "</UserName>\n";
            xml += "	<UserCompany>" + SecurityElement.Escape(tbUserCompany.Text) + "</UserCompany>\n";
            xml += "	<CadastralDistrict>" + SecurityElement.Escape(tbCadastralDistrict.Text) + "</CadastralDistrict>\n";
            xml += "	<CadastralNumber>" + SecurityElement.Escape(tbCadastralNumber.Text) + "</CadastralNumber>\n";
            xml += "	<SeaHeight>" + SecurityElement.Escape(tbSeaHeight.Text) + "</SeaHeight>\n";

            xml += "	<BuildingType>" + SecurityElement.Escape(cbBuildingType.Text) + "</BuildingType>\n";
            xml += "	<BuildingYear>" + SecurityElement.Escape(tbBuildingYear.Text) + "</BuildingYear>\n";
            xml += "	<ConstructionType>" + SecurityElement.Escape(cbConstructionType.Text) + "</ConstructionType>\n";
            xml += "	<Province>" + SecurityElement.Escape(cbProvince.Text) + "</Province>\n";
            xml += "	<Provision>" + SecurityElement.Escape(cbProvision.Text) + "</Provision>\n";

            xml += @"</ProjectEnergySettings>";
            return xml;
        }

        /// <summary>
        /// loads the values from the xml string to the dialog
        /// </summary>
        /// <param name="xml">xml string to load form</param>
        private void LoadFromXML(string xml)
        {
            try
            {
                // DTD processing is ignored and no resolver is set, so a loaded file's document
                // type declaration and external references are not followed.
                XmlReaderSettings readerSettings = new XmlReaderSettings();
                readerSettings.DtdProcessing = DtdProcessing.Ignore;
                readerSettings.XmlResolver = null;
                XPathDocument xfile = new XPathDocument(XmlReader.Create(new StringReader(xml), readerSettings));
                XPathNavigator nav = xfile.CreateNavigator();
                // Reads the child elements of the ProjectEnergySettings root written by
                // SaveDataToXML and sets only the controls; the project row changes only if the
                // user then presses OK.
                XPathNavigatorPlus settingEle = new XPathNavigatorPlus(nav.SelectSingleNode("ProjectEnergySettings"));
                tbProjectName.Text = settingEle.SelectSingleNode("ProjectName", false).StringValue("");
                tbBuildingPart.Text = settingEle.SelectSingleNode("BuildingPart", false).StringValue("");
                tbZipCode.Text = settingEle.SelectSingleNode("ZipCode", false).StringValue("");
                tbCity.Text = settingEle.SelectSingleNode("City", false).StringValue("");
                tbStreet.Text = settingEle.SelectSingleNode("Street", false).StringValue("");
                tbHouseNumber.Text = settingEle.SelectSingleNode("HouseNumber", false).StringValue("");
                tbPropertyNumber.Text = settingEle.SelectSingleNode("PropertyNumber", false).StringValue("");
                tbGWRNumber.Text = settingEle.SelectSingleNode("GWRNumber", false).StringValue("");
                tbUserTitle.Text = settingEle.SelectSingleNode("UserTitle", false).StringValue("");
                tbUserFirstName.Text = settingEle.SelectSingleNode("UserFirstName", false).StringValue("");
                tbUserName.Text = settingEle.SelectSingleNode("UserName", false).StringValue("");
                tbUserCompany.Text = settingEle.SelectSingleNode("UserCompany", false).StringValue("");
                tbCadastralDistrict.Text = settingEle.SelectSingleNode("CadastralDistrict", false).StringValue("");
                tbCadastralNumber.Text = settingEle.SelectSingleNode("CadastralNumber", false).StringValue("");
                tbSeaHeight.Text = settingEle.SelectSingleNode("SeaHeight", false).StringValue("");

                cbBuildingType.Text = settingEle.SelectSingleNode("BuildingType", false).StringValue("");
                tbBuildingYear.Text = settingEle.SelectSingleNode("BuildingYear", false).StringValue("");
                cbConstructionType.Text = settingEle.SelectSingleNode("ConstructionType", false).StringValue("");
                cbProvince.Text = settingEle.SelectSingleNode("Province", false).StringValue("");
                cbProvision.Text = settingEle.SelectSingleNode("Provision", false).StringValue("");
            }
            catch (Exception ex)
            {
                // Any failure, such as malformed XML, stops at the failing step, and controls set
                // before it keep their new values. The error is shown in a warning box and logged.
                KryptonMessageBox.Show("Error loading default settings: " + ex.Message,
                    Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                _globals.LogException(ex, "", false);
            }
        }

        /// <summary>
        /// btOK has DialogResult.OK and is the AcceptButton, so Enter or a click saves; the dialog
        /// then closes and FormClosing takes the OK branch.
        /// </summary>
        private void btOK_Click(object sender, EventArgs e)
        {
            // save data to project and settings
            SaveData();

        }

        private void OIBSettings_Shown(object sender, EventArgs e)
        {
            // if the form is first shown, set topmost to true and back to false
            // brings it to the front ensuring the cursor shape is correct
            this.TopMost = true;
            this.TopMost = false;
        }
        #endregion

        #region Help Methods
        /// <summary>
        /// Asks the ECOKRNL_NET popup for cadastral number, district and sea height for the entered
        /// ZIP code, looking for its data in a subfolder of AppDataPath. Only a true return writes
        /// the results into the three read-only boxes; their TextChanged handler then clears the
        /// empty-field highlight.
        /// </summary>
        private void btChooseKG_Click(object sender, EventArgs e)
        {
            ECOKRNL_NET.ECOKRNL_NET net = new ECOKRNL_NET.ECOKRNL_NET();
            string cadastralNumber = "", cadastralDistrict = "";
            bool withHeigth = false;
            float seaHeigth = 0;

            // input riqured
            if (string.IsNullOrWhiteSpace(tbZipCode.Text))
            {
                KryptonMessageBox.Show(Resources.Msg_InputZIP, Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            if (net.ShowPostalCodeCadastralDistrictPopup(_ect._globals.AppDataPath + "\\EPBD2011\\", tbZipCode.Text, ref cadastralNumber,
                                   ref cadastralDistrict,  ref withHeigth, ref seaHeigth, false, null))
            {
                tbCadastralNumber.Text = cadastralNumber;
                tbCadastralDistrict.Text = cadastralDistrict;
                // Invariant culture keeps a decimal point regardless of the user's locale; for
                // example, 512.5 becomes "512.5" rather than "512,5".
                tbSeaHeight.Text = seaHeigth.ToString(CultureInfo.InvariantCulture);
            }
        }

        private void btEAWSettings_Click(object sender, EventArgs e)
        {
            SaveData();
            _ect.ShowEAWDialog(true, false);
        }

        /// <summary>
        /// Walks from the panel to each group box, then its group panel, then each text box. It
        /// checks every box without stopping at the first empty one, so one call highlights all
        /// required empty boxes. emptyFields stays true only when no required box is empty.
        /// </summary>
        public bool CheckFillStatus()
        {
            bool emptyFields = true;
            foreach (Control c in oibMainPanel.Controls)
            {
                if (c is KryptonGroupBox)
                {
                    foreach (Control sC in c.Controls)
                    {
                        if (sC is KryptonGroupPanel)
                        {
                            foreach (Control item in sC.Controls)
                            {
                                if (item is KryptonTextBox)
                                {
                                    if (!CheckSingleFillStatus((KryptonTextBox)item))
                                    {
                                        emptyFields = false;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return emptyFields;
        }

        /// <summary>
        /// A box counts as required only while its AccessibleRole is Default. The designer sets
        /// None on the optional ones: property number, building part, GWR number, street, house
        /// number, user title, company and the last-modification box. An empty or whitespace-only
        /// required box gets a YellowGreen background and returns false; otherwise the background
        /// is reset to white and true is returned. Any exception also yields false.
        /// </summary>
        public bool CheckSingleFillStatus(KryptonTextBox tBox)
        {
            try
            {
                string content = tBox.Text;
                if (String.IsNullOrWhiteSpace(content) && tBox.AccessibleRole == AccessibleRole.Default)
                {
                    tBox.StateCommon.Back.Color1 = Color.YellowGreen;
                    return false;
                }
                tBox.StateCommon.Back.Color1 = Color.White;
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// if form elements are chaged, check for empty fields
        /// </summary>
        private void TextBox_TextChanged(object sender, EventArgs e)
        {
            // The designer wires this only to KryptonTextBox controls, so the cast holds; only the
            // edited box is re-evaluated.
            CheckSingleFillStatus((KryptonTextBox)sender);
        }


        private void btSaveDefaults_Click(object sender, EventArgs e)
        {
            // Writes the XML from SaveDataToXML to a chosen .epd file, starting in AppDataPath;
            // cancelling the file dialog writes nothing.
            SaveFileDialog sfd = new SaveFileDialog();
            sfd.DefaultExt = ".epd";
            sfd.AddExtension = true;
            sfd.Filter = "norririo Project Data|*.epd";
            sfd.InitialDirectory = _globals.AppDataPath;
            if (sfd.ShowDialog() == DialogResult.OK)
                _globals.SaveStringToFile(SaveDataToXML(), sfd.FileName, true);
        }

        private void btLoadDefaults_Click(object sender, EventArgs e)
        {
            // Loads a chosen .epd file into the controls through LoadFromXML; cancelling the file
            // dialog changes nothing.
            OpenFileDialog ofd = new OpenFileDialog();
            ofd.DefaultExt = ".epd";
            ofd.AddExtension = true;
            ofd.Filter = "norririo Project Data|*.epd";
            ofd.InitialDirectory = _globals.AppDataPath;
            if (ofd.ShowDialog() == DialogResult.OK)
                LoadFromXML(_globals.LoadStringFromFile(ofd.FileName));
        }
        #endregion

        /// <summary>
        /// Runs for both buttons. DialogResult is OK only after btOK, whose click has already run
        /// SaveData. In that case the defaults are reassigned with true, the settings are updated,
        /// and the GUI held in eawGUI is reinitialised when one exists. Any other close calls
        /// AssignDefaultUValues with false.
        /// </summary>
        private void OIBSettings_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (DialogResult == DialogResult.OK)
            {
                // reasign in case values were switched
                _ect.AssignDefaultUValues(_ect.GeoData, true);
                _ect.UpdateECTSettings();
                if (_ect.eawGUI != null)
                {
                    _ect.InitEAWGUI(true, true);
                }
            }
            else
            {
                _ect.AssignDefaultUValues(_ect.GeoData, false);
            }

        }



    }
}
