/*
 * Saves the risk-mapping wizard's settings as a JSON string and restores them from one. createJson
 * reads the current form mode, the controls for that mode and a few theme settings held in the
 * _sis profile, and serialises them into a riskMapJson. loadJson works the other way. It checks
 * the recalled risk type and may switch _formMode and rerun Page1Load. It then fills controls
 * directly or writes profile strings for the wizard pages to pick up, and reports the first
 * setting it could not restore. The profile keys and the "yes"/"no" encoding of flags are shared
 * by both methods, so a value written by one is read back by the other. overlayFromList and
 * schemaColFromList are the name lookups loadJson uses to match saved text to live overlay and
 * column objects.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using System.Web.Script.Serialization;

using Talbenor.SIS.GisLink;
using GisLinkAddIn;
using Talbenor.SIS.GisLink.Library;

namespace riskModeller
{
    /// <summary>
    /// #Form Risk Mapping
    /// </summary>
    public partial class FormRiskMapping : Form
    {
        #region Json

        /// <summary>
        /// Builds the JSON for the current _formMode, or returns null for a mode without a JSON
        /// layout, in which case the save-query button is also disabled. Fields that do not apply
        /// to the mode are left unset on riskMapJson.
        /// </summary>
        private string createJson()
        {
            // The risk type name is what loadJson later uses to recognise the file and to detect a
            // mode mismatch.
            riskMapJson j = new riskMapJson();

            j.RiskType = loader.RiskTypeName(_formMode);

            // Stores the column name stub with "#" appended.
            j.Property = _columnNameStub + "#";

            j.ReferenceOverlay = comboBoxSpatialReferenceOverlay.Text;
            j.NewOverlay = radioButtonResultsNewOverlay.Checked;

            // Enabled up front; only the default branch below turns it off again.
            buttonSaveQuery.Enabled = true;

            switch (_formMode)
            {
                // Saves one entry per overlay row, then the item data test grid cell by cell.
                case RiskType.AttributeRiskPlus:

                    List<OverlayAttribute> oAttList = new List<OverlayAttribute>();
                    // RowCount - 1 skips the last grid row, which in a DataGridView that lets
                    // users add rows is the empty new-row placeholder.
                    for (int r = 0; r < dataGridViewOverlays.RowCount - 1; r++)
                    {
                        OverlayAttribute oatt = new OverlayAttribute();
                        oatt.Overlay = dataGridViewOverlays.Rows[r].Cells[0].Value.ToString();
                        // The attribute cell is optional; an empty cell leaves Property null, and
                        // loadJson will then fail to find a matching column for that row.
                        if (dataGridViewOverlays.Rows[r].Cells[2].Value != null)
                        {
                            oatt.Property = dataGridViewOverlays.Rows[r].Cells[2].Value.ToString();
                        }
                        oAttList.Add(oatt);
                    }
                    j.DataOverlayAttributes = oAttList;
                    j.ShowRelativeValuesColumn = checkBoxAttributeRiskPlusRelativeValues.Checked;

                    // Every column of the item tests grid is saved, so each saved row has exactly
                    // columnCount values; loadJson rejects rows whose length no longer matches the
                    // grid.
                    int rowCount = dataGridViewItemDataTests.RowCount;
                    int columnCount = dataGridViewItemDataTests.ColumnCount;

                    List<RowValues> rvList = new List<RowValues>();
                    for (int i = 0; i < rowCount - 1; i++)
                    {
                        List<string> rStr = new List<string>();
                        for (int ii = 0; ii < columnCount; ii++)
                        {
                            // Null cells become "" so the row array keeps its full width; loadJson
                            // treats blank values as empty and leaves those cells unset.
                            if (dataGridViewItemDataTests.Rows[i].Cells[ii].Value == null)
                            {
                                rStr.Add("");
                            }
                            else
                            {
                                rStr.Add(dataGridViewItemDataTests.Rows[i].Cells[ii].Value.ToString());
                            }
                        }
                        RowValues rv = new RowValues();
                        rv.Values = rStr.ToArray();
                        rvList.Add(rv);
                    }

                    j.ItemTests = rvList;

                    break;

                case RiskType.AttributeRisk:

                    j.DataOverlay = comboBoxAttributeRiskOverlay.Text;
                    j.DataAttribute1 = comboBoxAttributeRiskAttribute.Text;
                    // Index 0 is treated like no selection, so DataAttribute2 stays null unless a
                    // later item is chosen; the same holds for the third attribute.
                    if (comboBoxAttributeRiskAttribute2.SelectedIndex > 0)
                    {
                        j.DataAttribute2 = comboBoxAttributeRiskAttribute2.Text;
                    }
                    if (comboBoxAttributeRiskAttribute3.SelectedIndex > 0)
                    {
                        j.DataAttribute3 = comboBoxAttributeRiskAttribute3.Text;
                    }

                    j.ShowRelativeValuesColumn = checkBoxAttributeRiskRelativeValues.Checked;

                    // This grid is always read as exactly four cells per row, skipping the
                    // trailing placeholder row as above.
                    List<RowValues> rvList1 = new List<RowValues>();
                    int rowCount1 = dataGridViewAttributeRisk.RowCount;
                    for (int i = 0; i < rowCount1 - 1; i++)
                    {
                        List<string> rStr = new List<string>();
                        for (int ii = 0; ii < 4; ii++)
                        {
                            if (dataGridViewAttributeRisk.Rows[i].Cells[ii].Value == null)
                            {
                                rStr.Add("");
                            }
                            else
                            {
                                rStr.Add(dataGridViewAttributeRisk.Rows[i].Cells[ii].Value.ToString());
                            }
                        }
                        RowValues rv = new RowValues();
                        rv.Values = rStr.ToArray();
                        rvList1.Add(rv);
                    }
                    j.ItemTests = rvList1;

                    break;

                case RiskType.LifeRisk:

                    j.DataOverlay = comboBoxLifeRiskOverlay.Text;

                    // For each of fatalities, casualties and rescues, the weighting flag and
                    // weight text are saved only when a property other than index 0 is chosen;
                    // otherwise all three fields stay unset.
                    if (comboBoxLifeRiskFatalities.SelectedIndex > 0)
                    {
                        j.FatalitiesProperty = comboBoxLifeRiskFatalities.Text;

                        j.FatalitiesWeighted = checkBoxLifeRiskFatalities.Checked;
                        j.FatalitiesWeightBy = textBoxLifeRiskFatalities.Text;
                    }

                    if (comboBoxLifeRiskCasualties.SelectedIndex > 0)
                    {
                        j.CasualtiesProperty = comboBoxLifeRiskCasualties.Text;
                        j.CasualtiesWeighted = checkBoxLifeRiskCasualties.Checked;
                        j.CasualtiesWeightBy = textBoxLifeRiskCasualties.Text;
                    }

                    if (comboBoxLifeRiskRescues.SelectedIndex > 0)
                    {
                        j.RescuesProperty = comboBoxLifeRiskRescues.Text;
                        j.RescuesWeighted = checkBoxLifeRiskRescues.Checked;
                        j.RescuesWeightBy = textBoxLifeRiskRescues.Text;
                    }

                    // The radio buttons are checked in this order and the first checked one wins;
                    // if none is checked Calculation stays null, and loadJson then leaves the
                    // calculation buttons as they are.
                    if (radioButtonLifeRiskCalculationSum.Checked)
                    {
                        j.Calculation = "Sum";
                    }
                    else if (radioButtonLifeRiskCalculationArea.Checked)
                    {
                        j.Calculation = "Area";
                        j.CalculationArea = comboBoxLifeRiskCalculationArea.Text;
                    }
                    else if (radioButtonLifeRiskCalculationAttribute.Checked)
                    {
                        j.Calculation = "Attribute";
                        j.CalculationProperty = comboBoxLifeRiskCalculationAttribute.Text;
                    }
                    else if (radioButtonLifeRiskCalculationStandardDeviation.Checked)
                    {
                        j.Calculation = "Standard deviation";
                    }

                    break;

                case RiskType.QuantityRisk:

                    j.DataOverlay = comboBoxQuantityRiskOverlay.Text;

                    if (radioButtonQuantityRiskCount.Checked)
                    {
                        j.Calculation = "Count";
                    }
                    else if (radioButtonQuantityRiskArea.Checked)
                    {
                        j.Calculation = "Area";
                        j.CalculationArea = comboBoxQuantityRiskArea.Text;
                    }
                    else if (radioButtonQuantityRiskAttribute.Checked)
                    {
                        j.Calculation = "Attribute";
                        j.CalculationProperty = comboBoxQuantityRiskAttribute.Text;
                    }
                    break;

                case RiskType.LinkRelatedRisk:

                    j.DataOverlay = comboBoxLinkRelatedRiskOverlay.Text;
                    // The snap distance is stored as the raw text box value, without parsing.
                    j.SnapDistance = textBoxLinkRelatedSnapDistance.Text;

                    j.DensityReport = checkBoxLinkRelatedDensityReport.Checked;
                    // Density unit, class and subclass are saved only when the density report is
                    // requested; loadJson writes them back under the same condition.
                    if (checkBoxLinkRelatedDensityReport.Checked)
                    {
                        j.DensityUnit = comboBoxDensityReportUnit.Text;

                        j.DensityClass = comboBoxDensityReportClass.Text;
                        j.DensitySubClass = comboBoxDensityReportSubclass.Text;
                    }
                    break;

                case RiskType.RouteCost:

                    j.GeographyUnitId = comboBoxGeographyUnitIdentifier.Text;

                    j.DataOverlay = comboBoxRouteCostFromPointsOverlay.Text;
                    j.DataId = comboBoxRouteCostFromPointId.Text;

                    j.PenaltyStart = comboBoxJourneyPenaltyStart.Text;
                    // The journey penalty end comes from the profile rather than a control, and
                    // loadJson writes it back to the same key.
                    j.PenaltyEnd = _sis.GetProfileStr("riskMapping::RouteCostRisk::JourneyPenaltyEnd$", "");

                    j.SnapDistance = textBoxRouteCostSnapDistance.Text;          

                    // No selection means the expression was typed by hand, so the routing type is
                    // saved as "" and only the expression text carries the setting.
                    if (comboBoxRoutingExpressionSelection.SelectedIndex == -1) //manual expression
                    {
                        j.RoutingType = "";
                    }
                    else
                    {
                        RoutingOption ro = (RoutingOption)comboBoxRoutingExpressionSelection.SelectedItem;
                        j.RoutingType = ro.Mode;
                    }
                    j.RoutingExpression = textBoxRoutingExpression.Text;

                    j.CsvExport = checkBoxRoutecostCsvExport.Checked;
                    // The export file path is kept only when CSV export is on; loadJson clears the
                    // text box otherwise.
                    if (checkBoxRoutecostCsvExport.Checked)
                    {
                        j.ExportFile = textBoxRouteCostCsvFile.Text;
                    }
                    break;

                // Any other mode has no JSON layout: the save button is turned off and the caller
                // receives null instead of a string.
                default:
                    buttonSaveQuery.Enabled = false;
                    return null;
            }

            // Theme and division names are saved only when something is selected; otherwise they
            // stay null and loadJson will report the theme as not available.
            if (comboBoxThemes.SelectedIndex != -1)
            {
                j.ThemeName = comboBoxThemes.SelectedItem.ToString();
            }
            if (comboBoxDivisions.SelectedIndex != -1)
            {
                j.ThemeDivision = comboBoxDivisions.SelectedItem.ToString();
            }
            j.ThemeIgnoreZeroValues = checkBoxIgnoreZeroValues.Checked;

            j.ThemeLimitDecimalPlaces = _limitDecimalPlaces;
            // The decimal place count is copied only when limiting is on and the profile value
            // parses as an integer; a blank or non-numeric value leaves ThemeLimitDecimalPlacesTo
            // unset.
            if (_limitDecimalPlaces)
            {
                int decimals = -1;
                if (int.TryParse(_sis.GetProfileStr("riskMapping::Theme::LimitDecimalPlacesTo$", ""), out decimals))
                {
                    j.ThemeLimitDecimalPlacesTo = int.Parse(_sis.GetProfileStr("riskMapping::Theme::LimitDecimalPlacesTo$", ""));
                }
            }
            // An unset profile value counts as "yes"; any other stored text, including "no", gives
            // false.
            j.ThemeBlankZeroValues = _sis.GetProfileStr("riskMapping::Theme::BlankZeroValues$", "yes") == "yes";

            j.ThemePenStyle = _sis.GetProfileStr("riskMapping::Theme::PenStyle$", "");
            // An unset pen width defaults to "1"; the value is parsed with the current culture,
            // matching the ToString used when loadJson writes it back.
            j.ThemePenWidth = double.Parse(_sis.GetProfileStr("riskMapping::Theme::PenWidth$", "1"));
            j.ThemePenFixedWidth = _sis.GetProfileStr("riskMapping::Theme::PenFixedWidth$", "yes") == "yes";

            // Unlike blank zero values, this flag defaults to off and is true only when the
            // profile holds exactly "yes".
            j.ThemeLabelRangesWithValues = _sis.GetProfileStr("riskMapping::Theme::LabelRangesWithValues$", "no") == "yes";

            // The JSON property names come from riskMapJson's public properties, so renaming one
            // breaks recall of previously saved strings.
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            string jsonString = serializer.Serialize(j);

            try
            {
                riskMapJson Jnew = serializer.Deserialize<riskMapJson>(jsonString);
            }
            catch (Exception)
            {

            }

            return jsonString;
        }

        /// <summary>
        /// Restores the wizard from a JSON string produced by createJson. Malformed text makes
        /// Deserialize throw, and this method does not catch it. Steps are gated on allOk, so the
        /// first failure stops the mode-specific and theme restores. Theme profile values are still
        /// written and the failure reason is shown at the end.
        /// </summary>
        private void loadJson(string jsonString)
        {
            /* deserialise the json & set the form mode */
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            riskMapJson j = serializer.Deserialize<riskMapJson>(jsonString);

            // Scratch value reused for each profile write; it is reset before every use so a null
            // JSON field becomes "" (or "no" for flags) rather than carrying over an earlier
            // value.
            string profilestr = "";

            //catch json if not recognised
            if (j.RiskType == null)
            {
                // A missing risk type means the text did not deserialise into this layout, so
                // nothing is changed and the user is warned.
                System.Windows.Forms.MessageBox.Show(new Form() {TopMost=true}, string.Format("Not a recognised {0} json file", AssemblyInfo.Title), AssemblyInfo.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                return;
            }

            //catch json if the risk type does not match
            if (j.RiskType != loader.RiskTypeName(_formMode))
            {
                // On a mismatch the user decides: Yes switches _formMode to the recalled type and
                // rebuilds page 1 before anything is restored, No returns with the form untouched.
                if (System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, string.Format("Recalled json is for {0}\nDo you want to continue", j.RiskType), AssemblyInfo.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    _formMode = loader.RiskTypeFromName(j.RiskType);
                    Page1Load();
                }
                else
                {
                    return;
                }
            }

            // reason holds only the first failure, because every later step that could set it
            // either breaks out or is skipped once allOk is false.
            bool allOk = true;
            string reason = null;

            // The geography unit id is written before the reference overlay is checked, so it is
            // stored even if the restore fails below.
            if (_formMode == RiskType.RouteCost)
            {
                profilestr = "";
                if (j.GeographyUnitId != null)
                {
                    profilestr = j.GeographyUnitId;
                }
                _sis.SetProfileStr("riskMapping::RouteCostRisk::GeographyUnitId$", profilestr);
            }

            // Fills the reference overlay combo and tries to select the saved overlay;
            // SelectedIndex -1 afterwards means the overlay is not present, which blocks the
            // remaining mode and theme restores.
            GisLinkAddIn.Utils.PopulateOverlaysCombo(_sis, comboBoxSpatialReferenceOverlay, 2, j.ReferenceOverlay);
            if (comboBoxSpatialReferenceOverlay.SelectedIndex == -1)
            {
                allOk = false;
                reason = string.Format("Overlay '{0}' not available", j.ReferenceOverlay);
            }

            if (allOk)
            {
                if (j.NewOverlay)
                {
                    radioButtonResultsNewOverlay.Checked = true;
                }
                else
                {
                    // If the new-column option is disabled it is only unchecked here; no other
                    // results button is checked in its place.
                    if (radioButtonResultsNewColumn.Enabled)
                    {
                        radioButtonResultsNewColumn.Checked = true;
                    }
                    else
                    {
                        radioButtonResultsNewColumn.Checked = false;
                    }
                }

                switch (_formMode)
                {
                    case RiskType.AttributeRiskPlus:

                        // The overlay column's list must be populated before rows are added so
                        // that Overlay objects can be assigned as cell values.
                        PopulateDatagridOverlaysCombo(dataGridViewOverlays, 0, 0);
                        _dataPageInitialised = true;

                        // Each saved overlay row is matched by name against _overlays. Rows[r] is
                        // taken as the row just added, which holds only while the grid starts with
                        // no data rows.
                        for (int r = 0; r < j.DataOverlayAttributes.Count; r++)
                        {
                            Overlay oOverlay = overlayFromList(_overlays, j.DataOverlayAttributes[r].Overlay);
                            if (oOverlay != null)
                            {
                                dataGridViewOverlays.Rows.Add();
                                dataGridViewOverlays.Rows[r].Cells["Overlay"].Value = oOverlay;

                                // The attribute cell is bound to this overlay's schema columns,
                                // showing Description and using ThisObject as the value, so the
                                // SchemaColumn found below can be assigned to it directly.
                                DataGridViewComboBoxCell cboxCell = (DataGridViewComboBoxCell)dataGridViewOverlays.Rows[r].Cells["Attribute"];
                                cboxCell.DisplayMember = "Description";
                                cboxCell.ValueMember = "ThisObject";
                                cboxCell.DataSource = oOverlay.SchemaColumns;

                                // The saved property is matched on the column Description; a
                                // missing match stops the loop and leaves later overlay rows
                                // unrestored.
                                SchemaColumn oSC = schemaColFromList(oOverlay.SchemaColumns, j.DataOverlayAttributes[r].Property);
                                if (oSC != null)
                                {
                                    dataGridViewOverlays.Rows[r].Cells[2].Value = oSC;
                                }
                                else
                                {
                                    allOk = false;
                                    reason = string.Format("Property '{1}' not available on overlay {0}", j.DataOverlayAttributes[r].Overlay, j.DataOverlayAttributes[r].Property);

                                    break;
                                }
                            }
                            else
                            {
                                allOk = false;
                                reason = string.Format("Overlay '{0}' not available", j.DataOverlayAttributes[r].Overlay);

                                break;
                            }
                        }

                        /* datagrid - global attribute options */
                        checkBoxAttributeRiskPlusRelativeValues.Checked = j.ShowRelativeValuesColumn;

                        /* datagrid - item value tests */
                        dataGridViewItemDataTests.Rows.Clear();

                        // Item tests are restored only if every overlay row resolved. Each saved
                        // row must have one value per grid column; for example, a 4-value row
                        // against a 3-column grid stops with "requires 3 attribute(s)", the count
                        // excluding the final column.
                        if (allOk)
                        {
                            int cFields = dataGridViewItemDataTests.ColumnCount;
                            for (int r = 0; r < j.ItemTests.Count; r++)
                            {
                                if (j.ItemTests[r].Values.Count() == cFields)
                                {
                                    dataGridViewItemDataTests.Rows.Add();
                                    for (int c = 0; c < j.ItemTests[r].Values.Count(); c++)
                                    {
                                        // Blank values are skipped, so cells saved as "" stay
                                        // empty.
                                        if (!string.IsNullOrWhiteSpace(j.ItemTests[r].Values[c]))
                                        {
                                            // A combobox cell only accepts values present in its
                                            // column's Items, so the saved text is added there
                                            // first; the last column is skipped.
                                            if (c < cFields - 1) //stop adding values to empty combobox
                                            {
                                                DataGridViewComboBoxColumn cboxColumn = (DataGridViewComboBoxColumn)dataGridViewItemDataTests.Columns[c];
                                                if (!cboxColumn.Items.Contains(j.ItemTests[r].Values[c]))
                                                {
                                                    cboxColumn.Items.Add(j.ItemTests[r].Values[c]);
                                                }
                                            }
                                            // Again relies on row r being the row added just
                                            // above, which holds because the grid was cleared
                                            // before this loop.
                                            dataGridViewItemDataTests.Rows[r].Cells[c].Value = j.ItemTests[r].Values[c];
                                        }
                                    }
                                }
                                else
                                {
                                    allOk = false;
                                    reason = string.Format("Recalled item data test requires {0} attribute(s)", j.ItemTests[r].Values.Count() - 1);

                                    break;
                                }
                            }
                        }

                        break;

                    case RiskType.AttributeRisk:

                        // The attribute risk settings go into the profile first, because the
                        // overlay combo below takes its selection from the overlay name just
                        // written.
                        _sis.SetProfileStr("riskMapping::AttributeRisk::DataOverlayName$", j.DataOverlay);
                        _sis.SetProfileStr("riskMapping::AttributeRisk::DataSchemaColumn$", j.DataAttribute1);
                        // Missing second and third attributes are stored as "" so any earlier
                        // selection in the profile is cleared.
                        if (j.DataAttribute2 == null)
                        {
                            _sis.SetProfileStr("riskMapping::AttributeRisk::DataSchemaColumn2$", "");
                        }
                        else
                        {
                            _sis.SetProfileStr("riskMapping::AttributeRisk::DataSchemaColumn2$", j.DataAttribute2);
                        }
                        if (j.DataAttribute3 == null)
                        {
                            _sis.SetProfileStr("riskMapping::AttributeRisk::DataSchemaColumn3$", "");
                        }
                        else
                        {
                            _sis.SetProfileStr("riskMapping::AttributeRisk::DataSchemaColumn3$", j.DataAttribute3);
                        }


                        GisLinkAddIn.Utils.PopulateOverlaysCombo(_sis, comboBoxAttributeRiskOverlay, 0, _sis.GetProfileStr("riskMapping::AttributeRisk::DataOverlayName$", ""));

                        checkBoxAttributeRiskRelativeValues.Checked = j.ShowRelativeValuesColumn;

                        dataGridViewAttributeRisk.Rows.Clear();
                        // Unlike AttributeRiskPlus, rows are restored without checking how many
                        // values they carry. Only the first three cells get their values added to
                        // the column's Items list before assignment.
                        for (int r = 0; r < j.ItemTests.Count; r++)
                        {
                            dataGridViewAttributeRisk.Rows.Add();
                            for (int c = 0; c < j.ItemTests[r].Values.Count(); c++)
                            {
                                if (!string.IsNullOrWhiteSpace(j.ItemTests[r].Values[c]))
                                {
                                    if (c < 3) //only add grid items to first three cells
                                    {
                                        DataGridViewComboBoxColumn cboxColumn = (DataGridViewComboBoxColumn)dataGridViewAttributeRisk.Columns[c];
                                        if (!cboxColumn.Items.Contains(j.ItemTests[r].Values[c]))
                                        {
                                            cboxColumn.Items.Add(j.ItemTests[r].Values[c]);
                                        }
                                    }
                                    dataGridViewAttributeRisk.Rows[r].Cells[c].Value = j.ItemTests[r].Values[c];
                                }
                            }
                        }

                        break;

                    case RiskType.LifeRisk:

                        // Life risk settings are stored only in the profile, flags as "yes"/"no"
                        // and missing text as "". The controls on the data page are not touched
                        // here, apart from the calculation radio buttons below.
                        _sis.SetProfileStr("riskMapping::LifeRisk::DataOverlayName$", j.DataOverlay);

                        profilestr = "";
                        if (j.FatalitiesProperty != null)
                        {
                            profilestr = j.FatalitiesProperty;
                        }
                        _sis.SetProfileStr("riskMapping::LifeRisk::Fatalities$", profilestr);

                        profilestr = "no";
                        if (j.FatalitiesWeighted)
                        {
                            profilestr = "yes";
                        }
                        _sis.SetProfileStr("riskMapping::LifeRisk::UseFatalitiesWeight$", profilestr);

                        profilestr = "";
                        if (j.FatalitiesWeightBy != null)
                        {
                            profilestr = j.FatalitiesWeightBy;
                        }
                        _sis.SetProfileStr("riskMapping::LifeRisk::FatalitiesWeight$", profilestr);

                        profilestr = "";
                        if (j.CasualtiesProperty != null)
                        {
                            profilestr = j.CasualtiesProperty;
                        }
                        _sis.SetProfileStr("riskMapping::LifeRisk::Casualties$", profilestr);
                        
                        profilestr = "no";
                        if (j.CasualtiesWeighted)
                        {
                            profilestr = "yes";
                        }
                        _sis.SetProfileStr("riskMapping::LifeRisk::UseCasualtiesWeight$", profilestr);

                        profilestr = "";
                        if (j.CasualtiesWeightBy != null)
                        {
                            profilestr = j.CasualtiesWeightBy;
                        }
                        _sis.SetProfileStr("riskMapping::LifeRisk::CasualtiesWeight$", profilestr);

                        profilestr = "";
                        if (j.RescuesProperty != null)
                        {
                            profilestr = j.RescuesProperty;
                        }
                        _sis.SetProfileStr("riskMapping::LifeRisk::Rescues$", profilestr);

                        profilestr = "no";
                        if (j.RescuesWeighted)
                        {
                            profilestr = "yes";
                        }
                        _sis.SetProfileStr("riskMapping::LifeRisk::UseRescuesWeight$", profilestr);

                        profilestr = "";
                        if (j.RescuesWeightBy != null)
                        {
                            profilestr = j.RescuesWeightBy;
                        }
                        _sis.SetProfileStr("riskMapping::LifeRisk::RescuesWeight$", profilestr);

                        // The matching radio button is checked. An unknown or null Calculation
                        // matches no case and leaves the buttons as they are. Area and attribute
                        // choices also store their selection in the profile.
                        switch (j.Calculation)
                        {
                            case "Sum":
                                radioButtonLifeRiskCalculationSum.Checked = true;
                                break;
                            case "Area":
                                radioButtonLifeRiskCalculationArea.Checked = true;
                                profilestr = "";
                                if (j.CalculationArea != null)
                                {
                                    profilestr = j.CalculationArea;
                                }
                                _sis.SetProfileStr("riskMapping::LifeRisk::CalculationArea$", profilestr);
                                break;
                            case "Attribute":
                                radioButtonLifeRiskCalculationAttribute.Checked = true;
                                profilestr = "";
                                if (j.CalculationProperty != null)
                                {
                                    profilestr = j.CalculationProperty;
                                }
                                _sis.SetProfileStr("riskMapping::LifeRisk::CalculationAttribute$", profilestr);
                                break;
                            case "Standard deviation":
                                radioButtonLifeRiskCalculationStandardDeviation.Checked = true;
                                break;
                        }
                        break;

                    case RiskType.QuantityRisk:

                        // As for life risk, the overlay and calculation choice go to the profile
                        // and the radio buttons; "Count" needs no extra setting.
                        _sis.SetProfileStr("riskMapping::QuantityRisk::DataOverlayName$", j.DataOverlay);

                        switch (j.Calculation)
                        {
                            case "Count":
                                radioButtonQuantityRiskCount.Checked = true;
                                break;
                            case "Area":
                                radioButtonQuantityRiskArea.Checked = true;
                                profilestr = "";
                                if (j.CalculationArea != null)
                                {
                                    profilestr = j.CalculationArea;
                                }
                                _sis.SetProfileStr("riskMapping::QuantityRisk::CalculationArea$", profilestr);
                                break;
                            case "Attribute":
                                radioButtonQuantityRiskAttribute.Checked = true;
                                profilestr = "";
                                if (j.CalculationProperty != null)
                                {
                                    profilestr = j.CalculationProperty;
                                }
                                _sis.SetProfileStr("riskMapping::QuantityRisk::CalculationAttribute$", profilestr);
                                break;
                        }
                        break;

                    case RiskType.LinkRelatedRisk:

                        // Overlay name and snap distance are written as-is, even when null.
                        _sis.SetProfileStr("riskMapping::LinkRelatedRisk::DataOverlayName$", j.DataOverlay);

                        _sis.SetProfileStr("riskMapping::LinkRelatedRisk::MaximumSnapDistance$", j.SnapDistance);

                        checkBoxLinkRelatedDensityReport.Checked = j.DensityReport;
                        // Density settings are written only when the report is enabled, mirroring
                        // createJson; a null subclass becomes "".
                        if (checkBoxLinkRelatedDensityReport.Checked)
                        {
                            _sis.SetProfileStr("riskMapping::LinkRelatedRisk::Density::Unit$", j.DensityUnit);
                            _sis.SetProfileStr("riskMapping::LinkRelatedRisk::Density::Class$", j.DensityClass);

                            profilestr = "";
                            if (j.DensitySubClass != null)
                            {
                                profilestr = j.DensitySubClass;
                            }
                            _sis.SetProfileStr("riskMapping::LinkRelatedRisk::Density::SubClass$", profilestr);
                        }

                        break;

                    case RiskType.RouteCost:

                        // Route cost settings go into the profile, with missing ids and penalties
                        // stored as "" so stale values are cleared.
                        _sis.SetProfileStr("riskMapping::RouteCostRisk::FromPointsOverlayName$", j.DataOverlay);

                        profilestr = "";
                        if (j.DataId != null)
                        {
                            profilestr = j.DataId;
                        }
                        _sis.SetProfileStr("riskMapping::RouteCostRisk::FromPointId$", profilestr);

                        profilestr = "";
                        if (j.PenaltyStart != null)
                        {
                            profilestr = j.PenaltyStart;
                        }
                        _sis.SetProfileStr("riskMapping::RouteCostRisk::JourneyPenaltyStart$", profilestr);

                        profilestr = "";
                        if (j.PenaltyEnd != null)
                        {
                            profilestr = j.PenaltyEnd;
                        }
                        _sis.SetProfileStr("riskMapping::RouteCostRisk::JourneyPenaltyEnd$", profilestr);

                        _sis.SetProfileStr("riskMapping::RouteCostRisk::MaximumSnapDistance$", j.SnapDistance);

                        // A manual expression was saved with RoutingType "", which is written back
                        // unchanged along with the expression text.
                        _sis.SetProfileStr("riskMapping::RouteCostRisk::RoutingExpressionType$", j.RoutingType);
                        _sis.SetProfileStr("riskMapping::RouteCostRisk::RoutingExpression$", j.RoutingExpression);

                        checkBoxRoutecostCsvExport.Checked = j.CsvExport;
                        // The CSV file box is cleared when export is off so a previous path is not
                        // left behind.
                        if (j.CsvExport)
                        {
                            textBoxRouteCostCsvFile.Text = j.ExportFile;
                        }
                        else
                        {
                            textBoxRouteCostCsvFile.Text = "";
                        }

                        break;

                    default:
                        // allOk is left unchanged, so after this error the theme steps still run.
                        System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, "json recall not set up", AssemblyInfo.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                        break;

                }
            }

            /* theme page */
            if (allOk)
            {
                // The theme is matched by exact text; a missing theme stops the division lookup
                // and sets the failure reason.
                comboBoxThemes.SelectedIndex = comboBoxThemes.FindStringExact(j.ThemeName);
                if (comboBoxThemes.SelectedIndex == -1)
                {
                    allOk = false;
                    reason = string.Format("Theme '{0}' not available", j.ThemeName);
                }
            }
            if (allOk)
            {
                comboBoxDivisions.SelectedIndex = comboBoxDivisions.FindStringExact(j.ThemeDivision);
                if (comboBoxDivisions.SelectedIndex == -1)
                {
                    allOk = false;
                    reason = string.Format("Theme divisions '{0}' not available", j.ThemeDivision);
                }
            }
            // From here on settings are applied whether or not the restore succeeded.
            checkBoxIgnoreZeroValues.Checked = j.ThemeIgnoreZeroValues;

            // _limitDecimalPlaces is shared with createJson; the decimal count is written to the
            // profile only when limiting is on, leaving any earlier count otherwise.
            _limitDecimalPlaces = j.ThemeLimitDecimalPlaces;
            if (_limitDecimalPlaces)
            {
                _sis.SetProfileStr("riskMapping::Theme::LimitDecimalPlacesTo$", j.ThemeLimitDecimalPlacesTo.ToString());
            }

            profilestr = "no";
            if (j.ThemeBlankZeroValues)
            {
                profilestr = "yes";
            }
            _sis.SetProfileStr("riskMapping::Theme::BlankZeroValues$", profilestr);

            _sis.SetProfileStr("riskMapping::Theme::PenStyle$", j.ThemePenStyle);
            // Written with the current culture's number format, which double.Parse in createJson
            // reads back; for example, 1.5 round-trips as "1.5" on a culture using a point
            // separator.
            _sis.SetProfileStr("riskMapping::Theme::PenWidth$", j.ThemePenWidth.ToString());
            profilestr = "no";
            if (j.ThemePenFixedWidth)
            {
                profilestr = "yes";
            }
            _sis.SetProfileStr("riskMapping::Theme::PenFixedWidth$", profilestr);

            profilestr = "no";
            if (j.ThemeLabelRangesWithValues)
            {
                profilestr = "yes";
            }
            _sis.SetProfileStr("riskMapping::Theme::LabelRangesWithValues$", profilestr);

            // One summary message ends the recall: success asks the user to step through the
            // wizard, failure shows the first reason recorded.
            if (allOk)
            {
                System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, "json loaded. Step through wizard to verify settings", AssemblyInfo.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
            }
            else
            {
                System.Windows.Forms.MessageBox.Show(new Form() { TopMost = true }, string.Format("Failed to restore from json because:\n{0}", reason), AssemblyInfo.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Returns the first overlay whose Name equals overlayName exactly (case-sensitive), or
        /// null when none matches.
        /// </summary>
        private Overlay overlayFromList(List<Overlay> overlays, string overlayName)
        {
            Overlay result = null;

            foreach (Overlay o in overlays)
            {
                if (o.Name == overlayName)
                {
                    result = o;
                    break;
                }
            }

            return result;
        }

        /// <summary>
        /// Returns the first schema column whose Description equals columnDescription exactly, or
        /// null when none matches; loadJson treats null as the property being unavailable.
        /// </summary>
        private SchemaColumn schemaColFromList(List<SchemaColumn> schemaColumns, string columnDescription)
        {
            SchemaColumn result = null;

            foreach (SchemaColumn s in schemaColumns)
            {
                if (s.Description == columnDescription)
                {
                    result = s;
                    break;
                }

            }

            return result;
        }
        #endregion

        /// <summary>
        /// Releases the form's component container only on an explicit dispose, not during
        /// finalisation, then lets the base form release its own resources.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
