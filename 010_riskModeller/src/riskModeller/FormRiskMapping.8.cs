/*
 * Drives a multi-page wizard that builds one risk-mapping query and then either runs it or saves
 * it. A single QueryData instance holds every setting. Each page's Initialize handler refreshes
 * overlay lists through RiskControls and copies stored values into the controls. Control change
 * handlers write single edits back at once, and each Commit handler validates its page and sets
 * e.Cancel to keep the user there. Finishing hides the form, runs Execute, which hands the
 * QueryData to its own query object, and closes the form; FormClosing then refreshes the map and
 * overlay list. Loading and saving model files are left to RiskControls.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AeroWizard;
using Talbenor.SIS.GisLink.Library;
using CUI = Talbenor.SIS.GisLink.Library.CommonUtils;
using SU = Talbenor.SIS.GisLink.Library.ScriptUtils;
using Talbenor.SIS.GisLink.Routing;

namespace riskModeller
{
    public partial class FormRiskMapping : Form
    {
        /// <summary>
        /// Field initializers run before this body, so queryData already exists if
        /// InitializeComponent raises designer-set change events. riskControls does not exist until
        /// the line after InitializeComponent, so handlers that use it must not fire before then.
        /// </summary>
        public FormRiskMapping()
        {
            InitializeComponent();
            riskControls = new RiskControls();
        }

        /// <summary>
        /// The one query object the whole wizard reads from and writes to. Pages fill it on
        /// Initialize and Commit, control handlers update it field by field, and Execute passes it
        /// to riskQuery.Execute. The Initialize handlers test it for null before touching it.
        /// </summary>
        QueryData queryData = new QueryData();
        /// <summary>
        /// Reads the config files, fills the overlay, attribute, theme and routing lists, and loads
        /// or saves model files. It is created in the constructor and used by almost every page.
        /// </summary>
        RiskControls riskControls;
        /// <summary>
        /// The references to secondary forms let each one be reused rather than opened twice. A
        /// null or disposed reference means a new instance is needed, as buttonThemeOptions_Click
        /// shows for formOptions.
        /// </summary>
        FormAdvancedRiskMapping formAdvancedRiskMapping = null;
        FormOptions formOptions = null;
        FormWidgetControllerQuery formWidgetControllerQuery = null;

        #region Form Events

        /// <summary>
        /// Called to initialise the form the first time it is shown
        /// </summary>
        private void FormRiskMapping_Load(object sender, EventArgs e)
        {
            // Set form dimensions - wide to accomodate widgets embedded in ExpandedName columns 
            // risk model uses them for join to analysis tables where tables are linked only from geogrpaphy unit
            this.Width = 520;
            this.Height = 500;

            // read from config files
            riskControls.ReadConfigFiles();

            // check form controls and buttons which interface with ListBoxes on active user form, if exists
            if (CheckFormWidgetController())
                this.groupBoxResultsLocation.Enabled = false;
            else // otherwise, ...
                // ...disable controls that require active user form - the form widget control list
                this.groupBoxResultsLocation.Enabled = riskControls.HasWidgetControler;

            // initialise form controls
            wizardControl1.Save();
            // Hides the first page's caption. buttonLoadSavedJson_Click hides it again after a
            // model file is loaded.
            wizardPage1.CaptionVisible = false;
        }

        /// <summary>
        /// Runs on every close, including after Finish and after saving a query. The advanced form
        /// is closed and its reference dropped, so a later open creates a new one. The map is then
        /// told that the group and order of its layers changed, and the overlay list is
        /// repopulated, so overlays made by a run appear.
        /// </summary>
        private void FormRiskMapping_FormClosing(object sender, FormClosingEventArgs e)
        {
            // clear temporary stuff
            if (formAdvancedRiskMapping != null)
            {
                formAdvancedRiskMapping.Close();
                formAdvancedRiskMapping = null;
            }
            Globals.NotifyMap(NotifyMapChange.LayersGroupAndOrder);
            riskControls.NotifyOverlayList(NOTIFYOVERLAYLIST.REPOPULATE);
        }

        #region wizard control events

        /// <summary>
        /// Hides the wizard before the model runs so it does not cover the map during Execute.
        /// Close then raises FormClosing, which refreshes the map and the overlay list.
        /// </summary>
        private void wizardControl1_Finished(object sender, EventArgs e)
        {
            this.Hide();
            Execute();
            this.Close();
        }

        /// <summary>
        /// Runs when the user cancels the wizard. An assigned theme that is valid but not yet
        /// applied is applied to the map. An invalid theme only gets a message and is not applied.
        /// </summary>
        private void wizardControl1_Cancelling(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (queryData.themeHasBeenAssigned)
            {
                if (!queryData.themingController.isValid)
                {
                    MessageBox.Show("The current Textual theme is invalid. Please make corrections.");
                    return;
                }
                if (!queryData.themingController.IsApplied)
                    queryData.themingController.ApplyTheme();
            }
        }

        /// <summary>
        /// Both overlay lists are refreshed before selections are restored, because SelectedItem
        /// can only pick an item already in Items. An empty stored name selects the first entry
        /// instead. The warning label shows the defined-attribute status string when there is one
        /// and is hidden otherwise. Both blocks write the same label, so the risk overlay block
        /// decides what is left on screen.
        /// </summary>
        private void wizardPage1_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {
                #region set up route cost overlay
                riskControls.UpdateRouteBaseOverlayList();
                // If this changes the selection,
                // comboBoxRouteCostFromPointsOverlay_SelectedIndexChanged runs. It copies the item
                // name back into routeCostFromPointsOverlay and rebuilds the from-point identifier
                // list.
                if (queryData.routeCostFromPointsOverlay.Name == String.Empty)
                    comboBoxRouteCostFromPointsOverlay.SelectedIndex = 0;
                else
                {
                    comboBoxRouteCostFromPointsOverlay.SelectedItem = queryData.routeCostFromPointsOverlay.Name;
                    if (queryData.projectOverlayAsDefinedAttributeStatusString != string.Empty)
                        labelResultsColumnWarning.Text = "(overlay is a " + queryData.projectOverlayAsDefinedAttributeStatusString + ")";
                    else
                        labelResultsColumnWarning.Visible = false;
                }
                #endregion

                #region set up risk overlay widgets
                riskControls.UpdateRiskOverlayList();
                if (queryData.riskOverlay.Name == String.Empty)
                    comboBoxSpatialReferenceOverlay.SelectedIndex = 0;
                else
                {
                    comboBoxSpatialReferenceOverlay.SelectedItem = queryData.riskOverlay.Name;
                    if (queryData.projectOverlayAsDefinedAttributeStatusString != string.Empty)
                        labelResultsColumnWarning.Text = "(overlay is a " + queryData.projectOverlayAsDefinedAttributeStatusString + ")";
                    else
                        labelResultsColumnWarning.Visible = false;
                }
                #endregion

                // Restores the last committed results column name. If the box is still empty when
                // the page is committed, the Commit handler refuses to move on.
                textBoxResultsColumn.Text = queryData.riskOverlayColumnName;
            }
        }

        /// <summary>
        /// Validates the results column name before the user leaves the first page. Empty text
        /// cancels navigation. Otherwise tabs are stripped, and a name over SU.MAX_COLUMN_LENGTH is
        /// cut to that length. The result is written back to the text box, so the user sees the
        /// stored value, and saved into riskOverlayColumnName.
        /// </summary>
        private void wizardPage1_Commit(object sender, WizardPageConfirmEventArgs e)
        {
            string resultsColumnName = textBoxResultsColumn.Text;
            if (resultsColumnName == string.Empty)
            {
                MessageBox.Show("No results column has been specified.");
                e.Cancel = true;
                return;
            }

            //// check results column name,
            //// if ok and is a field that can be used for symbolisation, 
            //// test if the values are strings or numbers
            resultsColumnName = resultsColumnName.Replace("\t", "");
            // Substring keeps characters from index 0 up to the limit. For example, if the limit
            // were 31, a 40-character name would keep its first 31 characters and the user would
            // be told it was shortened.
            if (resultsColumnName.Length > SU.MAX_COLUMN_LENGTH) // prevent Save failure
            {
                resultsColumnName = resultsColumnName.Substring(0, SU.MAX_COLUMN_LENGTH);
                MessageBox.Show("The results column name has been cut to fit the maximum of 31 characters.");
            }

            textBoxResultsColumn.Text = resultsColumnName; // record change

            queryData.riskOverlayColumnName = resultsColumnName;
        }

        /// <summary>
        /// Marks the query as a life risk model and refreshes the overlay lists. The overlay is
        /// restored first, because its attributes feed the incident and per-unit lists. The
        /// incident lists, watch checkboxes and per-unit choice are then set from the query.
        /// </summary>
        private void wizardPageLifeRisk_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {
                queryData.projectModelType = RiskMappingEnumerations.EnumModelType.LIFE_RISK;
                riskControls.UpdateRouteBaseOverlayList();
                riskControls.UpdateRiskOverlayList();
                TryUpdateWithDefaultOverlayData(ref comboBoxLifeRiskOverlay, ref queryData.lifeRiskOverlay, true); // first so overlay properties applied

                // life risk configuration
                SetControlWithStringList(ref comboBoxLifeRiskFatalities, queryData.lifeRiskData.fatalities);
                SetControlWithStringList(ref comboBoxLifeRiskCasualties, queryData.lifeRiskData.casualties);
                SetControlWithStringList(ref comboBoxLifeRiskRescues, queryData.lifeRiskData.rescues);

                // Each checkbox is ticked only for WATCH_ATTRIBUTE. When this changes Checked, the
                // CheckedChanged handler enables or disables the matching label, list and
                // weighting box.
                checkBoxLifeRiskFatalities.Checked = (queryData.lifeRiskData.fatalityWatchOption == RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE);
                checkBoxLifeRiskCasualties.Checked = (queryData.lifeRiskData.casualtyWatchOption == RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE);
                checkBoxLifeRiskRescues.Checked = (queryData.lifeRiskData.rescueWatchOption == RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE);

                // Per Unit
                if (queryData.lifeRiskGeographyCalculation.isArea)
                {
                    // The per-unit flags are tested in the order area, attribute, standard
                    // deviation, sum. Only the first true flag checks a radio button, even if more
                    // than one is set.
                    radioButtonLifeRiskCalculationArea.Checked = true;
                    comboBoxLifeRiskCalculationArea.SelectedItem = queryData.lifeRiskGeographyCalculation.areaUnit;
                }
                else if (queryData.lifeRiskGeographyCalculation.isAttributeValue)
                {
                    radioButtonLifeRiskCalculationAttribute.Checked = true;
                    comboBoxLifeRiskCalculationAttribute.SelectedItem = queryData.lifeRiskGeographyCalculation.attribute;
                }
                else if (queryData.lifeRiskGeographyCalculation.isStandardDeviation) // *** not saved in life model, can only be selected by other query
                    radioButtonLifeRiskCalculationStandardDeviation.Checked = true;
                else if (queryData.lifeRiskGeographyCalculation.isSum) // *** not saved in life model, can only be selected by other query
                    radioButtonLifeRiskCalculationSum.Checked = true;
            }
        }

        /// <summary>
        /// processes the various components of the costed risk model to be saved
        /// </summary>
        private void wizardPageLifeRisk_Commit(object sender, WizardPageConfirmEventArgs e)
        {
            // risk overlay
            int index = comboBoxLifeRiskOverlay.SelectedIndex;
            // The name is read by index, so the overlay combo must have a selection.
            // getSelectedOverlayWithName then resolves the name to an overlay with its attributes
            // and MapNo.
            queryData.lifeRiskOverlay.Name = comboBoxLifeRiskOverlay.Items[index].ToString();
            getSelectedOverlayWithName(ref queryData.lifeRiskOverlay); // update to include attributes
            // A negative MapNo after the lookup means the name matched no overlay on the map, so
            // moving to the next page is cancelled.
            if (queryData.lifeRiskOverlay.MapNo < 0)
            {
                MessageBox.Show("No risk overlay has been specified, cannot proceed to the next page.");
                e.Cancel = true;
            }

            // Incident Data
            queryData.lifeRiskData.fatalities = getStringListFromControl(comboBoxLifeRiskFatalities);
            queryData.lifeRiskData.casualties = getStringListFromControl(comboBoxLifeRiskCasualties);
            queryData.lifeRiskData.rescues = getStringListFromControl(comboBoxLifeRiskRescues);
            // All three weightings must parse as double in the current culture. The || chain stops
            // at the first failure and the method returns, so no weighting is stored unless all
            // three parse. For example, "2", "x", "1" cancels and leaves the old weightings in
            // lifeRiskData.
            if (!double.TryParse(textBoxLifeRiskFatalities.Text, out double fatalityWeighting) ||
                !double.TryParse(textBoxLifeRiskCasualties.Text, out double casualtyWeighting) ||
                !double.TryParse(textBoxLifeRiskRescues.Text, out double rescueWeighting))
            {
                MessageBox.Show("Weightings must be numbers, cannot proceed to the next page.");
                e.Cancel = true;
                return;
            }
            queryData.lifeRiskData.fatalityweighting = fatalityWeighting;
            queryData.lifeRiskData.casualtyWeighting = casualtyWeighting;
            queryData.lifeRiskData.rescueWeighting = rescueWeighting;
            // The watch options are recomputed from the checkboxes, matching what the checkbox
            // handlers already stored while the page was open.
            queryData.lifeRiskData.fatalityWatchOption = (checkBoxLifeRiskFatalities.Checked) ? RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE : RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_NOTHING;
            queryData.lifeRiskData.casualtyWatchOption = (checkBoxLifeRiskCasualties.Checked) ? RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE : RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_NOTHING;
            queryData.lifeRiskData.rescueWatchOption = (checkBoxLifeRiskRescues.Checked) ? RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE : RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_NOTHING;

            // Per Unit
            if (radioButtonLifeRiskCalculationArea.Checked)
            {
                // The area and attribute flags are set or cleared on every commit. When area is
                // chosen, the area combo must have a selected item, because its ToString is
                // called.
                queryData.lifeRiskGeographyCalculation.isArea = true;
                queryData.lifeRiskGeographyCalculation.areaUnit = comboBoxLifeRiskCalculationArea.SelectedItem.ToString();
            }
            else
                queryData.lifeRiskGeographyCalculation.isArea = false;

            if (radioButtonLifeRiskCalculationAttribute.Checked)
            {
                // The attribute is read by index and its data source field type is kept in dt next
                // to the name.
                queryData.lifeRiskGeographyCalculation.isAttributeValue = true;
                index = comboBoxLifeRiskCalculationAttribute.SelectedIndex;
                string attrName = comboBoxLifeRiskCalculationAttribute.Items[index].ToString();
                queryData.lifeRiskGeographyCalculation.attribute = attrName; // this will contain shortened name
                queryData.lifeRiskGeographyCalculation.dt = queryData.riskOverlay.GetDataSourceFieldType(attrName);
            }
            else
                queryData.lifeRiskGeographyCalculation.isAttributeValue = false;

            if (radioButtonLifeRiskCalculationStandardDeviation.Checked) // this option is one of 2 overlay checks (others are data tests) and its not saved
                queryData.lifeRiskGeographyCalculation.isStandardDeviation = true;

            if (radioButtonLifeRiskCalculationSum.Checked) // this option is one of 2 overlay checks (others are data tests) and its not saved
                queryData.lifeRiskGeographyCalculation.isSum = true;
        }

        /// <summary>
        /// Gives themingController the theme grid, the divisions combo and the ignore-zero
        /// checkbox, so it works directly on these controls, and passes the risk column values as
        /// its data. The divisions combo is refilled with every EnumCreateFromDataDivision value.
        /// Its items are enum values, so the stored selectedDivision can be selected directly.
        /// </summary>
        private void wizardPageTheme_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {
                // set up controls which will be needed to process risk data into a theme
                // counters
                queryData.themingController.SetRiskController(ref dataGridViewTheme);
                queryData.themingController.divisionsCombo = comboBoxDivisions;
                queryData.themingController.checkBoxIgnoreZeroes = checkBoxIgnoreZeroValues;
                // bands
                queryData.themingController.Riskdata = queryData.riskOverlayColumnValues;

                // populate comboboxes
                riskControls.PopulateThemeList();
                // popuate divisions combobox
                ThemingEnumerations.EnumCreateFromDataDivision[] values = (ThemingEnumerations.EnumCreateFromDataDivision[])Enum.GetValues(typeof(ThemingEnumerations.EnumCreateFromDataDivision));
                // Clearing first stops the enum values from being added twice when the page is
                // initialised again.
                comboBoxDivisions.Items.Clear();
                foreach (ThemingEnumerations.EnumCreateFromDataDivision ea in values)
                    comboBoxDivisions.Items.Add(ea);

                // set controls to query settings
                if (!TrySetComboBoxSelectedItem<string>(ref comboBoxThemes, queryData.themingController.Name))
                    comboBoxThemes.SelectedIndex = 0;
                // The stored theme name is selected only if the list contains it; otherwise the
                // first theme is used. Either selection raises comboBoxThemes_SelectedIndexChanged
                // when it changes the index, and that handler asks the controller to create the
                // named theme.
                comboBoxDivisions.SelectedItem = queryData.themingController.selectedDivision;
                checkBoxIgnoreZeroValues.Checked = queryData.themingController.checkBoxIgnoreZeroes.Checked;
                // Hides the invalid range label on entry, so the page starts without a leftover
                // warning.
                labelInvalidRange.Visible = false;
            }
        }

        /// <summary>
        /// Runs when the theme page is committed. Every band in tc.vals is checked: band i is valid
        /// only when its upper bound vals[i][1] is strictly greater than its lower bound
        /// vals[i][0]. For example, bands {0,10} and {10,10} make isValid false, because the second
        /// band has equal bounds. An empty vals array leaves isValid true.
        /// </summary>
        private void wizardPageTheme_Commit(object sender, WizardPageConfirmEventArgs e)
        {
            DisplayEnabled(buttonSaveQuery, true); // to prematurely allow queries to be saved
            ThemingController tc = queryData.themingController;
            tc.isValid = true;
            for (int i = 0; i < tc.vals.Length; i++)
            {
                if (tc.vals[i][1] <= tc.vals[i][0])
                    tc.isValid = false;
            }
            // An applied theme whose custom bands are invalid is applied again when a division
            // method is selected, and the divisions and ignore-zero controls are re-enabled. The
            // message is shown whether or not a division method is selected.
            if (!tc.isValid && tc.IsApplied)
            {
                if (tc.selectedDivision != ThemingEnumerations.EnumCreateFromDataDivision.NONE)
                {
                    tc.ApplyTheme();
                    DisplayEnabled(comboBoxDivisions, true);
                    DisplayEnabled(checkBoxIgnoreZeroValues, true);
                }
                MessageBox.Show("Current custom bands are invalid. Divisions have been reverted to automatic.");
            }
            // A valid theme that is not yet on the map is applied, but only when a theme object
            // exists and a division method other than NONE is chosen.
            if (tc.isValid && tc.thematicMapsTheme != null && tc.selectedDivision != ThemingEnumerations.EnumCreateFromDataDivision.NONE &&
                   !tc.IsApplied)
            {
                tc.ApplyTheme();
            }
            // Choosing NONE takes an already applied theme off the map.
            if (tc.selectedDivision == ThemingEnumerations.EnumCreateFromDataDivision.NONE && tc.thematicMapsTheme != null && tc.IsApplied)
                tc.ClearTheme();
            // change setting to be undesirable state
            checkBoxIgnoreZeroValues.Checked = tc.checkBoxIgnoreZeroes.Checked = false;
            // Marks the query as fully defined. Navigation from this page always goes ahead, even
            // after invalid bands were reported.
            queryData.Defined = true;
            e.Cancel = false;
        }

        #endregion wizard control events
        #endregion Form Events

        #region button events

        /// <summary>
        /// Stores the flag in the query only. The checkbox is enabled only while the results go to
        /// new overlays.
        /// </summary>
        private void checkBoxDebugRetainOverlays_CheckedChanged(object sender, EventArgs e)
        {
            queryData.debugRetainOverlays = checkBoxDebugRetainOverlays.Checked;
        }

        #region overlay, colour and data tab controls

        /// <summary>
        /// addReportOverlays follows this radio button. The debug-retain checkbox can only be used
        /// while new overlays are chosen as the output.
        /// </summary>
        private void radioButtonResultsNewOverlay_CheckedChanged(object sender, EventArgs e)
        {
            queryData.addReportOverlays = radioButtonResultsNewOverlay.Checked;
            checkBoxDebugRetainOverlays.Enabled = radioButtonResultsNewOverlay.Checked;
        }

        /// <summary>
        /// Both results radio buttons write addReportOverlays, with opposite meaning. Because only
        /// one of them can be checked, the two handlers agree on its value. The results column
        /// group can only be edited while a new column is chosen.
        /// </summary>
        private void radioButtonResultsNewColumn_CheckedChanged(object sender, EventArgs e)
        {
            groupBoxResultsColumn.Enabled = radioButtonResultsNewColumn.Checked;
            queryData.addReportOverlays = !radioButtonResultsNewColumn.Checked;
        }
        #endregion overlay, colour and data tab controls

        #region score/attribute button events

        #region Attribute Risk
        private void checkBoxAttributeRiskRelativeValues_CheckedChanged(object sender, EventArgs e)
        {
            // The chained assignment stores useImportnace and shows or hides the RelativeValue
            // column in one step. The grid therefore offers weights only when
            // ProcessAttributeValuesTableToQuery will require them.
            queryData.attributeRisk.useImportnace = dataGridViewAttributeRisk.Columns["RelativeValue"].Visible =
                checkBoxAttributeRiskRelativeValues.Checked;
        }
        #endregion Attribute Risk

        #region Attribute Risk Plus

        private void checkBoxAttributeRiskPlusRelativeValues_CheckedChanged(object sender, EventArgs e)
        {
            // Only the flag changes here; no grid column is shown or hidden for the plus model.
            queryData.attributeRiskPlus.useImportance = checkBoxAttributeRiskPlusRelativeValues.Checked;
        }
        #endregion Attribute Risk Plus

        #endregion score/attribute button events

        #region quantity risk button events

        /// <summary>
        /// isCount follows this radio button. The area and attribute flags are set by their own
        /// handlers, so the three stay exclusive only through the radio group.
        /// </summary>
        private void radioButtonQuantityRiskCount_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButtonQuantityRiskCount.Checked)
                queryData.quantityRisk.isCount = true;
            else
                queryData.quantityRisk.isCount = false;
        }

        /// <summary>
        /// Choosing area selects "KM" when the map units equal the text of Const.MU.km, and "Mile"
        /// for any other unit, then stores that choice. Clearing the choice disables the combo and
        /// clears the flag but keeps the last areaUnit.
        /// </summary>
        private void radioButtonQuantityRiskArea_CheckedChanged(object sender, EventArgs e)
        {
            if (radioButtonQuantityRiskArea.Checked)
            {
                comboBoxQuantityRiskArea.Enabled = true;
                comboBoxQuantityRiskArea.SelectedItem = (queryData.mapUnits == Const.MU.km.ToString()) ? "KM" : "Mile";
                queryData.quantityRisk.isArea = true;
                queryData.quantityRisk.areaUnit = comboBoxQuantityRiskArea.SelectedItem.ToString();
            }
            else
            {
                comboBoxQuantityRiskArea.Enabled = false;
                queryData.quantityRisk.isArea = false;
            }
        }

        private void radioButtonQuantityRiskAttribute_CheckedChanged(object sender, EventArgs e)
        {
            // The attribute combo can only be used while count by attribute value is chosen.
            queryData.quantityRisk.isAttributeValue = radioButtonQuantityRiskAttribute.Checked;
            comboBoxQuantityRiskAttribute.Enabled = radioButtonQuantityRiskAttribute.Checked;
        }

        private void comboBoxQuantityRiskAttribute_SelectedIndexChanged(object sender, EventArgs e)
        {
            int index = comboBoxQuantityRiskAttribute.SelectedIndex;
            // With no selection (index -1), nothing is recorded.
            if (index < 0)
                return;
            // The type is looked up on queryData.riskOverlay by the attribute name and kept in dt
            // next to it.
            string attrName = comboBoxQuantityRiskAttribute.Items[index].ToString();
            queryData.quantityRisk.attribute = attrName;
            queryData.quantityRisk.dt = queryData.riskOverlay.GetDataSourceFieldType(attrName);
        }

        #endregion quantity risk button events

        #region link related risk button events

        /// <summary>
        /// All density report controls follow the checkbox, so class, subclass and unit can only be
        /// edited when a report is requested. The flag itself is stored first.
        /// </summary>
        private void checkBoxLinkRelatedDensityReport_CheckedChanged(object sender, EventArgs e)
        {
            queryData.linkRelatedRisk.hasLinkRelatedDensityReport = checkBoxLinkRelatedDensityReport.Checked;
            labelLinkRelatedSubClass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            labelLinkRelatedClass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            comboBoxDensityReportClass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            comboBoxDensityReportSubclass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            comboBoxDensityReportClass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            comboBoxDensityReportSubclass.Enabled = checkBoxLinkRelatedDensityReport.Checked;
            comboBoxDensityReportUnit.Enabled = checkBoxLinkRelatedDensityReport.Checked;
        }

        private void textBoxLinkRelatedSnapDistance_TextChanged(object sender, EventArgs e)
        {
            // Text that does not parse as a float, such as "abc" or an empty box, leaves the
            // previous snap distance in the query. It is only replaced once the text parses again.
            if (float.TryParse(textBoxLinkRelatedSnapDistance.Text, out float snapDistance))
                queryData.linkRelatedRisk.costgrid_snap_distance = snapDistance;
        }

        #endregion link related risk button events

        #region route Cost button events

        private void buttonRoutecostBrowseCsv_Click(object sender, EventArgs e)
        {
            // The dialog starts in the active project folder, or in the data files folder when
            // that folder does not exist. Only an OK result writes the chosen path into the text
            // box.
            string dir = Talbenor.Com.Main.Dlls.DLLGetMakePathName(queryData.driverInfo.driverId, Const.PTH__ACTIVE_PROJECT);
            if (!Directory.Exists(dir))
                dir = Talbenor.Com.Main.Dlls.DLLGetMakePathName(queryData.driverInfo.driverId, Const.PTH__DATA_FILES);
            SaveFileDialog saveFileDialog1 = new SaveFileDialog()
            {
                InitialDirectory = dir,
                FileName = "my_risk_report.csv",
                Filter = "Comma Separated Values (csv)|*.csv|All Files|*.*"
            };
            if (saveFileDialog1.ShowDialog() == DialogResult.OK)
                textBoxRouteCostCsvFile.Text = saveFileDialog1.FileName;
        }

        private void checkBoxRoutecostCsvExport_CheckedChanged(object sender, EventArgs e)
        {
            // hasCreateCsv follows the checkbox. The path box is enabled with the group only while
            // it is empty, so a path restored from a loaded query keeps its earlier enabled state.
            // Unchecking disables browsing and wipes the path.
            queryData.routeCost.hasCreateCsv = checkBoxRoutecostCsvExport.Checked;
            // group controls
            groupBoxCsvExport.Enabled = checkBoxRoutecostCsvExport.Checked;
            // individual controls - default visibility or setting from load query
            if (textBoxRouteCostCsvFile.Text == "")
                textBoxRouteCostCsvFile.Enabled = checkBoxRoutecostCsvExport.Checked;
            if (checkBoxRoutecostCsvExport.Checked == false)
            { // reset group controls
                buttonRoutecostBrowseCsv.Enabled = false;
                textBoxRouteCostCsvFile.Text = "";
            }
        }

        private void comboBoxRouteCostFromPointsOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The item is read by index, so a selection is required. The name is resolved to a
            // full overlay with attributes before RiskControls rebuilds the from-point identifier
            // list from it.
            int index = comboBoxRouteCostFromPointsOverlay.SelectedIndex;
            queryData.routeCostFromPointsOverlay.Name = comboBoxRouteCostFromPointsOverlay.Items[index].ToString();
            getSelectedOverlayWithName(ref queryData.routeCostFromPointsOverlay); // update to include attributes
            riskControls.UpdateRouteFromOverlayPoints();
        }

        private void comboBoxRouteCostFromPointId_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The identifier is stored only when the list has items, so an empty list leaves the
            // previous identifier in the query.
            if (comboBoxRouteCostFromPointId.Items.Count > 0)
            {
                int index = comboBoxRouteCostFromPointId.SelectedIndex;
                queryData.routeCost.fromPointIdentifier = comboBoxRouteCostFromPointId.Items[index].ToString();
            }
        }

        private void textBoxRouteCostSnapDistance_TextChanged(object sender, EventArgs e)
        {
            // Works like the link-related snap distance: text that does not parse leaves the
            // stored network snap distance unchanged.
            if (float.TryParse(textBoxRouteCostSnapDistance.Text, out float snapDistance))
                queryData.routeCost.network_snap_distance = snapDistance;
        }

        #endregion route Cost button events

        #region save query button

        /// <summary>
        /// Saves the model through RiskControls and closes the form, which runs FormClosing.
        /// Execute is not called, so the query is saved but not run.
        /// </summary>
        private void buttonSaveQuery_Click(object sender, EventArgs e)
        {
            // save as a query
            riskControls.SaveModelFile();
            this.Close();
        }

        #endregion save query button
        #endregion button events

        #region Execute command functions

        /// <summary>
        /// When the query has a widget controller, an output message is built. It is an error when
        /// no output layer can be found or lastLayerIdOut is negative, and otherwise a warning when
        /// the open map is modified directly. The message is written, and the map notified, only
        /// when CheckFormWidgetController returns false. The query runs after this check in every
        /// case.
        /// </summary>
        private void Execute()
        {
            // check form widget controller, if form present
            if (queryData.hasWidgetControler)
            {
                string msgOut = "";
                if (DoesMapHaveLayer() == false || queryData.lastLayerIdOut < 0)
                    msgOut = "ERROR: No layer selected for the analysis of result / representation overlay output!";
                else if (queryData.modifyExistingOpenMap == true)
                    msgOut = "WARNING: Modifying existing map directly - could affect present user interface layers shown in listBoxes.";
                if (!CheckFormWidgetController())
                {
                    if (msgOut.Length > 0) Talbenor.Com.Main.Dlls.DLLErrorOutput(msgOut, true);
                    Globals.NotifyMap(NotifyMapChange.LayersGroupAndOrder);
                }
            }
            // exectue model
            queryData.riskQuery.Execute(queryData);
        }

        private bool DoesMapHaveLayer()
        {
            // Tries the overlay at lastLayerMapNoOut first and accepts it when it exists with a
            // non-negative LayerId. Otherwise the map is searched for lastLayerIdOut, and any
            // index of zero or more counts as found. For example, if no overlay exists there but
            // the id is found at index 3, the method returns true.
            IGLOverlay gso = queryData.theMapAPI.GetOverlay(queryData.lastLayerMapNoOut);
            if (gso != null && gso.LayerId >= 0) return true;
            int i = queryData.theMapAPI.FindLayerIndexWithId(queryData.lastLayerIdOut);
            return i >= 0;
        }

        #endregion Execute command functions

        #region Life Risk Events

        #region Score Overlay

        private void comboBoxLifeRiskOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Same steps as the other overlay combos: read the name by index, resolve it to a full
            // overlay, then let RiskControls rebuild the attribute lists that depend on it.
            int index = comboBoxLifeRiskOverlay.SelectedIndex;
            queryData.lifeRiskOverlay.Name = comboBoxLifeRiskOverlay.Items[index].ToString();
            getSelectedOverlayWithName(ref queryData.lifeRiskOverlay); // update to include attributes
            riskControls.UpdateRiskOverlayAttributeLists();
        }

        #endregion Score Overlay

        #region Incident Tab

        private void checkBoxLifeRiskFatalities_CheckedChanged(object sender, EventArgs e)
        {
            // Each incident checkbox enables its label, list and weighting box together and writes
            // the watch option at once, so the query matches the screen before Commit recomputes
            // it.
            labelLifeRiskFatalities.Enabled = checkBoxLifeRiskFatalities.Checked;
            comboBoxLifeRiskFatalities.Enabled = checkBoxLifeRiskFatalities.Checked;
            textBoxLifeRiskFatalities.Enabled = checkBoxLifeRiskFatalities.Checked;
            queryData.lifeRiskData.fatalityWatchOption = checkBoxLifeRiskFatalities.Checked ?
                RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE : RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_NOTHING;

        }

        private void checkBoxLifeRiskCasualties_CheckedChanged(object sender, EventArgs e)
        {
            // Same pattern as fatalities, for the casualty controls and casualtyWatchOption.
            labelLifeRiskCasualties.Enabled = checkBoxLifeRiskCasualties.Checked;
            comboBoxLifeRiskCasualties.Enabled = checkBoxLifeRiskCasualties.Checked;
            textBoxLifeRiskCasualties.Enabled = checkBoxLifeRiskCasualties.Checked;
            queryData.lifeRiskData.casualtyWatchOption = checkBoxLifeRiskCasualties.Checked ?
                RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE : RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_NOTHING;

        }

        private void checkBoxLifeRiskRescues_CheckedChanged(object sender, EventArgs e)
        {
            // Same pattern as fatalities, for the rescue controls and rescueWatchOption.
            labelLifeRiskRescues.Enabled = checkBoxLifeRiskRescues.Checked;
            comboBoxLifeRiskRescues.Enabled = checkBoxLifeRiskRescues.Checked;
            textBoxLifeRiskRescues.Enabled = checkBoxLifeRiskRescues.Checked;
            queryData.lifeRiskData.rescueWatchOption = checkBoxLifeRiskRescues.Checked ?
                RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_ATTRIBUTE : RiskMappingEnumerations.EnumLifeRiskWatchingOption.WATCH_NOTHING;

        }

        #endregion Incident Tab

        #region PerUnit Tab

        private void radioButtonLifeRiskCalculationSum_CheckedChanged(object sender, EventArgs e)
        {
            // Unlike the page Commit, which only sets isSum, this handler clears it as well when
            // the radio button is unchecked.
            queryData.lifeRiskGeographyCalculation.isSum = radioButtonLifeRiskCalculationSum.Checked;
        }
        private void radioButtonLifeRiskCalculationArea_CheckedChanged(object sender, EventArgs e)
        {
            // The area flag and combo follow the radio button. The unit is copied from the combo
            // even when area is turned off. The "as string" cast gives null when nothing is
            // selected.
            if (radioButtonLifeRiskCalculationArea.Checked)
            {
                queryData.lifeRiskGeographyCalculation.isArea = true;
                comboBoxLifeRiskCalculationArea.Enabled = true;
            }
            else
            {
                queryData.lifeRiskGeographyCalculation.isArea = false;
                comboBoxLifeRiskCalculationArea.Enabled = false;
            }
            queryData.lifeRiskGeographyCalculation.areaUnit = comboBoxLifeRiskCalculationArea.SelectedItem as string;
        }

        private void radioButtonLifeRiskCalculationAttribute_CheckedChanged(object sender, EventArgs e)
        {
            // Like the area handler, the attribute and its type are refreshed whether or not the
            // radio button is checked. With no selection, attrName is null and is passed on to
            // GetDataSourceFieldType as null.
            if (radioButtonLifeRiskCalculationAttribute.Checked)
            {
                queryData.lifeRiskGeographyCalculation.isAttributeValue = true;
                comboBoxLifeRiskCalculationAttribute.Enabled = true;
            }
            else
            {
                queryData.lifeRiskGeographyCalculation.isAttributeValue = false;
                comboBoxLifeRiskCalculationAttribute.Enabled = false;
            }
            string attrName = comboBoxLifeRiskCalculationAttribute.SelectedItem as string;
            queryData.lifeRiskGeographyCalculation.attribute = attrName;
            queryData.lifeRiskGeographyCalculation.dt = queryData.riskOverlay.GetDataSourceFieldType(attrName);
        }

        private void radioButtonLifeRiskCalculationStandardDeviation_CheckedChanged(object sender, EventArgs e)
        {

            // The flag follows the radio button, so it is cleared here when another per-unit
            // option is picked.
            queryData.lifeRiskGeographyCalculation.isStandardDeviation = radioButtonLifeRiskCalculationStandardDeviation.Checked;
        }

        private void comboBoxLifeRiskCalculationArea_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The "as string" cast gives null instead of throwing when the selection is cleared.
            queryData.lifeRiskGeographyCalculation.areaUnit = comboBoxLifeRiskCalculationArea.SelectedItem as string;
        }

        private void comboBoxLifeRiskCalculationAttribute_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Keeps the attribute name and its field type together each time the selection
            // changes, so dt never describes a different attribute.
            string attrName = comboBoxLifeRiskCalculationAttribute.SelectedItem as string;
            queryData.lifeRiskGeographyCalculation.attribute = attrName;
            queryData.lifeRiskGeographyCalculation.dt = queryData.riskOverlay.GetDataSourceFieldType(attrName);
        }

        #endregion PerUnit Tab
        #endregion Life Risk Events

        #region Attribute Risk Events

        /// <summary>
        /// When the page is showing the 1st time, save initial controls' values to the query.
        /// Download the attributes of the overlay selected from the combobox list of overlays to the query
        /// Initialise the attribute combobox list for attribtue1 and set its persumed value from the query to this state
        /// </summary>
        private void wizardPageAttributeRisk_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {
                // Sets the model type before anything else, then refreshes both overlay lists so
                // the overlay combo can be restored.
                queryData.projectModelType = RiskMappingEnumerations.EnumModelType.ATTRIBUTE_RISK;
                riskControls.UpdateRouteBaseOverlayList();
                riskControls.UpdateRiskOverlayList();

                TryUpdateWithDefaultOverlayData(ref comboBoxAttributeRiskOverlay, ref queryData.attributeRisk.attribute1Overlay, false);

                // risk configuration
                SetControlWithStringList(ref comboBoxAttributeRiskAttribute, queryData.attributeRisk.attribute1Attributes);
                SetControlWithStringList(ref comboBoxAttributeRiskAttribute2, queryData.attributeRisk.attribute2Attributes);
                SetControlWithStringList(ref comboBoxAttributeRiskAttribute3, queryData.attributeRisk.attribute3Attributes);

                // The grid is wiped and refilled from attributeValues. Each stored entry supplies
                // a Key for the AttributeValue cell and a Value for the RelativeValue cell, one
                // row per entry.
                dataGridViewAttributeRisk.Rows.Clear();
                foreach (KeyValuePair<string, double> attributeValueKeyPair in queryData.attributeRisk.attributeValues.Values)
                {
                    int rowIndex = dataGridViewAttributeRisk.Rows.Add();
                    dataGridViewAttributeRisk.Rows[rowIndex].Cells["AttributeValue"].Value = attributeValueKeyPair.Key;
                    dataGridViewAttributeRisk.Rows[rowIndex].Cells["RelativeValue"].Value = attributeValueKeyPair.Value;
                }
                // When this changes the checkbox state, its handler shows or hides the
                // RelativeValue column to match.
                checkBoxAttributeRiskRelativeValues.Checked = queryData.attributeRisk.useImportnace;
            }
        }

        /// <summary>
        /// Process the table of attributed values and their weights and pass to the query object which contains the values for each attribute and their weights
        /// Update the query objects overlay with details for the attribtues pass to it from the combobox
        /// Checks the user has entered valid data to proceed, if not then cancels page change
        /// </summary>
        private void wizardPageAttributeRisk_Commit(object sender, WizardPageConfirmEventArgs e)
        {

            #region risk overlay
            // The name is read by index, so the overlay combo must have a selection. Unlike the
            // life risk page, this page returns at once when the overlay is not found.
            int index = comboBoxAttributeRiskOverlay.SelectedIndex;
            queryData.attributeRisk.attribute1Overlay.Name = comboBoxAttributeRiskOverlay.Items[index].ToString();
            getSelectedOverlayWithName(ref queryData.attributeRisk.attribute1Overlay); // update to include attributes
            if (queryData.attributeRisk.attribute1Overlay.MapNo < 0)
            {
                MessageBox.Show("No risk overlay has been specified, cannot proceed to the next page.");
                e.Cancel = true;
                return;
            }
            #endregion risk overlay

            #region attribute1 data
            // get attribute type (int, real or string)
            if (comboBoxAttributeRiskAttribute.Items.Count > 0)
            {
                // attribute1 is replaced only when the attribute list has items. Otherwise the
                // schema item and field type below are looked up for whatever name attribute1
                // already holds.
                index = comboBoxAttributeRiskAttribute.SelectedIndex;
                queryData.attributeRisk.attribute1 = comboBoxAttributeRiskAttribute.Items[index].ToString();
            }
            SCHEMAITEM si = queryData.attributeRisk.attribute1Overlay.GetSchemaItem(queryData.attributeRisk.attribute1);
            queryData.attributeRisk.dt1 = queryData.attributeRisk.attribute1Overlay.GetDataSourceFieldType(si);
            queryData.attributeRisk.useImportnace = checkBoxAttributeRiskRelativeValues.Checked;

            queryData.attributeRisk.overlayName = queryData.attributeRisk.attribute1Overlay.Name;

            // The shared table processor reads only element 0, to decide whether every row needs a
            // weight.
            CheckBox[] cbs = { checkBoxAttributeRiskRelativeValues };
            // Returns true on the first table problem, with the message already shown, and the
            // page change is then cancelled.
            bool failed = ProcessAttributeValuesTableToQuery(ref queryData.attributeRisk.attributeValues, ref dataGridViewAttributeRisk, dataGridViewAttributeRisk.Columns["AttributeValue"], dataGridViewAttributeRisk.Columns["RelativeValue"], ref cbs);
            if (failed)
            {
                e.Cancel = true;
                return;
            }
            #endregion attribute1 data
        }

        /// <summary>
        /// Creates a new list of attribute values and weightings based on the chosen attribute
        /// </summary>
        private void comboBoxAttributeRiskAttribute_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The attribute name is stored first. getSelectedAttributeValues then gets the overlay
            // named in the overlay combo, the AttributeValue and RelativeValue columns, and
            // attributeValues by ref.
            string attrName = comboBoxAttributeRiskAttribute.SelectedItem as string;
            queryData.attributeRisk.attribute1 = attrName;

            getSelectedAttributeValues(
                overlayName: comboBoxAttributeRiskOverlay.SelectedItem as string,
                    attributeName: attrName,
                    dataGridTable: ref dataGridViewAttributeRisk,
                    valuesColumn: AttributeValue,
                    relativeValuesColumn: RelativeValue,
                    attributeValuesKeyPairs: ref queryData.attributeRisk.attributeValues);
        }

        private void comboBoxAttributeRiskAttribute2_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Attribute 2 uses the same grid and RelativeValue column as attribute 1, but its own
            // AttributeValue2 column and attribute2Values dictionary.
            string attrName = comboBoxAttributeRiskAttribute2.SelectedItem as string;
            queryData.attributeRisk.attribute2 = attrName;

            getSelectedAttributeValues(
                overlayName: comboBoxAttributeRiskOverlay.SelectedItem as string,
                    attributeName: attrName,
                    dataGridTable: ref dataGridViewAttributeRisk,
                    valuesColumn: AttributeValue2,
                    relativeValuesColumn: RelativeValue,
                    attributeValuesKeyPairs: ref queryData.attributeRisk.attribute2Values);
        }

        private void comboBoxAttributeRiskAttribute3_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Attribute 3 follows the attribute 2 pattern with the AttributeValue3 column and
            // attribute3Values.
            string attrName = comboBoxAttributeRiskAttribute3.SelectedItem as string;
            queryData.attributeRisk.attribute3 = attrName;

            getSelectedAttributeValues(
                overlayName: comboBoxAttributeRiskOverlay.SelectedItem as string,
                    attributeName: attrName,
                    dataGridTable: ref dataGridViewAttributeRisk,
                    valuesColumn: AttributeValue3,
                    relativeValuesColumn: RelativeValue,
                    attributeValuesKeyPairs: ref queryData.attributeRisk.attribute3Values);
        }

        #region DataGridView events

        #region ValidatingEvent

        private void dataGridViewAttributeRisk_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            //Cell validating must be executed after EditorShowing, because we are using get/set Primitive to check different value type

            if (dataGridViewAttributeRisk.Columns[e.ColumnIndex].Name == "RelativeValue")
            {
                // The typed value is checked, before it is stored in the cell.
                Type type = e.FormattedValue.GetPrimitiveType();
                // Only the RelativeValue column is checked. Typed text whose primitive type is not
                // numeric sets e.Cancel, which keeps the cell in edit mode until a number is
                // entered.
                if (!type.IsNumericType())
                {
                    e.Cancel = true;
                    MessageBox.Show($"Value must be a number.");
                }
            }
        }

        /// <summary>
        /// Checks every column whose name contains "RelativeValue", not just one column, using the
        /// same numeric test as the attribute risk grid.
        /// </summary>
        private void dataGridViewItemDataTests_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            //Cell validating must be executed after EditorShowing, because we are using get/set Primitive to check different value type

            if (dataGridViewItemDataTests.Columns[e.ColumnIndex].Name.Contains("RelativeValue"))
            {
                Type type = e.FormattedValue.GetPrimitiveType();
                if (!type.IsNumericType())
                {
                    e.Cancel = true;
                    MessageBox.Show($"Value must be a number.");
                }
            }
        }

        #endregion ValidatingEvent

        #region EditingShowingEvent

        /// <summary>
        /// Restrict edit control only accept input that conforms to the Attribute type.
        ///     NumericType.Double: only accept number or '.'
        ///     NumericType.Integer: only accept number
        ///     String: no restriction
        /// </summary>
        /// <param name="sender"> The sender. </param>
        /// <param name="e"> The <see cref="DataGridViewEditingControlShowingEventArgs"/> instance containing the event data. </param>
        private void dataGridViewAttributeRisk_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            //Restriction must put at EditingControlShowing event, 
            //because editing control might be disposed if we put it at CellValidating event

            if (dataGridViewAttributeRisk.CurrentCell?.ErrorText == "Invalid Value" && dataGridViewAttributeRisk.CurrentCell.Tag != null)
            {
                // A cell flagged "Invalid Value" that has a ValidatedItem tag gets its combo
                // editor reset to the tag's ActualValue. The flag and tag are then cleared, so the
                // next edit of the cell is restricted normally.
                if (e.Control is DataGridViewComboBoxEditingControl editControl)
                {
                    ValidatedItem tag = (ValidatedItem)dataGridViewAttributeRisk.CurrentCell.Tag;
                    editControl.SelectedItem = tag.ActualValue;
                    editControl.Text = tag.ActualValue;
                }

                dataGridViewAttributeRisk.CurrentCell.ErrorText = string.Empty;
                dataGridViewAttributeRisk.CurrentCell.Tag = null;
            }
            else
            {
                // Otherwise the editor is restricted by the schema item of attribute1 on its
                // overlay, through NumberEditingControl.
                SCHEMAITEM schemaItem = queryData.attributeRisk.attribute1Overlay.GetSchemaItem(queryData.attributeRisk.attribute1);
                NumberEditingControl.RestrictUnrelatedEditControl(queryData, ref e, schemaItem);
            }
        }

        private void dataGridViewItemDataTests_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            //Restriction must put at EditingControlShowing event, 
            //because editing control might be disposed if we put it at CellValidating event

            if (dataGridViewItemDataTests.CurrentCell.ErrorText == "Invalid Value" && dataGridViewItemDataTests.CurrentCell.Tag != null)
            {
                if (e.Control is DataGridViewComboBoxEditingControl editControl)
                {
                    ValidatedItem tag = (ValidatedItem)dataGridViewItemDataTests.CurrentCell.Tag;
                    editControl.SelectedItem = tag.ActualValue;
                    editControl.Text = tag.ActualValue;
                }

                dataGridViewItemDataTests.CurrentCell.ErrorText = string.Empty;
                dataGridViewItemDataTests.CurrentCell.Tag = null;
            }
            else
            {
                // Each data test row matches the overlay row with the same index. If there is no
                // such overlay row, or its first cell is empty, no restriction is added.
                var rowIndex = dataGridViewItemDataTests.CurrentCell.RowIndex;
                var cells = dataGridViewItemDataTests.CurrentRow.Cells;
                if (dataGridViewOverlays.RowCount <= rowIndex || dataGridViewOverlays.Rows[rowIndex].Cells[0].Value == null)
                    return;
                var overlayCell = dataGridViewOverlays.Rows[rowIndex].Cells["Overlay"];
                IGLOverlay overlay = this.queryData.GetOverlayByName(overlayCell.FormattedValue.ToString());

                // The cell is picked by the name of the form's active control, so that name must
                // be a column name in the current row.
                var cell = cells[e.Control.FindForm().ActiveControl.Name];
                if (overlay != null)
                {
                    // The cell Tag must hold an ExpandedNames. For a linked schema item, the
                    // editor only accepts digits, control keys and a single decimal point.
                    var ig = (ExpandedNames)((cell).Tag);
                    if (ig.SchemaItem.IsLinked)
                    {
                        //restrict it to to numeric type only for now, this isn't elegant but it gets the job done
                        e.Control.KeyPress += (keySender, ee) =>
                        {
                            // Control characters such as backspace are let through. A second "."
                            // is rejected by checking the editor's current text: typing "." after
                            // "12" is allowed, but typing it into "12.5" is not.
                            if (Char.IsControl(ee.KeyChar))
                                ee.Handled = false;
                            else if (Char.IsDigit(ee.KeyChar))
                                ee.Handled = false;
                            else if (ee.KeyChar == '.' && !((DataGridViewTextBoxEditingControl)e.Control).Text.Contains("."))
                                ee.Handled = false;
                            else
                                ee.Handled = true;
                        };
                    }
                }
            }
        }

        #endregion EditingShowingEvent

        #region DataErrorEvent

        //Too many Context causing DataError.
        //Suppress DataError, since we are handling CellValidating using dataGridViewCommon.CurrentCell.ErrorText
        private void dataGridViewAttributeRisk_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Setting ThrowException to false stops the grid from throwing the data error after
            // this handler returns.
            e.ThrowException = false;
        }

        #endregion DataErrorEvent

        #region OpenQueryFile

        /// <returns> number of rows containing the overlay attributes. </returns>
        private int SetAttributeRiskTable(IEnumerable<AttributeValuesData> AttributeData, DataGridViewComboBoxColumn attributeColumn)
        {
            // Each row is cloned from the grid's row template. Values are written only when the
            // attribute column has items; otherwise an empty row is still added. The returned
            // count covers every row in the grid, not only those added here.
            foreach (AttributeValuesData item in AttributeData)
            {
                DataGridViewRow newRow = (DataGridViewRow)dataGridViewAttributeRisk.RowTemplate.Clone();
                if (attributeColumn.Items.Count > 0)
                {
                    newRow.Cells[attributeColumn.Index].Value = item.value;
                    newRow.Cells[RelativeValue.Index].Value = item.relativeValue;
                }
                dataGridViewAttributeRisk.Rows.Add(newRow);
            }
            dataGridViewAttributeRisk.AutoResizeColumns();
            return dataGridViewAttributeRisk.Rows.Count;
        }

        #endregion OpenQueryFile

        #endregion DataGridView events

        #endregion Attribute Risk Events

        #region Attribute Risk + Events

        /// <summary>
        /// When the page is showing the 1st time, save initial controls' values to the query.
        /// Download the overlays
        /// </summary>
        private void wizardPageAttributeRiskPlus_Initialize(object sender, WizardPageInitEventArgs e)
        {
            // Rebuilds the overlays grid from attributeRiskPlus.items, which are keyed by index.
            // The two arrays are sized by the item count and indexed by key, so the keys must run
            // from 0 to Count-1.
            if (queryData != null)
            {
                queryData.projectModelType = RiskMappingEnumerations.EnumModelType.ATTRIBUTE_RISK_PLUS;
                riskControls.UpdateRouteBaseOverlayList(); // for route cost
                riskControls.UpdateRiskOverlayList(); // for total calc risk

                // data to add to all datagridviews
                IGLOverlay[] overlays = new IGLOverlay[queryData.attributeRiskPlus.items.Count];
                string[] overlayNames = new string[queryData.attributeRiskPlus.items.Count];
                // For example, map units of "km" or "metres" give 0, and "miles" gives 1. The
                // value is passed to GetOverlayCheckNames.
                int areaUnit = (queryData.mapUnits.EndsWith("km") || queryData.mapUnits.EndsWith("metres")) ? 0 : 1;

                // restore persistent data
                dataGridViewOverlays.Rows.Clear(); // wipe

                #region Basic Overlay Attributes Tab
                foreach (KeyValuePair<int, AttributeRiskPlus.Item> kvp in queryData.attributeRiskPlus.items)
                {
                    int index = kvp.Key;
                    AttributeRiskPlus.Item item = kvp.Value;

                    // add persistent data                
                    int rowIndex = dataGridViewOverlays.Rows.Add();

                    // fill controls
                    IGLOverlay icro = queryData.GetOverlayByName(item.name);
                    // The Rows.Add above raises RowsAdded, which runs updateDataGridView and
                    // getDataTestValues before this row's cells are filled.
                    overlays[index] = icro;
                    overlayNames[index] = item.name;

                    // only allow one attribute per overlay
                    LinkData ld = new LinkData(icro, item.attribute);
                    LinkController lc = new LinkController(ld, item.values);

                    // The overlay cell's item list is cleared and its Value set to the overlay
                    // name. If the Value ends up null, page entry is cancelled and the remaining
                    // items are not loaded.
                    DataGridViewComboBoxCell dgvcbc = (DataGridViewComboBoxCell)dataGridViewOverlays.Rows[rowIndex].Cells[0];
                    dgvcbc.Items.Clear();
                    dgvcbc.ValueType = typeof(string);
                    dgvcbc.Value = icro.Name;
                    if (dgvcbc.Value == null)
                    {
                        if (dgvcbc.Items.Count > 0) dgvcbc.Value = dgvcbc.Items[0];
                        e.Cancel = true;
                        return;
                    }

                    // attribute
                    DataGridViewComboBoxCell dgvcbcAttrib = (DataGridViewComboBoxCell)dataGridViewOverlays.Rows[rowIndex].Cells[2];
                    dgvcbcAttrib.Items.Clear();
                    dgvcbcAttrib.ValueType = typeof(string);
                    dgvcbcAttrib.Value = item.attribute;
                    if (dgvcbcAttrib.Value == null)
                    {
                        if (dgvcbcAttrib.Items.Count > 0) dgvcbcAttrib.Value = dgvcbcAttrib.Items[0];
                        e.Cancel = true;
                        return;
                    }
                    dgvcbcAttrib.Tag = lc.attributes; // temp storage

                    // data test controls
                    string[] dataTestNames = riskControls.GetOverlayCheckNames(queryData, kvp.Key, overlays[kvp.Key], overlayNames[kvp.Key], areaUnit);

                    // may be null value e.g. if settings from different queries are saved
                    DataGridViewTextBoxColumn uic = (DataGridViewTextBoxColumn)dataGridViewItemDataTests.Columns[0];
                    // The first data test column's header shows the first check name, or a
                    // placeholder when there is none. Every item writes to this same column, so
                    // the last item's name and dataTest are what remain.
                    uic.HeaderText = (dataTestNames == null || dataTestNames.Length <= 0 || dataTestNames[0] == null) ?
                        "No Data Test defined" : dataTestNames[0];
                    uic.Tag = item.dataTest;
                    uic.Width = 80;
                }
                #endregion Basic Overlay Attributes Tab
            }
        }

        #region data grid changed events

        /// <summary>
        /// Any row that is added, removed or changed in the overlays grid re-runs
        /// updateDataGridView, which re-reads the data tests. This also happens for rows added
        /// during page initialisation.
        /// </summary>
        private void dataGridViewOverlays_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            updateDataGridView();
        }

        private void dataGridViewOverlays_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            updateDataGridView();
        }

        private void dataGridViewOverlays_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            updateDataGridView();
        }

        private void dataGridViewOverlays_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // ignore, usually because overlay combobox excuted first and no attributes for linked table
            return;
        }

        #endregion data grid changed events

        #region items data test events

        #region ValidatingEvent

        private bool IsValueNumber(object cellValue)
        {
            // Applies to a value already in a cell the same numeric test that the CellValidating
            // handlers apply to typed text.
            Type type = cellValue.GetPrimitiveType();
            return type.IsNumericType();
        }

        #endregion ValidatingEvent
        #endregion items data test events
        #endregion Attribute Risk + Events

        #region Quantity Risk Events

        /// <summary>
        /// When the page is showing the 1st time, save initial controls' values to the query.
        /// Download the overlays
        /// </summary>
        private void wizardPageQuantityRisk_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {
                // Marks the model type, refreshes both overlay lists, then restores the overlay.
                // The radio buttons and attribute are restored only if that restore succeeds.
                queryData.projectModelType = RiskMappingEnumerations.EnumModelType.QUANTITY_RISK;
                // risk config
                riskControls.UpdateRouteBaseOverlayList();
                riskControls.UpdateRiskOverlayList();
                // set default control values
                if (TryUpdateWithDefaultOverlayData(ref comboBoxQuantityRiskOverlay, ref queryData.quantityRisk.overlay, false)) // must be first
                {
                    // by area
                    radioButtonQuantityRiskCount.Checked = queryData.quantityRisk.isCount;
                    // The radio buttons are set before the area combo, because the area handler
                    // overwrites that combo with the map-unit default. The stored unit is put back
                    // into the combo after that.
                    radioButtonQuantityRiskArea.Checked = queryData.quantityRisk.isArea;
                    comboBoxQuantityRiskArea.SelectedItem = queryData.quantityRisk.areaUnit;
                    // by attribute
                    radioButtonQuantityRiskAttribute.Checked = queryData.quantityRisk.isAttributeValue;
                    comboBoxQuantityRiskAttribute.SelectedItem = queryData.quantityRisk.attribute;

                    // The field type is refreshed only when an attribute name is stored, so a null
                    // or empty name keeps the old dt.
                    if (queryData.quantityRisk.attribute != null && queryData.quantityRisk.attribute != "")
                        queryData.quantityRisk.dt = queryData.quantityRisk.overlay.GetDataSourceFieldType(queryData.quantityRisk.attribute);
                }
            }
        }

        #endregion Quantity Risk Events

        #region Link Related Risk Events

        /// <summary>
        /// When the page is showing the 1st time, save initial controls' values to the query.
        /// Download the overlays
        /// </summary>
        private void wizardPageLinkRelatedRisk_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (queryData != null)
            {
                // After a successful overlay restore, the snap distance, density report flag and
                // class selections are restored. The density unit is always reset from the map
                // units, not from the saved value, and written straight into
                // densityReportAreaUnit.
                queryData.projectModelType = RiskMappingEnumerations.EnumModelType.LINK_RELATED_RISK;

                // snap overlay list (add to attribute holder)
                riskControls.UpdateRouteBaseOverlayList();
                riskControls.UpdateRiskOverlayList();

                // set default control values
                if (TryUpdateWithDefaultOverlayData(ref comboBoxLinkRelatedRiskOverlay, ref queryData.linkRelatedRisk.overlay, true))
                {
                    textBoxLinkRelatedSnapDistance.Text = queryData.linkRelatedRisk.costgrid_snap_distance.ToString();
                    checkBoxLinkRelatedDensityReport.Checked = queryData.linkRelatedRisk.hasLinkRelatedDensityReport;
                    // Map units equal to the text of Const.MU.km give "KM"; anything else gives
                    // "Mile".
                    comboBoxDensityReportUnit.SelectedItem = (queryData.mapUnits == Const.MU.km.ToString()) ? "KM" : "Mile";
                    int index = comboBoxDensityReportUnit.SelectedIndex;
                    queryData.linkRelatedRisk.densityReportAreaUnit = comboBoxDensityReportUnit.Items[index].ToString();
                    // Selecting the class runs the class handler, which refills the subclass list
                    // and selects its first entry before the stored subclass is applied.
                    comboBoxDensityReportClass.SelectedItem = queryData.linkRelatedRisk.densityReportClassTitle;
                    comboBoxDensityReportSubclass.SelectedItem = queryData.linkRelatedRisk.densityReportSubClassTitle;
                }
            }
        }

        #endregion Link Related Risk Events

        #region Theme Events

        #region control events

        private void comboBoxThemes_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Choosing a theme asks the controller to create it by name. The name is null when
            // SelectedItem is not a string.
            queryData.themingController.CreateTheme(comboBoxThemes.SelectedItem as string);
        }

        private void checkBoxIgnoreZeroValues_CheckedChanged(object sender, EventArgs e)
        {
            // After Theme Initialize, checkBoxIgnoreZeroes refers to this same checkbox, so both
            // names stay in step.
            queryData.themingController.checkBoxIgnoreZeroes.Checked = checkBoxIgnoreZeroValues.Checked;
        }

        #endregion control events

        #region quantile section

        private void comboBoxDivisions_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A new division method makes the controller create the current scheme again by its
            // stored name.
            queryData.themingController.CreateTheme(queryData.themingController.schemeName);
        }

        #region range event handlers

        private void dataGridViewTheme_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Edits to theme grid cells are passed to the controller along with the event
            // arguments.
            queryData.themingController.OnRangeValueChanged(e);
        }

        #endregion range event handlers
        #endregion quantile section

        #endregion Theme Events

        #region Event/Control Tools

        private bool tryUpdateQueryWithAttributeData(ref IGLOverlay overlay, ref string attributeName, string overlayName, string attributeNameInput, bool useDefaultOnFailure)
        {
            // Sets the overlay name and replaces the attribute only when the input is not "". A
            // null input is not equal to "", so it does replace the attribute with null. The
            // overlay and attribute are changed before the result is decided. The method returns
            // false only when useDefaultOnFailure is set and either the overlay was not found or
            // no attribute name remains.
            overlay.Name = overlayName;
            attributeName = (attributeNameInput != "") ? attributeNameInput : attributeName; // null
            getSelectedOverlayWithName(ref overlay); // update to include attributes

            // default values for controls, when error is thrown so values when last committed are retained
            if (useDefaultOnFailure && (overlay.MapNo < 0 || attributeName == null || attributeName == ""))
                return false;
            return true;
        }

        private void updateDataGridView()
        {
            // Applies the grid settings again each time rows change: no new-row line, editable,
            // and columns that cannot be sorted. Keeping the order fixed keeps row i matched with
            // item i in getDataTestValues and in the data test grid.
            dataGridViewOverlays.AllowUserToAddRows = false;
            dataGridViewOverlays.ReadOnly = false;
            foreach (DataGridViewColumn column in dataGridViewOverlays.Columns)
            {
                if (column.DataGridView.Columns.Contains(column.Name))
                {
                    column.SortMode = DataGridViewColumnSortMode.NotSortable;
                }
            }
            dataGridViewItemDataTests.AllowUserToAddRows = false;
            dataGridViewItemDataTests.ReadOnly = false;
            getDataTestValues(); // reset and populate data test values and attributes
        }

        #endregion Event/Control Tools

        #region Route Cost Events and Functions

        /// <summary>
        /// When the page is showing the 1st time, save initial controls' values to the query.
        /// Download the overlays
        /// </summary>
        private void wizardPageRouteCost_Initialize(object sender, WizardPageInitEventArgs e)
        {
            // Restores the from-point overlay first, because the identifier list is built from it,
            // then the identifier and CSV settings. After that come the road overlay list, the
            // routing services and the expression. A stored expression is validated against the
            // network lookup before it is shown. The selection combo shows its name when listed
            // and "User defined" otherwise.
            if (queryData != null)
            {

                #region set up from data status
                riskControls.UpdateRouteBaseOverlayList();
                if (queryData.routeCostFromPointsOverlay.Name == String.Empty)
                    comboBoxRouteCostFromPointsOverlay.SelectedIndex = 0;
                else
                    comboBoxRouteCostFromPointsOverlay.SelectedItem = queryData.routeCostFromPointsOverlay.Name;

                riskControls.UpdateRouteFromOverlayPoints();
                comboBoxRouteCostFromPointId.SelectedItem = queryData.routeCost.fromPointIdentifier;
                groupBoxCsvExport.Enabled = queryData.routeCost.hasCreateCsv;
                checkBoxRoutecostCsvExport.Checked = queryData.routeCost.hasCreateCsv;
                textBoxRouteCostCsvFile.Text = queryData.routeCost.csvFile;
                #endregion

                #region set up routing constructor

                riskControls.UpdateRoadOverlayList((int)RoutingCost.Enum.LAYERTYPE.PROJECT);

                riskControls.PopulateRoutingWebservices();

                if (queryData.routeCost.db2 == null || queryData.routeCost.db2.routingExpression == "")
                    riskControls.InitialiseRoutingExpressionControls();
                else
                {
                    queryData.routeCost.db2.ValidExpression(queryData.routeCost.network.LookUp);
                    textBoxRoutingExpression.Text = queryData.routeCost.db2.routingExpression;
                    CostFunction cf = queryData.routeCost.db2;
                    comboBoxRoutingExpressionSelection.SelectedItem = (comboBoxRoutingExpressionSelection.Items.Contains(cf.name)) ? cf.name : "User defined";
                }

                comboBoxRouteCostFromPointId.SelectedItem = queryData.routeCost.fromPointIdentifier;
                groupBoxCsvExport.Enabled = queryData.routeCost.hasCreateCsv;
                checkBoxRoutecostCsvExport.Checked = queryData.routeCost.hasCreateCsv;
                textBoxRouteCostCsvFile.Text = queryData.routeCost.csvFile;
                labelSnapRadius.Enabled = true;
                textBoxRouteCostSnapDistance.Text = queryData.routeCost.network_snap_distance.ToString();
                // The snap radius label stays enabled only when a road overlay exists and has a
                // non-negative LayerId.
                labelSnapRadius.Enabled = (queryData.roadOverlay != null && queryData.roadOverlay.LayerId >= 0);
                #endregion

                // The journey penalty is matched against the combo items by its ToString text.
                comboBoxJourneyPenaltyStart.SelectedItem = queryData.routeCost.journeyPenaltyStart.ToString();
            }
        }

        #region combobox events

        private void comboBoxRoutingExpressionSelection_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The item is read by index, so a selection is required. A predefined name uses its
            // stored cost function. Any other entry is treated as a web service: the validator
            // checks the current expression against it. If the query does not then report a valid
            // web service expression, the selection goes back to the current function's name and
            // the method stops.
            int index = comboBoxRoutingExpressionSelection.SelectedIndex;
            string item = comboBoxRoutingExpressionSelection.Items[index].ToString();
            CostFunction costFunction = null;
            if (riskControls.dictPredefinedRoutingExpressions.ContainsKey(item))
                costFunction = riskControls.dictPredefinedRoutingExpressions[item];
            else
            { // let queryData know we are using a webservice
                queryData.routeCost.validator.Service = item;
                queryData.routeCost.validator.StartValidationResult += Validator_StartValidationResult;
                queryData.routeCost.validator.Validate(queryData.routeCost.db2.routingExpression);
                if (queryData.routeCost.hasValidWebServiceExpression == false)
                { // revert
                    comboBoxRoutingExpressionSelection.SelectedItem = queryData.routeCost.db2.name;
                    MessageBox.Show("ERROR: Could not use webservice " + item + ". See output for more information.");
                    return;
                }
                costFunction = queryData.routeCost.db2;
            }
            textBoxRoutingExpression.Text = costFunction.routingExpression;
        }

        #endregion combobox events

        /// <summary>
        /// sets overlay in theme journey penalty combobox
        /// </summary>
        private void wizardPageRouteCost_Commit(object sender, WizardPageConfirmEventArgs e)
        {

            #region overlay for journey penalty
            // get selection
            comboBoxJourneyPenaltyStart.SelectedItem = queryData.routeCost.journeyPenaltyStart;
            #endregion
        }

        #endregion Route Cost Events and Functions

        #region Common check, update, get and initialisation

        /// <summary>
        /// loads the query file and updates form, updates form in accordance to query settings that cannot be determined otherwise (e.g. as not changeable afterwards)
        /// </summary>
        private void buttonLoadSavedJson_Click(object sender, EventArgs e)
        {
            // Loading replaces the settings through RiskControls. The first page's caption is
            // hidden again, as it is in Load.
            riskControls.LoadModelFile();
            wizardControl1.WizardPages[0].CaptionVisible = false;
        }

        #endregion Common check, update, get and initialisation

        #region Attribute risk + Common Functionality
        /// <summary>
        /// working recursively, the function fills values and labels of dgvPlm to contain:
        /// 1. any lists of values for attribute(s) in overlay(s) chosen (e.g. chosen from a list of all overlaynames)
        /// 2. also assigns to the cost and Tag properties the type of item the user is allowed to enter as a data test, 
        ///    with restrictions from the nature of the overlay and attribute
        /// </summary>
        private void getDataTestValues() // may be needed to populate more than once if overlay list is changed and a new attribute is chosen from a combobox
        {
            // Matches each overlay grid row i with attributeRiskPlus.items[i] and skips rows
            // beyond the item count. For numerical or string items, the attribute cell is set; the
            // overlay cell's Tag is then cleared and the item's name taken from the overlay cell.
            // Removing a row raises RowsRemoved, which calls this method again through
            // updateDataGridView.
            for (int i = 0; i < dataGridViewOverlays.Rows.Count; i++)
            {
                DataGridViewRow dgvr1 = dataGridViewOverlays.Rows[i];

                DataGridViewComboBoxCell dgvcbc1 = dgvr1.Cells["Attribute"] as DataGridViewComboBoxCell;
                DataGridViewComboBoxCell dgvcbc0 = dgvr1.Cells["Overlay"] as DataGridViewComboBoxCell;
                if (i >= queryData.attributeRiskPlus.items.Count)
                    continue;
                AttributeRiskPlus.Item item = queryData.attributeRiskPlus.items[i];
                if (item != null && (item.dt == SU.DATATYPES.NUMERICAL || item.dt == SU.DATATYPES.STRING))
                {
                    dgvcbc1.Value = item.attribute;
                    if (dgvcbc1.Value == null)
                    {
                        // A row whose attribute cell stays null is removed and i is stepped back.
                        // For example, with rows 0 to 2 and row 1 removed, i returns to 1, so the
                        // former row 2 is checked next.
                        dataGridViewOverlays.Rows.RemoveAt(i);
                        i--;
                        continue;
                    }
                    dgvcbc0.Tag = null;

                    // update overlay in control date
                    item.name = dgvcbc0.Value as string;
                }
            }
        }
        #endregion Attribute risk + Common Functionality

        #region score type page - attribute comboboxes

        private void comboBoxQuantityRiskOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Resolves the chosen overlay with the current attribute, then rebuilds the attribute
            // list. The list is rebuilt whether or not the lookup succeeded.
            tryUpdateQueryWithAttributeData(ref queryData.quantityRisk.overlay, ref queryData.quantityRisk.attribute, comboBoxQuantityRiskOverlay.SelectedItem as string, comboBoxQuantityRiskAttribute.SelectedItem as string, true);
            riskControls.UpdateAttributeRiskQuantityRiskOverlayAttributeList();
        }

        #endregion score type page - attribute comboboxes

        #region Selection Utilities

        private bool TrySetComboBoxSelectedItem<T>(ref ComboBox comboBox, T selectedItem)
        {
            // Selects the item only when the combo already contains it, using Items.Contains
            // equality. For an empty combo or a missing item it returns false and selects nothing.
            // For example, a theme name not in the list returns false, and Theme Initialize then
            // falls back to index 0.
            if (comboBox.Items.Count == 0)
                return false;
            if (!comboBox.Items.Contains(selectedItem))
                return false;

            comboBox.SelectedItem = selectedItem;
            return true;
        }
        #endregion Selection Utilities

        #region query build/save functions

        private void buttonThemeOptions_Click(object sender, EventArgs e)
        {
            // Keeps a single options window. A new one is made when none exists or the last one
            // was disposed; a visible one is brought to the front; a hidden one is shown and
            // activated.
            if (formOptions == null || formOptions.IsDisposed)
            {
                formOptions = new FormOptions();
                formOptions.Show();
            }
            else if (formOptions.Visible)
                formOptions.BringToFront();
            else
            {
                formOptions.Show();
                formOptions.Activate();
            }
        }

        private void textBoxResultsColumn_Leave(object sender, EventArgs e)
        {
            // Leaving the results column box resets the selectable controls unless a widget
            // controller query window is open and not disposed.
            if (formWidgetControllerQuery == null || formWidgetControllerQuery.IsDisposed)
                ResetSelectablesWhenWindowIsOpen();
        }

        #endregion query build/save functions

        #region DensityReport

        private void comboBoxDensityReportClass_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Requires schemaHolderClosed, which the link related overlay handler sets. The
            // subclass combo is refilled for the chosen class and its first entry selected, so the
            // schema must return at least one subclass. That selection runs the subclass handler,
            // which stores it.
            int index = comboBoxDensityReportClass.SelectedIndex;
            string item = comboBoxDensityReportClass.Items[index].ToString();
            List<string> subs = queryData.linkRelatedRisk.schemaHolderClosed.Schema.HTTEGetClassSubclassTitles(item);
            comboBoxDensityReportSubclass.Items.Clear();
            foreach (var sub in subs)
                comboBoxDensityReportSubclass.Items.Add(sub);
            comboBoxDensityReportSubclass.SelectedIndex = 0;
        }

        private void comboBoxDensityReportSubclass_SelectedIndexChanged(object sender, EventArgs e)
        {
            int index = comboBoxDensityReportSubclass.SelectedIndex;
            // A cleared selection stores null instead of reading Items[-1].
            queryData.linkRelatedRisk.densityReportSubClassTitle = (index == -1) ?
                null : comboBoxDensityReportSubclass.Items[index].ToString();
        }

        private void comboBoxLinkRelatedRiskOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A new LinkData is built only when the overlay was found. If building it fails, the
            // message goes to the debug output and the previous schemaHolderClosed stays in place.
            int index = comboBoxLinkRelatedRiskOverlay.SelectedIndex;
            queryData.linkRelatedRisk.overlay.Name = comboBoxLinkRelatedRiskOverlay.Items[index].ToString();
            getSelectedOverlayWithName(ref queryData.linkRelatedRisk.overlay); // update to include attributes
            if (queryData.linkRelatedRisk.overlay.MapNo < 0)
                return;
            try
            {
                queryData.linkRelatedRisk.schemaHolderClosed = new LinkData(queryData.linkRelatedRisk.overlay);
            }
            catch (Exception edf)
            {
                SU.debug(edf.Message);
            }
        }

        #endregion DensityReport

        #region Form Widget Controller Query

        /// <summary>
        /// on closing, enables controls dissabled by the function ResetSelectablesWhenWindowIsOpen() 
        /// (called in textBoxResultsColumn_Leave)
        /// </summary>
        private void resetSelectablesAfterWindowIsClosed()
        {
            groupBoxResultsLocation.Enabled = true;
        }

        #endregion Form Widget Controller Query

        #region ATTRIBUTE RISK

        /// <summary>
        /// Get from the table the attributes and weightings and assign to the query
        /// Returns true if cannot proceed to next page 
        /// </summary>
        /// <param name="newAttributeValues"> The attribute values to fill. </param>
        /// <param name="dataGridTable"> The data grid view. </param>
        /// <param name="columnAttribute"> The values column. </param>
        /// <param name="columnRelative"> The relative values column. </param>
        /// <param name="checkBoxes"> The check boxes. </param>
        /// <param name="itemName"> Name of the item. </param>
        /// <returns> </returns>
        private bool ProcessAttributeValuesTableToQuery(
            ref Dictionary<string, AttributeRiskAttributeValue> newAttributeValues,
            ref DataGridView dataGridTable,
            DataGridViewColumn columnAttribute,
            DataGridViewColumn columnRelative,
            ref CheckBox[] checkBoxes,
            string itemName = "The attribute shall",
            RiskMappingEnumerations.EnumConditionalOutput nullValueStatus = RiskMappingEnumerations.EnumConditionalOutput.SET_NO_VALUE,
            RiskMappingEnumerations.EnumConditionalOutputNoValueTreatment treatmentNoValueStatus = RiskMappingEnumerations.EnumConditionalOutputNoValueTreatment.IGNORED)
        {
            #region check attributes
            // An empty grid fails before the dictionary is cleared, so the existing values are
            // kept. Every failure stores its message in quitCommandString, shows it and returns
            // true.
            if (dataGridTable.Rows.Count <= 0)
            {
                queryData.quitCommandString = itemName + " (or same value in aggregation attribute(s)), must have at least one piece of value data!";
                MessageBox.Show(queryData.quitCommandString);
                return true;
            }
            #endregion check attributes

            // From here the dictionary is rebuilt from scratch. A failure part way through leaves
            // it holding only the rows read so far.
            newAttributeValues.Clear();

            foreach (DataGridViewRow row in dataGridTable.Rows)
            {
                if (row.IsNewRow)
                    continue;
                // Each row needs a string attribute value. A weight must be a double only while
                // the importance checkbox is ticked. Row numbers in the messages are row.Index
                // plus 1, so the third row is reported as row [3].
                if (row.Cells[columnAttribute.Name] != null)
                {
                    // get attribute
                    if (!(row.Cells[columnAttribute.Name].Value is string sav))
                    {
                        queryData.quitCommandString = itemName + " must select attribute(s) from attribute values list. No selection made in row [" + (row.Index + 1).ToString() + "].";
                        MessageBox.Show(queryData.quitCommandString);
                        return true;
                    }
                    // get weighting for values used for equal attribute values aggregation
                    if (checkBoxes[0].Checked && !(row.Cells[columnRelative.Name].Value is double rav))
                    {
                        queryData.quitCommandString = itemName + " has checked the use of importance (xWt) so every attribute value must have an assigned relative weight. No weight entered in row [" + (row.Index + 1).ToString() + "].";
                        MessageBox.Show(queryData.quitCommandString);
                        return true;
                    }

                    // for scored values, the use of labels requires scores for null values that cannot be converted
                    // and to be safe, a treatment is also defined

                    RiskMappingEnumerations.EnumConditionalOutputNoValueTreatment rst =
                        RiskMappingEnumerations.EnumConditionalOutputNoValueTreatment.IGNORED;
                    // not used currently, so just follow previous processes defining these as EnumConditionalOutputNoValueTreatment.ACT_AS_VALUE below
                    // prevent use of unexpected/uncalculated setting
                    if (treatmentNoValueStatus != RiskMappingEnumerations.EnumConditionalOutputNoValueTreatment.ACT_AS_VALUE &&
                        treatmentNoValueStatus != RiskMappingEnumerations.EnumConditionalOutputNoValueTreatment.IGNORED)
                        throw new Exception("Unrecognised EnumConditionalOutputNoValueTreatment");
                    // check passed
                    else
                        rst = treatmentNoValueStatus;
                    // Only ACT_AS_VALUE and IGNORED are accepted for the no-value treatment; any
                    // other value throws instead of returning true. os and ns set the no-value and
                    // default outputs the same way for every row.
                    RiskMappingEnumerations.EnumConditionalOutput os = RiskMappingEnumerations.EnumConditionalOutput.SET_NO_VALUE, // 0.0 for score
                        ns = RiskMappingEnumerations.EnumConditionalOutput.SET_DEFAULT; // 0.5 for score
                    // The weight is taken from the cell only while importance is ticked; otherwise
                    // 1.0 is used, so unweighted rows all count the same.
                    AttributeRiskAttributeValue scoreValues = new AttributeRiskAttributeValue(
                        sav, checkBoxes[0].Checked ? (double)row.Cells[columnRelative.Name].Value : 1.0, null, os,
                        ns, rst, queryData.attributeRisk.dt1 // not a score, so no need to define any score values
                        );
                    // Two grid rows with the same attribute value cannot both be stored, so a
                    // repeated value stops the commit.
                    if (newAttributeValues.ContainsKey(sav))
                    {
                        queryData.quitCommandString = itemName + " not repeat an attribute value. Repeated value in row [" + (row.Index + 1).ToString() + "].";
                        MessageBox.Show(queryData.quitCommandString);
                        return true;
                    }
                    // The attribute text is the dictionary key, which is why a repeated value is
                    // rejected just before this line.
                    newAttributeValues.Add(sav, scoreValues);
                }
            }
            // False means every row was stored and the page may move on.
            return false;
        }
        #endregion ATTRIBUTE RISK
    }
}
