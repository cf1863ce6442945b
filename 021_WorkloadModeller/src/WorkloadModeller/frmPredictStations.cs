/*
 * Collects three table choices (stations, weighting profiles and ridership data) plus a set of
 * options, and keeps every option in desktop profile strings through DesktopBridge. Load checks
 * the connection, adapts captions and defaults to ModellerUtilities.ExportMode, fills the combos
 * and restores each option from the profile. Each checkbox and text box writes its value back as
 * soon as it changes or loses focus, so later runs start from the same state. OK validates the
 * input and then either runs the workbook export directly in Standard mode or returns
 * DialogResult.OK so the caller performs the prediction.
 */
using System;
using Talbenor.SIS.GisLink;
using Talbenor.SIS.GisLink.Library;
using System.Diagnostics;
using System.Globalization;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.UserInterface;
using Talbenor.WorkloadModeller.Utilities;
using System.Windows.Forms;
using DbSelect = Talbenor.WorkloadModeller.Database.Select;

namespace WorkloadModeller
{
    public partial class frmPredictStations : Form
    {
        #region Member Variables

        /// <summary>
        /// Shared by every handler; the Standard-mode OK path replaces it with a newly taken-over
        /// desktop, so later clicks use that instance.
        /// </summary>
        Desktop m_sisDesktop;         // Local reference to SIS application object

        #endregion
        #region Constructors

        public frmPredictStations(Desktop sisDesktop)
        {
            InitializeComponent();

            m_sisDesktop = sisDesktop;

            // These names equal the ones InitializeComponent assigns, so each control keeps the
            // same Name after construction.
            CancelButton.Name = "btnClose";
            OkButton.Name = "btnOk";
            OptionsButton.Name = "btnPredictionOptions";
            CustomValueCheck.Name = "chkWriteToDatabase";
            CustomValueBox.Name = "txtDatabaseTable";
            HideHintCheck.Name = "chkBatchMode";
            AltCheck.Name = "chkAddDataRecords";
            FlagCheck.Name = "chkUseWarehouse";
            HelpLink.Name = "lnkHelp";
            ExtraCheck.Name = "chkApplyRadiusWeight";
            ExtraBox.Name = "txtRadius";
        }

        #endregion
        #region Screen Events

        private void btnClose_Click(object sender, EventArgs e)
        {
            // Convert.ToInt32(true) yields 1, so the integer written before closing is 1.
            DesktopBridge.SafeSetInt(m_sisDesktop, 4, 0, EmbeddedStringLoader.GetString(942407635), Convert.ToInt32(true));
            Close();
        }

        private void frmRunPrediction_Load(object sender, EventArgs e)
        {
            // When no connection can be ensured, the form closes before any combo is filled or any
            // profile value is read.
            if (!ModellerUtilities.EnsureConnected(m_sisDesktop, true))
            {
                Close();
                return;
            }

            // Left empty except in Intersections mode, where profile entries supply the table
            // types used to fill the combos.
            string sStationTableType = string.Empty;
            string sWeightingTableType = string.Empty;
            string sDataTableType = string.Empty;

            if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.Stations)
            {
                HelpLink.Visible = false;
                OkButton.Text = "strRenamePredictResults";
                this.Text = "strPredictStations";
            }
            else if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.Intersections)
            {
                HelpLink.Visible = false;
                OkButton.Text = "strRenamePredictResults";
                this.Text = "strPredictIntersections";

                sStationTableType = DesktopBridge.GetProfileString(m_sisDesktop, "strAADTTableName", string.Empty);
                sWeightingTableType = DesktopBridge.GetProfileString(m_sisDesktop, "strAADTWeightingTableName", string.Empty);
                sDataTableType = DesktopBridge.GetProfileString(m_sisDesktop, "strAADTResultTableName", string.Empty);

                // Only Intersections mode makes this label visible; otherwise it keeps the hidden
                // state set by the designer.
                warningLabel.Text = DesktopBridge.GetProfileString(m_sisDesktop, "strAddFieldAADT", string.Empty);
                warningLabel.Visible = true;
            }

            AppUtilities.FillTableCombo(firstCombo, DbSelect.StopsToPredict, sStationTableType);
            AppUtilities.FillTableCombo(secondCombo, DbSelect.RidershipProfiles, sWeightingTableType);
            AppUtilities.FillTableCombo(thirdCombo, DbSelect.RidershipTablesWithLUL, sDataTableType);

            // A stored value matches if it reads "true" in any case, so "TRUE" checks the box; a
            // missing entry defaults to "False". Setting Checked to true raises CheckedChanged,
            // which writes "True" back and enables the linked text box; leaving it false raises no
            // event.
            CustomValueCheck.Checked = (String.Compare(DesktopBridge.GetProfileString(m_sisDesktop, EmbeddedStringLoader.GetString(942358102), "False"), "True", CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0);
            FlagCheck.Checked = (String.Compare(DesktopBridge.GetProfileString(m_sisDesktop, "boolUseWarehouseFields", "False"), "True", CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0);
            CustomValueBox.Text = DesktopBridge.GetProfileString(m_sisDesktop, "strWarehouseTableName", string.Empty);
            AltCheck.Checked = (String.Compare(DesktopBridge.GetProfileString(m_sisDesktop, "boolAddResultToDatabase", "False"), "True", CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0);
            HideHintCheck.Checked = (String.Compare(DesktopBridge.GetProfileString(m_sisDesktop, "boolBatchMode", "False"), "True", CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0);
            ExtraCheck.Checked = (String.Compare(DesktopBridge.GetProfileString(m_sisDesktop, "boolApplyWeight", "False"), "True", CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0);
            // Defaults to 500 when the profile holds no radius.
            ExtraBox.Text = InputValidator.NormalizeNumeric(DesktopBridge.GetProfileString(m_sisDesktop, "dblWarehouseRadius", "500"), true, false);
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            string sStationTableName = String.Empty;
            string sWeightingTableName = String.Empty;
            string sDataTableName = String.Empty;

            // Validate screen input
            if (CustomValueCheck.Checked && !ModellerUtilities.IsNumericText(CustomValueBox.Text))
            {
                ModellerUtilities.ShowMessage("strWarehouseTableAssignment",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // SelectedIndex is -1 when no list item is chosen, even if the combo shows text, so
            // typed names are rejected here.
            if (firstCombo.SelectedIndex == -1)
            {
                ModellerUtilities.ShowMessage("strSelectStationTable", MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
                return;
            }
            // Each selection is reduced to a base name according to its TableType before use;
            // checks run in combo order and stop at the first gap.
            sStationTableName = AppUtilities.GetTableBaseName(firstCombo.SelectedItem.ToString(), TableType.Station);
            if (secondCombo.SelectedIndex == -1)
            {
                ModellerUtilities.ShowMessage("strSelectWeightingTable", MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
                return;
            }
            sWeightingTableName = AppUtilities.GetTableBaseName(secondCombo.SelectedItem.ToString(),
                TableType.StationProfileLookup);
            if (thirdCombo.SelectedIndex == -1)
            {
                ModellerUtilities.ShowMessage("strSelectDataTable", MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
                return;
            }
            sDataTableName = AppUtilities.GetTableBaseName(thirdCombo.SelectedItem.ToString(), TableType.StationProfileData);
            // The label is handed to ChooseSaveFile, and its Text is later passed to
            // ExportWorkloadWorkbook as the destination; a false result ends the click with
            // nothing exported.
            if (!ModellerUtilities.ChooseSaveFile(m_sisDesktop, "strPredictionPoints",
                warningLabel))
            {
                return;
            }

            // Launch process to compute Predictions
            if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.Standard)
            {
                Cursor.Current = Cursors.WaitCursor;
                AppUtilities.ExportWorkloadWorkbook(m_sisDesktop, sStationTableName, sWeightingTableName,
                    sDataTableName, warningLabel.Text);
                // After the export the desktop is redrawn, disposed and replaced by a fresh
                // takeover, stored both in the static field and locally so this form keeps a live
                // desktop.
                m_sisDesktop.Redraw(1);
                m_sisDesktop.Dispose();
                ClassWorkloadModeller.SisDesktop = ClassWorkloadModeller.SisApplication.TakeoverDesktop();
                m_sisDesktop = ClassWorkloadModeller.SisDesktop;
                Cursor.Current = Cursors.Default;
                // Returning here leaves DialogResult unset, so the form stays open for another
                // run.
                return;
            }

            // For a form shown with ShowDialog, setting DialogResult closes it and reports OK to
            // the caller.
            DialogResult = DialogResult.OK;
        }

        private void btnPredictionOptions_Click(object sender, EventArgs e)
        {
            // Opened modally with the same desktop, so this form waits until the options form
            // closes.
            frmPredictionOptions frm = new frmPredictionOptions(m_sisDesktop);
            frm.StartPosition = FormStartPosition.CenterScreen;
            frm.ShowDialog();
        }

        /// <summary>
        /// Persists the state immediately and enables the table-name box only while the option is
        /// ticked.
        /// </summary>
        private void chkWriteToDatabase_CheckedChanged(object sender, EventArgs e)
        {
            if (CustomValueCheck.Checked)
            {
                DesktopBridge.SetProfileString(m_sisDesktop, EmbeddedStringLoader.GetString(942358102), "True");
                CustomValueBox.Enabled = true;
                return;
            }

            DesktopBridge.SetProfileString(m_sisDesktop, EmbeddedStringLoader.GetString(942358102), "False");
            CustomValueBox.Enabled = false;
        }

        /// <summary>
        /// Runs when the box loses focus: numeric text is stored, anything else clears the stored
        /// name and shows a warning, so an invalid value is not kept in the profile.
        /// </summary>
        private void txtDataTable_Enter(object sender, EventArgs e)
        {
            if (ModellerUtilities.IsNumericText(CustomValueBox.Text))
            {
                DesktopBridge.SetProfileString(m_sisDesktop, "strWarehouseTableName",
                    CustomValueBox.Text);
                return;
            }

            DesktopBridge.SetProfileString(m_sisDesktop, "strWarehouseTableName",
                string.Empty);
            ModellerUtilities.ShowMessage("strWarehouseTableAssignment", MessageBoxButtons.OK,
                MessageBoxIcon.Warning);
        }

        private void chkBatchMode_CheckedChanged(object sender, EventArgs e)
        {
            if (HideHintCheck.Checked)
            {
                DesktopBridge.SetProfileString(m_sisDesktop, "boolBatchMode", "True");
                return;
            }

            DesktopBridge.SetProfileString(m_sisDesktop, "boolBatchMode", "False");
        }

        private void chkAddDataRecords_CheckedChanged(object sender, EventArgs e)
        {
            if (AltCheck.Checked)
            {
                DesktopBridge.SetProfileString(m_sisDesktop, "boolAddResultToDatabase", "True");
                return;
            }

            DesktopBridge.SetProfileString(m_sisDesktop, "boolAddResultToDatabase", "False");
        }

        private void chkUseWarehouse_CheckedChanged(object sender, EventArgs e)
        {
            if (FlagCheck.Checked)
            {
                DesktopBridge.SetProfileString(m_sisDesktop, "boolUseWarehouseFields", "True");
                return;
            }

            DesktopBridge.SetProfileString(m_sisDesktop, "boolUseWarehouseFields", "False");
        }

        /// <summary>
        /// Opens the path in ModellerUtilities.LogFilePath with its associated program; the link is
        /// hidden in Stations and Intersections modes.
        /// </summary>
        private void linkHelp_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Process.Start(ModellerUtilities.LogFilePath);
        }

        /// <summary>
        /// Ticking stores "True" and enables both the radius box and its unit label; unticking
        /// reverses both.
        /// </summary>
        private void chkApplyRadiusWeight_CheckedChanged(object sender, EventArgs e)
        {
            if (ExtraCheck.Checked)
            {
                DesktopBridge.SetProfileString(m_sisDesktop, "boolApplyWeight",
                    "True");
                ExtraBox.Enabled = true;
                extraLabel.Enabled = true;
                return;
            }

            DesktopBridge.SetProfileString(m_sisDesktop, "boolApplyWeight", "False");
            ExtraBox.Enabled = false;
            extraLabel.Enabled = false;
        }

        private void txtRadius_Leave(object sender, EventArgs e)
        {
            try
            {
                Convert.ToDouble(ExtraBox.Text);
                DesktopBridge.SetProfileString(m_sisDesktop, "dblWarehouseRadius", ExtraBox.Text);
            }
            catch (Exception ex)
            {
                ModellerUtilities.ShowMessage("strValidateInput", MessageBoxButtons.OK,
                    MessageBoxIcon.Exclamation);
            }
        }

        #endregion
    }
}
