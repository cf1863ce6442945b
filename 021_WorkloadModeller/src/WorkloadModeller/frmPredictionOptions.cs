/*
 * A Windows Forms dialog loads prediction and output settings from the desktop profile when it
 * opens, lets the user edit them, and on OK checks the input, writes the values back through
 * DesktopBridge.SetProfileString, and then closes. Every profile key, marker value and caption
 * comes from EmbeddedStringLoader by numeric id. Yes/no settings are stored as one of two marker
 * strings, and on load a box is ticked only when the stored text equals the "on" marker, ignoring
 * case, kana type and width. CheckedChanged handlers enable or disable dependent controls. Getter
 * and setter pairs move event subscriptions when a control field is replaced.
 */
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.UserInterface;
using Talbenor.WorkloadModeller.Utilities;
using System;
using System.Globalization;
using System.Windows.Forms;
using Desktop = Talbenor.SIS.GisLink.Library.Desktop;

namespace WorkloadModeller
{
	/// <summary>
	/// The dialog keeps no settings state of its own: the controls are filled from the profile on
	/// Load and read back on OK, and the profile is the only store between uses.
	/// </summary>
	public class frmPredictionOptions : Form
	{
		/// <summary>
		/// The desktop handle passed to every DesktopBridge call and to each Loader; it is assigned
		/// after InitializeComponent, so designer code must not depend on it.
		/// </summary>
		private Desktop desktop;

		private System.ComponentModel.IContainer components;

		private Button OkButton;

		internal GroupBox PredictionGroup;

		private RadioButton NoneRadio;

		internal Label ValueLabel;

		internal Label ProfileLabel;

		internal ComboBox ValueCombo;

		private ComboBox ProfileCombo;

		private RadioButton ListRadio;

		internal Label MinLabel;

		internal TextBox MinTextBox;

		internal ToolTip ToolTip;

		/// <summary>
		/// Placeholder text put first in ListCombo; choosing it on OK stores an empty list name,
		/// and an empty stored name selects it again on the next load, so it never reaches the
		/// profile itself.
		/// </summary>
		private string selectionSetText = EmbeddedStringLoader.GetString(942362318);

		private CheckBox MinCheck;

		private CheckBox MaxCheck;

		internal Label MaxLabel;

		internal TextBox MaxTextBox;

		internal CheckBox FirstOptionCheck;

		internal ComboBox ListCombo;

		internal Label ListLabel;

		internal CheckBox ThirdOptionCheck;

		internal CheckBox SecondOptionCheck;

		private Button BrowseButton;

		internal TextBox DatabaseTextBox;

		private RadioButton DatabaseRadio;

		internal OpenFileDialog OpenFileDialog;

		internal GroupBox SecondaryGroup;

		private CheckBox SecondaryCheck;

		internal TextBox secondaryTextBox;

		private CheckBox SecondaryValueCheck;

		internal Label SecondaryLabel;

		internal Label FileLabel;

		internal Button FileBrowseButton;

		internal TextBox FileTextBox;

		internal CheckBox FileCheck;

		/// <summary>
		/// Builds the controls, keeps the desktop handle, then gives ten controls new Name values
		/// that replace the ones set in InitializeComponent.
		/// </summary>
		public frmPredictionOptions(Desktop sisDesktop)
		{
            InitializeComponent();
            desktop = sisDesktop;
            OkButton.Name = EmbeddedStringLoader.GetString(942369683);
            BrowseButton.Name = EmbeddedStringLoader.GetString(942377706);
            DatabaseRadio.Name = EmbeddedStringLoader.GetString(942377722);
            ListRadio.Name = EmbeddedStringLoader.GetString(942377617);
            ProfileCombo.Name = EmbeddedStringLoader.GetString(942377640);
            NoneRadio.Name = EmbeddedStringLoader.GetString(942377657);
            MinCheck.Name = EmbeddedStringLoader.GetString(942377559);
            MaxCheck.Name = EmbeddedStringLoader.GetString(942377575);
            SecondaryValueCheck.Name = EmbeddedStringLoader.GetString(942377592);
            SecondaryCheck.Name = EmbeddedStringLoader.GetString(942377494);
        }

        /// <summary>
        /// Restores every control from the profile; the order matters because the value list
        /// depends on the profile list being filled and selected first, and enable states depend on
        /// the checks being set.
        /// </summary>
        private void FormLoadEventHandler(object sender, EventArgs e)
		{
			// A missing key defaults to the "off" marker, so the box stays unticked; ticking it
			// here raises chkDateTime_CheckedChanged, which enables the inner check and the text
			// box.
			GetSecondaryCheck().Checked = string.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358824), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
			GetSecondaryValueCheck().Checked = string.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942359278), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
			secondaryTextBox.Text = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942359201), string.Empty);
			// Fills ProfileCombo and selects the saved name before the next line uses
			// ProfileCombo.Text to find the list index for ValueCombo.
			CboDiaLoadLabel();
			DesktopBridge.FillOverlayComboBox(desktop, ValueCombo, DesktopBridge.FindListItemIndex(desktop, GetProfileCombo().Text, false), true, string.Empty);
			string savedValue = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362235), string.Empty);
			// The saved value is restored only if the freshly filled ValueCombo contains it;
			// otherwise the text is left as the fill set it.
			if (!string.IsNullOrEmpty(savedValue) && ModellerUtilities.ComboContainsText(ValueCombo, savedValue))
			{
				ValueCombo.Text = savedValue;
			}
			DatabaseTextBox.Text = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362563), string.Empty);
			// Uses a plain == comparison and its own pair of marker ids, the same pair the OK
			// handler writes for this box.
			FileCheck.Checked = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362557), EmbeddedStringLoader.GetString(942362335)) == EmbeddedStringLoader.GetString(942377513);
			FileTextBox.Text = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362488), string.Empty);
			// The default is the same id the list mode is saved as, so a missing key selects
			// ListRadio; the null-coalesce keeps the comparisons below off null.
			string outputMode = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362339), EmbeddedStringLoader.GetString(942377532)) ?? string.Empty;
			// The checks run from first to last and stop at the first match; if the text matches
			// none of the three modes, no radio is checked. Each Checked assignment raises
			// Toggle_ResultOutput.
			if (string.Compare(outputMode, EmbeddedStringLoader.GetString(942362294), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				GetNoneRadio().Checked = true;
			}
			else
			{
				if (string.Compare(outputMode, EmbeddedStringLoader.GetString(942377532), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
				{
					GetListRadio().Checked = true;
				}
				else
				{
					if (string.Compare(outputMode, EmbeddedStringLoader.GetString(942362173), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
					{
						GetDatabaseRadio().Checked = true;
					}
				}
			}
			GetMinCheck().Checked = string.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358630), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
			GetMaxCheck().Checked = string.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358988), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
			FirstOptionCheck.Checked = string.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358975), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
			SecondOptionCheck.Checked = string.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358898), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
			// The two boxes go through NormalizeNumeric with different third flags, each with its
			// own default id, before they are displayed.
			MinTextBox.Text = InputValidator.NormalizeNumeric(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358552), EmbeddedStringLoader.GetString(942361541)), true, true);
			MaxTextBox.Text = InputValidator.NormalizeNumeric(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942359035), EmbeddedStringLoader.GetString(942358967)), true, false);
            // Fills ListCombo and its selection; this must run before the dialog is shown, because
            // OK reads ListCombo.Text.
            CboSheetLoadEventHandler();
			ThirdOptionCheck.Checked = string.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358690), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
			// CheckedChanged fires only on a change, so a box that stays unticked never triggers
			// its handler; this call brings the min and max fields into line with whatever the
			// checks hold now.
			ToggleFormControl();
		}

		#region Event Handlers
        /// <summary>
        /// Validates and saves in one pass: each failed check shows a message and returns with the
        /// dialog still open, but keys written before that check stay in the profile.
        /// </summary>
        private void btnPredictEventHandler(object sender, EventArgs e)
		{
			// The secondary number must parse as an int only when both secondary boxes are ticked;
			// for example "12" passes, while "1.5" or an empty box shows the warning.
			if (GetSecondaryCheck().Checked & GetSecondaryValueCheck().Checked && !int.TryParse(secondaryTextBox.Text, out int result))
			{
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942377935), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			// The profile name and value are saved whichever output radio is chosen.
			DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942362178), GetProfileCombo().Text);
			DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942362235), ValueCombo.Text);
			// The three radios share PredictionGroup, so at most one of these mode writes happens;
			// if none is checked, the stored mode is left unchanged.
			if (GetNoneRadio().Checked)
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942362339), EmbeddedStringLoader.GetString(942362294));
			}
			if (GetListRadio().Checked)
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942362339), EmbeddedStringLoader.GetString(942377532));
			}
			// The comparison ignores case, kana type and width, so any casing of the placeholder
			// is saved as an empty string.
			if (string.Compare(ListCombo.Text ?? string.Empty, selectionSetText ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358772), string.Empty);
			}
			else
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358772), ListCombo.Text);
			}
			if (GetDatabaseRadio().Checked)
			{
				// The database mode is stored before the path check, so it stays stored even when
				// the empty-path warning stops the save.
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942362339), EmbeddedStringLoader.GetString(942362173));
				// The path box is read-only; its text comes only from the profile on load or from
				// the browse button.
				if (string.IsNullOrEmpty(DatabaseTextBox.Text))
				{
					ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942377971), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return;
				}
				// With the file option ticked, a blank or whitespace-only path blocks the save
				// before the file flag is written.
				if (FileCheck.Checked)
				{
					if (string.IsNullOrWhiteSpace(FileTextBox.Text))
					{
						ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942377890), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
						return;
					}
					DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942362557), EmbeddedStringLoader.GetString(942377513));
				}
				else
				{
					DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942362557), EmbeddedStringLoader.GetString(942362335));
				}
			}
			// The minimum is checked whether or not MinCheck is ticked; Convert.ToInt32 rejects ""
			// and "3.5" with a FormatException, accepts "3", and uses the current culture.
			try
			{
				Convert.ToInt32(MinTextBox.Text);
			}
			catch
			{
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942377817), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358552), MinTextBox.Text);
			// The maximum only has to parse as a double in the current culture, so "2.5" passes
			// here although the minimum would reject it.
			try
			{
				Convert.ToDouble(MaxTextBox.Text);
			}
			catch
			{
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942377851), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942359035), MaxTextBox.Text);
			// Each tick box is saved as the "on" or "off" marker, the same pair that Load compares
			// against.
			if (GetMinCheck().Checked)
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358630), EmbeddedStringLoader.GetString(942360601));
			}
			else
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358630), EmbeddedStringLoader.GetString(942360668));
			}
			if (GetMaxCheck().Checked)
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358988), EmbeddedStringLoader.GetString(942360601));
			}
			else
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358988), EmbeddedStringLoader.GetString(942360668));
			}
			if (SecondOptionCheck.Checked)
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358898), EmbeddedStringLoader.GetString(942360601));
			}
			else
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358898), EmbeddedStringLoader.GetString(942360668));
			}
			if (FirstOptionCheck.Checked)
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358975), EmbeddedStringLoader.GetString(942360601));
			}
			else
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358975), EmbeddedStringLoader.GetString(942360668));
			}
			if (ThirdOptionCheck.Checked)
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358690), EmbeddedStringLoader.GetString(942360601));
			}
			else
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358690), EmbeddedStringLoader.GetString(942360668));
			}
			// The secondary text is saved only when its box is ticked; otherwise the previously
			// stored text is kept and shows again on the next load.
			if (GetSecondaryValueCheck().Checked)
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942359278), EmbeddedStringLoader.GetString(942360601));
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942359201), secondaryTextBox.Text);
			}
			else
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942359278), EmbeddedStringLoader.GetString(942360668));
			}
			if (GetSecondaryCheck().Checked)
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358824), EmbeddedStringLoader.GetString(942360601));
			}
			else
			{
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942358824), EmbeddedStringLoader.GetString(942360668));
			}
			// Reached only after every validation has passed, so this is the one place where a
			// save completes and the dialog closes.
			Close();
		}

		/// <summary>
		/// A new Loader is made on each click; when SelectDataBase returns true, the box is
		/// refreshed from the same key Load reads, so it shows whatever that key holds after the
		/// call.
		/// </summary>
		private void btnBrowseDb1EventHandler(object sender, EventArgs e)
		{
			if (new Loader(desktop, ClassWorkloadModeller.SettingsFolder, ModellerUtilities.LogWriter).SelectDataBase(DatabaseAction.SelectPrimary))
			{
				DatabaseTextBox.Text = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362563), string.Empty);
			}
		}

		/// <summary>
		/// Works like the primary browse button, but uses the secondary action and the key behind
		/// FileTextBox.
		/// </summary>
		private void btnBrowseDb2EventHandler(object sender, EventArgs e)
		{
			if (new Loader(desktop, ClassWorkloadModeller.SettingsFolder, ModellerUtilities.LogWriter).SelectDataBase(DatabaseAction.SelectSecondary))
			{
				FileTextBox.Text = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362488), string.Empty);
			}
		}

		/// <summary>
		/// The inner check, text box and label all follow the outer check here, whatever state the
		/// inner check is in.
		/// </summary>
		private void chkDateTime_CheckedChanged(object sender, EventArgs e)
		{
			GetSecondaryValueCheck().Enabled = GetSecondaryCheck().Checked;
			secondaryTextBox.Enabled = GetSecondaryCheck().Checked;
			SecondaryLabel.Enabled = GetSecondaryCheck().Checked;
		}

		/// <summary>
		/// Inside the secondary group, the text box and label follow the inner check.
		/// </summary>
		private void chkMonths_CheckedChanged(object sender, EventArgs e)
		{
			secondaryTextBox.Enabled = GetSecondaryValueCheck().Checked;
			SecondaryLabel.Enabled = GetSecondaryValueCheck().Checked;
		}

		private void MinCheck_CheckedChanged(object sender, EventArgs e)
		{
			MinLabel.Enabled = GetMinCheck().Checked;
			MinTextBox.Enabled = GetMinCheck().Checked;
		}

		private void MaxCheck_CheckedChanged(object sender, EventArgs e)
		{
            MaxTextBox.Enabled = GetMaxCheck().Checked;
            MaxLabel.Enabled = GetMaxCheck().Checked;
        }

		/// <summary>
		/// Shared by all three radios, so one switch runs it twice, once for the radio being
		/// cleared and once for the one being set; each run rebuilds every enable state from the
		/// current checks, so both runs give the same result.
		/// </summary>
		private void Toggle_ResultOutput(object sender, EventArgs e)
		{
			ListLabel.Enabled = GetListRadio().Checked;
			ListCombo.Enabled = GetListRadio().Checked;
			DatabaseTextBox.Enabled = GetDatabaseRadio().Checked;
			GetBrowseButton().Enabled = GetDatabaseRadio().Checked;
			ProfileLabel.Enabled = GetNoneRadio().Checked;
			ValueLabel.Enabled = GetNoneRadio().Checked;
			GetProfileCombo().Enabled = GetNoneRadio().Checked;
			ValueCombo.Enabled = GetNoneRadio().Checked;
		}

		/// <summary>
		/// Applies the min and max enable rules of MinCheck_CheckedChanged and
		/// MaxCheck_CheckedChanged together, for use when no change event has fired.
		/// </summary>
		private void ToggleFormControl()
		{
			MinLabel.Enabled = GetMinCheck().Checked;
			MinTextBox.Enabled = GetMinCheck().Checked;
			MaxTextBox.Enabled = GetMaxCheck().Checked;
			MaxLabel.Enabled = GetMaxCheck().Checked;
		}

		/// <summary>
		/// The file path box and its browse button are usable only while the file option is ticked.
		/// </summary>
		private void FileCheck_CheckedChanged(object sender, EventArgs e)
		{
			FileTextBox.Enabled = FileCheck.Checked;
			FileBrowseButton.Enabled = FileCheck.Checked;
			FileLabel.Enabled = FileCheck.Checked;
		}
		#endregion

		/// <summary>
		/// Reads the list count, then each name by index, adds every name to ProfileCombo and marks
		/// whether one matches the saved name, ignoring case. For example, a count of 3 reads
		/// indexes 0 to 2, and a count of 0 adds nothing. Items are not cleared first, so this runs
		/// once per load.
		/// </summary>
		private void CboDiaLoadLabel()
		{
			int itemCount = DesktopBridge.SafeGetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942372033));
			string savedName = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362178), string.Empty);
			bool found = false;
			int lastItem = itemCount - 1;
			for (int i = 0; i <= lastItem; i++)
			{
				string listName = DesktopBridge.SafeGetString(desktop, 5, i, EmbeddedStringLoader.GetString(942351397));
				GetProfileCombo().Items.Add(listName);
				if (string.Compare(listName ?? string.Empty, savedName ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
				{
					found = true;
				}
			}
			if (found)
			{
				// The saved name is applied only after a match is found, so an unknown saved name
				// leaves the combo text unchanged.
				GetProfileCombo().Text = savedName;
			}
		}

		/// <summary>
		/// A new profile selection refills ValueCombo for that list and clears its text, so a value
		/// from the earlier list never stays selected.
		/// </summary>
		private void cmdSelectBase_SelectedIndexChanged(object sender, EventArgs e)
		{
			DesktopBridge.FillOverlayComboBox(desktop, ValueCombo, DesktopBridge.FindListItemIndex(desktop, GetProfileCombo().Text, false), true, string.Empty);
			ValueCombo.Text = string.Empty;
		}

		/// <summary>
		/// Rebuilds ListCombo as the placeholder followed by the same list names that ProfileCombo
		/// gets; a non-empty saved name is set as the text without checking that the list contains
		/// it.
		/// </summary>
		private void CboSheetLoadEventHandler()
		{
			int itemCount = DesktopBridge.SafeGetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942372033));
			string savedList = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358772), string.Empty);
			ListCombo.Items.Clear();
			ListCombo.Items.Add(selectionSetText);
			int lastItem = itemCount - 1;
			for (int i = 0; i <= lastItem; i++)
			{
				string listName = DesktopBridge.SafeGetString(desktop, 5, i, EmbeddedStringLoader.GetString(942351397));
				ListCombo.Items.Add(listName);
			}
			if (string.IsNullOrEmpty(savedList))
			{
				ListCombo.Text = selectionSetText;
				return;
			}
			ListCombo.Text = savedList;
		}

		/// <summary>
		/// Disposes the designer container, which holds the ToolTip, and runs the base disposal in
		/// finally so it happens even if that throws.
		/// </summary>
		[System.Diagnostics.DebuggerNonUserCode]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && components != null)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		/// <summary>
		/// Designer layout: it creates and places the controls, wires every event handler, starts
		/// the path and secondary controls disabled, and turns off the control box, so the title
		/// bar shows no close button.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPredictionOptions));
			OkButton = new Button();
			PredictionGroup = new GroupBox();
			FileLabel = new Label();
			FileBrowseButton = new Button();
			FileTextBox = new TextBox();
			FileCheck = new CheckBox();
			BrowseButton = new Button();
			DatabaseTextBox = new TextBox();
			DatabaseRadio = new RadioButton();
			ThirdOptionCheck = new CheckBox();
			ListCombo = new ComboBox();
			ListLabel = new Label();
			ListRadio = new RadioButton();
			ValueCombo = new ComboBox();
			ProfileCombo = new ComboBox();
			ValueLabel = new Label();
			ProfileLabel = new Label();
			NoneRadio = new RadioButton();
			MinCheck = new CheckBox();
			MinLabel = new Label();
			MinTextBox = new TextBox();
			ToolTip = new ToolTip(components);
			MaxCheck = new CheckBox();
			MaxLabel = new Label();
			MaxTextBox = new TextBox();
			FirstOptionCheck = new CheckBox();
			SecondOptionCheck = new CheckBox();
			OpenFileDialog = new OpenFileDialog();
			SecondaryGroup = new GroupBox();
			SecondaryLabel = new Label();
			secondaryTextBox = new TextBox();
			SecondaryValueCheck = new CheckBox();
			SecondaryCheck = new CheckBox();
			PredictionGroup.SuspendLayout();
			SecondaryGroup.SuspendLayout();
			SuspendLayout();
			OkButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			OkButton.Location = new System.Drawing.Point(531, 383);
			OkButton.Name = EmbeddedStringLoader.GetString(942370682);
			OkButton.Size = new System.Drawing.Size(81, 26);
			OkButton.TabIndex = 15;
			OkButton.Text = EmbeddedStringLoader.GetString(942364379);
			OkButton.UseVisualStyleBackColor = true;
			OkButton.Click += new EventHandler(btnPredictEventHandler);
			PredictionGroup.Controls.Add(FileLabel);
			PredictionGroup.Controls.Add(FileBrowseButton);
			PredictionGroup.Controls.Add(FileTextBox);
			PredictionGroup.Controls.Add(FileCheck);
			PredictionGroup.Controls.Add(BrowseButton);
			PredictionGroup.Controls.Add(DatabaseTextBox);
			PredictionGroup.Controls.Add(DatabaseRadio);
			PredictionGroup.Controls.Add(ThirdOptionCheck);
			PredictionGroup.Controls.Add(ListCombo);
			PredictionGroup.Controls.Add(ListLabel);
			PredictionGroup.Controls.Add(ListRadio);
			PredictionGroup.Controls.Add(ValueCombo);
			PredictionGroup.Controls.Add(ProfileCombo);
			PredictionGroup.Controls.Add(ValueLabel);
			PredictionGroup.Controls.Add(ProfileLabel);
			PredictionGroup.Controls.Add(NoneRadio);
			PredictionGroup.Location = new System.Drawing.Point(12, 12);
			PredictionGroup.Name = EmbeddedStringLoader.GetString(942367808);
			PredictionGroup.Size = new System.Drawing.Size(600, 200);
			PredictionGroup.TabIndex = 3;
			PredictionGroup.TabStop = false;
			PredictionGroup.Text = EmbeddedStringLoader.GetString(942377782);
			FileLabel.AutoSize = true;
			FileLabel.Location = new System.Drawing.Point(52, 70);
			FileLabel.Name = EmbeddedStringLoader.GetString(942378209);
			FileLabel.Size = new System.Drawing.Size(505, 13);
			FileLabel.TabIndex = 22;
			FileLabel.Text = EmbeddedStringLoader.GetString(942378112);
			FileBrowseButton.Font = new System.Drawing.Font(EmbeddedStringLoader.GetString(942378101), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
			FileBrowseButton.Location = new System.Drawing.Point(563, 88);
			FileBrowseButton.Name = EmbeddedStringLoader.GetString(942377992);
			FileBrowseButton.Size = new System.Drawing.Size(31, 20);
			FileBrowseButton.TabIndex = 20;
			FileBrowseButton.TabStop = false;
			FileBrowseButton.Text = EmbeddedStringLoader.GetString(942373142);
			FileBrowseButton.UseVisualStyleBackColor = true;
			FileBrowseButton.Click += new EventHandler(btnBrowseDb2EventHandler);
			FileTextBox.Enabled = false;
			FileTextBox.Location = new System.Drawing.Point(195, 89);
			FileTextBox.Name = EmbeddedStringLoader.GetString(942378009);
			FileTextBox.ReadOnly = true;
			FileTextBox.Size = new System.Drawing.Size(362, 20);
			FileTextBox.TabIndex = 21;
			FileTextBox.TabStop = false;
			FileCheck.AutoSize = true;
			FileCheck.Location = new System.Drawing.Point(36, 50);
			FileCheck.Name = EmbeddedStringLoader.GetString(942378035);
			FileCheck.Size = new System.Drawing.Size(164, 17);
			FileCheck.TabIndex = 19;
			FileCheck.TabStop = false;
			FileCheck.Text = EmbeddedStringLoader.GetString(942378440);
			FileCheck.UseVisualStyleBackColor = true;
			FileCheck.CheckedChanged += new EventHandler(FileCheck_CheckedChanged);
			BrowseButton.Location = new System.Drawing.Point(563, 24);
			BrowseButton.Name = EmbeddedStringLoader.GetString(942378473);
			BrowseButton.Size = new System.Drawing.Size(31, 20);
			BrowseButton.TabIndex = 1;
			BrowseButton.Text = EmbeddedStringLoader.GetString(942373142);
			BrowseButton.UseVisualStyleBackColor = true;
			BrowseButton.Click += new EventHandler(btnBrowseDb1EventHandler);
			DatabaseTextBox.Enabled = false;
			DatabaseTextBox.Location = new System.Drawing.Point(195, 25);
			DatabaseTextBox.Name = EmbeddedStringLoader.GetString(942378490);
			DatabaseTextBox.ReadOnly = true;
			DatabaseTextBox.Size = new System.Drawing.Size(362, 20);
			DatabaseTextBox.TabIndex = 14;
			DatabaseRadio.AutoSize = true;
			DatabaseRadio.Location = new System.Drawing.Point(6, 26);
			DatabaseRadio.Name = EmbeddedStringLoader.GetString(942378387);
			DatabaseRadio.Size = new System.Drawing.Size(147, 17);
			DatabaseRadio.TabIndex = 0;
			DatabaseRadio.TabStop = true;
			DatabaseRadio.Text = EmbeddedStringLoader.GetString(942378411);
			DatabaseRadio.UseVisualStyleBackColor = true;
			DatabaseRadio.CheckedChanged += new EventHandler(Toggle_ResultOutput);
			ThirdOptionCheck.AutoSize = true;
			ThirdOptionCheck.Location = new System.Drawing.Point(6, 175);
			ThirdOptionCheck.Name = EmbeddedStringLoader.GetString(942378313);
			ThirdOptionCheck.Size = new System.Drawing.Size(220, 17);
			ThirdOptionCheck.TabIndex = 11;
			ThirdOptionCheck.Text = EmbeddedStringLoader.GetString(942378346);
			ThirdOptionCheck.UseVisualStyleBackColor = true;
			ListCombo.FormattingEnabled = true;
			ListCombo.Location = new System.Drawing.Point(195, 119);
			ListCombo.Name = EmbeddedStringLoader.GetString(942378265);
			ListCombo.Size = new System.Drawing.Size(173, 21);
			ListCombo.TabIndex = 3;
			ListLabel.AutoSize = true;
			ListLabel.Location = new System.Drawing.Point(128, 121);
			ListLabel.Name = EmbeddedStringLoader.GetString(942378291);
			ListLabel.Size = new System.Drawing.Size(62, 13);
			ListLabel.TabIndex = 13;
			ListLabel.Text = EmbeddedStringLoader.GetString(942378697);
			ListRadio.AutoSize = true;
			ListRadio.Location = new System.Drawing.Point(6, 120);
			ListRadio.Name = EmbeddedStringLoader.GetString(942378724);
			ListRadio.Size = new System.Drawing.Size(84, 17);
			ListRadio.TabIndex = 2;
			ListRadio.TabStop = true;
			ListRadio.Text = EmbeddedStringLoader.GetString(942378748);
			ListRadio.UseVisualStyleBackColor = true;
			ListRadio.CheckedChanged += new EventHandler(Toggle_ResultOutput);
			ValueCombo.FormattingEnabled = true;
			ValueCombo.Location = new System.Drawing.Point(452, 144);
			ValueCombo.Name = EmbeddedStringLoader.GetString(942378632);
			ValueCombo.Size = new System.Drawing.Size(105, 21);
			ValueCombo.TabIndex = 6;
			ProfileCombo.FormattingEnabled = true;
			ProfileCombo.Location = new System.Drawing.Point(195, 144);
			ProfileCombo.Name = EmbeddedStringLoader.GetString(942378651);
			ProfileCombo.Size = new System.Drawing.Size(173, 21);
			ProfileCombo.TabIndex = 5;
			ProfileCombo.SelectedIndexChanged += new EventHandler(cmdSelectBase_SelectedIndexChanged);
			ValueLabel.AutoSize = true;
			ValueLabel.Location = new System.Drawing.Point(381, 147);
			ValueLabel.Name = EmbeddedStringLoader.GetString(942378677);
			ValueLabel.Size = new System.Drawing.Size(55, 13);
			ValueLabel.TabIndex = 5;
			ValueLabel.Text = EmbeddedStringLoader.GetString(942378572);
			ProfileLabel.AutoSize = true;
			ProfileLabel.Location = new System.Drawing.Point(128, 147);
			ProfileLabel.Name = EmbeddedStringLoader.GetString(942378590);
			ProfileLabel.Size = new System.Drawing.Size(46, 13);
			ProfileLabel.TabIndex = 4;
			ProfileLabel.Text = EmbeddedStringLoader.GetString(942378612);
			NoneRadio.AutoSize = true;
			NoneRadio.Location = new System.Drawing.Point(6, 145);
			NoneRadio.Name = EmbeddedStringLoader.GetString(942378619);
			NoneRadio.Size = new System.Drawing.Size(96, 17);
			NoneRadio.TabIndex = 4;
			NoneRadio.TabStop = true;
			NoneRadio.Text = EmbeddedStringLoader.GetString(942378514);
			NoneRadio.UseVisualStyleBackColor = true;
			NoneRadio.CheckedChanged += new EventHandler(Toggle_ResultOutput);
			MinCheck.AutoSize = true;
			MinCheck.Location = new System.Drawing.Point(12, 302);
			MinCheck.Name = EmbeddedStringLoader.GetString(942378543);
			MinCheck.Size = new System.Drawing.Size(163, 17);
			MinCheck.TabIndex = 7;
			MinCheck.Text = EmbeddedStringLoader.GetString(942378552);
			MinCheck.UseVisualStyleBackColor = true;
			MinCheck.CheckedChanged += new EventHandler(MinCheck_CheckedChanged);
			MinLabel.AutoSize = true;
			MinLabel.Location = new System.Drawing.Point(198, 303);
			MinLabel.Name = EmbeddedStringLoader.GetString(942378980);
			MinLabel.Size = new System.Drawing.Size(58, 13);
			MinLabel.TabIndex = 16;
			MinLabel.Text = EmbeddedStringLoader.GetString(942378992);
			MinTextBox.Location = new System.Drawing.Point(267, 300);
			MinTextBox.Name = EmbeddedStringLoader.GetString(942378881);
			MinTextBox.Size = new System.Drawing.Size(55, 20);
			MinTextBox.TabIndex = 8;
			MaxCheck.AutoSize = true;
			MaxCheck.Location = new System.Drawing.Point(12, 330);
			MaxCheck.Name = EmbeddedStringLoader.GetString(942378899);
			MaxCheck.Size = new System.Drawing.Size(173, 17);
			MaxCheck.TabIndex = 9;
			MaxCheck.Text = EmbeddedStringLoader.GetString(942378933);
			MaxCheck.UseVisualStyleBackColor = true;
			MaxCheck.CheckedChanged += new EventHandler(MaxCheck_CheckedChanged);
			MaxLabel.AutoSize = true;
			MaxLabel.Location = new System.Drawing.Point(262, 331);
			MaxLabel.Name = EmbeddedStringLoader.GetString(942378844);
			MaxLabel.Size = new System.Drawing.Size(101, 13);
			MaxLabel.TabIndex = 20;
			MaxLabel.Text = EmbeddedStringLoader.GetString(942378865);
			MaxTextBox.Location = new System.Drawing.Point(201, 325);
			MaxTextBox.Name = EmbeddedStringLoader.GetString(942378773);
			MaxTextBox.Size = new System.Drawing.Size(55, 20);
			MaxTextBox.TabIndex = 10;
			MaxTextBox.TextAlign = HorizontalAlignment.Center;
			FirstOptionCheck.AutoSize = true;
			FirstOptionCheck.Location = new System.Drawing.Point(12, 356);
			FirstOptionCheck.Name = EmbeddedStringLoader.GetString(942378799);
			FirstOptionCheck.Size = new System.Drawing.Size(318, 17);
			FirstOptionCheck.TabIndex = 11;
			FirstOptionCheck.Text = EmbeddedStringLoader.GetString(942375116);
			FirstOptionCheck.UseVisualStyleBackColor = true;
			SecondOptionCheck.AutoSize = true;
			SecondOptionCheck.Location = new System.Drawing.Point(12, 384);
			SecondOptionCheck.Name = EmbeddedStringLoader.GetString(942375055);
			SecondOptionCheck.Size = new System.Drawing.Size(294, 17);
			SecondOptionCheck.TabIndex = 12;
			SecondOptionCheck.Text = EmbeddedStringLoader.GetString(942375072);
			SecondOptionCheck.UseVisualStyleBackColor = true;
			OpenFileDialog.FileName = EmbeddedStringLoader.GetString(942405842);
			SecondaryGroup.Controls.Add(SecondaryLabel);
			SecondaryGroup.Controls.Add(secondaryTextBox);
			SecondaryGroup.Controls.Add(SecondaryValueCheck);
			SecondaryGroup.Controls.Add(SecondaryCheck);
			SecondaryGroup.Location = new System.Drawing.Point(12, 221);
			SecondaryGroup.Name = EmbeddedStringLoader.GetString(942375015);
			SecondaryGroup.Size = new System.Drawing.Size(599, 71);
			SecondaryGroup.TabIndex = 29;
			SecondaryGroup.TabStop = false;
			SecondaryGroup.Text = EmbeddedStringLoader.GetString(942360171);
			SecondaryLabel.AutoSize = true;
			SecondaryLabel.Enabled = false;
			SecondaryLabel.Location = new System.Drawing.Point(316, 43);
			SecondaryLabel.Name = EmbeddedStringLoader.GetString(942375034);
			SecondaryLabel.Size = new System.Drawing.Size(199, 13);
			SecondaryLabel.TabIndex = 4;
			SecondaryLabel.Text = EmbeddedStringLoader.GetString(942374933);
			secondaryTextBox.Enabled = false;
			secondaryTextBox.Location = new System.Drawing.Point(212, 40);
			secondaryTextBox.Name = EmbeddedStringLoader.GetString(942374969);
			secondaryTextBox.Size = new System.Drawing.Size(98, 20);
			secondaryTextBox.TabIndex = 2;
			SecondaryValueCheck.AutoSize = true;
			SecondaryValueCheck.Enabled = false;
			SecondaryValueCheck.Location = new System.Drawing.Point(46, 42);
			SecondaryValueCheck.Name = EmbeddedStringLoader.GetString(942375382);
			SecondaryValueCheck.Size = new System.Drawing.Size(160, 17);
			SecondaryValueCheck.TabIndex = 1;
			SecondaryValueCheck.Text = EmbeddedStringLoader.GetString(942375405);
			SecondaryValueCheck.UseVisualStyleBackColor = true;
			SecondaryValueCheck.CheckedChanged += new EventHandler(chkMonths_CheckedChanged);
			SecondaryCheck.AutoSize = true;
			SecondaryCheck.Location = new System.Drawing.Point(6, 19);
			SecondaryCheck.Name = EmbeddedStringLoader.GetString(942375311);
			SecondaryCheck.Size = new System.Drawing.Size(344, 17);
			SecondaryCheck.TabIndex = 0;
			SecondaryCheck.Text = EmbeddedStringLoader.GetString(942375331);
			SecondaryCheck.UseVisualStyleBackColor = true;
			SecondaryCheck.CheckedChanged += new EventHandler(chkDateTime_CheckedChanged);
			AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			AutoScaleMode = AutoScaleMode.Font;
			ClientSize = new System.Drawing.Size(624, 418);
			ControlBox = false;
			Controls.Add(SecondaryGroup);
			Controls.Add(SecondOptionCheck);
			Controls.Add(FirstOptionCheck);
			Controls.Add(MaxCheck);
			Controls.Add(MaxLabel);
			Controls.Add(MaxTextBox);
			Controls.Add(MinCheck);
			Controls.Add(PredictionGroup);
			Controls.Add(OkButton);
			Controls.Add(MinLabel);
			Controls.Add(MinTextBox);
			Icon = (System.Drawing.Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
			Name = EmbeddedStringLoader.GetString(942375281);
			ShowInTaskbar = false;
			Text = EmbeddedStringLoader.GetString(942375188);
			Load += new EventHandler(FormLoadEventHandler);
			PredictionGroup.ResumeLayout(false);
			PredictionGroup.PerformLayout();
			SecondaryGroup.ResumeLayout(false);
			SecondaryGroup.PerformLayout();
			ResumeLayout(false);
			PerformLayout();
		}

		/// <summary>
		/// The Synchronized attribute makes each accessor lock on this form instance while it runs.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal Button GetOkButton()
		{
			return OkButton;
		}

		/// <summary>
		/// Unsubscribes the OK handler from the old button before storing the new one and
		/// subscribing it, so the handler stays attached only to the button the field holds.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetOkButton(Button button)
		{
			if (OkButton != null)
			{
				OkButton.Click -= new EventHandler(btnPredictEventHandler);
			}
			OkButton = button;
			if (OkButton != null)
			{
				OkButton.Click += new EventHandler(btnPredictEventHandler);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal RadioButton GetNoneRadio()
		{
			return NoneRadio;
		}

		/// <summary>
		/// The radio setters move the shared Toggle_ResultOutput subscription in the same way, so a
		/// replaced radio stops changing the enable states.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetNoneRadio(RadioButton radio)
		{
			if (NoneRadio != null)
			{
				NoneRadio.CheckedChanged -= new EventHandler(Toggle_ResultOutput);
			}
			NoneRadio = radio;
			if (NoneRadio != null)
			{
				NoneRadio.CheckedChanged += new EventHandler(Toggle_ResultOutput);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal ComboBox GetProfileCombo()
		{
			return ProfileCombo;
		}

		/// <summary>
		/// Moving this subscription keeps profile changes refilling ValueCombo after the combo is
		/// replaced.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetProfileCombo(ComboBox combo)
		{
			if (ProfileCombo != null)
			{
				ProfileCombo.SelectedIndexChanged -= new EventHandler(cmdSelectBase_SelectedIndexChanged);
			}
			ProfileCombo = combo;
			if (ProfileCombo != null)
			{
				ProfileCombo.SelectedIndexChanged += new EventHandler(cmdSelectBase_SelectedIndexChanged);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal RadioButton GetListRadio()
		{
			return ListRadio;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetListRadio(RadioButton radio)
		{
			if (ListRadio != null)
			{
				ListRadio.CheckedChanged -= new EventHandler(Toggle_ResultOutput);
			}
			ListRadio = radio;
			if (ListRadio != null)
			{
				ListRadio.CheckedChanged += new EventHandler(Toggle_ResultOutput);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal CheckBox GetMinCheck()
		{
			return MinCheck;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetMinCheck(CheckBox check)
		{
			if (MinCheck != null)
			{
				MinCheck.CheckedChanged -= new EventHandler(MinCheck_CheckedChanged);
			}
			MinCheck = check;
			if (MinCheck != null)
			{
				MinCheck.CheckedChanged += new EventHandler(MinCheck_CheckedChanged);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal CheckBox GetMaxCheck()
		{
			return MaxCheck;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetMaxCheck(CheckBox check)
		{
			if (MaxCheck != null)
			{
				MaxCheck.CheckedChanged -= new EventHandler(MaxCheck_CheckedChanged);
			}
			MaxCheck = check;
			if (MaxCheck != null)
			{
				MaxCheck.CheckedChanged += new EventHandler(MaxCheck_CheckedChanged);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal Button GetBrowseButton()
		{
			return BrowseButton;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetBrowseButton(Button button)
		{
			if (BrowseButton != null)
			{
				BrowseButton.Click -= new EventHandler(btnBrowseDb1EventHandler);
			}
			BrowseButton = button;
			if (BrowseButton != null)
			{
				BrowseButton.Click += new EventHandler(btnBrowseDb1EventHandler);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal RadioButton GetDatabaseRadio()
		{
			return DatabaseRadio;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetDatabaseRadio(RadioButton radio)
		{
			if (DatabaseRadio != null)
			{
				DatabaseRadio.CheckedChanged -= new EventHandler(Toggle_ResultOutput);
			}
			DatabaseRadio = radio;
			if (DatabaseRadio != null)
			{
				DatabaseRadio.CheckedChanged += new EventHandler(Toggle_ResultOutput);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal CheckBox GetSecondaryCheck()
		{
			return SecondaryCheck;
		}

		/// <summary>
		/// Moves chkDateTime_CheckedChanged to the new check, so the secondary controls keep
		/// following the outer box.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetSecondaryCheck(CheckBox check)
		{
			if (SecondaryCheck != null)
			{
				SecondaryCheck.CheckedChanged -= new EventHandler(chkDateTime_CheckedChanged);
			}
			SecondaryCheck = check;
			if (SecondaryCheck != null)
			{
				SecondaryCheck.CheckedChanged += new EventHandler(chkDateTime_CheckedChanged);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal CheckBox GetSecondaryValueCheck()
		{
			return SecondaryValueCheck;
		}

		/// <summary>
		/// Moves chkMonths_CheckedChanged to the new inner check, so the secondary text box and
		/// label keep following it.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetSecondaryValueCheck(CheckBox check)
		{
			if (SecondaryValueCheck != null)
			{
				SecondaryValueCheck.CheckedChanged -= new EventHandler(chkMonths_CheckedChanged);
			}
			SecondaryValueCheck = check;
			if (SecondaryValueCheck != null)
			{
				SecondaryValueCheck.CheckedChanged += new EventHandler(chkMonths_CheckedChanged);
			}
		}
    }
}
