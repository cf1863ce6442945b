/*
 * Edits the table that maps vehicle classes to incident types, with an optional responder, status,
 * quantity and named period, in a six-column grid. On load it fills each combo column's item list
 * from the database and fixed entries. LoadData then copies the stored rows into the grid and
 * reports values that are not in those lists. OK runs validData, deletes every stored mapping and
 * inserts one per grid row that has a vehicle. Window position, size and column widths are read
 * from a profile string in the constructor and written back on closing only once the form or a
 * column has changed size.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;
namespace WorkloadModeller
{
	public class FormVehicleIncidentMapping : Form
	{
		/// <summary>
		/// Set by any form or column size change; frm_closing writes the layout to the profile only
		/// when this is true.
		/// </summary>
		private bool isDirty;
		private Desktop _sis;
		private IContainer components;
		private Button btnOK;
		private Button btnCancel;
		private DataGridView dgvMapping;
		internal DataGridViewTextBoxColumn spareColumn;
		internal Label headerLabel;
		internal DataGridViewComboBoxColumn vehicleColumn;
		internal DataGridViewComboBoxColumn incidentTypeColumn;
		internal DataGridViewComboBoxColumn responderColumn;
		internal DataGridViewComboBoxColumn statusColumn;
		internal DataGridViewTextBoxColumn quantityColumn;
		internal DataGridViewComboBoxColumn namedPeriodColumn;
		private Button btnDefault;
		/// <summary>
		/// Message list shared by LoadData and validData. LoadData fills it with values it dropped
		/// and validData fills it with rule failures; each clears it first.
		/// </summary>
		private List<string> errorString = new List<string>();
		/// <summary>
		/// Responder entry that stands for a stored responder value of -1. LoadData shows it in
		/// place of -1, and btnOK_Click passes it to the insert call.
		/// </summary>
		private string WC = EmbeddedStringLoader.GetString(942346940);
		[DebuggerNonUserCode]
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
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			DataGridViewCellStyle dataGridViewCellStyle = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(FormVehicleIncidentMapping));
			this.btnOK = new Button();
			this.btnCancel = new Button();
			this.dgvMapping = new DataGridView();
			this.vehicleColumn = new DataGridViewComboBoxColumn();
			this.incidentTypeColumn = new DataGridViewComboBoxColumn();
			this.responderColumn = new DataGridViewComboBoxColumn();
			this.statusColumn = new DataGridViewComboBoxColumn();
			this.quantityColumn = new DataGridViewTextBoxColumn();
			this.namedPeriodColumn = new DataGridViewComboBoxColumn();
			this.spareColumn = new DataGridViewTextBoxColumn();
			this.headerLabel = new Label();
			this.btnDefault = new Button();
			((ISupportInitialize)this.dgvMapping).BeginInit();
			base.SuspendLayout();
			this.btnOK.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.btnOK.Location = new Point(686, 249);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new Size(81, 27);
			this.btnOK.TabIndex = 31;
			this.btnOK.Text = EmbeddedStringLoader.GetString(942366852);
			this.btnOK.UseVisualStyleBackColor = true;
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			this.btnCancel.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.btnCancel.Location = new Point(798, 249);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new Size(81, 26);
			this.btnCancel.TabIndex = 30;
			this.btnCancel.Text = EmbeddedStringLoader.GetString(942364379);
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
			this.dgvMapping.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
			this.dgvMapping.ColumnHeadersHeight = 21;
			this.dgvMapping.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
			DataGridViewColumn[] array = new DataGridViewColumn[]
			{
				this.vehicleColumn,
				this.incidentTypeColumn,
				this.responderColumn,
				this.statusColumn,
				this.quantityColumn,
				this.namedPeriodColumn
			};
			this.dgvMapping.Columns.AddRange(array);
			this.dgvMapping.EditMode = DataGridViewEditMode.EditOnKeystroke;
			this.dgvMapping.Location = new Point(6, 35);
			this.dgvMapping.MultiSelect = false;
			this.dgvMapping.Name = "dgvMapping";
			this.dgvMapping.Size = new Size(873, 208);
			this.dgvMapping.TabIndex = 35;
			this.dgvMapping.ColumnWidthChanged += new DataGridViewColumnEventHandler(this.dgvMapping_ColumnWidthChanged);
			this.dgvMapping.DataError += new DataGridViewDataErrorEventHandler(this.dgvMapping_DataError);
			this.vehicleColumn.HeaderText = EmbeddedStringLoader.GetString(942368202);
			this.vehicleColumn.Name = "cInboundIncident";
			this.vehicleColumn.SortMode = DataGridViewColumnSortMode.Automatic;
			this.vehicleColumn.Width = 180;
			this.incidentTypeColumn.DividerWidth = 5;
			this.incidentTypeColumn.HeaderText = EmbeddedStringLoader.GetString(942347289);
			this.incidentTypeColumn.Name = "cOutboundIncident";
			this.incidentTypeColumn.SortMode = DataGridViewColumnSortMode.Automatic;
			this.incidentTypeColumn.Width = 150;
			this.responderColumn.HeaderText = EmbeddedStringLoader.GetString(942347720);
			this.responderColumn.Name = EmbeddedStringLoader.GetString(942347107);
			this.responderColumn.SortMode = DataGridViewColumnSortMode.Automatic;
			this.responderColumn.Width = 180;
			this.statusColumn.HeaderText = EmbeddedStringLoader.GetString(942366068);
			this.statusColumn.Name = EmbeddedStringLoader.GetString(942347015);
			this.statusColumn.SortMode = DataGridViewColumnSortMode.Automatic;
			this.statusColumn.Width = 70;
			dataGridViewCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.quantityColumn.DefaultCellStyle = dataGridViewCellStyle;
			this.quantityColumn.DividerWidth = 5;
			this.quantityColumn.HeaderText = EmbeddedStringLoader.GetString(942347746);
			this.quantityColumn.MaxInputLength = 3;
			this.quantityColumn.Name = EmbeddedStringLoader.GetString(942347039);
			this.quantityColumn.Width = 70;
			this.namedPeriodColumn.HeaderText = EmbeddedStringLoader.GetString(942347772);
			this.namedPeriodColumn.Name = "cSeductionRule";
			this.namedPeriodColumn.SortMode = DataGridViewColumnSortMode.Automatic;
			this.namedPeriodColumn.Width = 150;
			dataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleCenter;
			dataGridViewCellStyle2.NullValue = "0";
			this.spareColumn.DefaultCellStyle = dataGridViewCellStyle2;
			this.spareColumn.DividerWidth = 3;
			this.spareColumn.HeaderText = EmbeddedStringLoader.GetString(942347693);
			this.spareColumn.MaxInputLength = 3;
			this.spareColumn.Name = "cOnsetCategory";
			this.spareColumn.Width = 60;
			this.headerLabel.AutoSize = true;
			this.headerLabel.Location = new Point(7, 10);
			this.headerLabel.Name = "label1";
			this.headerLabel.Size = new Size(578, 13);
			this.headerLabel.TabIndex = 36;
			this.headerLabel.Text = EmbeddedStringLoader.GetString(942347709);
			this.btnDefault.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
			this.btnDefault.Location = new Point(6, 249);
			this.btnDefault.Name = "btnDefault";
			this.btnDefault.Size = new Size(81, 27);
			this.btnDefault.TabIndex = 37;
			this.btnDefault.TabStop = false;
			this.btnDefault.Text = EmbeddedStringLoader.GetString(942347977);
			this.btnDefault.UseVisualStyleBackColor = true;
			this.btnDefault.Click += new EventHandler(this.btnDefault_Click);
			base.AutoScaleDimensions = new SizeF(6f, 13f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.ClientSize = new Size(891, 287);
			base.Controls.Add(this.btnDefault);
			base.Controls.Add(this.headerLabel);
			base.Controls.Add(this.dgvMapping);
			base.Controls.Add(this.btnOK);
			base.Controls.Add(this.btnCancel);
			base.Icon = (Icon)componentResourceManager.GetObject("$this.Icon");
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = "FormVehicleIncidentMapping";
			this.Text = EmbeddedStringLoader.GetString(942348027);
			base.FormClosing += new FormClosingEventHandler(this.frm_closing);
			base.Load += new EventHandler(this.frm_load);
			base.SizeChanged += new EventHandler(this.frm_change);
			((ISupportInitialize)this.dgvMapping).EndInit();
			base.ResumeLayout(false);
			base.PerformLayout();
		}
		public FormVehicleIncidentMapping(Desktop sis)
		{
			this.InitializeComponent();
			this._sis = sis;
			base.StartPosition = FormStartPosition.CenterScreen;
			// The profile value holds comma-separated integers: x, y, width, height, then one
			// width per grid column. For example "120,80,900,320,180,150,180,70,70,150" puts the
			// form at (120,80), sizes it 900 by 320 and restores six column widths.
			string paramValue = DesktopBridge.GetProfileString(this._sis, "FormVehicleIncidenceMapping", string.Empty);
			if (!string.IsNullOrEmpty(paramValue))
			{
				string[] array = paramValue.Split(new char[]
				{
					','
				});
				// A position needs at least two entries. A position at or past the primary
				// screen's right or bottom edge falls back to (100,100).
				if (array.GetUpperBound(0) >= 1)
				{
					Point location = default(Point);
					location.X = Convert.ToInt32(array[0]);
					location.Y = Convert.ToInt32(array[1]);
					Rectangle bounds = Screen.PrimaryScreen.Bounds;
					if (location.X >= bounds.Right | location.Y >= bounds.Bottom)
					{
						location.X = 100;
						location.Y = 100;
					}
					this.Location = location;
					base.StartPosition = FormStartPosition.Manual;
				}
				if (array.GetUpperBound(0) >= 3)
				{
					// frm_change is already subscribed here, so a restored size that differs from
					// the designer size raises SizeChanged and marks the form dirty.
					this.Width = Convert.ToInt32(array[2]);
					this.Height = Convert.ToInt32(array[3]);
				}
				if (array.GetUpperBound(0) > 3)
				{
					int column = 0;
					// With the ten-entry example the upper bound is 9, so lastColumn is 5 and
					// columns 0 to 5 get entries 4 to 9. The entry count must not exceed four plus
					// the grid's column count.
					int lastColumn = array.GetUpperBound(0) - 4;
					for (;;)
					{
						if (column > lastColumn)
						{
							break;
						}
						this.dgvMapping.Columns[column].Width = Convert.ToInt32(array[column + 4]);
						column++;
					}
				}
			}
			// Only the control names change here. validData finds cells by column Name, which
			// these lines leave alone.
			this.btnOK.Name = EmbeddedStringLoader.GetString(942346450);
			this.btnCancel.Name = EmbeddedStringLoader.GetString(942363890);
			this.dgvMapping.Name = EmbeddedStringLoader.GetString(942374541);
			this.btnDefault.Name = EmbeddedStringLoader.GetString(942346781);
		}
		/// <summary>
		/// The widths are appended in grid column order after the formatted position and size. This
		/// is the order the constructor reads back from index 4 onward.
		/// </summary>
		private void frm_closing(object sender, FormClosingEventArgs e)
		{
			if (this.isDirty)
			{
				StringBuilder stringBuilder = new StringBuilder(string.Format(EmbeddedStringLoader.GetString(942374577), new object[]
				{
					base.Location.X,
					base.Location.Y,
					base.Size.Width,
					base.Size.Height
				}));
				foreach (DataGridViewColumn dataGridViewColumn in this.dgvMapping.Columns)
				{
					stringBuilder.Append(',');
					stringBuilder.Append(dataGridViewColumn.Width.ToString());
				}
				DesktopBridge.SetProfileString(this._sis, "FormVehicleIncidenceMapping", stringBuilder.ToString());
			}
		}
		private void frm_load(object sender, EventArgs e)
		{
			// If no database connection can be ensured, the form closes before any list is filled.
			if (!ModellerUtilities.EnsureConnected(this._sis, true))
			{
				base.Close();
			}
			else
			{
				// The item lists must be filled before LoadData, because LoadData only writes a
				// combo cell when its list contains the stored value.
				List<string> vehicleClasses = ModellerUtilities.GetColumnValues(Talbenor.WorkloadModeller.Database.Select.VehicleClasses_VehicleClass, null, null, false, 0);
				this.vehicleColumn.Items.Clear();
				this.responderColumn.Items.Clear();
				// The responder list starts with a blank and the WC entry ahead of the vehicle
				// classes, so a responder can be left empty or set to the -1 value.
				this.responderColumn.Items.Add(string.Empty);
				this.responderColumn.Items.Add(this.WC);
				foreach (string vehicleClass in vehicleClasses)
				{
					this.vehicleColumn.Items.Add(vehicleClass);
					this.responderColumn.Items.Add(vehicleClass);
				}
				List<string> incidentTypes = ModellerUtilities.GetColumnValues(Talbenor.WorkloadModeller.Database.Select.IncidentTypeOriginal, null, null, false, 0);
				this.incidentTypeColumn.Items.Clear();
				this.incidentTypeColumn.Items.Add(EmbeddedStringLoader.GetString(942359374));
				foreach (string incidentType in incidentTypes)
				{
					this.incidentTypeColumn.Items.Add(incidentType);
				}
				List<string> namedPeriods = ModellerUtilities.GetColumnValues(Talbenor.WorkloadModeller.Database.Select.NamedPeriods, null, null, false, 1);
				this.namedPeriodColumn.Items.Clear();
				this.namedPeriodColumn.Items.Add(string.Empty);
				foreach (string namedPeriod in namedPeriods)
				{
					this.namedPeriodColumn.Items.Add(namedPeriod);
				}
				// Status offers a blank plus three fixed entries; LoadData rejects any other
				// stored status.
				this.statusColumn.Items.Clear();
				this.statusColumn.Items.Add(string.Empty);
				this.statusColumn.Items.Add(EmbeddedStringLoader.GetString(942346795));
				this.statusColumn.Items.Add(EmbeddedStringLoader.GetString(942346813));
				this.statusColumn.Items.Add(EmbeddedStringLoader.GetString(942347201));
				this.LoadData();
			}
		}
		private void btnCancel_Click(object sender, EventArgs e)
		{
			base.Close();
		}
		/// <summary>
		/// Rebuilds the grid from the stored rows, reading columns in grid order: vehicle, incident
		/// type, responder, status, quantity, named period.
		/// </summary>
		private void LoadData()
		{
			this.dgvMapping.Rows.Clear();
			this.errorString.Clear();
			DataTable data = ModellerUtilities.Database.GetData(Talbenor.WorkloadModeller.Database.Select.VehicleIncidentMapping);
			int i = 0;
			while (i < data.Rows.Count)
			{
				// Rows with a null vehicle or incident type are skipped and never reach the grid
				// or the error list.
				if (data.Rows[i][0] != DBNull.Value && data.Rows[i][1] != DBNull.Value)
				{
					DataGridViewRow dataGridViewRow = new DataGridViewRow();
					this.dgvMapping.Rows.Add(dataGridViewRow);
					// The grid keeps its empty new-row entry last, so the row just added sits at
					// Count - 2. For example, after the first add Count is 2 and index is 0.
					int index = this.dgvMapping.Rows.Count - 2;
					this.dgvMapping.Rows[index].Cells[0].Value = data.Rows[i][0];
					// An incident type missing from the list leaves the cell empty and records the
					// 1-based row number together with the stored value.
					if (this.incidentTypeColumn.Items.Contains(data.Rows[i][1]))
					{
						this.dgvMapping.Rows[index].Cells[1].Value = data.Rows[i][1];
					}
					else
					{
						this.errorString.Add(string.Format(EmbeddedStringLoader.GetString(942347221), index + 1, data.Rows[i][1].ToString()));
					}
					if (data.Rows[i][2] != DBNull.Value)
					{
						// Column 2 must hold a boxed Int32 when not null, since this cast unboxes
						// it. Other values go through LoadSingleRecordSettings, and the cell shows
						// the format string it returns.
						if ((int)data.Rows[i][2] == -1)
						{
							this.dgvMapping.Rows[index].Cells[2].Value = this.WC;
						}
						else
						{
							double value = 0.0;
							bool isSet = false;
							string format = Convert.ToString(dgvMapping.Rows[index].Cells[2].Value);
							ModellerUtilities.LoadSingleRecordSettings(Convert.ToString(data.Rows[i][2]), ref format, ref value, ref isSet, ref value);
							this.dgvMapping.Rows[index].Cells[2].Value = format;
						}
					}
					if (data.Rows[i][3] != DBNull.Value)
					{
						if (this.statusColumn.Items.Contains(data.Rows[i][3]))
						{
							this.dgvMapping.Rows[index].Cells[3].Value = data.Rows[i][3];
						}
						else
						{
							this.errorString.Add(string.Format(EmbeddedStringLoader.GetString(942347249), index + 1, data.Rows[i][3].ToString()));
						}
					}
					// Quantity is copied without any check; validData checks it on save.
					if (data.Rows[i][4] != DBNull.Value)
					{
						this.dgvMapping.Rows[index].Cells[4].Value = data.Rows[i][4];
					}
					if (data.Rows[i][5] != DBNull.Value)
					{
						if (this.namedPeriodColumn.Items.Contains(data.Rows[i][5]))
						{
							this.dgvMapping.Rows[index].Cells[5].Value = data.Rows[i][5];
						}
						else
						{
							this.errorString.Add(string.Format(EmbeddedStringLoader.GetString(942347153), index + 1, data.Rows[i][5].ToString()));
						}
					}
				}
				i++;
			}
			// All dropped values are reported together in one warning, one per line.
			if (this.errorString.Count > 0)
			{
				StringBuilder stringBuilder = new StringBuilder(EmbeddedStringLoader.GetString(942347196));
				foreach (string value in this.errorString)
				{
					stringBuilder.Append('\n');
					stringBuilder.Append(value);
				}
				ModellerUtilities.ShowMessage(stringBuilder.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
		}
		private void dgvMapping_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
		{
			this.isDirty = true;
		}
		/// <summary>
		/// Handling this event stops the grid from showing its default error dialog when a cell
		/// value is rejected, such as a combo value missing from its list.
		/// </summary>
		private void dgvMapping_DataError(object sender, DataGridViewDataErrorEventArgs e)
		{
		}
		/// <summary>
		/// Returns true when every row passes; result is the opposite. The loop keeps going after a
		/// failure so that all failures are listed. Rows without a vehicle, including the new row,
		/// are ignored. A row with a vehicle needs an incident type. Responder, status and quantity
		/// must be all set or all blank, and when all are set the quantity must pass IsValidPattern
		/// and be above zero.
		/// </summary>
		private bool validData()
		{
			this.errorString.Clear();
			bool result = false;
			int rowNumber = 0;
			foreach (DataGridViewRow dataGridViewRow in this.dgvMapping.Rows)
			{
				// Every row is counted, skipped ones included, so message numbers match the
				// visible row position.
				rowNumber++;
				if (dataGridViewRow.Cells[0].Value != null)
				{
					if (dataGridViewRow.Cells[1].Value != null && !string.IsNullOrWhiteSpace(dataGridViewRow.Cells[1].Value.ToString()))
					{
						bool thirdSet = false;
						// The column Name values set in InitializeComponent come from the same
						// string IDs as these lookups, so the two must change together.
						if (dataGridViewRow.Cells[EmbeddedStringLoader.GetString(942347107)].Value != null)
						{
							thirdSet = !string.IsNullOrWhiteSpace(dataGridViewRow.Cells[EmbeddedStringLoader.GetString(942347107)].Value.ToString());
						}
						bool fourthSet = false;
						if (dataGridViewRow.Cells[EmbeddedStringLoader.GetString(942347015)].Value != null)
						{
							fourthSet = !string.IsNullOrWhiteSpace(dataGridViewRow.Cells[EmbeddedStringLoader.GetString(942347015)].Value.ToString());
						}
						bool fifthSet = false;
						if (dataGridViewRow.Cells[EmbeddedStringLoader.GetString(942347039)].Value != null)
						{
							fifthSet = !string.IsNullOrWhiteSpace(dataGridViewRow.Cells[EmbeddedStringLoader.GetString(942347039)].Value.ToString());
						}
						if (thirdSet & fourthSet & fifthSet)
						{
							if (!ModellerUtilities.IsValidPattern(Convert.ToString(dataGridViewRow.Cells[EmbeddedStringLoader.GetString(942347039)].Value)))
							{
								this.errorString.Add(string.Format(EmbeddedStringLoader.GetString(942347055), rowNumber));
								result = true;
							}
							else
							{
								// Example: a quantity of "0" can pass the pattern check but fails
								// here.
								if (Convert.ToInt32(dataGridViewRow.Cells[EmbeddedStringLoader.GetString(942347039)].Value) <= 0)
								{
									this.errorString.Add(string.Format(EmbeddedStringLoader.GetString(942347055), rowNumber));
									result = true;
								}
							}
						}
						else
						{
							// Example: a responder and status chosen with the quantity left blank
							// reports the all-or-none message.
							if (thirdSet | fourthSet | fifthSet)
							{
								this.errorString.Add(string.Format(EmbeddedStringLoader.GetString(942347485), rowNumber));
								result = true;
							}
						}
					}
					else
					{
						this.errorString.Add(string.Format(EmbeddedStringLoader.GetString(942347444), rowNumber));
						result = true;
					}
				}
			}
			if (this.errorString.Count > 0)
			{
				StringBuilder stringBuilder = new StringBuilder(EmbeddedStringLoader.GetString(942347356));
				stringBuilder.Append('\n');
				foreach (string value in this.errorString)
				{
					stringBuilder.Append('\n');
					stringBuilder.Append(value);
				}
				ModellerUtilities.ShowMessage(stringBuilder.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
			return !result;
		}
		/// <summary>
		/// Nothing is written unless validData passes. The stored table is emptied and then rebuilt
		/// from the grid, so grid rows without a vehicle are not stored and edits replace rather
		/// than merge.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			if (this.validData())
			{
				ModellerUtilities.Database.Delete(Delete.VehicleIncidentAssociationTable, null, null);
				int savedCount = 0;
				foreach (DataGridViewRow dataGridViewRow in this.dgvMapping.Rows)
				{
					if (dataGridViewRow.Cells[0].Value != null)
					{
						ModellerUtilities.Database.InsertIncidentVehicleMapping(Convert.ToString(dataGridViewRow.Cells[0].Value), Convert.ToString(dataGridViewRow.Cells[1].Value), Convert.ToString(dataGridViewRow.Cells[2].Value), Convert.ToString(dataGridViewRow.Cells[3].Value), Convert.ToString(dataGridViewRow.Cells[4].Value), Convert.ToString(dataGridViewRow.Cells[5].Value), this.WC);
						savedCount++;
					}
				}
				string message = EmbeddedStringLoader.GetString(942347390);
				// Exactly one saved row uses the fixed message; any other count, zero included,
				// uses the formatted count.
				if (savedCount != 1)
				{
					message = string.Format(EmbeddedStringLoader.GetString(942346735), savedCount);
				}
				ModellerUtilities.ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				base.Close();
			}
		}
		private void frm_change(object sender, EventArgs e)
		{
			this.isDirty = true;
		}
		/// <summary>
		/// Empties the grid only. The database is untouched until OK, which would then store no
		/// mappings.
		/// </summary>
		private void btnDefault_Click(object sender, EventArgs e)
		{
			this.dgvMapping.Rows.Clear();
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetSaveButton()
		{
			return this.btnOK;
		}
		/// <summary>
		/// Unhooks btnOK_Click from the old button before hooking the new one, so the replaced
		/// button no longer saves. A null argument leaves no save button wired.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetSaveButton(Button button)
		{
			if (this.btnOK != null)
			{
				this.btnOK.Click -= new EventHandler(this.btnOK_Click);
			}
			this.btnOK = button;
			if (this.btnOK != null)
			{
				this.btnOK.Click += new EventHandler(this.btnOK_Click);
			}
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetCancelButton()
		{
			return this.btnCancel;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetCancelButton(Button button)
		{
			if (this.btnCancel != null)
			{
				this.btnCancel.Click -= new EventHandler(this.btnCancel_Click);
			}
			this.btnCancel = button;
			if (this.btnCancel != null)
			{
				this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
			}
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal DataGridView GetVehicleGrid()
		{
			return this.dgvMapping;
		}
		/// <summary>
		/// Moves both grid handlers to the new grid. The column fields still refer to the columns
		/// built in InitializeComponent.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetVehicleGrid(DataGridView grid)
		{
			if (this.dgvMapping != null)
			{
				this.dgvMapping.ColumnWidthChanged -= new DataGridViewColumnEventHandler(this.dgvMapping_ColumnWidthChanged);
				this.dgvMapping.DataError -= new DataGridViewDataErrorEventHandler(this.dgvMapping_DataError);
			}
			this.dgvMapping = grid;
			if (this.dgvMapping != null)
			{
				this.dgvMapping.ColumnWidthChanged += new DataGridViewColumnEventHandler(this.dgvMapping_ColumnWidthChanged);
				this.dgvMapping.DataError += new DataGridViewDataErrorEventHandler(this.dgvMapping_DataError);
			}
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetClearButton()
		{
			return this.btnDefault;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetClearButton(Button button)
		{
			if (this.btnDefault != null)
			{
				this.btnDefault.Click -= new EventHandler(this.btnDefault_Click);
			}
			this.btnDefault = button;
			if (this.btnDefault != null)
			{
				this.btnDefault.Click += new EventHandler(this.btnDefault_Click);
			}
		}
	}
}
