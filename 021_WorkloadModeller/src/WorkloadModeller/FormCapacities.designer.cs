using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using Talbenor.WorkloadModeller.Database;

namespace WorkloadModeller
{
	public partial class FormCapacities : Form
	{
		public FormCapacities()
		{
			this.InitializeComponent();
			this.capacityGrid.DefaultCellStyle.SelectionBackColor = this.capacityGrid.DefaultCellStyle.BackColor;
			this.capacityGrid.DefaultCellStyle.SelectionForeColor = this.capacityGrid.DefaultCellStyle.ForeColor;
			this.btnDeleteSelect.Name = EmbeddedStringLoader.GetString(942367732);
			this.chkSelectAll.Name = EmbeddedStringLoader.GetString(942367624);
			this.btnUpdate.Name = EmbeddedStringLoader.GetString(942367654);
			this.btnDelete.Name = EmbeddedStringLoader.GetString(942367672);
			this.btnMaxAppliances.Name = EmbeddedStringLoader.GetString(942367582);
		}

		private void FormCapacities_Load(object sender, EventArgs e)
		{
			this.LoadCapacities();
			this.LoadAppliances();
			this.LoadLocations();
		}

		private void LoadCapacities()
		{
			this.capacityGrid.Rows.Clear();
			DataTable table = ModellerUtilities.Database.GetData(Talbenor.WorkloadModeller.Database.Select.Capacities);
			int i = 0;
			int last = table.Rows.Count - 1;
			while (i <= last)
			{
				DataGridViewRow row = new DataGridViewRow();
				this.capacityGrid.Rows.Add(row);
				int rowIndex = this.capacityGrid.Rows.Count - 1;
				this.capacityGrid.Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942363514)].Value = table.Rows[i][EmbeddedStringLoader.GetString(942364032)];
				this.capacityGrid.Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942366120)].Value = table.Rows[i][EmbeddedStringLoader.GetString(942366120)];
				this.capacityGrid.Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942364149)].Value = table.Rows[i][EmbeddedStringLoader.GetString(942364149)];
				this.capacityGrid.Rows[rowIndex].Cells[EmbeddedStringLoader.GetString(942367593)].Value = table.Rows[i][EmbeddedStringLoader.GetString(942367608)];
				i++;
			}
		}

		private void LoadAppliances()
		{
			DataTable table = ModellerUtilities.Database.GetData(Talbenor.WorkloadModeller.Database.Select.Appliances);
			int i = 0;
			int last = table.Rows.Count - 1;
			while (i <= last)
			{
				FormCapacities.CapacityItem item = new FormCapacities.CapacityItem(Convert.ToInt32(table.Rows[i][0]), Convert.ToString(table.Rows[i][1]));
				this.capacityComboBox.Items.Add(item);
				i++;
			}
		}

		private void LoadLocations()
		{
			DataTable table = ModellerUtilities.Database.GetData(Talbenor.WorkloadModeller.Database.Select.Locations);
			int i = 0;
			int last = table.Rows.Count - 1;
			while (i <= last)
			{
				this.targetListBox.Items.Add(table.Rows[i][0]);
				i++;
			}
		}

		private void btnDeleteSelect_Click(object sender, EventArgs e)
		{
			bool deleted = false;
			foreach (DataGridViewRow row in this.capacityGrid.Rows)
			{
				if (row.Cells[EmbeddedStringLoader.GetString(942367509)].Value != null && (bool)row.Cells[EmbeddedStringLoader.GetString(942367509)].Value)
				{
					ModellerUtilities.Database.Delete(Talbenor.WorkloadModeller.Database.Delete.Capacity, row.Cells[EmbeddedStringLoader.GetString(942363514)].Value, row.Cells[EmbeddedStringLoader.GetString(942366120)].Value);
					deleted = true;
				}
			}
			if (deleted)
			{
				this.LoadCapacities();
				return;
			}
			ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942367513), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
		}

		private void btnDelete_Click(object sender, EventArgs e)
		{
			if (!this.IsCapacitySelected())
			{
				return;
			}
			FormCapacities.CapacityItem item = (FormCapacities.CapacityItem)this.capacityComboBox.SelectedItem;
			if (ModellerUtilities.Database.Delete(Talbenor.WorkloadModeller.Database.Delete.Capacity, item.GetId(), null) > 0)
			{
				this.LoadCapacities();
			}
		}

		private void btnUpdate_Click(object sender, EventArgs e)
		{
			if (!this.IsCapacitySelected())
			{
				return;
			}
			int maximum = 0;
			if (!int.TryParse(this.valueTextBox.Text, out maximum))
			{
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942367546), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			if (maximum < 1)
			{
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942367975), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			if (this.targetListBox.CheckedItems.Count == 0)
			{
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942367885), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			FormCapacities.CapacityItem item = (FormCapacities.CapacityItem)this.capacityComboBox.SelectedItem;
			int i = 0;
			int last = this.targetListBox.CheckedItems.Count - 1;
			while (i <= last)
			{
				ModellerUtilities.Database.Delete(Talbenor.WorkloadModeller.Database.Delete.Capacity, this.targetListBox.CheckedItems[i], item.GetId());
				ModellerUtilities.Database.UpdateData(Talbenor.WorkloadModeller.Database.Update.Capacity, this.targetListBox.CheckedItems[i], item.GetId(), maximum);
				i++;
			}
			this.LoadCapacities();
		}

		private bool IsCapacitySelected()
		{
			if (this.capacityComboBox.SelectedIndex == -1)
			{
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942367904), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return false;
			}
			return true;
		}

		private void chkSelectAll_CheckedChanged(object sender, EventArgs e)
		{
			int i = 0;
			int last = this.targetListBox.Items.Count - 1;
			while (i <= last)
			{
				this.targetListBox.SetItemChecked(i, this.GetSelectAllCheckBox().Checked);
				i++;
			}
		}

		private void btnMaxAppliances_Click(object sender, EventArgs e)
		{
			this.Opacity = 0.5;
			new FormMaxAppliances
			{
				StartPosition = FormStartPosition.CenterParent
			}.ShowDialog();
			this.Opacity = 1.0;
		}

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
			ComponentResourceManager resources = new ComponentResourceManager(typeof(FormCapacities));
			this.gridGroupBox = new System.Windows.Forms.GroupBox();
			this.btnDeleteSelect = new System.Windows.Forms.Button();
			this.capacityGrid = new System.Windows.Forms.DataGridView();
			this.selectColumn = new System.Windows.Forms.DataGridViewCheckBoxColumn();
			this.nameColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.keyColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.detailColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.valueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.settingsGroupBox = new System.Windows.Forms.GroupBox();
			this.chkSelectAll = new System.Windows.Forms.CheckBox();
			this.btnUpdate = new System.Windows.Forms.Button();
			this.valueTextBox = new System.Windows.Forms.TextBox();
			this.targetListBox = new System.Windows.Forms.CheckedListBox();
			this.btnDelete = new System.Windows.Forms.Button();
			this.capacityComboBox = new System.Windows.Forms.ComboBox();
			this.gridNameColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.gridKeyColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.gridDetailColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.gridValueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.btnMaxAppliances = new System.Windows.Forms.Button();
			this.gridGroupBox.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.capacityGrid)).BeginInit();
			this.settingsGroupBox.SuspendLayout();
			base.SuspendLayout();
			this.gridGroupBox.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
			this.gridGroupBox.Controls.Add(this.btnDeleteSelect);
			this.gridGroupBox.Controls.Add(this.capacityGrid);
			this.gridGroupBox.Location = new System.Drawing.Point(12, 12);
			this.gridGroupBox.Name = EmbeddedStringLoader.GetString(942367808);
			this.gridGroupBox.Size = new System.Drawing.Size(329, 399);
			this.gridGroupBox.TabIndex = 0;
			this.gridGroupBox.TabStop = false;
			this.gridGroupBox.Text = EmbeddedStringLoader.GetString(942367824);
			this.btnDeleteSelect.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.btnDeleteSelect.Location = new System.Drawing.Point(178, 367);
			this.btnDeleteSelect.Name = EmbeddedStringLoader.GetString(942367849);
			this.btnDeleteSelect.Size = new System.Drawing.Size(145, 26);
			this.btnDeleteSelect.TabIndex = 5;
			this.btnDeleteSelect.Text = EmbeddedStringLoader.GetString(942367758);
			this.btnDeleteSelect.UseVisualStyleBackColor = true;
			this.btnDeleteSelect.Click += new EventHandler(this.btnDeleteSelect_Click);
			this.capacityGrid.AllowUserToAddRows = false;
			this.capacityGrid.AllowUserToDeleteRows = false;
			this.capacityGrid.Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.capacityGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.capacityGrid.Columns.AddRange(new DataGridViewColumn[]
			{
				this.selectColumn,
				this.nameColumn,
				this.keyColumn,
				this.detailColumn,
				this.valueColumn
			});
			this.capacityGrid.Location = new System.Drawing.Point(6, 19);
			this.capacityGrid.Name = EmbeddedStringLoader.GetString(942367790);
			this.capacityGrid.RowHeadersVisible = false;
			this.capacityGrid.Size = new System.Drawing.Size(317, 342);
			this.capacityGrid.TabIndex = 1;
			this.capacityGrid.TabStop = false;
			this.selectColumn.HeaderText = string.Empty;
			this.selectColumn.Name = EmbeddedStringLoader.GetString(942367509);
			this.selectColumn.Width = 20;
			this.nameColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
			this.nameColumn.HeaderText = EmbeddedStringLoader.GetString(942363514);
			this.nameColumn.Name = EmbeddedStringLoader.GetString(942363514);
			this.nameColumn.ReadOnly = true;
			this.keyColumn.HeaderText = EmbeddedStringLoader.GetString(942366120);
			this.keyColumn.Name = EmbeddedStringLoader.GetString(942366120);
			this.keyColumn.Visible = false;
			this.detailColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
			this.detailColumn.HeaderText = EmbeddedStringLoader.GetString(942368202);
			this.detailColumn.Name = EmbeddedStringLoader.GetString(942364149);
			this.detailColumn.ReadOnly = true;
			this.detailColumn.Width = 95;
			this.valueColumn.HeaderText = EmbeddedStringLoader.GetString(942368230);
			this.valueColumn.Name = EmbeddedStringLoader.GetString(942367593);
			this.valueColumn.ReadOnly = true;
			this.valueColumn.Width = 40;
			this.settingsGroupBox.Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Right));
			this.settingsGroupBox.Controls.Add(this.chkSelectAll);
			this.settingsGroupBox.Controls.Add(this.btnUpdate);
			this.settingsGroupBox.Controls.Add(this.valueTextBox);
			this.settingsGroupBox.Controls.Add(this.targetListBox);
			this.settingsGroupBox.Controls.Add(this.btnDelete);
			this.settingsGroupBox.Controls.Add(this.capacityComboBox);
			this.settingsGroupBox.Location = new System.Drawing.Point(347, 12);
			this.settingsGroupBox.Name = EmbeddedStringLoader.GetString(942368232);
			this.settingsGroupBox.Size = new System.Drawing.Size(260, 399);
			this.settingsGroupBox.TabIndex = 1;
			this.settingsGroupBox.TabStop = false;
			this.settingsGroupBox.Text = EmbeddedStringLoader.GetString(942368248);
			this.chkSelectAll.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.chkSelectAll.AutoSize = true;
			this.chkSelectAll.Location = new System.Drawing.Point(6, 344);
			this.chkSelectAll.Name = EmbeddedStringLoader.GetString(942368175);
			this.chkSelectAll.Size = new System.Drawing.Size(116, 17);
			this.chkSelectAll.TabIndex = 5;
			this.chkSelectAll.Text = EmbeddedStringLoader.GetString(942368070);
			this.chkSelectAll.UseVisualStyleBackColor = true;
			this.chkSelectAll.CheckedChanged += new EventHandler(this.chkSelectAll_CheckedChanged);
			this.btnUpdate.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.btnUpdate.Location = new System.Drawing.Point(51, 367);
			this.btnUpdate.Name = EmbeddedStringLoader.GetString(942368088);
			this.btnUpdate.Size = new System.Drawing.Size(203, 26);
			this.btnUpdate.TabIndex = 4;
			this.btnUpdate.Text = EmbeddedStringLoader.GetString(942368115);
			this.btnUpdate.UseVisualStyleBackColor = true;
			this.btnUpdate.Click += new EventHandler(this.btnUpdate_Click);
			this.valueTextBox.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.valueTextBox.Location = new System.Drawing.Point(6, 371);
			this.valueTextBox.Name = EmbeddedStringLoader.GetString(942368027);
			this.valueTextBox.Size = new System.Drawing.Size(39, 20);
			this.valueTextBox.TabIndex = 3;
			this.valueTextBox.Text = EmbeddedStringLoader.GetString(942361672);
			this.valueTextBox.TextAlign = HorizontalAlignment.Center;
			this.targetListBox.Anchor = (((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right);
			this.targetListBox.FormattingEnabled = true;
			this.targetListBox.Location = new System.Drawing.Point(6, 56);
			this.targetListBox.Name = EmbeddedStringLoader.GetString(942368049);
			this.targetListBox.Size = new System.Drawing.Size(248, 274);
			this.targetListBox.TabIndex = 2;
			this.btnDelete.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
			this.btnDelete.Location = new System.Drawing.Point(185, 20);
			this.btnDelete.Name = EmbeddedStringLoader.GetString(942368465);
			this.btnDelete.Size = new System.Drawing.Size(69, 26);
			this.btnDelete.TabIndex = 1;
			this.btnDelete.Text = EmbeddedStringLoader.GetString(942368496);
			this.btnDelete.UseVisualStyleBackColor = true;
			this.btnDelete.Click += new EventHandler(this.btnDelete_Click);
			this.capacityComboBox.Anchor = (AnchorStyles.Top | AnchorStyles.Right);
			this.capacityComboBox.FormattingEnabled = true;
			this.capacityComboBox.Location = new System.Drawing.Point(6, 24);
			this.capacityComboBox.Name = EmbeddedStringLoader.GetString(942368384);
			this.capacityComboBox.Size = new System.Drawing.Size(173, 21);
			this.capacityComboBox.TabIndex = 0;
			this.gridNameColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
			this.gridNameColumn.HeaderText = EmbeddedStringLoader.GetString(942363514);
			this.gridNameColumn.Name = EmbeddedStringLoader.GetString(942364579);
			this.gridNameColumn.ReadOnly = true;
			this.gridKeyColumn.HeaderText = EmbeddedStringLoader.GetString(942366120);
			this.gridKeyColumn.Name = EmbeddedStringLoader.GetString(942364496);
			this.gridKeyColumn.Visible = false;
			this.gridDetailColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
			this.gridDetailColumn.HeaderText = EmbeddedStringLoader.GetString(942368202);
			this.gridDetailColumn.Name = EmbeddedStringLoader.GetString(942364529);
			this.gridDetailColumn.ReadOnly = true;
			this.gridValueColumn.HeaderText = EmbeddedStringLoader.GetString(942368230);
			this.gridValueColumn.Name = EmbeddedStringLoader.GetString(942368421);
			this.gridValueColumn.ReadOnly = true;
			this.gridValueColumn.Width = 40;
			this.btnMaxAppliances.Anchor = (AnchorStyles.Bottom | AnchorStyles.Left);
			this.btnMaxAppliances.Location = new System.Drawing.Point(18, 417);
			this.btnMaxAppliances.Name = EmbeddedStringLoader.GetString(942368326);
			this.btnMaxAppliances.Size = new System.Drawing.Size(145, 26);
			this.btnMaxAppliances.TabIndex = 6;
			this.btnMaxAppliances.Text = EmbeddedStringLoader.GetString(942368338);
			this.btnMaxAppliances.UseVisualStyleBackColor = true;
			this.btnMaxAppliances.Click += new EventHandler(this.btnMaxAppliances_Click);
			base.AutoScaleDimensions = new SizeF(6f, 13f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.ClientSize = new Size(619, 450);
			base.Controls.Add(this.btnMaxAppliances);
			base.Controls.Add(this.settingsGroupBox);
			base.Controls.Add(this.gridGroupBox);
			base.Icon = (Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = EmbeddedStringLoader.GetString(942368369);
			this.Text = EmbeddedStringLoader.GetString(942368270);
			base.Load += new EventHandler(this.FormCapacities_Load);
			this.gridGroupBox.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.capacityGrid)).EndInit();
			this.settingsGroupBox.ResumeLayout(false);
			this.settingsGroupBox.PerformLayout();
			base.ResumeLayout(false);
		}

		internal Button GetApplyButton()
		{
			return this.btnUpdate;
		}

		internal void SetApplyButton(Button WithEventsValue)
		{
			if (this.btnUpdate != null)
			{
				this.btnUpdate.Click -= new EventHandler(this.btnUpdate_Click);
			}
			this.btnUpdate = WithEventsValue;
			if (this.btnUpdate != null)
			{
				this.btnUpdate.Click += new EventHandler(this.btnUpdate_Click);
			}
		}

		internal Button GetDeleteCapacityButton()
		{
			return this.btnDelete;
		}

		internal void SetDeleteCapacityButton(Button WithEventsValue)
		{
			if (this.btnDelete != null)
			{
				this.btnDelete.Click -= new EventHandler(this.btnDelete_Click);
			}
			this.btnDelete = WithEventsValue;
			if (this.btnDelete != null)
			{
				this.btnDelete.Click += new EventHandler(this.btnDelete_Click);
			}
		}

		internal Button GetDeleteRowsButton()
		{
			return this.btnDeleteSelect;
		}

		internal void SetDeleteRowsButton(Button WithEventsValue)
		{
			if (this.btnDeleteSelect != null)
			{
				this.btnDeleteSelect.Click -= new EventHandler(this.btnDeleteSelect_Click);
			}
			this.btnDeleteSelect = WithEventsValue;
			if (this.btnDeleteSelect != null)
			{
				this.btnDeleteSelect.Click += new EventHandler(this.btnDeleteSelect_Click);
			}
		}

		internal CheckBox GetSelectAllCheckBox()
		{
			return this.chkSelectAll;
		}

		internal void SetSelectAllCheckBox(CheckBox WithEventsValue)
		{
			if (this.chkSelectAll != null)
			{
				this.chkSelectAll.CheckedChanged -= new EventHandler(this.chkSelectAll_CheckedChanged);
			}
			this.chkSelectAll = WithEventsValue;
			if (this.chkSelectAll != null)
			{
				this.chkSelectAll.CheckedChanged += new EventHandler(this.chkSelectAll_CheckedChanged);
			}
		}

		internal Button GetMaxAppliancesButton()
		{
			return this.btnMaxAppliances;
		}

		internal void SetMaxAppliancesButton(Button WithEventsValue)
		{
			if (this.btnMaxAppliances != null)
			{
				this.btnMaxAppliances.Click -= new EventHandler(this.btnMaxAppliances_Click);
			}
			this.btnMaxAppliances = WithEventsValue;
			if (this.btnMaxAppliances != null)
			{
				this.btnMaxAppliances.Click += new EventHandler(this.btnMaxAppliances_Click);
			}
		}

		internal GroupBox gridGroupBox;

		internal DataGridView capacityGrid;

		internal GroupBox settingsGroupBox;

		private Button btnUpdate;

		internal TextBox valueTextBox;

		internal CheckedListBox targetListBox;

		private Button btnDelete;

		internal ComboBox capacityComboBox;

		internal DataGridViewCheckBoxColumn selectColumn;

		internal DataGridViewTextBoxColumn nameColumn;

		internal DataGridViewTextBoxColumn keyColumn;

		internal DataGridViewTextBoxColumn detailColumn;

		internal DataGridViewTextBoxColumn valueColumn;

		private Button btnDeleteSelect;

		internal DataGridViewTextBoxColumn gridNameColumn;

		internal DataGridViewTextBoxColumn gridKeyColumn;

		internal DataGridViewTextBoxColumn gridDetailColumn;

		internal DataGridViewTextBoxColumn gridValueColumn;

		private CheckBox chkSelectAll;

		private Button btnMaxAppliances;

		private IContainer components;

		private sealed partial class CapacityItem
		{
			public CapacityItem(int id, string text)
			{
				this.id = id;
				this.text = text;
			}

			public override string ToString()
			{
				return this.text;
			}

			private int id;

			private string text = string.Empty;
		}
	}
}
