/*
 * Shows one editable grid row per record from a database query and writes each edited row back
 * through an update statement. The constructor builds the controls and fills both combo-box
 * columns, and the Load event then fills the rows. Filling must finish before the loading flag
 * clears. Each committed cell change validates and converts all six editable cells of its row,
 * then saves them as one record or shows a message. The applianceOptions list maps staff-system
 * display text to ids, and form closing ends any open edit so it still reaches the save path.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Collections.Generic;
using Talbenor.WorkloadModeller.Database;
using System.Globalization;
using System.Text.RegularExpressions;

namespace WorkloadModeller
{
	public partial class FormMaxAppliances : Form
	{
		#region Class - MaxApplianceList
		private sealed partial class ApplianceOption
		{
			#region Var - m_Id
			/// <summary>
			/// Id that is written to the database when this option's text is the one selected in a
			/// staff-system cell.
			/// </summary>
			private int id;
			#endregion
			
			#region Var - m_Text
			/// <summary>
			/// Text shown in the staff-system combo box; saving matches cells against it to find
			/// the option.
			/// </summary>
			private string text = string.Empty;
			#endregion
			
			#region Constructors
			public ApplianceOption(int id, string text)
			{
				this.id = id;
				this.text = text;
			}
			
			#endregion
			
			#region Overrides
			
			
			/// <summary>
			/// Returns a <see cref="System.String"/> that represents this instance.
			/// </summary>
			/// <returns>A <see cref="System.String"/> that represents this instance.</returns>
			public override string ToString()
			{return text;}
			
			#endregion
		}
		#endregion
		
		#region Var - MaxApplianceLists
		/// <summary>
		/// Entry 0 is always the default caption with id 0, followed by one entry per row of the
		/// bases query; lookups by text stop at the first match, so duplicate texts resolve to the
		/// earliest id.
		/// </summary>
		private List<FormMaxAppliances.ApplianceOption> applianceOptions;
		#endregion
		
		#region Methods
		#region PopulateGrid
		/// <summary>
		/// Populates the grid.
		/// </summary>
		private void PopulateGrid(object sender, EventArgs e)
		{int i;
			// Grid cells and table fields share column names, so each value is copied by name.
			DataTable table = ModellerUtilities.Database.GetData(Talbenor.WorkloadModeller.Database.Select.SqlGetAllParameters);
			{
				for(i = 0; i <= table.Rows.Count - 1; i++)
				{
					// User-added rows are disabled, so the placeholder new row never exists and
					// Count - 1 is the row just added.
					DataGridViewRow row = new DataGridViewRow();
					GetGrid().Rows.Add(row);
					
					int rowIndex = GetGrid().Rows.Count - 1;
					
					// The id column is copied as is, even when it holds DBNull.
					GetGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942364032)].Value = table.Rows[i][EmbeddedStringLoader.GetString(942364032)];
					
					// DBNull fields are skipped and leave the grid cell empty.
					if (table.Rows[i][EmbeddedStringLoader.GetString(942345407)] != DBNull.Value)
						GetGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942345407)].Value = table.Rows[i][EmbeddedStringLoader.GetString(942345407)];
					
					// A stored -1 maps to one over-border item and any other number to the other;
					// both strings are the ones PopulateMaxApplianceList put in the combo column.
					if (Convert.ToInt32(table.Rows[i][EmbeddedStringLoader.GetString(942345294)]) == -1)
					{GetGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942345294)].Value = EmbeddedStringLoader.GetString(942360601);}
					
					else 
					{GetGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942345294)].Value = EmbeddedStringLoader.GetString(942360668);}
					
					
					if (table.Rows[i][EmbeddedStringLoader.GetString(942345311)] != DBNull.Value)
						GetGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942345311)].Value = table.Rows[i][EmbeddedStringLoader.GetString(942345311)];
					
					// The default caption is kept unless the linked value is positive and the name
					// field is not null; for example a stored 0 or a null name shows the default
					// caption.
					String staffSystem = ModellerUtilities.DefaultCaption;
					
					if(table.Rows[i][EmbeddedStringLoader.GetString(942345323)] != DBNull.Value) // Added a test to prevent an execption occurring if someone has place data in the database manually.
						if (Convert.ToInt32(table.Rows[i][EmbeddedStringLoader.GetString(942345323)]) > 0)
							if (!table.Rows[i].IsNull(EmbeddedStringLoader.GetString(942345221)))
								staffSystem = Convert.ToString(table.Rows[i][EmbeddedStringLoader.GetString(942345221)]);
					
					GetGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942345221)].Value = staffSystem;
					
					if (table.Rows[i][EmbeddedStringLoader.GetString(942345236)] != DBNull.Value)
						GetGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942345236)].Value = table.Rows[i][EmbeddedStringLoader.GetString(942345236)];
					
					if (table.Rows[i][EmbeddedStringLoader.GetString(942345257)] != DBNull.Value)
						GetGrid().Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942345257)].Value = table.Rows[i][EmbeddedStringLoader.GetString(942345257)];
				}
			}
			
			// Cleared only after every cell is set, because setting a cell raises CellValueChanged
			// and UpdateParametersData would otherwise save each row while it loads.
			loading = false;
			GetGrid().ClearSelection();
		}
		#endregion
		
		#region PopulateMaxApplianceList
		/// <summary>
		/// Populates the max appliance list.
		/// </summary>
		private void PopulateMaxApplianceList()
		{
			// Runs from the constructor, before Load, so the combo items exist before PopulateGrid
			// sets cell values that must be among them.
			applianceOptions = new List<FormMaxAppliances.ApplianceOption>();
			
			DataGridViewComboBoxColumn staffSystemColumn = (DataGridViewComboBoxColumn)GetGrid().Columns[EmbeddedStringLoader.GetString(942345221)];
			
			ApplianceOption option = new ApplianceOption(0, ModellerUtilities.DefaultCaption);
			staffSystemColumn.Items.Add(option.GetText());
			applianceOptions.Add(option);
			
			DataTable table = ModellerUtilities.Database.GetData(Talbenor.WorkloadModeller.Database.Select.SqlGetBases);
			if (table != null)
			{
				for(int i = 0; i <= table.Rows.Count - 1; i++)
				{
					// The query's columns are read by position: column 1 is the id and column 0
					// the display text.
					option = new ApplianceOption(Convert.ToInt32(table.Rows[i][1]), Convert.ToString(table.Rows[i][0]));
					staffSystemColumn.Items.Add(option.GetText());
					applianceOptions.Add(option);
				}
			}
			
			DataGridViewComboBoxColumn overBorderColumn = (DataGridViewComboBoxColumn)GetGrid().Columns[EmbeddedStringLoader.GetString(942345294)];
			overBorderColumn.Items.Add(EmbeddedStringLoader.GetString(942360601));
			overBorderColumn.Items.Add(EmbeddedStringLoader.GetString(942360668));
		}
		#endregion
		
		#region UpdateParametersData
		/// <summary>
		/// Updates the data contained within <see cref="Talbenor.WorkloadModeller.Database.DbGeneric.Base_Parameters"/>.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">An instance containing the event data.</param>
		private void UpdateParametersData(object sender, DataGridViewCellEventArgs e)
		{
			// Skips the change events raised while PopulateGrid fills the grid.
			if (loading) 
			{return;}
			
			// Row index -1 is the header row, which holds no record.
			if (e.RowIndex != -1) 
			{
				string baseName = string.Empty;
				string overBorder = string.Empty;
				string maxAppliances = string.Empty;
				string staffSystem = string.Empty;
				string coverSupplied = string.Empty;
				string selectionOrder = string.Empty;
				
				// The non-short-circuit & runs all six checks, so every ref string is filled even
				// after one fails; the columns are taken by position 1 to 6, and column 0, the
				// read-only id, is read directly below.
				if (VerifyAndReformatCellData(e.RowIndex, 1, ref baseName) & VerifyAndReformatCellData(e.RowIndex, 2, ref overBorder) & VerifyAndReformatCellData(e.RowIndex, 3, ref maxAppliances) & VerifyAndReformatCellData(e.RowIndex, 4, ref staffSystem) & VerifyAndReformatCellData(e.RowIndex, 5, ref coverSupplied) & VerifyAndReformatCellData(e.RowIndex, 6, ref selectionOrder)) 
				{
					DbGeneric.Base_Parameters parameters = new DbGeneric.Base_Parameters {
						BaseId = Convert.ToString(GetGrid().Rows[e.RowIndex].Cells[0].Value),
						BaseName = baseName,
						OverBorder = overBorder,
						MaxAppliances = maxAppliances,
						StaffSystem = staffSystem,
						CoverSuppliedAfterMins = coverSupplied,
						SelectionOrder = selectionOrder
					};
				
					// Sends the whole row, not just the changed cell, so each save rewrites every
					// field of that record.
					Convert.ToBoolean(ModellerUtilities.Database.UpdateData(Talbenor.WorkloadModeller.Database.Update.SqlUpdateParameters, parameters));
				} 
				else 
				{ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942345670), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);}
			}
		}
		#endregion
		
		#region VerifyAndReformatCellData
		/// <summary>
		/// Takes the input data from the <paramref name="column">cell column</paramref> and checks its validity.
		/// </summary>
		/// <param name="row">The row.</param>
		/// <param name="column">The column.</param>
		/// <param name="str">The string containing the contents of the column.</param>
		/// <returns>
		/// 	<c>true</c> if the column data is valid; otherwise, <c>false</c>.
		/// </returns>
		private bool VerifyAndReformatCellData(int row, int column, ref string str)
		{
			// Only branches that accept the value set this to true; every other path returns false
			// and leaves str unchanged.
			bool valid = false;
			
			string columnName;
			// The branch is chosen by column name, compared under the current culture, ignoring
			// case, kana type and width.
			string name = GetGrid().Columns[column].Name;
			columnName = name ?? string.Empty;
			
			if (CultureInfo.CurrentCulture.CompareInfo.Compare(columnName, EmbeddedStringLoader.GetString(942345407), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				// A blank name is replaced by a fixed string; otherwise the value goes through a
				// format string. Both are accepted.
				if (GetGrid().Rows[row].Cells[column].Value == System.DBNull.Value || string.IsNullOrWhiteSpace(Convert.ToString(GetGrid().Rows[row].Cells[column].Value))) 
				{str = EmbeddedStringLoader.GetString(942345695);}
				
				else 
				{str = string.Format(EmbeddedStringLoader.GetString(942359134), GetGrid().Rows[row].Cells[column].Value);}
				
				valid = true;
			}
			
			else
			{
				
				if (CultureInfo.CurrentCulture.CompareInfo.Compare(columnName, EmbeddedStringLoader.GetString(942345294), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
				{
					// The combo box limits the choices, so any over-border value is accepted after
					// formatting.
					str = string.Format(EmbeddedStringLoader.GetString(942359134), GetGrid().Rows[row].Cells[column].Value);
					valid = true;
				}
				
				else
				{
					
					// These three columns share one rule: blank gives a fixed string, otherwise
					// the text must match a pattern.
					if ((CultureInfo.CurrentCulture.CompareInfo.Compare(columnName, EmbeddedStringLoader.GetString(942345311), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 || CultureInfo.CurrentCulture.CompareInfo.Compare(columnName, EmbeddedStringLoader.GetString(942345236), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) || CultureInfo.CurrentCulture.CompareInfo.Compare(columnName, EmbeddedStringLoader.GetString(942345257), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
					{
						if (GetGrid().Rows[row].Cells[column].Value == System.DBNull.Value | GetGrid().Rows[row].Cells[column].Value == System.DBNull.Value | string.IsNullOrWhiteSpace(Convert.ToString(GetGrid().Rows[row].Cells[column].Value))) 
						{
							str = EmbeddedStringLoader.GetString(942345695);
							valid = true;
						}
						
						else
						{
							// A non-matching value gives false and leaves str empty, so the caller
							// shows its message.
							if (Regex.IsMatch(Convert.ToString(GetGrid().Rows[row].Cells[column].Value), EmbeddedStringLoader.GetString(942345698)))
							{
								str = Convert.ToString(GetGrid().Rows[row].Cells[column].Value);
								valid = true;
							}
						}
					}
					
					else
					{
						
						if (CultureInfo.CurrentCulture.CompareInfo.Compare(columnName, EmbeddedStringLoader.GetString(942345221), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
						{
							// An empty staff-system cell saves a fixed string instead of an id.
							if (GetGrid().Rows[row].Cells[column].Value == null || GetGrid().Rows[row].Cells[column].Value == System.DBNull.Value)
							{
								str = EmbeddedStringLoader.GetString(942361735);
								valid = true;
							}
							
							else
							{
								// Converts the selected text to its id as a string; an option
								// built with id 7 yields "7". Text with no matching option gives
								// false.
								foreach (FormMaxAppliances.ApplianceOption option in applianceOptions)
								{
									if ((string)GetGrid().Rows[row].Cells[column].Value == option.GetText())
									{
										str = option.GetId().ToString();
										valid = true;
										break;
									}
								}
							}
						}
						
						else {ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942345718), name), MessageBoxButtons.OK, MessageBoxIcon.Hand);}
					}
				}
			}
			
			return valid;
		}
		#endregion
		#endregion
		
		#region Methods - Event Handlers
		#region OnParametersFormClosing
		/// <summary>
		/// Ends any cell edit in progress when the form is closing.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">Event data.</param>
		private void OnParametersFormClosing(object sender, FormClosingEventArgs e)
		{
			// Ending the edit commits any cell edit in progress. That edit can then raise
			// CellValueChanged and be saved before the form closes.
			GetGrid().EndEdit();
		}
		#endregion
		#endregion
		
		#region Var - Private
		private bool loading = true;
		#endregion
		
		#region Constructors
		public FormMaxAppliances()
		{
			InitializeComponent();
			PopulateMaxApplianceList();
			// Replaces the name InitializeComponent gave the grid; columns are found by their own
			// names, so lookups are unaffected.
			maxAppliancesGrid.Name = EmbeddedStringLoader.GetString(942345398);
		}
		#endregion
		
		#region Destructor
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		[DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			// The finally block makes the base Dispose run even if disposing the components
			// throws.
			try 
			{
				if (disposing && components != null) 
				{
					components.Dispose();
				}
			}
			finally 
			{base.Dispose(disposing);}
		}
		#endregion
		
		#region Src - InitializeComponent
		
		private IContainer components;
		private DataGridView maxAppliancesGrid;
		/// <summary>
		/// The hidden columns are configured but never added to the grid, and the error label is
		/// added but starts invisible.
		/// </summary>
		internal DataGridViewTextBoxColumn hiddenBaseIdColumn;
		internal DataGridViewTextBoxColumn hiddenNameColumn;
		internal DataGridViewTextBoxColumn hiddenOverBorderColumn;
		internal DataGridViewTextBoxColumn hiddenMaxAppliancesColumn;
		internal DataGridViewTextBoxColumn hiddenSelectionOrderColumn;
		internal Label errorLabel;
		internal DataGridViewTextBoxColumn BaseIdColumn;
		internal DataGridViewTextBoxColumn BaseNameColumn;
		internal DataGridViewComboBoxColumn OverBorderColumn;
		internal DataGridViewTextBoxColumn MaxAppliancesColumn;
		internal DataGridViewComboBoxColumn StaffSystemColumn;
		internal DataGridViewTextBoxColumn CoverSuppliedAfterMinsColumn;
		internal DataGridViewTextBoxColumn SelectionOrderColumn;
		
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof( FormMaxAppliances));
this.maxAppliancesGrid = new System.Windows.Forms.DataGridView();
this.BaseIdColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
this.BaseNameColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
this.OverBorderColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
this.MaxAppliancesColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
this.StaffSystemColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
this.CoverSuppliedAfterMinsColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
this.SelectionOrderColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
this.hiddenBaseIdColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
this.hiddenNameColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
this.hiddenOverBorderColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
this.hiddenMaxAppliancesColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
this.hiddenSelectionOrderColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
this.errorLabel = new System.Windows.Forms.Label();
(( System.ComponentModel.ISupportInitialize) this.maxAppliancesGrid).BeginInit();
this.SuspendLayout();
this.maxAppliancesGrid.AllowUserToAddRows = false;
this.maxAppliancesGrid.AllowUserToDeleteRows = false;
this.maxAppliancesGrid.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
this.maxAppliancesGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
this.maxAppliancesGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
 this.BaseIdColumn,  this.BaseNameColumn,  this.OverBorderColumn,  this.MaxAppliancesColumn,  this.StaffSystemColumn,  this.CoverSuppliedAfterMinsColumn,  this.SelectionOrderColumn});
this.maxAppliancesGrid.Location = new System.Drawing.Point(12, 12);
this.maxAppliancesGrid.Name = EmbeddedStringLoader.GetString(942345623);
this.maxAppliancesGrid.RowHeadersVisible = false;
this.maxAppliancesGrid.Size = new System.Drawing.Size(560, 337);
this.maxAppliancesGrid.TabIndex = 0;
this.maxAppliancesGrid.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler( this.UpdateParametersData);
this.BaseIdColumn.HeaderText = EmbeddedStringLoader.GetString(942363514);
this.BaseIdColumn.Name = EmbeddedStringLoader.GetString(942364032);
this.BaseIdColumn.ReadOnly = true;
this.BaseIdColumn.Width = 70;
this.BaseNameColumn.HeaderText = EmbeddedStringLoader.GetString(942345625);
this.BaseNameColumn.Name = EmbeddedStringLoader.GetString(942345407);
this.BaseNameColumn.Width = 130;
this.OverBorderColumn.HeaderText = EmbeddedStringLoader.GetString(942345652);
this.OverBorderColumn.Name = EmbeddedStringLoader.GetString(942345294);
this.OverBorderColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
this.OverBorderColumn.Width = 60;
this.MaxAppliancesColumn.HeaderText = EmbeddedStringLoader.GetString(942345542);
this.MaxAppliancesColumn.Name = EmbeddedStringLoader.GetString(942345311);
this.MaxAppliancesColumn.Width = 60;
this.StaffSystemColumn.HeaderText = EmbeddedStringLoader.GetString(942345555);
this.StaffSystemColumn.Name = EmbeddedStringLoader.GetString(942345221);
this.StaffSystemColumn.Resizable = System.Windows.Forms.DataGridViewTriState.True;
this.StaffSystemColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
this.CoverSuppliedAfterMinsColumn.HeaderText = EmbeddedStringLoader.GetString(942345577);
this.CoverSuppliedAfterMinsColumn.Name = EmbeddedStringLoader.GetString(942345236);
this.CoverSuppliedAfterMinsColumn.Width = 50;
this.SelectionOrderColumn.HeaderText = EmbeddedStringLoader.GetString(942345595);
this.SelectionOrderColumn.Name = EmbeddedStringLoader.GetString(942345257);
this.SelectionOrderColumn.Width = 60;
this.hiddenBaseIdColumn.HeaderText = EmbeddedStringLoader.GetString(942363514);
this.hiddenBaseIdColumn.Name = EmbeddedStringLoader.GetString(942364579);
this.hiddenBaseIdColumn.ReadOnly = true;
this.hiddenNameColumn.HeaderText = EmbeddedStringLoader.GetString(942345625);
this.hiddenNameColumn.Name = EmbeddedStringLoader.GetString(942364496);
this.hiddenOverBorderColumn.HeaderText = EmbeddedStringLoader.GetString(942345542);
this.hiddenOverBorderColumn.Name = EmbeddedStringLoader.GetString(942364529);
this.hiddenOverBorderColumn.Width = 60;
this.hiddenMaxAppliancesColumn.HeaderText = EmbeddedStringLoader.GetString(942345595);
this.hiddenMaxAppliancesColumn.Name = EmbeddedStringLoader.GetString(942368421);
this.hiddenMaxAppliancesColumn.Width = 60;
this.hiddenSelectionOrderColumn.HeaderText = EmbeddedStringLoader.GetString(942345577);
this.hiddenSelectionOrderColumn.Name = EmbeddedStringLoader.GetString(942345489);
this.hiddenSelectionOrderColumn.Width = 60;
this.errorLabel.AutoSize = true;
this.errorLabel.Location = new System.Drawing.Point(430, 326);
this.errorLabel.Name = EmbeddedStringLoader.GetString(942367356);
this.errorLabel.Size = new System.Drawing.Size(114, 13);
this.errorLabel.TabIndex = 1;
this.errorLabel.Text = EmbeddedStringLoader.GetString(942345522);
this.errorLabel.Visible = false;
this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
this.ClientSize = new System.Drawing.Size(584, 361);
this.Controls.Add(this.errorLabel);
this.Controls.Add(this.maxAppliancesGrid);
this.Icon = ( (System.Drawing.Icon)(resources.GetObject(EmbeddedStringLoader.GetString(942368919))));
this.MaximizeBox = false;
this.MinimizeBox = false;
this.Name = EmbeddedStringLoader.GetString(942345938);
this.Text = EmbeddedStringLoader.GetString(942345962);
this.FormClosing += new System.Windows.Forms.FormClosingEventHandler( this.OnParametersFormClosing);
this.Load += new System.EventHandler( this.PopulateGrid);
(( System.ComponentModel.ISupportInitialize) this.maxAppliancesGrid).EndInit();
this.ResumeLayout(false);
this.PerformLayout();
		}
		
		/// <summary>
		/// Synchronized locks on the form instance, so GetGrid and SetGrid never run at the same
		/// time on one form.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal DataGridView GetGrid()
		{
			return maxAppliancesGrid;
		}
		
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetGrid(DataGridView grid)
		{
			// Moves the change handler from the old grid to the new one, so saving follows
			// whichever grid is current; either grid may be null.
			if (maxAppliancesGrid != null)
			{maxAppliancesGrid.CellValueChanged -= UpdateParametersData;}
			maxAppliancesGrid = grid;
			if (maxAppliancesGrid != null)
			{maxAppliancesGrid.CellValueChanged += UpdateParametersData;}
		}
		#endregion
	}
}
