/*
 * Dialog that takes a name and an optional comment for a copy of a set, checks the name against
 * the existing names for the chosen kind, and writes the accepted values into the parent's
 * newSetName and newSetComment fields. Load clears those fields first, so they stay empty when the
 * user cancels, closes the window, or fails validation and then closes. OK validates and then
 * closes the form; Cancel only closes it.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Talbenor.WorkloadModeller.Database;

namespace WorkloadModeller
{
	public class FormCopySet : Form
	{

		// Methods
		public FormCopySet(frmManageModellingSet parent, int setType)
		{
			this.InitializeComponent();
			this.parent = parent;
			// The int is cast without a range check, so a value outside the enum reaches the
			// default branch of the OK handler and shows an error.
			this.setType = (CopySetKind)setType;
			this.Button_Cancel.Name = "Button_Cancel";
			this.Button_OK.Name = "Button_OK";
		}

		private void FormCopySet_Load(object sender, EventArgs e)
		{
			// Replaces the designer's placeholder label text with the name of the set being
			// copied.
			this.SetNameLabel.Text = "Copy: " + this.parent.setName;
			// Resetting both fields here means a stale name from an earlier use of the parent
			// cannot be read back as a new copy request.
			this.parent.newSetName = string.Empty;
			this.parent.newSetComment = string.Empty;
		}

		private void Button_Cancel_Click(object sender, EventArgs e)
		{
			base.Close();
		}

		private void Button_OK_Click(object sender, EventArgs e)
		{
			// An empty name is rejected before any lookup.
			if (string.IsNullOrEmpty(this.NameTextBox.Text))
			{
				ModellerUtilities.ShowMessage("Error: No set name entered", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			// Each case either breaks, meaning the name is free, or shows a message and returns
			// without touching the parent.
			CopySetKind kind = this.setType;
			switch (kind)
			{
				case CopySetKind.Table:
					if (!ModellerUtilities.IsNumericText(this.NameTextBox.Text))
					{
						ModellerUtilities.ShowMessage("Error: Invalid set name entered", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
						return;
					}
					// The comparison ignores case, so "Abc" is reported as existing when "ABC" is
					// already in the list.
					if (!ModellerUtilities.Database.TableList(TableType.Table, true).Contains(this.NameTextBox.Text, StringComparer.OrdinalIgnoreCase))
					{
						break;
					}
					ModellerUtilities.ShowMessage(this.NameTextBox.Text + " already exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return;
				case CopySetKind.ActivityTypeHierarchy:
					if (!ModellerUtilities.GetColumnValues(Talbenor.WorkloadModeller.Database.Select.ActivityTypeHierarchy, null, null, false, 0).Contains(this.NameTextBox.Text, StringComparer.OrdinalIgnoreCase))
					{
						break;
					}
					ModellerUtilities.ShowMessage(this.NameTextBox.Text + " already exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return;
				case CopySetKind.ActivityList:
					if (!ModellerUtilities.GetColumnValues(Talbenor.WorkloadModeller.Database.Select.ActivityList, null, null, false, 1).Contains(this.NameTextBox.Text, StringComparer.OrdinalIgnoreCase))
					{
						break;
					}
					ModellerUtilities.ShowMessage(this.NameTextBox.Text + " already exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return;
				case CopySetKind.UserFieldDefinition:
					if (!ModellerUtilities.GetColumnValues(Talbenor.WorkloadModeller.Database.Select.UserFieldDefinition, null, null, false, 1).Contains(this.NameTextBox.Text, StringComparer.OrdinalIgnoreCase))
					{
						break;
					}
					ModellerUtilities.ShowMessage(this.NameTextBox.Text + " already exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return;
				case CopySetKind.View:
					if (!ModellerUtilities.IsNumericText(this.NameTextBox.Text))
					{
						ModellerUtilities.ShowMessage("Error: Invalid set name entered", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
						return;
					}
					if (!ModellerUtilities.Database.TableList(TableType.TableView, true).Contains(this.NameTextBox.Text, StringComparer.OrdinalIgnoreCase))
					{
						break;
					}
					ModellerUtilities.ShowMessage(this.NameTextBox.Text + " already exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return;
				case CopySetKind.ResourceTypeHierarchy:
					if (!ModellerUtilities.GetColumnValues(Talbenor.WorkloadModeller.Database.Select.ResourceTypeHierarchy, null, null, false, 0).Contains(this.NameTextBox.Text, StringComparer.OrdinalIgnoreCase))
					{
						break;
					}
					ModellerUtilities.ShowMessage(this.NameTextBox.Text + " already exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return;
				// An unknown kind writes nothing and leaves the parent's name empty.
				default:
					ModellerUtilities.ShowMessage("Error. Unknown form set type", MessageBoxButtons.OK, MessageBoxIcon.Hand);
					return;
			}
			// This line is reached only through a break in the switch, after the name has passed
			// the checks for its kind.
			this.parent.newSetName = this.NameTextBox.Text;
			// With an empty comment, the parent keeps the empty string set in Load.
			if (!string.IsNullOrEmpty(this.CommentTextBox.Text))
			{
				// Comments are cut to 255 characters, so a 300-character comment keeps only its
				// first 255.
				if (this.CommentTextBox.Text.Length > 255)
				{
					this.parent.newSetComment = this.CommentTextBox.Text.Substring(0, 255);
				}
				else
				{
					this.parent.newSetComment = this.CommentTextBox.Text;
				}
			}
			base.Close();
		}

		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(FormCopySet));
			this.SetNameLabel = new Label();
			this.NameLabel = new Label();
			this.CommentLabel = new Label();
			this.NameTextBox = new TextBox();
			this.CommentTextBox = new TextBox();
			this.Button_Cancel = new Button();
			this.Button_OK = new Button();
			base.SuspendLayout();
			this.SetNameLabel.AutoSize = true;
			this.SetNameLabel.Location = new System.Drawing.Point(12, 9);
			this.SetNameLabel.Name = "Label_Current";
			this.SetNameLabel.Size = new System.Drawing.Size(97, 13);
			this.SetNameLabel.TabIndex = 0;
			this.SetNameLabel.Text = "Copy Hierarchy to:";
			this.NameLabel.AutoSize = true;
			this.NameLabel.Location = new System.Drawing.Point(20, 37);
			this.NameLabel.Name = "LabelName";
			this.NameLabel.Size = new System.Drawing.Size(22, 13);
			this.NameLabel.TabIndex = 1;
			this.NameLabel.Text = "Name";
			this.CommentLabel.AutoSize = true;
			this.CommentLabel.Location = new System.Drawing.Point(20, 60);
			this.CommentLabel.Name = "LabelComment";
			this.CommentLabel.Size = new System.Drawing.Size(54, 13);
			this.CommentLabel.TabIndex = 2;
			this.CommentLabel.Text = "Comment";
			this.NameTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.NameTextBox.Location = new System.Drawing.Point(74, 34);
			this.NameTextBox.Name = "TextBoxNewSetName";
			this.NameTextBox.Size = new System.Drawing.Size(198, 20);
			this.NameTextBox.TabIndex = 3;
			this.CommentTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.CommentTextBox.Location = new System.Drawing.Point(74, 60);
			this.CommentTextBox.Name = "TextBoxNewSetComment";
			this.CommentTextBox.Size = new System.Drawing.Size(198, 20);
			this.CommentTextBox.TabIndex = 4;
			this.Button_Cancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.Button_Cancel.Location = new System.Drawing.Point(195, 97);
			this.Button_Cancel.Name = "Button_Cancel";
			this.Button_Cancel.Size = new System.Drawing.Size(77, 23);
			this.Button_Cancel.TabIndex = 5;
			this.Button_Cancel.Text = "Cancel";
			this.Button_Cancel.UseVisualStyleBackColor = true;
			this.Button_Cancel.Click += new EventHandler(this.Button_Cancel_Click);
			this.Button_OK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.Button_OK.Location = new System.Drawing.Point(112, 97);
			this.Button_OK.Name = "Button_OK";
			this.Button_OK.Size = new System.Drawing.Size(77, 23);
			this.Button_OK.TabIndex = 6;
			this.Button_OK.Text = "OK";
			this.Button_OK.UseVisualStyleBackColor = true;
			this.Button_OK.Click += new EventHandler(this.Button_OK_Click);
			base.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.ClientSize = new System.Drawing.Size(284, 132);
			base.Controls.Add(this.Button_OK);
			base.Controls.Add(this.Button_Cancel);
			base.Controls.Add(this.CommentTextBox);
			base.Controls.Add(this.NameTextBox);
			base.Controls.Add(this.CommentLabel);
			base.Controls.Add(this.NameLabel);
			base.Controls.Add(this.SetNameLabel);
			base.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = "FormCopySet";
			this.Text = "Create Copy";
			base.Load += new EventHandler(this.FormCopySet_Load);
			base.ResumeLayout(false);
			base.PerformLayout();
		}

		[DebuggerNonUserCode]
		protected override void Dispose(bool disposing)
		{
			// The finally block makes the base dispose run even if disposing the components
			// throws.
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

		// Properties
		internal new Button CancelButton
		{
			// The `new` modifier hides Form.CancelButton, so code holding a Form reference gets
			// the base property instead of this one.
			[MethodImpl(MethodImplOptions.Synchronized)]
			get
			{
				return this.Button_Cancel;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				// The setter moves the Click handler from the old button to the new one, so the
				// handler stays attached only to the current button.
				if (this.Button_Cancel != null)
				{
					this.Button_Cancel.Click -= new EventHandler(this.Button_Cancel_Click);
				}
				this.Button_Cancel = value;
				if (this.Button_Cancel != null)
				{
					this.Button_Cancel.Click += new EventHandler(this.Button_Cancel_Click);
				}
			}
		}

		internal Button OKButton
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			get
			{
				return this.Button_OK;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (this.Button_OK != null)
				{
					this.Button_OK.Click -= new EventHandler(this.Button_OK_Click);
				}
				this.Button_OK = value;
				if (this.Button_OK != null)
				{
					this.Button_OK.Click += new EventHandler(this.Button_OK_Click);
				}
			}
		}

		// Fields
		private frmManageModellingSet parent;
		/// <summary>
		/// Selects which list of existing names the OK handler checks, and whether the name must
		/// pass IsNumericText.
		/// </summary>
		private CopySetKind setType;
		private IContainer components;
		internal Label SetNameLabel;
		internal Label NameLabel;
		internal Label CommentLabel;
		internal TextBox NameTextBox;
		internal TextBox CommentTextBox;
		private Button Button_Cancel;
		private Button Button_OK;
	}
}
