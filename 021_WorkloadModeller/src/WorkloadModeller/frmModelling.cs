/*
 * Drives a dialog that collects the inputs for a workload model run: three layer tables, the model
 * name and a set of junction options. Most options are written to the desktop profile as soon as
 * they change, and the load handler reads them back. On Ok, btnOk_Click checks the three table
 * selections and the model name in order. When ExportMode is None it runs the model against the
 * shared desktop and replaces that desktop. In any other mode it only returns DialogResult.OK. The
 * Get and Set accessor pairs move a control's event handler along with the control.
 */
namespace WorkloadModeller
{
	using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using DbSelect = Talbenor.WorkloadModeller.Database.Select;

	public class frmModelling : Form
	{
		/// <summary>
		/// Desktop handle that every profile read and write and the model run go through.
		/// btnOk_Click replaces it after a run in ExportKind.None mode.
		/// </summary>
		private Desktop sisDesktop;

		private IContainer components;

		private Button _Button1;

		private Button _Button2;

		private Button _Button3;

		internal Label FileNameLabel;

		internal TextBox FileNameTextBox;

		internal SaveFileDialog ExportDialog;

		internal GroupBox DataGroupBox;

		internal Label ThirdTableLabel;

		internal ComboBox ThirdTableComboBox;

		internal Label SecondTableLabel;

		internal ComboBox cmbCover;

		internal Label FirstTableLabel;

		private ComboBox _cmbResultLayer;

		internal Panel PrescribedPanel;

		private ComboBox _cmbChildModel;

		private CheckBox _chkRunAsChildModel;

		internal Label PrescribedLabel;

		private RadioButton _rdbDistribution;

		private RadioButton _rdbForm;

		private LinkLabel _linkTEM;

		internal GroupBox AdvancedGroupBox;

		internal CheckBox FirstOptionCheckBox;

		internal CheckBox SecondOptionCheckBox;

		internal Label AdvancedLabel;

		internal TextBox AdvancedTextBox;

		private CheckBox _checkBoxResampleData;

		private Button _btnAdvanced;

		/// <summary>
		/// Takes the desktop that the form will use for its whole life.
		/// </summary>
		public frmModelling(Desktop sisDesktop)
		{
			this.InitializeComponent();
			this.sisDesktop = sisDesktop;
			// These Name assignments must come after InitializeComponent, because that call
			// creates the controls. They override the designer names set there.
			this._Button1.Name = EmbeddedStringLoader.GetString(942369683);
			this._Button3.Name = EmbeddedStringLoader.GetString(942395423);
			this._Button2.Name = EmbeddedStringLoader.GetString(942403998);
			this._cmbChildModel.Name = EmbeddedStringLoader.GetString(942355729);
			this._chkRunAsChildModel.Name = EmbeddedStringLoader.GetString(942404020);
			this._cmbResultLayer.Name = EmbeddedStringLoader.GetString(942403924);
			this._rdbDistribution.Name = EmbeddedStringLoader.GetString(942403941);
			this._rdbForm.Name = EmbeddedStringLoader.GetString(942403962);
			this._linkTEM.Name = EmbeddedStringLoader.GetString(942369873);
			this._checkBoxResampleData.Name = EmbeddedStringLoader.GetString(942403865);
			this._btnAdvanced.Name = EmbeddedStringLoader.GetString(942403903);
		}

		/// <summary>
		/// Cancel handler.
		/// </summary>
		private void Button1_Click(object sender, EventArgs e)
		{
			// Convert.ToInt32(true) is 1, so SafeSetInt writes 1 before the form closes.
			DesktopBridge.SafeSetInt(this.sisDesktop, 4, 0, EmbeddedStringLoader.GetString(942407635), Convert.ToInt32(true));
			this.Close();
		}

		private void frmModelling_Load(object sender, EventArgs e)
		{
			// If EnsureConnected fails, the form closes before any combo is filled.
			if (!ModellerUtilities.EnsureConnected(this.sisDesktop, true))
			{
				this.Close();
				return;
			}
			string PredictionLayer = string.Empty;
			string NetworkLayer = string.Empty;
			string ResultsLayer = string.Empty;
			// In FormOnly and Both modes the junction-rules link is hidden and the first label is
			// renamed. Only Both restores the earlier layer choices and model name from the
			// profile. In the other modes the three preselections stay empty.
			if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.FormOnly)
			{
				this.GetHelpLinkLabel().Visible = false;
				this.FirstTableLabel.Text = "Form results layer :";
				this.Text = "Start a new form model";
			}
			else if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.Both)
			{
				this.GetHelpLinkLabel().Visible = false;
				this.FirstTableLabel.Text = "Form results layer :";
				this.Text = "Start a new model";
				NetworkLayer = DesktopBridge.GetProfileString(this.sisDesktop, EmbeddedStringLoader.GetString(942354676), string.Empty);
				PredictionLayer = DesktopBridge.GetProfileString(this.sisDesktop, EmbeddedStringLoader.GetString(942354604), string.Empty);
				ResultsLayer = DesktopBridge.GetProfileString(this.sisDesktop, EmbeddedStringLoader.GetString(942354522), string.Empty);
				this.FileNameTextBox.Text = DesktopBridge.GetProfileString(this.sisDesktop, EmbeddedStringLoader.GetString(942361706), string.Empty);
			}
			// Each combo is filled from its own table category, and the restored name is passed as
			// its preselection.
			AppUtilities.FillTableCombo(this.GetFirstTableComboBox(), DbSelect.RESULT_LAYER, PredictionLayer);
			AppUtilities.FillTableCombo(this.cmbCover, DbSelect.NETWORK_LAYER, NetworkLayer);
			AppUtilities.FillTableCombo(this.ThirdTableComboBox, DbSelect.NETWORK_LAYER_VALUES, ResultsLayer);
			// Resets the child-model panel. It reappears only through
			// cmbChildModel_SelectedIndexChanged when a prescribed layer is picked.
			this.PrescribedPanel.Visible = false;
			this.GetPrescribedCheckBox().Checked = false;
			ModellerUtilities.FillIncidentTypes(this.sisDesktop, this.GetPrescribedComboBox());
			// Compare returns 0 for any case or width variant of "True", such as "TRUE", which
			// selects the Formation radio button. Any other value, "False" by default, selects
			// Distribution. Setting Checked fires rdbFormation_CheckedChanged, which writes the
			// same value back.
			if (CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(this.sisDesktop, ":JUNCTION_OPTIONS:FORMATION", "False"), "True", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				this.GetEnabledRadioButton().Checked = true;
			}
			else
			{
				this.GetDisabledRadioButton().Checked = true;
			}
			// The working-cable forecasting checkbox follows PRIORITIZE_WC in the same way, and
			// its handler writes the value back.
			if (CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(this.sisDesktop, ":JUNCTION_OPTIONS:PRIORITIZE_WC", "False"), "True", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				this.GetTurnoutCheckBox().Checked = true;
				return;
			}
			this.GetTurnoutCheckBox().Checked = false;
		}

		/// <summary>
		/// Checks run in a fixed order: result layer, cover, network, then model name. The first
		/// failure shows a warning and returns, so the dialog stays open.
		/// </summary>
		private void btnOk_Click(object sender, EventArgs e)
		{
			string strLayer = string.Empty;
			string NetworkLayer = string.Empty;
			string ResultsLayer = string.Empty;
			if (this.GetFirstTableComboBox().SelectedIndex == -1)
			{
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942404247), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			// GetTableBaseName turns each displayed combo item into a base table name and is told
			// which table type to expect.
			strLayer = AppUtilities.GetTableBaseName(this.GetFirstTableComboBox().SelectedItem.ToString(), TableType.PRED_LAYER);
			if (this.cmbCover.SelectedIndex == -1)
			{
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942404162), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			NetworkLayer = AppUtilities.GetTableBaseName(this.cmbCover.SelectedItem.ToString(), TableType.NET_LAYER);
			if (this.ThirdTableComboBox.SelectedIndex == -1)
			{
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942404212), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			ResultsLayer = AppUtilities.GetTableBaseName(this.ThirdTableComboBox.SelectedItem.ToString(), TableType.REF_COVER);
			if (string.IsNullOrWhiteSpace(this.FileNameTextBox.Text))
			{
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942404126), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			// The model name must be non-blank and must also pass IsNumericText before any run.
			if (!ModellerUtilities.IsNumericText(this.FileNameTextBox.Text))
			{
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942404154), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			string ModelName = this.FileNameTextBox.Text;
			// In ExportKind.None the model runs in place, under a wait cursor, and DialogResult is
			// never set.
			if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.None)
			{
				Cursor.Current = Cursors.WaitCursor;
				AppUtilities.RunModel(this.sisDesktop, strLayer, NetworkLayer, ResultsLayer, ModelName, this.GetEnabledRadioButton().Checked);
				this.sisDesktop.Redraw(1);
				// After the redraw, the current desktop is disposed and a new one is taken over.
				// It is stored both in ClassWorkloadModeller.SisDesktop and in this form, so later
				// handlers use the new handle.
				this.sisDesktop.Dispose();
				ClassWorkloadModeller.SisDesktop = ClassWorkloadModeller.SisApplication.TakeoverDesktop();
				this.sisDesktop = ClassWorkloadModeller.SisDesktop;
				Cursor.Current = Cursors.Default;
				return;
			}
			// In every other mode the form only returns OK, and the caller reads the selections.
			this.DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// Handler for the Prediction Options button (_Button3). It opens frmPredictionOptions
		/// modally on the same desktop.
		/// </summary>
		private void _Button1_Click(object sender, EventArgs e)
		{
			frmPredictionOptions frmPredOpts = new frmPredictionOptions(this.sisDesktop);
			frmPredOpts.StartPosition = FormStartPosition.CenterScreen;
			frmPredOpts.ShowDialog();
		}

		/// <summary>
		/// Runs when the result-layer combo changes. It shows the child-model panel only when the
		/// selected layer's base name is prescribed in the database.
		/// </summary>
		private void cmbChildModel_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (this.GetFirstTableComboBox().SelectedIndex == -1)
			{
				this.PrescribedPanel.Visible = false;
				this.GetPrescribedCheckBox().Checked = false;
				return;
			}
			if (ModellerUtilities.Database.IsPrescribed(AppUtilities.GetTableBaseName(this.GetFirstTableComboBox().SelectedItem.ToString(), TableType.PRED_LAYER)))
			{
				this.PrescribedPanel.Visible = true;
				// Setting Checked from the stored profile flag fires
				// _chkRunAsChildModel_CheckedChanged whenever the value actually changes. That
				// handler enables or disables the child-model combo to match.
				this.GetPrescribedCheckBox().Checked = CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(this.sisDesktop, EmbeddedStringLoader.GetString(942355081), "False"), "True", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
				return;
			}
			this.PrescribedPanel.Visible = false;
			this.GetPrescribedCheckBox().Checked = false;
		}

		/// <summary>
		/// Keeps the child-model combo enabled only while the checkbox is ticked, and saves the
		/// state as "True" or "False".
		/// </summary>
		private void _chkRunAsChildModel_CheckedChanged(object sender, EventArgs e)
		{
			if (this.GetPrescribedCheckBox().Checked)
			{
				this.GetPrescribedComboBox().Enabled = true;
				DesktopBridge.SetProfileString(this.sisDesktop, EmbeddedStringLoader.GetString(942355081), "True");
				return;
			}
			this.GetPrescribedComboBox().Enabled = false;
			DesktopBridge.SetProfileString(this.sisDesktop, EmbeddedStringLoader.GetString(942355081), "False");
		}

		/// <summary>
		/// Saves the chosen child model's text. A cleared selection (index -1) leaves the stored
		/// value as it was.
		/// </summary>
		private void cmbChildModel_SelValChg(object sender, EventArgs e)
		{
			if (this.GetPrescribedComboBox().SelectedIndex != -1)
			{
				DesktopBridge.SetProfileString(this.sisDesktop, EmbeddedStringLoader.GetString(942356726), this.GetPrescribedComboBox().SelectedItem.ToString());
			}
		}

		/// <summary>
		/// Both radio buttons share this handler, so it runs for the button being unchecked as well
		/// as the one being checked. It always derives the value from the Distribution button, so
		/// the order of the two calls does not change the result.
		/// </summary>
		private void rdbFormation_CheckedChanged(object sender, EventArgs e)
		{
			if (this.GetDisabledRadioButton().Checked)
			{
				DesktopBridge.SetProfileString(this.sisDesktop, ":JUNCTION_OPTIONS:FORMATION", "False");
				return;
			}
			DesktopBridge.SetProfileString(this.sisDesktop, ":JUNCTION_OPTIONS:FORMATION", "True");
		}

		/// <summary>
		/// Starts a process for the path in ModellerUtilities.LogFilePath.
		/// </summary>
		private void linkTEM_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			Process.Start(ModellerUtilities.LogFilePath);
		}

		/// <summary>
		/// Writes "True" or "False" to PRIORITIZE_WC, matching the checkbox.
		/// </summary>
		private void _checkBoxResampleData_CheckedChanged(object sender, EventArgs e)
		{
			string strCheck = "False";
			if (this.GetTurnoutCheckBox().Checked)
			{
				strCheck = "True";
			}
			DesktopBridge.SetProfileString(this.sisDesktop, ":JUNCTION_OPTIONS:PRIORITIZE_WC", strCheck);
		}

		/// <summary>
		/// Opens FormTurnoutAdvanced modally, centred on this form.
		/// </summary>
		private void _btnAdvanced_Click(object sender, EventArgs e)
		{
			new FormTurnoutAdvanced(this.sisDesktop)
			{
				StartPosition = FormStartPosition.CenterParent
			}.ShowDialog();
		}

		/// <summary>
		/// The finally block makes sure base.Dispose runs even if disposing the components throws.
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
		/// Creates, lays out and wires every control. Each event subscription made here is the one
		/// that the matching Set accessor later removes and re-adds.
		/// </summary>
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(frmModelling));
			this._Button1 = new Button();
			this.FileNameLabel = new Label();
			this.FileNameTextBox = new TextBox();
			this._Button3 = new Button();
			this._Button2 = new Button();
			this.ExportDialog = new SaveFileDialog();
			this.DataGroupBox = new GroupBox();
			this.AdvancedGroupBox = new GroupBox();
			this.FirstOptionCheckBox = new CheckBox();
			this.SecondOptionCheckBox = new CheckBox();
			this.AdvancedLabel = new Label();
			this.AdvancedTextBox = new TextBox();
			this.PrescribedPanel = new Panel();
			this.PrescribedLabel = new Label();
			this._cmbChildModel = new ComboBox();
			this._chkRunAsChildModel = new CheckBox();
			this.ThirdTableLabel = new Label();
			this.ThirdTableComboBox = new ComboBox();
			this.SecondTableLabel = new Label();
			this.cmbCover = new ComboBox();
			this.FirstTableLabel = new Label();
			this._cmbResultLayer = new ComboBox();
			this._rdbDistribution = new RadioButton();
			this._rdbForm = new RadioButton();
			this._linkTEM = new LinkLabel();
			this._checkBoxResampleData = new CheckBox();
			this._btnAdvanced = new Button();
			this.DataGroupBox.SuspendLayout();
			this.AdvancedGroupBox.SuspendLayout();
			this.PrescribedPanel.SuspendLayout();
			base.SuspendLayout();
			this._Button1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this._Button1.Location = new Point(434, 315);
			this._Button1.Name = "Button1";
			this._Button1.Size = new Size(114, 27);
			this._Button1.TabIndex = 11;
			this._Button1.Text = "Cancel";
			this._Button1.UseVisualStyleBackColor = true;
			this._Button1.Click += new EventHandler(this.Button1_Click);
			this.FileNameLabel.AutoSize = true;
			this.FileNameLabel.Location = new Point(19, 255);
			this.FileNameLabel.Name = "Label8";
			this.FileNameLabel.Size = new Size(72, 13);
			this.FileNameLabel.TabIndex = 16;
			this.FileNameLabel.Text = "Model name :";
			this.FileNameTextBox.Location = new Point(97, 252);
			this.FileNameTextBox.Name = "txtModelName";
			this.FileNameTextBox.Size = new Size(228, 20);
			this.FileNameTextBox.TabIndex = 8;
			this._Button3.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			this._Button3.Location = new Point(21, 315);
			this._Button3.Name = "Button3";
			this._Button3.Size = new Size(114, 27);
			this._Button3.TabIndex = 9;
			this._Button3.Text = "Prediction Options";
			this._Button3.UseVisualStyleBackColor = true;
			this._Button3.Click += new EventHandler(this._Button1_Click);
			this._Button2.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this._Button2.Location = new Point(297, 315);
			this._Button2.Name = "Button2";
			this._Button2.Size = new Size(114, 27);
			this._Button2.TabIndex = 10;
			this._Button2.Text = "Ok";
			this._Button2.UseVisualStyleBackColor = true;
			this._Button2.Click += new EventHandler(this.btnOk_Click);
			this.DataGroupBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.DataGroupBox.Controls.Add(this.AdvancedGroupBox);
			this.DataGroupBox.Controls.Add(this.PrescribedPanel);
			this.DataGroupBox.Controls.Add(this.ThirdTableLabel);
			this.DataGroupBox.Controls.Add(this.ThirdTableComboBox);
			this.DataGroupBox.Controls.Add(this.SecondTableLabel);
			this.DataGroupBox.Controls.Add(this.cmbCover);
			this.DataGroupBox.Controls.Add(this.FirstTableLabel);
			this.DataGroupBox.Controls.Add(this._cmbResultLayer);
			this.DataGroupBox.Location = new Point(12, 12);
			this.DataGroupBox.Name = "GroupBox2";
			this.DataGroupBox.Size = new Size(536, 167);
			this.DataGroupBox.TabIndex = 0;
			this.DataGroupBox.TabStop = false;
			this.DataGroupBox.Text = "Model Parameters";
			this.AdvancedGroupBox.Controls.Add(this.FirstOptionCheckBox);
			this.AdvancedGroupBox.Controls.Add(this.SecondOptionCheckBox);
			this.AdvancedGroupBox.Controls.Add(this.AdvancedLabel);
			this.AdvancedGroupBox.Controls.Add(this.AdvancedTextBox);
			this.AdvancedGroupBox.Location = new Point(341, 166);
			this.AdvancedGroupBox.Name = "GroupBox3";
			this.AdvancedGroupBox.Size = new Size(195, 82);
			this.AdvancedGroupBox.TabIndex = 27;
			this.AdvancedGroupBox.TabStop = false;
			this.AdvancedGroupBox.Text = "Junction Rules";
			this.AdvancedGroupBox.Visible = false;
			this.FirstOptionCheckBox.AutoSize = true;
			this.FirstOptionCheckBox.Location = new Point(16, 58);
			this.FirstOptionCheckBox.Name = "checkBox1";
			this.FirstOptionCheckBox.Size = new Size(48, 17);
			this.FirstOptionCheckBox.TabIndex = 3;
			this.FirstOptionCheckBox.Text = "Pole";
			this.FirstOptionCheckBox.UseVisualStyleBackColor = true;
			this.SecondOptionCheckBox.AutoSize = true;
			this.SecondOptionCheckBox.Location = new Point(16, 18);
			this.SecondOptionCheckBox.Name = "checkBox2";
			this.SecondOptionCheckBox.Size = new Size(57, 17);
			this.SecondOptionCheckBox.TabIndex = 2;
			this.SecondOptionCheckBox.Text = "Branch";
			this.SecondOptionCheckBox.UseVisualStyleBackColor = true;
			this.AdvancedLabel.AutoSize = true;
			this.AdvancedLabel.Location = new Point(11, 38);
			this.AdvancedLabel.Name = "Label7";
			this.AdvancedLabel.Size = new Size(67, 13);
			this.AdvancedLabel.TabIndex = 1;
			this.AdvancedLabel.Text = "Min Junction";
			this.AdvancedTextBox.Location = new Point(81, 35);
			this.AdvancedTextBox.Name = "textBoxMinDensity";
			this.AdvancedTextBox.Size = new Size(108, 20);
			this.AdvancedTextBox.TabIndex = 0;
			this.PrescribedPanel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.PrescribedPanel.BorderStyle = BorderStyle.FixedSingle;
			this.PrescribedPanel.Controls.Add(this.PrescribedLabel);
			this.PrescribedPanel.Controls.Add(this._cmbChildModel);
			this.PrescribedPanel.Controls.Add(this._chkRunAsChildModel);
			this.PrescribedPanel.Location = new Point(10, 108);
			this.PrescribedPanel.Name = "Panel3";
			this.PrescribedPanel.Size = new Size(520, 52);
			this.PrescribedPanel.TabIndex = 20;
			this.PrescribedPanel.Visible = false;
			this.PrescribedLabel.AutoSize = true;
			this.PrescribedLabel.Location = new Point(3, 4);
			this.PrescribedLabel.Name = "Label6";
			this.PrescribedLabel.Size = new Size(96, 13);
			this.PrescribedLabel.TabIndex = 22;
			this.PrescribedLabel.Text = "Child model lookup";
			this._cmbChildModel.DropDownStyle = ComboBoxStyle.DropDownList;
			this._cmbChildModel.Enabled = false;
			this._cmbChildModel.FormattingEnabled = true;
			this._cmbChildModel.Location = new Point(125, 24);
			this._cmbChildModel.Name = "cmbChildModel";
			this._cmbChildModel.Size = new Size(230, 21);
			this._cmbChildModel.TabIndex = 4;
			this._cmbChildModel.SelectedValueChanged += new EventHandler(this.cmbChildModel_SelValChg);
			this._chkRunAsChildModel.AutoSize = true;
			this._chkRunAsChildModel.Location = new Point(105, 3);
			this._chkRunAsChildModel.Name = "chkRunAsChildModel";
			this._chkRunAsChildModel.Size = new Size(388, 17);
			this._chkRunAsChildModel.TabIndex = 3;
			this._chkRunAsChildModel.Text = "Use the results of this child model as a lookup for the child cable column  :";
			this._chkRunAsChildModel.UseVisualStyleBackColor = true;
			this._chkRunAsChildModel.CheckedChanged += new EventHandler(this._chkRunAsChildModel_CheckedChanged);
			this.ThirdTableLabel.AutoSize = true;
			this.ThirdTableLabel.Location = new Point(7, 82);
			this.ThirdTableLabel.Name = "Label10";
			this.ThirdTableLabel.Size = new Size(45, 13);
			this.ThirdTableLabel.TabIndex = 18;
			this.ThirdTableLabel.Text = "Network";
			this.ThirdTableComboBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.ThirdTableComboBox.FormattingEnabled = true;
			this.ThirdTableComboBox.Location = new Point(85, 79);
			this.ThirdTableComboBox.Name = "cmbFlowDirection";
			this.ThirdTableComboBox.Size = new Size(445, 21);
			this.ThirdTableComboBox.TabIndex = 2;
			this.ThirdTableComboBox.Text = "Select";
			this.SecondTableLabel.AutoSize = true;
			this.SecondTableLabel.Location = new Point(7, 52);
			this.SecondTableLabel.Name = "Label9";
			this.SecondTableLabel.Size = new Size(59, 13);
			this.SecondTableLabel.TabIndex = 13;
			this.SecondTableLabel.Text = "Model type";
			this.cmbCover.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.cmbCover.FormattingEnabled = true;
			this.cmbCover.Location = new Point(85, 49);
			this.cmbCover.Name = "cmbCover";
			this.cmbCover.Size = new Size(445, 21);
			this.cmbCover.TabIndex = 1;
			this.cmbCover.Text = "PV";
			this.FirstTableLabel.AutoSize = true;
			this.FirstTableLabel.Location = new Point(7, 22);
			this.FirstTableLabel.Name = "Label11";
			this.FirstTableLabel.Size = new Size(44, 13);
			this.FirstTableLabel.TabIndex = 10;
			this.FirstTableLabel.Text = "Cover :";
			this._cmbResultLayer.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this._cmbResultLayer.FormattingEnabled = true;
			this._cmbResultLayer.Location = new Point(85, 19);
			this._cmbResultLayer.Name = "cmbResultLayer";
			this._cmbResultLayer.Size = new Size(445, 21);
			this._cmbResultLayer.TabIndex = 0;
			this._cmbResultLayer.Text = "PV_New";
			this._cmbResultLayer.SelectedIndexChanged += new EventHandler(this.cmbChildModel_SelectedIndexChanged);
			this._rdbDistribution.AutoSize = true;
			this._rdbDistribution.Location = new Point(97, 184);
			this._rdbDistribution.Name = "rdbDistribution";
			this._rdbDistribution.Size = new Size(122, 17);
			this._rdbDistribution.TabIndex = 5;
			this._rdbDistribution.TabStop = true;
			this._rdbDistribution.Text = "Use Distribution rules";
			this._rdbDistribution.UseVisualStyleBackColor = true;
			this._rdbDistribution.CheckedChanged += new EventHandler(this.rdbFormation_CheckedChanged);
			this._rdbForm.AutoSize = true;
			this._rdbForm.Location = new Point(97, 207);
			this._rdbForm.Name = "rdbForm";
			this._rdbForm.Size = new Size(132, 17);
			this._rdbForm.TabIndex = 6;
			this._rdbForm.TabStop = true;
			this._rdbForm.Text = "Use Formation rules";
			this._rdbForm.UseVisualStyleBackColor = true;
			this._rdbForm.CheckedChanged += new EventHandler(this.rdbFormation_CheckedChanged);
			this._linkTEM.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			this._linkTEM.AutoSize = true;
			this._linkTEM.LinkBehavior = LinkBehavior.AlwaysUnderline;
			this._linkTEM.Location = new Point(163, 322);
			this._linkTEM.Name = "linkTEM";
			this._linkTEM.Size = new Size(75, 13);
			this._linkTEM.TabIndex = 26;
			this._linkTEM.TabStop = true;
			this._linkTEM.Text = "Junction rules";
			this._linkTEM.LinkClicked += new LinkLabelLinkClickedEventHandler(this.linkTEM_LinkClicked);
			this._checkBoxResampleData.AutoSize = true;
			this._checkBoxResampleData.Location = new Point(97, 230);
			this._checkBoxResampleData.Name = "checkBoxResampleData";
			this._checkBoxResampleData.Size = new Size(338, 17);
			this._checkBoxResampleData.TabIndex = 7;
			this._checkBoxResampleData.Text = "Enable forecasting of capacity based on working cable utilisation :";
			this._checkBoxResampleData.UseVisualStyleBackColor = true;
			this._checkBoxResampleData.CheckedChanged += new EventHandler(this._checkBoxResampleData_CheckedChanged);
			this._btnAdvanced.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
			this._btnAdvanced.Location = new Point(22, 282);
			this._btnAdvanced.Name = "checkBoxWorkingCables";
			this._btnAdvanced.Size = new Size(114, 27);
			this._btnAdvanced.TabIndex = 27;
			this._btnAdvanced.TabStop = false;
			this._btnAdvanced.Text = "Advanced";
			this._btnAdvanced.UseVisualStyleBackColor = true;
			this._btnAdvanced.Click += new EventHandler(this._btnAdvanced_Click);
			this.AutoScaleDimensions = new SizeF(6f, 13f);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(561, 354);
			this.ControlBox = false;
			this.Controls.Add(this._btnAdvanced);
			this.Controls.Add(this._checkBoxResampleData);
			this.Controls.Add(this._linkTEM);
			this.Controls.Add(this._rdbDistribution);
			this.Controls.Add(this._rdbForm);
			this.Controls.Add(this.DataGroupBox);
			this.Controls.Add(this.FileNameLabel);
			this.Controls.Add(this._Button1);
			this.Controls.Add(this.FileNameTextBox);
			this.Controls.Add(this._Button2);
			this.Controls.Add(this._Button3);
			this.Icon = (Icon)resources.GetObject("$this.Icon");
			this.Name = "frmModelling";
			this.Text = "Start Modelling";
			this.Load += new EventHandler(this.frmModelling_Load);
			this.DataGroupBox.ResumeLayout(false);
			this.DataGroupBox.PerformLayout();
			this.AdvancedGroupBox.ResumeLayout(false);
			this.AdvancedGroupBox.PerformLayout();
			this.PrescribedPanel.ResumeLayout(false);
			this.PrescribedPanel.PerformLayout();
			base.ResumeLayout(false);
			base.PerformLayout();
		}

		/// <summary>
		/// The Synchronized accessors lock on this form instance, so a Get and a Set of the same
		/// control cannot overlap.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetCloseButton()
		{
			return this._Button1;
		}

		/// <summary>
		/// The old control's Click handler is detached before the swap and attached to the new one.
		/// This leaves exactly one subscription, and a null value simply leaves none.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetCloseButton(Button value)
		{
			if (this._Button1 != null)
			{
				this._Button1.Click -= new EventHandler(this.Button1_Click);
			}
			this._Button1 = value;
			if (this._Button1 != null)
			{
				this._Button1.Click += new EventHandler(this.Button1_Click);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetApplyButton()
		{
			return this._Button2;
		}

		/// <summary>
		/// Same swap pattern for the Ok button and btnOk_Click.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetApplyButton(Button value)
		{
			if (this._Button2 != null)
			{
				this._Button2.Click -= new EventHandler(this.btnOk_Click);
			}
			this._Button2 = value;
			if (this._Button2 != null)
			{
				this._Button2.Click += new EventHandler(this.btnOk_Click);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetOptionsButton()
		{
			return this._Button3;
		}

		/// <summary>
		/// The options button keeps _Button1_Click, the prediction-options handler, across the
		/// swap.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetOptionsButton(Button value)
		{
			if (this._Button3 != null)
			{
				this._Button3.Click -= new EventHandler(this._Button1_Click);
			}
			this._Button3 = value;
			if (this._Button3 != null)
			{
				this._Button3.Click += new EventHandler(this._Button1_Click);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal ComboBox GetFirstTableComboBox()
		{
			return this._cmbResultLayer;
		}

		/// <summary>
		/// The selection-changed handler moves with the combo, so replacing it keeps the
		/// prescribed-panel logic working.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetFirstTableComboBox(ComboBox value)
		{
			if (this._cmbResultLayer != null)
			{
				this._cmbResultLayer.SelectedIndexChanged -= new EventHandler(this.cmbChildModel_SelectedIndexChanged);
			}
			this._cmbResultLayer = value;
			if (this._cmbResultLayer != null)
			{
				this._cmbResultLayer.SelectedIndexChanged += new EventHandler(this.cmbChildModel_SelectedIndexChanged);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal ComboBox GetPrescribedComboBox()
		{
			return this._cmbChildModel;
		}

		/// <summary>
		/// Moves the profile-saving SelectedValueChanged handler to the new combo.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetPrescribedComboBox(ComboBox value)
		{
			if (this._cmbChildModel != null)
			{
				this._cmbChildModel.SelectedValueChanged -= new EventHandler(this.cmbChildModel_SelValChg);
			}
			this._cmbChildModel = value;
			if (this._cmbChildModel != null)
			{
				this._cmbChildModel.SelectedValueChanged += new EventHandler(this.cmbChildModel_SelValChg);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal CheckBox GetPrescribedCheckBox()
		{
			return this._chkRunAsChildModel;
		}

		/// <summary>
		/// Moves the handler that enables the child-model combo to the new checkbox.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetPrescribedCheckBox(CheckBox value)
		{
			if (this._chkRunAsChildModel != null)
			{
				this._chkRunAsChildModel.CheckedChanged -= new EventHandler(this._chkRunAsChildModel_CheckedChanged);
			}
			this._chkRunAsChildModel = value;
			if (this._chkRunAsChildModel != null)
			{
				this._chkRunAsChildModel.CheckedChanged += new EventHandler(this._chkRunAsChildModel_CheckedChanged);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal RadioButton GetDisabledRadioButton()
		{
			return this._rdbDistribution;
		}

		/// <summary>
		/// Both radio setters attach the same handler, so a replaced button still updates
		/// FORMATION.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetDisabledRadioButton(RadioButton value)
		{
			if (this._rdbDistribution != null)
			{
				this._rdbDistribution.CheckedChanged -= new EventHandler(this.rdbFormation_CheckedChanged);
			}
			this._rdbDistribution = value;
			if (this._rdbDistribution != null)
			{
				this._rdbDistribution.CheckedChanged += new EventHandler(this.rdbFormation_CheckedChanged);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal RadioButton GetEnabledRadioButton()
		{
			return this._rdbForm;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetEnabledRadioButton(RadioButton value)
		{
			if (this._rdbForm != null)
			{
				this._rdbForm.CheckedChanged -= new EventHandler(this.rdbFormation_CheckedChanged);
			}
			this._rdbForm = value;
			if (this._rdbForm != null)
			{
				this._rdbForm.CheckedChanged += new EventHandler(this.rdbFormation_CheckedChanged);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal LinkLabel GetHelpLinkLabel()
		{
			return this._linkTEM;
		}

		/// <summary>
		/// Moves the log-opening LinkClicked handler to the new link.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetHelpLinkLabel(LinkLabel value)
		{
			if (this._linkTEM != null)
			{
				this._linkTEM.LinkClicked -= new LinkLabelLinkClickedEventHandler(this.linkTEM_LinkClicked);
			}
			this._linkTEM = value;
			if (this._linkTEM != null)
			{
				this._linkTEM.LinkClicked += new LinkLabelLinkClickedEventHandler(this.linkTEM_LinkClicked);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal CheckBox GetTurnoutCheckBox()
		{
			return this._checkBoxResampleData;
		}

		/// <summary>
		/// Moves the PRIORITIZE_WC writer to the new checkbox.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetTurnoutCheckBox(CheckBox value)
		{
			if (this._checkBoxResampleData != null)
			{
				this._checkBoxResampleData.CheckedChanged -= new EventHandler(this._checkBoxResampleData_CheckedChanged);
			}
			this._checkBoxResampleData = value;
			if (this._checkBoxResampleData != null)
			{
				this._checkBoxResampleData.CheckedChanged += new EventHandler(this._checkBoxResampleData_CheckedChanged);
			}
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetTurnoutAdvancedButton()
		{
			return this._btnAdvanced;
		}

		/// <summary>
		/// Moves the advanced-dialog Click handler to the new button.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetTurnoutAdvancedButton(Button value)
		{
			if (this._btnAdvanced != null)
			{
				this._btnAdvanced.Click -= new EventHandler(this._btnAdvanced_Click);
			}
			this._btnAdvanced = value;
			if (this._btnAdvanced != null)
			{
				this._btnAdvanced.Click += new EventHandler(this._btnAdvanced_Click);
			}
		}
	}
}
