/*
 * Shows a dialog that lists historic appliances from the database in a grid with a tick box per
 * row. The user ticks rows by hand, or uses a category and value filter with Apply and Clear to
 * tick or untick every matching row. The user also picks an appliance type, which is saved to the
 * desktop profile and restored on the next load. Every tick change goes through CountSelectedRows,
 * and OK is enabled only while at least one row is ticked and a type is chosen. The Get/Set
 * accessors keep each control's event handlers attached to whichever control the field holds.
 */
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DbSelect = Talbenor.WorkloadModeller.Database.Select;

namespace WorkloadModeller
{
    public class FormAddHistoricAppliances : Form
    {
        /// <summary>
        /// Desktop handle, used only to read and write the profile string that remembers the chosen
        /// appliance type.
        /// </summary>
        private Talbenor.SIS.GisLink.Library.Desktop desktop;
        /// <summary>
        /// Built on Load; gives the dual-staffed test for each row and the vehicle class names
        /// offered when the second filter category is chosen.
        /// </summary>
        private listOfVehicleClasses vehicleClasses;
        /// <summary>
        /// Loaded on Load and offered as filter values when the first filter category is chosen.
        /// </summary>
        private List<string> hutNames;
        private List<string> applianceTypeNames;
        private System.ComponentModel.IContainer components;
        private Button cancelButton;
        private Button okButton;
        private DataGridView applianceGrid;
        internal GroupBox filterGroup;
        private ComboBox typeCombo;
        internal DataGridViewTextBoxColumn labelColumn;
        internal DataGridViewTextBoxColumn keyColumn;
        internal DataGridViewTextBoxColumn valueColumn;
        private Button clearButton;
        private ComboBox valueCombo;
        private ComboBox categoryCombo;
        private Button applyButton;
        internal GroupBox typeGroup;
        internal DataGridViewCheckBoxColumn selectedColumn;
        internal DataGridViewTextBoxColumn nameColumn;
        internal DataGridViewTextBoxColumn idColumn;
        internal DataGridViewTextBoxColumn typeColumn;
        internal DataGridViewComboBoxColumn staffingColumn;
        internal DataGridViewTextBoxColumn categoryColumn;
        internal Label statusLabel;

        public FormAddHistoricAppliances(Desktop sisDesktop)
        {
            InitializeComponent();
            desktop = sisDesktop;
            // Replaces the control names that InitializeComponent assigned, using different string
            // keys.
            cancelButton.Name = EmbeddedStringLoader.GetString(942363890);
            okButton.Name = EmbeddedStringLoader.GetString(942363788);
            applianceGrid.Name = EmbeddedStringLoader.GetString(942363795);
            applyButton.Name = EmbeddedStringLoader.GetString(942363823);
            clearButton.Name = EmbeddedStringLoader.GetString(942363718);
            valueCombo.Name = EmbeddedStringLoader.GetString(942363743);
            categoryCombo.Name = EmbeddedStringLoader.GetString(942363767);
            typeCombo.Name = EmbeddedStringLoader.GetString(942363662);
        }

        private void FormAddHistoricAppliances_Load(object sender, EventArgs e)
        {
            // Keeps the dialog above other windows while it is open.
            TopMost = true;
            BringToFront();
            vehicleClasses = new listOfVehicleClasses();
            hutNames = ModellerUtilities.GetColumnValues(DbSelect.HUTGrid, null, null, false, 0);
            applianceTypeNames = ModellerUtilities.GetColumnValues(DbSelect.ApplianceTypeNames, null, null, false, 0);
            string selectedType;
            foreach (string typeName in applianceTypeNames)
            {
                GetTypeCombo().Items.Add(typeName);
            }
            // Reads the type chosen last time, with an empty default. If selecting it changes
            // typeCombo, TypeCombo_SelectedIndexChanged writes it back and re-evaluates OK.
            selectedType = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942363675), string.Empty);
            ModellerUtilities.SelectComboItem(GetTypeCombo(), selectedType);
            // Fills the choices of the staffing column (the column named by key 942364107) before
            // LoadAppliances adds any rows.
            ModellerUtilities.FillGridComboColumn(DbSelect.ApplianceSizes, GetApplianceGrid(), EmbeddedStringLoader.GetString(942364107), true);
            LoadAppliances();
        }

        private void CancelButton_Click(object sender, EventArgs e)
        {
            // Returns Abort rather than Cancel, so the caller sees a distinct result from OK.
            DialogResult = DialogResult.Abort;
            Close();
        }

        private void OkButton_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
            Close();
        }

        private void LoadAppliances()
        {
            // Clears existing rows so that calling this again does not duplicate appliances.
            GetApplianceGrid().Rows.Clear();
            int i;
            int rowIndex;
            DataTable table = ModellerUtilities.Database.GetData(DbSelect.HistoricApplianceService);
            {
                i = 0;
                string vehicle;
                // Index of the last data row; for an empty table it is -1 and the loop adds
                // nothing.
                int last = table.Rows.Count - 1;
                for (; i <= last; i++)
                {
                    string name = table.Rows[i][EmbeddedStringLoader.GetString(942364133)].ToString();
                    string id = table.Rows[i][EmbeddedStringLoader.GetString(942366120)].ToString();
                    vehicle = table.Rows[i][EmbeddedStringLoader.GetString(942364149)].ToString();
                    string hut = table.Rows[i][EmbeddedStringLoader.GetString(942364032)].ToString();
                    DataGridViewRow row = new DataGridViewRow();
                    GetApplianceGrid().Rows.Add(row);
                    // The new row was appended at the end, so its index is Count - 1. For example,
                    // the third row added gets index 2.
                    rowIndex = GetApplianceGrid().Rows.Count - 1;
                    // Cell keys match the Name values given to nameColumn, idColumn, typeColumn
                    // and categoryColumn in InitializeComponent.
                    GetApplianceGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942364053)].Value = name;
                    GetApplianceGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942364066)].Value = id;
                    GetApplianceGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942363973)].Value = vehicle;
                    GetApplianceGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942363998)].Value = hut;
                    // For dual-staffed vehicles, the staffing cell is set to the empty combo text
                    // and locked, so no staffing choice can be made for that row.
                    if (vehicleClasses.isDualStaffed(vehicle))
                    {
                        GetApplianceGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942364107)].Value = ModellerUtilities.EmptyComboText;
                        GetApplianceGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942364107)].ReadOnly = true;
                    }
                }
            }
            // Leaves no row highlighted after loading.
            GetApplianceGrid().ClearSelection();
        }

        private void ApplianceGrid_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // A RowIndex of -1 means a header change, which does not affect the tick count.
            if (e.RowIndex != -1)
            {
                // Recounts every row rather than tracking deltas, so ticks set by SetSelection and
                // by hand are both reflected.
                int count = CountSelectedRows();
                if (count == 1)
                {
                    statusLabel.Text = EmbeddedStringLoader.GetString(942364015);
                }
                else
                {
                    // Plural status text with the count filled in. For example, 3 ticked rows give
                    // the format string with 3 in place of its placeholder; 0 also takes this
                    // branch.
                    statusLabel.Text = string.Format(EmbeddedStringLoader.GetString(942363906), count);
                }
                // Both operands are evaluated, and OK needs both. For example, 2 ticked rows with
                // no type selected leaves OK disabled.
                GetOkButton().Enabled = count > 0 & !(GetTypeCombo().SelectedIndex == -1);
            }
        }

        private void CategoryCombo_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A new category invalidates any earlier value, so the list is emptied and Apply and
            // Clear stay disabled until a value is picked.
            GetValueCombo().Items.Clear();
            GetApplyButton().Enabled = false;
            GetClearButton().Enabled = false;
            if (GetCategoryCombo().SelectedIndex == 0)
            {
                // The first entry of either list is the same loaded string, which SetSelection
                // treats as matching every row.
                GetValueCombo().Items.Add(EmbeddedStringLoader.GetString(942363936));
                foreach (string hutName in hutNames)
                {
                    GetValueCombo().Items.Add(hutName);
                }
                // Enabled is set after filling because ValueCombo_SelectedIndexChanged disables
                // the combo whenever its selection is -1.
                GetValueCombo().Enabled = true;
                return;
            }
            if (GetCategoryCombo().SelectedIndex == 1)
            {
                GetValueCombo().Items.Add(EmbeddedStringLoader.GetString(942363936));
                foreach (vehicleClass vehicleClassItem in vehicleClasses.items)
                {
                    GetValueCombo().Items.Add(vehicleClassItem.name);
                }
                GetValueCombo().Enabled = true;
                return;
            }
            // With no category selected, no values are offered.
            GetValueCombo().Enabled = false;
        }

        private void ValueCombo_SelectedIndexChanged(object sender, EventArgs e)
        {
            // With no value selected, Apply and Clear have nothing to act on, so both are disabled
            // along with the value combo.
            if (GetValueCombo().SelectedIndex == -1)
            {
                GetApplyButton().Enabled = false;
                GetClearButton().Enabled = false;
                GetValueCombo().Enabled = false;
                return;
            }
            GetApplyButton().Enabled = true;
            GetClearButton().Enabled = true;
            GetValueCombo().Enabled = true;
        }

        private void ApplyButton_Click(object sender, EventArgs e)
        {
            string columnName = EmbeddedStringLoader.GetString(942363998);
            // If the uppercased category text contains the loaded string, matching targets
            // typeColumn; otherwise it targets categoryColumn. The outcome therefore depends on
            // the texts given to the two category items in InitializeComponent.
            if (GetCategoryCombo().SelectedItem.ToString().ToUpper().Contains(EmbeddedStringLoader.GetString(942363946)))
            {
                columnName = EmbeddedStringLoader.GetString(942363973);
            }
            // Apply ticks every matching row. Clear below runs the same lookup but unticks.
            SetSelection(columnName, GetValueCombo().SelectedItem.ToString(), true);
        }

        private void ClearButton_Click(object sender, EventArgs e)
        {
            string columnName = EmbeddedStringLoader.GetString(942363998);
            if (GetCategoryCombo().SelectedItem.ToString().ToUpper().Contains(EmbeddedStringLoader.GetString(942363946)))
            {
                columnName = EmbeddedStringLoader.GetString(942363973);
            }
            SetSelection(columnName, GetValueCombo().SelectedItem.ToString(), false);
        }

        private void SetSelection(string columnName, string value, bool selected)
        {
            foreach (DataGridViewRow row in GetApplianceGrid().Rows)
            {
                // A row matches when the value is the match-all entry or equals the row's cell
                // text under current-culture comparison that ignores case, kana type and width.
                // For example, "abc" matches "ABC". The non-short-circuit | evaluates both
                // comparisons for every row.
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(value, EmbeddedStringLoader.GetString(942363936), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 |
                    CultureInfo.CurrentCulture.CompareInfo.Compare(row.Cells[columnName].Value.ToString() ?? string.Empty, value ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    // Writing the tick raises CellValueChanged for the row, which refreshes the
                    // status text and the OK button.
                    row.Cells[EmbeddedStringLoader.GetString(942363960)].Value = selected;
                }
            }
        }

        private void TypeCombo_SelectedIndexChanged(object sender, EventArgs e)
        {
            // An empty string is stored when no type is chosen, overwriting any saved type.
            string selectedType = string.Empty;
            if (GetTypeCombo().SelectedIndex != -1)
            {
                selectedType = GetTypeCombo().SelectedItem.ToString();
            }
            // Uses the same profile key that Load reads, so the choice is restored the next time
            // the dialog opens.
            DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942363675), selectedType);
            GetOkButton().Enabled = CountSelectedRows() > 0 & !(GetTypeCombo().SelectedIndex == -1);
        }

        private int CountSelectedRows()
        {
            int count = 0;
            foreach (object row in GetApplianceGrid().Rows)
            {
                // Convert.ToBoolean turns a null cell value into false, so rows never ticked count
                // as not selected.
                if (Convert.ToBoolean(((DataGridViewRow)row).Cells[EmbeddedStringLoader.GetString(942363960)].Value))
                {
                    count++;
                }
            }
            return count;
        }

        private void ApplianceGrid_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // A tick-box edit stays uncommitted until the cell loses focus. Committing at once
            // raises CellValueChanged on each click, so the count and OK update immediately.
            if (GetApplianceGrid().IsCurrentCellDirty)
            {
                GetApplianceGrid().CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }

        /// <summary>
        /// Disposes the designer container only when disposing managed resources; the finally block
        /// makes sure the base Form always disposes.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Builds every control, adds the grid columns in the order tick, name, hidden id, type,
        /// staffing, category, and wires the handlers. OK, Apply, Clear and the value combo start
        /// disabled, and the handlers enable them later.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormAddHistoricAppliances));
            cancelButton = new Button();
            okButton = new Button();
            applianceGrid = new DataGridView();
            selectedColumn = new DataGridViewCheckBoxColumn();
            nameColumn = new DataGridViewTextBoxColumn();
            idColumn = new DataGridViewTextBoxColumn();
            typeColumn = new DataGridViewTextBoxColumn();
            staffingColumn = new DataGridViewComboBoxColumn();
            categoryColumn = new DataGridViewTextBoxColumn();
            filterGroup = new GroupBox();
            applyButton = new Button();
            clearButton = new Button();
            valueCombo = new ComboBox();
            categoryCombo = new ComboBox();
            typeCombo = new ComboBox();
            labelColumn = new DataGridViewTextBoxColumn();
            keyColumn = new DataGridViewTextBoxColumn();
            valueColumn = new DataGridViewTextBoxColumn();
            typeGroup = new GroupBox();
            statusLabel = new Label();
            ((System.ComponentModel.ISupportInitialize)applianceGrid).BeginInit();
            filterGroup.SuspendLayout();
            typeGroup.SuspendLayout();
            SuspendLayout();
            // cancelButton
            cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            cancelButton.Location = new System.Drawing.Point(365, 477);
            cancelButton.Name = EmbeddedStringLoader.GetString(942364360);
            cancelButton.Size = new System.Drawing.Size(61, 23);
            cancelButton.TabIndex = 3;
            cancelButton.Text = EmbeddedStringLoader.GetString(942364379);
            cancelButton.UseVisualStyleBackColor = true;
            cancelButton.Click += new EventHandler(CancelButton_Click);
            // okButton
            okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            okButton.Enabled = false;
            okButton.Location = new System.Drawing.Point(299, 477);
            okButton.Name = EmbeddedStringLoader.GetString(942364399);
            okButton.Size = new System.Drawing.Size(61, 23);
            okButton.TabIndex = 4;
            okButton.Text = EmbeddedStringLoader.GetString(942364415);
            okButton.UseVisualStyleBackColor = true;
            okButton.Click += new EventHandler(OkButton_Click);
            // applianceGrid
            applianceGrid.AllowUserToAddRows = false;
            applianceGrid.AllowUserToDeleteRows = false;
            applianceGrid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            applianceGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            applianceGrid.Columns.AddRange(new DataGridViewColumn[] { selectedColumn, nameColumn, idColumn, typeColumn, staffingColumn, categoryColumn });
            applianceGrid.Location = new System.Drawing.Point(10, 10);
            applianceGrid.Name = EmbeddedStringLoader.GetString(942364288);
            applianceGrid.RowHeadersVisible = false;
            applianceGrid.Size = new System.Drawing.Size(416, 353);
            applianceGrid.TabIndex = 5;
            applianceGrid.CellValueChanged += new DataGridViewCellEventHandler(ApplianceGrid_CellValueChanged);
            applianceGrid.CurrentCellDirtyStateChanged += new EventHandler(ApplianceGrid_CurrentCellDirtyStateChanged);
            // selectedColumn
            selectedColumn.HeaderText = EmbeddedStringLoader.GetString(942364317);
            selectedColumn.Name = EmbeddedStringLoader.GetString(942363960);
            selectedColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            selectedColumn.Width = 40;
            // nameColumn
            nameColumn.HeaderText = EmbeddedStringLoader.GetString(942364327);
            nameColumn.Name = EmbeddedStringLoader.GetString(942364053);
            nameColumn.ReadOnly = true;
            nameColumn.Resizable = DataGridViewTriState.True;
            // idColumn
            idColumn.HeaderText = EmbeddedStringLoader.GetString(942366120);
            idColumn.Name = EmbeddedStringLoader.GetString(942364066);
            idColumn.ReadOnly = true;
            idColumn.Visible = false;
            // typeColumn
            typeColumn.HeaderText = EmbeddedStringLoader.GetString(942363400);
            typeColumn.Name = EmbeddedStringLoader.GetString(942363973);
            typeColumn.ReadOnly = true;
            typeColumn.Resizable = DataGridViewTriState.True;
            // staffingColumn
            staffingColumn.HeaderText = EmbeddedStringLoader.GetString(942364343);
            staffingColumn.Name = EmbeddedStringLoader.GetString(942364107);
            staffingColumn.SortMode = DataGridViewColumnSortMode.Automatic;
            // categoryColumn
            categoryColumn.HeaderText = EmbeddedStringLoader.GetString(942363514);
            categoryColumn.Name = EmbeddedStringLoader.GetString(942363998);
            categoryColumn.ReadOnly = true;
            categoryColumn.Resizable = DataGridViewTriState.True;
            // filterGroup
            filterGroup.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            filterGroup.Controls.Add(applyButton);
            filterGroup.Controls.Add(clearButton);
            filterGroup.Controls.Add(valueCombo);
            filterGroup.Controls.Add(categoryCombo);
            filterGroup.Location = new System.Drawing.Point(11, 372);
            filterGroup.Name = EmbeddedStringLoader.GetString(942364347);
            filterGroup.Size = new System.Drawing.Size(415, 48);
            filterGroup.TabIndex = 6;
            filterGroup.TabStop = false;
            filterGroup.Text = EmbeddedStringLoader.GetString(942364255);
            // applyButton
            applyButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            applyButton.Enabled = false;
            applyButton.Location = new System.Drawing.Point(243, 18);
            applyButton.Name = EmbeddedStringLoader.GetString(942364282);
            applyButton.Size = new System.Drawing.Size(64, 19);
            applyButton.TabIndex = 3;
            applyButton.TabStop = false;
            applyButton.Text = EmbeddedStringLoader.GetString(942364178);
            applyButton.UseVisualStyleBackColor = true;
            applyButton.Click += new EventHandler(ApplyButton_Click);
            // clearButton
            clearButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            clearButton.Enabled = false;
            clearButton.Location = new System.Drawing.Point(313, 18);
            clearButton.Name = EmbeddedStringLoader.GetString(942364199);
            clearButton.Size = new System.Drawing.Size(64, 19);
            clearButton.TabIndex = 2;
            clearButton.TabStop = false;
            clearButton.Text = EmbeddedStringLoader.GetString(942364217);
            clearButton.UseVisualStyleBackColor = true;
            clearButton.Click += new EventHandler(ClearButton_Click);
            // valueCombo
            valueCombo.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            valueCombo.DropDownStyle = ComboBoxStyle.DropDownList;
            valueCombo.Enabled = false;
            valueCombo.FormattingEnabled = true;
            valueCombo.ImeMode = ImeMode.NoControl;
            valueCombo.Location = new System.Drawing.Point(96, 19);
            valueCombo.Name = EmbeddedStringLoader.GetString(942364616);
            valueCombo.Size = new System.Drawing.Size(129, 21);
            valueCombo.TabIndex = 1;
            valueCombo.TabStop = false;
            valueCombo.SelectedIndexChanged += new EventHandler(ValueCombo_SelectedIndexChanged);
            // categoryCombo
            categoryCombo.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            categoryCombo.DropDownStyle = ComboBoxStyle.DropDownList;
            categoryCombo.FormattingEnabled = true;
            categoryCombo.Items.AddRange(new object[] { EmbeddedStringLoader.GetString(942363514), EmbeddedStringLoader.GetString(942364641) });
            categoryCombo.Location = new System.Drawing.Point(5, 19);
            categoryCombo.Name = EmbeddedStringLoader.GetString(942364669);
            categoryCombo.Size = new System.Drawing.Size(86, 21);
            categoryCombo.TabIndex = 0;
            categoryCombo.TabStop = false;
            categoryCombo.SelectedIndexChanged += new EventHandler(CategoryCombo_SelectedIndexChanged);
            // typeCombo
            typeCombo.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            typeCombo.DropDownStyle = ComboBoxStyle.DropDownList;
            typeCombo.FormattingEnabled = true;
            typeCombo.Location = new System.Drawing.Point(6, 19);
            typeCombo.Name = EmbeddedStringLoader.GetString(942364565);
            typeCombo.Size = new System.Drawing.Size(182, 21);
            typeCombo.TabIndex = 7;
            typeCombo.TabStop = false;
            typeCombo.SelectedIndexChanged += new EventHandler(TypeCombo_SelectedIndexChanged);
            // labelColumn
            labelColumn.HeaderText = EmbeddedStringLoader.GetString(942364327);
            labelColumn.Name = EmbeddedStringLoader.GetString(942364579);
            labelColumn.ReadOnly = true;
            labelColumn.Resizable = DataGridViewTriState.True;
            // keyColumn
            keyColumn.HeaderText = EmbeddedStringLoader.GetString(942364492);
            keyColumn.Name = EmbeddedStringLoader.GetString(942364496);
            keyColumn.ReadOnly = true;
            keyColumn.Resizable = DataGridViewTriState.True;
            // valueColumn
            valueColumn.HeaderText = EmbeddedStringLoader.GetString(942363514);
            valueColumn.Name = EmbeddedStringLoader.GetString(942364529);
            valueColumn.ReadOnly = true;
            valueColumn.Resizable = DataGridViewTriState.True;
            // typeGroup
            typeGroup.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            typeGroup.Controls.Add(typeCombo);
            typeGroup.Location = new System.Drawing.Point(10, 425);
            typeGroup.Name = EmbeddedStringLoader.GetString(942364434);
            typeGroup.Size = new System.Drawing.Size(416, 48);
            typeGroup.TabIndex = 9;
            typeGroup.TabStop = false;
            typeGroup.Text = EmbeddedStringLoader.GetString(942364469);
            // statusLabel
            statusLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            statusLabel.AutoSize = true;
            statusLabel.Location = new System.Drawing.Point(14, 482);
            statusLabel.Name = EmbeddedStringLoader.GetString(942368985);
            statusLabel.Size = new System.Drawing.Size(110, 13);
            statusLabel.TabIndex = 10;
            statusLabel.Text = EmbeddedStringLoader.GetString(942369011);
            // FormAddHistoricAppliances
            AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(436, 510);
            Controls.Add(statusLabel);
            Controls.Add(typeGroup);
            Controls.Add(filterGroup);
            Controls.Add(applianceGrid);
            Controls.Add(okButton);
            Controls.Add(cancelButton);
            Icon = (System.Drawing.Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
            Name = EmbeddedStringLoader.GetString(942368928);
            Text = EmbeddedStringLoader.GetString(942368832);
            Load += new EventHandler(FormAddHistoricAppliances_Load);
            ((System.ComponentModel.ISupportInitialize)applianceGrid).EndInit();
            filterGroup.ResumeLayout(false);
            typeGroup.ResumeLayout(false);
            ResumeLayout(false);
            PerformLayout();
        }

        /// <summary>
        /// The accessors are synchronized on this instance. Handlers reach controls through them
        /// rather than through the fields.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal Button GetCancelButton()
        {
            return cancelButton;
        }

        /// <summary>
        /// Detaches the Click handler from the old button before storing the new one, then attaches
        /// it to the new button. A null on either side is skipped.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal void SetCancelButton(Button button)
        {
            if (cancelButton != null)
            {
                cancelButton.Click -= new EventHandler(CancelButton_Click);
            }
            cancelButton = button;
            if (cancelButton != null)
            {
                cancelButton.Click += new EventHandler(CancelButton_Click);
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal Button GetOkButton()
        {
            return okButton;
        }

        /// <summary>
        /// Same swap pattern as SetCancelButton, so OkButton_Click stays bound to exactly the
        /// button the field holds.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal void SetOkButton(Button button)
        {
            if (okButton != null)
            {
                okButton.Click -= new EventHandler(OkButton_Click);
            }
            okButton = button;
            if (okButton != null)
            {
                okButton.Click += new EventHandler(OkButton_Click);
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal DataGridView GetApplianceGrid()
        {
            return applianceGrid;
        }

        /// <summary>
        /// Moves both grid handlers together. Without CurrentCellDirtyStateChanged, tick clicks
        /// would not update the count until the cell lost focus.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal void SetApplianceGrid(DataGridView grid)
        {
            if (applianceGrid != null)
            {
                applianceGrid.CellValueChanged -= new DataGridViewCellEventHandler(ApplianceGrid_CellValueChanged);
                applianceGrid.CurrentCellDirtyStateChanged -= new EventHandler(ApplianceGrid_CurrentCellDirtyStateChanged);
            }
            applianceGrid = grid;
            if (applianceGrid != null)
            {
                applianceGrid.CellValueChanged += new DataGridViewCellEventHandler(ApplianceGrid_CellValueChanged);
                applianceGrid.CurrentCellDirtyStateChanged += new EventHandler(ApplianceGrid_CurrentCellDirtyStateChanged);
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal ComboBox GetTypeCombo()
        {
            return typeCombo;
        }

        /// <summary>
        /// Keeps TypeCombo_SelectedIndexChanged, which saves the profile string, attached only to
        /// the current type combo.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal void SetTypeCombo(ComboBox combo)
        {
            if (typeCombo != null)
            {
                typeCombo.SelectedIndexChanged -= new EventHandler(TypeCombo_SelectedIndexChanged);
            }
            typeCombo = combo;
            if (typeCombo != null)
            {
                typeCombo.SelectedIndexChanged += new EventHandler(TypeCombo_SelectedIndexChanged);
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal Button GetClearButton()
        {
            return clearButton;
        }

        /// <summary>
        /// Same swap pattern, binding ClearButton_Click to the current Clear button.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal void SetClearButton(Button button)
        {
            if (clearButton != null)
            {
                clearButton.Click -= new EventHandler(ClearButton_Click);
            }
            clearButton = button;
            if (clearButton != null)
            {
                clearButton.Click += new EventHandler(ClearButton_Click);
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal ComboBox GetValueCombo()
        {
            return valueCombo;
        }

        /// <summary>
        /// Moves the value handler that enables or disables Apply and Clear to the new combo.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal void SetValueCombo(ComboBox combo)
        {
            if (valueCombo != null)
            {
                valueCombo.SelectedIndexChanged -= new EventHandler(ValueCombo_SelectedIndexChanged);
            }
            valueCombo = combo;
            if (valueCombo != null)
            {
                valueCombo.SelectedIndexChanged += new EventHandler(ValueCombo_SelectedIndexChanged);
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal ComboBox GetCategoryCombo()
        {
            return categoryCombo;
        }

        /// <summary>
        /// Moves the handler that rebuilds the value list to the new category combo.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal void SetCategoryCombo(ComboBox combo)
        {
            if (categoryCombo != null)
            {
                categoryCombo.SelectedIndexChanged -= new EventHandler(CategoryCombo_SelectedIndexChanged);
            }
            categoryCombo = combo;
            if (categoryCombo != null)
            {
                categoryCombo.SelectedIndexChanged += new EventHandler(CategoryCombo_SelectedIndexChanged);
            }
        }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal Button GetApplyButton()
        {
            return applyButton;
        }

        /// <summary>
        /// Final accessor. It rebinds ApplyButton_Click, which ticks matching rows through
        /// SetSelection, to the new Apply button.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        internal void SetApplyButton(Button button)
        {
            if (applyButton != null)
            {
                applyButton.Click -= new EventHandler(ApplyButton_Click);
            }
            applyButton = button;
            if (applyButton != null)
            {
                applyButton.Click += new EventHandler(ApplyButton_Click);
            }
        }
    }
}
