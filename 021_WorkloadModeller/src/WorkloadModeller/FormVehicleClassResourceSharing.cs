/*
 * Edits the stored set of vehicle class sharing pairs, each an ordered from/to pair of class names
 * shown in a two-column grid of drop-downs. Load fills both drop-downs with class names, builds
 * the vehicleClasses lookup and fills the grid from the sharing table, turning stored keys into
 * names. After each cell edit, the form checks for a repeated pair and rebuilds the drop-downs so
 * that a class used as "from" in any row is not offered as "to", and the reverse. Save maps the
 * names back to keys, drops unresolved and repeated pairs, and then replaces the whole table with
 * the pairs that remain.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;

using Talbenor.WorkloadModeller.Database;

namespace WorkloadModeller
{
	public class FormVehicleClassResourceSharing : Form
	{
		#region "Declarations and constructor"
		/// <summary>
		/// Name and key lookup, null until Load builds it; PopulateGrid, SaveButton_Click and
		/// RefreshColumnItems all read it.
		/// </summary>
		private listOfVehicleClasses vehicleClasses; // Shared list of vehicle classes
		private IContainer components;
		private Button saveButton;
		private Button cancelButton;
		private DataGridView assignmentsGrid;
		internal Label instructionLabel;
		internal DataGridViewComboBoxColumn firstClassColumn;
		internal DataGridViewComboBoxColumn secondClassColumn;
		/// <summary>
		/// Emptied at the start of PopulateGrid; when it holds entries, PopulateGrid lists them in
		/// a single warning.
		/// </summary>
		private List<string> duplicatePairs = new List<string>(); // List of names of duplicate sharing pairs supplied

		public FormVehicleClassResourceSharing() : base()
		{
			// The controls must exist before these renames, which replace the names the designer
			// gave them.
			InitializeComponent();
			this.GetSaveButton().Name = "ButtonOk";
			this.GetCancelButton().Name = "ButtonCancel";
			this.GetAssignmentsGrid().Name = "grid_sharing";
		}
		#endregion

		#region "Form event handlers"
		/// <summary>
		/// With no database the form closes before any query runs. The lookup is built after the
		/// columns are filled and before PopulateGrid, which needs it to turn keys into names.
		/// </summary>
		private void FormVehicleClassResourceSharing_Load(object sender, EventArgs e)
		{
			// If we have no database connection then close then return.
			if (ModellerUtilities.Database == null)
			{
				Close();
				return;
			}

			// Populate data grid view combo box columns with vehicle class names.
			List<string> firstNames = ModellerUtilities.GetColumnValues(Talbenor.WorkloadModeller.Database.Select.VehicleClassNames, null, null, false, 1);
			// The same query runs once for each column so each gets its own list. Here both
			// columns get every class name; only later edits narrow them, through
			// RefreshColumnItems.
			List<string> secondNames = ModellerUtilities.GetColumnValues(Talbenor.WorkloadModeller.Database.Select.VehicleClassNames, null, null, false, 1);
			this.firstClassColumn.Items.Clear();
			foreach (string name in firstNames)
			{
				this.firstClassColumn.Items.Add(name);
			}
			this.secondClassColumn.Items.Clear();
			foreach (string name in secondNames)
			{
				this.secondClassColumn.Items.Add(name);
			}
	
			// Initialise the vehicle classes lookup list.
			this.vehicleClasses = new listOfVehicleClasses();

			// Populate data grid view with stored sharing data.
			PopulateGrid();
		}

		/// <summary>
		/// DialogResult is set to Cancel before closing; SaveButton_Click closes without setting
		/// one.
		/// </summary>
		private void CancelButton_Click(object sender, EventArgs e)
		{
			// close the form and exit.
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}

		/// <summary>
		/// Rebuilds the grid from the sharing table. Each row's two foreign keys are turned into
		/// class names through vehicleClasses and written into the "from" and "to" cells by column
		/// name.
		/// </summary>
		private void PopulateGrid()
		{
			// Clear rows in data grid view.
			GetAssignmentsGrid().Rows.Clear();

			// Clear the list of duplicate pairs
			this.duplicatePairs.Clear();

			// Populate data grid view table from database table.
			DataTable dt = ModellerUtilities.Database.GetData(Talbenor.WorkloadModeller.Database.Select.VehicleClassSharing);
			int li;
			for (li = 0; li < dt.Rows.Count; li++)
			{
				// Convert.ToInt32 throws on a DBNull value, so a table row missing either key
				// stops the load at that row.
				int fk_t50_01_pk = Convert.ToInt32(dt.Rows[li]["fk_t50_01_pk"]);
				int fk_t50_02_pk = Convert.ToInt32(dt.Rows[li]["fk_t50_02_pk"]);
				string s0 = this.vehicleClasses.getNameFromPk(fk_t50_01_pk);
				string s1 = this.vehicleClasses.getNameFromPk(fk_t50_02_pk);

				// Update data grid view with row.
				DataGridViewRow dvr = new DataGridViewRow();
				GetAssignmentsGrid().Rows.Add(dvr);
				// The grid keeps its empty new-row placeholder last, so a row added with Rows.Add
				// lands just before it, at Count - 2. For example, on an empty grid Count goes
				// from 1 to 2 after the add, so lj is 0.
				int lj = GetAssignmentsGrid().Rows.Count - 2;
				GetAssignmentsGrid().Rows[lj].Cells["from"].Value = this.vehicleClasses.getNameFromPk(fk_t50_01_pk);
				GetAssignmentsGrid().Rows[lj].Cells["to"].Value = this.vehicleClasses.getNameFromPk(fk_t50_02_pk);
			}

			// Report duplicates
			if (this.duplicatePairs.Count > 0)
			{
				StringBuilder sb = new StringBuilder();
				// The heading uses singular or plural wording depending on the count, and each
				// pair then follows on its own line.
				if (this.duplicatePairs.Count == 1)
				{
					sb.Append("One duplicate sharing pair was found, and the original sharing pair (from the table) has been retained:" + "\n");
				}
				else
				{
					sb.Append(string.Format("{0} duplicate sharing pairs were found, and the original sharing pairs (from the table) have been retained:", this.duplicatePairs.Count) + "\n");
				}
				foreach (string t in this.duplicatePairs)
				{
					sb.Append("\n" + t);
				}
				ModellerUtilities.ShowMessage(sb.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		/// <summary>
		/// A grid row is kept only when both of its names resolve to keys above zero; the blank
		/// new-row placeholder yields empty strings and goes through the same test. Repeats are
		/// matched on the ordered key pair, so reversed pairs both survive. For example, rows
		/// (A,B), (A,B), (B,A) with A=3 and B=5 give firstPks [3,5] and secondPks [5,3], and two
		/// pairs are stored.
		/// </summary>
		private void SaveButton_Click(object sender, EventArgs e)
		{
			List<int> firstPks = new List<int>();
			List<int> secondPks = new List<int>();

			// On 'ok', loop through data grid view rows and save to database.
			foreach(DataGridViewRow dvr in GetAssignmentsGrid().Rows)
			{
				// Get pk from database by comparing string with list.
				string s0 = Convert.ToString(dvr.Cells[0].Value);
				string s1 = Convert.ToString(dvr.Cells[1].Value);
				int tpk0 = this.vehicleClasses.getPkFromName(s0);
				int tpk1 = this.vehicleClasses.getPkFromName(s1);

				// Only keep the pair if both classes were found.
				if (tpk0 > 0 & tpk1 > 0)
				{
					// Skip pairs that have already been added.
					bool clash = false;
					int li;
					for (li = 0; li < firstPks.Count; li++)
					{
						if (firstPks[li] == tpk0 & secondPks[li] == tpk1)
						{
							clash = true;
							break;
						}
					}
					if (!clash)
					{
						firstPks.Add(tpk0);
						secondPks.Add(tpk1);
					}
				}
			}
			// Every existing sharing row is deleted before the kept pairs are written, so the
			// table ends up holding just the grid's pairs. The two lists stay index-aligned
			// because they are always appended together.
			ModellerUtilities.Database.Delete(Talbenor.WorkloadModeller.Database.Delete.VehicleClassSharing, null, null);
			for (int li = 0; li < firstPks.Count; li++)
			{
				ModellerUtilities.Database.UpdateData(Talbenor.WorkloadModeller.Database.Update.VehicleClassSharing, firstPks[li], secondPks[li]);
			}

			// Report successful upload to db and close form.
			ModellerUtilities.ShowMessage(string.Format("Upload successful, {0} vehicle class resource sharing pair(s) stored.", firstPks.Count) , MessageBoxButtons.OK, MessageBoxIcon.Information);
			Close();
		}

		/// <summary>
		/// Row index -1 is the header row, so only real rows are checked. The edited row's two
		/// strings are compared by exact, case-sensitive equality with every other row whose two
		/// cells are both set. A match only shows a warning and leaves the duplicate in place;
		/// SaveButton_Click drops repeats when saving. The drop-downs are rebuilt whether or not a
		/// match was found.
		/// </summary>
		private void AssignmentsGrid_CellValueChanged(object sender, DataGridViewCellEventArgs e)
		{
			// If statement here to avoid sorting successful edits caused by choosing a blank box.
			if (e.RowIndex != -1)
			{
				string str 	 = Convert.ToString(this.GetAssignmentsGrid().Rows[e.RowIndex].Cells[0].Value);
				string str2 = Convert.ToString(this.GetAssignmentsGrid().Rows[e.RowIndex].Cells[1].Value);

				// If statement to check for duplicated pairs and warn as appropriate.
				bool dupl = false;
				int li;
				// A row with either side blank is not compared, so a half-filled row never counts
				// as a duplicate.
				if (!string.IsNullOrWhiteSpace(str) & !string.IsNullOrWhiteSpace(str2))
				{
					for (li = 0; li < this.GetAssignmentsGrid().Rows.Count; li++)
					{
						if (li != e.RowIndex)
						{
							if (this.GetAssignmentsGrid().Rows[li].Cells[0].Value != null & this.GetAssignmentsGrid().Rows[li].Cells[1].Value != null)
							{
								if (this.GetAssignmentsGrid().Rows[li].Cells[0].Value.ToString() == str & this.GetAssignmentsGrid().Rows[li].Cells[1].Value.ToString() == str2)
								{
									dupl = true;
									break;
								}
							}
						}
					}
				
				}
				if (dupl)
				{
					ModellerUtilities.ShowMessage("Duplicated pair, please either check the values you have entered, or update the terminal classes window if you have added a new terminal class after opening this window", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				}

				
				// Re-sort the drop-downs
				this.RefreshColumnItems();
			}
		}
		#endregion

		#region "Methods"
		/// <summary>
		/// Repopulate the available classes to assign from the list of vehicle classes.
		/// </summary>
		private void RefreshColumnItems()
		{
			// Omit from the second column the classes used in the first column
			this.secondClassColumn.Items.Clear();
			// Each column is rebuilt from the full class list and then loses every name used in
			// the other column by any row; Remove ignores names that are not in the list. For
			// example, rows (A,B) and (C,A) leave "to" offering all classes except A and C, and
			// "from" all except B and A. Row one's "from" value A is then missing from its own
			// column's items, and the grid reports that through DataError.
			foreach (vehicleClass vehClass in this.vehicleClasses.items)
			{
				this.secondClassColumn.Items.Add(vehClass.name);
			}
			foreach (DataGridViewRow dvr in this.GetAssignmentsGrid().Rows)
			{
				string s0 = Convert.ToString(dvr.Cells[0].Value);
				if (!string.IsNullOrEmpty(s0))
				{
					this.secondClassColumn.Items.Remove(s0);
				}
			}
			// Sorted is set after the items are added, so each drop-down lists its names in sorted
			// order.
			this.secondClassColumn.Sorted = true;
			this.firstClassColumn.Items.Clear();
			foreach (vehicleClass vehClass in this.vehicleClasses.items)
			{
				this.firstClassColumn.Items.Add(vehClass.name);
			}
			foreach (DataGridViewRow dvr in this.GetAssignmentsGrid().Rows)
			{
				string s0 = Convert.ToString(dvr.Cells[1].Value);
				if (!string.IsNullOrEmpty(s0))
				{
					this.firstClassColumn.Items.Remove(s0);
				}
			}
			this.firstClassColumn.Sorted = true;
		}
		#endregion

		#region "Handling unacceptable entries to the grid view"
		/// <summary>
		/// Attaching a handler that leaves the event arguments untouched replaces the grid's
		/// default error dialog. That dialog would otherwise appear for cell values missing from a
		/// column's items, such as names removed by RefreshColumnItems.
		/// </summary>
		private void AssignmentsGrid_DataError(object sender, DataGridViewDataErrorEventArgs e)
		{
			// Doing nothing here is valuable otherwise the code throws an exception on forbidden entries.
		}
		#endregion

		#region "Refresh the drop-downs to match rows that were removed"
		/// <summary>
		/// Deleting a row frees the names it used, so the drop-downs are rebuilt to offer those
		/// names again.
		/// </summary>
		private void AssignmentsGrid_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
		{
			this.RefreshColumnItems();
		}
		#endregion

		#region "Designer"
		/// <summary>
		/// The finally block makes base.Dispose run even if disposing the container throws. No
		/// container is created in InitializeComponent, so components stays null unless assigned
		/// elsewhere.
		/// </summary>
		[System.Diagnostics.DebuggerNonUserCode]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && this.components != null)
				{
					this.components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		/// <summary>
		/// The columns are named "from" and "to", the keys PopulateGrid uses to reach the cells.
		/// Other methods reach the same cells by index 0 and 1, so the order passed to AddRange
		/// must match.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(FormVehicleClassResourceSharing));
			this.saveButton = new Button();
			this.cancelButton = new Button();
			this.assignmentsGrid = new DataGridView();
			this.firstClassColumn = new DataGridViewComboBoxColumn();
			this.secondClassColumn = new DataGridViewComboBoxColumn();
			this.instructionLabel = new Label();
			((ISupportInitialize)this.assignmentsGrid).BeginInit();
			this.SuspendLayout();
			//
			// saveButton
			//
			this.saveButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.saveButton.Location = new Point(256, 241);
			this.saveButton.Name = EmbeddedStringLoader.GetString(942346682);
			this.saveButton.Size = new Size(81, 27);
			this.saveButton.TabIndex = 29;
			this.saveButton.Text = EmbeddedStringLoader.GetString(942366852);
			this.saveButton.UseVisualStyleBackColor = true;
			this.saveButton.Click += new EventHandler(this.SaveButton_Click);
			//
			// cancelButton
			//
			this.cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.cancelButton.Location = new Point(368, 241);
			this.cancelButton.Name = EmbeddedStringLoader.GetString(942364360);
			this.cancelButton.Size = new Size(81, 26);
			this.cancelButton.TabIndex = 28;
			this.cancelButton.Text = EmbeddedStringLoader.GetString(942364379);
			this.cancelButton.UseVisualStyleBackColor = true;
			this.cancelButton.Click += new EventHandler(this.CancelButton_Click);
			//
			// assignmentsGrid
			//
			this.assignmentsGrid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.assignmentsGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.assignmentsGrid.Columns.AddRange(new DataGridViewColumn[] { this.firstClassColumn, this.secondClassColumn });
			this.assignmentsGrid.Location = new Point(13, 48);
			this.assignmentsGrid.Name = EmbeddedStringLoader.GetString(942346580);
			this.assignmentsGrid.Size = new Size(436, 176);
			this.assignmentsGrid.TabIndex = 30;
			this.assignmentsGrid.CellValueChanged += new DataGridViewCellEventHandler(this.AssignmentsGrid_CellValueChanged);
			this.assignmentsGrid.DataError += new DataGridViewDataErrorEventHandler(this.AssignmentsGrid_DataError);
			this.assignmentsGrid.RowsRemoved += new DataGridViewRowsRemovedEventHandler(this.AssignmentsGrid_RowsRemoved);
			//
			// firstClassColumn
			//
			this.firstClassColumn.HeaderText = EmbeddedStringLoader.GetString(942346615);
			this.firstClassColumn.Name = "from";
			this.firstClassColumn.Resizable = DataGridViewTriState.True;
			this.firstClassColumn.SortMode = DataGridViewColumnSortMode.Automatic;
			this.firstClassColumn.Width = 180;
			//
			// secondClassColumn
			//
			this.secondClassColumn.HeaderText = EmbeddedStringLoader.GetString(942346507);
			this.secondClassColumn.Name = "to";
			this.secondClassColumn.SortMode = DataGridViewColumnSortMode.Automatic;
			this.secondClassColumn.Width = 180;
			//
			// instructionLabel
			//
			this.instructionLabel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.instructionLabel.Location = new Point(12, 9);
			this.instructionLabel.Name = EmbeddedStringLoader.GetString(942367356);
			this.instructionLabel.Size = new Size(437, 36);
			this.instructionLabel.TabIndex = 31;
			this.instructionLabel.Text = EmbeddedStringLoader.GetString(942346532);
			//
			// FormVehicleClassResourceSharing
			//
			this.AutoScaleDimensions = new SizeF(6f, 13f);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(461, 279);
			this.Controls.Add(this.instructionLabel);
			this.Controls.Add(this.assignmentsGrid);
			this.Controls.Add(this.saveButton);
			this.Controls.Add(this.cancelButton);
			this.Icon = (Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = EmbeddedStringLoader.GetString(942347002);
			this.Text = EmbeddedStringLoader.GetString(942346912);
			this.Load += new EventHandler(this.FormVehicleClassResourceSharing_Load);
			((ISupportInitialize)this.assignmentsGrid).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

		#region "Control accessors"
		/// <summary>
		/// Synchronized locks on the form instance, so these accessors never run at the same time
		/// on one form.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetSaveButton()
		{
			return this.saveButton;
		}

		/// <summary>
		/// Removes the click handler from the old button before storing the new one, then attaches
		/// it to the new one, so a swapped-in button still saves. A null on either side is skipped.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetSaveButton(Button value)
		{
			if (this.saveButton != null)
			{
				this.saveButton.Click -= new EventHandler(this.SaveButton_Click);
			}
			this.saveButton = value;
			if (this.saveButton != null)
			{
				this.saveButton.Click += new EventHandler(this.SaveButton_Click);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetCancelButton()
		{
			return this.cancelButton;
		}

		/// <summary>
		/// Same rewiring as SetSaveButton, for the cancel handler.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetCancelButton(Button value)
		{
			if (this.cancelButton != null)
			{
				this.cancelButton.Click -= new EventHandler(this.CancelButton_Click);
			}
			this.cancelButton = value;
			if (this.cancelButton != null)
			{
				this.cancelButton.Click += new EventHandler(this.CancelButton_Click);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal DataGridView GetAssignmentsGrid()
		{
			return this.assignmentsGrid;
		}

		/// <summary>
		/// Moves all three grid handlers together, so a replacement grid keeps its duplicate check,
		/// its drop-down refresh and its error suppression.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetAssignmentsGrid(DataGridView value)
		{
			if (this.assignmentsGrid != null)
			{
				this.assignmentsGrid.CellValueChanged -= new DataGridViewCellEventHandler(this.AssignmentsGrid_CellValueChanged);
				this.assignmentsGrid.DataError -= new DataGridViewDataErrorEventHandler(this.AssignmentsGrid_DataError);
				this.assignmentsGrid.RowsRemoved -= new DataGridViewRowsRemovedEventHandler(this.AssignmentsGrid_RowsRemoved);
			}
			this.assignmentsGrid = value;
			if (this.assignmentsGrid != null)
			{
				this.assignmentsGrid.CellValueChanged += new DataGridViewCellEventHandler(this.AssignmentsGrid_CellValueChanged);
				this.assignmentsGrid.DataError += new DataGridViewDataErrorEventHandler(this.AssignmentsGrid_DataError);
				this.assignmentsGrid.RowsRemoved += new DataGridViewRowsRemovedEventHandler(this.AssignmentsGrid_RowsRemoved);
			}
		}
		#endregion
	}
}
