/*
 * Drives a settings dialog for unit utilisation exports. When the window opens it checks the
 * database connection, then reads each stored option from the desktop profile through
 * DesktopBridge.GetProfileString and loads it into its control. Each change handler writes its
 * option back with SetProfileString as soon as the user alters it, so the profile, not the form,
 * carries the state from one opening to the next. The shared ModellerUtilities.ExportMode sets the
 * caption and picks which profile key supplies the output directory. In WAE mode the dialog builds
 * a workbook on its own as soon as it opens, then closes.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Windows.Forms;
using System.Globalization;
using System.Text.RegularExpressions;
using Talbenor.SIS.GisLink.Library;

namespace WorkloadModeller
{
	public partial class frmUnitUtilisation : Form
	{
		//************
		//*          *
		//* Fields   *
		//*          *
		//************

		private Desktop gisDesktop;
		/// <summary>
		/// Container used by the designer setup; InitializeComponent creates the control fields
		/// below before the constructor renames them.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button ConfirmButton;
		internal System.Windows.Forms.Label ModeLabel;
		private System.Windows.Forms.ComboBox IntervalComboBox;
		internal System.Windows.Forms.SaveFileDialog SaveDialog;
		internal System.Windows.Forms.Label CaptionLabel;
		private System.Windows.Forms.ComboBox PeriodCombo;
		private System.Windows.Forms.RadioButton OptionOneRadio;
		private System.Windows.Forms.RadioButton OptionTwoRadio;
		internal System.Windows.Forms.Label ScaleLabel;
		private System.Windows.Forms.TextBox ValueTextBox;
		private System.Windows.Forms.Button CancelButton;
		private System.Windows.Forms.CheckBox IncludeCheck;
		private System.Windows.Forms.RadioButton ExportRadio;
		private System.Windows.Forms.RadioButton OptionFourRadio;
		internal System.Windows.Forms.Panel OptionsPanel;
		internal System.Windows.Forms.Label PanelLabel;
		private System.Windows.Forms.Button BrowseButton;
		private System.Windows.Forms.CheckBox PanelCheckBox;
		internal System.Windows.Forms.Label FilePathLabel;
		private System.Windows.Forms.RadioButton AllUnitsRadio;
		/// <summary>
		/// Shows the stored start time when the profile has one; otherwise it keeps the value it
		/// was created with.
		/// </summary>
		private System.Windows.Forms.DateTimePicker DatePicker;
		private System.Windows.Forms.CheckBox HeaderCheck;
		internal System.Windows.Forms.ToolTip HelpTips;

		
		//****************
		//*              *
		//*  Constructor *
		//*              *
		//****************

		public frmUnitUtilisation(Desktop sisDesktop)
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();

			//Save the desktop to a local variable for use in the functions
			gisDesktop = sisDesktop;
			
			//Explicitly force names on controls
			ConfirmButton.Name = EmbeddedStringLoader.GetString(942369683);
			// Names are assigned after InitializeComponent, so these loaded strings replace the
			// designer names, and any lookup of a control by name sees them.
			ValueTextBox.Name = EmbeddedStringLoader.GetString(942390819);
			OptionOneRadio.Name = EmbeddedStringLoader.GetString(942390841);
			OptionTwoRadio.Name = EmbeddedStringLoader.GetString(942391253);
			PeriodCombo.Name = EmbeddedStringLoader.GetString(942371574);
			IntervalComboBox.Name = EmbeddedStringLoader.GetString(942391266);
			IncludeCheck.Name = EmbeddedStringLoader.GetString(942391294);
			CancelButton.Name = EmbeddedStringLoader.GetString(942368295);
			ExportRadio.Name = EmbeddedStringLoader.GetString(942391184);
			OptionFourRadio.Name = EmbeddedStringLoader.GetString(942391223);
			PanelCheckBox.Name = EmbeddedStringLoader.GetString(942391126);
			BrowseButton.Name = EmbeddedStringLoader.GetString(942394214);
			AllUnitsRadio.Name = EmbeddedStringLoader.GetString(942391150);
			DatePicker.Name = EmbeddedStringLoader.GetString(942391040);
			HeaderCheck.Name = EmbeddedStringLoader.GetString(942391077);
		}

		//*********************
		//*                   *
		//*  Event Listeners  *
		//*                   *
		//*********************

		///<summary>
		///function which runs when the Export Unit Utilisation Window is opened
		///</summary>
		private void fmrUnitUtilisation_OnOpen(object sender, EventArgs e)
		{
			//Check connection to the workload modeller database
			if (!ModellerUtilities.EnsureConnected(gisDesktop, true))
			{
				// Without a connection none of the profile-backed controls are filled, so the form
				// closes and the handler returns at once.
				Close();
				return;
			}

			// Stays empty for any ExportMode not matched below, and PopulateTableCombo then
			// receives an empty directory.
			string strOutputDirectory = string.Empty;
			// Export and None read the output directory from one profile key, while FTT and WAE
			// read it from another.
			if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.Export)
			{
				GetExportButton().Text = EmbeddedStringLoader.GetString(942368518);
				Text = EmbeddedStringLoader.GetString(942391096);

				strOutputDirectory =  DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942371734), string.Empty);
				
				// Cancel is disabled here and in the FTT/WAE branch, so of these modes only None
				// leaves it enabled.
				GetCancelButton().Enabled = false;
			}
			else if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.FTT | ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.WAE)
			{
				GetExportButton().Text = EmbeddedStringLoader.GetString(942368518);
				Text = EmbeddedStringLoader.GetString(942387428);
				strOutputDirectory = DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942361706), string.Empty);

				// The label holds the stored log file path, and the WAE block further down reads
				// it back to decide whether to continue.
				FilePathLabel.Text = DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942361639), string.Empty);
				GetCancelButton().Enabled = false;
			}
			else if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.None)
			{
				strOutputDirectory = DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942371734), string.Empty);
			}

			//Set the export recipient
			string strExportRecipient = DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355057), EmbeddedStringLoader.GetString(942354993)).ToUpper();
			// The recipient default is the same string as the first comparison, so a missing
			// profile entry selects the third option radio. A value matching none of the three
			// leaves every recipient radio as the designer set it.
			if (String.Compare(strExportRecipient, EmbeddedStringLoader.GetString(942354993), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				GetOptionThreeRadio().Checked = true;
			}
			else if (String.Compare(strExportRecipient, EmbeddedStringLoader.GetString(942387329), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				GetOptionFourRadio().Checked = true;
			}
			else if (String.Compare(strExportRecipient, EmbeddedStringLoader.GetString(942387351), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				GetOptionFiveRadio().Checked = true;
			}

			//Read the export weighting
			string strExportWeighting = DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355399), EmbeddedStringLoader.GetString(942355335))??string.Empty;
			// Each weighting string maps to a fixed combo position, so the item order in
			// IntervalComboBox must match this chain and the prefix chain in
			// OnUnitSelectionChanged. For example, the value that OnUnitSelectionChanged stores
			// for its sixth prefix selects index 5 here.
			if (String.Compare(strExportWeighting, EmbeddedStringLoader.GetString(942361672), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				GetIntervalComboBox().SelectedIndex = 0;
			}
			else if (String.Compare(strExportWeighting, EmbeddedStringLoader.GetString(942346020), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				GetIntervalComboBox().SelectedIndex = 1;
			}
			else if (String.Compare(strExportWeighting, EmbeddedStringLoader.GetString(942342348), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				GetIntervalComboBox().SelectedIndex = 2;
			}
			else if (String.Compare(strExportWeighting, EmbeddedStringLoader.GetString(942342385), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				GetIntervalComboBox().SelectedIndex = 3;
			}
			else if (String.Compare(strExportWeighting, EmbeddedStringLoader.GetString(942342310), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				GetIntervalComboBox().SelectedIndex = 4;
			}
			else if (String.Compare(strExportWeighting, EmbeddedStringLoader.GetString(942342264), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				GetIntervalComboBox().SelectedIndex = 5;
			}
			else if (String.Compare(strExportWeighting, EmbeddedStringLoader.GetString(942355335), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				GetIntervalComboBox().SelectedIndex = 6;
			}
			else
			{
				// An unrecognised stored value falls back to index 6, the same position the
				// default weighting selects.
				GetIntervalComboBox().SelectedIndex = 6;
			}

			//Read the WO labelling parameter
			if (String.Compare(DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355336), EmbeddedStringLoader.GetString(942355285)).ToUpper(), EmbeddedStringLoader.GetString(942387366), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				// Only a case-insensitive match selects the second option; any other stored text,
				// the default included, selects the first. OnExportModeChanged writes this key
				// back.
				GetOptionTwoRadio().Checked = true;
			}
			else
			{
				GetOptionOneRadio().Checked = true;
			}

			//Fill the unit list and select the stored entry
			ModellerUtilities.PopulateTableCombo(gisDesktop, GetUnitComboBox(), strOutputDirectory);
			
			//Output days
			GetValueTextBox().Text = InputValidator.NormalizeNumeric(DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355300), EmbeddedStringLoader.GetString(942361735)), true, false);

			// Each stored flag is compared with one loaded value, so any other text, the default
			// included, leaves the box unchecked.
			GetPanelCheckBox().Checked = String.Compare(DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355237), EmbeddedStringLoader.GetString(942360668)).ToUpper(), EmbeddedStringLoader.GetString(942358550), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;

			//Selected Units Only
			GetShowOptionCheckBox().Checked = String.Compare(DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355687), EmbeddedStringLoader.GetString(942360668)).ToUpper(), EmbeddedStringLoader.GetString(942358550), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;

			//Start Time
			string strStartTime = DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355623), string.Empty);
			// An empty entry leaves the picker at its current value; a stored entry is reformatted
			// by FormatAccessDate before Convert.ToDateTime parses it.
			if (!string.IsNullOrEmpty(strStartTime))
			{
				GetDatePicker().Value = Convert.ToDateTime(ModellerUtilities.FormatAccessDate(strStartTime));
			}
			// The long format is applied whether or not a stored date was loaded.
			GetDatePicker().Format = DateTimePickerFormat.Long;
			
			//Default start time or not
			GetHeaderCheck().Checked = String.Compare(DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355553), EmbeddedStringLoader.GetString(942360668)).ToUpper(), EmbeddedStringLoader.GetString(942358550), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;

			//Member/staff export specific
			if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.WAE)
			{
				// With no log path, the alert is shown and the handler returns before Close, so
				// the dialog stays open and nothing is exported.
				if (string.IsNullOrEmpty(FilePathLabel.Text))
				{
					AppUtilities.ShowAlert(EmbeddedStringLoader.GetString(942381933), MessageBoxIcon.Exclamation);
					return;
				}

				// Becomes false only when an existing log cannot be deleted; then no workbook is
				// saved, but the window still closes.
				bool blnContinue = true;

				//Check if the export log file already exists and if it does, delete it.
				if (File.Exists(FilePathLabel.Text))
				{
					try
					{
						// Deleting the previous log means each WAE run writes to a fresh file at
						// the same path.
						File.Delete(FilePathLabel.Text);
					}
					catch (Exception ex)
					{
						AppUtilities.ShowAlert(ex.Message, MessageBoxIcon.Exclamation);
						blnContinue = false;
					}
				}

				if (blnContinue)
				{
					//Work out the name of the file that is required
					string strClassType = GetUnitComboBox().SelectedItem.ToString();
					string strStaffExportString=string.Empty;
					// One unit type gets a fixed class name and no staff string. Every other type
					// is prefixed, and the staff string is built from the already prefixed name.
					// So SaveWorkbook receives an empty second argument only in the first case.
					if (String.Compare(strClassType.ToUpper(), EmbeddedStringLoader.GetString(942362082), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
					{
						strClassType = EmbeddedStringLoader.GetString(942362110);
					}
					else
					{
						strClassType = EmbeddedStringLoader.GetString(942362020) + strClassType;
						strStaffExportString = EmbeddedStringLoader.GetString(942387381) + strClassType;
					}

					//Create the member/staff export
					SaveWorkbook(strClassType, strStaffExportString);
				}

				// Reached after either the save or a failed delete, so in WAE mode the dialog
				// closes itself once this work finishes.
				Close();
			}
		}

		///<summary>
		///Function which closes the window
		///</summary>
		private void OnCancelClick(object sender, EventArgs e)
		{
			// Closing writes nothing, because each setting was already stored by its own change
			// handler.
			Close();
		}

		
		///<summary>
		///Function which validates and stores the output days value
		///</summary>
		private void OnApplyValue(object sender, EventArgs e)
		{
			// Empty text counts as zero and is accepted, while text that fails to convert, or
			// converts to a negative number, is rejected. For example, "2.5" and "" are stored as
			// typed, and "-1" and "abc" both raise the message.
			double db1=0;
			bool blnValid=true;

			try
			{
				db1 = Convert.ToDouble(GetValueTextBox().Text);
			}
			catch
			{
				if (string.IsNullOrEmpty(GetValueTextBox().Text))
				{
					db1 = 0;
				}
				else
					blnValid = false;
			}

			if (blnValid)
			{
				// Zero passes this check; only values below zero are refused.
				if (db1 < 0)
				{
					blnValid = false;
				}
			}

			//Validate the input
			if (blnValid)
			{
				// The raw text is stored, not the parsed number, so NormalizeNumeric in OnOpen
				// reformats it on the next open.
				DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355300), GetValueTextBox().Text);
			}
			else
			{
				// On rejection the profile keeps its previous value, while the text box keeps the
				// invalid text.
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942387386), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
		}

		///<summary>
		///Function which sets the WO labelling parameter
		///</summary>
		private void OnExportModeChanged(object sender, EventArgs e)
		{
			// Starts from the same default OnOpen uses for this key, and is replaced only when the
			// first option is checked. So with the second option checked, the default is written.
			string strValue = EmbeddedStringLoader.GetString(942355285);

			if (GetOptionOneRadio().Checked)
			{
				strValue = EmbeddedStringLoader.GetString(942387302);
			}
			// Writes the current state every time the handler runs, whichever radio raised the
			// event.
			DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355336), strValue);
		}

		///<summary>
		///Function which sets the calendar period parameter
		///</summary>
		private void OnPreviewToggled(object sender, EventArgs e)
		{
			// Writes one of two loaded values. On the next open the box is checked only if the
			// stored text matches the value OnOpen compares against.
			if (GetPanelCheckBox().Checked)
			{
				DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355237), EmbeddedStringLoader.GetString(942360601));
			}
			else
			{
				DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355237), EmbeddedStringLoader.GetString(942360668));
			}
		}
		
		///<summary>
		///Function which handles the export weighting parameter
		///</summary>
		private void OnUnitSelectionChanged(object sender, EventArgs e)
		{
			string strWeighting = EmbeddedStringLoader.GetString(942355335);

			// Only the first four characters of the selected item are compared, so every item
			// needs at least four characters and a prefix that differs from the others.
			string strType = GetIntervalComboBox().SelectedItem.ToString().Substring(0,4).ToUpper();

			//Set the weighting
			if (String.Compare(strType, EmbeddedStringLoader.GetString(942387316), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				// Each prefix branch stores the weighting value that OnOpen maps back to the
				// matching combo index.
				strWeighting = EmbeddedStringLoader.GetString(942361672);
			}
			else if (String.Compare(strType, EmbeddedStringLoader.GetString(942387327), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				strWeighting = EmbeddedStringLoader.GetString(942346020);
			}
			else if (String.Compare(strType, EmbeddedStringLoader.GetString(942387202), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				strWeighting = EmbeddedStringLoader.GetString(942342348);
			}
			else if (String.Compare(strType, EmbeddedStringLoader.GetString(942387221), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				strWeighting = EmbeddedStringLoader.GetString(942342385);
			}
			else if (String.Compare(strType, EmbeddedStringLoader.GetString(942387224), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				strWeighting = EmbeddedStringLoader.GetString(942342310);
			}
			else if (String.Compare(strType, EmbeddedStringLoader.GetString(942387235), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				strWeighting = EmbeddedStringLoader.GetString(942342264);
			}
			else if (String.Compare(strType, EmbeddedStringLoader.GetString(942387254), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				strWeighting = EmbeddedStringLoader.GetString(942355335);
			}
			
			// When no prefix matches, the default weighting is stored, which OnOpen shows at index
			// 6.
			DesktopBridge.SetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942355399), strWeighting);
		}

		///
		/// <summary>
		/// Function which automatically generates an export log
		/// </summary>
		private string GetLogFileDefaultName(string AssignedToExportString)
		{
			// Takes a named group captured by the first pattern, applies two replacements and two
			// conditional removals, and substitutes a time-stamped name when the result is empty.
			string strString=String.Empty;

			Regex Regex = new Regex(EmbeddedStringLoader.GetString(942387257));
			Match m = Regex.Match(AssignedToExportString);
			// With no match the working text stays empty and falls through to the time-stamped
			// name.
			if (m.Success)
			{
				strString = m.Groups[EmbeddedStringLoader.GetString(942387673)].Value;
			}
			// Both replacements share one replacement text, so two different patterns end up in
			// the same form.
			strString = Regex.Replace(strString, EmbeddedStringLoader.GetString(942387692), EmbeddedStringLoader.GetString(942387701));
			strString = Regex.Replace(strString, EmbeddedStringLoader.GetString(942387709), EmbeddedStringLoader.GetString(942387701));
			
			// Each removal runs only when its test pattern matches, and the test pattern and the
			// removal pattern are loaded separately.
			if (Regex.IsMatch(strString, EmbeddedStringLoader.GetString(942387590)))
			{
				strString =  Regex.Replace(strString, EmbeddedStringLoader.GetString(942387595), "");
			}
			
			if (Regex.IsMatch(strString, EmbeddedStringLoader.GetString(942387613)))
			{
				strString =  Regex.Replace(strString, EmbeddedStringLoader.GetString(942387618), "");
			}
			
			if (string.IsNullOrEmpty(strString))
			{
				// Builds the name from a loaded prefix plus the current local time in a loaded
				// format, so two calls at different times give different names.
				strString = EmbeddedStringLoader.GetString(942387636) + DateTime.Now.ToString(EmbeddedStringLoader.GetString(942354119));
			}

			return strString;
		}
	}
}
