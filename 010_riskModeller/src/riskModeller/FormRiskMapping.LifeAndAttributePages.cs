/*
 * Drives three pages of the risk-mapping wizard: life risk, single-overlay attribute risk, and
 * multi-overlay attribute risk. On the life-risk page, choosing an overlay fills three
 * integer-attribute pickers and preselects the columns last saved in the profile. The calculation
 * radio buttons set _integeriseBands, and every change reruns one AllowNext check. On the
 * attribute-risk page, up to three chosen attributes each fill the dropdown values of one grid
 * column. On the multi-overlay page, each row of the overlays grid is paired with a test-grid
 * column at the same index, inserted before the last (relative-value) column. Each page's commit
 * handler validates the grid and can cancel the page change.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using AeroWizard;
using Talbenor.Routing;
using Talbenor.SIS.GisLink;
using Library = Talbenor.SIS.GisLink.Library;
using Talbenor.SIS.GisLink.Library;
using GisLinkAddIn;

namespace riskModeller
{
    public partial class FormRiskMapping : Form
    {
        #region WizardPageLifeRisk
        /// <summary>
        /// Never cancels the page change: it saves every choice under LifeRisk profile keys, with
        /// weights kept as raw text and checkbox states as yes/no. In weighted-sum mode it then
        /// works out _integeriseBands again.
        /// </summary>
        private void wizardPageLifeRisk_Commit(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {
            // save to registry as user preferences
            _sis.SetProfileStr("riskMapping::LifeRisk::DataOverlayName$", comboBoxLifeRiskOverlay.Text);
            _sis.SetProfileStr("riskMapping::LifeRisk::CalculationArea$", comboBoxLifeRiskCalculationArea.Text);
            _sis.SetProfileStr("riskMapping::LifeRisk::CalculationAttribute$", comboBoxLifeRiskCalculationAttribute.Text);
            _sis.SetProfileStr("riskMapping::LifeRisk::Fatalities$", comboBoxLifeRiskFatalities.Text);
            _sis.SetProfileStr("riskMapping::LifeRisk::Casualties$", comboBoxLifeRiskCasualties.Text);
            _sis.SetProfileStr("riskMapping::LifeRisk::Rescues$", comboBoxLifeRiskRescues.Text);
            _sis.SetProfileStr("riskMapping::LifeRisk::FatalitiesWeight$", textBoxLifeRiskFatalities.Text);
            _sis.SetProfileStr("riskMapping::LifeRisk::CasualtiesWeight$", textBoxLifeRiskCasualties.Text);
            _sis.SetProfileStr("riskMapping::LifeRisk::RescuesWeight$", textBoxLifeRiskRescues.Text);
            // One string is reused for all three flags, and every branch assigns it before it is
            // written.
            string useYN = null;
            if (checkBoxLifeRiskFatalities.Checked)
                useYN = "yes";
            else
                useYN = "no";
            _sis.SetProfileStr("riskMapping::LifeRisk::UseFatalitiesWeight$", useYN);
            if (checkBoxLifeRiskCasualties.Checked)
                useYN = "yes";
            else
                useYN = "no";
            _sis.SetProfileStr("riskMapping::LifeRisk::UseCasualtiesWeight$", useYN);
            if (checkBoxLifeRiskRescues.Checked)
                useYN = "yes";
            else
                useYN = "no";
            _sis.SetProfileStr("riskMapping::LifeRisk::UseRescuesWeight$", useYN);

            // Integer bands stay on only if every checked weight parses as an int. For example,
            // weights 2 and 3 keep it true, while 1.5 turns it off. Unchecked weights are ignored
            // whatever their text.
            if (radioButtonLifeRiskCalculationSum.Checked)
            {
                _integeriseBands = true;   // so want integer weights for weighted sum
                int val;
                if (checkBoxLifeRiskFatalities.Checked)
                    if (!int.TryParse(textBoxLifeRiskFatalities.Text, out val))
                    {
                        _integeriseBands = false;
                        // Returning early is harmless because the outcome is already false and
                        // nothing follows the checks.
                        return;
                    }
                if (checkBoxLifeRiskCasualties.Checked)
                    if (!int.TryParse(textBoxLifeRiskCasualties.Text, out val))
                    {
                        _integeriseBands = false;
                        return;
                    }
                if (checkBoxLifeRiskRescues.Checked)
                    if (!int.TryParse(textBoxLifeRiskRescues.Text, out val))
                        _integeriseBands = false;
            }
        }

        /// <summary>
        /// Rebuilds the three weight pickers whenever the overlay changes. With no overlay selected
        /// they are only emptied.
        /// </summary>
        private void comboBoxLifeRiskOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            // populate weights combo lists from the attribute list of the selected overlay
            if (comboBoxLifeRiskOverlay.SelectedIndex == -1)
            {
                comboBoxLifeRiskFatalities.Items.Clear();
                comboBoxLifeRiskCasualties.Items.Clear();
                comboBoxLifeRiskRescues.Items.Clear();
            }
            else
            {
                comboBoxLifeRiskFatalities.Items.Clear();
                comboBoxLifeRiskCasualties.Items.Clear();
                comboBoxLifeRiskRescues.Items.Clear();
                // Index 0 is a blank "not used" entry. That is why count starts at 1 and why
                // enablePageLifeRiskMoveNext treats only SelectedIndex > 0 as a chosen column.
                comboBoxLifeRiskFatalities.Items.Add("");
                comboBoxLifeRiskCasualties.Items.Add("");
                comboBoxLifeRiskRescues.Items.Add("");
                Overlay overlay = (Overlay)comboBoxLifeRiskOverlay.SelectedItem;
                int index = -1;
                int indey = -1;
                int indez = -1;
                int count = 1;
                // Preselection compares each column's Description with the saved text, falling
                // back to the default names given here.
                string fatalities = _sis.GetProfileStr("riskMapping::LifeRisk::Fatalities$", "NumberDeaths&");
                string casualties = _sis.GetProfileStr("riskMapping::LifeRisk::Casualties$", "NumberInjuries&");
                string rescues = _sis.GetProfileStr("riskMapping::LifeRisk::Rescues$", "NumberRescues&");

                foreach (SchemaColumn schemaCol in overlay.SchemaColumns)
                {
                    // Only integer-formula columns are offered, and each one goes into all three
                    // pickers, so their indices stay aligned. For example, with integer columns A,
                    // NumberDeaths& and B, the items are blank, A, NumberDeaths&, B, and index
                    // becomes 2.
                    if (Utils.IsIntProperty(schemaCol.Formula))
                    {
                        comboBoxLifeRiskFatalities.Items.Add(schemaCol);
                        if (schemaCol.Description == fatalities)
                            index = count;
                        comboBoxLifeRiskCasualties.Items.Add(schemaCol);
                        if (schemaCol.Description == casualties)
                            indey = count;
                        comboBoxLifeRiskRescues.Items.Add(schemaCol);
                        if (schemaCol.Description == rescues)
                            indez = count;
                        count++;
                    }
                }
                // With no match the picker keeps the -1 selection left by Clear, so nothing is
                // preselected.
                if (index != -1)
                    comboBoxLifeRiskFatalities.SelectedIndex = index;
                if (indey != -1)
                    comboBoxLifeRiskCasualties.SelectedIndex = indey;
                if (indez != -1)
                    comboBoxLifeRiskRescues.SelectedIndex = indez;
            }
            // Runs in both branches, so AllowNext also reflects the emptied pickers.
            enablePageLifeRiskMoveNext();
        }

        /// <summary>
        /// Starts from AllowNext false and sets it true only if three things hold: an overlay is
        /// chosen, at least one picker names a real column, and a calculation method is checked.
        /// Further checks can then turn it off again. A chosen, checked weight must parse as a
        /// double, so 1.5 passes here even though commit would then turn integer bands off. Area
        /// and attribute modes also need their own combo selected.
        /// </summary>
        private void enablePageLifeRiskMoveNext()
        {
            wizardPageLifeRisk.AllowNext = false;
            if (comboBoxLifeRiskOverlay.SelectedIndex != -1)
            {
                if (comboBoxLifeRiskFatalities.SelectedIndex > 0 || comboBoxLifeRiskCasualties.SelectedIndex > 0 || comboBoxLifeRiskRescues.SelectedIndex > 0)
                {
                    if (radioButtonLifeRiskCalculationSum.Checked || radioButtonLifeRiskCalculationArea.Checked || radioButtonLifeRiskCalculationAttribute.Checked || radioButtonLifeRiskCalculationStandardDeviation.Checked)
                    {
                        wizardPageLifeRisk.AllowNext = true;
                        double val = 0;
                        if (comboBoxLifeRiskFatalities.SelectedIndex > 0 && checkBoxLifeRiskFatalities.Checked)
                            if (!double.TryParse(textBoxLifeRiskFatalities.Text, out val))
                            {
                                // The warning is owned by a new topmost form and appears every
                                // time this method runs while the weight stays invalid.
                                Form f = new Form();
                                f.TopMost = true;
                                MessageBox.Show(f, "Fatalities weight is not valid", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                                wizardPageLifeRisk.AllowNext = false;
                            }
                        if (comboBoxLifeRiskCasualties.SelectedIndex > 0 && checkBoxLifeRiskCasualties.Checked)
                            if (!double.TryParse(textBoxLifeRiskCasualties.Text, out val))
                            {
                                Form f = new Form();
                                f.TopMost = true;
                                MessageBox.Show(f, "Casualties weight is not valid", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                                wizardPageLifeRisk.AllowNext = false;
                            }
                        if (comboBoxLifeRiskRescues.SelectedIndex > 0 && checkBoxLifeRiskRescues.Checked)
                            if (!double.TryParse(textBoxLifeRiskRescues.Text, out val))
                            {
                                Form f = new Form();
                                f.TopMost = true;
                                MessageBox.Show(f, "Rescues weight is not valid", AssemblyInfo.Title, MessageBoxButtons.OK,  MessageBoxIcon.Warning);
                                wizardPageLifeRisk.AllowNext = false;
                            }
                        if (radioButtonLifeRiskCalculationArea.Checked)
                            if (comboBoxLifeRiskCalculationArea.SelectedIndex == -1)
                                wizardPageLifeRisk.AllowNext = false;
                        if (radioButtonLifeRiskCalculationAttribute.Checked)
                            if (comboBoxLifeRiskCalculationAttribute.SelectedIndex == -1)
                                wizardPageLifeRisk.AllowNext = false;
                    }
                }
            }
        }

        /// <summary>
        /// Sum mode turns integer bands on provisionally, and commit narrows that down from the
        /// weights. It needs neither option combo, so both are disabled.
        /// </summary>
        private void radioButtonLifeRiskCalculationSum_CheckedChanged(object sender, EventArgs e)
        {
            _integeriseBands = true;
            comboBoxLifeRiskCalculationArea.Enabled = false;
            comboBoxLifeRiskCalculationAttribute.Enabled = false;
            enablePageLifeRiskMoveNext();
        }

        private void radioButtonLifeRiskCalculationArea_CheckedChanged(object sender, EventArgs e)
        {
            // Area mode enables only the area combo, which the AllowNext check then requires to
            // have a selection.
            _integeriseBands = false;
            comboBoxLifeRiskCalculationArea.Enabled = true;
            comboBoxLifeRiskCalculationAttribute.Enabled = false;
            enablePageLifeRiskMoveNext();
        }

        private void radioButtonLifeRiskCalculationAttribute_CheckedChanged(object sender, EventArgs e)
        {
            // Attribute mode enables only the attribute combo, which the AllowNext check then
            // requires.
            _integeriseBands = false;
            comboBoxLifeRiskCalculationArea.Enabled = false;
            comboBoxLifeRiskCalculationAttribute.Enabled = true;
            enablePageLifeRiskMoveNext();
        }

        private void radioButtonLifeRiskCalculationStandardDeviation_CheckedChanged(object sender, EventArgs e)
        {
            // Standard deviation needs neither combo, so both are disabled and only the weight
            // checks apply.
            _integeriseBands = false;
            comboBoxLifeRiskCalculationArea.Enabled = false;
            comboBoxLifeRiskCalculationAttribute.Enabled = false;
            enablePageLifeRiskMoveNext();
        }

        /// <summary>
        /// Picking an area or attribute can satisfy the requirement of the matching radio mode.
        /// </summary>
        private void comboBoxLifeRiskCalculationArea_SelectedIndexChanged(object sender, EventArgs e)
        {
            enablePageLifeRiskMoveNext();
        }

        private void comboBoxLifeRiskCalculationAttribute_SelectedIndexChanged(object sender, EventArgs e)
        {
            enablePageLifeRiskMoveNext();
        }

        /// <summary>
        /// Unchecking a weight disables its text box. Both the double check and the integer check
        /// on commit then skip that weight.
        /// </summary>
        private void checkBoxLifeRiskFatalities_CheckedChanged(object sender, EventArgs e)
        {
            textBoxLifeRiskFatalities.Enabled = checkBoxLifeRiskFatalities.Checked;
        }

        private void checkBoxLifeRiskCasualties_CheckedChanged(object sender, EventArgs e)
        {
            textBoxLifeRiskCasualties.Enabled = checkBoxLifeRiskCasualties.Checked;
        }

        private void checkBoxLifeRiskRescues_CheckedChanged(object sender, EventArgs e)
        {
            textBoxLifeRiskRescues.Enabled = checkBoxLifeRiskRescues.Checked;
        }
        #endregion

        #region WizardPageAttributeRisk
        /// <summary>
        /// Shown on entry to the page. It calls DeleteNewOutputOverlay and then recomputes
        /// AllowNext from whatever selections remain.
        /// </summary>
        private void wizardPageAttributeRisk_Initialize(object sender, WizardPageInitEventArgs e)
        {
            wizardControl1.Title = "Select data overlay";
            DeleteNewOutputOverlay();
            enablePageAttributeRiskMoveNext();
        }

        private void wizardPageAttributeRisk_Commit(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {
            // The last grid row is not counted, so a grid holding only that row is reported as
            // having no committed rows and the page stays put.
            if (dataGridViewAttributeRisk.RowCount - 1 == 0)
            {
                Form f = new Form();
                f.TopMost = true;
                MessageBox.Show(f, "Grid does not contain any committed rows", AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                e.Cancel = true;
            }
            else
            {
                // save to registry as user preferences
                _sis.SetProfileStr("riskMapping::AttributeRisk::DataOverlayName$", comboBoxAttributeRiskOverlay.Text);
                _sis.SetProfileStr("riskMapping::AttributeRisk::DataSchemaColumn$", comboBoxAttributeRiskAttribute.Text);
                _sis.SetProfileStr("riskMapping::AttributeRisk::DataSchemaColumn2$", comboBoxAttributeRiskAttribute2.Text);
                _sis.SetProfileStr("riskMapping::AttributeRisk::DataSchemaColumn3$", comboBoxAttributeRiskAttribute3.Text);

                // The profile is saved before this check, so choices persist even when the commit
                // is cancelled. An empty or whitespace formula blocks the commit, and the
                // relative-values hint is added only when that option is on.
                if (string.IsNullOrWhiteSpace(attributeRiskFormula()))
                {
                    StringBuilder messageBoxCS = new StringBuilder("Grid does not contain sufficient information to define a calculation");
                    if (checkBoxAttributeRiskRelativeValues.Checked)
                    {
                        messageBoxCS.Append("\nAre relative values set?");
                    }
                    Form f = new Form();
                    f.TopMost = true;
                    MessageBox.Show(f, messageBoxCS.ToString(), AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    e.Cancel = true;
                }
                else
                {
                    // The grid's last column holds the relative values. The scan stops at the
                    // first committed row whose value is null or does not parse as a double.
                    if (checkBoxAttributeRiskRelativeValues.Checked)
                    {
                        int rowend = dataGridViewAttributeRisk.RowCount - 1;
                        bool testrel = true;
                        double d;
                        for (int row = 0; row < rowend; row++)
                        {
                            if (dataGridViewAttributeRisk.Rows[row].Cells[dataGridViewAttributeRisk.ColumnCount - 1].Value != null)
                            {
                                if (!double.TryParse(dataGridViewAttributeRisk.Rows[row].Cells[dataGridViewAttributeRisk.ColumnCount - 1].Value.ToString(), out d))
                                {
                                    testrel = false;
                                    break;
                                }
                            }
                            else
                            {
                                testrel = false;
                                break;
                            }
                        }
                        // Unlike the other failures here, this one lets the user continue: only a
                        // No answer cancels the page change.
                        if (!testrel)
                        {
                            Form f = new Form();
                            f.TopMost = true;
                            if (MessageBox.Show(f, "Not all rows in the grid have valid relative values.\nDo you want to continue", AssemblyInfo.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                            {
                                e.Cancel = true;
                            }
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Requires an overlay, a main attribute and at least one grid row. RowCount here counts
        /// every row, while the commit handler leaves out the last one.
        /// </summary>
        private void enablePageAttributeRiskMoveNext()
        {
            wizardPageAttributeRisk.AllowNext = false;
            if (comboBoxAttributeRiskOverlay.SelectedIndex != -1)
                if (comboBoxAttributeRiskAttribute.SelectedIndex != -1)
                {
                    if (dataGridViewAttributeRisk.RowCount > 0)
                    {
                        wizardPageAttributeRisk.AllowNext = true;
                    }
                }
        }

        /// <summary>
        /// Any overlay change resets the page: attribute lists, grid rows, and the dropdown items
        /// and headers of every value column. The last column, which holds relative values, is
        /// skipped.
        /// </summary>
        private void comboBoxAttributeRiskOverlay_SelectedIndexChanged(object sender, EventArgs e)
        {
            comboBoxAttributeRiskAttribute.Items.Clear();
            comboBoxAttributeRiskAttribute2.Items.Clear();
            comboBoxAttributeRiskAttribute3.Items.Clear();
            // Only the second and third attributes get a blank first entry, because they are
            // optional. The main attribute has none.
            comboBoxAttributeRiskAttribute2.Items.Add("");
            comboBoxAttributeRiskAttribute3.Items.Add("");
            dataGridViewAttributeRisk.Rows.Clear();
            for (int i = 0; i < dataGridViewAttributeRisk.Columns.Count - 1; i++)
            {
                // Headers return to defaults: column 0 becomes Value, and later columns become
                // Value plus their 1-based number, so column 1 reads Value 2.
                if (i == 0)
                    dataGridViewAttributeRisk.Columns[i].HeaderText = "Value";
                else
                    dataGridViewAttributeRisk.Columns[i].HeaderText = string.Format("Value {0}", i + 1);
                ((DataGridViewComboBoxColumn)dataGridViewAttributeRisk.Columns[i]).Items.Clear();
            }
            if (comboBoxAttributeRiskOverlay.SelectedIndex != -1)
            {
                string att = _sis.GetProfileStr("riskMapping::AttributeRisk::DataSchemaColumn$", "");
                string att2 = _sis.GetProfileStr("riskMapping::AttributeRisk::DataSchemaColumn2$", "");
                string att3 = _sis.GetProfileStr("riskMapping::AttributeRisk::DataSchemaColumn3$", "");
                int index = -1;
                int indey = -1;
                int indez = -1;
                Overlay overlay = (Overlay)comboBoxAttributeRiskOverlay.SelectedItem;
                // All schema columns are offered here, not just integer ones. Each index is read
                // after adding, so in lists 2 and 3 it is offset by the blank entry. For example,
                // a saved second attribute matching the first column gives indey 1.
                foreach (SchemaColumn schemaCol in overlay.SchemaColumns)
                {
                    comboBoxAttributeRiskAttribute.Items.Add(schemaCol);
                    comboBoxAttributeRiskAttribute2.Items.Add(schemaCol);
                    comboBoxAttributeRiskAttribute3.Items.Add(schemaCol);
                    if (schemaCol.Description == att)
                        index = comboBoxAttributeRiskAttribute.Items.Count - 1;
                    if (schemaCol.Description == att2)
                        indey = comboBoxAttributeRiskAttribute2.Items.Count - 1;
                    if (schemaCol.Description == att3)
                        indez = comboBoxAttributeRiskAttribute3.Items.Count - 1;
                }
                // Changing these selections runs the attribute handlers below, which rebuild the
                // matching grid columns.
                comboBoxAttributeRiskAttribute.SelectedIndex = index;
                comboBoxAttributeRiskAttribute.Enabled = true;
                comboBoxAttributeRiskAttribute2.SelectedIndex = indey;
                comboBoxAttributeRiskAttribute2.Enabled = true;
                comboBoxAttributeRiskAttribute3.SelectedIndex = indez;
                comboBoxAttributeRiskAttribute3.Enabled = true;
            }
            else
            {
                // Without an overlay the grid and the relative-values option are disabled as well.
                comboBoxAttributeRiskAttribute.Enabled = false;
                comboBoxAttributeRiskAttribute2.Enabled = false;
                comboBoxAttributeRiskAttribute3.Enabled = false;
                checkBoxAttributeRiskRelativeValues.Enabled = false;
                dataGridViewAttributeRisk.Enabled = false;
            }
            enablePageAttributeRiskMoveNext();
        }

        /// <summary>
        /// Only the main attribute affects AllowNext. The optional ones just rebuild their own grid
        /// column.
        /// </summary>
        private void comboBoxAttributeRiskAttribute_SelectedIndexChanged(object sender, EventArgs e)
        {
            setUpDgvCombo(comboBoxAttributeRiskAttribute, 0);
            enablePageAttributeRiskMoveNext();
        }

        private void comboBoxAttributeRiskAttribute2_SelectedIndexChanged(object sender, EventArgs e)
        {
            setUpDgvCombo(comboBoxAttributeRiskAttribute2, 1);
        }
        private void comboBoxAttributeRiskAttribute3_SelectedIndexChanged(object sender, EventArgs e)
        {
            setUpDgvCombo(comboBoxAttributeRiskAttribute3, 2);
        }
        /// <summary>
        /// Fills grid column dgColno with the values of the attribute chosen in cbAttribute. The
        /// exceeded flag is reset first and checked after setupDgvComboValues, so the notice refers
        /// only to this call.
        /// </summary>
        private void setUpDgvCombo(ComboBox cbAttribute, int dgColno)
        {
            _numDgColumnComboRowsExceeded = false;
            int minSel;
            // The main attribute defines the rows, so changing it clears them all. Any selection
            // counts, hence minSel -1.
            if (dgColno == 0)
            {
                dataGridViewAttributeRisk.Rows.Clear();
                minSel = -1;
            }
            else
            {
                // An optional attribute clears only its own column in each row. minSel 0 treats
                // the blank entry as "not used".
                foreach (DataGridViewRow row in dataGridViewAttributeRisk.Rows)
                {
                    row.Cells[dgColno].Value = null;
                }
                minSel = 0;
            }
            DataGridViewComboBoxColumn cbColumn = (DataGridViewComboBoxColumn)dataGridViewAttributeRisk.Columns[dgColno];
            cbColumn.Items.Clear();
            // For example, choosing the blank entry of the third combo (index 0) hides grid column
            // 2. Losing the main attribute instead disables the whole grid and the relative-values
            // option.
            if (cbAttribute.SelectedIndex > minSel)
            {
                dataGridViewAttributeRisk.Columns[dgColno].Visible = true;
                if (dgColno == 0)
                {
                    checkBoxAttributeRiskRelativeValues.Enabled = true;
                    dataGridViewAttributeRisk.Enabled = true;
                }
                dataGridViewAttributeRisk.Columns[dgColno].HeaderText = cbAttribute.Text;
                Overlay overlay = (Overlay)comboBoxAttributeRiskOverlay.SelectedItem;
                SchemaColumn schemaCol = (SchemaColumn)cbAttribute.SelectedItem;
                setupDgvComboValues(cbColumn, overlay, schemaCol);
            }
            else
            {
                if (dgColno == 0)
                {
                    checkBoxAttributeRiskRelativeValues.Enabled = false;
                    dataGridViewAttributeRisk.Enabled = false;
                }
                else
                    dataGridViewAttributeRisk.Columns[dgColno].Visible = false;
            }
            if (_numDgColumnComboRowsExceeded)
            {
                Form f = new Form();
                f.TopMost = true;
                MessageBox.Show(f, string.Format("Only the first {0} values found are shown for {1}", _numDgColumnComboRows, cbAttribute.Text), AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Switches the cell editor to an editable DropDown, so the user can type a value that is
        /// not in the list. CellValidating then adds that value to the column's items. Errors are
        /// ignored.
        /// </summary>
        private void dataGridViewAttributeRisk_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                if (e.Control.GetType().ToString().Contains("ComboBox"))
                {
                    ((ComboBox)e.Control).DropDownStyle = ComboBoxStyle.DropDown;
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// A typed value missing from the column's items is added first, so the value written to
        /// the cell is always one of those items.
        /// </summary>
        private void dataGridViewAttributeRisk_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // only relevant to the value columns, not the relative value column
            try
            {
                if (e.ColumnIndex < dataGridViewAttributeRisk.Columns.Count - 1)
                {
                    DataGridViewComboBoxColumn cb = (DataGridViewComboBoxColumn)dataGridViewAttributeRisk.Columns[e.ColumnIndex];
                    if (cb.Items.Contains(e.FormattedValue))
                    {
                        dataGridViewAttributeRisk.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = e.FormattedValue;
                    }
                    else
                    {
                        cb.Items.Add(e.FormattedValue);
                        dataGridViewAttributeRisk.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = e.FormattedValue;
                    }
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// The last grid column, holding relative values, is shown only while its checkbox is
        /// checked.
        /// </summary>
        private void checkBoxAttributeRiskRelativeValues_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                dataGridViewAttributeRisk.Columns[dataGridViewAttributeRisk.Columns.Count - 1].Visible = checkBoxAttributeRiskRelativeValues.Checked;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Handling DataError with an empty body stops the grid from showing its default error
        /// dialog.
        /// </summary>
        private void dataGridViewAttributeRisk_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }
        #endregion

        #region WizardPageAttributeRiskPlus
        /// <summary>
        /// The overlays dropdown is filled only the first time, so rows already entered survive
        /// leaving and returning to the page. minStatus 0 admits overlays of any non-negative
        /// status.
        /// </summary>
        private void wizardPageAttributeRiskPlus_Initialize(object sender, AeroWizard.WizardPageInitEventArgs e)
        {
            wizardControl1.Title = "Select attributes";
            if (!_dataPageInitialised)
            {
                PopulateDatagridOverlaysCombo(dataGridViewOverlays, 0, 0);
                _dataPageInitialised = true;
            }
            DeleteNewOutputOverlay();
            enablePageAttributeRiskPlusMoveNext();
        }

        /// <summary>
        /// Blocks leaving the page while validateItemData reports a problem, and shows its message.
        /// </summary>
        private void wizardPageAttributeRiskPlus_Commit(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {
            string err;
            if (!validateItemData(out err))
            {
                Form f = new Form();
                f.TopMost = true;
                MessageBox.Show(f, err, AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Checks only committed rows, leaving out the last row. When relative values are on, it
        /// first lists rows whose last cell is empty or not a number, as 1-based numbers such as
        /// "2, 5". Only if none fail does it check that each row's filled cells all come from one
        /// overlay.
        /// </summary>
        private bool validateItemData(out string errorMessage)
        {
            bool result = true;
            errorMessage = null;
            int rows = dataGridViewItemDataTests.RowCount - 1;
            if (rows > 0)
            {
                StringBuilder badRows = new StringBuilder();
                int rowCount = 0;
                if (checkBoxAttributeRiskPlusRelativeValues.Checked)
                {
                    for (int r = 0; r < rows; r++)
                    {
                        object v = dataGridViewItemDataTests.Rows[r].Cells[dataGridViewItemDataTests.ColumnCount - 1].Value;
                        if (v != null)
                        {
                            double rel;
                            if (!double.TryParse(dataGridViewItemDataTests.Rows[r].Cells[dataGridViewItemDataTests.ColumnCount - 1].Value.ToString(), out rel))
                            {
                                if (badRows.Length != 0)
                                    badRows.Append(", ");
                                badRows.AppendFormat("{0}", r + 1);
                                rowCount++;
                            }
                        }
                        else
                        {
                            if (badRows.Length != 0)
                                badRows.Append(", ");
                            badRows.AppendFormat("{0}", r + 1);
                            rowCount++;
                        }
                    }
                    if (rowCount != 0)
                    {
                        errorMessage = string.Format("Not all rows in the grid have valid relative values.\nCheck rows: {0}", badRows.ToString());
                        result = false;
                    }
                }
                if (rowCount == 0)
                {
                    badRows.Clear();
                    for (int r = 0; r < rows; r++)
                    {
                        int ind = -1;
                        // Test-grid column c is paired with overlays-grid row c, so the overlay
                        // for a cell is read from the row at the column's index. For example,
                        // values in columns 0 and 2 are bad if those two overlay rows have
                        // different OverlayNo.
                        for (int c = 0; c < dataGridViewItemDataTests.ColumnCount - 1; c++)
                        {
                            if (!string.IsNullOrWhiteSpace((string)dataGridViewItemDataTests.Rows[r].Cells[c].Value))
                            {
                                Overlay o = (Overlay)dataGridViewOverlays.Rows[c].Cells["Overlay"].Value;
                                if (ind == -1)
                                    ind = o.OverlayNo;
                                else
                                {
                                    if (ind != o.OverlayNo)
                                    {
                                        if (badRows.Length != 0)
                                            badRows.Append(", ");
                                        badRows.AppendFormat("{0}", r + 1);
                                        rowCount++;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                    if (rowCount > 0)
                    {
                        errorMessage = string.Format("Some rows reference more than one overlay.\nCheck rows: {0}", badRows.ToString());
                        result = false;
                    }
                }
            }
            else
            {
                errorMessage = "Grid does not contain any committed rows";
                result = false;
            }
            return result;
        }

        /// <summary>
        /// Sets AllowNext from the row count of the item-data grid alone. The detailed checks are
        /// left to validateItemData on commit.
        /// </summary>
        private void enablePageAttributeRiskPlusMoveNext()
        {
            wizardPageAttributeRisk.AllowNext = false;
            if (dataGridViewItemDataTests.RowCount > 0)
                wizardPageAttributeRisk.AllowNext = true;
        }
        /// <summary>
        /// Reloads the overlay list and binds it to the Overlay combo column. The casts elsewhere
        /// then read each cell's Value as an Overlay.
        /// </summary>
        private void PopulateDatagridOverlaysCombo(DataGridView dg, int dgColno, int minStatus)
        {
            // remove all existing rows
            int numrows = dataGridViewOverlays.RowCount;
            // Each pass looks only at row 0 and removes it while its first cell holds a value, so
            // removal stops at the first row with an empty first cell.
            for (int r = 0; r < numrows; r++)
            {
                if (dataGridViewOverlays.Rows[0].Cells[0].Value != null)
                {
                    DataGridViewRow row = dataGridViewOverlays.Rows[0];
                    dataGridViewOverlays.Rows.Remove(row);
                }
            }
            if (_overlays != null)
                _overlays.Clear();
            _overlays = new List<Overlay>();
            // Reads the overlay count and keeps only overlays with a positive DatasetNo and a
            // Status of at least minStatus.
            int overlayCount = _sis.GetInt(Library.LibItem.Overlay, 0, "_nOverlay&");
            for (int n = 0; n < overlayCount; n++)
            {
                Overlay overlay = new Overlay(_sis, n);
                if (overlay.DatasetNo > 0 && overlay.Status >= minStatus)
                    _overlays.Add(overlay);
            }
            DataGridViewComboBoxColumn cbColumn = (DataGridViewComboBoxColumn)dg.Columns["Overlay"];
            cbColumn.DataPropertyName = "Overlay";
            cbColumn.DisplayMember = "Name";
            cbColumn.ValueMember = "ThisObject";
            cbColumn.DataSource = _overlays;
        }

        /// <summary>
        /// A change in the Overlay column (index 0) clears that row's Attribute and rebinds its
        /// dropdown to the new overlay's schema columns. A change in the Attribute column rebuilds
        /// the test column with the same index as the row.
        /// </summary>
        private void dataGridViewOverlays_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex != -1)
            {
                if (e.ColumnIndex == 0)
                {
                    DataGridViewComboBoxCell cb;
                    try
                    {
                        try
                        {
                            // Clearing the Attribute value first keeps a column from the previous
                            // overlay from staying selected against the new list.
                            dataGridViewOverlays.Rows[e.RowIndex].Cells["Attribute"].Value = null;
                        }
                        catch
                        {
                        }
                        cb = (DataGridViewComboBoxCell)dataGridViewOverlays.Rows[e.RowIndex].Cells["Attribute"];
                        cb.DisplayMember = "Description";
                        cb.ValueMember = "ThisObject";
                        Overlay o = (Overlay)dataGridViewOverlays.Rows[e.RowIndex].Cells["Overlay"].Value;
                        cb.DataSource = o.SchemaColumns;
                        setupAliases();
                    }
                    catch (Exception)
                    {
                    }
                }
                else if (dataGridViewOverlays.Columns[e.ColumnIndex].Name == "Attribute")
                {
                    setUpItemDataTestCombo(e.RowIndex);
                    setupAliases();
                    enablePageAttributeRiskPlusMoveNext();
                }
            }
        }
        /// <summary>
        /// Each new overlay row gets its own sorted combo column, inserted just before the
        /// relative-value column, which keeps column index equal to row index. The header stays ??
        /// until an attribute is chosen.
        /// </summary>
        private void dataGridViewOverlays_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            DataGridViewComboBoxColumn cb = new DataGridViewComboBoxColumn();
            cb.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            cb.Sorted = true;
            cb.Name = string.Format("Value{0}", e.RowIndex);
            cb.HeaderText = "??";
            // Mono leaves the new row out of a column insert while its current cell is on it, until
            // that edit ends.
            dataGridViewItemDataTests.CancelEdit();
            dataGridViewItemDataTests.Columns.Insert(dataGridViewItemDataTests.ColumnCount - 1, cb);
            setupAliases();
            enablePageAttributeRiskPlusMoveNext();
        }

        /// <summary>
        /// Keeps the column pairing intact when overlay rows are deleted, then refreshes the
        /// aliases and AllowNext. Errors are ignored.
        /// </summary>
        private void dataGridViewOverlays_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            try
            {
                // The column removed has the same index as the removed overlay row, which relies
                // on the one-to-one ordering set up when rows are added. A removed row without a
                // column of its own (the empty new row) leaves the relative-value column in place.
                if (e.RowIndex < dataGridViewItemDataTests.ColumnCount - 1)
                    dataGridViewItemDataTests.Columns.Remove(dataGridViewItemDataTests.Columns[e.RowIndex]);
                setupAliases();
                enablePageAttributeRiskPlusMoveNext();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// An empty handler here too, so binding errors in the overlays grid raise no dialog.
        /// </summary>
        private void dataGridViewOverlays_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }

        /// <summary>
        /// Rebuilds test column overlayGridRow after its row's attribute changes. It clears that
        /// column in every test row and empties its item list.
        /// </summary>
        private void setUpItemDataTestCombo(int overlayGridRow)
        {
            // get object selected
            string att = dataGridViewOverlays.Rows[overlayGridRow].Cells["Attribute"].Value.ToString();
            foreach (DataGridViewRow row in dataGridViewItemDataTests.Rows)
            {
                row.Cells[overlayGridRow].Value = null;
            }
            DataGridViewComboBoxColumn cbColumn = (DataGridViewComboBoxColumn)dataGridViewItemDataTests.Columns[overlayGridRow];
            cbColumn.Items.Clear();
            // With no attribute the column keeps its old header and an empty list.
            if (!string.IsNullOrWhiteSpace(att))
            {
                cbColumn.HeaderText = att;
                Overlay overlay = (Overlay)dataGridViewOverlays.Rows[overlayGridRow].Cells["Overlay"].Value;
                // When the row's overlay equals the one chosen as the spatial reference overlay,
                // the only choices are blank and _GeoValueText. Otherwise the attribute's values
                // are loaded.
                if (overlay.Equals((Overlay)comboBoxSpatialReferenceOverlay.SelectedItem))
                {
                    cbColumn.Items.Add("");
                    cbColumn.Items.Add(_GeoValueText);
                }
                else
                {
                    SchemaColumn schemaCol = (SchemaColumn)dataGridViewOverlays.Rows[overlayGridRow].Cells["Attribute"].Value;
                    setupDgvComboValues(cbColumn, overlay, schemaCol);
                }
            }
        }
        #endregion
    }
}
