/*
 * Shows a small options dialog for choosing the folder that the add-in reads its settings file
 * from. On load, the read-only text box shows the folder from ModellerUtilities.GetOutputFolder.
 * Browse and Reset each do the same sequence: store a folder under one profile entry on the
 * Desktop, set ClassWorkloadModeller.SettingsFolder, try ModellerUtilities.ReadConfigFile on the
 * same settings file name in that folder, record the outcome in
 * ClassWorkloadModeller.SetingsFileRead, and report it in a message box.
 */
namespace WorkloadModeller
{
	using Talbenor.SIS.GisLink.Library;
	using System;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.Drawing;
	using System.IO;
	using System.Resources;
	using System.Runtime.CompilerServices;
	using System.Text;
	using System.Windows.Forms;

	public class FormAddInOptions : Form
	{
		/// <summary>
		/// The three button names assigned after InitializeComponent replace the names it set.
		/// </summary>
		public FormAddInOptions(Desktop Sis)
		{
			InitializeComponent();
			this.sisDesktop = Sis;
			this.resetButton.Name = EmbeddedStringLoader.GetString(942368889);
			this.browseButton.Name = EmbeddedStringLoader.GetString(942368787);
			this.closeButton.Name = EmbeddedStringLoader.GetString(942363890);
		}

		private void FormAddInOptions_Load(object sender, EventArgs e)
		{
			this.FolderTextBox.Text = ModellerUtilities.GetOutputFolder(this.sisDesktop);
		}

		private void cmdClose_Click(object sender, EventArgs e)
		{
			this.Close();
		}

		private void cmdReset_Click(object sender, EventArgs e)
		{
			this.FolderTextBox.Text = ModellerUtilities.ExecutableFolder;
			// Writes an empty string to the same profile entry that Browse fills, so no previously
			// chosen folder stays stored.
			DesktopBridge.SetProfileString(this.sisDesktop, EmbeddedStringLoader.GetString(942368822), string.Empty);
			ClassWorkloadModeller.SettingsFolder = ModellerUtilities.ExecutableFolder;
			// The path is joined by plain concatenation, unlike Browse's Path.Combine, so it
			// relies on ExecutableFolder's own trailing separator.
			if (ModellerUtilities.ReadConfigFile(ModellerUtilities.ExecutableFolder + EmbeddedStringLoader.GetString(942366364)))
			{
				// Both branches set the flag, so it always reflects this latest read.
				ClassWorkloadModeller.SetingsFileRead = true;
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942369261), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return;
			}
			ClassWorkloadModeller.SetingsFileRead = false;
			ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942369173), MessageBoxButtons.OK, MessageBoxIcon.Hand);
		}

		private void cmdBrowse_Click(object sender, EventArgs e)
		{
			string defaultSettingsFolder = ModellerUtilities.ExecutableFolder;
			FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog();
			folderBrowserDialog.Description = EmbeddedStringLoader.GetString(942369208);
			// The dialog opens at the shown folder only when that differs, ignoring case, from the
			// executable folder; otherwise it opens at its own default.
			if (!defaultSettingsFolder.Equals(this.FolderTextBox.Text, StringComparison.OrdinalIgnoreCase))
			{
				folderBrowserDialog.SelectedPath = this.FolderTextBox.Text;
			}
			if (folderBrowserDialog.ShowDialog() == DialogResult.OK)
			{
				string path = Path.Combine(folderBrowserDialog.SelectedPath, EmbeddedStringLoader.GetString(942366364));
				// The profile entry and SettingsFolder change before the read, so they hold the
				// chosen folder even if reading fails, while the text box changes only on success.
				DesktopBridge.SetProfileString(this.sisDesktop, EmbeddedStringLoader.GetString(942368822), folderBrowserDialog.SelectedPath);
				ClassWorkloadModeller.SettingsFolder = folderBrowserDialog.SelectedPath;
				if (ModellerUtilities.ReadConfigFile(path))
				{
					this.FolderTextBox.Text = folderBrowserDialog.SelectedPath;
					ClassWorkloadModeller.SetingsFileRead = true;
					ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942369137), folderBrowserDialog.SelectedPath), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					return;
				}
				ClassWorkloadModeller.SetingsFileRead = false;
				StringBuilder stringBuilder = new StringBuilder();
				// The warning starts with one of two texts, chosen by whether the file is missing
				// or exists but failed to read, then always adds the same closing text.
				if (!File.Exists(path))
				{
					stringBuilder.Append(EmbeddedStringLoader.GetString(942369050));
				}
				else
				{
					stringBuilder.Append(EmbeddedStringLoader.GetString(942369485));
				}
				stringBuilder.Append(EmbeddedStringLoader.GetString(942369518));
				ModellerUtilities.ShowMessage(stringBuilder.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
		}

		/// <summary>
		/// The finally block ensures the base Form is disposed even if disposing the container
		/// throws.
		/// </summary>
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

		/// <summary>
		/// Places the read-only folder box with Browse and Reset to its right, all anchored to the
		/// top so the box stretches with the form's width, and puts Close at the bottom right; it
		/// also wires Load, which fills the box.
		/// </summary>
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(FormAddInOptions));
			this.SettingsGroup = new GroupBox();
			this.resetButton = new Button();
			this.browseButton = new Button();
			this.FolderTextBox = new TextBox();
			this.closeButton = new Button();
			this.SettingsGroup.SuspendLayout();
			base.SuspendLayout();
			this.SettingsGroup.Anchor = (AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top);
			this.SettingsGroup.Controls.Add(this.resetButton);
			this.SettingsGroup.Controls.Add(this.browseButton);
			this.SettingsGroup.Controls.Add(this.FolderTextBox);
			this.SettingsGroup.Location = new Point(14, 14);
			this.SettingsGroup.Name = EmbeddedStringLoader.GetString(942369417);
			this.SettingsGroup.Size = new Size(556, 60);
			this.SettingsGroup.TabIndex = 0;
			this.SettingsGroup.TabStop = false;
			this.SettingsGroup.Text = EmbeddedStringLoader.GetString(942369440);
			this.resetButton.Anchor = (AnchorStyles.Right | AnchorStyles.Top);
			this.resetButton.Location = new Point(502, 21);
			this.resetButton.Name = EmbeddedStringLoader.GetString(942369368);
			this.resetButton.Size = new Size(48, 27);
			this.resetButton.TabIndex = 2;
			this.resetButton.Text = EmbeddedStringLoader.GetString(942369395);
			this.resetButton.UseVisualStyleBackColor = true;
			this.resetButton.Click += new EventHandler(this.cmdReset_Click);
			this.browseButton.Anchor = (AnchorStyles.Right | AnchorStyles.Top);
			this.browseButton.Location = new Point(425, 21);
			this.browseButton.Name = EmbeddedStringLoader.GetString(942369287);
			this.browseButton.Size = new Size(71, 27);
			this.browseButton.TabIndex = 1;
			this.browseButton.Text = EmbeddedStringLoader.GetString(942369307);
			this.browseButton.UseVisualStyleBackColor = true;
			this.browseButton.Click += new EventHandler(this.cmdBrowse_Click);
			this.FolderTextBox.Anchor = (AnchorStyles.Left | AnchorStyles.Right | AnchorStyles.Top);
			this.FolderTextBox.Location = new Point(7, 22);
			this.FolderTextBox.Name = EmbeddedStringLoader.GetString(942369322);
			this.FolderTextBox.ReadOnly = true;
			this.FolderTextBox.Size = new Size(412, 23);
			this.FolderTextBox.TabIndex = 0;
			this.FolderTextBox.TabStop = false;
			this.closeButton.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.closeButton.Location = new Point(500, 82);
			this.closeButton.Name = EmbeddedStringLoader.GetString(942364360);
			this.closeButton.Size = new Size(71, 27);
			this.closeButton.TabIndex = 2;
			this.closeButton.Text = EmbeddedStringLoader.GetString(942364379);
			this.closeButton.UseVisualStyleBackColor = true;
			this.closeButton.Click += new EventHandler(this.cmdClose_Click);
			base.AutoScaleDimensions = new SizeF(7f, 15f);
			base.AutoScaleMode = AutoScaleMode.Font;
			base.ClientSize = new Size(584, 121);
			base.Controls.Add(this.closeButton);
			base.Controls.Add(this.SettingsGroup);
			base.Font = new Font(EmbeddedStringLoader.GetString(942369742), 9f, FontStyle.Regular, GraphicsUnit.Point, 0);
			base.Icon = (Icon)componentResourceManager.GetObject(EmbeddedStringLoader.GetString(942368919));
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			this.Name = EmbeddedStringLoader.GetString(942369757);
			this.Text = EmbeddedStringLoader.GetString(942369780);
			base.Load += new EventHandler(this.FormAddInOptions_Load);
			this.SettingsGroup.ResumeLayout(false);
			this.SettingsGroup.PerformLayout();
			base.ResumeLayout(false);
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetBrowseButton()
		{
			return this.browseButton;
		}

		/// <summary>
		/// Moves cmdBrowse_Click from the old button to the new one, so a replaced button stops
		/// firing it and no button gets it twice; null is allowed on either side.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetBrowseButton(Button value)
		{
			if (this.browseButton != null)
			{
				this.browseButton.Click -= new EventHandler(this.cmdBrowse_Click);
			}
			this.browseButton = value;
			if (this.browseButton != null)
			{
				this.browseButton.Click += new EventHandler(this.cmdBrowse_Click);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetApplyButton()
		{
			return this.resetButton;
		}

		/// <summary>
		/// Same handler swap as SetBrowseButton, for cmdReset_Click.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetApplyButton(Button value)
		{
			if (this.resetButton != null)
			{
				this.resetButton.Click -= new EventHandler(this.cmdReset_Click);
			}
			this.resetButton = value;
			if (this.resetButton != null)
			{
				this.resetButton.Click += new EventHandler(this.cmdReset_Click);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetCloseButton()
		{
			return this.closeButton;
		}

		/// <summary>
		/// Same handler swap, for cmdClose_Click.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetCloseButton(Button value)
		{
			if (this.closeButton != null)
			{
				this.closeButton.Click -= new EventHandler(this.cmdClose_Click);
			}
			this.closeButton = value;
			if (this.closeButton != null)
			{
				this.closeButton.Click += new EventHandler(this.cmdClose_Click);
			}
		}

		private Button browseButton;

		private Button resetButton;

		private Button closeButton;

		/// <summary>
		/// Passed to the output-folder lookup and to every profile write.
		/// </summary>
		private Desktop sisDesktop;

		private IContainer components;

		internal GroupBox SettingsGroup;

		internal TextBox FolderTextBox;
	}
}
