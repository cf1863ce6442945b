using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Talbenor.SIS.GisLink.Library;

namespace riskModeller {
	public class FormThemeSettings : Form {
		private RiskType _formMode;
		private Desktop _sis;
		private bool _allowDecimalPlaceControl;

		private IContainer components = null;
		private Button buttonCancel;
		private Button buttonOk;
		private GroupBox groupBoxPenConfig;
		private CheckBox checkBoxPenFixedWidth;
		private TextBox textBoxPenWidth;
		private ComboBox comboBoxPenStyle;
		private Label labelPenConfig;
		private GroupBox groupBox1;
		private CheckBox checkBoxBlankZeroValues;
		private GroupBox groupBoxLimitDecimalPlaces;
		private CheckBox checkBoxLimitDecimalPlaces;
		private NumericUpDown numericUpDownLimitDecimalPlaces;
		private GroupBox groupBoxLabelRanges;
		private CheckBox checkBoxLabelRangeValues;

		public FormThemeSettings(Desktop sis, RiskType formMode, bool AllowDecimalPlaceControl) {
			InitializeComponent();
			_sis = sis;
			_formMode = formMode;
			_allowDecimalPlaceControl = AllowDecimalPlaceControl;
		}

		private void FormThemeSettings_Load(object sender, EventArgs e) {
			setPenConfigVisibility();
			checkBoxBlankZeroValues.Checked = (_sis.GetProfileStr("riskMapping::Theme::BlankZeroValues$", "yes") == "yes");
			checkBoxLabelRangeValues.Checked = (_sis.GetProfileStr("riskMapping::Theme::LabelRangesWithValues$", "no") == "yes");
			groupBoxLimitDecimalPlaces.Visible = _allowDecimalPlaceControl;
			if (_allowDecimalPlaceControl) {
				checkBoxLimitDecimalPlaces.Checked = (_sis.GetProfileStr("riskMapping::Theme::LimitDecimalPlaces$", "no") == "yes");
				int v;
				if (int.TryParse(_sis.GetProfileStr("riskMapping::Theme::LimitDecimalPlacesTo$", ""), out v)) {
					numericUpDownLimitDecimalPlaces.Value = (decimal)v;
				}
			}
		}

		private void setPenConfigVisibility() {
			switch (_formMode) {
				case RiskType.LifeRisk:
				case RiskType.AttributeRisk:
				case RiskType.QuantityRisk:
				case RiskType.RouteCost:
				case RiskType.AttributeRiskPlus:
					groupBoxPenConfig.Text = "Theme pen for geography units";
					labelPenConfig.Text = "Style";
					labelPenConfig.Visible = true;
					textBoxPenWidth.Visible = false;
					checkBoxPenFixedWidth.Visible = false;
					comboBoxPenStyle.Visible = true;
					populatePenCombo();
					groupBoxPenConfig.Visible = true;
					break;

				case RiskType.LinkRelatedRisk:
					groupBoxPenConfig.Text = "Theme pen for network";
					labelPenConfig.Text = "Width";
					labelPenConfig.Visible = true;
					textBoxPenWidth.Text = _sis.GetProfileStr("riskMapping::Theme::PenWidth$", "1.5");
					textBoxPenWidth.Visible = true;
					checkBoxPenFixedWidth.Checked = (_sis.GetProfileStr("riskMapping::Theme::PenFixedWidth$", "yes") == "yes");
					checkBoxPenFixedWidth.Visible = true;
					comboBoxPenStyle.Visible = false;
					groupBoxPenConfig.Visible = true;
					break;

				default:
					groupBoxPenConfig.Visible = false;
					MessageBox.Show(new Form { TopMost = true }, "Pen configuration visibility not set", GisLinkAddIn.AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
					break;
			}
		}

		private void populatePenCombo() {
			string currentPen = _sis.GetProfileStr("riskMapping::Theme::PenStyle$", "");
			int currentIndex = 0;
			comboBoxPenStyle.Items.Clear();
			comboBoxPenStyle.Items.Add("Same colour as brush");
			string[] pens = _sis.NolCatalog("APen", Convert.ToInt32(false)).Split(new char[] { '\t' });
			for (int i = 0; i <= pens.GetUpperBound(0); i++) {
				if ((pens[i].Contains(".") == false) && !string.IsNullOrWhiteSpace(pens[i])) {
					comboBoxPenStyle.Items.Add(pens[i]);
					if (pens[i] == currentPen) {
						currentIndex = comboBoxPenStyle.Items.Count - 1;
					}
				}
			}
			for (int i = 0; i <= pens.GetUpperBound(0); i++) {
				if (pens[i].Contains(".")) {
					comboBoxPenStyle.Items.Add(pens[i]);
					if (pens[i] == currentPen) {
						currentIndex = comboBoxPenStyle.Items.Count - 1;
					}
				}
			}
			comboBoxPenStyle.SelectedIndex = currentIndex;
		}

		private void textBoxPenWidth_Leave(object sender, EventArgs e) {
			double v = 0;
			if (!double.TryParse(textBoxPenWidth.Text, out v)) {
				MessageBox.Show(new Form { TopMost = true }, "Pen width is not valid", GisLinkAddIn.AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void checkBoxLimitDecimalPlaces_CheckedChanged(object sender, EventArgs e) {
			numericUpDownLimitDecimalPlaces.Enabled = checkBoxLimitDecimalPlaces.Checked;
		}

		private void buttonCancel_Click(object sender, EventArgs e) {
			Close();
		}

		private void buttonOk_Click(object sender, EventArgs e) {
			bool UpdateCompleted = true;
			switch (_formMode) {
				case RiskType.LifeRisk:
				case RiskType.AttributeRisk:
				case RiskType.QuantityRisk:
				case RiskType.RouteCost:
				case RiskType.AttributeRiskPlus:
					_sis.SetProfileStr("riskMapping::Theme::PenStyle$", comboBoxPenStyle.Text);
					break;
				case RiskType.LinkRelatedRisk:
					double d = 0;
					if (double.TryParse(textBoxPenWidth.Text, out d)) {
						_sis.SetProfileStr("riskMapping::Theme::PenWidth$", textBoxPenWidth.Text);
						if (checkBoxPenFixedWidth.Checked) {
							_sis.SetProfileStr("riskMapping::Theme::PenFixedWidth$", "yes");
						} else {
							_sis.SetProfileStr("riskMapping::Theme::PenFixedWidth$", "no");
						}
					} else {
						MessageBox.Show(new Form { TopMost = true }, "Pen width is not valid", GisLinkAddIn.AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning);
						UpdateCompleted = false;
					}
					break;
				default:
					UpdateCompleted = false;
					MessageBox.Show(new Form { TopMost = true }, "Pen saving not set", GisLinkAddIn.AssemblyInfo.Title, MessageBoxButtons.OK, MessageBoxIcon.Error);
					break;
			}
			if (checkBoxBlankZeroValues.Checked) {
				_sis.SetProfileStr("riskMapping::Theme::BlankZeroValues$", "yes");
			} else {
				_sis.SetProfileStr("riskMapping::Theme::BlankZeroValues$", "no");
			}
			if (_allowDecimalPlaceControl) {
				if (checkBoxLimitDecimalPlaces.Checked) {
					_sis.SetProfileStr("riskMapping::Theme::LimitDecimalPlaces$", "yes");
				} else {
					_sis.SetProfileStr("riskMapping::Theme::LimitDecimalPlaces$", "no");
				}
				_sis.SetProfileStr("riskMapping::Theme::LimitDecimalPlacesTo$", numericUpDownLimitDecimalPlaces.Value.ToString());
			}
			if (checkBoxLabelRangeValues.Checked) {
				_sis.SetProfileStr("riskMapping::Theme::LabelRangesWithValues$", "yes");
			} else {
				_sis.SetProfileStr("riskMapping::Theme::LabelRangesWithValues$", "no");
			}
			if (UpdateCompleted) {
				Close();
			}
		}

		protected override void Dispose(bool disposing) {
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormThemeSettings));
			this.buttonCancel = new System.Windows.Forms.Button();
			this.buttonOk = new System.Windows.Forms.Button();
			this.groupBoxPenConfig = new System.Windows.Forms.GroupBox();
			this.checkBoxPenFixedWidth = new System.Windows.Forms.CheckBox();
			this.textBoxPenWidth = new System.Windows.Forms.TextBox();
			this.comboBoxPenStyle = new System.Windows.Forms.ComboBox();
			this.labelPenConfig = new System.Windows.Forms.Label();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.checkBoxBlankZeroValues = new System.Windows.Forms.CheckBox();
			this.groupBoxLimitDecimalPlaces = new System.Windows.Forms.GroupBox();
			this.numericUpDownLimitDecimalPlaces = new System.Windows.Forms.NumericUpDown();
			this.checkBoxLimitDecimalPlaces = new System.Windows.Forms.CheckBox();
			this.groupBoxLabelRanges = new System.Windows.Forms.GroupBox();
			this.checkBoxLabelRangeValues = new System.Windows.Forms.CheckBox();
			this.groupBoxPenConfig.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.groupBoxLimitDecimalPlaces.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownLimitDecimalPlaces)).BeginInit();
			this.groupBoxLabelRanges.SuspendLayout();
			this.SuspendLayout();
			// 
			// buttonCancel
			// 
			this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonCancel.Location = new System.Drawing.Point(258, 264);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.Size = new System.Drawing.Size(62, 26);
			this.buttonCancel.TabIndex = 0;
			this.buttonCancel.Text = "Cancel";
			this.buttonCancel.UseVisualStyleBackColor = true;
			this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
			// 
			// buttonOk
			// 
			this.buttonOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonOk.Location = new System.Drawing.Point(190, 264);
			this.buttonOk.Name = "buttonOk";
			this.buttonOk.Size = new System.Drawing.Size(62, 26);
			this.buttonOk.TabIndex = 1;
			this.buttonOk.Text = "OK";
			this.buttonOk.UseVisualStyleBackColor = true;
			this.buttonOk.Click += new System.EventHandler(this.buttonOk_Click);
			// 
			// groupBoxPenConfig
			// 
			this.groupBoxPenConfig.Controls.Add(this.checkBoxPenFixedWidth);
			this.groupBoxPenConfig.Controls.Add(this.textBoxPenWidth);
			this.groupBoxPenConfig.Controls.Add(this.comboBoxPenStyle);
			this.groupBoxPenConfig.Controls.Add(this.labelPenConfig);
			this.groupBoxPenConfig.Location = new System.Drawing.Point(12, 12);
			this.groupBoxPenConfig.Name = "groupBoxPenConfig";
			this.groupBoxPenConfig.Size = new System.Drawing.Size(309, 52);
			this.groupBoxPenConfig.TabIndex = 8;
			this.groupBoxPenConfig.TabStop = false;
			this.groupBoxPenConfig.Text = "Pen configuration";
			this.groupBoxPenConfig.Visible = false;
			// 
			// checkBoxPenFixedWidth
			// 
			this.checkBoxPenFixedWidth.AutoSize = true;
			this.checkBoxPenFixedWidth.Location = new System.Drawing.Point(146, 22);
			this.checkBoxPenFixedWidth.Name = "checkBoxPenFixedWidth";
			this.checkBoxPenFixedWidth.Size = new System.Drawing.Size(79, 17);
			this.checkBoxPenFixedWidth.TabIndex = 3;
			this.checkBoxPenFixedWidth.Text = "Fixed width";
			this.checkBoxPenFixedWidth.UseVisualStyleBackColor = true;
			this.checkBoxPenFixedWidth.Visible = false;
			// 
			// textBoxPenWidth
			// 
			this.textBoxPenWidth.Location = new System.Drawing.Point(60, 20);
			this.textBoxPenWidth.Name = "textBoxPenWidth";
			this.textBoxPenWidth.Size = new System.Drawing.Size(69, 20);
			this.textBoxPenWidth.TabIndex = 2;
			this.textBoxPenWidth.Visible = false;
			this.textBoxPenWidth.Leave += new System.EventHandler(this.textBoxPenWidth_Leave);
			// 
			// comboBoxPenStyle
			// 
			this.comboBoxPenStyle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.comboBoxPenStyle.FormattingEnabled = true;
			this.comboBoxPenStyle.Location = new System.Drawing.Point(59, 20);
			this.comboBoxPenStyle.Name = "comboBoxPenStyle";
			this.comboBoxPenStyle.Size = new System.Drawing.Size(244, 21);
			this.comboBoxPenStyle.TabIndex = 1;
			this.comboBoxPenStyle.Visible = false;
			// 
			// labelPenConfig
			// 
			this.labelPenConfig.AutoSize = true;
			this.labelPenConfig.Location = new System.Drawing.Point(15, 23);
			this.labelPenConfig.Name = "labelPenConfig";
			this.labelPenConfig.Size = new System.Drawing.Size(35, 13);
			this.labelPenConfig.TabIndex = 0;
			this.labelPenConfig.Text = "Width";
			this.labelPenConfig.Visible = false;
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.Add(this.checkBoxBlankZeroValues);
			this.groupBox1.Location = new System.Drawing.Point(12, 74);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(308, 52);
			this.groupBox1.TabIndex = 9;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "When ignoring zero values";
			// 
			// checkBoxBlankZeroValues
			// 
			this.checkBoxBlankZeroValues.AutoSize = true;
			this.checkBoxBlankZeroValues.Location = new System.Drawing.Point(18, 21);
			this.checkBoxBlankZeroValues.Name = "checkBoxBlankZeroValues";
			this.checkBoxBlankZeroValues.Size = new System.Drawing.Size(171, 17);
			this.checkBoxBlankZeroValues.TabIndex = 0;
			this.checkBoxBlankZeroValues.TabStop = false;
			this.checkBoxBlankZeroValues.Text = "Set zero values blank in theme";
			this.checkBoxBlankZeroValues.UseVisualStyleBackColor = true;
			// 
			// groupBoxLimitDecimalPlaces
			// 
			this.groupBoxLimitDecimalPlaces.Controls.Add(this.numericUpDownLimitDecimalPlaces);
			this.groupBoxLimitDecimalPlaces.Controls.Add(this.checkBoxLimitDecimalPlaces);
			this.groupBoxLimitDecimalPlaces.Location = new System.Drawing.Point(12, 190);
			this.groupBoxLimitDecimalPlaces.Name = "groupBoxLimitDecimalPlaces";
			this.groupBoxLimitDecimalPlaces.Size = new System.Drawing.Size(308, 52);
			this.groupBoxLimitDecimalPlaces.TabIndex = 10;
			this.groupBoxLimitDecimalPlaces.TabStop = false;
			this.groupBoxLimitDecimalPlaces.Text = "Limit decimal places";
			this.groupBoxLimitDecimalPlaces.Visible = false;
			// 
			// numericUpDownLimitDecimalPlaces
			// 
			this.numericUpDownLimitDecimalPlaces.Enabled = false;
			this.numericUpDownLimitDecimalPlaces.Location = new System.Drawing.Point(159, 19);
			this.numericUpDownLimitDecimalPlaces.Maximum = new decimal(new int[] {
            15,
            0,
            0,
            0});
			this.numericUpDownLimitDecimalPlaces.Name = "numericUpDownLimitDecimalPlaces";
			this.numericUpDownLimitDecimalPlaces.Size = new System.Drawing.Size(48, 20);
			this.numericUpDownLimitDecimalPlaces.TabIndex = 1;
			this.numericUpDownLimitDecimalPlaces.TabStop = false;
			this.numericUpDownLimitDecimalPlaces.Value = new decimal(new int[] {
            10,
            0,
            0,
            0});
			// 
			// checkBoxLimitDecimalPlaces
			// 
			this.checkBoxLimitDecimalPlaces.AutoSize = true;
			this.checkBoxLimitDecimalPlaces.Location = new System.Drawing.Point(18, 20);
			this.checkBoxLimitDecimalPlaces.Name = "checkBoxLimitDecimalPlaces";
			this.checkBoxLimitDecimalPlaces.Size = new System.Drawing.Size(135, 17);
			this.checkBoxLimitDecimalPlaces.TabIndex = 0;
			this.checkBoxLimitDecimalPlaces.TabStop = false;
			this.checkBoxLimitDecimalPlaces.Text = "Limit decimal places to ";
			this.checkBoxLimitDecimalPlaces.UseVisualStyleBackColor = true;
			this.checkBoxLimitDecimalPlaces.CheckedChanged += new System.EventHandler(this.checkBoxLimitDecimalPlaces_CheckedChanged);
			// 
			// groupBoxLabelRanges
			// 
			this.groupBoxLabelRanges.Controls.Add(this.checkBoxLabelRangeValues);
			this.groupBoxLabelRanges.Location = new System.Drawing.Point(12, 132);
			this.groupBoxLabelRanges.Name = "groupBoxLabelRanges";
			this.groupBoxLabelRanges.Size = new System.Drawing.Size(308, 52);
			this.groupBoxLabelRanges.TabIndex = 11;
			this.groupBoxLabelRanges.TabStop = false;
			this.groupBoxLabelRanges.Text = "Theme labels";
			// 
			// checkBoxLabelRangeValues
			// 
			this.checkBoxLabelRangeValues.AutoSize = true;
			this.checkBoxLabelRangeValues.Location = new System.Drawing.Point(18, 19);
			this.checkBoxLabelRangeValues.Name = "checkBoxLabelRangeValues";
			this.checkBoxLabelRangeValues.Size = new System.Drawing.Size(174, 17);
			this.checkBoxLabelRangeValues.TabIndex = 0;
			this.checkBoxLabelRangeValues.TabStop = false;
			this.checkBoxLabelRangeValues.Text = "Label ranges with numeric limits";
			this.checkBoxLabelRangeValues.UseVisualStyleBackColor = true;
			// 
			// FormThemeSettings
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(332, 302);
			this.Controls.Add(this.groupBoxLabelRanges);
			this.Controls.Add(this.groupBoxLimitDecimalPlaces);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.groupBoxPenConfig);
			this.Controls.Add(this.buttonOk);
			this.Controls.Add(this.buttonCancel);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Name = "FormThemeSettings";
			this.Text = "Theme Settings";
			this.Load += new System.EventHandler(this.FormThemeSettings_Load);
			this.groupBoxPenConfig.ResumeLayout(false);
			this.groupBoxPenConfig.PerformLayout();
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			this.groupBoxLimitDecimalPlaces.ResumeLayout(false);
			this.groupBoxLimitDecimalPlaces.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownLimitDecimalPlaces)).EndInit();
			this.groupBoxLabelRanges.ResumeLayout(false);
			this.groupBoxLabelRanges.PerformLayout();
			this.ResumeLayout(false);

		}

		#endregion
	}
}
