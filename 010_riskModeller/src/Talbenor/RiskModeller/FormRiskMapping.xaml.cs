/*
 * Drives two pages of a wizard that map attribute values of GIS overlays to numeric risk values,
 * then builds fill formulas for internal overlays from those mappings. On the attribute page the
 * user picks an overlay and up to three of its schema columns. Each chosen column fills a grid
 * column with the distinct values found by scanning the overlay, and the choices are saved to and
 * restored from the desktop profile. On the source page, row i of dataOverlayGrid names the
 * overlay and attribute for column i of itemTestsGrid, whose last column holds the optional
 * numeric value. The mapping methods walk both grids to copy filtered source data into new
 * internal overlays and to write per-row formulas, plus a combined formula for columns of the risk
 * overlay chosen in overlayCombo.
 */
using AeroWizard;
using GisLinkAddIn;
using Talbenor.SIS.GisLink.Library;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Text;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.Linq;

namespace Talbenor.RiskModeller
{
    public partial class FormRiskMapping : Form
    {
        #region Explicit Wizard Add

        /// <summary>
        /// Confirm handler for the attribute page; setting e.Cancel keeps the wizard on the page.
        /// It rejects a grid with no rows beyond the last one, saves the four combo choices to the
        /// profile and requires a non-blank criteria filter. When noGoEnabledCheck is ticked it
        /// also checks that every row holds a number in the last column.
        /// </summary>
        private void ValidateAttributePage(object sender, WizardPageConfirmEventArgs e)
        {
            // perform some basic validation
            if (attributeGrid.RowCount - 1 == 0)
            {
                // A new TopMost form is passed as owner so the message box shows above other
                // windows.
                MessageBox.Show(new Form() { TopMost = true }, StringResources.GetString(1242257284), AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                e.Cancel = true;
                return;
            }

            // The choices are saved before any further check, so they survive even when the page
            // is cancelled. ReloadSchemaColumns reads the three column keys back with the same
            // resource ids to reselect the columns.
            desktop.SetProfileStr(StringResources.GetString(1242262462), attributeOverlayCombo2.Text);
            desktop.SetProfileStr(StringResources.GetString(1242257365), criteriaColumn1Combo.Text);
            desktop.SetProfileStr(StringResources.GetString(1242257376), criteriaColumn2Combo.Text);
            desktop.SetProfileStr(StringResources.GetString(1242257214), criteriaColumn3Combo.Text);

            int row;
            bool allValid;

            // BuildCriteriaFilter works from the current grid and combos. A blank result stops the
            // page, and the message gets extra text when noGoEnabledCheck is ticked.
            if (string.IsNullOrWhiteSpace(BuildCriteriaFilter()))
            {
                StringBuilder message = new StringBuilder(StringResources.GetString(1242257268));
                if (noGoEnabledCheck.Checked)
                {
                    message.Append(StringResources.GetString(1242257081));
                }
                MessageBox.Show(new Form() { TopMost = true }, message.ToString(), AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                e.Cancel = true;
                return;
            }

            // The last grid column holds the value each row maps to. An empty cell, or text that
            // double.TryParse rejects, marks the set invalid: "2.5" passes, "high" fails. Every
            // row is checked even after the first failure.
            if (noGoEnabledCheck.Checked)
            {
                int rowCount = attributeGrid.RowCount - 1;
                allValid = true;
                double value = 1;
                for (row = 0; row < rowCount; row++)
                {
                    if (attributeGrid.Rows[row].Cells[attributeGrid.ColumnCount - 1].Value != null)
                    {
                        if (!double.TryParse(attributeGrid.Rows[row].Cells[attributeGrid.ColumnCount - 1].Value.ToString(), out value))
                        {
                            allValid = false;
                        }
                    }
                    else
                    {
                        allValid = false;
                    }
                }
                if (!allValid)
                {
                    // The user may go on anyway. Answering No cancels the page change; Yes lets it
                    // through with the invalid values still in the grid.
                    e.Cancel = MessageBox.Show(new Form() { TopMost = true }, StringResources.GetString(1242257113), AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No;
                }
            }
        }

        #endregion
        #region Attribute Mapping Methods

        /// <summary>
        /// Next is enabled only when an overlay and a primary column are chosen and the grid has at
        /// least one row.
        /// </summary>
        private void UpdateAttributeNext()
        {
            // updates "Next>" button status
            attributeRiskPage.AllowNext = false;
            if (attributeOverlayCombo2.SelectedIndex != -1 && criteriaColumn1Combo.SelectedIndex != -1 && attributeGrid.RowCount > 0)
            {
                attributeRiskPage.AllowNext = true;
            }
        }

        // event handlers
        private void ReloadSchemaColumns(object sender, EventArgs e)
        {
            // attribute mapping table definition
            criteriaColumn1Combo.Items.Clear();
            criteriaColumn2Combo.Items.Clear();
            criteriaColumn3Combo.Items.Clear();
            // The secondary and tertiary combos get a blank first entry so that index 0 means no
            // column chosen. The primary combo has no blank entry, which is why
            // ApplyComboSelection counts index 0 as a real choice only for grid column 0.
            criteriaColumn2Combo.Items.Add(string.Empty);
            criteriaColumn3Combo.Items.Add(string.Empty);

            // attribute map table, clear rows and format headers
            attributeGrid.Rows.Clear();
            // Every grid column except the last (numeric) one is reset. Column 0 gets the resource
            // caption; the others get a format filled with the one-based position, so column 1 is
            // shown as 2. The item lists are emptied.
            for (int column = 0; column < attributeGrid.Columns.Count - 1; column++)
            {
                // format column headers
                if (column == 0)
                {
                    attributeGrid.Columns[column].HeaderText = StringResources.GetString(1242256906);
                }
                else
                {
                    attributeGrid.Columns[column].HeaderText = string.Format(StringResources.GetString(1242256958), column + 1);
                }
                ((DataGridViewComboBoxColumn)attributeGrid.Columns[column]).Items.Clear();
            }

            // assign attributes
            if (attributeOverlayCombo2.SelectedIndex != -1)
            {
                int primaryIndex, secondaryIndex, tertiaryIndex;
                // These are the column descriptions saved by ValidateAttributePage. A saved name
                // that matches no schema column leaves its index at -1, and assigning -1 leaves
                // that combo unselected.
                string primaryName = desktop.GetProfileStr(StringResources.GetString(1242257365), string.Empty);
                string secondaryName = desktop.GetProfileStr(StringResources.GetString(1242257376), string.Empty);
                string tertiaryName = desktop.GetProfileStr(StringResources.GetString(1242257214), string.Empty);
                primaryIndex = -1;
                secondaryIndex = -1;
                tertiaryIndex = -1;

                foreach (SchemaColumn schemaColumn in ((Overlay)attributeOverlayCombo2.SelectedItem).SchemaColumns)
                {
                    criteriaColumn1Combo.Items.Add(schemaColumn);
                    criteriaColumn2Combo.Items.Add(schemaColumn);
                    criteriaColumn3Combo.Items.Add(schemaColumn);
                    // Each index is taken from that combo's own count, so combos 2 and 3 are
                    // offset by one for their blank entry. For example, the third schema column is
                    // index 2 in combo 1 but index 3 in combos 2 and 3.
                    if (schemaColumn.Description == primaryName)
                    {
                        primaryIndex = criteriaColumn1Combo.Items.Count - 1;
                    }
                    if (schemaColumn.Description == secondaryName)
                    {
                        secondaryIndex = criteriaColumn2Combo.Items.Count - 1;
                    }
                    if (schemaColumn.Description == tertiaryName)
                    {
                        tertiaryIndex = criteriaColumn3Combo.Items.Count - 1;
                    }
                }

                criteriaColumn1Combo.SelectedIndex = primaryIndex;
                criteriaColumn1Combo.Enabled = true;
                criteriaColumn2Combo.SelectedIndex = secondaryIndex;
                criteriaColumn2Combo.Enabled = true;
                criteriaColumn3Combo.SelectedIndex = tertiaryIndex;
                criteriaColumn3Combo.Enabled = true;
            }
            else
            {
                // With no overlay chosen, the emptied combos, the checkbox and the grid are all
                // disabled, so no mapping can be entered.
                criteriaColumn1Combo.Enabled = false;
                criteriaColumn2Combo.Enabled = false;
                criteriaColumn3Combo.Enabled = false;
                noGoEnabledCheck.Enabled = false;
                attributeGrid.Enabled = false;
            }
            UpdateAttributeNext();
        }

        /// <summary>
        /// A primary column change rebuilds grid column 0 and rechecks Next, because only this
        /// column gates the page.
        /// </summary>
        private void OnPrimaryComboChanged(object sender, EventArgs e)
        {
            // attribute mapping table 
            ApplyComboSelection(criteriaColumn1Combo, 0);
            UpdateAttributeNext();
        }

        /// <summary>
        /// The secondary column only fills grid column 1. It is optional, so Next is not rechecked
        /// here; the tertiary handler does the same for column 2.
        /// </summary>
        private void OnSecondaryComboChanged(object sender, EventArgs e)
        {
            // attribute mapping table
            ApplyComboSelection(criteriaColumn2Combo, 1);
        }

        private void OnTertiaryComboChanged(object sender, EventArgs e)
        {
            // attribute mapping table
            ApplyComboSelection(criteriaColumn3Combo, 2);
        }

        /// <summary>
        /// Rebuilds grid column columnIndex from the schema column chosen in combo. A change to
        /// column 0 clears every row, while the other columns clear only their own cells. isDirty
        /// is reset here and set by PopulateColumnChoices when it stops at attributeThreshold, so
        /// the warning at the end reflects this call only.
        /// </summary>
        private void ApplyComboSelection(ComboBox combo, int columnIndex)
        {
            // attribute mapping table
            isDirty = false;
            int minIndex;
            DataGridViewComboBoxColumn column;
            
            // attribute mapping table 
            if (columnIndex == 0)
            {
                // attribute mapping table, clear rows on risk attribute change
                attributeGrid.Rows.Clear();
                // minIndex -1 lets any selection in combo 1 count. minIndex 0 makes the blank
                // first entry of combos 2 and 3 count as no choice.
                minIndex = -1;
            }
            else
            {
                // attribute mapping table, clear column cells
                foreach (DataGridViewRow row in attributeGrid.Rows)
                {
                    row.Cells[columnIndex].Value = null;
                }
                minIndex = 0;
            }
            // attribute mapping table, clear risk attribute list cells
            column = (DataGridViewComboBoxColumn)attributeGrid.Columns[columnIndex];
            column.Items.Clear();

            if (combo.SelectedIndex > minIndex) // attribute selected
            {
                // show mapping table column
                attributeGrid.Columns[columnIndex].Visible = true;
                // Only column 0 decides whether the grid and noGoEnabledCheck can be used. The
                // other columns are shown or hidden instead.
                if (columnIndex == 0)
                {
                    noGoEnabledCheck.Enabled = true;
                    attributeGrid.Enabled = true;
                }

                // set column header
                attributeGrid.Columns[columnIndex].HeaderText = combo.Text;
                Overlay overlay = (Overlay)attributeOverlayCombo2.SelectedItem;
                SchemaColumn schemaColumn = (SchemaColumn)combo.SelectedItem;
                // Fills the column's drop-down with distinct values of the chosen schema column,
                // read by scanning the selected overlay.
                PopulateColumnChoices(column, overlay, schemaColumn);
            }
            else // no attribute selected
            {
                if (columnIndex == 0)
                {
                    noGoEnabledCheck.Enabled = false;
                    attributeGrid.Enabled = false;
                }
                else
                {
                    attributeGrid.Columns[columnIndex].Visible = false;
                }
            }
            if (isDirty)
            {
                // Tells the user that the list for this column was cut off at attributeThreshold
                // values.
                MessageBox.Show(new Form() { TopMost = true }, string.Format(StringResources.GetString(1242256942), attributeThreshold, combo.Text), AppName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Lets the user type into grid combo cells. When the editing control's type name contains
        /// the resource text, its style is switched to DropDown, which accepts free text instead of
        /// list-only picks. Any exception is ignored and the control keeps its style.
        /// </summary>
        private void ForceDropDownEditing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                if (e.Control.GetType().ToString().Contains(StringResources.GetString(1242256998)))
                {
                    ((ComboBox)e.Control).DropDownStyle = ComboBoxStyle.DropDown;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// A combo cell accepts only values that are among its column's items. Typed text not yet
        /// listed is therefore added to the column's items before it is stored in the cell. The
        /// last, numeric column is skipped, and any exception leaves the cell as it was.
        /// </summary>
        private void AcceptTypedComboValue(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // event fired when editing
            try
            {
                if (e.ColumnIndex < attributeGrid.Columns.Count - 1)
                {
                    DataGridViewComboBoxColumn column = (DataGridViewComboBoxColumn)attributeGrid.Columns[e.ColumnIndex];
                    if (column.Items.Contains(e.FormattedValue))
                    {
                        attributeGrid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = e.FormattedValue;
                    }
                    else
                    {
                        column.Items.Add(e.FormattedValue);
                        attributeGrid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = e.FormattedValue;
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Shows the last grid column only while noGoEnabledCheck is ticked.
        /// </summary>
        private void ToggleLastColumnVisibility(object sender, EventArgs e)
        {
            try
            {
                attributeGrid.Columns[attributeGrid.Columns.Count - 1].Visible = noGoEnabledCheck.Checked;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Handling DataError with an empty body stops the grid from showing its default error
        /// dialog when a cell value is not among the combo items.
        /// </summary>
        private void IgnoreAttributeDataError(object sender, DataGridViewDataErrorEventArgs e)
        {

        }

        #endregion
        #region Source Mapping Methods

        /// <summary>
        /// The overlay list is loaded only on the first visit, guarded by attributeGridLoaded, so
        /// rows chosen earlier are kept when the user comes back. Source columns and the Next state
        /// are refreshed on every visit.
        /// </summary>
        private void InitialiseRiskPage(object sender, WizardPageInitEventArgs e)
        {
            // source mapping table
            if (!attributeGridLoaded)
            {
                // A minStatus of 0 admits any overlay whose status is zero or more.
                LoadOverlayRows(dataOverlayGrid, 0, 0);
                attributeGridLoaded = true;
            }

            ReloadSourceColumns();
            UpdateRiskPageNext();
        }

        /// <summary>
        /// When TryValidateRiskRows fails, shows its message and cancels the move to the next page.
        /// </summary>
        private void ValidateRiskPage(object sender, WizardPageConfirmEventArgs e)
        {
            // validation
            string message = null;
            if (!TryValidateRiskRows(out message))
            {
                MessageBox.Show(new Form() { TopMost = true }, message, AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Checks itemTestsGrid in two passes and leaves out its last row. First, if
        /// linkEnabledCheck is ticked, every row needs a number in the last column. Only if that
        /// pass has no failures does the second pass run: each row's filled cells must all come
        /// from one overlay. Failing rows are listed by one-based number, joined with a resource
        /// separator, inside a resource message. An empty grid gets the same message the attribute
        /// page uses.
        /// </summary>
        private bool TryValidateRiskRows(out string message)
        {
            // validates source mapping on moving to next page

            StringBuilder failedRows;
            int failures, row, ruleRow, column;
            bool valid = true;
            message = null;

            // get mapping table row count
            int rowCount = itemTestsGrid.RowCount - 1;

            if (rowCount > 0)
            {
                failedRows = new StringBuilder();
                failures = 0;

                int overlayNo; // risk attribute list index
                Overlay overlay; // risk dataset

                if (linkEnabledCheck.Checked) // virtual values
                {
                    // validate
                    for (row = 0; row < rowCount; row++) // process rows
                    {
                        // attribute value
                        if (itemTestsGrid.Rows[row].Cells[itemTestsGrid.ColumnCount - 1].Value != null)
                        {
                            // check virtual value
                            double value = 1;
                            if (!double.TryParse(itemTestsGrid.Rows[row].Cells[itemTestsGrid.ColumnCount - 1].Value.ToString(), out value))
                            {
                                if (failedRows.Length != 0)
                                {
                                    failedRows.Append(StringResources.GetString(1242257815));
                                }

                                failedRows.AppendFormat(StringResources.GetString(1242257822), row + 1);
                                failures = failures + 1;
                            } // virtual value check
                        }
                        else
                        {
                            if (failedRows.Length != 0)
                            {
                                failedRows.Append(StringResources.GetString(1242257815));
                            }

                            failedRows.AppendFormat(StringResources.GetString(1242257822), row + 1);
                            failures = failures + 1;
                        } // attribute value check
                    } // process rows

                    if (failures != 0)
                    {
                        message = string.Format(StringResources.GetString(1242257792), failedRows.ToString());
                        valid = false;
                    }
                }

                // failures is still zero when linkEnabledCheck is off, so the second pass runs in
                // that case. failedRows is cleared before reuse.
                if (failures == 0) // no virtual value failures
                {
                    failedRows.Clear();

                    // check ruleset assigned to a single dataset
                    for (ruleRow = 0; ruleRow < rowCount; ruleRow++) // process rows
                    {
                        overlayNo = -1;
                        // Cell column c is tied to row c of dataOverlayGrid. Example: a row has
                        // text in columns 0 and 2, whose dataOverlayGrid rows hold overlays
                        // numbered 3 and 5. That row fails at column 2, and the break ensures it
                        // is listed only once.
                        for (column = 0; column < itemTestsGrid.ColumnCount - 1; column++)
                        {
                            if (!string.IsNullOrWhiteSpace((string)itemTestsGrid.Rows[ruleRow].Cells[column].Value))
                            {
                                overlay = (Overlay)dataOverlayGrid.Rows[column].Cells[StringResources.GetString(1242266375)].Value;
                                if (overlayNo == -1)
                                {
                                    overlayNo = overlay.OverlayNo;
                                }
                                else if (overlayNo != overlay.OverlayNo) // assigned ruleset dataset index check fails
                                {
                                    if (failedRows.Length != 0)
                                    {
                                        failedRows.Append(StringResources.GetString(1242257815));
                                    }

                                    failedRows.AppendFormat(StringResources.GetString(1242257822), ruleRow + 1);
                                    failures = failures + 1;
                                    break;
                                }
                            }
                        }
                    } // process rows

                    if (failures > 0) // report failures
                    {
                        message = string.Format(StringResources.GetString(1242257909), failedRows.ToString());
                        valid = false;
                    }
                } // virtual value check
            }
            else
            {
                message = StringResources.GetString(1242257284);
                valid = false;
            } // row count check

            return valid;
        }

        /// <summary>
        /// Sets the same attributeRiskPage flag as UpdateAttributeNext, allowing Next once
        /// itemTestsGrid has any row.
        /// </summary>
        private void UpdateRiskPageNext()
        {
            // source mapping table
            // updates "Next>" button status
            attributeRiskPage.AllowNext = false;
            if (itemTestsGrid.RowCount > 0)
            {
                attributeRiskPage.AllowNext = true;
            }
        }

        /// <summary>
        /// Refills the overlay list and binds it to the overlay combo column of grid. Only overlays
        /// with a positive DatasetNo and a status of at least minStatus are listed.
        /// </summary>
        private void LoadOverlayRows(DataGridView grid, int columnIndex, int minStatus)
        {
            int overlayIndex, row;
            Overlay overlay;
            int rowCount, overlayCount;

            // clear dataset column list
            for (rowCount = dataOverlayGrid.RowCount, row = 0; row < rowCount; row++) // process rows
            {
                if (dataOverlayGrid.Rows[0].Cells[0].Value != null)
                {
                    DataGridViewRow firstRow = dataOverlayGrid.Rows[0];
                    dataOverlayGrid.Rows.Remove(firstRow);
                }
            }

            // fill dataset column list
            if (overlays != null)
            {
                // The old list is emptied before a new one replaces it, so anything still bound to
                // the old list sees no items.
                overlays.Clear();
            }

            overlays = new List<Overlay>();
            // get overlay count
            overlayCount = desktop.GetInt(4, 0, StringResources.GetString(1242266647));
            for (overlayIndex = 0; overlayIndex < overlayCount; overlayIndex++) // process overlays
            {
                // use the overlay
                overlay = new Overlay(desktop, overlayIndex);

                // exclude internal overlays
                if (overlay.DatasetNo > 0 && overlay.Status >= minStatus)
                {
                    overlays.Add(overlay);
                }
            }
            // DataSource is assigned last, after DisplayMember and ValueMember, so the items bind
            // using those members.
            DataGridViewComboBoxColumn overlayColumn = (DataGridViewComboBoxColumn)grid.Columns[StringResources.GetString(1242266375)];
            overlayColumn.DataPropertyName = StringResources.GetString(1242266375);
            overlayColumn.DisplayMember = StringResources.GetString(1242257716);
            overlayColumn.ValueMember = StringResources.GetString(1242257721);
            overlayColumn.DataSource = overlays;
        }

        /// <summary>
        /// Clicking the overlay cell of a row resets that row's attribute cell and binds it to the
        /// overlay's schema columns. Clicking the attribute cell rebuilds the matching
        /// itemTestsGrid column. Header clicks, which have row index -1, are ignored.
        /// </summary>
        private void OnOverlayCellClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex != -1) // not a header click
            {
                if (e.ColumnIndex == 0) // dataset
                {
                    try
                    {
                        // clear value for attribute column
                        try
                        {
                            // The old attribute is cleared first so a value from the previous
                            // overlay is not left against the new list.
                            dataOverlayGrid.Rows[e.RowIndex].Cells[StringResources.GetString(1242257704)].Value = null;
                        }
                        catch
                        {
                        }

                        // get attribute column
                        DataGridViewComboBoxCell attributeCell = (DataGridViewComboBoxCell)dataOverlayGrid.Rows[e.RowIndex].Cells[StringResources.GetString(1242257704)];

                        // assign risk attribute
                        attributeCell.DisplayMember = StringResources.GetString(1242257752);
                        attributeCell.ValueMember = StringResources.GetString(1242257721);
                        Overlay overlay = (Overlay)dataOverlayGrid.Rows[e.RowIndex].Cells[StringResources.GetString(1242266375)].Value;
                        // If the row has no overlay yet, overlay is null here. The resulting
                        // exception is caught and the cell stays unbound.
                        attributeCell.DataSource = overlay.SchemaColumns;

                        // refresh cursor list
                        RefreshOverlayLabels();
                    }
                    catch (Exception)
                    {
                    }
                }
                else if (dataOverlayGrid.Columns[e.ColumnIndex].Name == StringResources.GetString(1242257704))
                {
                    // assign risk attribute list
                    RefreshRiskColumnItems(e.RowIndex);
                    // refresh cursor list alias
                    RefreshOverlayLabels();
                    // updates source mapping button status
                    UpdateRiskPageNext();
                }
            }
        }

        /// <summary>
        /// Each added row gets one new sorted combo column in itemTestsGrid. It is inserted just
        /// before the last column, so the numeric column stays last and column i keeps matching row
        /// i. References and Next are then refreshed.
        /// </summary>
        private void AddRiskColumn(object sender, DataGridViewRowsAddedEventArgs e)
        {
            // event handler

            // source mapping table - add row column
            DataGridViewComboBoxColumn column = new DataGridViewComboBoxColumn();
            column.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            column.Sorted = true;
            column.Name = string.Format(StringResources.GetString(1242257738), e.RowIndex);
            column.HeaderText = StringResources.GetString(1242257787);
            itemTestsGrid.Columns.Insert(itemTestsGrid.ColumnCount - 1, column);

            // update risk attribute auto-fill
            RefreshOverlayLabels();
            UpdateRiskPageNext();
        }

        private void RemoveRiskColumn(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            // event handler

            // source mapping table - remove row column
            try
            {
                // Removes the column at the removed row's index, keeping rows and columns matched.
                // An out-of-range index raises an exception, which is ignored.
                itemTestsGrid.Columns.Remove(itemTestsGrid.Columns[e.RowIndex]);

                // update risk attribute auto-fill
                RefreshOverlayLabels();
                UpdateRiskPageNext();
            }
            catch (Exception)
            {
            }
        }

        private void IgnoreRiskDataError(object sender, DataGridViewDataErrorEventArgs e)
        {

        }

        /// <summary>
        /// Rebuilds itemTestsGrid column rowIndex after its row's attribute changes. It clears the
        /// column's cells and items, then, when an attribute is set, uses it as the header. If the
        /// row's overlay is the risk overlay in overlayCombo, the only choices are blank and
        /// defaultTitle, which BuildCombinedFormula looks for. Otherwise the distinct values of the
        /// attribute are listed.
        /// </summary>
        private void RefreshRiskColumnItems(int rowIndex)
        {
            // assign risk attribute list on dataset selection
            string header = Convert.ToString(dataOverlayGrid.Rows[rowIndex].Cells[StringResources.GetString(1242257704)].Value);

            // clear column rows
            foreach (DataGridViewRow row in itemTestsGrid.Rows)
            {
                row.Cells[rowIndex].Value = null;
            }
            DataGridViewComboBoxColumn column = (DataGridViewComboBoxColumn)itemTestsGrid.Columns[rowIndex];
            column.Items.Clear();

            if (!string.IsNullOrWhiteSpace(header))
            {
                // set column header and clear items
                column.HeaderText = header;

                // get dataset
                Overlay overlay = (Overlay)dataOverlayGrid.Rows[rowIndex].Cells[StringResources.GetString(1242266375)].Value;
                // For the risk overlay the return skips the overlay scan entirely.
                if (overlay.Equals((Overlay)overlayCombo.SelectedItem)) // same dataset
                {
                    column.Items.Add(string.Empty);
                    column.Items.Add(defaultTitle);
                    return;
                }

                // get formula from selected dataset column
                SchemaColumn schemaColumn = (SchemaColumn)dataOverlayGrid.Rows[rowIndex].Cells[StringResources.GetString(1242257704)].Value;
                PopulateColumnChoices(column, overlay, schemaColumn);
            }
        }

        /// <summary>
        /// Fills column with a blank entry followed by distinct trimmed values of
        /// schemaColumn.Formula across the overlay's items. A cursor overlay is scanned only inside
        /// a rectangle locus built from the display extent. An empty scan of the matching dataset
        /// class with status 0 is retried after opening data within the display extent. isDirty is
        /// set when the list is cut off at attributeThreshold.
        /// </summary>
        private void PopulateColumnChoices(DataGridViewComboBoxColumn column, Overlay overlay, SchemaColumn schemaColumn)
        {
            // assign attribute rows to risk attribute column

            // clear rows
            column.Items.Clear();
            column.Items.Add(string.Empty);

            // scan overlay dataset
            int index;
            string locusName = string.Empty;
            string[] values;
            int itemCount;
            double minX, minY, maxX, maxY, openMinX, openMinY, openMinZ, openMaxX, openMaxY, openMaxZ;

            if (overlay.IsCursorOverlay) // restrict scan to display extent
            {
                Cursor.Current = Cursors.WaitCursor;
                progressForm = new FormProgress(this, StringResources.GetString(1242257762));
                progressForm.Show();
                Application.DoEvents();

                // convert display extent to local coordinates
                double minZ, maxZ;
                // If the extent cannot be split, locusName stays empty and the scan covers the
                // whole overlay.
                if (Utils.SplitExtent(desktop, desktop.GetDisplayExtent(), out minX, out minY, out minZ, out maxX, out maxY, out maxZ))
                {
                    // create/update locus
                    desktop.CreateRectLocus(StringResources.GetString(1242257550), minX, minY, maxX, maxY);
                    desktop.ChangeLocusTestMode(StringResources.GetString(1242257550), 2, 2);
                    locusName = StringResources.GetString(1242257550);
                }
            }
            // itemCount is the number of items the scan put into the named list. That list is
            // emptied again once the values have been read.
            itemCount = desktop.ScanOverlay(StringResources.GetString(1242257595), overlay.OverlayNo, string.Empty, locusName);
            
            if (itemCount == 0 && overlay.DatasetClass == StringResources.GetString(1242257580) && overlay.Status == 0) // ensure map data loaded
            {
                // show progress dialog
                Cursor.Current = Cursors.WaitCursor;
                // Any dialog opened for a cursor overlay is closed before the loading dialog
                // replaces it.
                if (progressForm != null)
                {
                    progressForm.Close();
                }
                progressForm = new FormProgress(this, StringResources.GetString(1242257625));
                progressForm.Show();
                Application.DoEvents();

                // set auto-open
                desktop.SetInt(5, overlay.OverlayNo, StringResources.GetString(1242257663), 2);

                // convert display extent to local coordinates
                if (Utils.SplitExtent(desktop, desktop.GetDisplayExtent(), out openMinX, out openMinY, out openMinZ, out openMaxX, out openMaxY, out openMaxZ))
                {
                    desktop.EnsureOpenWithin(openMinX, openMinY, openMinZ, openMaxX, openMaxY, openMaxZ, desktop.GetFlt(4, 0, StringResources.GetString(1242257644)));
                }

                // clear auto-open and scan
                desktop.SetInt(5, overlay.OverlayNo, StringResources.GetString(1242257663), 0);
                itemCount = desktop.ScanOverlay(StringResources.GetString(1242257595), overlay.OverlayNo, string.Empty, locusName);

                // close progress dialog
                progressForm.Close();
                progressForm = null;
                Cursor.Current = Cursors.Default;
            }

            // check scan result
            if (itemCount > 0)
            {
                // get list values
                desktop.OpenListCursor(StringResources.GetString(1242257435), StringResources.GetString(1242257595), schemaColumn.Formula);
                string cursorValues = desktop.GetCursorValues(StringResources.GetString(1242257435), 0, 0, StringResources.GetString(1242257422), StringResources.GetString(1242257462));
                desktop.CloseCursor(StringResources.GetString(1242257435));
                desktop.EmptyList(StringResources.GetString(1242257595));
                values = cursorValues.Split('\t');

                // add row items, limit distinct values
                for (index = 0; index <= values.GetUpperBound(0); index++)
                {
                    // Entries equal to the resource text passed as the last argument of
                    // GetCursorValues are skipped. The others are trimmed, so values that differ
                    // only by surrounding spaces are merged.
                    if (values[index] != StringResources.GetString(1242257462))
                    {
                        try
                        {
                            if (!column.Items.Contains(values[index].Trim()))
                            {
                                // The blank first entry counts toward the limit. Example: with
                                // attributeThreshold 3 and values A, B, C, the list holds blank, A
                                // and B; C then sets isDirty and ends the loop.
                                if (column.Items.Count == attributeThreshold)
                                {
                                    isDirty = true;
                                    break;
                                }
                                column.Items.Add(values[index].Trim());
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }

            // clear locus
            if (locusName != string.Empty)
            {
                desktop.DeleteNolObject(Utils.NolNumber(desktop, desktop.GetStr(2, 0, StringResources.GetString(1242267422))), StringResources.GetString(1242267403), locusName);
            }

            // Closes whichever dialog is still open and restores the default cursor.
            if (progressForm != null)
            {
                progressForm.Close();
            }
            progressForm = null;
            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Shows the numeric last column of itemTestsGrid only while linkEnabledCheck is ticked.
        /// </summary>
        private void ToggleRiskNumericColumn(object sender, EventArgs e)
        {
            try
            {
                itemTestsGrid.Columns[itemTestsGrid.Columns.Count - 1].Visible = linkEnabledCheck.Checked;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Does the same as ForceDropDownEditing, but for itemTestsGrid.
        /// </summary>
        private void ForceRiskDropDownEditing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            try
            {
                if (e.Control.GetType().ToString().Contains(StringResources.GetString(1242256998)))
                {
                    ((ComboBox)e.Control).DropDownStyle = ComboBoxStyle.DropDown;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Adds typed text to a column's items as AcceptTypedComboValue does. The exception is
        /// columns whose overlay is the risk overlay in overlayCombo; they keep only blank and
        /// defaultTitle. A row with no overlay throws on Equals, and that exception is ignored.
        /// </summary>
        private void AcceptRiskTypedValue(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // event fired when editing
            try
            {
                if (e.ColumnIndex < itemTestsGrid.Columns.Count - 1 && !((Overlay)dataOverlayGrid.Rows[e.ColumnIndex].Cells[StringResources.GetString(1242266375)].Value).Equals((Overlay)overlayCombo.SelectedItem))
                {
                    DataGridViewComboBoxColumn column = (DataGridViewComboBoxColumn)itemTestsGrid.Columns[e.ColumnIndex];
                    if (column.Items.Contains(e.FormattedValue))
                    {
                        itemTestsGrid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = e.FormattedValue;
                    }
                    else
                    {
                        column.Items.Add(e.FormattedValue);
                        itemTestsGrid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = e.FormattedValue;
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// When more than one distinct overlay name is in use, each overlay row gets a reference
        /// cell. Rows sharing a name share a reference, made by Utils.ExcelColRef from the name's
        /// one-based position in first-seen order. With one or no named overlay, the references are
        /// cleared and the column is hidden. Column headers are rebuilt afterwards.
        /// </summary>
        private void RefreshOverlayLabels()
        {
            // update risk attribute auto-fill

            // get distinct overlay list
            List<string> overlayNames = new List<string>();
            foreach (DataGridViewRow row in dataOverlayGrid.Rows)
            {
                if (row.Cells[StringResources.GetString(1242266375)].Value != null)
                {
                    Overlay overlay = (Overlay)row.Cells[StringResources.GetString(1242266375)].Value;
                    if (!string.IsNullOrWhiteSpace(overlay.Name) && !overlayNames.Contains(overlay.Name))
                    {
                        overlayNames.Add(overlay.Name);
                    }
                }
            }

            if (overlayNames.Count > 1) // more than one source
            {
                foreach (DataGridViewRow row in dataOverlayGrid.Rows)
                {
                    if (row.Cells[StringResources.GetString(1242266375)].Value != null)
                    {
                        // generate new reference
                        Overlay overlay = (Overlay)row.Cells[StringResources.GetString(1242266375)].Value;
                        int nameIndex = overlayNames.IndexOf(overlay.Name);
                        row.Cells[StringResources.GetString(1242257467)].Value = Utils.ExcelColRef(nameIndex + 1);
                    }
                }
                // show references
                dataOverlayGrid.Columns[StringResources.GetString(1242257467)].Visible = true;
            }
            else // single source
            {
                // clear reference and hide column
                foreach (DataGridViewRow row in dataOverlayGrid.Rows)
                {
                    row.Cells[StringResources.GetString(1242257467)].Value = null;
                }
                dataOverlayGrid.Columns[StringResources.GetString(1242257467)].Visible = false;
            }

            // refresh cursor list alias
            UpdateRiskHeaders();
        }

        /// <summary>
        /// Each itemTestsGrid column header except the last is built from the matching
        /// dataOverlayGrid row: its reference plus a resource separator, then the attribute's
        /// description. When no attribute is chosen, a default caption is used instead of the
        /// description.
        /// </summary>
        private void UpdateRiskHeaders()
        {
            // refresh cursor list alias

            for (int column = 0; column < itemTestsGrid.ColumnCount - 1; column++) // cursor rows
            {
                // prefix
                string prefix = (string)dataOverlayGrid.Rows[column].Cells[StringResources.GetString(1242257467)].Value;
                if (!string.IsNullOrWhiteSpace(prefix))
                {
                    prefix = prefix + StringResources.GetString(1242257455);
                }

                // suffix
                string suffix = StringResources.GetString(1242257787);
                if (dataOverlayGrid.Rows[column].Cells[StringResources.GetString(1242257704)].Value != null)
                {
                    suffix = ((SchemaColumn)dataOverlayGrid.Rows[column].Cells[StringResources.GetString(1242257704)].Value).Description;
                }

                // set column header
                itemTestsGrid.Columns[column].HeaderText = prefix + suffix;
            }
        }

        #endregion
        #region Mapping Methods

        /// <summary>
        /// Works through each distinct source overlay that has an attribute set, other than the
        /// risk overlay. For each one it creates an internal overlay holding the source schema and
        /// the items selected by ApplyRiskFilter, then sets the fill formula from
        /// BuildOverlayFormula on the filtered list. riskOverlays and overlayNumbers get one entry
        /// per created overlay, in the same order. A formula error is reported and makes the result
        /// false, but the remaining overlays are still processed.
        /// </summary>
        private bool CollectOverlayRisks(out List<Overlay> sourceOverlays, out List<Overlay> riskOverlays, out List<int> overlayNumbers)
        {
            // source dataset mapped to a risk dataset
            int overlayNo;
            string listName;
            Overlay overlay;
            bool success = true;

            sourceOverlays = new List<Overlay>();
            riskOverlays = new List<Overlay>();
            overlayNumbers = new List<int>();

            // build source column dataset list
            foreach (DataGridViewRow row in dataOverlayGrid.Rows)
            {
                if (row.Cells[StringResources.GetString(1242266375)].Value != null && row.Cells[StringResources.GetString(1242257704)].Value != null)
                {
                    overlay = (Overlay)row.Cells[StringResources.GetString(1242266375)].Value;
                    if (!sourceOverlays.Contains(overlay) && !overlay.Equals((Overlay)overlayCombo.SelectedItem))
                    {
                        // only if not already in list and not the same as the risk dataset
                        sourceOverlays.Add(overlay);
                    }
                }
            }

            string overlayName;

            // generate rules 
            foreach (Overlay sourceOverlay in sourceOverlays)
            {
                // get selection list
                listName = ApplyRiskFilter(RiskType.AttributeRiskPlus, sourceOverlay);
                if (listName != null)
                {
                    // The current overlay count becomes the new overlay's number, one past the
                    // highest existing index.
                    overlayNo = desktop.GetInt(4, 0, StringResources.GetString(1242266647));
                    overlayName = string.Format(StringResources.GetString(1242257495), sourceOverlay.Name);
                    desktop.CreateInternalOverlay(overlayName, overlayNo);

                    // copy source schema
                    desktop.GetOverlaySchema(sourceOverlay.OverlayNo, StringResources.GetString(1242257479));
                    desktop.SetOverlaySchema(overlayNo, StringResources.GetString(1242257479));
                    desktop.DeleteNolObject(Utils.NolNumber(desktop, desktop.GetStr(2, 0, StringResources.GetString(1242267422))), StringResources.GetString(1242257535), StringResources.GetString(1242257479));

                    // copy source data
                    desktop.SetInt(4, 0, StringResources.GetString(1242257517), overlayNo);
                    desktop.CopyListItems(listName);

                    // save dataset
                    overlayNumbers.Add(overlayNo);
                    riskOverlays.Add(new Overlay(desktop, overlayNo));

                    // apply fill rule expressions
                    try
                    {
                        // BuildOverlayFormula is called twice, once to test for an empty result
                        // and once for the value. Both calls read the same grids.
                        if (BuildOverlayFormula(sourceOverlay) != string.Empty)
                        {
                            desktop.SetListFormula(listName, baseName + StringResources.GetString(1242262033), BuildOverlayFormula(sourceOverlay));
                        } 
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(new Form() { TopMost = true }, string.Format(StringResources.GetString(1242258309), sourceOverlay.Name, ex.Message), AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        success = false;
                    }
                    finally
                    {
                        // The selection list is emptied whether or not the formula was applied.
                        desktop.EmptyList(listName);
                    }
                }
            }
            return success;
        }

        /// <summary>
        /// Builds one formula from the itemTestsGrid rows, using only columns mapped to overlay.
        /// Each row with a valid value and at least one filled cell becomes a rule: a resource
        /// prefix, one condition per filled cell joined by a resource separator, and a formatted
        /// tail carrying the row's value. Rules follow in row order, then a '0' and one ')' per
        /// rule, so two rules end in "0))". With no rules the result is empty.
        /// </summary>
        private string BuildOverlayFormula(Overlay overlay)
        {
            // source mapped to the same risk dataset
            StringBuilder rule;
            List<int> columnIndexes;
            int index, column, row;
            string[] cellValues;
            int ruleCount;
            StringBuilder formula;
            int columnIndex;
            bool validValue, eligible, converted;
            SchemaColumn schemaColumn;
            int closing;
            string result = string.Empty;

            // check source column mapping to the same dataset
            columnIndexes = new List<int>();
            columnIndex = 0;
            // Collects the dataOverlayGrid row indexes whose overlay equals overlay and whose
            // attribute is set. Each index is also the itemTestsGrid column to read.
            foreach (DataGridViewRow sourceRow in dataOverlayGrid.Rows)
            {
                if (sourceRow.Cells[StringResources.GetString(1242266375)].Value != null && sourceRow.Cells[StringResources.GetString(1242257704)].Value != null && ((Overlay)sourceRow.Cells[StringResources.GetString(1242266375)].Value).Equals(overlay))
                {
                    // add column to source mapping
                    columnIndexes.Add(columnIndex);
                }
                columnIndex = columnIndex + 1;
            }

            // generate rules (check source references)
            int rowCount = itemTestsGrid.RowCount;
            if (rowCount > 0 && columnIndexes.Count > 0)
            {
                ruleCount = 0;
                formula = new StringBuilder();

                // build selection rule
                for (row = 0; row < rowCount; row++)
                {
                    validValue = true;
                    double riskValue = 1;

                    // check virtual value
                    if (linkEnabledCheck.Checked) // virtual values
                    {
                        if (itemTestsGrid.Rows[row].Cells[itemTestsGrid.ColumnCount - 1].Value != null)
                        {
                            if (!double.TryParse(itemTestsGrid.Rows[row].Cells[itemTestsGrid.ColumnCount - 1].Value.ToString(), out riskValue))
                            {
                                validValue = false;
                            }
                        }
                        else
                        {
                            validValue = false;
                        }
                    }

                    if (validValue) // valid virtual value
                    {
                        bool hasValue = false;
                        cellValues = new string[columnIndexes.Count];
                        for (index = 0; index < columnIndexes.Count; index++)
                        {
                            if (itemTestsGrid.Rows[row].Cells[columnIndexes[index]].Value != null)
                            {
                                // get value
                                string cellText = itemTestsGrid.Rows[row].Cells[columnIndexes[index]].Value.ToString();

                                if (!string.IsNullOrWhiteSpace(cellText))
                                {
                                    // found a non-empty cell
                                    cellValues[index] = cellText;
                                    hasValue = true;
                                }
                                else
                                {
                                    cellValues[index] = string.Empty;
                                }
                            }
                            else
                            {
                                cellValues[index] = string.Empty;
                            }/* cell value */
                        }

                        // A row whose mapped cells are all blank adds no rule.
                        if (hasValue)
                        {
                            // add a row
                            bool appendSeparator = false;
                            eligible = false;
                            converted = false;
                            rule = new StringBuilder(StringResources.GetString(1242258378));

                            for (column = 0; column < columnIndexes.Count; column++)
                            {
                                if (!string.IsNullOrWhiteSpace(cellValues[column]))
                                {
                                    schemaColumn = (SchemaColumn)dataOverlayGrid.Rows[columnIndexes[column]].Cells[StringResources.GetString(1242257704)].Value;
                                    if (appendSeparator)
                                    {
                                        rule.Append(StringResources.GetString(1242258431));
                                    }

                                    // There are four cases. If the formula is eligible and
                                    // converted, the condition from TryBuildCondition is used. If
                                    // it is eligible only, a literal comparison of the formula
                                    // with the quoted cell text is written, using the resource
                                    // operator when the regex matches the text and '=' otherwise.
                                    // If it is converted only, the condition is used. If neither,
                                    // nothing is appended for this cell, though the separator flag
                                    // is still set.
                                    eligible = IsEligibleFormula(schemaColumn.Formula);
                                    converted = TryBuildCondition(schemaColumn.Formula, cellValues[column], out string condition);
                                    if (eligible && converted)
                                    {
                                        rule.Append(condition);
                                    }
                                    else if (eligible)
                                    {
                                        rule.Append(StringResources.GetString(1242258403));
                                        rule.Append(schemaColumn.Formula);
                                        rule.Append(StringResources.GetString(1242258204));
                                        if (Regex.Matches(cellValues[column], StringResources.GetString(1242258183)).Count > 0)
                                        {
                                            rule.Append(StringResources.GetString(1242258187));
                                        }
                                        else
                                        {
                                            rule.Append('=');
                                        }
                                        rule.Append('\'');
                                        rule.Append(cellValues[column]);
                                        rule.Append('\'');
                                    }
                                    else if (converted)
                                    {
                                        rule.Append(condition);
                                    }
                                    appendSeparator = true;
                                }
                            }
                            // The row's value goes into the tail: 2.5 for a row whose last cell
                            // reads 2.5, or 1 when values are off.
                            rule.AppendFormat(StringResources.GetString(1242258238), riskValue);
                            formula.Append(rule.ToString());
                            ruleCount = ruleCount + 1;
                        }
                    }
                }

                formula.Append('0');
                for (closing = 0; closing < ruleCount; closing++)
                {
                    formula.Append(')');
                }

                if (ruleCount > 0)
                {
                    result = formula.ToString();
                }
            }

            return result;
        }

        /// <summary>
        /// Builds fill rules for columns mapped to the risk overlay in overlayCombo. In each row,
        /// every such cell set to defaultTitle yields a rule giving the row's value to that
        /// attribute, with resource text chosen by IsEligibleFormula. Rules within a row and across
        /// rows are joined with the same resource separator. After those comes one entry per
        /// overlay in unassignedOverlays, naming the overlay and baseName with its suffix. The
        /// result is empty when nothing applies.
        /// </summary>
        private string BuildCombinedFormula(List<Overlay> unassignedOverlays)
        {
            // fill rules for columns of the risk dataset and for unassigned datasets
            StringBuilder rule;
            StringBuilder formula = new StringBuilder();
            int row;
            List<int> columnIndexes = new List<int>();
            int index;
            SchemaColumn schemaColumn;
            int columnIndex;
            bool validValue;
            double riskValue;
            Overlay riskOverlay = (Overlay)overlayCombo.SelectedItem;

            // check source column mapping to the same dataset
            columnIndex = 0;
            foreach (DataGridViewRow sourceRow in dataOverlayGrid.Rows)
            {
                if (sourceRow.Cells[StringResources.GetString(1242266375)].Value != null && sourceRow.Cells[StringResources.GetString(1242257704)].Value != null && riskOverlay.Equals((Overlay)sourceRow.Cells[StringResources.GetString(1242266375)].Value))
                {
                    // add column to source mapping
                    columnIndexes.Add(columnIndex);
                }
                columnIndex = columnIndex + 1;
            }

            // generate rules 
            if (columnIndexes.Count > 0)
            {
                for (row = 0; row < itemTestsGrid.RowCount; row++)
                {
                    rule = new StringBuilder();
                    validValue = true;
                    // riskValue stays 1 when values are off. A row with a missing or non-numeric
                    // value leaves its rule empty.
                    riskValue = 1;
                    // fill rule

                    // check virtual value
                    if (linkEnabledCheck.Checked) // virtual values
                    {
                        if (itemTestsGrid.Rows[row].Cells[itemTestsGrid.ColumnCount - 1].Value != null)
                        {
                            if (!double.TryParse(itemTestsGrid.Rows[row].Cells[itemTestsGrid.ColumnCount - 1].Value.ToString(), out riskValue))
                            {
                                validValue = false;
                            }
                        }
                        else
                        {
                            validValue = false;
                        }
                    }

                    if (validValue) // valid virtual value
                    {
                        for (index = 0; index < columnIndexes.Count; index++)
                        {
                            // if the default entry is assigned to column in this row
                            if (itemTestsGrid.Rows[row].Cells[columnIndexes[index]].Value != null && itemTestsGrid.Rows[row].Cells[columnIndexes[index]].Value.ToString() == defaultTitle)
                            {
                                // add fill rule
                                schemaColumn = (SchemaColumn)dataOverlayGrid.Rows[columnIndexes[index]].Cells[StringResources.GetString(1242257704)].Value;
                                if (rule.Length > 0)
                                {
                                    rule.Append(StringResources.GetString(1242258210));
                                }

                                rule.AppendFormat(StringResources.GetString(1242258260), schemaColumn.Formula);
                                if (IsEligibleFormula(schemaColumn.Formula))
                                {
                                    rule.AppendFormat(StringResources.GetString(1242258254), schemaColumn.Formula, riskValue);
                                }
                                else
                                {
                                    rule.AppendFormat(StringResources.GetString(1242258279), schemaColumn.Formula, riskValue);
                                }
                                rule.Append(StringResources.GetString(1242258067));
                            }
                        }
                    }

                    // Rows with no matching cells add nothing, not even a separator.
                    if (rule.Length > 0)
                    {
                        if (formula.Length > 0)
                        {
                            formula.Append(StringResources.GetString(1242258210));
                        }
                        formula.Append(rule.ToString());
                    }
                } /* mapping table rows */
            } /* source mapping count */

            // unassigned datasets
            foreach (Overlay unassigned in unassignedOverlays)
            {
                // The separator is placed only between entries, never before the first.
                if (formula.Length > 0)
                {
                    formula.Append(StringResources.GetString(1242258210));
                }
                formula.AppendFormat(StringResources.GetString(1242258052), unassigned.Name, baseName + StringResources.GetString(1242262033));
            }
            return formula.ToString();
        }

        #endregion
    }
}
