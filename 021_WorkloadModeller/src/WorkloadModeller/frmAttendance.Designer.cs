namespace WorkloadModeller
{
	public class frmAttendance : System.Windows.Forms.Form
	{
		private Talbenor.SIS.GisLink.Library.Desktop _desktop;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button _closeButton;
		private System.Windows.Forms.Button _confirmButton;
		internal System.Windows.Forms.Label titleLabel;
		private System.Windows.Forms.ComboBox _selectionComboBox;
		private System.Windows.Forms.RadioButton _noFilterRadio;
		private System.Windows.Forms.RadioButton _includeRadio;
		private System.Windows.Forms.RadioButton _excludeRadio;
		private System.Windows.Forms.CheckBox _restrictCheck;
		internal System.Windows.Forms.Panel optionsPanel;
		private System.Windows.Forms.CheckBox _firstOptionCheck;
		private System.Windows.Forms.CheckBox _secondOptionCheck;
		private System.Windows.Forms.CheckBox _thirdOptionCheck;
		private System.Windows.Forms.CheckBox _fourthOptionCheck;
		internal System.Windows.Forms.Label optionsLabel;
		private System.Windows.Forms.CheckBox _fifthOptionCheck;
		private System.Windows.Forms.CheckBox _sixthOptionCheck;
		private System.Windows.Forms.Button _openCompareButton;
		private System.Windows.Forms.RadioButton _allModeRadio;
		private System.Windows.Forms.ComboBox _listComboBox;
		private System.Windows.Forms.RadioButton _otherModeRadio;
		internal System.Windows.Forms.Label modeHintLabel;
		internal System.Windows.Forms.Label colourWarningLabel;
		private System.Windows.Forms.CheckBox _toggleCheck;
		private System.Windows.Forms.TextBox _valueTextBox;
		internal System.Windows.Forms.Label valueUnitLabel;
		internal System.Windows.Forms.ToolTip toolTip;
		private System.Windows.Forms.ComboBox _overlayComboBox;
		internal System.Windows.Forms.Label overlayLabel;
		private System.Windows.Forms.Button _pickOverlayButton;
		internal System.Windows.Forms.TextBox overlayNameTextBox;
		internal System.Windows.Forms.Label overlayNameLabel;
		private System.Windows.Forms.CheckBox _limitCheck;
		internal System.Windows.Forms.FlowLayoutPanel countPanel;
		private System.Windows.Forms.CheckBox _checkPrimary;
		private System.Windows.Forms.ComboBox _countComboBox;
		private System.Windows.Forms.NumericUpDown _countUpDown;
		internal System.Windows.Forms.Label countLabel;
		public frmAttendance()
		{
			InitializeComponent();
			_desktop = ClassWorkloadModeller.SisDesktop;
			_closeButton.Name = "cmdOk";
			_confirmButton.Name = "btnCalculate";
			_selectionComboBox.Name = "cmbWorkbook";
			_noFilterRadio.Name = "optFillByStaff";
			_includeRadio.Name = "optFillByItems";
			_excludeRadio.Name = "optFillByFeature";
			_restrictCheck.Name = "chkPlaceInInnerTop";
			_checkPrimary.Name = "chkPercentage";
			_countComboBox.Name = "cmbPercentage";
			_countUpDown.Name = "nudPercentageRounding";
			_overlayComboBox.Name = "cmbSource";
			_pickOverlayButton.Name = "btnSource";
			_limitCheck.Name = "chkSource";
			_allModeRadio.Name = "optExport";
			_listComboBox.Name = "cmbExport";
			_otherModeRadio.Name = "optView";
			_sixthOptionCheck.Name = "chkViewAttendance";
			_fifthOptionCheck.Name = "chkViewPcStaff";
			_firstOptionCheck.Name = "chkShade";
			_secondOptionCheck.Name = "chkAlpha";
			_thirdOptionCheck.Name = "chkBorders";
			_fourthOptionCheck.Name = "chkBorderColours";
			_openCompareButton.Name = "cmdCompare";
			_toggleCheck.Name = "chkBatchName";
			_valueTextBox.Name = "txtBatchName";
		}
		private void CloseButton_Click(object sender, System.EventArgs e)
		{
			Close();
		}
		private void frmAttendance_Load(object sender, System.EventArgs e)
		{
			if (!ModellerUtilities.EnsureConnected(_desktop, true))
			{
				Close();
				return;
			}
			string savedSelection = string.Empty;
			if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.Campaign)
			{
				ConfirmButton().Text = "Campaign Results";
				Text = "Campaigns";
				savedSelection = DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942371734), string.Empty);
				OpenCompareButton().Enabled = false;
			}
			else if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.FlightPath)
			{
				ConfirmButton().Text = "Campaign Results";
				Text = "Flight Paths";
				savedSelection = DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942361706), string.Empty);
				colourWarningLabel.Text = DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942361639), string.Empty);
				OpenCompareButton().Enabled = false;
			}
			else if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.Standard)
			{
				savedSelection = DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942371734), string.Empty);
			}
			ModellerUtilities.PopulateTableCombo(_desktop, SelectionComboBox(), savedSelection);
			string viewOption = DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942360785), "max").ToUpper() ?? string.Empty;
			string overlayName;
			if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(viewOption, "STAFF", System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
			{
				NoFilterRadio().Checked = true;
				optionsPanel.Enabled = false;
			}
			else if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(viewOption, "ITEMS", System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
			{
				IncludeRadio().Checked = true;
				optionsPanel.Enabled = true;
			}
			else if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(viewOption, "FEATURE", System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
			{
				ExcludeRadio().Checked = true;
				optionsPanel.Enabled = true;
			}
			else
			{
				NoFilterRadio().Checked = true;
				optionsPanel.Enabled = false;
			}
			RestrictCheck().Checked = (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942360729), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0);
			FourthOptionCheck().Checked = (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942360677), EmbeddedStringLoader.GetString(942360601)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0);
			ThirdOptionCheck().Checked = (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942360611), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0);
			SecondOptionCheck().Checked = (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942361063), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0);
			FirstOptionCheck().Checked = (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942360992), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0);
			LimitCheck().Checked = (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942361549), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0);
			overlayName = DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942361474), string.Empty);
			if (!string.IsNullOrEmpty(overlayName))
			{
				int overlayIndex = DesktopBridge.FindListItemIndex(_desktop, overlayName, false);
				if (overlayIndex != -1)
				{
					overlayNameTextBox.Text = overlayName;
					DesktopBridge.FillOverlayComboBox(_desktop, OverlayComboBox(), overlayIndex, true, DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942361415), string.Empty));
				}
			}
			FifthOptionCheck().Checked = (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942360934), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0);
			SixthOptionCheck().Checked = (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942360868), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0);
			if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942361318), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360668), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
			{
				AllModeRadio().Checked = true;
			}
			else
			{
				OtherModeRadio().Checked = true;
			}
			string listMode = DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942361244), EmbeddedStringLoader.GetString(942361175));
			if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(listMode, EmbeddedStringLoader.GetString(942395126), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
			{
				ListComboBox().SelectedIndex = 0;
			}
			else if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(listMode, EmbeddedStringLoader.GetString(942395013), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
			{
				ListComboBox().SelectedIndex = 2;
			}
			else
			{
				ListComboBox().SelectedIndex = 1;
			}
			ToggleCheck().Checked = (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942361190), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0);
			ValueTextBox().Text = DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942361099), EmbeddedStringLoader.GetString(942361541));
			CheckPrimary().Checked = (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942361349), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0);
			CountComboBox().SelectedIndex = System.Convert.ToInt32(DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942361401), "0"));
			CountUpDown().Value = (decimal)System.Convert.ToInt32(DesktopBridge.GetProfileString(_desktop, EmbeddedStringLoader.GetString(942361743), "5"));
		}
		private void ConfirmButton_Click(object sender, System.EventArgs e)
		{
			string workbookFilter = System.Convert.ToString(SelectionComboBox().SelectedItem);
			if (string.IsNullOrEmpty(workbookFilter))
			{
				ModellerUtilities.ShowMessage("Please select a Workbook.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
				return;
			}
			if (!HasOptionSelected())
			{
				ModellerUtilities.ShowMessage("Please select a Person Attribute Category.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
				return;
			}
			if (optionsPanel.Enabled & AllModeRadio().Checked && LimitCheck().Checked && (string.IsNullOrWhiteSpace(overlayNameTextBox.Text) | OverlayComboBox().SelectedIndex == -1))
			{
				ModellerUtilities.ShowMessage("Please select an overlay for the source feature.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
				return;
			}
			if (CheckPrimary().Checked & CountComboBox().SelectedIndex == 1 & CountUpDown().Value == decimal.One)
			{
				ModellerUtilities.ShowMessage("Please select less than 100% when rounding the Percentage.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
				return;
			}
			if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(workbookFilter.ToUpper(), "ALL", System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
			{
				workbookFilter = EmbeddedStringLoader.GetString(942362110);
			}
			else
			{
				workbookFilter = EmbeddedStringLoader.GetString(942362020) + workbookFilter;
			}
			ModellerUtilities.ScratchText = workbookFilter;
			if (NoFilterRadio().Checked)
			{
				ModellerUtilities.SpareCounter = 3;
			}
			else if (IncludeRadio().Checked)
			{
				ModellerUtilities.SpareCounter = 5;
			}
			else if (ExcludeRadio().Checked)
			{
				ModellerUtilities.SpareCounter = 4;
			}
			else
			{
				ModellerUtilities.ShowMessage("Please select a View Option\r\n - By Staff\r\n - By Items\r\n - By Feature", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
				return;
			}
			if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.Standard)
			{
				System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
				new frmResults
				{
					StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
				}.ShowDialog();
				return;
			}
			if (ModellerUtilities.ChooseSaveFile(_desktop, EmbeddedStringLoader.GetString(942395388), colourWarningLabel))
			{
				DialogResult = System.Windows.Forms.DialogResult.OK;
			}
		}
		private void RestrictCheck_CheckedChanged(object sender, System.EventArgs e)
		{
			if (RestrictCheck().Checked)
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942360729), EmbeddedStringLoader.GetString(942360601));
				FifthOptionCheck().Enabled = true;
				SixthOptionCheck().Enabled = true;
				return;
			}
			DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942360729), EmbeddedStringLoader.GetString(942360668));
			FifthOptionCheck().Enabled = false;
			SixthOptionCheck().Enabled = false;
		}
		private void ModeRadio_CheckedChanged(object sender, System.EventArgs e)
		{
			optionsPanel.Enabled = (ExcludeRadio().Checked | IncludeRadio().Checked);
			string viewOption = string.Empty;
			if (NoFilterRadio().Checked)
			{
				viewOption = "max";
			}
			if (IncludeRadio().Checked)
			{
				viewOption = EmbeddedStringLoader.GetString(942371937);
			}
			if (ExcludeRadio().Checked)
			{
				viewOption = EmbeddedStringLoader.GetString(942371595);
			}
			if (!string.IsNullOrEmpty(viewOption))
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942360785), viewOption);
			}
			ToggleCheck().Enabled = NoFilterRadio().Checked;
			ValueTextBox().Enabled = NoFilterRadio().Checked;
			valueUnitLabel.Enabled = NoFilterRadio().Checked;
		}
		private void FirstOptionCheck_CheckedChanged(object sender, System.EventArgs e)
		{
			if (FirstOptionCheck().Checked)
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942360992), EmbeddedStringLoader.GetString(942360601));
				return;
			}
			DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942360992), EmbeddedStringLoader.GetString(942360668));
		}
		private void FourthOptionCheck_CheckedChanged(object sender, System.EventArgs e)
		{
			if (FourthOptionCheck().Checked)
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942360677), EmbeddedStringLoader.GetString(942360601));
				return;
			}
			DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942360677), EmbeddedStringLoader.GetString(942360668));
		}
		private void SecondOptionCheck_CheckedChanged(object sender, System.EventArgs e)
		{
			if (SecondOptionCheck().Checked)
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361063), EmbeddedStringLoader.GetString(942360601));
				return;
			}
			DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361063), EmbeddedStringLoader.GetString(942360668));
		}
		private void ThirdOptionCheck_CheckedChanged(object sender, System.EventArgs e)
		{
			if (ThirdOptionCheck().Checked)
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942360611), EmbeddedStringLoader.GetString(942360601));
				return;
			}
			DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942360611), EmbeddedStringLoader.GetString(942360668));
		}
		private bool HasOptionSelected()
		{
			if (optionsPanel.Enabled & AllModeRadio().Checked)
			{
				if (!FourthOptionCheck().Checked & !ThirdOptionCheck().Checked & !SecondOptionCheck().Checked & !FirstOptionCheck().Checked & !LimitCheck().Checked)
				{
					return false;
				}
			}
			return true;
		}
		private void FifthOptionCheck_CheckedChanged(object sender, System.EventArgs e)
		{
			string setting = EmbeddedStringLoader.GetString(942360601);
			if (!FifthOptionCheck().Checked)
			{
				setting = EmbeddedStringLoader.GetString(942360668);
			}
			DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942360934), setting);
		}
		private void SixthOptionCheck_CheckedChanged(object sender, System.EventArgs e)
		{
			string setting = EmbeddedStringLoader.GetString(942360601);
			if (!SixthOptionCheck().Checked)
			{
				setting = EmbeddedStringLoader.GetString(942360668);
			}
			DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942360868), setting);
		}
		private void OpenCompareButton_Click(object sender, System.EventArgs e)
		{
			new FormCompareWorkbooks(_desktop, null)
			{
				StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			}.ShowDialog();
		}
		private void UpdateModeControls()
		{
			bool otherMode = OtherModeRadio().Checked;
			modeHintLabel.Enabled = otherMode;
			ListComboBox().Enabled = otherMode;
			optionsLabel.Enabled = (!otherMode);
			FourthOptionCheck().Enabled = (!otherMode);
			ThirdOptionCheck().Enabled = (!otherMode);
			SecondOptionCheck().Enabled = (!otherMode);
			FirstOptionCheck().Enabled = (!otherMode);
			LimitCheck().Enabled = (!otherMode);
			SetOverlayControlsEnabled(!otherMode & LimitCheck().Checked);
			ModellerUtilities.SpareFlag = otherMode;
		}
		private void DisplayModeRadio_CheckedChanged(object sender, System.EventArgs e)
		{
			UpdateModeControls();
			if (OtherModeRadio().Checked)
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361318), EmbeddedStringLoader.GetString(942360601));
				return;
			}
			DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361318), EmbeddedStringLoader.GetString(942360668));
		}
		private void ListComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			switch (ListComboBox().SelectedIndex)
			{
			case 0:
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361244), EmbeddedStringLoader.GetString(942395126));
				return;
			case 1:
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361244), EmbeddedStringLoader.GetString(942361175));
				return;
			case 2:
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361244), EmbeddedStringLoader.GetString(942395013));
				return;
			default:
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361244), EmbeddedStringLoader.GetString(942361175));
				return;
			}
		}
		private void SelectionComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (SelectionComboBox().SelectedIndex == -1)
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942371734), string.Empty);
				toolTip.SetToolTip(SelectionComboBox(), string.Empty);
				return;
			}
			DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942371734), SelectionComboBox().SelectedItem.ToString());
			toolTip.SetToolTip(SelectionComboBox(), ModellerUtilities.FormatDateRangeText(SelectionComboBox().SelectedItem.ToString()));
		}
		private void ToggleCheck_CheckedChanged(object sender, System.EventArgs e)
		{
			if (ToggleCheck().Checked)
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361190), EmbeddedStringLoader.GetString(942360601));
				return;
			}
			DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361190), EmbeddedStringLoader.GetString(942360668));
		}
		private void ValueTextBox_Leave(object sender, System.EventArgs e)
		{
			double number = 0.0;
			if (double.TryParse(ValueTextBox().Text, out number))
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361099), ValueTextBox().Text);
				return;
			}
			ModellerUtilities.ShowMessage("Please enter a number to round off to.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation);
		}
		private void LimitCheck_CheckedChanged(object sender, System.EventArgs e)
		{
			SetOverlayControlsEnabled(LimitCheck().Checked);
			if (LimitCheck().Checked)
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361549), EmbeddedStringLoader.GetString(942360601));
				return;
			}
			DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361549), EmbeddedStringLoader.GetString(942360668));
		}
		private void SetOverlayControlsEnabled(bool isEnabled)
		{
			overlayNameLabel.Enabled = isEnabled;
			overlayNameTextBox.Enabled = isEnabled;
			PickOverlayButton().Enabled = isEnabled;
			overlayLabel.Enabled = isEnabled;
			OverlayComboBox().Enabled = isEnabled;
		}
		private void PickOverlayButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				string shownUi = _desktop.ShowUI("SisDialogPickOverlay", EmbeddedStringLoader.GetString(942395204));
				JsonShowUiResponse jsonShowUiResponse = Newtonsoft.Json.JsonConvert.DeserializeObject<JsonShowUiResponse>(shownUi);
				int lay = System.Convert.ToInt32(jsonShowUiResponse.PickedOverlay);
				overlayNameTextBox.Text = _desktop.GetStr(5, lay, ".gst");
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361474), overlayNameTextBox.Text);
				DesktopBridge.FillOverlayComboBox(_desktop, OverlayComboBox(), lay, true, string.Empty);
			}
			catch
			{
			}
		}
		private void OverlayComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (OverlayComboBox().SelectedIndex != -1)
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361415), System.Convert.ToString(OverlayComboBox().Items[OverlayComboBox().SelectedIndex]));
			}
		}
		private void CheckPrimary_CheckedChanged(object sender, System.EventArgs e)
		{
			if (CheckPrimary().Checked)
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361349), EmbeddedStringLoader.GetString(942360601));
				return;
			}
			DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361349), EmbeddedStringLoader.GetString(942360668));
		}
		private void CountComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361401), CountComboBox().SelectedIndex.ToString());
		}
		private void CountUpDown_ValueChanged(object sender, System.EventArgs e)
		{
			if (_desktop != null)
			{
				DesktopBridge.SetProfileString(_desktop, EmbeddedStringLoader.GetString(942361743), CountUpDown().Value.ToString());
			}
		}
		[System.Diagnostics.DebuggerNonUserCode]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing)
				{
					if (components != null)
					{
						components.Dispose();
					}
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager componentResourceManager = new System.ComponentModel.ComponentResourceManager(typeof(frmAttendance));
			_closeButton = new System.Windows.Forms.Button();
			_confirmButton = new System.Windows.Forms.Button();
			titleLabel = new System.Windows.Forms.Label();
			_selectionComboBox = new System.Windows.Forms.ComboBox();
			_noFilterRadio = new System.Windows.Forms.RadioButton();
			_includeRadio = new System.Windows.Forms.RadioButton();
			_excludeRadio = new System.Windows.Forms.RadioButton();
			_restrictCheck = new System.Windows.Forms.CheckBox();
			optionsPanel = new System.Windows.Forms.Panel();
			countPanel = new System.Windows.Forms.FlowLayoutPanel();
			_checkPrimary = new System.Windows.Forms.CheckBox();
			_countComboBox = new System.Windows.Forms.ComboBox();
			_countUpDown = new System.Windows.Forms.NumericUpDown();
			countLabel = new System.Windows.Forms.Label();
			_overlayComboBox = new System.Windows.Forms.ComboBox();
			overlayLabel = new System.Windows.Forms.Label();
			_pickOverlayButton = new System.Windows.Forms.Button();
			overlayNameTextBox = new System.Windows.Forms.TextBox();
			overlayNameLabel = new System.Windows.Forms.Label();
			_limitCheck = new System.Windows.Forms.CheckBox();
			modeHintLabel = new System.Windows.Forms.Label();
			_allModeRadio = new System.Windows.Forms.RadioButton();
			_listComboBox = new System.Windows.Forms.ComboBox();
			_otherModeRadio = new System.Windows.Forms.RadioButton();
			_sixthOptionCheck = new System.Windows.Forms.CheckBox();
			_fifthOptionCheck = new System.Windows.Forms.CheckBox();
			_firstOptionCheck = new System.Windows.Forms.CheckBox();
			_secondOptionCheck = new System.Windows.Forms.CheckBox();
			_thirdOptionCheck = new System.Windows.Forms.CheckBox();
			_fourthOptionCheck = new System.Windows.Forms.CheckBox();
			optionsLabel = new System.Windows.Forms.Label();
			_openCompareButton = new System.Windows.Forms.Button();
			colourWarningLabel = new System.Windows.Forms.Label();
			_toggleCheck = new System.Windows.Forms.CheckBox();
			_valueTextBox = new System.Windows.Forms.TextBox();
			valueUnitLabel = new System.Windows.Forms.Label();
			toolTip = new System.Windows.Forms.ToolTip(components);
			optionsPanel.SuspendLayout();
			countPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)_countUpDown).BeginInit();
			SuspendLayout();
			_closeButton.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			_closeButton.Location = new System.Drawing.Point(294, 531);
			_closeButton.Name = "btnCancel";
			_closeButton.Size = new System.Drawing.Size(72, 26);
			_closeButton.TabIndex = 11;
			_closeButton.Text = "Cancel";
			_closeButton.UseVisualStyleBackColor = true;
			_closeButton.Click += new System.EventHandler(CloseButton_Click);
			_confirmButton.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			_confirmButton.Location = new System.Drawing.Point(193, 531);
			_confirmButton.Name = "btnOk";
			_confirmButton.Size = new System.Drawing.Size(95, 26);
			_confirmButton.TabIndex = 14;
			_confirmButton.Text = "&Calculate";
			_confirmButton.UseVisualStyleBackColor = true;
			_confirmButton.Click += new System.EventHandler(ConfirmButton_Click);
			titleLabel.AutoSize = true;
			titleLabel.Location = new System.Drawing.Point(6, 16);
			titleLabel.Name = "Label1";
			titleLabel.Size = new System.Drawing.Size(37, 13);
			titleLabel.TabIndex = 13;
			titleLabel.Text = "Data:";
			_selectionComboBox.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			_selectionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			_selectionComboBox.FormattingEnabled = true;
			_selectionComboBox.Location = new System.Drawing.Point(47, 13);
			_selectionComboBox.Name = "cmbWorkbook";
			_selectionComboBox.Size = new System.Drawing.Size(319, 21);
			_selectionComboBox.TabIndex = 12;
			_selectionComboBox.SelectedIndexChanged += new System.EventHandler(SelectionComboBox_SelectedIndexChanged);
			_noFilterRadio.AutoSize = true;
			_noFilterRadio.Location = new System.Drawing.Point(47, 41);
			_noFilterRadio.Name = "optFillEach";
			_noFilterRadio.Size = new System.Drawing.Size(109, 17);
			_noFilterRadio.TabIndex = 26;
			_noFilterRadio.TabStop = true;
			_noFilterRadio.Text = "Each Data Record";
			_noFilterRadio.UseVisualStyleBackColor = true;
			_noFilterRadio.CheckedChanged += new System.EventHandler(ModeRadio_CheckedChanged);
			_includeRadio.AutoSize = true;
			_includeRadio.Location = new System.Drawing.Point(47, 86);
			_includeRadio.Name = "optFillGroup";
			_includeRadio.Size = new System.Drawing.Size(236, 17);
			_includeRadio.TabIndex = 27;
			_includeRadio.TabStop = true;
			_includeRadio.Text = "Group Data Record by Person Attribute";
			_includeRadio.UseVisualStyleBackColor = true;
			_includeRadio.CheckedChanged += new System.EventHandler(ModeRadio_CheckedChanged);
			_excludeRadio.AutoSize = true;
			_excludeRadio.Location = new System.Drawing.Point(47, 109);
			_excludeRadio.Name = "optFillOne";
			_excludeRadio.Size = new System.Drawing.Size(194, 17);
			_excludeRadio.TabIndex = 28;
			_excludeRadio.TabStop = true;
			_excludeRadio.Text = "Link Data Records to a Feature";
			_excludeRadio.UseVisualStyleBackColor = true;
			_excludeRadio.CheckedChanged += new System.EventHandler(ModeRadio_CheckedChanged);
			_restrictCheck.AutoSize = true;
			_restrictCheck.Location = new System.Drawing.Point(33, 275);
			_restrictCheck.Name = "chkDisplaySummary";
			_restrictCheck.Size = new System.Drawing.Size(254, 17);
			_restrictCheck.TabIndex = 29;
			_restrictCheck.Text = "Place Summary Records on Inner Top Boundary";
			_restrictCheck.UseVisualStyleBackColor = true;
			_restrictCheck.CheckedChanged += new System.EventHandler(RestrictCheck_CheckedChanged);
			optionsPanel.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			optionsPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			optionsPanel.Controls.Add(countPanel);
			optionsPanel.Controls.Add(_overlayComboBox);
			optionsPanel.Controls.Add(overlayLabel);
			optionsPanel.Controls.Add(_pickOverlayButton);
			optionsPanel.Controls.Add(overlayNameTextBox);
			optionsPanel.Controls.Add(overlayNameLabel);
			optionsPanel.Controls.Add(_limitCheck);
			optionsPanel.Controls.Add(modeHintLabel);
			optionsPanel.Controls.Add(_allModeRadio);
			optionsPanel.Controls.Add(_listComboBox);
			optionsPanel.Controls.Add(_otherModeRadio);
			optionsPanel.Controls.Add(_sixthOptionCheck);
			optionsPanel.Controls.Add(_fifthOptionCheck);
			optionsPanel.Controls.Add(_firstOptionCheck);
			optionsPanel.Controls.Add(_secondOptionCheck);
			optionsPanel.Controls.Add(_thirdOptionCheck);
			optionsPanel.Controls.Add(_fourthOptionCheck);
			optionsPanel.Controls.Add(optionsLabel);
			optionsPanel.Controls.Add(_restrictCheck);
			optionsPanel.Location = new System.Drawing.Point(13, 132);
			optionsPanel.Name = "Panel1";
			optionsPanel.Size = new System.Drawing.Size(353, 390);
			optionsPanel.TabIndex = 30;
			countPanel.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			countPanel.Controls.Add(_checkPrimary);
			countPanel.Controls.Add(_countComboBox);
			countPanel.Controls.Add(_countUpDown);
			countPanel.Controls.Add(countLabel);
			countPanel.Location = new System.Drawing.Point(27, 351);
			countPanel.Name = "FlowLayoutPanel4";
			countPanel.Size = new System.Drawing.Size(321, 29);
			countPanel.TabIndex = 47;
			countPanel.WrapContents = false;
			_checkPrimary.AutoSize = true;
			_checkPrimary.Location = new System.Drawing.Point(3, 5);
			_checkPrimary.Margin = new System.Windows.Forms.Padding(3, 5, 0, 3);
			_checkPrimary.Name = "chkPercentage";
			_checkPrimary.Size = new System.Drawing.Size(126, 17);
			_checkPrimary.TabIndex = 0;
			_checkPrimary.Text = "Display data as a\t%";
			_checkPrimary.UseVisualStyleBackColor = true;
			_checkPrimary.CheckedChanged += new System.EventHandler(CheckPrimary_CheckedChanged);
			_countComboBox.FormattingEnabled = true;
			_countComboBox.Items.AddRange(new object[] { "Down", "Up" });
			_countComboBox.Location = new System.Drawing.Point(129, 3);
			_countComboBox.Margin = new System.Windows.Forms.Padding(0, 3, 3, 3);
			_countComboBox.Name = "cmbPercentage";
			_countComboBox.Size = new System.Drawing.Size(38, 21);
			_countComboBox.TabIndex = 1;
			_countComboBox.SelectedIndexChanged += new System.EventHandler(CountComboBox_SelectedIndexChanged);
			_countUpDown.Location = new System.Drawing.Point(173, 3);
			_countUpDown.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
			_countUpDown.Name = "nudPercentageRounding";
			_countUpDown.Size = new System.Drawing.Size(35, 20);
			_countUpDown.TabIndex = 2;
			_countUpDown.Value = new decimal(new int[] { 1, 0, 0, 0 });
			_countUpDown.ValueChanged += new System.EventHandler(CountUpDown_ValueChanged);
			countLabel.AutoSize = true;
			countLabel.Location = new System.Drawing.Point(214, 5);
			countLabel.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
			countLabel.Name = "Label6";
			countLabel.Size = new System.Drawing.Size(61, 13);
			countLabel.TabIndex = 3;
			countLabel.Text = "to the nearest";
			countLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			_overlayComboBox.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			_overlayComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			_overlayComboBox.FormattingEnabled = true;
			_overlayComboBox.Location = new System.Drawing.Point(161, 240);
			_overlayComboBox.Name = "cmbSource";
			_overlayComboBox.Size = new System.Drawing.Size(155, 21);
			_overlayComboBox.TabIndex = 46;
			_overlayComboBox.SelectedIndexChanged += new System.EventHandler(OverlayComboBox_SelectedIndexChanged);
			overlayLabel.AutoSize = true;
			overlayLabel.Location = new System.Drawing.Point(98, 243);
			overlayLabel.Name = "Label5";
			overlayLabel.Size = new System.Drawing.Size(57, 13);
			overlayLabel.TabIndex = 45;
			overlayLabel.Text = "within map";
			_pickOverlayButton.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			_pickOverlayButton.Location = new System.Drawing.Point(322, 213);
			_pickOverlayButton.Name = "btnSource";
			_pickOverlayButton.Size = new System.Drawing.Size(21, 20);
			_pickOverlayButton.TabIndex = 44;
			_pickOverlayButton.Text = "...";
			_pickOverlayButton.UseVisualStyleBackColor = true;
			_pickOverlayButton.Click += new System.EventHandler(PickOverlayButton_Click);
			overlayNameTextBox.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			overlayNameTextBox.Location = new System.Drawing.Point(161, 214);
			overlayNameTextBox.Name = "txtSource";
			overlayNameTextBox.ReadOnly = true;
			overlayNameTextBox.Size = new System.Drawing.Size(155, 20);
			overlayNameTextBox.TabIndex = 43;
			overlayNameLabel.AutoSize = true;
			overlayNameLabel.Location = new System.Drawing.Point(98, 217);
			overlayNameLabel.Name = "Label4";
			overlayNameLabel.Size = new System.Drawing.Size(43, 13);
			overlayNameLabel.TabIndex = 42;
			overlayNameLabel.Text = "Overlay:";
			_limitCheck.AutoSize = true;
			_limitCheck.Location = new System.Drawing.Point(79, 193);
			_limitCheck.Name = "chkSource";
			_limitCheck.Size = new System.Drawing.Size(58, 17);
			_limitCheck.TabIndex = 41;
			_limitCheck.Text = "Source";
			_limitCheck.UseVisualStyleBackColor = true;
			_limitCheck.CheckedChanged += new System.EventHandler(LimitCheck_CheckedChanged);
			modeHintLabel.AutoSize = true;
			modeHintLabel.Location = new System.Drawing.Point(55, 36);
			modeHintLabel.Name = "Label3";
			modeHintLabel.Size = new System.Drawing.Size(46, 13);
			modeHintLabel.TabIndex = 40;
			modeHintLabel.Text = "Options";
			_allModeRadio.AutoSize = true;
			_allModeRadio.Location = new System.Drawing.Point(33, 60);
			_allModeRadio.Name = "optExport";
			_allModeRadio.Size = new System.Drawing.Size(191, 17);
			_allModeRadio.TabIndex = 39;
			_allModeRadio.TabStop = true;
			_allModeRadio.Text = "Export data to MapBasic Workbooks";
			_allModeRadio.UseVisualStyleBackColor = true;
			_allModeRadio.CheckedChanged += new System.EventHandler(DisplayModeRadio_CheckedChanged);
			_listComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			_listComboBox.FormattingEnabled = true;
			_listComboBox.Items.AddRange(new object[] { "By Staff", "By Campaign Item", "By Feature" });
			_listComboBox.Location = new System.Drawing.Point(106, 33);
			_listComboBox.Name = "cmbExport";
			_listComboBox.Size = new System.Drawing.Size(191, 21);
			_listComboBox.TabIndex = 38;
			_listComboBox.SelectedIndexChanged += new System.EventHandler(ListComboBox_SelectedIndexChanged);
			_otherModeRadio.AutoSize = true;
			_otherModeRadio.Location = new System.Drawing.Point(33, 10);
			_otherModeRadio.Name = "optView";
			_otherModeRadio.Size = new System.Drawing.Size(210, 17);
			_otherModeRadio.TabIndex = 37;
			_otherModeRadio.TabStop = true;
			_otherModeRadio.Text = "View records as thematic MapBasic Table";
			_otherModeRadio.UseVisualStyleBackColor = true;
			_otherModeRadio.CheckedChanged += new System.EventHandler(DisplayModeRadio_CheckedChanged);
			_sixthOptionCheck.AutoSize = true;
			_sixthOptionCheck.Enabled = false;
			_sixthOptionCheck.Location = new System.Drawing.Point(79, 320);
			_sixthOptionCheck.Name = "chkPcStaff";
			_sixthOptionCheck.Size = new System.Drawing.Size(204, 17);
			_sixthOptionCheck.TabIndex = 36;
			_sixthOptionCheck.Text = "Calculate Staffing Attendance by Grid";
			_sixthOptionCheck.UseVisualStyleBackColor = true;
			_sixthOptionCheck.CheckedChanged += new System.EventHandler(SixthOptionCheck_CheckedChanged);
			_fifthOptionCheck.AutoSize = true;
			_fifthOptionCheck.Enabled = false;
			_fifthOptionCheck.Location = new System.Drawing.Point(79, 297);
			_fifthOptionCheck.Name = "chkAttendance";
			_fifthOptionCheck.Size = new System.Drawing.Size(204, 17);
			_fifthOptionCheck.TabIndex = 35;
			_fifthOptionCheck.Text = "Calculate Staffing Numbers by Grid";
			_fifthOptionCheck.UseVisualStyleBackColor = true;
			_fifthOptionCheck.CheckedChanged += new System.EventHandler(FifthOptionCheck_CheckedChanged);
			_firstOptionCheck.AutoSize = true;
			_firstOptionCheck.Location = new System.Drawing.Point(79, 170);
			_firstOptionCheck.Name = "chkShade";
			_firstOptionCheck.Size = new System.Drawing.Size(121, 17);
			_firstOptionCheck.TabIndex = 34;
			_firstOptionCheck.Text = "Shade Feature Fills";
			_firstOptionCheck.UseVisualStyleBackColor = true;
			_firstOptionCheck.CheckedChanged += new System.EventHandler(FirstOptionCheck_CheckedChanged);
			_secondOptionCheck.AutoSize = true;
			_secondOptionCheck.Location = new System.Drawing.Point(79, 147);
			_secondOptionCheck.Name = "chkAlpha";
			_secondOptionCheck.Size = new System.Drawing.Size(89, 17);
			_secondOptionCheck.TabIndex = 33;
			_secondOptionCheck.Text = "Transparent";
			_secondOptionCheck.UseVisualStyleBackColor = true;
			_secondOptionCheck.CheckedChanged += new System.EventHandler(SecondOptionCheck_CheckedChanged);
			_thirdOptionCheck.AutoSize = true;
			_thirdOptionCheck.Location = new System.Drawing.Point(79, 124);
			_thirdOptionCheck.Name = "chkBorders";
			_thirdOptionCheck.Size = new System.Drawing.Size(59, 17);
			_thirdOptionCheck.TabIndex = 32;
			_thirdOptionCheck.Text = "Outline";
			_thirdOptionCheck.UseVisualStyleBackColor = true;
			_thirdOptionCheck.CheckedChanged += new System.EventHandler(ThirdOptionCheck_CheckedChanged);
			_fourthOptionCheck.AutoSize = true;
			_fourthOptionCheck.Location = new System.Drawing.Point(79, 101);
			_fourthOptionCheck.Name = "chkBorderColowochk";
			_fourthOptionCheck.Size = new System.Drawing.Size(62, 17);
			_fourthOptionCheck.TabIndex = 31;
			_fourthOptionCheck.Text = "Colour";
			_fourthOptionCheck.UseVisualStyleBackColor = true;
			_fourthOptionCheck.CheckedChanged += new System.EventHandler(FourthOptionCheck_CheckedChanged);
			optionsLabel.AutoSize = true;
			optionsLabel.Location = new System.Drawing.Point(55, 83);
			optionsLabel.Name = "Label2";
			optionsLabel.Size = new System.Drawing.Size(192, 13);
			optionsLabel.TabIndex = 30;
			optionsLabel.Text = "Apply thematic colours to Feature Fill";
			_openCompareButton.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			_openCompareButton.Location = new System.Drawing.Point(13, 531);
			_openCompareButton.Name = "btnCompare";
			_openCompareButton.Size = new System.Drawing.Size(72, 26);
			_openCompareButton.TabIndex = 31;
			_openCompareButton.Text = "Compare";
			_openCompareButton.UseVisualStyleBackColor = true;
			_openCompareButton.Click += new System.EventHandler(OpenCompareButton_Click);
			colourWarningLabel.AutoSize = true;
			colourWarningLabel.ForeColor = System.Drawing.Color.Blue;
			colourWarningLabel.Location = new System.Drawing.Point(237, 43);
			colourWarningLabel.Name = "lblBatchname";
			colourWarningLabel.Size = new System.Drawing.Size(83, 13);
			colourWarningLabel.TabIndex = 32;
			colourWarningLabel.Text = "{BatchName}";
			colourWarningLabel.Visible = false;
			_toggleCheck.AutoSize = true;
			_toggleCheck.Enabled = false;
			_toggleCheck.Location = new System.Drawing.Point(68, 64);
			_toggleCheck.Name = "chkBatchName";
			_toggleCheck.Size = new System.Drawing.Size(160, 17);
			_toggleCheck.TabIndex = 33;
			_toggleCheck.Text = "Batch Tag for Grouped Records:";
			_toggleCheck.UseVisualStyleBackColor = true;
			_toggleCheck.CheckedChanged += new System.EventHandler(ToggleCheck_CheckedChanged);
			_valueTextBox.Enabled = false;
			_valueTextBox.Location = new System.Drawing.Point(232, 62);
			_valueTextBox.Name = "txtBatchName";
			_valueTextBox.Size = new System.Drawing.Size(25, 20);
			_valueTextBox.TabIndex = 34;
			_valueTextBox.Leave += new System.EventHandler(ValueTextBox_Leave);
			valueUnitLabel.AutoSize = true;
			valueUnitLabel.Enabled = false;
			valueUnitLabel.Location = new System.Drawing.Point(263, 65);
			valueUnitLabel.Name = "Label8";
			valueUnitLabel.Size = new System.Drawing.Size(33, 13);
			valueUnitLabel.TabIndex = 35;
			valueUnitLabel.Text = "_Area";
			AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			ClientSize = new System.Drawing.Size(378, 569);
			ControlBox = false;
			Controls.Add(valueUnitLabel);
			Controls.Add(_valueTextBox);
			Controls.Add(_toggleCheck);
			Controls.Add(colourWarningLabel);
			Controls.Add(_openCompareButton);
			Controls.Add(optionsPanel);
			Controls.Add(_excludeRadio);
			Controls.Add(_includeRadio);
			Controls.Add(_noFilterRadio);
			Controls.Add(_confirmButton);
			Controls.Add(titleLabel);
			Controls.Add(_selectionComboBox);
			Controls.Add(_closeButton);
			Icon = ((System.Drawing.Icon)(componentResourceManager.GetObject("$this.Icon")));
			Name = "frmAttendance";
			RightToLeftLayout = true;
			Text = "Aggregate Data Options";
			Load += new System.EventHandler(frmAttendance_Load);
			optionsPanel.ResumeLayout(false);
			optionsPanel.PerformLayout();
			countPanel.ResumeLayout(false);
			countPanel.PerformLayout();
			((System.ComponentModel.ISupportInitialize)_countUpDown).EndInit();
			ResumeLayout(false);
			PerformLayout();
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.Button CloseButton()
		{
			return _closeButton;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void CloseButton(System.Windows.Forms.Button value)
		{
			if (_closeButton != null)
			{
				_closeButton.Click -= new System.EventHandler(CloseButton_Click);
			}
			_closeButton = value;
			if (_closeButton != null)
			{
				_closeButton.Click += new System.EventHandler(CloseButton_Click);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.Button ConfirmButton()
		{
			return _confirmButton;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void ConfirmButton(System.Windows.Forms.Button value)
		{
			if (_confirmButton != null)
			{
				_confirmButton.Click -= new System.EventHandler(ConfirmButton_Click);
			}
			_confirmButton = value;
			if (_confirmButton != null)
			{
				_confirmButton.Click += new System.EventHandler(ConfirmButton_Click);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.ComboBox SelectionComboBox()
		{
			return _selectionComboBox;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SelectionComboBox(System.Windows.Forms.ComboBox value)
		{
			if (_selectionComboBox != null)
			{
				_selectionComboBox.SelectedIndexChanged -= new System.EventHandler(SelectionComboBox_SelectedIndexChanged);
			}
			_selectionComboBox = value;
			if (_selectionComboBox != null)
			{
				_selectionComboBox.SelectedIndexChanged += new System.EventHandler(SelectionComboBox_SelectedIndexChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.RadioButton NoFilterRadio()
		{
			return _noFilterRadio;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void NoFilterRadio(System.Windows.Forms.RadioButton value)
		{
			if (_noFilterRadio != null)
			{
				_noFilterRadio.CheckedChanged -= new System.EventHandler(ModeRadio_CheckedChanged);
			}
			_noFilterRadio = value;
			if (_noFilterRadio != null)
			{
				_noFilterRadio.CheckedChanged += new System.EventHandler(ModeRadio_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.RadioButton IncludeRadio()
		{
			return _includeRadio;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void IncludeRadio(System.Windows.Forms.RadioButton value)
		{
			if (_includeRadio != null)
			{
				_includeRadio.CheckedChanged -= new System.EventHandler(ModeRadio_CheckedChanged);
			}
			_includeRadio = value;
			if (_includeRadio != null)
			{
				_includeRadio.CheckedChanged += new System.EventHandler(ModeRadio_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.RadioButton ExcludeRadio()
		{
			return _excludeRadio;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void ExcludeRadio(System.Windows.Forms.RadioButton value)
		{
			if (_excludeRadio != null)
			{
				_excludeRadio.CheckedChanged -= new System.EventHandler(ModeRadio_CheckedChanged);
			}
			_excludeRadio = value;
			if (_excludeRadio != null)
			{
				_excludeRadio.CheckedChanged += new System.EventHandler(ModeRadio_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.CheckBox RestrictCheck()
		{
			return _restrictCheck;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void RestrictCheck(System.Windows.Forms.CheckBox value)
		{
			if (_restrictCheck != null)
			{
				_restrictCheck.CheckedChanged -= new System.EventHandler(RestrictCheck_CheckedChanged);
			}
			_restrictCheck = value;
			if (_restrictCheck != null)
			{
				_restrictCheck.CheckedChanged += new System.EventHandler(RestrictCheck_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.CheckBox FirstOptionCheck()
		{
			return _firstOptionCheck;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void FirstOptionCheck(System.Windows.Forms.CheckBox value)
		{
			if (_firstOptionCheck != null)
			{
				_firstOptionCheck.CheckedChanged -= new System.EventHandler(FirstOptionCheck_CheckedChanged);
			}
			_firstOptionCheck = value;
			if (_firstOptionCheck != null)
			{
				_firstOptionCheck.CheckedChanged += new System.EventHandler(FirstOptionCheck_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.CheckBox SecondOptionCheck()
		{
			return _secondOptionCheck;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SecondOptionCheck(System.Windows.Forms.CheckBox value)
		{
			if (_secondOptionCheck != null)
			{
				_secondOptionCheck.CheckedChanged -= new System.EventHandler(SecondOptionCheck_CheckedChanged);
			}
			_secondOptionCheck = value;
			if (_secondOptionCheck != null)
			{
				_secondOptionCheck.CheckedChanged += new System.EventHandler(SecondOptionCheck_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.CheckBox ThirdOptionCheck()
		{
			return _thirdOptionCheck;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void ThirdOptionCheck(System.Windows.Forms.CheckBox value)
		{
			if (_thirdOptionCheck != null)
			{
				_thirdOptionCheck.CheckedChanged -= new System.EventHandler(ThirdOptionCheck_CheckedChanged);
			}
			_thirdOptionCheck = value;
			if (_thirdOptionCheck != null)
			{
				_thirdOptionCheck.CheckedChanged += new System.EventHandler(ThirdOptionCheck_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.CheckBox FourthOptionCheck()
		{
			return _fourthOptionCheck;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void FourthOptionCheck(System.Windows.Forms.CheckBox value)
		{
			if (_fourthOptionCheck != null)
			{
				_fourthOptionCheck.CheckedChanged -= new System.EventHandler(FourthOptionCheck_CheckedChanged);
			}
			_fourthOptionCheck = value;
			if (_fourthOptionCheck != null)
			{
				_fourthOptionCheck.CheckedChanged += new System.EventHandler(FourthOptionCheck_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.CheckBox FifthOptionCheck()
		{
			return _fifthOptionCheck;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void FifthOptionCheck(System.Windows.Forms.CheckBox value)
		{
			if (_fifthOptionCheck != null)
			{
				_fifthOptionCheck.CheckedChanged -= new System.EventHandler(FifthOptionCheck_CheckedChanged);
			}
			_fifthOptionCheck = value;
			if (_fifthOptionCheck != null)
			{
				_fifthOptionCheck.CheckedChanged += new System.EventHandler(FifthOptionCheck_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.CheckBox SixthOptionCheck()
		{
			return _sixthOptionCheck;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SixthOptionCheck(System.Windows.Forms.CheckBox value)
		{
			if (_sixthOptionCheck != null)
			{
				_sixthOptionCheck.CheckedChanged -= new System.EventHandler(SixthOptionCheck_CheckedChanged);
			}
			_sixthOptionCheck = value;
			if (_sixthOptionCheck != null)
			{
				_sixthOptionCheck.CheckedChanged += new System.EventHandler(SixthOptionCheck_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.Button OpenCompareButton()
		{
			return _openCompareButton;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void OpenCompareButton(System.Windows.Forms.Button value)
		{
			if (_openCompareButton != null)
			{
				_openCompareButton.Click -= new System.EventHandler(OpenCompareButton_Click);
			}
			_openCompareButton = value;
			if (_openCompareButton != null)
			{
				_openCompareButton.Click += new System.EventHandler(OpenCompareButton_Click);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.RadioButton AllModeRadio()
		{
			return _allModeRadio;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void AllModeRadio(System.Windows.Forms.RadioButton value)
		{
			if (_allModeRadio != null)
			{
				_allModeRadio.CheckedChanged -= new System.EventHandler(DisplayModeRadio_CheckedChanged);
			}
			_allModeRadio = value;
			if (_allModeRadio != null)
			{
				_allModeRadio.CheckedChanged += new System.EventHandler(DisplayModeRadio_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.ComboBox ListComboBox()
		{
			return _listComboBox;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void ListComboBox(System.Windows.Forms.ComboBox value)
		{
			if (_listComboBox != null)
			{
				_listComboBox.SelectedIndexChanged -= new System.EventHandler(ListComboBox_SelectedIndexChanged);
			}
			_listComboBox = value;
			if (_listComboBox != null)
			{
				_listComboBox.SelectedIndexChanged += new System.EventHandler(ListComboBox_SelectedIndexChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.RadioButton OtherModeRadio()
		{
			return _otherModeRadio;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void OtherModeRadio(System.Windows.Forms.RadioButton value)
		{
			if (_otherModeRadio != null)
			{
				_otherModeRadio.CheckedChanged -= new System.EventHandler(DisplayModeRadio_CheckedChanged);
			}
			_otherModeRadio = value;
			if (_otherModeRadio != null)
			{
				_otherModeRadio.CheckedChanged += new System.EventHandler(DisplayModeRadio_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.CheckBox ToggleCheck()
		{
			return _toggleCheck;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void ToggleCheck(System.Windows.Forms.CheckBox value)
		{
			if (_toggleCheck != null)
			{
				_toggleCheck.CheckedChanged -= new System.EventHandler(ToggleCheck_CheckedChanged);
			}
			_toggleCheck = value;
			if (_toggleCheck != null)
			{
				_toggleCheck.CheckedChanged += new System.EventHandler(ToggleCheck_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.TextBox ValueTextBox()
		{
			return _valueTextBox;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void ValueTextBox(System.Windows.Forms.TextBox value)
		{
			if (_valueTextBox != null)
			{
				_valueTextBox.Leave -= new System.EventHandler(ValueTextBox_Leave);
			}
			_valueTextBox = value;
			if (_valueTextBox != null)
			{
				_valueTextBox.Leave += new System.EventHandler(ValueTextBox_Leave);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.ComboBox OverlayComboBox()
		{
			return _overlayComboBox;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void OverlayComboBox(System.Windows.Forms.ComboBox value)
		{
			if (_overlayComboBox != null)
			{
				_overlayComboBox.SelectedIndexChanged -= new System.EventHandler(OverlayComboBox_SelectedIndexChanged);
			}
			_overlayComboBox = value;
			if (_overlayComboBox != null)
			{
				_overlayComboBox.SelectedIndexChanged += new System.EventHandler(OverlayComboBox_SelectedIndexChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.Button PickOverlayButton()
		{
			return _pickOverlayButton;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void PickOverlayButton(System.Windows.Forms.Button value)
		{
			if (_pickOverlayButton != null)
			{
				_pickOverlayButton.Click -= new System.EventHandler(PickOverlayButton_Click);
			}
			_pickOverlayButton = value;
			if (_pickOverlayButton != null)
			{
				_pickOverlayButton.Click += new System.EventHandler(PickOverlayButton_Click);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.CheckBox LimitCheck()
		{
			return _limitCheck;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void LimitCheck(System.Windows.Forms.CheckBox value)
		{
			if (_limitCheck != null)
			{
				_limitCheck.CheckedChanged -= new System.EventHandler(LimitCheck_CheckedChanged);
			}
			_limitCheck = value;
			if (_limitCheck != null)
			{
				_limitCheck.CheckedChanged += new System.EventHandler(LimitCheck_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.CheckBox CheckPrimary()
		{
			return _checkPrimary;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void CheckPrimary(System.Windows.Forms.CheckBox value)
		{
			if (_checkPrimary != null)
			{
				_checkPrimary.CheckedChanged -= new System.EventHandler(CheckPrimary_CheckedChanged);
			}
			_checkPrimary = value;
			if (_checkPrimary != null)
			{
				_checkPrimary.CheckedChanged += new System.EventHandler(CheckPrimary_CheckedChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.ComboBox CountComboBox()
		{
			return _countComboBox;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void CountComboBox(System.Windows.Forms.ComboBox value)
		{
			if (_countComboBox != null)
			{
				_countComboBox.SelectedIndexChanged -= new System.EventHandler(CountComboBox_SelectedIndexChanged);
			}
			_countComboBox = value;
			if (_countComboBox != null)
			{
				_countComboBox.SelectedIndexChanged += new System.EventHandler(CountComboBox_SelectedIndexChanged);
			}
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal System.Windows.Forms.NumericUpDown CountUpDown()
		{
			return _countUpDown;
		}
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void CountUpDown(System.Windows.Forms.NumericUpDown value)
		{
			if (_countUpDown != null)
			{
				_countUpDown.ValueChanged -= new System.EventHandler(CountUpDown_ValueChanged);
			}
			_countUpDown = value;
			if (_countUpDown != null)
			{
				_countUpDown.ValueChanged += new System.EventHandler(CountUpDown_ValueChanged);
			}
		}
	}
}
