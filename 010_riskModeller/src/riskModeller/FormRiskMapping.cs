/*
 * Drives a multi-page wizard that collects the inputs for one risk calculation in a desktop GIS
 * session. The risk type passed to the constructor chooses the page sequence, the default results
 * name and the stored defaults. Load reads an XML config file, fills the colour theme combo and
 * then sets up the first page, where the user picks a reference overlay and whether results go to
 * a new column or a new overlay. Most change handlers on that page follow one pattern: refresh the
 * dependent combos, then re-run the overwrite-warning check and the Next-button check. Choices are
 * written to the desktop's profile strings on commit, and the same keys supply defaults when the
 * form next opens; on closing, any named filter or locus held by the form and the reference item
 * list are removed from the session.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SQLite;
using System.Drawing.Text;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using System.Xml;
using AeroWizard;
using Talbenor.Routing;
using Talbenor.SIS.GisLink.Library;
using GisLinkAddIn;

namespace riskModeller
{
    public partial class FormRiskMapping : Form
    {
        #region Private member Variables

        /// <summary>
        /// Selected risk type. It decides which wizard page follows page one, which profile keys
        /// are read for themes and defaults, and the prefix of the default results column name.
        /// </summary>
        RiskType _formMode;
        /// <summary>
        /// Desktop session used for every profile read and write, named object deletion and list
        /// emptying in this form.
        /// </summary>
        Desktop _sis;
        string _columnNameStub;
        /// <summary>
        /// Set in Load before any theme or page-one code runs, since both read values from it.
        /// </summary>
        ConfigFile _configFile;
        FormProgress _formProgress;
        DataTable _columnValues;
        double _minValue;
        double _maxValue;
        bool _integeriseBands;
        bool _populatingGrid;
        RoutecostDatabase _sqlRcDb;
        /// <summary>
        /// Row count read from the attributeRisk config node for the two attribute modes, falling
        /// back to 100 when the node is absent or not an integer.
        /// </summary>
        int _numDgColumnComboRows;
        bool _numDgColumnComboRowsExceeded;
        int _outputOverlay = -1;

        /// <summary>
        /// Name of a named filter object; when it is non-empty on closing, that object is deleted
        /// from the session's default named object list.
        /// </summary>
        string _overlayFilter = "";
        /// <summary>
        /// Name of a named locus object, deleted on closing in the same way as the filter when
        /// non-empty.
        /// </summary>
        string _overlayLocus = "";

        List<Overlay> _overlays;

        /// <summary>
        /// Mirrors the debug checkbox, which is shown on one specific host only.
        /// </summary>
        bool _debugRetainOverlays;
        bool _dataPageInitialised;
        bool _limitDecimalPlaces;
        string _jsonString;
        /// <summary>
        /// When true, closing the form empties the ReferenceItems list in the session.
        /// </summary>
        bool _haveReferenceItemList;

        #endregion

        #region Controls

        private System.ComponentModel.IContainer components;
        private AeroWizard.WizardControl wizardControl1;
        private AeroWizard.WizardPage wizardPage1;
        private AeroWizard.WizardPage wizardPageLifeRisk;
        private AeroWizard.WizardPage wizardPageAttributeRisk;
        private AeroWizard.WizardPage wizardPageQuantityRisk;
        private AeroWizard.WizardPage wizardPageLinkRelatedRisk;
        private AeroWizard.WizardPage wizardPageRouteCost;
        private AeroWizard.WizardPage wizardPageTheme;
        private System.Windows.Forms.GroupBox groupBoxSpatialReference;
        private System.Windows.Forms.ComboBox comboBoxSpatialReferenceOverlay;
        private System.Windows.Forms.GroupBox groupBoxResultsLocation;
        private System.Windows.Forms.RadioButton radioButtonResultsNewOverlay;
        private System.Windows.Forms.RadioButton radioButtonResultsNewColumn;
        private System.Windows.Forms.GroupBox groupBoxResultsColumn;
        private System.Windows.Forms.Label labelResultsColumnWarning;
        private System.Windows.Forms.TextBox textBoxResultsColumn;
        private System.Windows.Forms.GroupBox groupBoxLifeRiskData;
        private System.Windows.Forms.CheckBox checkBoxLifeRiskRescues;
        private System.Windows.Forms.CheckBox checkBoxLifeRiskCasualties;
        private System.Windows.Forms.CheckBox checkBoxLifeRiskFatalities;
        private System.Windows.Forms.Label labelLifeRiskRescues;
        private System.Windows.Forms.Label labelLifeRiskCasualties;
        private System.Windows.Forms.Label labelLifeRiskFatalities;
        private System.Windows.Forms.Label labelLifeRiskOverlay;
        private System.Windows.Forms.ComboBox comboBoxLifeRiskRescues;
        private System.Windows.Forms.ComboBox comboBoxLifeRiskCasualties;
        private System.Windows.Forms.ComboBox comboBoxLifeRiskFatalities;
        private System.Windows.Forms.ComboBox comboBoxLifeRiskOverlay;
        private System.Windows.Forms.TextBox textBoxLifeRiskRescues;
        private System.Windows.Forms.TextBox textBoxLifeRiskCasualties;
        private System.Windows.Forms.TextBox textBoxLifeRiskFatalities;
        private System.Windows.Forms.GroupBox groupBoxLifeRiskCalculation;
        private System.Windows.Forms.ComboBox comboBoxLifeRiskCalculationAttribute;
        private System.Windows.Forms.ComboBox comboBoxLifeRiskCalculationArea;
        private System.Windows.Forms.RadioButton radioButtonLifeRiskCalculationAttribute;
        private System.Windows.Forms.RadioButton radioButtonLifeRiskCalculationArea;
        private System.Windows.Forms.RadioButton radioButtonLifeRiskCalculationSum;
        private System.Windows.Forms.GroupBox groupBoxTheme;
        private System.Windows.Forms.DataGridView dataGridViewTheme;
        private System.Windows.Forms.ComboBox comboBoxThemes;
        private System.Windows.Forms.ComboBox comboBoxDivisions;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnBand;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnMin;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnMax;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnPercent;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnCount;
        private System.Windows.Forms.CheckBox checkBoxIgnoreZeroValues;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.ComboBox comboBoxLinkRelatedRiskOverlay;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox textBoxLinkRelatedSnapDistance;
        private System.Windows.Forms.GroupBox groupBoxQuantityRisk;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.ComboBox comboBoxQuantityRiskOverlay;
        private System.Windows.Forms.GroupBox groupBoxQuantityRiskCalculation;
        private System.Windows.Forms.ComboBox comboBoxQuantityRiskAttribute;
        private System.Windows.Forms.ComboBox comboBoxQuantityRiskArea;
        private System.Windows.Forms.RadioButton radioButtonQuantityRiskAttribute;
        private System.Windows.Forms.RadioButton radioButtonQuantityRiskArea;
        private System.Windows.Forms.RadioButton radioButtonQuantityRiskCount;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.DataGridView dataGridViewAttributeRisk;
        private System.Windows.Forms.CheckBox checkBoxAttributeRiskRelativeValues;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ComboBox comboBoxAttributeRiskAttribute;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox comboBoxAttributeRiskOverlay;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.ComboBox comboBoxRouteCostFromPointsOverlay;
        private System.Windows.Forms.GroupBox groupBoxRoadNetwork;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.TextBox textBoxRoutingExpression;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.ComboBox comboBoxAttributeRiskAttribute3;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.ComboBox comboBoxAttributeRiskAttribute2;
        private System.Windows.Forms.ComboBox comboBoxGeographyUnitIdentifier;
        private System.Windows.Forms.Label labelGeographyUnitIdentifier;
        private System.Windows.Forms.ComboBox comboBoxRouteCostFromPointId;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.Label labelSnapRadius;
        private System.Windows.Forms.TextBox textBoxRouteCostSnapDistance;
        private System.Windows.Forms.CheckBox checkBoxDebugRetainOverlays;
        private System.Windows.Forms.Label label1GeographyUnitComment;
        private System.Windows.Forms.GroupBox groupBoxCsvExport;
        private System.Windows.Forms.TextBox textBoxRouteCostCsvFile;
        private System.Windows.Forms.Button buttonRoutecostBrowseCsv;
        private System.Windows.Forms.CheckBox checkBoxRoutecostCsvExport;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Button buttonThemeOptions;
        private System.Windows.Forms.Label labelLinkRelatedSubClass;
        private System.Windows.Forms.Label labelLinkRelatedClass;
        private System.Windows.Forms.ComboBox comboBoxDensityReportSubclass;
        private System.Windows.Forms.ComboBox comboBoxDensityReportClass;
        private System.Windows.Forms.ComboBox comboBoxDensityReportUnit;
        private System.Windows.Forms.CheckBox checkBoxLinkRelatedDensityReport;
        private System.Windows.Forms.DataGridViewComboBoxColumn AttributeValue;
        private System.Windows.Forms.DataGridViewComboBoxColumn AttributeValue2;
        private System.Windows.Forms.DataGridViewComboBoxColumn AttributeValue3;
        private System.Windows.Forms.DataGridViewTextBoxColumn RelativeValue;
        private AeroWizard.WizardPage wizardPageAttributeRiskPlus;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.DataGridView dataGridViewItemDataTests;
        private System.Windows.Forms.CheckBox checkBoxAttributeRiskPlusRelativeValues;
        private System.Windows.Forms.DataGridView dataGridViewOverlays;
        private System.Windows.Forms.GroupBox groupBox4;
        private System.Windows.Forms.GroupBox groupBoxRouteFromData;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
        private System.Windows.Forms.GroupBox groupBox5;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.ComboBox comboBoxJourneyPenaltyStart;
        private System.Windows.Forms.ComboBox comboBoxRoutingExpressionSelection;
        private System.Windows.Forms.Button buttonSaveQuery;
        private System.Windows.Forms.Button buttonLoadSavedJson;
        private System.Windows.Forms.DataGridViewComboBoxColumn Overlay;
        private System.Windows.Forms.DataGridViewTextBoxColumn Alias;
        private System.Windows.Forms.DataGridViewComboBoxColumn Attribute;
        private System.Windows.Forms.RadioButton radioButtonLifeRiskCalculationStandardDeviation;

        #endregion

        #region constructor

        /// <summary>
        /// Stores the session and mode only. InitializeComponent creates the controls first, while
        /// config, themes and page setup wait for the Load event so they can use both stored
        /// values.
        /// </summary>
        public FormRiskMapping(Desktop sis, RiskType formMode)
        {
            InitializeComponent();

            _sis = sis;
            _formMode = formMode;
        }
        #endregion

        #region event handlers

        // form
        private void FormRiskMapping_Load(object sender, EventArgs e)
        {
            wizardControl1.Title = "Select spatial reference overlay";
            // The config file is opened before readThemesFromConfig and Page1Load because both
            // query it; running them first would leave _configFile null.
            _configFile = new ConfigFile("riskModellerConfig.xml");

            readThemesFromConfig();
            Page1Load();
        }

        private void Page1Load()
        {
            // The window caption is the risk type's display name. The group box label and the
            // profile key for the remembered overlay depend on whether the mode works on a network
            // or on geography units.
            this.Text = loader.RiskTypeName(_formMode);

            if (_formMode == RiskType.LinkRelatedRisk) 
            {
                groupBoxSpatialReference.Text = "Network";
                // Both branches list polygon overlays; only the group label and the profile key
                // supplying the preselected name differ.
                Utils.PopulateOverlaysCombo(_sis, comboBoxSpatialReferenceOverlay, Utils.SpatialReferenceOverlayType.Polygon, _sis.GetProfileStr("riskMapping::LinearNetworkOverlayName$", ""));
            }
            else
            {
                groupBoxSpatialReference.Text = "Geography units";
                Utils.PopulateOverlaysCombo(_sis, comboBoxSpatialReferenceOverlay, Utils.SpatialReferenceOverlayType.Polygon, _sis.GetProfileStr("riskMapping::GeographyUnitsOverlayName$", ""));
            }

            // The date-stamped default is made only of word characters, so it passes
            // resultsColumnNameOk without user edits.
            textBoxResultsColumn.Text = defaultResultsColumnName();
            // The stored location is honoured only when it is exactly "Column" or "Overlay"; any
            // other value, including empty, leaves both radio buttons unchanged.
            string defaultResultsLocation = _sis.GetProfileStr("riskMapping::LifeRisk::ResultsLocation$", "");
            if (defaultResultsLocation == "Column")
            {
                radioButtonResultsNewColumn.Checked = true;
            }
            if (defaultResultsLocation == "Overlay")
            {
                radioButtonResultsNewOverlay.Checked = true;
            }

            // Routes page one's Next to the mode's own page; a mode with no case shows an error
            // and leaves NextPage unchanged.
            switch (_formMode)
            {
                case RiskType.LifeRisk:
                    wizardPage1.NextPage = wizardPageLifeRisk;
                    break;

                case RiskType.LinkRelatedRisk:
                    wizardPage1.NextPage = wizardPageLinkRelatedRisk;
                    break;

                case RiskType.QuantityRisk:
                    wizardPage1.NextPage = wizardPageQuantityRisk;
                    break;

                case RiskType.AttributeRisk:
                    wizardPage1.NextPage = wizardPageAttributeRisk;
                    Utils.PopulateOverlaysCombo(_sis, comboBoxAttributeRiskOverlay, Utils.SpatialReferenceOverlayType.All, _sis.GetProfileStr("riskMapping::AttributeRisk::DataOverlayName$", ""));
                    // Both attribute modes read the same config node; a missing node or
                    // non-integer text makes TryParse return false, and the 100 fallback applies.
                    if (!int.TryParse(_configFile.getNodeValue("config/attributeRisk/datagridColumnComboRows"), out _numDgColumnComboRows))
                    {
                        _numDgColumnComboRows = 100;
                    }
                    break;

                case RiskType.AttributeRiskPlus:
                    wizardPage1.NextPage = wizardPageAttributeRiskPlus;
                    if (!int.TryParse(_configFile.getNodeValue("config/attributeRisk/datagridColumnComboRows"), out _numDgColumnComboRows))
                    {
                        _numDgColumnComboRows = 100;
                    }
                    break;

                case RiskType.RouteCost:
                    wizardPage1.NextPage = wizardPageRouteCost;
                    // Only route cost shows the geography unit identifier controls on page one.
                    labelGeographyUnitIdentifier.Visible = true;
                    label1GeographyUnitComment.Visible = true;
                    comboBoxGeographyUnitIdentifier.Visible = true;
                    break;
                
                default:
                    MessageBox.Show(new Form { TopMost = true }, "Page navigation not set up", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    break;
            }
            // The option to retain overlays appears only when the machine's DNS host name equals
            // one fixed value.
            checkBoxDebugRetainOverlays.Visible = (Dns.GetHostName() == "devhost.example");


            // Runs last so the Next state reflects the overlay and results settings restored
            // above.
            enablePage1MoveNext();
        }

        private void FormRiskMapping_FormClosing(object sender, FormClosingEventArgs e)
        {
            // An empty string means no filter name is held, so nothing is deleted.
            if (_overlayFilter != "") 
            {
                // The default named object list is looked up from the session's _DefaultNol$
                // string and converted to its number before the deletion.
                _sis.DeleteNolObject(Utils.NolNumber(_sis, _sis.GetStr(2, 0, "_DefaultNol$")), "AFilter", _overlayFilter);
            }
            if (_overlayLocus != "") 
            {
                _sis.DeleteNolObject(Utils.NolNumber(_sis, _sis.GetStr(2, 0, "_DefaultNol$")), "ALocus", _overlayLocus);
            }
            // ReferenceItems is emptied only when the flag records that the list was filled.
            if (_haveReferenceItemList) 
            {
                _sis.EmptyList("ReferenceItems");
            }
        }

        // Page 0
        private void checkBoxDebugRetainOverlays_CheckedChanged(object sender, EventArgs e)
        {
            _debugRetainOverlays = checkBoxDebugRetainOverlays.Checked;
        }

        /// <summary>
        /// Next is cleared first. It is re-enabled only when an overlay is selected, the results
        /// name passes resultsColumnNameOk and one of the two results location buttons is checked.
        /// Every page-one change handler calls this, so the button tracks the current inputs.
        /// </summary>
        private void enablePage1MoveNext()
        {
            wizardPage1.AllowNext = false;
            if ((comboBoxSpatialReferenceOverlay.SelectedIndex != -1) && resultsColumnNameOk())
            {
                if (radioButtonResultsNewColumn.Checked || radioButtonResultsNewOverlay.Checked)
                {
                    wizardPage1.AllowNext = true;
                }
            }
        }

        /// <summary>
        /// Shows the overwrite warning only when results go to a new column on a selected overlay
        /// and the name is valid. One trailing $, # or &amp; is dropped from the typed name, and
        /// the last character of each schema column formula is dropped before comparing. Typing
        /// "Score" or "Score#" therefore both match a column whose formula is "Score#".
        /// </summary>
        private void setOverwriteWarningVisibility()
        {
            bool overwriteColumnWarning = false;
            if (radioButtonResultsNewColumn.Checked && comboBoxSpatialReferenceOverlay.SelectedIndex > -1 && resultsColumnNameOk())
            {
                string columnName = textBoxResultsColumn.Text;
                if (columnName.EndsWith("$") || columnName.EndsWith("#") || columnName.EndsWith("&"))
                {
                    columnName = columnName.Substring(0, columnName.Length - 1);
                }
                foreach (SchemaColumn col in ((Overlay)comboBoxSpatialReferenceOverlay.SelectedItem).SchemaColumns)
                {
                    if (col.Formula.Substring(0, col.Formula.Length - 1) == columnName)
                    {
                        overwriteColumnWarning = true;
                        break;
                    }
                }
            }
            labelResultsColumnWarning.Visible = overwriteColumnWarning;
        }

        /// <summary>
        /// A null PreviousPage means the wizard is opening on this page, so the title shows the
        /// risk type's name; coming back from a later page shows the instruction title instead.
        /// </summary>
        private void wizardPage1_Initialize(object sender, WizardPageInitEventArgs e)
        {
            if (e.PreviousPage == null)
            {
                wizardControl1.Title = loader.RiskTypeName(_formMode);
            }
            else
            {
                wizardControl1.Title = "Select spatial reference overlay";
            }
        }

        /// <summary>
        /// Persists page-one choices to the profile keys that Page1Load and the overlay selection
        /// handler read. The next session therefore opens with the same overlay, results location
        /// and, for route cost, geography unit identifier.
        /// </summary>
        private void wizardPage1_Commit(object sender, WizardPageConfirmEventArgs e)
        {
            if (_formMode == RiskType.LinkRelatedRisk)
            {
                _sis.SetProfileStr("riskMapping::LinearNetworkOverlayName$", comboBoxSpatialReferenceOverlay.Text);
            }
            else
            {
                _sis.SetProfileStr("riskMapping::GeographyUnitsOverlayName$", comboBoxSpatialReferenceOverlay.Text);
            }

            // When neither radio button is checked, an empty location is stored, which Page1Load
            // later treats as no preference.
            if (radioButtonResultsNewColumn.Checked)
            {
                _sis.SetProfileStr("riskMapping::LifeRisk::ResultsLocation$", "Column");
            }
            else if (radioButtonResultsNewOverlay.Checked)
            {
                _sis.SetProfileStr("riskMapping::LifeRisk::ResultsLocation$", "Overlay");
            }
            else
            {
                _sis.SetProfileStr("riskMapping::LifeRisk::ResultsLocation$", "");
            }
            if (_formMode == RiskType.RouteCost)
            {
                _sis.SetProfileStr("riskMapping::RouteCostRisk::GeographyUnitId$", comboBoxGeographyUnitIdentifier.Text);
            }
        }

        private void comboBoxGeographyUnitIdentifier_SelectedIndexChanged(object sender, EventArgs e)
        {
            // CSV export stays disabled until both the from-point identifier and the geography
            // unit identifier are chosen; this handler covers one of the two combos.
            groupBoxCsvExport.Enabled = ((comboBoxRouteCostFromPointId.SelectedIndex != -1) && (comboBoxGeographyUnitIdentifier.SelectedIndex != -1));
        }

        private void textBoxResultsColumn_Leave(object sender, EventArgs e)
        {
            // Blank text gets no warning here, but resultsColumnNameOk still rejects it, so Next
            // stays disabled.
            if (!string.IsNullOrWhiteSpace(textBoxResultsColumn.Text) && !resultsColumnNameOk())
            {
                MessageBox.Show(new Form { TopMost = true }, "The Results Column name can contain only alphanumeric characters and underscores", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void comboBoxSpatialReferenceOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Re-enabled for every selection, so moving from a non-collection overlay back to a
            // statistical collection restores the new-column option; with no overlay selected it
            // stays enabled.
            radioButtonResultsNewColumn.Enabled = true;  // see below!
            if (comboBoxSpatialReferenceOverlay.SelectedIndex != -1)
            {
                Overlay baseOverlay = (Overlay)comboBoxSpatialReferenceOverlay.SelectedItem;

                // if not formatted as a collection no option than to write results to a new overlay
                if (baseOverlay.Status != ReadStatusValues.ROMAPStatisticalCollection)
                {
                    // Unchecking before disabling clears the choice, so enablePage1MoveNext then
                    // allows Next only if the new-overlay option is checked.
                    radioButtonResultsNewColumn.Checked = false;
                    radioButtonResultsNewColumn.Enabled = false;
                }

                // Mode-specific refresh after an overlay change; modes without a case need nothing
                // refreshed here.
                switch (_formMode)
                {
                    case RiskType.LifeRisk:
                        // Life and quantity risk list numeric columns only, joined columns
                        // included, with no blank entry, and preselect the column whose
                        // description matches the stored profile value.
                        populateNumericAttributeCombo(baseOverlay, comboBoxLifeRiskCalculationAttribute, _sis.GetProfileStr("riskMapping::LifeRisk::CalculationAttribute$", ""), true, false);
                        break;

                    case RiskType.QuantityRisk:
                        populateNumericAttributeCombo(baseOverlay, comboBoxQuantityRiskAttribute, _sis.GetProfileStr("riskMapping::QuantityRisk::CalculationAttribute$", ""), true, false);
                        break;

                    case RiskType.RouteCost:
                        string columnDescription = _sis.GetProfileStr("riskMapping::RouteCostRisk::GeographyUnitId$", "");
                        // Route cost lists columns of every type, joined ones included, with a
                        // blank first entry so the identifier can be left unset.
                        populateAttributeCombo(baseOverlay, comboBoxGeographyUnitIdentifier, columnDescription, true, true, false);
                        break;

                    case RiskType.LinkRelatedRisk:
                        // Defaults come from profile keys, falling back to fixed descriptions when
                        // none is stored.
                        string defaultClass = _sis.GetProfileStr("riskMapping::LinkRelatedRisk::Density::Class$", "DescriptiveTerms");
                        string defaultSubClass = _sis.GetProfileStr("riskMapping::LinkRelatedRisk::Density::SubClass$", "NatureOfRoad");
                        int defaultClassIdx = 0;
                        int defaultSubClassIdx = 0;
                        comboBoxDensityReportClass.Items.Clear();
                        comboBoxDensityReportSubclass.Items.Clear();
                        // One blank SchemaColumn is shared as the first item of both combos, and
                        // index 0 stays selected when no description matches. For example, columns
                        // A, B and C with the class default matching B give items [blank, A, B,
                        // C], and index 2 is selected.
                        SchemaColumn firstRow = new SchemaColumn();
                        comboBoxDensityReportClass.Items.Add(firstRow);
                        comboBoxDensityReportSubclass.Items.Add(firstRow);
                        foreach (SchemaColumn col in baseOverlay.SchemaColumns)
                        {
                            comboBoxDensityReportClass.Items.Add(col);
                            comboBoxDensityReportSubclass.Items.Add(col);
                            if (col.Description == defaultClass)
                            {
                                // Count minus one is the index of the column just added; a later
                                // column with the same description would replace it.
                                defaultClassIdx = comboBoxDensityReportClass.Items.Count - 1;
                            }
                            if (col.Description == defaultSubClass)
                            {
                                defaultSubClassIdx = comboBoxDensityReportSubclass.Items.Count - 1;
                            }
                        }
                        comboBoxDensityReportClass.SelectedIndex = defaultClassIdx;
                        comboBoxDensityReportSubclass.SelectedIndex = defaultSubClassIdx;
                        break;

                    default:
                        break;
                }
            }
            // Runs for every change, including a cleared selection, so the warning and Next state
            // never lag behind.
            setOverwriteWarningVisibility();    //overwrite warning visibility
            enablePage1MoveNext();
        }

        private void radioButtonResultsNewColumn_CheckedChanged(object sender, EventArgs e)
        {
            // This handler also fires when the button is unchecked; the inner work runs only on
            // check with an overlay selected.
            if (radioButtonResultsNewColumn.Checked && (comboBoxSpatialReferenceOverlay.SelectedIndex != -1))
            {
                Overlay baseOverlay = (Overlay)comboBoxSpatialReferenceOverlay.SelectedItem;
                // if not formatted as a collection no option than to write results to a new overlay
                if (baseOverlay.Status != ReadStatusValues.ROMAPStatisticalCollection)
                {
                    // Unchecking here raises this handler again with Checked false, which skips
                    // the inner block and only refreshes the warning and Next state.
                    radioButtonResultsNewColumn.Checked = false;
                }
                // With results in a new column, the calculation attribute list includes joined
                // columns; the new-overlay handler rebuilds the list without them.
                populateNumericAttributeCombo(baseOverlay, comboBoxLifeRiskCalculationAttribute, _sis.GetProfileStr("riskMapping::LifeRisk::CalculationAttribute$", ""), true, false);
            }
            setOverwriteWarningVisibility();    //overwrite warning visibility
            enablePage1MoveNext();
        }

        private void radioButtonResultsNewOverlay_CheckedChanged(object sender, EventArgs e)
        {
            if (comboBoxSpatialReferenceOverlay.SelectedIndex != -1)
            {
                Overlay baseOverlay = (Overlay)comboBoxSpatialReferenceOverlay.SelectedItem;
                // Excludes joined columns and runs on both check and uncheck of this button,
                // whenever an overlay is selected.
                populateNumericAttributeCombo(baseOverlay, comboBoxLifeRiskCalculationAttribute, _sis.GetProfileStr("riskMapping::LifeRisk::CalculationAttribute$", ""), false, false);
            }
            setOverwriteWarningVisibility();    //overwrite warning visibility
            enablePage1MoveNext();
        }

        private void textBoxResultsColumn_TextChanged(object sender, EventArgs e)
        {
            setOverwriteWarningVisibility();    //overwrite warning visibility
            enablePage1MoveNext();
        }

        /// <summary>
        /// Builds the mode's prefix plus the current local year, two-digit month and two-digit day.
        /// For example, month 3 and day 5 become "_03_05" after the year.
        /// </summary>
        private string defaultResultsColumnName()
        {
            string formName = null;
            switch (_formMode)
            {
                case RiskType.AttributeRisk:
                    formName = "AttributeRisk";
                    break;
                case RiskType.AttributeRiskPlus:
                    formName = "MultiAttributeRisk";
                    break;
                case RiskType.LifeRisk:
                    formName = "LifeRisk";
                    break;
                case RiskType.LinkRelatedRisk:
                    formName = "LinkRelatedRisk";
                    break;
                case RiskType.QuantityRisk:
                    formName = "QuantityRisk";
                    break;
                case RiskType.RouteCost:
                    formName = "RoutecostRisk";
                    break;
                default:
                    formName = "Risk";
                    break;
            }

            return ($"{formName}_{DateTime.Now.Year}_{DateTime.Now.Month:00}_{DateTime.Now.Day:00}");
        }

        /// <summary>
        /// Accepts one or more word characters, optionally followed by one of $, # or &amp;, with
        /// nothing else. "Risk_1#" passes, "Risk 1" fails on the space, and "Risk$$" fails on the
        /// second suffix. Whitespace-only text fails before the regex runs.
        /// </summary>
        private bool resultsColumnNameOk()
        {
            bool ok = false;
            if (!string.IsNullOrWhiteSpace(textBoxResultsColumn.Text))
            {
                ok = Regex.IsMatch(textBoxResultsColumn.Text, @"^\w+[\$#&]?$");
            }
            return ok;
        }

        // Themes
        private void readThemesFromConfig()
        {
            // The combo is cleared first so that the running themeNo counter equals each entry's
            // combo index.
            comboBoxThemes.Items.Clear();
            string defaultTheme = null;
            string defaultDivision = null;
            switch (_formMode)
            {
                case RiskType.LifeRisk:
                    defaultTheme = _sis.GetProfileStr("riskMapping::LifeRisk::Theme$", "");
                    defaultDivision = _sis.GetProfileStr("riskMapping::LifeRisk::ThemeDivision$", "Equal Range");
                    break;

                case RiskType.LinkRelatedRisk:
                    defaultTheme = _sis.GetProfileStr("riskMapping::LinkRelatedRisk::Theme$", "");
                    defaultDivision = _sis.GetProfileStr("riskMapping::LinkRelatedRisk::ThemeDivision$", "Equal Range");
                    break;

                case RiskType.QuantityRisk:
                    defaultTheme = _sis.GetProfileStr("riskMapping::QuantityRisk::Theme$", "");
                    defaultDivision = _sis.GetProfileStr("riskMapping::QuantityRisk::ThemeDivision$", "Equal Range");
                    break;

                case RiskType.AttributeRisk:
                case RiskType.AttributeRiskPlus:
                    defaultTheme = _sis.GetProfileStr("riskMapping::AttributeRisk::Theme$", "");
                    defaultDivision = _sis.GetProfileStr("riskMapping::AttributeRisk::ThemeDivision$", "Equal Range");
                    break;

                case RiskType.RouteCost:
                    defaultTheme = _sis.GetProfileStr("riskMapping::RouteCostRisk::Theme$", "");
                    defaultDivision = _sis.GetProfileStr("riskMapping::RouteCostRisk::ThemeDivision$", "Equal Range");
                    break;

                default:
                    MessageBox.Show(new Form { TopMost = true }, "Theme option reading not set up", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    break;

            }
            // FindStringExact returns -1 when the stored division is absent, which leaves no
            // division selected.
            comboBoxDivisions.SelectedIndex = comboBoxDivisions.FindStringExact(defaultDivision);

            // A null node list leaves the theme combo empty, with nothing selected.
            XmlNodeList nodeList = _configFile.getNodeList("config/colourThemes/colourTheme");
            if (nodeList != null)
            {
                int themeMatch = -1;
                int themeNo = 0;
                foreach (XmlNode node in nodeList)
                {
                    string themeName = node.SelectSingleNode("name").InnerText;
                    // Each set element under a theme becomes its own combo entry carrying the
                    // theme's name, so a theme with two colour sets appears twice; colours are
                    // added in document order.
                    foreach (XmlNode setNode in node.SelectNodes("set"))
                    {
                        themeDefinition newTheme = new themeDefinition(themeName);
                        string coloursString = setNode.Attributes["colours"].Value;
                        foreach (XmlNode colourNode in setNode.SelectNodes("colour"))
                        {
                            string thisColourStr = colourNode.InnerText;
                            newTheme.addColour(thisColourStr);
                        }
                        comboBoxThemes.Items.Add(newTheme);
                        // The last entry whose text matches the stored theme wins; without a match
                        // the selection stays cleared.
                        if (newTheme.ToString() == defaultTheme)
                        {
                            themeMatch = themeNo;
                        }
                        themeNo++;
                    }
                }
                if (themeMatch != -1)
                {
                    comboBoxThemes.SelectedIndex = themeMatch;
                }
            }
        }

        /// <summary>
        /// Fills the combo with the overlay's schema columns, optionally numeric-only and
        /// optionally without columns whose formula starts with "join." in any letter case, and
        /// selects the column whose description equals defaultProperty. The counter i tracks the
        /// combo index of the next added column, offset by one when a blank first row is added. For
        /// example, with a blank row, numeric-only, columns A (numeric), B (text) and C (numeric)
        /// and default "C", the items are [blank, A, C] and index 2 is selected.
        /// </summary>
        private void populateAttributeCombo(Overlay overlay, ComboBox cb, string defaultProperty, bool includeJoinedColumns, bool addBlank, bool NumericOnly)
        {
            cb.Items.Clear();
            int idx = -1;
            int i = 0;
            if (addBlank)
            {
                SchemaColumn firstRow = new SchemaColumn();
                cb.Items.Add(firstRow);
                // With a blank row, the blank is preselected unless a later column matches;
                // without one, and with no match, the cleared combo keeps no selection.
                idx = 0;
                i = 1;
            }
            // A null overlay yields only the optional blank row.
            if (overlay != null)
            {
                foreach (SchemaColumn col in overlay.SchemaColumns)
                {
                    if (!NumericOnly || NumericOnly && col.IsIntOrFloat)
                    {
                        if (includeJoinedColumns || (!includeJoinedColumns && !col.Formula.ToLower().StartsWith("join.")))
                        {
                            cb.Items.Add(col);
                            if (col.Description == defaultProperty)
                            {
                                idx = i;
                            }
                            i++;
                        }
                    }
                }
            }
            if (idx != -1)
            {
                cb.SelectedIndex = idx;
            }
        }

        /// <summary>
        /// Same as populateAttributeCombo with NumericOnly forced to true, so only integer or float
        /// columns are listed.
        /// </summary>
        private void populateNumericAttributeCombo(Overlay overlay, ComboBox cb, string defaultProperty, bool includeJoinedColumns, bool addBlank)
        {
            populateAttributeCombo(overlay, cb, defaultProperty, includeJoinedColumns, addBlank, true);
        }

        private void buttonLoadSavedJson_Click(object sender, EventArgs e)
        {
            OpenFileDialog openFileDlg = new OpenFileDialog
            {
                Title = "Open saved Risk Modeller json file",
                CheckFileExists = true,
                CheckPathExists = true,
                Multiselect = false,
                Filter = "json file|*.json"
            };
            if (openFileDlg.ShowDialog() == DialogResult.OK)
            {
                // Declared outside the try so the catch block can close the reader if opening
                // succeeded but reading or loading failed.
                StreamReader jsonFile = null;
                try
                {
                    jsonFile = File.OpenText(openFileDlg.FileName);
                    string jsonString = jsonFile.ReadToEnd();
                    // The file is closed before loadJson runs, so it is not held open while the
                    // form is repopulated; any exception from loadJson still reaches the catch
                    // below.
                    jsonFile.Close();
                    loadJson(jsonString);
                }
                catch (Exception ex)
                {
                    // Errors from opening, reading or loading all end here and are shown with
                    // their message; the form stays open.
                    MessageBox.Show(new Form { TopMost = true }, $"The following error was encountered loading the json file:\n{ex.Message}", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    if (jsonFile != null)
                    {
                        jsonFile.Close();
                        jsonFile.Dispose();
                    }
                }
            }
        }

        private void wizardPageLifeRisk_Initialize(object sender, WizardPageInitEventArgs e)
        {
            wizardControl1.Title = "Select incident data overlay";
            // Runs each time the page is entered, so the overlay list and stored defaults are
            // refreshed from the session instead of kept from the previous visit.
            Utils.PopulateOverlaysCombo(_sis, comboBoxLifeRiskOverlay, Utils.SpatialReferenceOverlayType.All, _sis.GetProfileStr("riskMapping::LifeRisk::DataOverlayName$", ""));

            // A missing or unmatched stored value makes FindStringExact return -1, which clears
            // the selection.
            comboBoxLifeRiskCalculationArea.SelectedIndex = comboBoxLifeRiskCalculationArea.FindStringExact(_sis.GetProfileStr("riskMapping::LifeRisk::CalculationArea$", ""));
            comboBoxLifeRiskCalculationAttribute.SelectedIndex = comboBoxLifeRiskCalculationAttribute.FindStringExact(_sis.GetProfileStr("riskMapping::LifeRisk::CalculationAttribute$", ""));

            // Stored weights override the defaults of 100, 10 and 1 for fatalities, casualties and
            // rescues. Each checkbox is on unless its stored flag holds something other than
            // "yes".
            textBoxLifeRiskFatalities.Text = _sis.GetProfileStr("riskMapping::LifeRisk::FatalitiesWeight$", "100");
            checkBoxLifeRiskFatalities.Checked = _sis.GetProfileStr("riskMapping::LifeRisk::UseFatalitiesWeight$", "yes") == "yes";
            textBoxLifeRiskCasualties.Text = _sis.GetProfileStr("riskMapping::LifeRisk::CasualtiesWeight$", "10");
            checkBoxLifeRiskCasualties.Checked = _sis.GetProfileStr("riskMapping::LifeRisk::UseCasualtiesWeight$", "yes") == "yes";
            textBoxLifeRiskRescues.Text = _sis.GetProfileStr("riskMapping::LifeRisk::RescuesWeight$", "1");
            checkBoxLifeRiskRescues.Checked = _sis.GetProfileStr("riskMapping::LifeRisk::UseRescuesWeight$", "yes") == "yes";

            // DeleteNewOutputOverlay runs on every entry to this page, before
            // enablePageLifeRiskMoveNext sets the page's Next state.
            DeleteNewOutputOverlay();
            enablePageLifeRiskMoveNext();
        }
        #endregion
    }
}
