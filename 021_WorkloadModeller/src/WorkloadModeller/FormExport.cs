/*
 * Shows a dialog that turns a chosen workload into a temporary animation overlay and exports it to
 * the file picked in a CSV save dialog. On load it checks the desktop connection, fills the
 * workload list, rebuilds the extra-columns grid from the profile and restores three radio
 * choices. Each radio handler writes its choice back to the same profile keys. The export button
 * saves the grid to the profile, asks for a file name, optionally switches filters off, then
 * builds either an export table or a per-row response table through ModellerUtilities.Database.
 * The resulting overlay gets summed extra columns from the grid, is exported and removed, and
 * filters are restored.
 */
namespace WorkloadModeller
{
    #region Using Directives
    using System;
    using System.IO;
    using System.Linq;
    using System.Data;
    using System.Text;
    using System.Drawing;
    using System.Globalization;
    using System.Data.SQLite;
    using System.Windows.Forms;
    using System.Collections;
    using System.Collections.Generic;
    using System.Runtime.CompilerServices;

    using Talbenor.SIS.GisLink.Library;
    using Talbenor.WorkloadModeller.Utilities;
    
    using CWMDatabase = Talbenor.WorkloadModeller.Database;
    using CWMDatabaseDbGeneric = Talbenor.WorkloadModeller.Database.DbGeneric;
    #endregion

    public class FormExport : Form
	{
		#region private members

		/// <summary>
		/// Overlays with DatasetNo above 0 and Status of at least 1, rebuilt on each load; this
		/// list is the data source of the grid's Overlay combo column and is searched when saved
		/// rows are restored.
		/// </summary>
		private List<Overlay> listOverlays;

		#endregion

		#region Instance Constructor
		public FormExport()
		{
			this.InitializeComponent();
			this.comboBoxWorkloadOverlays.Name = "comboBoxWorkloadOverlays";
			this.buttonCreateOverlayType.Name = "buttonCreateOverlayType";
			this.buttonCancel.Name = "buttonCancel";
			this.radioButtonFiltersOff.Name = "radioButtonOverlayDatasets";
			this.radioButtonOverlayDatasets.Name = "radioButtonDataSourceRouting";
			this.radioButtonDataSourceRouting.Name = "radioButtonBigQueue";
			this.dataGridViewExtraColumns.Name = "dataGridViewExtraColumns";
			this.radioButtonMarkers.Name = "radioButtonMarkers";
			this.radioButtonLines.Name = "radioButtonLines";
			this.linkLabelFilterWarning.Name = "linkLabelFilterWarning";
		}
		#endregion
		#region Events Handlers
        /// <summary>
        /// Closes the form when the desktop is not connected or the mode check fails. Otherwise the
        /// export kind picks the captions and the profile key whose dataset name becomes the
        /// combo's initial choice; kinds not listed keep an empty name.
        /// </summary>
        private void OnLoadFormExport(object sender, System.EventArgs e)
		{
			if (!(ModellerUtilities.EnsureConnected(ClassWorkloadModeller.SisDesktop, true)))
			{
				this.Close();
			}
			else
			{
				if (!(DesktopBridge.IsModeMatch(ClassWorkloadModeller.SisDesktop, false)))
				{
					ModellerUtilities.ShowMessage("No valid dataset could be found.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					this.Close();
				}
				else
				{
					// Job and Data read the F key, and Vehicle reads the V key and also preloads
					// the hidden output-file label.
					string strEnquiryType = String.Empty;

					if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.Job)
					{
						this.buttonCreateOverlayType.Text = "Export";
						this.Text = "Export Workload";
						strEnquiryType = DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, "REG_RADIO_OPTION_F_DATASET_NAME", String.Empty);
					}
					else if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.Vehicle)
					{
						this.buttonCreateOverlayType.Text = "Export";
						this.Text = "Export Vehicle Workload";
						strEnquiryType = DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, "REG_RADIO_OPTION_V_DATASET_NAME", String.Empty);
						this.fileNameLabel.Text = DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, "REG_RADIO_OPTION_V_OUTPUT_FILE", String.Empty);
					}
					else if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.Data)
					{
						strEnquiryType = DesktopBridge.GetProfileString(ClassWorkloadModeller.SisDesktop, "REG_RADIO_OPTION_F_DATASET_NAME", String.Empty);
					}

					ModellerUtilities.PopulateTableCombo(ClassWorkloadModeller.SisDesktop, this.comboBoxWorkloadOverlays, strEnquiryType);
					
					this.OnLoadDataGridViewExtraColumns(this.dataGridViewExtraColumns);

					// A missing key defaults to OFF, so a first run selects the workload
					// animation. Setting Checked raises the radio's CheckedChanged handler, which
					// writes the same value back and enables or disables profilePanel to match.
					if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(ClassWorkloadModeller.SisDesktop.GetProfileStr("REG_OVERLAY_FILTERS_ON_EXPORT", "REG_OVERLAY_FILTERS_OFF"), "REG_OVERLAY_FILTERS_OFF", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
					{
						this.radioButtonLines.Checked = true;
					}
					else
					{
						this.radioButtonMarkers.Checked = true;
					}

					// With no stored value the default compares equal, so the manual-selection
					// radio is checked; any other stored value selects automatic routing.
					if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(ClassWorkloadModeller.SisDesktop.GetProfileStr("REG_OP_SCHEDULED_FORCED_EXPORT", "REG_OP_BIG_QUEUE_FORCED_EXPORT"), "REG_OP_BIG_QUEUE_FORCED_EXPORT", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
					{
						this.radioButtonOverlayDatasets.Checked = true;
					}
					else
					{
						this.radioButtonDataSourceRouting.Checked = true;
					}

					// The default selects "No Filters."; only a stored VIEW_IN_WORKLOADMODELLER
					// value selects the full-workload radio. The choice round-trips through
					// OnCheckedChangedFiltersDuringExport.
					if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(ClassWorkloadModeller.SisDesktop.GetProfileStr("REG_OUTPUT_TYPE_EXPORT", "REG_OUTPUT_TYPE_EXPORT_CREATE_OVERLAY"), "REG_OUTPUT_TYPE_EXPORT_CREATE_OVERLAY", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
					{
						this.radioButtonFiltersOff.Checked = true;
					}
					else
					{
						this.defaultRadio.Checked = true;
					}
				}
			}
		}
		private void OnClickButtonCancel(object sender, System.EventArgs e)
		{
			this.Close();
		}
		/// <summary>
		/// Rebuilds listOverlays from the desktop and binds it to the Overlay column before any
		/// saved row is restored, so restored cells hold objects that exist in the column's list.
		/// </summary>
		private void OnLoadDataGridViewExtraColumns(DataGridView dataGridView)
		{
			this.listOverlays = new List<Overlay>();
			
			for (int i = 0; i < ClassWorkloadModeller.SisDesktop.GetInt(4, 0, "nOverlays") ; i++)
			{
				Overlay overlay = new Overlay(ClassWorkloadModeller.SisDesktop, i);
				
				// Overlays that fail either test never appear in the grid, so saved rows naming
				// them are not restored.
				if ((overlay.DatasetNo > 0) && (overlay.Status >= 1))
				{
					this.listOverlays.Add(overlay);
				}
			}

			DataGridViewComboBoxColumn dataGridViewComboBoxColumn = (DataGridViewComboBoxColumn)dataGridView.Columns["Overlay"];
			dataGridViewComboBoxColumn.DataPropertyName = "Overlay";
			dataGridViewComboBoxColumn.DisplayMember = "szLegend";
			dataGridViewComboBoxColumn.ValueMember = "value";
			dataGridViewComboBoxColumn.DataSource = this.listOverlays;
            
			try
			{
				// The profile holds one row per line, with the overlay name and the column
				// description separated by a tab, as written by PopulateUserSettingsArrayList. An
				// empty value yields a single empty line, which can only match an overlay whose
				// name is empty.
				string[] arrOverlayRow = ClassWorkloadModeller.SisDesktop.GetProfileStr("REG_RADIO_OPTION_F_DATASET_COLUMNS", String.Empty).Split(new string[] { "\r\n", "\n", "\r" }, StringSplitOptions.None);
				
				foreach (var row in arrOverlayRow)
				{
					string[] overLayRow = row.Split(new string[] { "\t" }, StringSplitOptions.None);
					
					foreach (Overlay overlay in this.listOverlays)
					{
						// Both names are compared ignoring case, kana type and width. A line
						// without a tab throws on the second index only after its name matches;
						// the catch below then ends the restore and keeps the rows added so far.
						if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(overlay.Name ?? String.Empty, overLayRow[0] ?? String.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
						{
                            foreach (SchemaColumn schemaColumn in overlay.SchemaColumns)
							{
								if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(schemaColumn.Description ?? String.Empty, overLayRow[1] ?? String.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
								{
									// Setting cell 0 below raises CellValueChanged, whose handler
									// binds cell 1's list to this overlay's schema columns. That
									// binding must happen before the schema column is assigned to
									// cell 1.
									this.dataGridViewExtraColumns.Rows.Add();
									// The grid keeps its blank new-row placeholder last, so the
									// row just added sits one before it: with one real row added,
									// RowCount is 2 and the index is 0.
									int RowIndex = this.dataGridViewExtraColumns.RowCount - 2;
									this.dataGridViewExtraColumns.Rows[RowIndex].Cells[0].Value = overlay;
									this.dataGridViewExtraColumns.Rows[RowIndex].Cells[1].Value = schemaColumn;
									// Only the first schema column whose description matches is
									// used for each saved line.
									break;
								}
							}
						}
					}
				}
			}
			catch (Exception)
			{
				//ignored
			}
		}
		/// <summary>
		/// Fires for every cell change, including those made in code. A change in the Overlay
		/// column clears the Column cell first, so a column from the previously chosen overlay is
		/// not kept, then offers only the new overlay's schema columns.
		/// </summary>
		private void OnChangedWorkloadOverlays(object sender, DataGridViewCellEventArgs e)
		{
			if ((e.ColumnIndex == 0) && (e.RowIndex != -1))
			{
				try
				{
					// Clearing this cell raises the event again with column 1, which skips this
					// branch and only refreshes the warning link.
					this.dataGridViewExtraColumns.Rows[e.RowIndex].Cells[1].Value = null;
					DataGridViewComboBoxCell nextCell = (DataGridViewComboBoxCell)this.dataGridViewExtraColumns.Rows[e.RowIndex].Cells[1];
					nextCell.DisplayMember = "Description";
					nextCell.ValueMember = "value";
					Overlay selectedOverlay = (Overlay)this.dataGridViewExtraColumns.Rows[e.RowIndex].Cells[0].Value;
					nextCell.DataSource = selectedOverlay.SchemaColumns;
				}
				catch (Exception)
				{
					//ignored
				}
			}
			// Runs for edits in either column, so the filter-note link follows every change.
			this.EnableDisableUserOptions();
		}
		/// <summary>
		/// Stores the chosen workload name under the F dataset key for the next load; clearing the
		/// selection stores an empty name and removes the tooltip.
		/// </summary>
		private void OnChangedComboBoxItem(object sender, EventArgs e)
		{
			if (this.comboBoxWorkloadOverlays.SelectedIndex == -1)
			{
				DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, "REG_RADIO_OPTION_F_DATASET_NAME", String.Empty);
				this.toolTip.SetToolTip(this.comboBoxWorkloadOverlays, String.Empty);
			}
			else
			{
				DesktopBridge.SetProfileString(ClassWorkloadModeller.SisDesktop, "REG_RADIO_OPTION_F_DATASET_NAME", this.comboBoxWorkloadOverlays.SelectedItem.ToString());
				this.toolTip.SetToolTip(this.comboBoxWorkloadOverlays, ModellerUtilities.FormatDateRangeText(this.comboBoxWorkloadOverlays.SelectedItem.ToString()));
			}
		}
		/// <summary>
		/// Both output-type radios share this handler, so it reads the current state rather than
		/// the sender. profilePanel holds the routing choice, which only the events branch of the
		/// export uses, so it is enabled only in that mode.
		/// </summary>
		private void OnCheckedChangedOutputtypeRadioButtons(object sender, EventArgs e)
		{
			if (this.radioButtonLines.Checked)
			{
				ClassWorkloadModeller.SisDesktop.SetProfileStr("REG_OVERLAY_FILTERS_ON_EXPORT", "REG_OVERLAY_FILTERS_OFF");
				this.profilePanel.Enabled = false;
				return;
			}
			ClassWorkloadModeller.SisDesktop.SetProfileStr("REG_OVERLAY_FILTERS_ON_EXPORT", "REG_OVERLAY_FILTERS_ON");
			this.profilePanel.Enabled = true;
		}
		/// <summary>
		/// Shared by both routing radios and raised for the radio being unchecked as well as the
		/// one being checked.
		/// </summary>
		private void OnCheckedChangedWorkloadMethodRadioButtons(object sender, EventArgs e)
		{
			// The profile is written only when the stored method differs from the one now selected.
			if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(ClassWorkloadModeller.SisDesktop.GetProfileStr("REG_OP_SCHEDULED_FORCED_EXPORT", String.Empty), this.radioButtonDataSourceRouting.Checked ? "REG_OP_DATA_SOURCE_ROUTING_FORCED_EXPORT" : "REG_OP_BIG_QUEUE_FORCED_EXPORT", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
			{
				if (this.radioButtonDataSourceRouting.Checked)
				{
					ClassWorkloadModeller.SisDesktop.SetProfileStr("REG_OP_SCHEDULED_FORCED_EXPORT", "REG_OP_DATA_SOURCE_ROUTING_FORCED_EXPORT");
					return;
				}
				ClassWorkloadModeller.SisDesktop.SetProfileStr("REG_OP_SCHEDULED_FORCED_EXPORT", "REG_OP_BIG_QUEUE_FORCED_EXPORT");
			}
		}
		/// <summary>
		/// Stores CREATE_OVERLAY when "No Filters." is checked and VIEW_IN_WORKLOADMODELLER
		/// otherwise; OnLoadFormExport reads the same key.
		/// </summary>
		private void OnCheckedChangedFiltersDuringExport(object sender, EventArgs e)
		{
			if (this.radioButtonFiltersOff.Checked)
			{
				ClassWorkloadModeller.SisDesktop.SetProfileStr("REG_OUTPUT_TYPE_EXPORT", "REG_OUTPUT_TYPE_EXPORT_CREATE_OVERLAY");
				return;
			}
			ClassWorkloadModeller.SisDesktop.SetProfileStr("REG_OUTPUT_TYPE_EXPORT", "REG_OUTPUT_TYPE_EXPORT_VIEW_IN_WORKLOADMODELLER");
		}
		/// <summary>
		/// Validates the selection, saves the grid rows to the profile, obtains the output path,
		/// then builds a temporary overlay in one of two ways. When an overlay was made, the grid's
		/// extra columns are added, the overlay is exported to the chosen file and removed, and the
		/// filter state is restored.
		/// </summary>
		private void OnClickCreateOverlayType(object sender, EventArgs e)
		{
			int OverlayNo = -1;
			// Convert.ToString turns a null selection into an empty string, so an empty combo is
			// caught by the check below.
			string strWorkloadName = System.Convert.ToString(this.comboBoxWorkloadOverlays.SelectedItem);

			if (String.IsNullOrEmpty(strWorkloadName))
			{
				ModellerUtilities.ShowMessage("Please select a workload to export.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			
			// The grid is saved before the dialog, so rows entered are kept even when the user
			// cancels the save.
			this.PopulateUserSettingsArrayList();
			
			SaveFileDialog saveFileDialog;
			// Created before the dialog so that AllFiltersAreOff can shape the suggested file
			// name; the same instance later switches filters off and restores them.
			Filters filters = new Filters(ClassWorkloadModeller.SisDesktop);

			string strApplicationToolTip = String.Empty;
			// The flag passed is true when "No Filters" is checked or every filter is off, and
			// then the suggested name carries "(no filter)".
			string strOutputFileName = this.FormatOutputFileName(this.radioButtonFiltersOff.Checked | filters.AllFiltersAreOff, ref strApplicationToolTip);
			saveFileDialog = new SaveFileDialog();
			saveFileDialog.Title = strOutputFileName;
			// The dialog asks before overwriting, and the confirmed file is deleted so the export
			// starts from no file. A failed delete stops here, before any table, view or overlay
			// is created.
			saveFileDialog.OverwritePrompt = true;
			saveFileDialog.Filter = "CSV Files (*.csv)|*.csv";
			saveFileDialog.FilterIndex = 1;
			saveFileDialog.FileName = strOutputFileName;

			if (saveFileDialog.ShowDialog() == DialogResult.OK)
			{
				// The hidden label carries the chosen path to the export call at the end.
				this.fileNameLabel.Text = saveFileDialog.FileName;
				if (File.Exists(this.fileNameLabel.Text) == true)
				{
					try
					{
						File.Delete(this.fileNameLabel.Text);
					}
					catch (Exception ex)
					{
						ModellerUtilities.ShowMessage(String.Format("The existing file could not be deleted: {0}", ex.Message), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
						return;
					}
				}
			}
			else
			{
				return;
			}
			
			bool bFullWorkloadName = true;
			
			// The exact text "FULL WORKLOAD" in any case becomes "Full Workload"; any other name
			// gets a prefix, so "North" becomes "Workload_North" and selects the aggregate path
			// below.
			if (strWorkloadName.ToUpper() == "FULL WORKLOAD")
			{
				strWorkloadName = "Full Workload";
			}
			else
			{
				strWorkloadName = "Workload_" + strWorkloadName;
				bFullWorkloadName = false;
			}
			
			// Shared state: AddVehicleAndBaseInfo later receives this name through
			// ModellerUtilities.ScratchText.
			ModellerUtilities.ScratchText = strWorkloadName;
			
			if (strWorkloadName.StartsWith("Full Workload", StringComparison.OrdinalIgnoreCase))
			{
				string vehicleName = this.comboBoxWorkloadOverlays.SelectedItem.ToString();
			}
			
			Cursor.Current = Cursors.WaitCursor;

			// Filters switched off here are restored by SetFilters at the end. The early returns
			// below, taken when response rules fail to load, restore them first.
			if (this.radioButtonFiltersOff.Checked)
			{
				filters.SetFiltersOff();
			}

			// Workload animation path: a filtered view of the workload feeds one export table,
			// Full Workload as a plain table and any other workload as an aggregate keyed by the
			// selected name.
			if (this.radioButtonLines.Checked)
			{
				string ViewName = ModellerUtilities.Database.CreateFilteredView(ClassWorkloadModeller.SisDesktop, strWorkloadName, true, string.Empty);

				bool res = true;

				if (bFullWorkloadName)
				{
					res = ModellerUtilities.Database.CreateExportTable(CWMDatabase.TableType.AnimationGis, ViewName, string.Empty);
				}
				else
				{
					res = ModellerUtilities.Database.CreateExportTable(CWMDatabase.TableType.AnimationGisAggregate, ViewName, Convert.ToString(this.comboBoxWorkloadOverlays.SelectedItem));
				}
				if (res)
				{
					// CreatedTableOrView is read straight after the create call that set it. The
					// overlay is built from the table, after which the table can be dropped.
					OverlayNo = ModellerUtilities.Database.AddOverlay(ClassWorkloadModeller.SisDesktop, ModellerUtilities.Database.CreatedTableOrView, "Animation", string.Empty, 0, true);
					ModellerUtilities.SetupOverlayFormula(ClassWorkloadModeller.SisDesktop, OverlayNo, "Animation");
					ModellerUtilities.Database.DropTable(ModellerUtilities.Database.CreatedTableOrView);
				}
				// The view is dropped even when the export table could not be created; OverlayNo
				// then stays -1 and no file is written.
				ModellerUtilities.Database.DropView(ViewName);
			}
			else
			{
				#region line based animation

				// The routing radio picks the rule set. Automatic routing matches rows by incident
				// description and also needs response categories; manual selection matches by
				// SecondaryAbsolutePosition. If the rules fail to load, filters are restored and
				// the method returns before any view is made.
				bool bFilteredDescriptions = this.radioButtonDataSourceRouting.Checked;
				ArrayList al = new ArrayList();
				List<ModellerUtilities.ResponseRule> listExtraOverlayFields = new List<ModellerUtilities.ResponseRule>();

				if (bFilteredDescriptions)
				{
					if (ModellerUtilities.LoadResponseRules(listExtraOverlayFields, "FilteredDatasets") == false)
					{
						filters.SetFilters();
						Cursor.Current = Cursors.Default;
						return;
					}
					ModellerUtilities.LoadResponseCategories(al);
				}
				else
				{
					if (ModellerUtilities.LoadResponseRules(listExtraOverlayFields, "RemainingDatasets") == false)
					{
						filters.SetFilters();
						Cursor.Current = Cursors.Default;
						return;
					}
				}

				string ViewName = ModellerUtilities.Database.CreateFilteredView(ClassWorkloadModeller.SisDesktop, strWorkloadName, true, string.Empty);
				// If the raw table cannot be created, only the view is dropped and OverlayNo stays
				// -1, so no export follows.
				if (ModellerUtilities.Database.CreateTable(null, CWMDatabase.TableType.AnimationLineRaw, string.Empty, string.Empty))
				{
					string RawTableName = ModellerUtilities.Database.CreatedTableOrView;
                    var frm = new frmProcessing();
                    frm.StartPosition = FormStartPosition.CenterScreen;
                    frm.Text = "Creating animation...";
                    // The bar runs from 0 to 100 while rows are processed; the five finishing
                    // steps then set 102, 104, 106, 108 and 110.
                    frm.Progress.Maximum = 110;
                    frm.Show();

					int res = ModellerUtilities.Database.Count(CWMDatabase.Count.Rows, ViewName, string.Empty);
					// One percent of the row count, at least 1. With 2,500 rows the bar moves one
					// step every 25 rows and reaches 100 at the last row; with 50 rows the
					// interval is 1 and the bar stops at 50.
					int progressInterval = res / 100;
					if (progressInterval < 1)
					{
						progressInterval = 1;
					}
					int progressIntervalValue = 1;

					long CurrentCallId = -1;
					long callId;
					int SequenceCounter = 0;
					int RecordCount = 0;
					bool bUserAborted = false;
					var Conts = ModellerUtilities.Database.GetData(CWMDatabase.Select.FilteredLinesExport, ViewName);

					DataTable Contams = Conts;
					for (int j = 0; j < Contams.Rows.Count; j++)
					{
						// SequenceCounter numbers the rows of each call from 1 and restarts when
						// CallId changes, so calls 7, 7, 9 give 1, 2, 1. This relies on the rows
						// of one call being adjacent in the returned table.
						callId = Convert.ToInt32(Contams.Rows[j]["CallId"]);

						if (callId != CurrentCallId)
						{
							//new call start the sequen
							SequenceCounter = 0;
							CurrentCallId = callId;
						}
						SequenceCounter++;

						bool bValidEntry = false;

						DateTime dtRefLine = Convert.ToDateTime(Contams.Rows[j]["DateTimeAT"]);
						// OADate values are days, so the difference times 1440 gives minutes from
						// the in-attendance time to this row's time: half an hour apart is
						// 0.0208333 days, or 30 minutes. This stays the value unless a relative
						// target supplies a different reference.
						double dblMinutesSinceAbsoluteRef = (dtRefLine.ToOADate() - Convert.ToDateTime(Contams.Rows[j]["DateTimeInAttendance"]).ToOADate()) * 24.0 * 60.0;
						string strAbsoluteRef = Convert.ToString(Contams.Rows[j]["AbsoluteRef"]);

						// Only descriptions that map to a non-empty response category are matched
						// against the rules, using the description and the row's place in its
						// call.
						if (bFilteredDescriptions)
						{
							if (string.IsNullOrEmpty(ModellerUtilities.LookupResponseValue(al, Convert.ToString(Contams.Rows[j]["IncidentDescription"]))) == false)
							{
								CWMDatabaseDbGeneric.ResponseTarget point = null;

								if (ModellerUtilities.FindResponseTarget(listExtraOverlayFields, Convert.ToString(Contams.Rows[j]["IncidentDescription"]), SequenceCounter, ref point))
								{
									// A relative target measures from the in-attendance time of
									// its preceding absolute position in the same call; if that
									// time cannot be found, the minutes computed above are kept.
									if (point.IsRelative)
									{
										DateTime dtAbsoluteRef = DateTime.MinValue;
										if (ModellerUtilities.Database.GetInAttendanceDateTime(ViewName, Convert.ToInt32(callId), point.PrecedingAbsolutePosition, out dtAbsoluteRef))
										{
											dtRefLine = Convert.ToDateTime(Contams.Rows[j]["DateTimeAT"]);
											dblMinutesSinceAbsoluteRef = (dtRefLine.ToOADate() - dtAbsoluteRef.ToOADate()) * 24.0 * 60.0;
										}
									}
									if (ModellerUtilities.SaveAttendanceResponse(RawTableName, callId, SequenceCounter, point, dblMinutesSinceAbsoluteRef, strAbsoluteRef, Convert.ToDateTime(Contams.Rows[j]["DateTimeInAttendance"]), Convert.ToDateTime(Contams.Rows[j]["DateTimeArrival"]), Convert.ToDateTime(Contams.Rows[j]["DateTimeDepart"]), Convert.ToString(Contams.Rows[j]["CallJourneyKey"]), Convert.ToDateTime(Contams.Rows[j]["DateTimeAT"])) == false)
									{
										// A failed save ends the loop; bUserAborted stays false,
										// so the finishing steps below still run on the rows
										// already saved.
										break;
									}
									bValidEntry = true;
								}
							}
						}
						else
						{
							string secondaryAbsolutePosition = string.Empty;
							// A null SecondaryAbsolutePosition is treated as empty, so the row
							// skips the rule lookup and is saved without a target below.
							if (Contams.Rows[j]["SecondaryAbsolutePosition"] != DBNull.Value)
							{
								secondaryAbsolutePosition = Convert.ToString(Contams.Rows[j]["SecondaryAbsolutePosition"]);
							}

							if (!string.IsNullOrEmpty(secondaryAbsolutePosition))
							{
								CWMDatabaseDbGeneric.ResponseTarget point = null;

								if (ModellerUtilities.FindResponseTarget(listExtraOverlayFields, secondaryAbsolutePosition, SequenceCounter, ref point))
								{
									if (point.IsRelative)
									{
										DateTime dtAbsoluteRef = DateTime.MinValue;

										if (ModellerUtilities.Database.GetInAttendanceDateTime(ViewName, Convert.ToInt32(callId), point.PrecedingAbsolutePosition, out dtAbsoluteRef))
										{
											dtRefLine = Convert.ToDateTime(Contams.Rows[j]["DateTimeAT"]);
											dblMinutesSinceAbsoluteRef = (dtRefLine.ToOADate() - dtAbsoluteRef.ToOADate()) * 24.0 * 60.0;
										}
									}
									if (ModellerUtilities.SaveAttendanceResponse(RawTableName, callId, SequenceCounter, point, dblMinutesSinceAbsoluteRef, strAbsoluteRef, Convert.ToDateTime(Contams.Rows[j]["DateTimeInAttendance"]), Convert.ToDateTime(Contams.Rows[j]["DateTimeArrival"]), Convert.ToDateTime(Contams.Rows[j]["DateTimeDepart"]), Convert.ToString(Contams.Rows[j]["CallJourneyKey"]), Convert.ToDateTime(Contams.Rows[j]["DateTimeAT"])) == false)
									{
										break;
									}
									bValidEntry = true;
								}
							}
						}
						// Rows with no matching target are still saved, with an empty
						// ResponseTarget, so each processed row reaches the raw table once.
						if (bValidEntry == false)
						{
							if (ModellerUtilities.SaveAttendanceResponse(RawTableName, callId, SequenceCounter, new CWMDatabaseDbGeneric.ResponseTarget(), dblMinutesSinceAbsoluteRef, strAbsoluteRef, Convert.ToDateTime(Contams.Rows[j]["DateTimeInAttendance"]), Convert.ToDateTime(Contams.Rows[j]["DateTimeArrival"]), Convert.ToDateTime(Contams.Rows[j]["DateTimeDepart"]), Convert.ToString(Contams.Rows[j]["CallJourneyKey"]), Convert.ToDateTime(Contams.Rows[j]["DateTimeAT"])) == false)
							{
								break;
							}
						}
						RecordCount++;
						// The bar is never pushed past 100, since the values above it belong to
						// the finishing steps.
						if ((RecordCount % progressInterval) == 0)
						{
							if (frm.Progress.Value <= 100 - progressIntervalValue)
							{
								frm.Progress.Value += progressIntervalValue;
							}

                            // The loop runs on the UI thread; pumping messages here repaints the
                            // progress form and lets a Cancel click set CancelClicked before it is
                            // checked.
                            Application.DoEvents();
							
                            if (frm.CancelClicked)
							{
								bUserAborted = true;
								break;
							}
						}
					}
					// Only a Cancel click skips the finishing steps. The Cancel button is disabled
					// first, since the steps that follow do not check it.
					if (bUserAborted == false)
					{
						frm.GetCancelButton().Enabled = false;
						ModellerUtilities.Database.AddVehicleAndBaseInfo(ModellerUtilities.ScratchText, RawTableName);
						frm.Progress.Value = 102;

						// The view over the raw table becomes the overlay and is dropped once the
						// overlay, its formula and its extra column are set up; the raw table is
						// dropped on every path.
						ModellerUtilities.Database.CreateView(CWMDatabase.ViewType.AnimationLinesExport, string.Empty, RawTableName);
						string AnimationView = ModellerUtilities.Database.CreatedTableOrView;
						frm.Progress.Value = 104;

						OverlayNo = ModellerUtilities.Database.AddOverlay(ClassWorkloadModeller.SisDesktop, AnimationView, "Animation", string.Empty, 0, true);
						frm.Progress.Value = 106;
						ModellerUtilities.SetupOverlayFormula(ClassWorkloadModeller.SisDesktop, OverlayNo, "Animation");
						frm.Progress.Value = 108;
						AddOverlayColumns(OverlayNo);
						frm.Progress.Value = 110;
						ModellerUtilities.Database.DropView(AnimationView);
					}
					ModellerUtilities.Database.DropTable(RawTableName);
					frm.Close();
					frm.Dispose();
                }
				ModellerUtilities.Database.DropView(ViewName);
				#endregion
			}

			// -1 means no overlay was made: a failed create, or a Cancel click in the events loop.
			if (OverlayNo != -1)
			{
	            // Extra columns are added before the export so that they appear in the file; the
	            // overlay is removed afterwards, so it exists only for this export.
	            this.SetAggregation(OverlayNo);

				ModellerUtilities.ExportToExcel(ClassWorkloadModeller.SisDesktop, OverlayNo, this.fileNameLabel.Text, true, strApplicationToolTip);
				ClassWorkloadModeller.SisDesktop.RemoveOverlay(OverlayNo);
			}

			// Reached on every path after filters may have been switched off, except the two
			// rule-load returns above, which restore them themselves.
			filters.SetFilters();
			Cursor.Current = Cursors.Default;
		}

        /// <summary>
        /// For each grid row with both cells set, appends a column to the overlay's schema that
        /// sums the chosen column from the chosen overlay, headed by the column's description. Rows
        /// with an empty cell, including the new-row placeholder, add nothing.
        /// </summary>
        private void SetAggregation(int overlayID)
        {
            foreach (DataGridViewRow row in this.dataGridViewExtraColumns.Rows)
            {
                Overlay ov = (Overlay)row.Cells[0].Value;
                SchemaColumn cmn = (SchemaColumn)row.Cells[1].Value;
                if ((ov != null) && (cmn != null))
                {
                    // An overlay named "Stations" and a column formula "Pumps" give "SUM (Pumps)
                    // FROM Stations".
                    string script = string.Format("SUM ({1}) FROM {0}", ov.Name, cmn.Formula);

                    // The schema is fetched, loaded, changed, stored and set back for each row, so
                    // each insert sees the columns added by the rows before it.
                    ClassWorkloadModeller.SisDesktop.GetOverlaySchema(overlayID, "Schema");
                    ClassWorkloadModeller.SisDesktop.LoadSchema("Schema");

                    int NumberOfSchemaColumns = ClassWorkloadModeller.SisDesktop.GetInt(11, 0, "nIColumn");

                    // The column count is used as the index, so the new column goes after the last
                    // one.
                    int InsertColumnIndex = NumberOfSchemaColumns;
                    ClassWorkloadModeller.SisDesktop.InsertSchemaColumn(script, InsertColumnIndex);
                    ClassWorkloadModeller.SisDesktop.SetStr(12, InsertColumnIndex, "szHeading", cmn.Description);
                    ClassWorkloadModeller.SisDesktop.StoreSchema("Schema");
                    ClassWorkloadModeller.SisDesktop.SetOverlaySchema(overlayID, "Schema");
                }
            }
        }

        /// <summary>
        /// Builds the name suggested in the save dialog and sets the tooltip text passed on to the
        /// export. The selected item must not be null, which the caller checks first.
        /// </summary>
        private string FormatOutputFileName(bool noFilter, ref string strApplicationToolTip)
		{
			string outpuptFileName = null;

			// Each name combines the workload, the output type and the filter flag. "North" with
			// events and no filter gives "Workload Events (no filter) - North" and the tooltip
			// "North"; a full workload always gives the tooltip "Full Workload".
			if(string.Equals(this.comboBoxWorkloadOverlays.SelectedItem.ToString(), "FULL WORKLOAD", StringComparison.OrdinalIgnoreCase))
			{
				if (this.radioButtonLines.Checked)
				{
					if(noFilter == false)
					{
						outpuptFileName = "Full Workload Animation";
						strApplicationToolTip = "Full Workload";
					}
					else
					{
						outpuptFileName = "Full Workload Animation (no filter)";
						strApplicationToolTip = "Full Workload";
					}
				}
				else
				{
					if(noFilter == false)
					{
						outpuptFileName = "Full Workload Events";
						strApplicationToolTip = "Full Workload";
					}
					else
					{
						outpuptFileName = "Full Workload Events (no filter)";
						strApplicationToolTip = "Full Workload";
					}
				}
			}
			else
			{
				if (this.radioButtonLines.Checked)
				{
					if(noFilter == false)
					{
						outpuptFileName = "Workload Animation - " + this.comboBoxWorkloadOverlays.SelectedItem?.ToString();
						strApplicationToolTip = Convert.ToString(this.comboBoxWorkloadOverlays.SelectedItem);
					}
					else
					{
						outpuptFileName = "Workload Animation (no filter) - " + this.comboBoxWorkloadOverlays.SelectedItem?.ToString();
						strApplicationToolTip = Convert.ToString(this.comboBoxWorkloadOverlays.SelectedItem);
					}
				}
				else
				{
					if(noFilter == false)
					{
						outpuptFileName = "Workload Events - " + this.comboBoxWorkloadOverlays.SelectedItem?.ToString();
						strApplicationToolTip = Convert.ToString(this.comboBoxWorkloadOverlays.SelectedItem);
					}
					else
					{
						outpuptFileName = "Workload Events (no filter) - " + this.comboBoxWorkloadOverlays.SelectedItem?.ToString();
						strApplicationToolTip = Convert.ToString(this.comboBoxWorkloadOverlays.SelectedItem);
					}
				}
			}
			return (outpuptFileName);
		}
				
        /// <summary>
        /// Inserts a "Cdc" column headed "Description" into the overlay's schema, then fills it
        /// from each item's IncidentDescription through the "Animation" list. Only the events path
        /// calls it.
        /// </summary>
        private void AddOverlayColumns(int iOverlayID)
		{
			ClassWorkloadModeller.SisDesktop.GetOverlaySchema(iOverlayID, "Schema");
			ClassWorkloadModeller.SisDesktop.LoadSchema("Schema");
			
			int iNumberOfSchemaColumns = ClassWorkloadModeller.SisDesktop.GetInt(11, 0, "nIColumn");
            // Position 6 is used when the schema has at least that many columns; with 4 columns
            // the new one goes at index 4, the end.
            int iInsertColumnIndex = 6;

			if (iInsertColumnIndex > iNumberOfSchemaColumns)
			{
				iInsertColumnIndex = iNumberOfSchemaColumns;
			}
			ClassWorkloadModeller.SisDesktop.InsertSchemaColumn("Cdc", iInsertColumnIndex);
			ClassWorkloadModeller.SisDesktop.SetStr(12, iInsertColumnIndex, "szHeading", "Description");
			ClassWorkloadModeller.SisDesktop.StoreSchema("Schema");
			ClassWorkloadModeller.SisDesktop.SetOverlaySchema(iOverlayID, "Schema");

			// The formula is set only when the scan puts at least one item in the list, which is
			// then emptied.
			if(ClassWorkloadModeller.SisDesktop.ScanOverlay("Animation", iOverlayID, string.Empty,  string.Empty) > 0)
			{
				DesktopBridge.SetListFormula(ClassWorkloadModeller.SisDesktop, "Animation", "Cdc", "IncidentDescription");
				ClassWorkloadModeller.SisDesktop.EmptyList("Animation");
			}
					
		}

        /// <summary>
        /// Shows the filter note when any grid row names an overlay whose dataset class is neither
        /// SourceRouting nor BigQueue, compared ignoring case, kana type and width. Rows with no
        /// overlay are skipped, so an empty grid hides the link.
        /// </summary>
        private void EnableDisableUserOptions()
        {
            bool bAllowOptions = false;
            foreach (DataGridViewRow row in this.dataGridViewExtraColumns.Rows)
            {
                Overlay ov = (Overlay)row.Cells[0].Value;
                SchemaColumn cmn = (SchemaColumn)row.Cells[1].Value;
				// The single & binds tighter than &&, so both class tests run only after the null
				// check.
				if ((ov != null) && System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(ov.DatasetClass, "SourceRouting", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0 &
					System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(ov.DatasetClass, "BigQueue", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
				{
                    bAllowOptions = true;
                    break;
                }
            }
            this.linkLabelFilterWarning.Visible = bAllowOptions;
        }

        private void OnLinkClickFilterWarning(object sender, LinkLabelLinkClickedEventArgs e)
        {
            StringBuilder mainComponent = new StringBuilder("Some of the selected overlays are not part of the workload data.");
            mainComponent.Append('\n');
            mainComponent.Append('\n');
            mainComponent.Append("Workload filters are not applied to the additional columns taken from these overlays.");
            ModellerUtilities.ShowMessage(mainComponent.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        /// <summary>
        /// Row additions and removals, including the grid's own new-row placeholder, refresh the
        /// link along with cell edits.
        /// </summary>
        private void DataGridViewExtraColumns_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            EnableDisableUserOptions();
        }

        private void DataGridViewExtraColumns_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            EnableDisableUserOptions();
        }

        /// <summary>
        /// Writes the complete grid rows to the profile as overlay name, tab, column description,
        /// with a newline between rows, the format the load step splits apart. Two rows give
        /// "Stations\tPumps\nDepots\tCrews"; an empty grid writes an empty string.
        /// </summary>
        private void PopulateUserSettingsArrayList()
        {
            StringBuilder settingStringBuilder = new StringBuilder();
            foreach (DataGridViewRow row in this.dataGridViewExtraColumns.Rows)
            {
                Overlay ov = (Overlay)row.Cells[0].Value;
                SchemaColumn cmn = (SchemaColumn)row.Cells[1].Value;
                if ((ov != null) && (cmn != null))
                {
                    if (settingStringBuilder.Length > 0)
                    {
                        settingStringBuilder.Append('\n');
                    }
                    settingStringBuilder.AppendFormat("{0}\t{1}", ov.Name, cmn.Description);
                }
            }
            ClassWorkloadModeller.SisDesktop.SetProfileStr("REG_RADIO_OPTION_F_DATASET_COLUMNS", settingStringBuilder.ToString());
        }

        #endregion

        #region Dispose
        /// <summary>
        /// Disposes the designer components when called from Dispose, and always lets the base
        /// class release the form.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && (components != null))
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}
		#endregion

		#region Designer Stuff
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.Label filterLabel;
		private System.Windows.Forms.ComboBox comboBoxWorkloadOverlays;
		private System.Windows.Forms.Button buttonCreateOverlayType;
		private System.Windows.Forms.Button buttonCancel;
		/// <summary>
		/// Hidden; holds the output path chosen in the save dialog, which the export call reads. In
		/// vehicle mode it is preloaded from the profile on load.
		/// </summary>
		internal System.Windows.Forms.Label fileNameLabel;
		internal System.Windows.Forms.GroupBox outputGroup;
		internal System.Windows.Forms.RadioButton defaultRadio;
		private System.Windows.Forms.RadioButton radioButtonFiltersOff;
		internal System.Windows.Forms.Panel profilePanel;
		private System.Windows.Forms.RadioButton radioButtonOverlayDatasets;
		private System.Windows.Forms.RadioButton radioButtonDataSourceRouting;
		internal System.Windows.Forms.GroupBox gridGroup;
		private System.Windows.Forms.DataGridView dataGridViewExtraColumns;
		internal System.Windows.Forms.DataGridViewComboBoxColumn overlayColumn;
		internal System.Windows.Forms.DataGridViewComboBoxColumn columnColumn;
		internal System.Windows.Forms.DataGridViewTextBoxColumn descriptionColumn; 
		internal System.Windows.Forms.GroupBox modeGroup;
		private System.Windows.Forms.RadioButton radioButtonMarkers;
		private System.Windows.Forms.RadioButton radioButtonLines;
		internal System.Windows.Forms.ToolTip toolTip;
		private System.Windows.Forms.LinkLabel linkLabelFilterWarning;
		#endregion

		#region Method InitializeComponent
        [System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormExport));
			this.filterLabel = new System.Windows.Forms.Label();
			this.comboBoxWorkloadOverlays = new System.Windows.Forms.ComboBox();
			this.buttonCreateOverlayType = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.fileNameLabel = new System.Windows.Forms.Label();
			this.outputGroup = new System.Windows.Forms.GroupBox();
			this.defaultRadio = new System.Windows.Forms.RadioButton();
			this.radioButtonFiltersOff = new System.Windows.Forms.RadioButton();
			this.profilePanel = new System.Windows.Forms.Panel();
			this.radioButtonOverlayDatasets = new System.Windows.Forms.RadioButton();
			this.radioButtonDataSourceRouting = new System.Windows.Forms.RadioButton();
			this.gridGroup = new System.Windows.Forms.GroupBox();
			this.dataGridViewExtraColumns = new System.Windows.Forms.DataGridView();
			this.overlayColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
			this.columnColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
			this.descriptionColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.modeGroup = new System.Windows.Forms.GroupBox();
			this.radioButtonMarkers = new System.Windows.Forms.RadioButton();
			this.radioButtonLines = new System.Windows.Forms.RadioButton();
			this.toolTip = new System.Windows.Forms.ToolTip(this.components);
			this.linkLabelFilterWarning = new System.Windows.Forms.LinkLabel();
			this.outputGroup.SuspendLayout();
			this.profilePanel.SuspendLayout();
			this.gridGroup.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dataGridViewExtraColumns)).BeginInit();
			this.modeGroup.SuspendLayout();
			this.SuspendLayout();
			// 
			// filterLabel
			// 
			this.filterLabel.AutoSize = true;
			this.filterLabel.Location = new System.Drawing.Point(6, 15);
			this.filterLabel.Name = "labelOverlayType";
			this.filterLabel.Size = new System.Drawing.Size(37, 13);
			this.filterLabel.TabIndex = 15;
			this.filterLabel.Text = "Title:";
			// 
			// comboBoxWorkloadOverlays
			// 
			this.comboBoxWorkloadOverlays.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.comboBoxWorkloadOverlays.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxWorkloadOverlays.FormattingEnabled = true;
			this.comboBoxWorkloadOverlays.Location = new System.Drawing.Point(47, 12);
			this.comboBoxWorkloadOverlays.Name = "comboBoxWorkloadOverlays";
			this.comboBoxWorkloadOverlays.Size = new System.Drawing.Size(273, 21);
			this.comboBoxWorkloadOverlays.TabIndex = 14;
			this.comboBoxWorkloadOverlays.SelectedIndexChanged += new System.EventHandler(this.OnChangedComboBoxItem);
			// 
			// buttonCreateOverlayType
			// 
			this.buttonCreateOverlayType.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonCreateOverlayType.Location = new System.Drawing.Point(147, 407);
			this.buttonCreateOverlayType.Name = "buttonCreateOverlayType";
			this.buttonCreateOverlayType.Size = new System.Drawing.Size(95, 26);
			this.buttonCreateOverlayType.TabIndex = 17;
			this.buttonCreateOverlayType.Text = "Create Animation";
			this.buttonCreateOverlayType.UseVisualStyleBackColor = true;
			this.buttonCreateOverlayType.Click += new System.EventHandler(this.OnClickCreateOverlayType);
			// 
			// buttonCancel
			// 
			this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonCancel.Location = new System.Drawing.Point(248, 407);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.Size = new System.Drawing.Size(72, 26);
			this.buttonCancel.TabIndex = 16;
			this.buttonCancel.Text = "Cancel";
			this.buttonCancel.UseVisualStyleBackColor = true;
			this.buttonCancel.Click += new System.EventHandler(this.OnClickButtonCancel);
			// 
			// fileNameLabel
			// 
			this.fileNameLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.fileNameLabel.AutoSize = true;
			this.fileNameLabel.ForeColor = System.Drawing.Color.Blue;
			this.fileNameLabel.Location = new System.Drawing.Point(225, 0);
			this.fileNameLabel.Name = "labelOutputFile";
			this.fileNameLabel.Size = new System.Drawing.Size(83, 13);
			this.fileNameLabel.TabIndex = 33;
			this.fileNameLabel.Text = "label_OutputFile";
			this.fileNameLabel.Visible = false;
			// 
			// outputGroup
			// 
			this.outputGroup.Controls.Add(this.defaultRadio);
			this.outputGroup.Controls.Add(this.radioButtonFiltersOff);
			this.outputGroup.Location = new System.Drawing.Point(9, 161);
			this.outputGroup.Name = "groupBoxApplyFilters";
			this.outputGroup.Size = new System.Drawing.Size(310, 68);
			this.outputGroup.TabIndex = 34;
			this.outputGroup.TabStop = false;
			this.outputGroup.Text = "1. Apply Filters:";
			// 
			// defaultRadio
			// 
			this.defaultRadio.AutoSize = true;
			this.defaultRadio.Location = new System.Drawing.Point(7, 43);
			this.defaultRadio.Name = "radioButtonFiltersOff";
			this.defaultRadio.Size = new System.Drawing.Size(199, 17);
			this.defaultRadio.TabIndex = 1;
			this.defaultRadio.TabStop = true;
			this.defaultRadio.Text = "Filters are ignored - use full workload.";
			this.defaultRadio.UseVisualStyleBackColor = true;
			// 
			// radioButtonFiltersOff
			// 
			this.radioButtonFiltersOff.AutoSize = true;
			this.radioButtonFiltersOff.Location = new System.Drawing.Point(7, 20);
			this.radioButtonFiltersOff.Name = "radioButtonFiltersOffDuringExport";
			this.radioButtonFiltersOff.Size = new System.Drawing.Size(75, 17);
			this.radioButtonFiltersOff.TabIndex = 0;
			this.radioButtonFiltersOff.TabStop = true;
			this.radioButtonFiltersOff.Text = "No Filters.";
			this.radioButtonFiltersOff.UseVisualStyleBackColor = true;
			this.radioButtonFiltersOff.CheckedChanged += new System.EventHandler(this.OnCheckedChangedFiltersDuringExport);
			// 
			// profilePanel
			// 
			this.profilePanel.Controls.Add(this.radioButtonOverlayDatasets);
			this.profilePanel.Controls.Add(this.radioButtonDataSourceRouting);
			this.profilePanel.Enabled = false;
			this.profilePanel.Location = new System.Drawing.Point(38, 61);
			this.profilePanel.Name = "panelFilterOptions";
			this.profilePanel.Size = new System.Drawing.Size(255, 49);
			this.profilePanel.TabIndex = 36;
			// 
			// radioButtonOverlayDatasets
			// 
			this.radioButtonOverlayDatasets.AutoSize = true;
			this.radioButtonOverlayDatasets.Location = new System.Drawing.Point(3, 26);
			this.radioButtonOverlayDatasets.Name = "radioButtonOverlayDatasets";
            this.radioButtonOverlayDatasets.Size = new System.Drawing.Size(194, 17);
			this.radioButtonOverlayDatasets.TabIndex = 1;
			this.radioButtonOverlayDatasets.TabStop = true;
			this.radioButtonOverlayDatasets.Text = "Manual selection (from data grid)";
			this.radioButtonOverlayDatasets.UseVisualStyleBackColor = true;
            this.radioButtonOverlayDatasets.CheckedChanged += new System.EventHandler(this.OnCheckedChangedWorkloadMethodRadioButtons);
			// 
			// radioButtonDataSourceRouting
			// 
			this.radioButtonDataSourceRouting.AutoSize = true;
			this.radioButtonDataSourceRouting.Location = new System.Drawing.Point(3, 3);
			this.radioButtonDataSourceRouting.Name = "radioButtonDataSourceRouting";
			this.radioButtonDataSourceRouting.Size = new System.Drawing.Size(236, 17);
			this.radioButtonDataSourceRouting.TabIndex = 0;
			this.radioButtonDataSourceRouting.TabStop = true;
			this.radioButtonDataSourceRouting.Text = "Automatic selection (Preferred configuration)";
			this.radioButtonDataSourceRouting.UseVisualStyleBackColor = true;
            this.radioButtonDataSourceRouting.CheckedChanged += new System.EventHandler(this.OnCheckedChangedWorkloadMethodRadioButtons);
			// 
			// gridGroup
			// 
			this.gridGroup.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.gridGroup.Controls.Add(this.dataGridViewExtraColumns);
			this.gridGroup.Location = new System.Drawing.Point(9, 234);
			this.gridGroup.Name = "groupBoxOverlayData";
			this.gridGroup.Size = new System.Drawing.Size(310, 167);
			this.gridGroup.TabIndex = 37;
			this.gridGroup.TabStop = false;
			this.gridGroup.Text = "2. Select Additional Contingent Columns (duplicate selections ignored):";
			// 
			// dataGridViewExtraColumns
			// 
			this.dataGridViewExtraColumns.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
			this.dataGridViewExtraColumns.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dataGridViewExtraColumns.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.overlayColumn,
            this.columnColumn});
			this.dataGridViewExtraColumns.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dataGridViewExtraColumns.Location = new System.Drawing.Point(3, 16);
			this.dataGridViewExtraColumns.MultiSelect = false;
			this.dataGridViewExtraColumns.Name = "dataGridViewExtraColumns";
			this.dataGridViewExtraColumns.Size = new System.Drawing.Size(304, 148);
			this.dataGridViewExtraColumns.TabIndex = 0;
			this.dataGridViewExtraColumns.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.OnChangedWorkloadOverlays);
			this.dataGridViewExtraColumns.RowsAdded += new System.Windows.Forms.DataGridViewRowsAddedEventHandler(this.DataGridViewExtraColumns_RowsAdded);
			this.dataGridViewExtraColumns.RowsRemoved += new System.Windows.Forms.DataGridViewRowsRemovedEventHandler(this.DataGridViewExtraColumns_RowsRemoved);
			// 
			// overlayColumn
			// 
			this.overlayColumn.HeaderText = "Overlay";
			this.overlayColumn.Name = "Overlay";
			this.overlayColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			// 
			// columnColumn
			// 
			this.columnColumn.HeaderText = "Column";
			this.columnColumn.Name = "Column";
			// 
			// descriptionColumn
			// 
			this.descriptionColumn.HeaderText = "Column";
			this.descriptionColumn.Name = "columnName";
			this.descriptionColumn.Width = 130;
			// 
			// modeGroup
			// 
			this.modeGroup.Controls.Add(this.radioButtonMarkers);
			this.modeGroup.Controls.Add(this.radioButtonLines);
			this.modeGroup.Controls.Add(this.profilePanel);
			this.modeGroup.Controls.Add(this.fileNameLabel);
			this.modeGroup.Location = new System.Drawing.Point(9, 41);
			this.modeGroup.Name = "groupBoxWorkloadType";
			this.modeGroup.Size = new System.Drawing.Size(306, 115);
			this.modeGroup.TabIndex = 38;
			this.modeGroup.TabStop = false;
			this.modeGroup.Text = "3. Select Workload Type:";
			// 
			// radioButtonMarkers
			// 
			this.radioButtonMarkers.AutoSize = true;
			this.radioButtonMarkers.Location = new System.Drawing.Point(7, 41);
			this.radioButtonMarkers.Name = "radioButtonMarkers";
			this.radioButtonMarkers.Size = new System.Drawing.Size(167, 17);
			this.radioButtonMarkers.TabIndex = 1;
			this.radioButtonMarkers.TabStop = true;
			this.radioButtonMarkers.Text = "Animation of events (Markers)";
			this.radioButtonMarkers.UseVisualStyleBackColor = true;
			this.radioButtonMarkers.CheckedChanged += new System.EventHandler(this.OnCheckedChangedOutputtypeRadioButtons);
			// 
			// radioButtonLines
			// 
			this.radioButtonLines.AutoSize = true;
			this.radioButtonLines.Location = new System.Drawing.Point(7, 19);
			this.radioButtonLines.Name = "radioButtonLines";
			this.radioButtonLines.Size = new System.Drawing.Size(137, 17);
			this.radioButtonLines.TabIndex = 0;
			this.radioButtonLines.TabStop = true;
			this.radioButtonLines.Text = "Animation of workload";
			this.radioButtonLines.UseVisualStyleBackColor = true;
			this.radioButtonLines.CheckedChanged += new System.EventHandler(this.OnCheckedChangedOutputtypeRadioButtons);
			//
			//linkLabelFilterWarning
			//
			this.linkLabelFilterWarning.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.linkLabelFilterWarning.AutoSize = true;
			this.linkLabelFilterWarning.Location = new System.Drawing.Point(13, 414);
			this.linkLabelFilterWarning.Name = "linkLabelFilterWarning";
			this.linkLabelFilterWarning.Size = new System.Drawing.Size(69, 13);
            this.linkLabelFilterWarning.TabIndex = 39;
			this.linkLabelFilterWarning.TabStop = true;
			this.linkLabelFilterWarning.Text = "! FILTER NOTE";
			this.linkLabelFilterWarning.Visible = false;
			this.linkLabelFilterWarning.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.OnLinkClickFilterWarning);
			// 
			// FormExport
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(332, 445);
			this.Controls.Add(this.linkLabelFilterWarning);
            this.Controls.Add(this.modeGroup);
            this.Controls.Add(this.gridGroup);
			this.Controls.Add(this.outputGroup);
			this.Controls.Add(this.buttonCreateOverlayType);
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.filterLabel);
			this.Controls.Add(this.comboBoxWorkloadOverlays);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("Pattern editor")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
            this.Name = "FormWLModExport";
			this.Text = "Create Animation";
			this.Load += new System.EventHandler(this.OnLoadFormExport);
			this.outputGroup.ResumeLayout(false);
			this.outputGroup.PerformLayout();
			this.profilePanel.ResumeLayout(false);
			this.profilePanel.PerformLayout();
			this.gridGroup.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.dataGridViewExtraColumns)).EndInit();
			this.modeGroup.ResumeLayout(false);
			this.modeGroup.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
		}
		#endregion
		#region Private Accessor properties with locks

		/// <summary>
		/// The accessor pairs below lock on the form instance. Each setter removes this form's
		/// handler from the old control and adds it to the new one, so the handler follows the
		/// control.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal ComboBox GetTargetCombo()
		{
			return this.comboBoxWorkloadOverlays;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetTargetCombo(ComboBox value)
		{
			if (this.comboBoxWorkloadOverlays != null)
			{
				// A new delegate with the same target and method compares equal to the one
				// InitializeComponent added, so this removes that subscription.
				this.comboBoxWorkloadOverlays.SelectedIndexChanged -= new EventHandler(this.OnChangedComboBoxItem);
			}
			this.comboBoxWorkloadOverlays = value;
			if (this.comboBoxWorkloadOverlays != null)
			{
				this.comboBoxWorkloadOverlays.SelectedIndexChanged += new EventHandler(this.OnChangedComboBoxItem);
			}
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetExportButton()
		{
			return this.buttonCreateOverlayType;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetExportButton(Button value)
		{
			if (this.buttonCreateOverlayType != null)
			{
				this.buttonCreateOverlayType.Click -= new EventHandler(this.OnClickCreateOverlayType);
			}
			this.buttonCreateOverlayType = value;
			if (this.buttonCreateOverlayType != null)
			{
				this.buttonCreateOverlayType.Click += new EventHandler(this.OnClickCreateOverlayType);
			}
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal Button GetCancelButton()
		{
			return this.buttonCancel;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetCancelButton(Button value)
		{
			if (this.buttonCancel != null)
			{
				this.buttonCancel.Click -= new EventHandler(this.OnClickButtonCancel);
			}
			this.buttonCancel = value;
			if (this.buttonCancel != null)
			{
				this.buttonCancel.Click += new EventHandler(this.OnClickButtonCancel);
			}
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal RadioButton GetFiltersOffRadio()
		{
			return this.radioButtonFiltersOff;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetFiltersOffRadio(RadioButton value)
		{
			if (this.radioButtonFiltersOff != null)
			{
				this.radioButtonFiltersOff.CheckedChanged -= new EventHandler(this.OnCheckedChangedFiltersDuringExport);
			}
			this.radioButtonFiltersOff = value;
			if (this.radioButtonFiltersOff != null)
			{
				this.radioButtonFiltersOff.CheckedChanged += new EventHandler(this.OnCheckedChangedFiltersDuringExport);
			}
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal RadioButton GetProfileYesRadio()
		{
			return this.radioButtonOverlayDatasets;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetProfileYesRadio(RadioButton value)
		{
			if (this.radioButtonOverlayDatasets != null)
			{
				this.radioButtonOverlayDatasets.CheckedChanged -= new EventHandler(this.OnCheckedChangedWorkloadMethodRadioButtons);
			}
			this.radioButtonOverlayDatasets = value;
			if (this.radioButtonOverlayDatasets != null)
			{
				// The manual and automatic routing radios share one handler, which reads the
				// radios' state rather than the sender.
				this.radioButtonOverlayDatasets.CheckedChanged += new EventHandler(this.OnCheckedChangedWorkloadMethodRadioButtons);
			}
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal RadioButton GetProfileNoRadio()
		{
			return this.radioButtonDataSourceRouting;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetProfileNoRadio(RadioButton value)
		{
			if (this.radioButtonDataSourceRouting != null)
			{
				this.radioButtonDataSourceRouting.CheckedChanged -= new EventHandler(this.OnCheckedChangedWorkloadMethodRadioButtons);
			}
			this.radioButtonDataSourceRouting = value;
			if (this.radioButtonDataSourceRouting != null)
			{
				this.radioButtonDataSourceRouting.CheckedChanged += new EventHandler(this.OnCheckedChangedWorkloadMethodRadioButtons);
			}
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal DataGridView GetOverlayGrid()
		{
			return this.dataGridViewExtraColumns;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetOverlayGrid(DataGridView value)
		{
			// The grid carries three handlers, and all three move together so that value edits and
			// row changes keep refreshing the filter note.
			if (this.dataGridViewExtraColumns != null)
			{
				this.dataGridViewExtraColumns.CellValueChanged -= new DataGridViewCellEventHandler(this.OnChangedWorkloadOverlays);
				this.dataGridViewExtraColumns.RowsRemoved -= new DataGridViewRowsRemovedEventHandler(this.DataGridViewExtraColumns_RowsRemoved);
				this.dataGridViewExtraColumns.RowsAdded -= new DataGridViewRowsAddedEventHandler(this.DataGridViewExtraColumns_RowsAdded);
			}
			this.dataGridViewExtraColumns = value;
			if (this.dataGridViewExtraColumns != null)
			{
				this.dataGridViewExtraColumns.CellValueChanged += new DataGridViewCellEventHandler(this.OnChangedWorkloadOverlays);
				this.dataGridViewExtraColumns.RowsRemoved += new DataGridViewRowsRemovedEventHandler(this.DataGridViewExtraColumns_RowsRemoved);
				this.dataGridViewExtraColumns.RowsAdded += new DataGridViewRowsAddedEventHandler(this.DataGridViewExtraColumns_RowsAdded);
			}
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal RadioButton GetSelectionRadio()
		{
			return this.radioButtonMarkers;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetSelectionRadio(RadioButton value)
		{
			if (this.radioButtonMarkers != null)
			{
				// The marker and workload radios share this handler, so replacing one radio leaves
				// the other's subscription in place.
				this.radioButtonMarkers.CheckedChanged -= new EventHandler(this.OnCheckedChangedOutputtypeRadioButtons);
			}
			this.radioButtonMarkers = value;
			if (this.radioButtonMarkers != null)
			{
				this.radioButtonMarkers.CheckedChanged += new EventHandler(this.OnCheckedChangedOutputtypeRadioButtons);
			}
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal RadioButton GetAllRadio()
		{
			return this.radioButtonLines;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetAllRadio(RadioButton value)
		{
			if (this.radioButtonLines != null)
			{
				this.radioButtonLines.CheckedChanged -= new EventHandler(this.OnCheckedChangedOutputtypeRadioButtons);
			}
			this.radioButtonLines = value;
			if (this.radioButtonLines != null)
			{
				this.radioButtonLines.CheckedChanged += new EventHandler(this.OnCheckedChangedOutputtypeRadioButtons);
			}
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal LinkLabel GetHelpLink()
		{
			return this.linkLabelFilterWarning;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		internal void SetHelpLink(LinkLabel value)
		{
			if (this.linkLabelFilterWarning != null)
			{
				this.linkLabelFilterWarning.LinkClicked -= new LinkLabelLinkClickedEventHandler(this.OnLinkClickFilterWarning);
			}
			this.linkLabelFilterWarning = value;
			if (this.linkLabelFilterWarning != null)
			{
				this.linkLabelFilterWarning.LinkClicked += new LinkLabelLinkClickedEventHandler(this.OnLinkClickFilterWarning);
			}
		}
		#endregion
	}//End of class FormExport

}
