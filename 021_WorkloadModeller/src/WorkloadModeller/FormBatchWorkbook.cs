/*
 * Lets the user pick one workbook from the list it is given and hands the choice back to the
 * comparing form through its BatchWorkbook property. Load clears that property, fills the combo
 * box with each workbook's fileLocation in list order, and preselects the only entry when there is
 * just one. OK is enabled only while an entry is selected. OK stores the chosen workbook and sets
 * DialogResult, while Cancel just closes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace WorkloadModeller
{
	public class FormBatchWorkbook : Form
	{
		public FormBatchWorkbook(FormCompareWorkbooks parent, List<wmWorkbook> workbooks)
		{
			this.InitializeComponent();
			this.parentForm = parent;
			this.workbooks = workbooks;
			this.cmbWorkbook.Name = EmbeddedStringLoader.GetString(942367332);
			this.btnOK.Name = EmbeddedStringLoader.GetString(942363788);
			this.btnCancel.Name = EmbeddedStringLoader.GetString(942363890);
		}

		private void FormBatchWorkbook_Load(object sender, EventArgs e)
		{
			// Clearing first means closing or cancelling leaves the parent with null rather than
			// an earlier choice.
			this.parentForm.BatchWorkbook = null;
			foreach (wmWorkbook workbook in this.workbooks)
			{
				this.GetWorkbookComboBox().Items.Add(workbook.fileLocation);
			}
			if (this.GetWorkbookComboBox().Items.Count == 1)
			{
				this.GetWorkbookComboBox().SelectedIndex = 0;
			}
			// Covers the case where no entry is selected, such as an empty list or several
			// entries, so OK starts disabled.
			this.GetOkButton().Enabled = (this.GetWorkbookComboBox().SelectedIndex != -1);
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			base.Close();
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			// The combo index equals the list index because items were added in list order and are
			// not re-sorted, so picking the third path returns workbooks[2].
			this.parentForm.BatchWorkbook = this.workbooks[this.GetWorkbookComboBox().SelectedIndex];
			// On a form shown with ShowDialog, setting DialogResult also closes it.
			this.DialogResult = DialogResult.OK;
		}

		private void cmbWorkbook_SelectedIndexChanged(object sender, EventArgs e)
		{
			this.GetOkButton().Enabled = (this.GetWorkbookComboBox().SelectedIndex != -1);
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
			ComponentResourceManager resources = new ComponentResourceManager(typeof(FormBatchWorkbook));
			this.workbookLabel = new System.Windows.Forms.Label();
			this.cmbWorkbook = new System.Windows.Forms.ComboBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			base.SuspendLayout();
			this.workbookLabel.AutoSize = true;
			this.workbookLabel.Location = new System.Drawing.Point(12, 15);
			this.workbookLabel.Name = EmbeddedStringLoader.GetString(942367356);
			this.workbookLabel.Size = new System.Drawing.Size(57, 13);
			this.workbookLabel.TabIndex = 0;
			this.workbookLabel.Text = EmbeddedStringLoader.GetString(942367233);
			this.cmbWorkbook.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.cmbWorkbook.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cmbWorkbook.FormattingEnabled = true;
			this.cmbWorkbook.Location = new System.Drawing.Point(81, 12);
			this.cmbWorkbook.Name = EmbeddedStringLoader.GetString(942367248);
			this.cmbWorkbook.Size = new System.Drawing.Size(257, 21);
			this.cmbWorkbook.TabIndex = 1;
			this.cmbWorkbook.SelectedIndexChanged += new EventHandler(this.cmbWorkbook_SelectedIndexChanged);
			this.btnOK.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.btnOK.Enabled = false;
			this.btnOK.Location = new System.Drawing.Point(188, 50);
			this.btnOK.Name = EmbeddedStringLoader.GetString(942364399);
			this.btnOK.Size = new System.Drawing.Size(72, 26);
			this.btnOK.TabIndex = 18;
			this.btnOK.Text = EmbeddedStringLoader.GetString(942364415);
			this.btnOK.UseVisualStyleBackColor = true;
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			this.btnCancel.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.btnCancel.Location = new System.Drawing.Point(266, 50);
			this.btnCancel.Name = EmbeddedStringLoader.GetString(942364360);
			this.btnCancel.Size = new System.Drawing.Size(72, 26);
			this.btnCancel.TabIndex = 17;
			this.btnCancel.Text = EmbeddedStringLoader.GetString(942364379);
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
			base.AutoScaleDimensions = new SizeF(6f, 13f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.ClientSize = new Size(350, 88);
			base.Controls.Add(this.btnOK);
			base.Controls.Add(this.btnCancel);
			base.Controls.Add(this.cmbWorkbook);
			base.Controls.Add(this.workbookLabel);
			base.Icon = (Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
			base.Name = EmbeddedStringLoader.GetString(942367273);
			this.Text = EmbeddedStringLoader.GetString(942367681);
			base.Load += new EventHandler(this.FormBatchWorkbook_Load);
			base.ResumeLayout(false);
			base.PerformLayout();
		}

		internal ComboBox GetWorkbookComboBox()
		{
			return this.cmbWorkbook;
		}

		/// <summary>
		/// Moves the SelectedIndexChanged handler from the old control to the new one, skipping
		/// either side when it is null, so only the current combo box drives the OK button.
		/// </summary>
		internal void SetWorkbookComboBox(ComboBox WithEventsValue)
		{
			if (this.cmbWorkbook != null)
			{
				this.cmbWorkbook.SelectedIndexChanged -= new EventHandler(this.cmbWorkbook_SelectedIndexChanged);
			}
			this.cmbWorkbook = WithEventsValue;
			if (this.cmbWorkbook != null)
			{
				this.cmbWorkbook.SelectedIndexChanged += new EventHandler(this.cmbWorkbook_SelectedIndexChanged);
			}
		}

		internal Button GetOkButton()
		{
			return this.btnOK;
		}

		internal void SetOkButton(Button WithEventsValue)
		{
			if (this.btnOK != null)
			{
				this.btnOK.Click -= new EventHandler(this.btnOK_Click);
			}
			this.btnOK = WithEventsValue;
			if (this.btnOK != null)
			{
				this.btnOK.Click += new EventHandler(this.btnOK_Click);
			}
		}

		internal Button GetCancelButton()
		{
			return this.btnCancel;
		}

		internal void SetCancelButton(Button WithEventsValue)
		{
			if (this.btnCancel != null)
			{
				this.btnCancel.Click -= new EventHandler(this.btnCancel_Click);
			}
			this.btnCancel = WithEventsValue;
			if (this.btnCancel != null)
			{
				this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
			}
		}

		internal Label workbookLabel;

		private List<wmWorkbook> workbooks;

		private FormCompareWorkbooks parentForm;

		private ComboBox cmbWorkbook;

		private Button btnOK;

		private Button btnCancel;

		private IContainer components;
	}
}
