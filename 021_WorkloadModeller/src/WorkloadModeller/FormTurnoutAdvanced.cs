/*
 * Lets the user switch two turnout limits on or off and enter a value for each, keeping them in
 * the desktop profile through DesktopBridge instead of on an OK step. Load reads four profile keys
 * into two checkbox and textbox pairs. Each checkbox change writes its flag as "1" or "0" at once
 * and enables its textbox, and each textbox writes its text when focus leaves it. Both textboxes
 * start disabled, so a value can only be edited while its box is checked. The Get and Set
 * accessors hand out the controls, and the Set accessors move the event handlers when a control is
 * replaced.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;

using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;

namespace WorkloadModeller
{
	public class FormTurnoutAdvanced : Form
	{
		#region "Declarations and constructor"
		/// <summary>
		/// Desktop instance passed to every profile read and write; it is set in the constructor
		/// after InitializeComponent.
		/// </summary>
		private Desktop desktop;
		private IContainer components;
		private Button closeButton;
		private TextBox secondaryValueTextBox;
		private CheckBox secondaryEnabledCheckBox;
		private TextBox primaryValueTextBox;
		private CheckBox primaryEnabledCheckBox;
		internal ToolTip toolTip;

		public FormTurnoutAdvanced(Desktop sisDesktop)
			: base()
		{
			// The controls must exist before the renames below, which replace the names the
			// designer gave them.
			InitializeComponent();
			this.desktop = sisDesktop;

			this.GetCloseButton().Name = "Buttons";
			this.GetSecondaryValueTextBox().Name = "TextBoxMaxRuntime";
			this.GetSecondaryEnabledCheckBox().Name = "CheckBoxMaxRuntime";
			this.GetPrimaryValueTextBox().Name = "TextBoxMaxPush";
			this.GetPrimaryEnabledCheckBox().Name = "CheckBoxMaxPush";
		}
		#endregion

		#region "Form event handlers"
		/// <summary>
		/// A flag counts as on only when its stored text equals "1" under the current culture,
		/// ignoring case, kana type and width; a missing key falls back to "0", so off. Setting
		/// Checked to true raises CheckedChanged, which writes the same flag back and enables the
		/// textbox. A flag that stays off raises nothing, so the textbox keeps its designer-set
		/// disabled state. A missing value key shows as empty text.
		/// </summary>
		private void FormTurnoutAdvanced_Load(object sender, EventArgs e)
		{
			// Load the control values.
			this.GetPrimaryEnabledCheckBox().Checked = CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(this.desktop, "WM_CHECK_LIMIT_NUMBER_TURNOUTS_PUSH", "0"), "1", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
			this.GetPrimaryValueTextBox().Text = DesktopBridge.GetProfileString(this.desktop, "WM_LIMIT_NUMBER_TURNOUTS_PUSH", string.Empty);
			this.GetSecondaryEnabledCheckBox().Checked = CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(this.desktop, "WM_CHECK_LIMIT_RUNTIME_TURNOUT_ACTIVITY", "0"), "1", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
			this.GetSecondaryValueTextBox().Text = DesktopBridge.GetProfileString(this.desktop, "WM_LIMIT_RUNTIME_TURNOUT_ACTIVITY", string.Empty);
		}

		/// <summary>
		/// Runs on user clicks and also when Load sets the box to true, so opening the form can
		/// rewrite an unchanged flag.
		/// </summary>
		private void PrimaryEnabledCheckBox_CheckedChanged(object sender, EventArgs e)
		{
			// If the checkbox value changes then save it.
			string val = "0";
			if (this.GetPrimaryEnabledCheckBox().Checked)
			{
				val = "1";
			}
			DesktopBridge.SetProfileString(this.desktop, "WM_CHECK_LIMIT_NUMBER_TURNOUTS_PUSH", val);

			// Update the enabled status of the textbox to reflect checkbox value.
			this.GetPrimaryValueTextBox().Enabled = this.GetPrimaryEnabledCheckBox().Checked;
		}

		/// <summary>
		/// Writes on every loss of focus, changed or not. Whitespace-only input is stored as an
		/// empty string. Anything else is stored exactly as typed, with no parsing or range check,
		/// so " 12 " keeps its spaces.
		/// </summary>
		private void PrimaryValueTextBox_Leave(object sender, EventArgs e)
		{
			// If the textbox value changes then save it.
			if (string.IsNullOrWhiteSpace(this.GetPrimaryValueTextBox().Text))
			{
				DesktopBridge.SetProfileString(this.desktop, "WM_LIMIT_NUMBER_TURNOUTS_PUSH", string.Empty);
			}
			else
			{
				DesktopBridge.SetProfileString(this.desktop, "WM_LIMIT_NUMBER_TURNOUTS_PUSH", this.GetPrimaryValueTextBox().Text);
			}
		}

		/// <summary>
		/// Same pattern as the primary pair, for the runtime flag and its textbox.
		/// </summary>
		private void SecondaryEnabledCheckBox_CheckedChanged(object sender, EventArgs e)
		{
			// If the checkbox value changes then save it.
			string val = "0";
			if (this.GetSecondaryEnabledCheckBox().Checked)
			{
				val = "1";
			}
			DesktopBridge.SetProfileString(this.desktop, "WM_CHECK_LIMIT_RUNTIME_TURNOUT_ACTIVITY", val);

			// Update the enabled status of the textbox to reflect checkbox value.
			this.GetSecondaryValueTextBox().Enabled = this.GetSecondaryEnabledCheckBox().Checked;
		}

		/// <summary>
		/// Same empty-or-raw rule as PrimaryValueTextBox_Leave, for the runtime value key.
		/// </summary>
		private void SecondaryValueTextBox_Leave(object sender, EventArgs e)
		{
			// If the textbox value changes then save it.
			if (string.IsNullOrWhiteSpace(this.GetSecondaryValueTextBox().Text))
			{
				DesktopBridge.SetProfileString(this.desktop, "WM_LIMIT_RUNTIME_TURNOUT_ACTIVITY", string.Empty);
			}
			else
			{
				DesktopBridge.SetProfileString(this.desktop, "WM_LIMIT_RUNTIME_TURNOUT_ACTIVITY", this.GetSecondaryValueTextBox().Text);
			}
		}

		/// <summary>
		/// No save step is needed here because every edit has already been written to the profile
		/// as it happened.
		/// </summary>
		private void CloseButton_Click(object sender, EventArgs e)
		{
			// Close form.
			Close();
		}
		#endregion

		#region "Designer"
		/// <summary>
		/// The finally block makes base.Dispose run even if disposing the container throws; the
		/// container holds the tooltip and is disposed only when disposing is true.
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
		/// Builds the controls and attaches their handlers to the fields directly, not through the
		/// Set accessors. Both textboxes start with Enabled false and rely on CheckedChanged to
		/// enable them. The primary textbox is multiline and anchored on all sides, so it grows
		/// with the form.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(FormTurnoutAdvanced));
			this.closeButton = new Button();
			this.secondaryValueTextBox = new TextBox();
			this.secondaryEnabledCheckBox = new CheckBox();
			this.primaryValueTextBox = new TextBox();
			this.primaryEnabledCheckBox = new CheckBox();
			this.toolTip = new ToolTip(this.components);
			this.SuspendLayout();
			//
			// closeButton
			//
			this.closeButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.closeButton.Location = new Point(165, 159);
			this.closeButton.Name = EmbeddedStringLoader.GetString(942370682);
			this.closeButton.Size = new Size(81, 26);
			this.closeButton.TabIndex = 4;
			this.closeButton.Text = EmbeddedStringLoader.GetString(942364379);
			this.closeButton.UseVisualStyleBackColor = true;
			this.closeButton.Click += new EventHandler(this.CloseButton_Click);
			//
			// secondaryValueTextBox
			//
			this.secondaryValueTextBox.Enabled = false;
			this.secondaryValueTextBox.Location = new Point(30, 32);
			this.secondaryValueTextBox.Name = EmbeddedStringLoader.GetString(942349877);
			this.secondaryValueTextBox.Size = new Size(216, 20);
			this.secondaryValueTextBox.TabIndex = 1;
			this.secondaryValueTextBox.Leave += new EventHandler(this.SecondaryValueTextBox_Leave);
			//
			// secondaryEnabledCheckBox
			//
			this.secondaryEnabledCheckBox.AutoSize = true;
			this.secondaryEnabledCheckBox.Location = new Point(12, 12);
			this.secondaryEnabledCheckBox.Name = EmbeddedStringLoader.GetString(942350294);
			this.secondaryEnabledCheckBox.Size = new Size(143, 17);
			this.secondaryEnabledCheckBox.TabIndex = 0;
			this.secondaryEnabledCheckBox.Text = EmbeddedStringLoader.GetString(942350327);
			this.secondaryEnabledCheckBox.UseVisualStyleBackColor = true;
			this.secondaryEnabledCheckBox.CheckedChanged += new EventHandler(this.SecondaryEnabledCheckBox_CheckedChanged);
			//
			// primaryValueTextBox
			//
			this.primaryValueTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.primaryValueTextBox.Enabled = false;
			this.primaryValueTextBox.Location = new Point(30, 79);
			this.primaryValueTextBox.Multiline = true;
			this.primaryValueTextBox.Name = EmbeddedStringLoader.GetString(942350231);
			this.primaryValueTextBox.Size = new Size(216, 67);
			this.primaryValueTextBox.TabIndex = 3;
			this.toolTip.SetToolTip(this.primaryValueTextBox, EmbeddedStringLoader.GetString(942350248));
			this.primaryValueTextBox.Leave += new EventHandler(this.PrimaryValueTextBox_Leave);
			//
			// primaryEnabledCheckBox
			//
			this.primaryEnabledCheckBox.AutoSize = true;
			this.primaryEnabledCheckBox.Location = new Point(12, 59);
			this.primaryEnabledCheckBox.Name = EmbeddedStringLoader.GetString(942350167);
			this.primaryEnabledCheckBox.Size = new Size(218, 17);
			this.primaryEnabledCheckBox.TabIndex = 2;
			this.primaryEnabledCheckBox.Text = EmbeddedStringLoader.GetString(942350184);
			this.primaryEnabledCheckBox.UseVisualStyleBackColor = true;
			this.primaryEnabledCheckBox.CheckedChanged += new EventHandler(this.PrimaryEnabledCheckBox_CheckedChanged);
			//
			// FormTurnoutAdvanced
			//
			this.AutoScaleDimensions = new SizeF(6f, 13f);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(258, 197);
			this.Controls.Add(this.secondaryValueTextBox);
			this.Controls.Add(this.secondaryEnabledCheckBox);
			this.Controls.Add(this.primaryValueTextBox);
			this.Controls.Add(this.primaryEnabledCheckBox);
			this.Controls.Add(this.closeButton);
			this.Icon = (Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
			this.Name = EmbeddedStringLoader.GetString(942350105);
			this.Text = EmbeddedStringLoader.GetString(942350131);
			this.Load += new EventHandler(this.FormTurnoutAdvanced_Load);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		#region "Control accessors"
		/// <summary>
		/// Synchronized locks on the form instance, so these accessors never run at the same time
		/// on one form.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetCloseButton()
		{
			return this.closeButton;
		}

		/// <summary>
		/// Removes the click handler from the old button before storing the new one, then attaches
		/// it to the new one. A swapped-in button still closes the form and the old one no longer
		/// does. A null on either side is skipped.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetCloseButton(Button value)
		{
			if (this.closeButton != null)
			{
				this.closeButton.Click -= new EventHandler(this.CloseButton_Click);
			}
			this.closeButton = value;
			if (this.closeButton != null)
			{
				this.closeButton.Click += new EventHandler(this.CloseButton_Click);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal TextBox GetSecondaryValueTextBox()
		{
			return this.secondaryValueTextBox;
		}

		/// <summary>
		/// Same rewiring as SetCloseButton, for the Leave handler.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetSecondaryValueTextBox(TextBox value)
		{
			if (this.secondaryValueTextBox != null)
			{
				this.secondaryValueTextBox.Leave -= new EventHandler(this.SecondaryValueTextBox_Leave);
			}
			this.secondaryValueTextBox = value;
			if (this.secondaryValueTextBox != null)
			{
				this.secondaryValueTextBox.Leave += new EventHandler(this.SecondaryValueTextBox_Leave);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal CheckBox GetSecondaryEnabledCheckBox()
		{
			return this.secondaryEnabledCheckBox;
		}

		/// <summary>
		/// Same rewiring as SetCloseButton, for the CheckedChanged handler.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetSecondaryEnabledCheckBox(CheckBox value)
		{
			if (this.secondaryEnabledCheckBox != null)
			{
				this.secondaryEnabledCheckBox.CheckedChanged -= new EventHandler(this.SecondaryEnabledCheckBox_CheckedChanged);
			}
			this.secondaryEnabledCheckBox = value;
			if (this.secondaryEnabledCheckBox != null)
			{
				this.secondaryEnabledCheckBox.CheckedChanged += new EventHandler(this.SecondaryEnabledCheckBox_CheckedChanged);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal TextBox GetPrimaryValueTextBox()
		{
			return this.primaryValueTextBox;
		}

		/// <summary>
		/// Same rewiring as SetCloseButton, for the Leave handler.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetPrimaryValueTextBox(TextBox value)
		{
			if (this.primaryValueTextBox != null)
			{
				this.primaryValueTextBox.Leave -= new EventHandler(this.PrimaryValueTextBox_Leave);
			}
			this.primaryValueTextBox = value;
			if (this.primaryValueTextBox != null)
			{
				this.primaryValueTextBox.Leave += new EventHandler(this.PrimaryValueTextBox_Leave);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal CheckBox GetPrimaryEnabledCheckBox()
		{
			return this.primaryEnabledCheckBox;
		}

		/// <summary>
		/// Same rewiring as SetCloseButton, for the CheckedChanged handler.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetPrimaryEnabledCheckBox(CheckBox value)
		{
			if (this.primaryEnabledCheckBox != null)
			{
				this.primaryEnabledCheckBox.CheckedChanged -= new EventHandler(this.PrimaryEnabledCheckBox_CheckedChanged);
			}
			this.primaryEnabledCheckBox = value;
			if (this.primaryEnabledCheckBox != null)
			{
				this.primaryEnabledCheckBox.CheckedChanged += new EventHandler(this.PrimaryEnabledCheckBox_CheckedChanged);
			}
		}
		#endregion
	}
}
