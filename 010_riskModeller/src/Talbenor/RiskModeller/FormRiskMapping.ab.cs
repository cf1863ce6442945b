/*
 * Runs a multi-page wizard that gathers the settings for one kind of risk or route-cost layer on a
 * GIS desktop, chosen by the RiskType given to the constructor. On load it reads the "Config"
 * file, fills the risk class sets, registers a class tree filter and then sets the wizard title
 * and the page that follows the first page for that risk type. Most controls are pre-filled from
 * desktop profile strings, and page confirm handlers write the choices back, so they carry over to
 * the next use. Every control change recomputes the Next button through UpdateNextButton or
 * UpdateValueNextButton. The static selectedOverlay and polygonSubstitution are shared by the
 * overlay handlers.
 */
namespace Talbenor.RiskModeller {
	using AeroWizard;
	using Talbenor.SIS.GisLink.Library;
	using GisLinkAddIn;
	using Newtonsoft.Json.Linq;
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Data;
	using System.Drawing;
	using System.IO;
	using System.Text.RegularExpressions;
	using System.Windows.Forms;
	using System.Xml;
	using Value = System.Double;

	public partial class FormRiskMapping : Form {

		#region Variables
		/// <summary>
		/// Fixed at construction; selects the wizard title and page order, the profile keys read
		/// and written, and which combo an overlay's columns are loaded into.
		/// </summary>
		private RiskType riskType;

		private readonly Desktop desktop;
		

		/// <summary>
		/// -1 means no overlay number is held; OnSelectionPageInit removes a held overlay from the
		/// desktop and resets this back to -1.
		/// </summary>
		private int overlayNumber = -1;

		private string baseName;

		private string overlayFilter = string.Empty, locusName = string.Empty;
		

		/// <summary>
		/// Created in OnFormLoad before PopulateRiskMappings and InitialiseWizard run, because both
		/// read from it; any method using it before the form loads would find it null.
		/// </summary>
		private ConfigFile configFile;

		#region Progress Form Fields
		private FormProgress progressForm;
		#endregion

		#region Sample Data Fields

		private DataTable dataTable;
		#endregion
		#endregion

		#region Values assigned to parameters
		private double lowerBound, maximumCost;
		#endregion

		/// <summary>
		/// isBasisNone is written by the four calculation radio handlers and cleared by
		/// OnSourcePageConfirm when a checked extent box does not parse as an integer.
		/// </summary>
		private bool isBasisNone, isInitialised;

		private RouteDatabase riskDatabase;

		/// <summary>
		/// Read from the "AttributeRiskScaleMax" config node for the two attribute risk types, with
		/// 100 used when the node does not parse as an Int32.
		/// </summary>
		private int attributeThreshold;
		private bool isDirty;

		private List<Overlay> overlays;

		private bool isFilterApplied;

		private bool attributeGridLoaded, isTopologyChecked;

		private string filterSummary;

		/// <summary>
		/// When true, closing the form empties the desktop list named "SIS Selected".
		/// </summary>
		private bool clearListOnClose;


		#region Windows Form Designer generated code

		private IContainer components = null;

		private WizardControl riskWizard;
		private WizardPage firstPage, lifeRiskPage, attributeRiskPage, quantityPage, linkPage, routeCostPage, riskPage;

		private GroupBox overlayGroup;
		private ComboBox overlayCombo;
		private GroupBox sourceGroup;
		private RadioButton cursorRadio, existingOverlayRadio;
		private GroupBox substitutionGroup;
		private Label overlayWarningLabel;
		private TextBox layerNameBox;
		private GroupBox optionsGroup;
		private CheckBox thirdColumnCustomCheck, secondColumnCustomCheck, firstColumnCustomCheck;
		private Label overlayLabel, valueLabel, formulaLabel, fieldLabel;
		private ComboBox thirdColumnCombo, secondColumnCombo, firstColumnCombo, overlayCombo2;
		private TextBox thirdColumnCustomBox, secondColumnCustomBox, firstColumnCustomBox;

		private GroupBox fieldGroup, riskGroup, thresholdGroup, snapGroup, routingGroup, noGoGroup, lengthGroup, criteriaGroup, costGroup;
		private ComboBox lifeFieldCombo, quantityFieldCombo;
		private RadioButton calculationPropertyRadio, calculationAreaRadio, calculationDefaultRadio;

		private DataGridView classGrid;
		private ComboBox classSetCombo, defaultMappingCombo;

		private DataGridViewTextBoxColumn nameColumn, valueColumn, descriptionColumn, weightColumn, notesColumn;


		private CheckBox excludeZeroCheck;
		private Label thresholdLabel;
		private ComboBox linkOverlayCombo;
		private Label unitsLabel;
		private TextBox linkValueTextBox;

		private Label snapLabel;
		private ComboBox attributeOverlayCombo;

		private ComboBox attributeColumnCombo, attributeUnitCombo;
		private RadioButton attributeColumnRadio, attributeUnitRadio, attributePlainRadio;

		private DataGridView attributeGrid;
		private CheckBox noGoEnabledCheck;
		private Label noGoLabel, noGoFieldLabel, attributeLabel;
		private ComboBox criteriaColumn1Combo, attributeOverlayCombo2, attributeFieldCombo;

		private Label lengthLabel;
		private TextBox lengthTextBox;
		private Label lengthUnitLabel, speedLabel;
		private ComboBox criteriaColumn3Combo, criteriaColumn2Combo, criteriaFirstCombo;
		private Label routeFieldLabel, routeOverlayLabel, routeUnitsLabel;
		private ComboBox routeOverlayCombo;

		private TextBox exportFileTextBox;
		private Button browseButton, addRuleButton, removeRuleButton, clearSubstitutionButton;
		private CheckBox csvExportCheck;
		private Label roundingLabel, linkFieldLabel, linkValueLabel, substitutionLabel;
		private Button clearButton;
		private ComboBox linkSecondCombo, densityTitleBox;
		private ComboBox linkFirstCombo;
		private CheckBox densityReportCheck;

		private WizardPage linkOptionsPage;
		private GroupBox linkGroup, linkSourceGroup, linkTargetGroup;
		private DataGridView itemTestsGrid, dataOverlayGrid;
		private CheckBox linkEnabledCheck;

		private DataGridViewComboBoxColumn linkColumn, fromColumn, toColumn, ruleFieldColumn, ruleOperatorColumn;
		private DataGridViewTextBoxColumn riskColumn, linkWeightColumn, ruleValueColumn;

		private Label costLabel;
		private ComboBox costFieldCombo, costOverlayCombo;
		private RadioButton formulaRadio;
		private CheckBox autoSnapCheck;
		private GroupBox pointOverlayGroup;

		#endregion

		public static string AppName = "Risk Modeller";

		public static string RoutingEngine = string.Empty;
		public static string RoutingExpression = string.Empty;
		public static string RoutingExpressionName = string.Empty;
		public static string RoutingUnits = string.Empty;

		public static string SisRoutingNoGoArea = string.Empty;
		public static string SisRoutingOverlay = string.Empty;
		public static double SisRoutingSnapRadius = 0;
		public static bool SisRoutingSnapIn2D = false;

		readonly static string defaultTitle = "Links\\Link Related Risk.mifdescriptor";

		/// <summary>
		/// Static, so every form instance shares one value; InitialiseWizard replaces it with a new
		/// instance each time a form loads.
		/// </summary>
		internal static PolygonSubstitution polygonSubstitution = null;

		/// <summary>
		/// Set by OnOverlaySelected to the chosen overlay, or to null when the overlay combo has no
		/// selection; ShowPointOverlayInfo and OnShowSubstitution read its members.
		/// </summary>
		internal static Overlay selectedOverlay = null;

		/// <summary>
		/// Only stores its arguments; profile and config reads wait until the Load event.
		/// </summary>
		public FormRiskMapping(Desktop sis, RiskType formMode) {
			this.InitializeComponent();

			this.desktop = sis;
			this.riskType = formMode;
		}

		#region Event Methods

		/// <summary>
		/// The config file must be opened first, because PopulateRiskMappings reads
		/// "ValueTableEntry" nodes from it and InitialiseWizard reads "AttributeRiskScaleMax".
		/// </summary>
		private void OnFormLoad(object sender, EventArgs e) {
			this.configFile = new GisLinkAddIn.ConfigFile("Config");

			this.PopulateRiskMappings();

			// The filter expression matches point, text, rectangle, ellipse, circle, polygon and
			// region shapes, so line shapes fall outside the filter.
			desktop.CreateClassTreeFilter("Non-Linear Overlays", "SISOverlay.Shape.IsPoint or SISOverlay.Shape.IsText or SISOverlay.Shape.IsRectangle or SISOverlay.Shape.IsEllipse or SISOverlay.Shape.IsCircle or SISOverlay.Shape.IsPolygon or SISOverlay.Shape.IsRegion");
			this.InitialiseWizard();
		}

		private void InitialiseWizard() {
			
			// A new substitution is created on each initialisation, so settings from an earlier
			// form do not carry over.
			polygonSubstitution = new PolygonSubstitution(this.desktop);

			// Link risk reads its last overlay from the "LinkOverlay" profile key and every other
			// type reads it from "FeaturesOverlay"; OnSelectionPageConfirm writes the same two
			// keys.
			if (riskType == RiskType.LinkRelatedRisk) {
				overlayGroup.Text = "Select Link Overlay";

				Utils.PopulateOverlaysCombo(this.desktop, overlayCombo, 2, desktop.GetProfileStr(Globals.ProfileKeyPrefix + "LinkOverlay", string.Empty), false);
			}
			else {
				overlayGroup.Text = "Select Features Overlay";

				Utils.PopulateOverlaysCombo(this.desktop, overlayCombo, 2, desktop.GetProfileStr(Globals.ProfileKeyPrefix + "FeaturesOverlay", string.Empty), false);
			}

			layerNameBox.Text = BuildTitle();


			// A saved "Line" checks the existing-overlay radio and a saved "Point" checks the
			// cursor radio; any other value leaves both radios as the designer set them.
			string featureTypeProp = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "FeatureType", string.Empty);

			if (featureTypeProp == "Line") {
				existingOverlayRadio.Checked = true;
			}
			if (featureTypeProp == "Point") {
				cursorRadio.Checked = true;
			}

			// Setting firstPage.NextPage makes the wizard skip from the first page straight to the
			// page for this risk type.
			switch (riskType) {
				case RiskType.LifeRisk:
					riskWizard.Title = "Add Life Risk";
					firstPage.NextPage = lifeRiskPage;
					break;

				case RiskType.LinkRelatedRisk:
					riskWizard.Title = "Add Link Related Risk";
					firstPage.NextPage = linkPage;
					break;

				case RiskType.QuantityRisk:
					riskWizard.Title = "Add Quantity Risk";
					firstPage.NextPage = quantityPage;
					break;

				case RiskType.AttributeRisk:
					riskWizard.Title = "Add Attribute Risk";
					firstPage.NextPage = attributeRiskPage;

					Utils.PopulateOverlaysCombo(this.desktop, attributeOverlayCombo2, 0, desktop.GetProfileStr(Globals.ProfileKeyPrefix + "RouteStartOverlay", string.Empty), false);
					// A missing or non-numeric config value leaves TryParse false, so the
					// threshold falls back to 100.
					if(Int32.TryParse(configFile.GetNodeValue("AttributeRiskScaleMax"), out attributeThreshold) == false) {
						attributeThreshold = 100;
					}
					break;

				case RiskType.AttributeRiskPlus:
					riskWizard.Title = "Add Attribute Risk+";
					firstPage.NextPage = linkOptionsPage;
					if(Int32.TryParse(configFile.GetNodeValue("AttributeRiskScaleMax"), out attributeThreshold) == false) {
						attributeThreshold = 100;
					}
					break;

				case RiskType.RouteCost:
					riskWizard.Title = "Add Route Cost";
					// Without topology, an information message is shown and the form is closed.
					if (Utils.CheckForTopology(desktop) == false) {
						this.desktop.ShowUI("Information", Messages.TopologyConfigurationMissing);
						this.Close();
					}
					firstPage.NextPage = routeCostPage;
					routeFieldLabel.Visible = true;
					routeUnitsLabel.Visible = true;
					criteriaFirstCombo.Visible = true;
					break;

				default:
					// Reached only for a RiskType value without a case above; the title and next
					// page stay as designed.
					MessageBox.Show(new Form() { TopMost = true }, "Attempt to open an invalid form", AppName, MessageBoxButtons.OK, MessageBoxIcon.Error);
					break;
			}

			// Runs once here so the first page's Next state matches the values restored from the
			// profile.
			this.UpdateNextButton();
		}

		private void OnFormClosing(object sender, FormClosingEventArgs e) {
			if (clearListOnClose == true) {
				desktop.EmptyList("SIS Selected");
			}
		}

		private void OnShowSubstitution(object sender, EventArgs e) {
			DialogResult result = new FormPolygonSubstitution(this.desktop) { Owner = this, StartPosition = FormStartPosition.CenterParent }.ShowDialog();
			// Both OK and No refresh the summary label, and the existing-overlay radio is disabled
			// when the substitution applies to the selected overlay.
			if (result == DialogResult.OK || result == DialogResult.No) {
				substitutionLabel.Text = polygonSubstitution.ToString();
				if(polygonSubstitution.CanDoOn(this.desktop, selectedOverlay.Name) == true) {
					this.existingOverlayRadio.Checked = false;
					this.existingOverlayRadio.Enabled = false;
				}
				else {
					// The radio is re-enabled only for overlays whose Status is 3, the same test
					// OnOverlaySelected uses to disable it.
					if(selectedOverlay.Status == 3) {
						this.existingOverlayRadio.Enabled = true;
					}
				}
			}
		}

		/// <summary>
		/// Next on the first page needs three things: a selected overlay, a layer name that passes
		/// IsSubstitutionValid, and one of the two source radios checked.
		/// </summary>
		private void UpdateNextButton() {
			firstPage.AllowNext = false;
			if (overlayCombo.SelectedIndex != -1 && IsSubstitutionValid() == true) {
				if (existingOverlayRadio.Checked || cursorRadio.Checked) {
					firstPage.AllowNext = true;
				}
			}
		}

		/// <summary>
		/// Shows the warning when the layer name typed matches an existing column formula of the
		/// selected overlay, and only while the existing-overlay radio is checked and the name is
		/// valid.
		/// </summary>
		private void UpdateOverlayWarning() {
			// Despite its name this local is the warning flag, not a name.
			var OverlayName = false;
			if (existingOverlayRadio.Checked && overlayCombo.SelectedIndex > -1 && IsSubstitutionValid() == true) {
				var overlayNameString = layerNameBox.Text;
				// When the name ends with one of the three profile class-name constants, only its
				// final character is dropped before comparing.
				if(overlayNameString.EndsWith(Globals.PROFILE_CLASSNAME_DEFAULT) ||
					overlayNameString.EndsWith(Globals.PROFILE_CLASSNAME_LINE) ||
					overlayNameString.EndsWith(Globals.PROFILE_CLASSNAME_AREA)) {
					overlayNameString = overlayNameString.Substring(0, overlayNameString.Length - 1);
				}
				foreach (var column in ((Overlay)overlayCombo.SelectedItem).SchemaColumns) {
					// Each column formula is compared without its last character, so a formula
					// matches when it equals the layer name plus one more character.
					if(column.Formula.Substring(0, column.Formula.Length-1) == overlayNameString) {
						OverlayName = true;
						break;
					}
				}
			}
			overlayWarningLabel.Visible = OverlayName;
		}

		/// <summary>
		/// Runs when the page is shown again after another page (PreviousPage set); with the cursor
		/// radio checked, the overlay held in overlayNumber is removed so it is not left on the
		/// desktop.
		/// </summary>
		private void OnSelectionPageInit(object sender, WizardPageInitEventArgs e) {
			if (e.PreviousPage != null && cursorRadio.Checked && overlayNumber != -1) {
				desktop.RemoveOverlay(overlayNumber);
				overlayNumber = -1;
			}
		}

		private void OnSelectionPageConfirm(object sender, WizardPageConfirmEventArgs e) {
			// A true result means the user chose Cancel in the validation prompt, so the wizard
			// stays on this page and no profile values are saved.
			if (ValidateOverlaySelection() == true) {
				e.Cancel = true;
				return;
			}

			if (riskType == RiskType.LinkRelatedRisk) {
				desktop.SetProfileStr(Globals.ProfileKeyPrefix + "LinkOverlay", overlayCombo.Text);
			}
			else {
				desktop.SetProfileStr(Globals.ProfileKeyPrefix + "FeaturesOverlay", overlayCombo.Text);
			}

			// Saves the source choice as "Line", "Point" or empty, the values InitialiseWizard
			// maps back to the radios.
			if (existingOverlayRadio.Checked) {
				desktop.SetProfileStr(Globals.ProfileKeyPrefix + "FeatureType", "Line");
			}
			else if (cursorRadio.Checked) {
				desktop.SetProfileStr(Globals.ProfileKeyPrefix + "FeatureType", "Point");
			}
			else {
				desktop.SetProfileStr(Globals.ProfileKeyPrefix + "FeatureType", string.Empty);
			}

			// Only the route cost wizard saves the cost type; OnOverlaySelected reads it back to
			// preselect criteriaFirstCombo.
			if (riskType == RiskType.RouteCost) {
				desktop.SetProfileStr(Globals.ProfileKeyPrefix + "CostType", criteriaFirstCombo.Text);
			}
		}

		/// <summary>
		/// Returns true only when a warning was shown and the reply contains "Cancel"; with no
		/// warning, or with the prompt turned off, it returns false and the page confirms.
		/// </summary>
		private bool ValidateOverlaySelection() {
			bool cancel = false;
			string message = null;

			Overlay overlay = (Overlay)overlayCombo.SelectedItem;

			// A point overlay that the polygon substitution can act on needs both its point filter
			// and spatial filter set; otherwise a cursor overlay is reported instead.
			if (polygonSubstitution.CanDoOn(desktop, overlayCombo.Text)) {
				if (string.IsNullOrWhiteSpace(polygonSubstitution.PointOverlayFilter) || string.IsNullOrWhiteSpace(polygonSubstitution.PointOverlaySpatialFilter)) {
					message = Messages.OverlayMissingFilters;
				}
			}
			else if (overlay.IsCursorOverlay) {
				message = Messages.SelectedOverlayIsCursor;
			}

			if (message != null) { 
				// The prompt is shown while this profile value equals PROFILE_TRUE, which is also
				// the default when the key is missing.
				if (desktop.GetProfileStr(Globals.ProfileKeyPrefix + "SuppressValidationInformation", Globals.PROFILE_TRUE) == Globals.PROFILE_TRUE) {
					string val = desktop.ShowUI("Decision", message);

					// ShowUI returns the reply as text, so the button is recognised by a
					// case-insensitive match; a reply containing both phrases both cancels and
					// turns the prompt off.
					cancel = Regex.IsMatch(val, "Cancel", RegexOptions.IgnoreCase);

					if (Regex.IsMatch(val, "Do Not Show Again", RegexOptions.IgnoreCase))
						desktop.SetProfileStr(Globals.ProfileKeyPrefix + "SuppressValidationInformation", Globals.PROFILE_FALSE);
				}
			}

			return cancel;
		}

		/// <summary>
		/// The criteria group stays disabled until both the route overlay and the cost field have a
		/// selection.
		/// </summary>
		private void OnRouteFieldChanged(object sender, EventArgs e) {
			criteriaGroup.Enabled = !(routeOverlayCombo.SelectedIndex == -1 || criteriaFirstCombo.SelectedIndex == -1);
		}

		/// <summary>
		/// Only warns about an invalid name; the text is left as typed, and the Next button is
		/// handled by the other change handlers.
		/// </summary>
		private void OnSubstitutionTextChanged(object sender, EventArgs e) {
			if (string.IsNullOrWhiteSpace(layerNameBox.Text) == false) {
				if (IsSubstitutionValid() == false) {
					desktop.ShowUI("Information", Messages.InvalidOverlayName);

					return;
				}
			}
		}

		private void OnOverlaySelected(object sender, EventArgs e) {
			// Re-enabled first so a newly chosen overlay starts from an enabled radio, then
			// disabled again below when its Status is not 3.
			this.existingOverlayRadio.Enabled = true;
			if (overlayCombo.SelectedIndex != -1) {
				selectedOverlay = (Overlay)overlayCombo.SelectedItem;
				if (selectedOverlay.Status != 3) {
					this.existingOverlayRadio.Checked = false;
					this.existingOverlayRadio.Enabled = false;
				}


				// Runs before the field combos are filled, so a substitution that applies also
				// clears and disables the existing-overlay radio for this overlay.
				this.ShowPointOverlayInfo();


				switch (riskType) {
					case RiskType.LifeRisk:
						// Life and quantity risk list numeric columns including point ones; route
						// cost also puts a blank entry first so no column can be chosen.
						PopulateFieldCombo(selectedOverlay, lifeFieldCombo, desktop.GetProfileStr(Globals.ProfileKeyPrefix + "FeatureTypeField", string.Empty), true, false);
						break;

					case RiskType.QuantityRisk:
						PopulateFieldCombo(selectedOverlay, attributeColumnCombo, desktop.GetProfileStr(Globals.ProfileKeyPrefix + "FeatureQuantityField", string.Empty), true, false);
						break;

					case RiskType.RouteCost:
						String costType = this.desktop.GetProfileStr(Globals.ProfileKeyPrefix + "CostType", string.Empty);
						PopulateFieldCombo(selectedOverlay, criteriaFirstCombo, costType, true, true, false);
						break;

					case RiskType.LinkRelatedRisk:
						String startName = this.desktop.GetProfileStr(Globals.ProfileKeyPrefix + "StartNodeID", Globals.PROFILE_START_NODE_ID_DEFAULT);
						String endName = this.desktop.GetProfileStr(Globals.ProfileKeyPrefix + "EndNodeID", Globals.PROFILE_END_NODE_ID_DEFAULT);

						// Both indexes default to 0, the blank entry added below, so a profile
						// name that matches no column leaves "no column" selected.
						Int32 selectedStartIndex = 0, selectedEndIndex = 0;

						this.linkFirstCombo.Items.Clear();
						this.linkSecondCombo.Items.Clear();
						// One blank SchemaColumn object goes into both combos as entry 0, so the
						// real columns start at index 1.
						SchemaColumn nullSchemaColumn = new SchemaColumn();
						this.linkFirstCombo.Items.Add(nullSchemaColumn);
						this.linkSecondCombo.Items.Add(nullSchemaColumn);

						foreach (SchemaColumn column in selectedOverlay.SchemaColumns) {
							linkFirstCombo.Items.Add(column);
							linkSecondCombo.Items.Add(column);

							// The index is taken after the Add, so Count - 1 is the position of
							// this column; when several columns share the profile description, the
							// last one wins.
							if (column.Description == startName) {
								selectedStartIndex = linkFirstCombo.Items.Count - 1;
							}
							if (column.Description == endName) {
								selectedEndIndex = linkSecondCombo.Items.Count - 1;
							}
						}

						linkFirstCombo.SelectedIndex = selectedStartIndex;
						linkSecondCombo.SelectedIndex = selectedEndIndex;
						break;

					default:
						break;
				}
			}
			else {
				selectedOverlay = null;
			}

			// Runs whether or not a selection exists, so clearing the combo also hides the warning
			// and disables Next.
			this.UpdateOverlayWarning();

			this.UpdateNextButton();
		}

		/// <summary>
		/// For a point overlay the substitution is pointed at it and its summary shown; other
		/// overlays hide the point group without changing the substitution.
		/// </summary>
		private void ShowPointOverlayInfo() {
			if (selectedOverlay.IsPointOverlay) {
				pointOverlayGroup.Visible = true;
				polygonSubstitution.PointOverlay = selectedOverlay.Name;
				substitutionLabel.Text = polygonSubstitution.ToString();
				if (polygonSubstitution.CanDoOn(this.desktop, selectedOverlay.Name) == true) {
					this.existingOverlayRadio.Checked = false;
					this.existingOverlayRadio.Enabled = false;
				}
			}
			else {
				pointOverlayGroup.Visible = false;
			}
		}

		private void OnSubstitutionChecked(object sender, EventArgs e) {
			// Checking the radio for an overlay whose Status is not 3 unchecks it again, yet the
			// life field combo is still refilled from that overlay.
			if (existingOverlayRadio.Checked == true && overlayCombo.SelectedIndex != -1) {
				Overlay overlay = (Overlay)overlayCombo.SelectedItem;
				if (overlay.Status != 3) {
					this.existingOverlayRadio.Checked = false;
				}
				PopulateFieldCombo(overlay, lifeFieldCombo, desktop.GetProfileStr(Globals.ProfileKeyPrefix + "FeatureTypeField", string.Empty), true, false);
			}
			this.UpdateOverlayWarning();

			this.UpdateNextButton();
		}

		private void OnOverlayChanged(object sender, EventArgs e) {
			if (overlayCombo.SelectedIndex != -1) {
				Overlay overlay = (Overlay)overlayCombo.SelectedItem;
				// Here populatePoints is false, so columns whose formula begins with the BsId
				// prefix are left out, unlike in OnOverlaySelected.
				PopulateFieldCombo(overlay, lifeFieldCombo, desktop.GetProfileStr(Globals.ProfileKeyPrefix + "FeatureTypeField", string.Empty), false, false);
			}
			this.UpdateOverlayWarning();

			this.UpdateNextButton();
		}

		private void OnValueChanged(object sender, EventArgs e) {
			this.UpdateOverlayWarning();
			this.UpdateNextButton();
		}
		#endregion

		#region Methods

		// function returns a date-stamped default name for the Overlay being generated
		private string BuildTitle() {
			string prefix = null;

			switch (riskType) {
				case RiskType.AttributeRisk:
					prefix = "Final_AttributeRisk";
					break;
				case RiskType.AttributeRiskPlus:
					prefix = "Final_AttributeRiskPlus";
					break;
				case RiskType.LifeRisk:
					prefix = "LifeRisk";
					break;
				case RiskType.LinkRelatedRisk:
					prefix = "LinkRelatedRisk";
					break;
				case RiskType.QuantityRisk:
					prefix = "QuantityRisk";
					break;
				case RiskType.RouteCost:
					prefix = "RouteCost";
					break;
				default:
					prefix = "something_risky";
					break;
			}
			// The date is the local date, with a four-digit year and zero-padded two-digit month
			// and day; for quantity risk in month 3, day 7 the name is "QuantityRisk_" followed by
			// the year, then "0307".
			string title = String.Format("{0}_{1:0000}{2:00}{3:00}", prefix, DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day);
			return title;
		}

		// function returns true if the text typed into "layerNameBox" is an appropriately formatted overlayName
		private bool IsSubstitutionValid() {
			bool isValid = false;

			if (string.IsNullOrWhiteSpace(layerNameBox.Text) == false) {
				// One to 64 characters, starting with a letter or dot and followed only by word
				// characters or dots: "Risk.v2" passes, while "2Risk" and "Life Risk" fail.
				isValid = Regex.IsMatch(layerNameBox.Text, @"^[A-Za-z.][\w.]{0,63}$");
			}

			return isValid;
		}

		private void PopulateRiskMappings() {
			classSetCombo.Items.Clear();

			string tableNameFromProfile = null;
			string fileNameFromProfile = null;

			// Each risk type keeps its own profile keys for the last class set name and the last
			// mapping file name; the file name defaults to PROFILE_CUSTOM.
			switch (riskType) {
				case RiskType.LifeRisk:
					tableNameFromProfile = desktop.GetProfileStr(Globals.ProfileKeyPrefix + Globals.PROFILE_CLASSNAME_DEFAULT, string.Empty);
					fileNameFromProfile = desktop.GetProfileStr(Globals.ProfileKeyPrefix + Globals.PROFILE_CLASSNAME_DEFAULT + "File", Globals.PROFILE_CUSTOM);
					break;
				case RiskType.LinkRelatedRisk:
					tableNameFromProfile = desktop.GetProfileStr(Globals.ProfileKeyPrefix + Globals.PROFILE_CLASSNAME_LINE, string.Empty);
					fileNameFromProfile = desktop.GetProfileStr(Globals.ProfileKeyPrefix + Globals.PROFILE_CLASSNAME_LINE + "File", Globals.PROFILE_CUSTOM);
					break;
				case RiskType.QuantityRisk:
					tableNameFromProfile = desktop.GetProfileStr(Globals.ProfileKeyPrefix + Globals.PROFILE_CLASSNAME_AREA, string.Empty);
					fileNameFromProfile = desktop.GetProfileStr(Globals.ProfileKeyPrefix + Globals.PROFILE_CLASSNAME_AREA + "File", Globals.PROFILE_CUSTOM);
					break;
				case RiskType.AttributeRisk:
				case RiskType.AttributeRiskPlus:
					tableNameFromProfile = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "ValueTable", string.Empty);
					fileNameFromProfile = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "ValueTableFile", Globals.PROFILE_CUSTOM);
					break;
				case RiskType.RouteCost:
					tableNameFromProfile = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "CostExpression", string.Empty);
					fileNameFromProfile = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "CostExpressionFile", Globals.PROFILE_CUSTOM);
					break;
				default:
					MessageBox.Show(new Form() { TopMost = true }, "Attempt to Populate Class with invalid riskType", AppName, MessageBoxButtons.OK, MessageBoxIcon.Error);
					break;
			}

			// FindStringExact returns -1 when the saved file name is not listed, which leaves the
			// mapping combo with no selection.
			this.defaultMappingCombo.SelectedIndex = this.defaultMappingCombo.FindStringExact(fileNameFromProfile);
			int selectedIndex, index;
			RiskClassSet riskClassSet;
			// Every "FuseRiskClasses" node under every "ValueTableEntry" becomes one combo item
			// named after its entry's "FuseRiskTable", with each "FuseRiskRecord" text added as a
			// record.
			XmlNodeList xnl = configFile.GetNodeList("ValueTableEntry");
			if (xnl != null) {
				selectedIndex = -1;
				index = 0;
				foreach (XmlNode xn in xnl) {
					string tableName = xn.SelectSingleNode("FuseRiskTable").InnerText;
					foreach (XmlNode xnClass in xn.SelectNodes("FuseRiskClasses")) {
						riskClassSet = new RiskClassSet(tableName);
						// The Name attribute is read and discarded, so a class node without that
						// attribute throws here.
						_ = xnClass.Attributes["Name"].Value;
						foreach (XmlNode xnRecord in xnClass.SelectNodes("FuseRiskRecord")) {
							string str = xnRecord.InnerText;
							riskClassSet.AddFuseRiskRecord(str);
						}
						this.classSetCombo.Items.Add(riskClassSet);
						// index counts items across all entries, so it matches the combo position;
						// if several sets share the saved name, the last one is selected.
						if (riskClassSet.ToString() == tableNameFromProfile) {
							selectedIndex = index;
						}
						index = index + 1;
					}
				}
				// With no match the class set combo is left without a selection rather than set to
				// -1.
				if (selectedIndex != -1) {
					this.classSetCombo.SelectedIndex = selectedIndex;
				}
			}
		}

		/// <summary>
		/// Rebuilds the combo and preselects the column whose description equals columnTitle;
		/// nextIndex tracks the combo position of the next added column, so skipped columns do not
		/// shift it.
		/// </summary>
		private void PopulateFieldCombo(Overlay overlay, ComboBox combo, string columnTitle, bool populatePoints, bool displayMeasureCosts, bool numericOnly) {
			combo.Items.Clear();

			int selectedIndex = -1;
			int nextIndex = 0;

			// an empty entry first allows "no column" to be chosen
			if (displayMeasureCosts == true) {
				SchemaColumn nullSchemaColumn = new SchemaColumn();
				combo.Items.Add(nullSchemaColumn);
				selectedIndex = 0;
				nextIndex = 1;
			}

			if (overlay != null) {
				foreach (SchemaColumn column in overlay.SchemaColumns) {
					// numericOnly keeps only integer or float columns; populatePoints false also
					// drops columns whose lower-cased formula starts with
					// Globals.BsIdFormulaPrefix.
					if (numericOnly == false || column.IsIntOrFloat) {
						if (populatePoints || column.Formula.ToLower().StartsWith(Globals.BsIdFormulaPrefix) == false) {
							combo.Items.Add(column);
							// With a blank entry first, the first matching column sits at index 1;
							// a later column with the same description replaces that choice.
							if (column.Description == columnTitle) {
								selectedIndex = nextIndex;
							}
							nextIndex++;
						}
					}
				}
			}
			// Without a blank entry and with no match, the existing selection is kept as cleared
			// by Items.Clear.
			if (selectedIndex != -1) {
				combo.SelectedIndex = selectedIndex;
			}
		}

		/// <summary>
		/// Shorthand that always lists numeric columns only.
		/// </summary>
		private void PopulateFieldCombo(Overlay overlay, ComboBox combo, string columnTitle, bool populatePoints, bool displayMeasureCosts) {
			PopulateFieldCombo(overlay, combo, columnTitle, populatePoints, displayMeasureCosts, true);
		}

		#endregion


		#region wizard1 Events

		/// <summary>
		/// Reads the whole chosen file as text and hands it to ApplySettings; any read or apply
		/// failure is reported in an error box.
		/// </summary>
		private void OnBrowseFile(object sender, EventArgs e) {
			OpenFileDialog dialog = new OpenFileDialog() {
				Title = "Select CSV file to Import",
				CheckFileExists = true,
				CheckPathExists = true,
				Multiselect = false,
				Filter = "CSV Files|*.csv|All Files|*.*",
			};

			if (dialog.ShowDialog() == DialogResult.OK) {
				StreamReader reader = null;
				try {
					reader = File.OpenText(dialog.FileName);
					string str = reader.ReadToEnd();
					reader.Close();
					this.ApplySettings(str);
				}
				catch (Exception ex) {
					MessageBox.Show(new Form() { TopMost = true }, String.Format("Unable to read selected file:\n\n{0}", ex.Message), AppName, MessageBoxButtons.OK, MessageBoxIcon.Error);

					if (reader != null) {
						reader.Close();
						reader.Dispose();
					}
				}
			}
		}

		/// <summary>
		/// Restores the source page from the profile: overlay, quantity and life fields, extent
		/// width and height defaulting to "1000", buffer defaulting to "0", and each lock box
		/// defaulting to checked.
		/// </summary>
		private void OnSourcePageInit(object sender, WizardPageInitEventArgs e) {
			Utils.PopulateOverlaysCombo(desktop, overlayCombo2, 0, desktop.GetProfileStr(Globals.ProfileKeyPrefix + "RouteStartOverlay", string.Empty), false);

			this.quantityFieldCombo.SelectedIndex = this.quantityFieldCombo.FindStringExact(desktop.GetProfileStr(Globals.ProfileKeyPrefix + "FeatureTypeTable", string.Empty));
			this.lifeFieldCombo.SelectedIndex = this.lifeFieldCombo.FindStringExact(desktop.GetProfileStr(Globals.ProfileKeyPrefix + "FeatureTypeField", string.Empty));
			this.firstColumnCustomBox.Text = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "ExtentWidth", "1000");
			this.firstColumnCustomCheck.Checked = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "WidthIsImmutable", Globals.PROFILE_TRUE) == Globals.PROFILE_TRUE;
			this.secondColumnCustomBox.Text = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "ExtentHeight", "1000");
			this.secondColumnCustomCheck.Checked = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "HeightIsImmutable", Globals.PROFILE_TRUE) == Globals.PROFILE_TRUE;
			this.thirdColumnCustomBox.Text = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "ExtentBuffer", "0");
			this.thirdColumnCustomCheck.Checked = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "BufferIsImmutable", Globals.PROFILE_TRUE) == Globals.PROFILE_TRUE;

			// The value table is reloaded before the Next state is worked out.
			this.ReloadValueTable();
			this.UpdateValueNextButton();
		}

		private void OnSourcePageConfirm(object sender, WizardPageConfirmEventArgs e) {
			this.desktop.SetProfileStr(Globals.ProfileKeyPrefix + "RouteStartOverlay", this.overlayCombo2.Text);
			this.desktop.SetProfileStr(Globals.ProfileKeyPrefix + "FeatureTypeTable", this.quantityFieldCombo.Text);
			this.desktop.SetProfileStr(Globals.ProfileKeyPrefix + "FeatureTypeField", this.lifeFieldCombo.Text);
			// The three failure keys hold the descriptions of the chosen columns, which
			// OnSourceOverlayChanged matches to preselect them.
			this.desktop.SetProfileStr(Globals.ProfileKeyPrefix + "CostFailure", this.firstColumnCombo.Text);
			this.desktop.SetProfileStr(Globals.ProfileKeyPrefix + "LifeLimitFailure", this.secondColumnCombo.Text);
			this.desktop.SetProfileStr(Globals.ProfileKeyPrefix + "CollisionFailure", this.thirdColumnCombo.Text);
			this.desktop.SetProfileStr(Globals.ProfileKeyPrefix + "ExtentWidth", this.firstColumnCustomBox.Text);
			this.desktop.SetProfileStr(Globals.ProfileKeyPrefix + "ExtentHeight", this.secondColumnCustomBox.Text);
			this.desktop.SetProfileStr(Globals.ProfileKeyPrefix + "ExtentBuffer", this.thirdColumnCustomBox.Text);

			//Boolean values corresponding to whether fields are immutable
			string IsImmutable = null;
			if (firstColumnCustomCheck.Checked) {
				IsImmutable = Globals.PROFILE_TRUE;
			}
			else {
				IsImmutable = Globals.PROFILE_FALSE;
			}
			this.desktop.SetProfileStr(Globals.ProfileKeyPrefix + "WidthIsImmutable", IsImmutable);

			if (secondColumnCustomCheck.Checked) {
				IsImmutable = Globals.PROFILE_TRUE;
			}
			else {
				IsImmutable = Globals.PROFILE_FALSE;
			}
			this.desktop.SetProfileStr(Globals.ProfileKeyPrefix + "HeightIsImmutable", IsImmutable);

			if (thirdColumnCustomCheck.Checked) {
				IsImmutable = Globals.PROFILE_TRUE;
			}
			else {
				IsImmutable = Globals.PROFILE_FALSE;
			}
			this.desktop.SetProfileStr(Globals.ProfileKeyPrefix + "BufferIsImmutable", IsImmutable);

			// With the fixed-value basis, isBasisNone stays true only when every checked extent
			// box parses as an Int32; "12.5" in a checked width box clears it and stops the later
			// checks.
			if (this.calculationDefaultRadio.Checked == true) {
				this.isBasisNone = true;
				//Validate that width is an integer
				Int32 w;
				if (firstColumnCustomCheck.Checked && Int32.TryParse(firstColumnCustomBox.Text, out w) == false) {
					isBasisNone = false;
					return;
				}
				//Validate that height is an integer
				Int32 h;
				if (secondColumnCustomCheck.Checked && Int32.TryParse(secondColumnCustomBox.Text, out h) == false) {
					isBasisNone = false;
					return;
				}
				//Validate that buffer is an integer
				Int32 b;
				if (thirdColumnCustomCheck.Checked && Int32.TryParse(thirdColumnCustomBox.Text, out b) == false) {
					isBasisNone = false;
				}
			}
		}

		/// <summary>
		/// The three failure column combos are refilled from the chosen source overlay, with entry
		/// 0 an empty string so "no column" is possible.
		/// </summary>
		private void OnSourceOverlayChanged(object sender, EventArgs e) {
			if (this.overlayCombo2.SelectedIndex == -1) {
				this.firstColumnCombo.Items.Clear();
				this.secondColumnCombo.Items.Clear();
				this.thirdColumnCombo.Items.Clear();
			}
			else {
				this.firstColumnCombo.Items.Clear();
				this.secondColumnCombo.Items.Clear();
				this.thirdColumnCombo.Items.Clear();

				//Add "NULL" value to the start of the Combo Box
				this.firstColumnCombo.Items.Add(string.Empty);
				this.secondColumnCombo.Items.Add(string.Empty);
				this.thirdColumnCombo.Items.Add(string.Empty);

				Overlay overlay = (Overlay)this.overlayCombo2.SelectedItem;
				// All three combos receive the same columns in the same order, so one position
				// counter serves all three.
				Int32 nextPosition = 1;
				Int32 selectedCost = -1;
				Int32 selectedLife = -1;
				Int32 selectedCollision = -1;

				// Profile defaults used when no failure column has been saved yet.
				string CostFailure = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "CostFailure", "6400");
				string LifeLimitFailure = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "LifeLimitFailure", "1");
				string CollisionFailure = desktop.GetProfileStr(Globals.ProfileKeyPrefix + "CollisionFailure", "2");
				foreach (SchemaColumn column in overlay.SchemaColumns) {
					// Only columns that Utils.IsIntProperty accepts for their formula are listed.
					if (Utils.IsIntProperty(column.Formula)) {
						this.firstColumnCombo.Items.Add(column);
						if (column.Description == CostFailure) {
							selectedCost = nextPosition;
						}

						this.secondColumnCombo.Items.Add(column);
						if (column.Description == LifeLimitFailure) {
							selectedLife = nextPosition;
						}

						this.thirdColumnCombo.Items.Add(column);
						if (column.Description == CollisionFailure) {
							selectedCollision = nextPosition;
						}

						nextPosition = nextPosition + 1;
					}
				}

				if (selectedCost != -1) {
					this.firstColumnCombo.SelectedIndex = selectedCost;
				}
				if (selectedLife != -1) {
					this.secondColumnCombo.SelectedIndex = selectedLife;
				}
				if (selectedCollision != -1) {
					this.thirdColumnCombo.SelectedIndex = selectedCollision;
				}

			}
			this.UpdateValueNextButton();
		}

		private void UpdateValueNextButton() {
			lifeRiskPage.AllowNext = false;
			// Index 0 is the empty entry, so at least one failure combo must hold a real column
			// (index above 0).
			if (this.overlayCombo2.SelectedIndex != -1 && (this.firstColumnCombo.SelectedIndex > 0 || this.secondColumnCombo.SelectedIndex > 0 || this.thirdColumnCombo.SelectedIndex > 0)) {
				// One of the four calculation radios must be checked; the checks below can then
				// take permission away again.
				if (calculationDefaultRadio.Checked || calculationAreaRadio.Checked || calculationPropertyRadio.Checked || formulaRadio.Checked) {
					lifeRiskPage.AllowNext = true;

					double result;
					// An extent box is checked only when its column is chosen and its lock box is
					// checked; each failing box shows its own message, so one pass can show up to
					// three messages.
					if (firstColumnCombo.SelectedIndex > 0 && firstColumnCustomCheck.Checked && Double.TryParse(firstColumnCustomBox.Text, out result) == false) {
						this.desktop.ShowUI("Information", "Attempt to use an invalid extent width ");
						lifeRiskPage.AllowNext = false;
					}
					if (secondColumnCombo.SelectedIndex > 0 && secondColumnCustomCheck.Checked && Double.TryParse(secondColumnCustomBox.Text, out result) == false) {
						this.desktop.ShowUI("Information", "Attempt to use an invalid extent height ");
						lifeRiskPage.AllowNext = false;
					}
					if (thirdColumnCombo.SelectedIndex > 0 && thirdColumnCustomCheck.Checked && Double.TryParse(thirdColumnCustomBox.Text, out result) == false) {
						this.desktop.ShowUI("Information", "Attempt to use an invalid extent buffer ");
						lifeRiskPage.AllowNext = false;
					}
					// The area and property bases also need their field combo to have a selection.
					if (calculationAreaRadio.Checked == true && this.quantityFieldCombo.SelectedIndex == -1) {
						lifeRiskPage.AllowNext = false;
					}
					if (calculationPropertyRadio.Checked == true && this.lifeFieldCombo.SelectedIndex == -1) {
						lifeRiskPage.AllowNext = false;
					}
				}
			}
		}

		private void OnFixedValueChecked(object sender, EventArgs e) {
			// The flag is written before the Checked test, so it is also set when this handler
			// runs for the radio being cleared.
			this.isBasisNone = true;
			this.quantityFieldCombo.Enabled = false;
			this.lifeFieldCombo.Enabled = false;
			if (this.calculationDefaultRadio.Checked) {
				this.UpdateValueNextButton();
			}
		}

		private void OnQuantityChecked(object sender, EventArgs e) {
			this.isBasisNone = false;
			this.quantityFieldCombo.Enabled = true;
			this.lifeFieldCombo.Enabled = false;
			if (this.calculationAreaRadio.Checked) {
				this.UpdateValueNextButton();
			}
		}

		private void OnLifeChecked(object sender, EventArgs e) {
			this.isBasisNone = false;
			this.quantityFieldCombo.Enabled = false;
			this.lifeFieldCombo.Enabled = true;
			if (this.calculationPropertyRadio.Checked) {
				this.UpdateValueNextButton();
			}
		}

		private void OnNoneChecked(object sender, EventArgs e) {
			this.isBasisNone = false;
			this.quantityFieldCombo.Enabled = false;
			this.lifeFieldCombo.Enabled = false;
			if (this.formulaRadio.Checked) {
				this.UpdateValueNextButton();
			}
		}

		private void OnValueInputChanged(object sender, EventArgs e) {
			this.UpdateValueNextButton();
		}

		private void OnFieldInputChanged(object sender, EventArgs e) {
			this.UpdateValueNextButton();
		}

		private void OnFirstLimitChecked(object sender, EventArgs e) {
			// Each lock box enables or disables its own extent text box.
			firstColumnCustomBox.Enabled = firstColumnCustomCheck.Checked;
		}

		private void OnSecondLimitChecked(object sender, EventArgs e) {
			secondColumnCustomBox.Enabled = secondColumnCustomCheck.Checked;
		}

		private void OnThirdLimitChecked(object sender, EventArgs e) {
			thirdColumnCustomBox.Enabled = thirdColumnCustomCheck.Checked;
		}

		private void OnFirstFieldChanged(object sender, EventArgs e) {
			this.UpdateValueNextButton();
		}

		private void OnSecondFieldChanged(object sender, EventArgs e) {
			this.UpdateValueNextButton();
		}

		private void OnThirdFieldChanged(object sender, EventArgs e) {
			this.UpdateValueNextButton();
		}

		#endregion

		#region wizard2 Events

		/// <summary>
		/// Reloads the value table each time the page is shown, then recomputes the attribute
		/// page's Next state.
		/// </summary>
		private void OnValuePageInit(object sender, WizardPageInitEventArgs e) {
			this.ReloadValueTable();
			this.UpdateAttributeNext();
		}
		#endregion
	}
}
