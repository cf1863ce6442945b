/*
 * Applies a saved JSON scenario to the risk-mapping wizard and to the desktop profile.
 * ApplySettings deserialises the scenario, may switch the wizard to the scenario's risk type, and
 * then checks the reference overlay. It then fills the controls and profile keys for the active
 * risk type, and finally applies the theme settings. Failures are collected into one flag and one
 * message rather than thrown, and a single message box reports the result at the end. FindOverlay
 * and GetSchemaColumnByName are the linear lookups used while rebuilding the attribute grid, and
 * OnRoutingOptionsClick opens the routing options dialog.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;

using Newtonsoft.Json;

using Talbenor.SIS.GisLink;
using GisLinkAddIn;

namespace Talbenor.RiskModeller
{
    public partial class FormRiskMapping : Form
    {
        /// <summary>
        /// Loads a scenario from its JSON text into this form. allGood and errorString keep only
        /// the first failure, because every later validating block is skipped once allGood is
        /// false.
        /// </summary>
        private void ApplySettings(string scenarioString)
        {
            MappingSettings newScenario = JsonConvert.DeserializeObject<MappingSettings>(scenarioString);

            // A JSON text with no RiskType property deserialises with RiskType null, so that is
            // taken as "not a scenario" and nothing is changed.
            if (newScenario.RiskType == null)
            {
                MessageBox.Show(new Form { TopMost = true }, string.Format("This file is not a proper {0} Scenario", AppName), AppName,
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Compares the scenario's tool name with the name of the current riskType. On Yes,
            // riskType is replaced and the wizard is reinitialised before any controls are filled,
            // so the switch below dispatches on the new type. On No, the method returns with
            // nothing applied.
            if (newScenario.RiskType != loader.RiskTypeName(riskType))
            {
                if (MessageBox.Show(new Form { TopMost = true }, "This is a Scenario for the "
                    + newScenario.RiskType + " tool, but you are currently using the "
                    + "tool and will be switched to the " + newScenario.RiskType
                    + " tool. Are you OK with this?", AppName,
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    riskType = loader.RiskTypeFromName(newScenario.RiskType);
                    InitialiseWizard();
                }
                else return;
            }

            // burngeom is reused throughout as a scratch string for each value written to the
            // profile.
            string burngeom;
            bool allGood = true;
            string errorString = null;

            // For RouteCost the geography unit id is written here, before the reference overlay is
            // checked. A missing GeographyUnitId is stored as an empty string, not left at its old
            // value.
            if (riskType == RiskType.RouteCost)
            {
                burngeom = string.Empty;
                if (newScenario.GeographyUnitId != null) burngeom = newScenario.GeographyUnitId;
                desktop.SetProfileStr("RiskPlus_Burngeom", burngeom);
            }

            // Fills the combo with vector overlays and asks it to select the scenario's reference
            // overlay. A SelectedIndex of -1 afterwards is treated as "not found or wrong type".
            Utils.PopulateOverlaysCombo(desktop, overlayCombo, (int) FilterType.Vector, newScenario.ReferenceOverlay, false);
            if (overlayCombo.SelectedIndex == -1)
            {
                allGood = false;
                errorString = string.Format("Specified overlay '{0}' not found or not the required type", newScenario.ReferenceOverlay);
            }
            else
            {
                // With substitution on, all seven scenario fields define the substitution;
                // otherwise a default PolygonSubstitution is used. Either way it is saved to the
                // desktop profile before the point overlay info is shown.
                if (newScenario.PolygonSubstitution)
                    polygonSubstitution = new PolygonSubstitution(
                        newScenario.ReferenceOverlay,
                        newScenario.PointOverlayFilter,
                        newScenario.PointOverlaySpatialFilter,
                        newScenario.PolygonOverlay,
                        newScenario.PolygonOverlayFilter,
                        newScenario.CreateCircles,
                        newScenario.CircleRadius);
                else polygonSubstitution = new PolygonSubstitution();

                polygonSubstitution.Save(desktop);
                ShowPointOverlayInfo();
            }

            // From here on, the controls for the risk type are set only if the reference overlay
            // was found.
            if (allGood) // if not, no point carrying on
            {
                // NewOverlay selects cursorRadio. Otherwise existingOverlayRadio is checked only
                // when it is enabled, and explicitly unchecked when it is not.
                if (newScenario.NewOverlay) cursorRadio.Checked = true;
                else if (existingOverlayRadio.Enabled) existingOverlayRadio.Checked = true;
                else existingOverlayRadio.Checked = false;

                #region set RiskType-specific controls

                switch (riskType)
                {
                    case RiskType.AttributeRiskPlus:
                        // The overlay rows are loaded and attributeGridLoaded is set before the
                        // scenario's own data-overlay rows are added.
                        LoadOverlayRows(dataOverlayGrid, 0, 0);
                        attributeGridLoaded = true;
                        // Each scenario attribute adds one grid row at index i. The loop stops at
                        // the first overlay or property that cannot be resolved, so rows are only
                        // added for the entries before the failure.
                        for (int i = 0; i < newScenario.DataOverlayAttributes.Count; i++)
                        {
                            Overlay dataOverlay = FindOverlay(overlays, newScenario.DataOverlayAttributes[i].Overlay);
                            if (dataOverlay != null)
                            {
                                dataOverlayGrid.Rows.Add();
                                dataOverlayGrid.Rows[i].Cells[StringResources.GetString(1242266375)].Value = dataOverlay;
                                // The property cell lists the overlay's schema columns, showing
                                // Description while storing Name as the value.
                                DataGridViewComboBoxCell secondColumnComboCell = (DataGridViewComboBoxCell) dataOverlayGrid.Rows[i].Cells["Property"];
                                secondColumnComboCell.DisplayMember = "Description";
                                secondColumnComboCell.ValueMember = "Name";
                                secondColumnComboCell.DataSource = dataOverlay.SchemaColumns;
                                // The saved property is matched against each column's Description
                                // (see GetSchemaColumnByName), not its Name.
                                SchemaColumn schemaColumn = GetSchemaColumnByName(dataOverlay.SchemaColumns, newScenario.DataOverlayAttributes[i].Property);
                                if (schemaColumn != null) dataOverlayGrid.Rows[i].Cells[2].Value = schemaColumn;
                                else
                                {
                                    allGood = false;
                                    errorString = string.Format("Specified property '{1}' for overlay '{0}' not found", newScenario.DataOverlayAttributes[i].Overlay, newScenario.DataOverlayAttributes[i].Property);
                                    break;
                                }
                            }
                            else
                            {
                                allGood = false;
                                errorString = string.Format("Specified overlay '{0}' not found or not the required type", newScenario.DataOverlayAttributes[i].Overlay);
                                break;
                            }
                        }

                        // The relative-values checkbox is set and the tests grid is cleared even
                        // when an attribute failed; the break below then skips loading any test
                        // rows.
                        linkEnabledCheck.Checked = newScenario.ShowRelativeValuesColumn;
                        itemTestsGrid.Rows.Clear();
                        if (!allGood) break;

                        // Each test row must have exactly one value per grid column. The last
                        // column holds the result; the earlier ones are combo-box columns.
                        int resResultColumnIndex = itemTestsGrid.ColumnCount;
                        for (int i = 0; i < newScenario.ItemTests.Count; i++)
                        {
                            // A row with the wrong value count stops loading at that row; rows
                            // already added stay in the grid.
                            if (newScenario.ItemTests[i].Values.Count() == resResultColumnIndex)
                            {
                                itemTestsGrid.Rows.Add();
                                for (int j = 0; j < newScenario.ItemTests[i].Values.Count(); j++)
                                {
                                    // Blank or whitespace values leave their cell empty.
                                    if (!string.IsNullOrWhiteSpace(newScenario.ItemTests[i].Values[j]))
                                    {
                                        // Only the non-result columns are combo columns. For
                                        // example, with 4 columns, values 0 to 2 are added to
                                        // their column's item list if missing, and value 3 goes
                                        // straight into the result cell. This stops a combo cell
                                        // from holding a value absent from its items.
                                        if (j < resResultColumnIndex - 1)
                                        {
                                            DataGridViewComboBoxColumn thisComboColumn = (DataGridViewComboBoxColumn)itemTestsGrid.Columns[j];
                                            if (!thisComboColumn.Items.Contains(newScenario.ItemTests[i].Values[j])) thisComboColumn.Items.Add(newScenario.ItemTests[i].Values[j]);
                                        }
                                        itemTestsGrid.Rows[i].Cells[j].Value = newScenario.ItemTests[i].Values[j];
                                    }
                                }
                            }
                            else
                            {
                                allGood = false;
                                errorString = string.Format("At least one test row has an incorrect number of columns (should be {0})", newScenario.ItemTests[i].Values.Count() - 1);
                                break;
                            }
                        }
                        break;

                    case RiskType.AttributeRisk:
                        // DataAttribute2 and DataAttribute3 are optional: null is stored as an
                        // empty string so that no stale attribute from an earlier scenario
                        // remains.
                        desktop.SetProfileStr(StringResources.GetString(1242262462), newScenario.DataOverlay);
                        desktop.SetProfileStr(StringResources.GetString(1242257365), newScenario.DataAttribute1);
                        if (newScenario.DataAttribute2 == null) desktop.SetProfileStr(StringResources.GetString(1242257376), string.Empty);
                        else desktop.SetProfileStr(StringResources.GetString(1242257376), newScenario.DataAttribute2);
                        if (newScenario.DataAttribute3 == null) desktop.SetProfileStr(StringResources.GetString(1242257214), string.Empty);
                        else desktop.SetProfileStr(StringResources.GetString(1242257214), newScenario.DataAttribute3);

                        // The second overlay combo is refilled from the data-overlay value just
                        // written to the profile, so this call must follow the SetProfileStr
                        // above.
                        Utils.PopulateOverlaysCombo(desktop, attributeOverlayCombo2, (int)FilterType.All, desktop.GetProfileStr(StringResources.GetString(1242262462), string.Empty), false);

                        noGoEnabledCheck.Checked = newScenario.ShowRelativeValuesColumn;

                        attributeGrid.Rows.Clear();

                        // Unlike AttributeRiskPlus, the row width is not checked here. The first
                        // three values populate combo columns and any further values go straight
                        // into their cells.
                        for (int i = 0; i < newScenario.ItemTests.Count; i++)
                        {
                            attributeGrid.Rows.Add();
                            for (int j = 0; j < newScenario.ItemTests[i].Values.Count(); j++)
                            {
                                if (!string.IsNullOrWhiteSpace(newScenario.ItemTests[i].Values[j]))
                                {
                                    if (j < 3)
                                    {
                                        DataGridViewComboBoxColumn thisComboColumn = (DataGridViewComboBoxColumn)attributeGrid.Columns[j];
                                        if (!thisComboColumn.Items.Contains(newScenario.ItemTests[i].Values[j])) thisComboColumn.Items.Add(newScenario.ItemTests[i].Values[j]);
                                    }
                                    attributeGrid.Rows[i].Cells[j].Value = newScenario.ItemTests[i].Values[j];
                                }
                            }
                        }

                        break;

                    case RiskType.LifeRisk:
                        // Each of the fatalities, casualties and rescues groups writes three keys:
                        // the property (null becomes empty), a weighted flag stored as one of two
                        // marker strings, and the weight-by property (null becomes empty).
                        desktop.SetProfileStr(StringResources.GetString(1242256246), newScenario.DataOverlay);
                        burngeom = string.Empty;
                        if (newScenario.FatalitiesProperty != null) burngeom = newScenario.FatalitiesProperty;
                        desktop.SetProfileStr("RiskPlus_LifeRiskFatalitiesProperty", burngeom);
                        burngeom = "RiskPlus_NotWghtd";
                        if (newScenario.FatalitiesWeighted) burngeom = "RiskPlus_Wghtd";
                        desktop.SetProfileStr("RiskPlus_LifeRiskFatalitiesWeighted", burngeom);
                        burngeom = string.Empty;
                        if (newScenario.FatalitiesWeightBy != null) burngeom = newScenario.FatalitiesWeightBy;
                        desktop.SetProfileStr("RiskPlus_LifeRiskFatalitiesWeightBy", burngeom);

                        burngeom = string.Empty;
                        if (newScenario.CasualtiesProperty != null) burngeom = newScenario.CasualtiesProperty;
                        desktop.SetProfileStr("RiskPlus_LifeRiskCasualtiesProperty", burngeom);
                        burngeom = "RiskPlus_NotWghtd";
                        if (newScenario.CasualtiesWeighted) burngeom = "RiskPlus_Wghtd";
                        desktop.SetProfileStr("RiskPlus_LifeRiskCasualtiesWeighted", burngeom);
                        burngeom = string.Empty;
                        if (newScenario.CasualtiesWeightBy != null) burngeom = newScenario.CasualtiesWeightBy;
                        desktop.SetProfileStr("RiskPlus_LifeRiskCasualtiesWeightBy", burngeom);

                        burngeom = string.Empty;
                        if (newScenario.RescuesProperty != null) burngeom = newScenario.RescuesProperty;
                        desktop.SetProfileStr("RiskPlus_LifeRiskRescuesProperty", burngeom);
                        burngeom = "RiskPlus_NotWghtd";
                        if (newScenario.RescuesWeighted) burngeom = "RiskPlus_Wghtd";
                        desktop.SetProfileStr("RiskPlus_LifeRiskRescuesWeighted", burngeom);
                        burngeom = string.Empty;
                        if (newScenario.RescuesWeightBy != null) burngeom = newScenario.RescuesWeightBy;
                        desktop.SetProfileStr("RiskPlus_LifeRiskRescuesWeightBy", burngeom);

                        // The Calculation text picks the radio button; Area and Property also
                        // store their parameter. A value matching none of the cases leaves the
                        // radios unchanged.
                        switch (newScenario.Calculation)
                        {
                            case "Sum":
                                calculationDefaultRadio.Checked = true;
                                break;
                            case "Area":
                                calculationAreaRadio.Checked = true;
                                burngeom = string.Empty;
                                if (newScenario.CalculationArea != null) burngeom = newScenario.CalculationArea;
                                desktop.SetProfileStr("RiskPlus_LifeRiskArea", burngeom);
                                break;
                            case "Property":
                                calculationPropertyRadio.Checked = true;
                                burngeom = string.Empty;
                                if (newScenario.CalculationProperty != null) burngeom = newScenario.CalculationProperty;
                                desktop.SetProfileStr("RiskPlus_LifeRiskProperty", burngeom);
                                break;
                            case "WeightedPopulation":
                                formulaRadio.Checked = true;
                                break;
                        }
                        break;

                    case RiskType.QuantityRisk:
                        // Same Sum/Area/Property scheme as LifeRisk but with its own profile keys.
                        // There is no WeightedPopulation option, and any other value changes
                        // nothing.
                        desktop.SetProfileStr(StringResources.GetString(1242259412), newScenario.DataOverlay);
                        switch (newScenario.Calculation)
                        {
                            case "Sum":
                                attributePlainRadio.Checked = true;
                                break;
                            case "Area":
                                attributeUnitRadio.Checked = true;
                                burngeom = string.Empty;
                                if (newScenario.CalculationArea != null) burngeom = newScenario.CalculationArea;
                                desktop.SetProfileStr("RiskPlus_OQRArea", burngeom);
                                break;
                            case "Property":
                                attributeColumnRadio.Checked = true;
                                burngeom = string.Empty;
                                if (newScenario.CalculationProperty != null) burngeom = newScenario.CalculationProperty;
                                desktop.SetProfileStr("RiskPlus_OQRProperty", burngeom);
                                break;
                        }
                        break;

                    case RiskType.LinkRelatedRisk:
                        desktop.SetProfileStr(StringResources.GetString(1242258088), newScenario.DataOverlay);
                        desktop.SetProfileStr("RiskPlus_LinkRelatedSnapDistance", newScenario.SnapDistance);
                        // The density unit, class and subclass are written only when the density
                        // report is on. When it is off, the previous values stay in the profile.
                        densityReportCheck.Checked = newScenario.DensityReport;
                        if (densityReportCheck.Checked)
                        {
                            desktop.SetProfileStr("RiskPlus_LinkRelatedUnits", newScenario.DensityUnit);
                            desktop.SetProfileStr("RiskPlus_LinkRelatedClass", newScenario.DensityClass);
                            burngeom = string.Empty;
                            if (newScenario.DensitySubClass != null) burngeom = newScenario.DensitySubClass;
                            desktop.SetProfileStr("RiskPlus_LinkRelatedSubClass", burngeom);
                        }
                        break;

                    case RiskType.RouteCost:
                        // Optional RouteCost fields (DataId, PenaltyStart, PenaltyEnd) store an
                        // empty string when null. SnapDistance and RoutingExpression are written
                        // as they are.
                        desktop.SetProfileStr("RiskPlus_RouteCostOverlayName", newScenario.DataOverlay);
                        burngeom = string.Empty;
                        if (newScenario.DataId != null) burngeom = newScenario.DataId;
                        desktop.SetProfileStr("RiskPlus_RouteCostDataId", burngeom);
                        burngeom = string.Empty;
                        if (newScenario.PenaltyStart != null) burngeom = newScenario.PenaltyStart;
                        desktop.SetProfileStr("RiskPlus_RouteCostPenaltyStart", burngeom);
                        burngeom = string.Empty;
                        if (newScenario.PenaltyEnd != null) burngeom = newScenario.PenaltyEnd;
                        desktop.SetProfileStr("RiskPlus_RouteCostPenaltyEnd", burngeom);
                        desktop.SetProfileStr("RiskPlus_RouteCostSnapDistance", newScenario.SnapDistance);
                        desktop.SetProfileStr("RiskPlus_RouteCostRoutingExpression", newScenario.RoutingExpression);
                        csvExportCheck.Checked = newScenario.CsvExport;
                        // The export path is shown only when CSV export is on, and is cleared
                        // otherwise so no earlier path is kept.
                        if (newScenario.CsvExport) exportFileTextBox.Text = newScenario.ExportFile;
                        else exportFileTextBox.Text = string.Empty;
                    break;

                    default:
                        // Reports a riskType value that has no case above; this branch does not
                        // change allGood or errorString.
                        MessageBox.Show(new Form { TopMost = true }, "RiskMapping error: unexpected RiskType enum value", AppName,
                            MessageBoxButtons.OK, MessageBoxIcon.Error);
                        break;
                }

                #endregion
            }

            if (allGood)
            {
                // FindStringExact returns -1 when no item matches, and assigning that clears the
                // selection. The method then reads it back as the failure test.
                classSetCombo.SelectedIndex = classSetCombo.FindStringExact(newScenario.ThemeName);
                if (classSetCombo.SelectedIndex == -1)
                {
                    allGood = false;
                    errorString = string.Format("Specified Theme '{0}' not a valid theme", newScenario.ThemeName);
                }
            }
            // The theme division is checked only after the theme name matched, since the division
            // list is read from defaultMappingCombo after the theme selection above.
            if (allGood)
            {
                defaultMappingCombo.SelectedIndex = defaultMappingCombo.FindStringExact(newScenario.ThemeDivision);
                if (defaultMappingCombo.SelectedIndex == -1)
                {
                    allGood = false;
                    errorString = string.Format("Specified Theme '{0}' style '{1}' not a valid theme style", newScenario.ThemeName, newScenario.ThemeDivision);
                }
            }
            // The remaining theme options are applied whether or not an earlier step failed.
            excludeZeroCheck.Checked = newScenario.ThemeIgnoreZeroValues;

            // The decimal-place limit is written to the profile only when limiting is on;
            // otherwise the stored limit is left as it was.
            isTopologyChecked = newScenario.ThemeLimitDecimalPlaces;
            if (isTopologyChecked) desktop.SetProfileStr("RiskPlus_LimitDpVal", newScenario.ThemeLimitDecimalPlacesTo.ToString());

            // Each boolean theme option is stored as one of two marker strings, the same encoding
            // used for the weighted flags above.
            burngeom = "RiskPlus_NotWghtd";
            if (newScenario.ThemeBlankZeroValues) burngeom = "RiskPlus_Wghtd";
            desktop.SetProfileStr("RiskPlus_BlankZeroVals", burngeom);

            desktop.SetProfileStr("RiskPlus_ThemePenStyle", newScenario.ThemePenStyle);
            desktop.SetProfileStr("RiskPlus_ThemePenWidth", newScenario.ThemePenWidth.ToString());

            burngeom = "RiskPlus_NotWghtd";
            if (newScenario.ThemePenFixedWidth) burngeom = "RiskPlus_Wghtd";
            desktop.SetProfileStr("RiskPlus_ThemePenWidthFixed", burngeom);

            burngeom = "RiskPlus_NotWghtd";
            if (newScenario.ThemeLabelRangesWithValues) burngeom = "RiskPlus_Wghtd";
            desktop.SetProfileStr("RiskPlus_ThemeLabelRangesWithValues", burngeom);

            // One message sums up the load: a confirmation, or the first error recorded in
            // errorString.
            if (allGood) MessageBox.Show(new Form { TopMost = true }, "Scenario loaded", AppName, MessageBoxButtons.OK, MessageBoxIcon.Information);
            else MessageBox.Show(new Form { TopMost = true }, string.Format("The following error was found while loading the Scenario: {0}", errorString),
                AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// Returns the first overlay whose Name equals overlayName exactly (case-sensitive), or
        /// null if none matches or the list is empty.
        /// </summary>
        private Overlay FindOverlay(List<Overlay> overlays, string overlayName)
        {
            Overlay returnOverlay = null;
            foreach (var currentOverlay in overlays)
            {
                if (currentOverlay.Name == overlayName)
                {
                    returnOverlay = currentOverlay;
                    break;
                }
            }
            return returnOverlay;
        }

        /// <summary>
        /// Returns the first column whose Description equals columnName exactly, or null. Matching
        /// is on Description, so a scenario must store the description text rather than the
        /// column's Name.
        /// </summary>
        private SchemaColumn GetSchemaColumnByName(List<SchemaColumn> columns, string columnName)
        {
            SchemaColumn returnColumn = null;
            foreach (var currentColumn in columns)
            {
                if (currentColumn.Description == columnName)
                {
                    returnColumn = currentColumn;
                    break;
                }
            }
            return returnColumn;
        }

        /// <summary>
        /// Opens the routing options dialog modally, centred on its parent, and passes it the
        /// desktop. Nothing is read back from the dialog here.
        /// </summary>
        private void OnRoutingOptionsClick(object sender, EventArgs e)
        {
            FormRoutingOptions formSimpleRouting = new FormRoutingOptions(desktop);
            formSimpleRouting.StartPosition = FormStartPosition.CenterParent;
            formSimpleRouting.ShowDialog();
        }

        // Clean up any resources being used.
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer's component container only on an explicit Dispose call, not
            // during finalisation. The base class then releases the form itself.
            if (disposing && (components != null)) components.Dispose();
            base.Dispose(disposing);
        }
    }
}
