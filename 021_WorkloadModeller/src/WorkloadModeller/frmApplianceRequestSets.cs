/*
 * Dialog that creates a named appliance set table, either filled with every record or built by
 * running each incident through a chosen deployment rule set. Its radio and combo choices are kept
 * in desktop profile strings: the load handler reads them, and the change handlers write them
 * back. Create checks the inputs and creates the table. The filtered path then builds two views
 * and calls AddFilteredRecordsToApplicanceRequestSet, which inserts one timed record per matched
 * appliance. The set is then registered, logged and the dialog closed. The Get/Set pairs swap
 * controls while keeping their event handlers attached.
 */
using Talbenor.WorkloadModeller.Utilities;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.UserInterface;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;
namespace WorkloadModeller
{
  public class frmApplianceRequestSets : Form
  {
    /// <summary>
    /// Owns the ToolTip created in InitializeComponent; Dispose releases it together with the form.
    /// </summary>
    private IContainer components;
    internal Label ValueLabel;
    internal Label NameLabel;
    internal TextBox ValueTextBox;
    internal TextBox NameTextBox;
    private Button btnOk;
    private Button btnCancel;
    private Button btnFilter;
    private RadioButton rdblssAllRecords;
    private RadioButton rdblssSpecificDeploymentRules;
    private ComboBox cmblssDeploymentRule;
    internal ToolTip Hints;
    /// <summary>
    /// Hidden until the filtered build starts; it is stepped once per block of incidents and hidden
    /// again at the end or on failure.
    /// </summary>
    internal ProgressBar ImportProgress;
    /// <summary>
    /// Index 0 ("Valid Incidents") is stored as profile value "1", and index 1 as "0"; the load
    /// handler and the change handler both depend on this mapping and on the item order set in
    /// InitializeComponent.
    /// </summary>
    private ComboBox cmblssAppRulesFilterSP;
    public frmApplianceRequestSets()
      : base()
    {
      // InitializeComponent gives these controls designer names, and the block below then replaces
      // them, so the Name values seen at run time are the ones set here.
      InitializeComponent();
      {
        Button withBlock1 = btnOk;
        withBlock1.Name = "ok_btn";
        Button withBlock2 = btnCancel;
        withBlock2.Name = "cancel_btn";
        Button withBlock3 = btnFilter;
        withBlock3.Name = "filter_btn";
        RadioButton withBlock4 = rdblssAllRecords;
        withBlock4.Name = "incident_filter_all";
        RadioButton withBlock5 = rdblssSpecificDeploymentRules;
        withBlock5.Name = "incident_filter_sp";
        ComboBox withBlock6 = cmblssDeploymentRule;
        withBlock6.Name = "prepstrat_cmb";
        ComboBox withBlock7 = cmblssAppRulesFilterSP;
        withBlock7.Name = "incident_filter_cmb";
      }
    }
    private void btnFilter_Click(object sender, EventArgs e)
    {
      // Shown modally with its result ignored; this form only carries on once the dialog has
      // closed.
      frmSetFilters appRulesFilter = new frmSetFilters();
      appRulesFilter.StartPosition = FormStartPosition.CenterScreen;
      appRulesFilter.ShowDialog();
    }
    private void btnCancel_Click(object sender, EventArgs e)
    {
      Close();
    }
    /// <summary>
    /// Runs three checks in order, each returning with a message: the name check, a
    /// case-insensitive match against existing appliance set names, and a rule set that must be
    /// chosen when the specific-rules radio is on.
    /// </summary>
    private void btnOk_Click(object sender, EventArgs e)
    {
      string inputDesc = NameTextBox.Text;
      if (!(ModellerUtilities.IsNumericText(inputDesc)))
      {
        ModellerUtilities.ShowMessage("Please enter a name for the Appliance Set.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        return;
      }
      else if (ModellerUtilities.Database.TableList(TableType.tt_ApplianceSet, true).Contains(NameTextBox.Text, StringComparer.OrdinalIgnoreCase))
      {
        ModellerUtilities.ShowMessage("An Appliance Set already exists with that name. Please choose another name.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        return;
      }
      else if (rdblssSpecificDeploymentRules.Checked & string.IsNullOrWhiteSpace(cmblssDeploymentRule.Text))
      {
        ModellerUtilities.ShowMessage("Please select a Deployment Rules Set before continuing.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        return;
      }

      Cursor.Current = Cursors.WaitCursor;
      // If CreateTable returns false, neither branch runs, and control still reaches the logging
      // and Close below. The same holds when PopulateTable returns false.
      if (ModellerUtilities.Database.CreateTable(null, TableType.tt_ApplianceSet, NameTextBox.Text, string.Empty))
      {
        if (rdblssAllRecords.Checked)
        {
          if (ModellerUtilities.Database.PopulateTable(ClassWorkloadModeller.SisDesktop, TableType.tt_ApplianceSet, NameTextBox.Text, string.Empty))
          {
            ModellerUtilities.Database.TableSetAddEntry(TableType.tt_ApplianceSet, NameTextBox.Text, ValueTextBox.Text);
            // Rows are counted in the prefixed table, so a zero count gives the "is empty" warning
            // rather than the record count.
            int rowCount = ModellerUtilities.Database.Count(Count.ctTable, ModellerUtilities.Database.PrefixedTableName(TableType.tt_ApplianceSet, NameTextBox.Text), string.Empty);
            Cursor.Current = Cursors.Default;
            if (rowCount == 0)
            {
              ModellerUtilities.ShowMessage("Appliance Set '" + NameTextBox.Text + "' is empty.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            else
            {
              ModellerUtilities.ShowMessage("Appliance Set '" + NameTextBox.Text + "' created with " + rowCount + " records.", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
          }
        }
        else
        {
          // The true/false flag is the only difference between the two views. The rows to be
          // processed are read from validView, while match lists and timing details are read from
          // invalidView.
          string invalidView = ModellerUtilities.Database.CreateFilteredView(ClassWorkloadModeller.SisDesktop, string.Empty, true, string.Empty);
          string validView = ModellerUtilities.Database.CreateFilteredView(ClassWorkloadModeller.SisDesktop, string.Empty, false, string.Empty);
          bool filled = AddFilteredRecordsToApplicanceRequestSet(validView, invalidView, ModellerUtilities.Database.PrefixedTableName(TableType.tt_ApplianceSet, NameTextBox.Text), cmblssDeploymentRule.Text);
          if (filled) { ModellerUtilities.Database.TableSetAddEntry(TableType.tt_ApplianceSet, ModellerUtilities.Database.PrefixedTableName(TableType.tt_ApplianceSet, NameTextBox.Text), ValueTextBox.Text); }
          // Both views are dropped before the result is checked, so they are removed whether or
          // not filling succeeded.
          ModellerUtilities.Database.DropView(invalidView);
          ModellerUtilities.Database.DropView(validView);
          // On failure the progress bar is hidden and the method returns, so the form stays open
          // and the name fields keep their text.
          if (!filled)
          {
            ImportProgress.Visible = false;
            Cursor.Current = Cursors.Default;
            ModellerUtilities.ShowMessage("Appliance Set '" + NameTextBox.Text + "' could not be completed.", MessageBoxButtons.OK, MessageBoxIcon.Error);
            return;
          }
        }
      }
      ModellerUtilities.WriteLogLine("Appliance Set '" + inputDesc + " created.", true);
      ModellerUtilities.WriteFilterToLog(ClassWorkloadModeller.SisDesktop);
      ValueTextBox.Text = string.Empty;
      NameTextBox.Text = string.Empty;
      Cursor.Current = Cursors.Default;
      Close();
    }
    private void frmNewsetDi_Load(object sender, EventArgs e)
    {
      // Closes the form at once when no connection can be made, before any profile value is read.
      if (!ModellerUtilities.EnsureConnected(ClassWorkloadModeller.SisDesktop, true)){ Close(); return; }
      // A stored "AppliancesFilter" of "0" (the default) selects all records, and any other value
      // selects specific rules. Setting Checked fires rdblssFilter_CheckedChanged, which writes
      // the value back and sets the combo enabled states.
      if (CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, "AppliancesFilter", "0"), "0", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
      {
        rdblssAllRecords.Checked = true;
      }
      else
      {
        rdblssSpecificDeploymentRules.Checked = true;
      }
      ModellerUtilities.FillIncidentTypes(ClassWorkloadModeller.SisDesktop, cmblssDeploymentRule);
      // Setting SelectedIndex fires the combo's change handler, which writes the mapping back. A
      // stored value such as "2" therefore selects index 1 and is rewritten as "0".
      if (CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, "AppliancesFilterType", "1"), "1", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
      {
        cmblssAppRulesFilterSP.SelectedIndex = 0;
      }
      else
      {
        cmblssAppRulesFilterSP.SelectedIndex = 1;
      }
    }
    /// <summary>
    /// Both radios share this handler. It reads rdblssAllRecords rather than the sender, so every
    /// call for a given state writes the same profile value and enabled state.
    /// </summary>
    private void rdblssFilter_CheckedChanged(object sender, EventArgs e)
    {
      if (rdblssAllRecords.Checked)
      {
        DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, "AppliancesFilter", "0");
        cmblssDeploymentRule.Enabled = false;
        cmblssAppRulesFilterSP.Enabled = false;
      }
      else
      {
        DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, "AppliancesFilter", "1");
        cmblssDeploymentRule.Enabled = true;
        cmblssAppRulesFilterSP.Enabled = true;
      }
    }
    private void cmbPrepStrat_SelectedIndexChanged(object sender, EventArgs e)
    {
      // Index -1 (no selection) stores an empty string, so a cleared choice is not left as the
      // previous rule name.
      if (cmblssDeploymentRule.SelectedIndex == -1)
      {
        DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, "AppliancesPrepStrat", string.Empty);
      }
      else
      {
        DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, "AppliancesPrepStrat", Convert.ToString(cmblssDeploymentRule.SelectedItem));
      }
    }
    private void cmblssAppRulesFilterSP_SelectedIndexChanged(object sender, EventArgs e)
    {
      if (cmblssAppRulesFilterSP.SelectedIndex == 0) { DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, "AppliancesFilterType", "1"); return; }
      DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, "AppliancesFilterType", "0");
    }
    /// <summary>
    /// Returns false only when an insert fails. In every other case it inserts the records,
    /// refreshes the set spatially, shows a summary and returns true. Incidents for which
    /// incidentResponse returns false are counted but get no records.
    /// </summary>
    private bool AddFilteredRecordsToApplicanceRequestSet(string validView, string invalidView, string appliance_set_table, string deployment_rule_set)
    {
      var incidentCount = ModellerUtilities.Database.Count(Count.ctTable, validView, string.Empty);
      long responseCount = 0;
      // One progress step is taken per hundredth of the incidents, matching the bar's default
      // maximum of 100. For example, 2500 incidents give a step every 25 rows. Below 50 incidents
      // this rounds to 0, compare_count never equals it, and the bar only jumps to full at the
      // end.
      int fields_compare_count = (int)Math.Round(incidentCount / 100.0);
      ImportProgress.Visible = true;
      Application.DoEvents();
      long completedCount = 0;
      long iCount = 0;
      string report_set_table = string.Empty;
      // With "ReportingFilter" at "1" (the default), a reporting set named after the appliance set
      // is created. An empty report_set_table turns off both the per-incident match report and its
      // line in the summary.
      if (CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, "ReportingFilter", "1"), "1", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
      {
        report_set_table = ModellerUtilities.Database.PrefixedTableName(TableType.tt_ReportingSet, ModellerUtilities.Database.TableNameWithNoPrefix(appliance_set_table));
        ModellerUtilities.Database.CreateTable(null, TableType.tt_ReportingSet, report_set_table, string.Empty);
      }
      bool allowCreateSet = CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, "AppliancesFilterType", "1"), "1", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
      bool allowInvalidIncidents = CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, "AppliancesFilterType", "1"), "1", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
      var mtrShift = 0;
      // The default "08" parses to 8 hours. If parsing fails, TryParse leaves mtrShift at 0.
      int.TryParse(DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, "MtrShift", "08"), out mtrShift);
      var filter_incidents_message_one = false;
      // The rule set is given an empty namedPeriods list before use.
      DeploymentRule deploymentrule = new DeploymentRule(deployment_rule_set, null);
      namedPeriods nperiods = new namedPeriods();
      deploymentrule.namedPeriodList = nperiods;
      // The incident field read from the rule set is passed as the query argument, so the rows
      // returned depend on the chosen rule set.
      var incidents_data = ModellerUtilities.Database.GetData(Talbenor.WorkloadModeller.Database.Select.stValidIncidentQuery, validView, deploymentrule.incidentField);
      int compare_count = 0;
      for (int irow = 0, loopTo = incidents_data.Rows.Count - 1; irow <= loopTo; irow++)
      {
        iCount += 1L;
        compare_count += 1;
        if (compare_count == fields_compare_count)
        {
          if (ImportProgress.Value < ImportProgress.Maximum) { ImportProgress.Value += 1; System.Windows.Forms.Application.DoEvents(); }
          compare_count = 0;
        }
        int innerId = Convert.ToInt32(incidents_data.Rows[irow]["BaseFactID"]);
        string devRequirementsInput = string.Empty;
        string resRequirementsInput = string.Empty;
        if (!(incidents_data.Rows[irow]["DeviceRequired"] == DBNull.Value))
        {
          devRequirementsInput = Convert.ToString(incidents_data.Rows[irow]["DeviceRequired"]);
        }
        if (!(incidents_data.Rows[irow]["ArtifactRequired"] == DBNull.Value))
        {
          resRequirementsInput = Convert.ToString(incidents_data.Rows[irow]["ArtifactRequired"]);
        }
        // A null declared time stays at DateTime.MinValue, and it is passed on in that form.
        DateTime declaredtimeInput = new DateTime();
        if (!(incidents_data.Rows[irow]["IncidentDeclaredTime"] == DBNull.Value))
        {
          declaredtimeInput = Convert.ToDateTime(incidents_data.Rows[irow]["IncidentDeclaredTime"]);
        }
        // A new list for each incident is handed to incidentResponse and read afterwards as the
        // appliance ids to insert. Its Count is also what goes into the match report.
        List<int> matchedAppliancesList = new List<int>();
        if (deploymentrule.incidentResponse(devRequirementsInput, resRequirementsInput, declaredtimeInput, matchedAppliancesList, report_set_table, innerId))
        {
          responseCount += 1L;
          incidentDetails(invalidView, innerId, out var TS, out var TA, out var TM, out var TT, out var TR, out var TD, out var DRT, out int match_count);
          if (!string.IsNullOrEmpty(report_set_table))
          {
            ModellerUtilities.Database.UpdateArtMatchReport(report_set_table, innerId, match_count, matchedAppliancesList.Count);
          }
          // This flag is overwritten for every responding incident, so only the last one decides
          // whether the note appears. For example, TS 10:00 and TA 19:30 give 9.5 hours, which is
          // more than 8, so it is true.
          filter_incidents_message_one = (TA - TS).TotalHours > mtrShift;
          var mResource = ModellerUtilities.Database.GetData(Talbenor.WorkloadModeller.Database.Select.stIncidentMatchList, invalidView, innerId.ToString());
          var artReceivedTime = new List<DateTime>();
          var artPreparedTime = new List<DateTime>();
          var artMobilisedTime = new List<DateTime>();
          var artArrivedTime = new List<DateTime>();
          // One row's four artifact times are collected per position, so index i of each list
          // refers to the same matched artifact.
          for (int i = 0, loopTo1 = mResource.Rows.Count - 1; i <= loopTo1; i++)
          {
            artReceivedTime.Add(Convert.ToDateTime(mResource.Rows[i]["TA_ARTIFACT_RECEIVED"]));
            artPreparedTime.Add(Convert.ToDateTime(mResource.Rows[i]["TA_ARTIFACT_PREPARED"]));
            artMobilisedTime.Add(Convert.ToDateTime(mResource.Rows[i]["TA_ARTIFACT_MOBILISED_TO_PACKAGING"]));
            artArrivedTime.Add(Convert.ToDateTime(mResource.Rows[i]["TA_ARTIFACT_ARRIVED"]));
          }
          string devRequired = string.Empty;
          if (!(incidents_data.Rows[irow]["RequiredDeviceType"] == DBNull.Value))
          {
            devRequired = Convert.ToString(incidents_data.Rows[irow]["RequiredDeviceType"]);
          }
          string resRequired = string.Empty;
          if (!(incidents_data.Rows[irow]["RequiredArtefactType"] == DBNull.Value))
          {
            resRequired = Convert.ToString(incidents_data.Rows[irow]["RequiredArtefactType"]);
          }
          for (int i = 0, loopTo2 = matchedAppliancesList.Count - 1; i <= loopTo2; i++)
          {
            var requestReceivedOverride = new DateTime();
            var requestPreparedOverride = new DateTime();
            var requestMobilisedOverride = new DateTime();
            var requestArrivedOverride = new DateTime();
            if (allowCreateSet)
            {
              // The first match_count appliances take recorded artifact times in row order, which
              // needs at least match_count rows in mResource. Later appliances get the incident's
              // times: TM plus the successive stage gaps, which works out to exactly TM, TT, TR
              // and TD.
              if (i + 1 <= match_count)
              {
                requestReceivedOverride = artReceivedTime[i];
                requestPreparedOverride = artPreparedTime[i];
                requestMobilisedOverride = artMobilisedTime[i];
                requestArrivedOverride = artArrivedTime[i];
              }
              else
              {
                requestReceivedOverride = TM;
                requestPreparedOverride = requestReceivedOverride + (TT - TM);
                requestMobilisedOverride = requestPreparedOverride + (TR - TT);
                requestArrivedOverride = requestMobilisedOverride + (TD - TR);
              }
            }
            else
            {
              // The gaps of the first recorded artifact are shifted onto the declared time, which
              // needs at least one row in mResource. For example, declared 09:00 and a first row
              // of 08:00, 08:10, 08:30 and 09:00 give 09:00, 09:10, 09:30 and 10:00.
              requestReceivedOverride = declaredtimeInput;
              requestPreparedOverride = requestReceivedOverride + (artPreparedTime[0] - artReceivedTime[0]);
              requestMobilisedOverride = requestPreparedOverride + (artMobilisedTime[0] - artPreparedTime[0]);
              requestArrivedOverride = requestMobilisedOverride + (artArrivedTime[0] - artMobilisedTime[0]);
            }
            // The first failed insert returns false at once. Rows already inserted stay, and the
            // spatial refresh and summary are skipped.
            if (!(ModellerUtilities.Database.InsertPrescribedARTRecord(appliance_set_table, innerId, Convert.ToDouble(incidents_data.Rows[irow]["XCoordinate"]), Convert.ToDouble(incidents_data.Rows[irow]["YCoordinate"]), resRequired, Convert.ToString(incidents_data.Rows[irow]["IncidentPriority"]), devRequired, matchedAppliancesList[i], requestReceivedOverride, requestPreparedOverride, requestMobilisedOverride, requestArrivedOverride))) { return false; }
            completedCount += 1L;
          }
        }
      }
      // Runs only after every insert has succeeded, and the bar is then forced to full whatever
      // step count was reached.
      ModellerUtilities.Database.SpatialRefresh(appliance_set_table);
      ImportProgress.Value = ImportProgress.Maximum;
      System.Windows.Forms.Application.DoEvents();
      var messageByUser = new StringBuilder("Appliance Set Complete.");
      messageByUser.Append('\t');
      messageByUser.Append(incidentCount.ToString());
      messageByUser.Append('\n');
      messageByUser.Append("Incidents resolved : ");
      messageByUser.Append('\t');
      messageByUser.Append(responseCount.ToString());
      messageByUser.Append('\n');
      messageByUser.Append('\n');
      messageByUser.Append("Records created in Appliance Set : ");
      messageByUser.Append('\t');
      messageByUser.Append(completedCount.ToString());
      if (!string.IsNullOrEmpty(report_set_table))
      {
        messageByUser.Append('\n');
        messageByUser.Append('\n');
        messageByUser.Append("Appliance Match statistics created in : ");
        messageByUser.Append(report_set_table);
      }
      if (allowInvalidIncidents & filter_incidents_message_one)
      {
        messageByUser.Append('\n');
        messageByUser.Append('\n');
        messageByUser.Append(string.Format("Note: Some incidents filtered because shift occurred during incident but duration is more than {0} hours.", mtrShift));
      }
      // The Information icon is used only when every counted incident got a response; otherwise
      // the same text is shown with a warning icon.
      if (incidentCount == responseCount)
      {
        ModellerUtilities.ShowMessage(messageByUser.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Information);
      }
      else
      {
        ModellerUtilities.ShowMessage(messageByUser.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
      }
      ImportProgress.Visible = false;
      return true;
    }
    /// <summary>
    /// All outputs start at defaults, and they are filled only when the query returns exactly one
    /// row. With zero or several rows, every time stays DateTime.MinValue and DRT and ARE stay 0.
    /// DRT is the TS-to-TA span in hours, so 90 minutes gives 1.5.
    /// </summary>
    private void incidentDetails(string validView, long inneridArg, out DateTime TS, out DateTime TA, out DateTime TM, out DateTime TT, out DateTime TR, out DateTime TD, out double DRT, out int ARE)
    {
      TS = new DateTime(); TA = new DateTime(); TM = new DateTime(); TT = new DateTime(); TR = new DateTime(); TD = new DateTime(); DRT = 0; ARE = 0;
      var incidentDetails = ModellerUtilities.Database.GetData(Talbenor.WorkloadModeller.Database.Select.stIncidentSyntheticMatch, validView, Convert.ToString(inneridArg));
      if (incidentDetails.Rows.Count == 1)
      {
        TS = Convert.ToDateTime(incidentDetails.Rows[0]["TS"]);
        TA = Convert.ToDateTime(incidentDetails.Rows[0]["TA"]);
        TM = Convert.ToDateTime(incidentDetails.Rows[0]["TM"]);
        TT = Convert.ToDateTime(incidentDetails.Rows[0]["ST"]);
        TR = Convert.ToDateTime(incidentDetails.Rows[0]["SA"]);
        TD = Convert.ToDateTime(incidentDetails.Rows[0]["TFR"]);
        ARE = Convert.ToInt32(incidentDetails.Rows[0]["AREF"]);
        DRT = (TA - TS).TotalSeconds / 3600.0;
      }
    }
    [DebuggerNonUserCode()]
    protected override void Dispose(bool disposing)
    {
      try
      {
        // Only components is released here; the controls are released by base.Dispose, which runs
        // even if the first step throws.
        if (disposing && !(components == null)) { components.Dispose(); }
      }
      finally { base.Dispose(disposing); }
    }
    /// <summary>
    /// Builds and places the controls and wires each handler once. The field assignments here do
    /// not go through the Set methods below. The combo items are added in the order that index 0
    /// and 1 stand for elsewhere.
    /// </summary>
    [DebuggerStepThrough()]
    private void InitializeComponent()
    {
      components = new global::System.ComponentModel.Container();
      global::System.ComponentModel.ComponentResourceManager resources = new global::System.ComponentModel.ComponentResourceManager(typeof(frmApplianceRequestSets));
      ValueLabel = new Label();
      NameLabel = new Label();
      ValueTextBox = new TextBox();
      NameTextBox = new TextBox();
      btnOk = new Button();
      btnCancel = new Button();
      btnFilter = new Button();
      rdblssAllRecords = new RadioButton();
      rdblssSpecificDeploymentRules = new RadioButton();
      cmblssDeploymentRule = new ComboBox();
      Hints = new ToolTip(components);
      ImportProgress = new ProgressBar();
      cmblssAppRulesFilterSP = new ComboBox();
      SuspendLayout();
      ValueLabel.AutoSize = true;
      ValueLabel.Location = new Point(10, 83);
      ValueLabel.Name = "lb1";
      ValueLabel.Size = new Size(51, 13);
      ValueLabel.TabIndex = 23;
      ValueLabel.Text = "Filter Set";
      NameLabel.AutoSize = true;
      NameLabel.Location = new Point(10, 57);
      NameLabel.Name = "lbl";
      NameLabel.Size = new Size(35, 13);
      NameLabel.TabIndex = 22;
      NameLabel.Text = "Name";
      ValueTextBox.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
      ValueTextBox.Location = new Point(65, 80);
      ValueTextBox.Name = "descr";
      ValueTextBox.Size = new Size(350, 20);
      ValueTextBox.TabIndex = 2;
      NameTextBox.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
      NameTextBox.Location = new Point(65, 54);
      NameTextBox.Name = "prefix_txb";
      NameTextBox.Size = new Size(200, 20);
      NameTextBox.TabIndex = 1;
      btnOk.Anchor = (AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Right);
      btnOk.Location = new Point(265, 240);
      btnOk.Name = "op_btn";
      btnOk.Size = new Size(72, 26);
      btnOk.TabIndex = 3;
      btnOk.Text = "Create";
      btnOk.UseVisualStyleBackColor = true;
      btnOk.Click += new EventHandler(btnOk_Click);
      btnCancel.Anchor = (AnchorStyles)(AnchorStyles.Bottom | AnchorStyles.Right);
      btnCancel.Location = new Point(343, 240);
      btnCancel.Name = "cu_btn";
      btnCancel.Size = new Size(72, 26);
      btnCancel.TabIndex = 5;
      btnCancel.TabStop = false;
      btnCancel.Text = "Cancel";
      btnCancel.UseVisualStyleBackColor = true;
      btnCancel.Click += new EventHandler(btnCancel_Click);
      btnFilter.Location = new Point(65, 12);
      btnFilter.Name = "dr_btn";
      btnFilter.Size = new Size(72, 26);
      btnFilter.TabIndex = 4;
      btnFilter.Text = "Rules";
      btnFilter.UseVisualStyleBackColor = true;
      btnFilter.Click += new EventHandler(btnFilter_Click);
      rdblssAllRecords.AutoSize = true;
      rdblssAllRecords.Location = new Point(65, 106);
      rdblssAllRecords.Name = "rb1";
      rdblssAllRecords.Size = new Size(119, 17);
      rdblssAllRecords.TabIndex = 24;
      rdblssAllRecords.Text = "All Incidents";
      rdblssAllRecords.UseVisualStyleBackColor = true;
      rdblssAllRecords.CheckedChanged += new EventHandler(rdblssFilter_CheckedChanged);
      rdblssSpecificDeploymentRules.AutoSize = true;
      rdblssSpecificDeploymentRules.Location = new Point(65, 129);
      rdblssSpecificDeploymentRules.Name = "rb2";
      rdblssSpecificDeploymentRules.Size = new Size(289, 17);
      rdblssSpecificDeploymentRules.TabIndex = 25;
      rdblssSpecificDeploymentRules.Text = "Specific Deployment Rules";
      rdblssSpecificDeploymentRules.UseVisualStyleBackColor = true;
      rdblssSpecificDeploymentRules.CheckedChanged += new EventHandler(rdblssFilter_CheckedChanged);
      cmblssDeploymentRule.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
      cmblssDeploymentRule.DropDownStyle = ComboBoxStyle.DropDownList;
      cmblssDeploymentRule.FormattingEnabled = true;
      cmblssDeploymentRule.Location = new Point(84, 152);
      cmblssDeploymentRule.Name = "prepstrat_cmb";
      cmblssDeploymentRule.Size = new Size(253, 21);
      cmblssDeploymentRule.TabIndex = 26;
      cmblssDeploymentRule.SelectedIndexChanged += new EventHandler(cmbPrepStrat_SelectedIndexChanged);
      ImportProgress.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
      ImportProgress.Location = new Point(84, 206);
      ImportProgress.Name = "pgsar";
      ImportProgress.Size = new Size(331, 25);
      ImportProgress.TabIndex = 28;
      ImportProgress.Visible = false;
      cmblssAppRulesFilterSP.Anchor = (AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
      cmblssAppRulesFilterSP.DropDownStyle = ComboBoxStyle.DropDownList;
      cmblssAppRulesFilterSP.FormattingEnabled = true;
      cmblssAppRulesFilterSP.Items.AddRange(new object[] { "Valid Incidents", "Mutually Exclusive" });
      cmblssAppRulesFilterSP.Location = new Point(84, 179);
      cmblssAppRulesFilterSP.Name = "incident_filter_cmb";
      cmblssAppRulesFilterSP.Size = new Size(253, 21);
      cmblssAppRulesFilterSP.TabIndex = 29;
      cmblssAppRulesFilterSP.SelectedIndexChanged += new EventHandler(cmblssAppRulesFilterSP_SelectedIndexChanged);
      AutoScaleDimensions = new SizeF(6.0f, 13.0f);
      AutoScaleMode = AutoScaleMode.Font;
      ClientSize = new Size(427, 276);
      Controls.Add(cmblssAppRulesFilterSP);
      Controls.Add(ImportProgress);
      Controls.Add(cmblssDeploymentRule);
      Controls.Add(rdblssSpecificDeploymentRules);
      Controls.Add(rdblssAllRecords);
      Controls.Add(btnFilter);
      Controls.Add(ValueLabel);
      Controls.Add(NameLabel);
      Controls.Add(ValueTextBox);
      Controls.Add(NameTextBox);
      Controls.Add(btnOk);
      Controls.Add(btnCancel);
      Icon = (Icon)resources.GetObject("$this.Icon");
      MaximizeBox = false;
      MinimizeBox = false;
      Name = "WorkloadModeller";
      Text = "Create Appliance Set";
      Load += new EventHandler(frmNewsetDi_Load);
      ResumeLayout(false);
      PerformLayout();
    }
    /// <summary>
    /// Synchronized methods lock the form instance, so a Get and a Set on this form cannot run at
    /// the same time.
    /// </summary>
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal Button GetOkButton()
    {
      return btnOk;
    }
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetOkButton(Button value)
    {
      // The handler is removed from the old button before the field is replaced. Without this, the
      // old control would keep raising btnOk_Click, and setting the same button twice would attach
      // the handler twice.
      if (btnOk != null) { btnOk.Click -= new EventHandler(btnOk_Click); }
      btnOk = value;
      if (btnOk != null) { btnOk.Click += new EventHandler(btnOk_Click); }
    }
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal Button GetCancelButton()
    {
      return btnCancel;
    }
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetCancelButton(Button value)
    {
      if (btnCancel != null) { btnCancel.Click -= new EventHandler(btnCancel_Click); }
      btnCancel = value;
      if (btnCancel != null) { btnCancel.Click += new EventHandler(btnCancel_Click); }
    }
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal Button GetFiltersButton()
    {
      return btnFilter;
    }
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetFiltersButton(Button value)
    {
      if (btnFilter != null) { btnFilter.Click -= new EventHandler(btnFilter_Click); }
      btnFilter = value;
      if (btnFilter != null) { btnFilter.Click += new EventHandler(btnFilter_Click); }
    }
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal RadioButton GetWholeTableRadio()
    {
      return rdblssAllRecords;
    }
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetWholeTableRadio(RadioButton value)
    {
      // The replacement radio is wired to the shared handler, so it reads and writes
      // "AppliancesFilter" just as the original did.
      if (rdblssAllRecords != null) { rdblssAllRecords.CheckedChanged -= new EventHandler(rdblssFilter_CheckedChanged); }
      rdblssAllRecords = value;
      if (rdblssAllRecords != null) { rdblssAllRecords.CheckedChanged += new EventHandler(rdblssFilter_CheckedChanged); }
    }
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal RadioButton GetFilteredRadio()
    {
      return rdblssSpecificDeploymentRules;
    }
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetFilteredRadio(RadioButton value)
    {
      if (rdblssSpecificDeploymentRules != null) { rdblssSpecificDeploymentRules.CheckedChanged -= new EventHandler(rdblssFilter_CheckedChanged); }
      rdblssSpecificDeploymentRules = value;
      if (rdblssSpecificDeploymentRules != null) { rdblssSpecificDeploymentRules.CheckedChanged += new EventHandler(rdblssFilter_CheckedChanged); }
    }
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal ComboBox GetFieldComboBox()
    {
      return cmblssDeploymentRule;
    }
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetFieldComboBox(ComboBox value)
    {
      // A replacement combo keeps writing "AppliancesPrepStrat" whenever its selection changes,
      // including an empty value when nothing is selected.
      if (cmblssDeploymentRule != null) { cmblssDeploymentRule.SelectedIndexChanged -= new EventHandler(cmbPrepStrat_SelectedIndexChanged); }
      cmblssDeploymentRule = value;
      if (cmblssDeploymentRule != null) { cmblssDeploymentRule.SelectedIndexChanged += new EventHandler(cmbPrepStrat_SelectedIndexChanged); }
    }
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal ComboBox GetModeComboBox()
    {
      return cmblssAppRulesFilterSP;
    }
    [MethodImpl(MethodImplOptions.Synchronized)]
    internal void SetModeComboBox(ComboBox value)
    {
      // A replacement combo must list the same two items in the same order, because its handler
      // maps index 0 to "1" and every other index to "0".
      if (cmblssAppRulesFilterSP != null) { cmblssAppRulesFilterSP.SelectedIndexChanged -= new EventHandler(cmblssAppRulesFilterSP_SelectedIndexChanged); }
      cmblssAppRulesFilterSP = value;
      if (cmblssAppRulesFilterSP != null) { cmblssAppRulesFilterSP.SelectedIndexChanged += new EventHandler(cmblssAppRulesFilterSP_SelectedIndexChanged); }
    }
  }
}
