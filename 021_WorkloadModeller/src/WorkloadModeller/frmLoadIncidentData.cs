/*
 * Imports delimited text files of incident records and of callout (attendance) records into the
 * modeller database, and deletes either set on request. The browse handlers store the chosen path
 * in the desktop profile. The load handlers check the file, disable both file groups and run
 * LoadIncidentFile or LoadCalloutFile on the UI thread; those loaders pump messages every 100 rows
 * so the cancel button can set abortRequested. Each loader reads 1-based column numbers from
 * configuration, opens one transaction, splits every line with SplitRecord, validates the fields
 * and inserts through TransactionUpdate. Each load ends with EndLoadTransaction, which commits
 * only if at least one row was written. Incident numbers come from BuildIncidentNumber; under one
 * layout it maps text keys to integers through a hashtable held in fields, filled lazily and
 * dropped by RemoveHashtable after each completed load.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Windows.Forms;
using System.Data;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using Talbenor.SIS.GisLink.Library;
using System.Globalization;
using System.Diagnostics;
using DbCount = Talbenor.WorkloadModeller.Database.Count;
using DbDelete = Talbenor.WorkloadModeller.Database.Delete;
using DbSelect = Talbenor.WorkloadModeller.Database.Select;
using DbUpdate = Talbenor.WorkloadModeller.Database.Update;
using DbGeneric = Talbenor.WorkloadModeller.Database.DbGeneric;


namespace WorkloadModeller
{
	/// <summary>
	/// The fields below carry state between handlers. attendanceOnly is set once in the Load
	/// handler and makes the callout loader also fill incident rows. abortRequested is polled by
	/// both loaders, and the hashtable fields back BuildIncidentNumber across the rows of one load.
	/// </summary>
	public class frmLoadIncidentData : Form
	{
		// Reference to the GisLink desktop.
		private Desktop desktop;

		// Flag to detrmine if it is only attendances being loaded
		private bool attendanceOnly = false;

		// Stores original incident number and integer key
		private Hashtable originalIncidentNumbers;
		/// <summary>
		/// Highest integer key handed out so far. FillHashtable seeds it with the largest stored
		/// key, and IncNumThroughHashtable increments it before each new key. With stored keys 1 to
		/// 57 the next new text key gets 58, and with none stored it gets 1.
		/// </summary>
		private int lastOriginalIncidentKey = 0;
		/// <summary>
		/// Shared by both browse handlers and their single OpenFileDialog. Once either dialog
		/// returns OK, neither handler recomputes InitialDirectory from its text box again, so
		/// InitialDirectory keeps whatever value it last had.
		/// </summary>
		private bool fileSelected = false;
		/// <summary>
		/// Set by CancelLoadButton_Click and reset to false at the start of each load. Loads run on
		/// the UI thread, so a cancel click is only processed inside the loaders'
		/// Application.DoEvents calls, every 100 rows, and takes effect at the top of the next
		/// iteration.
		/// </summary>
		private bool abortRequested = false;

		/// <summary>
		/// Designer container released in Dispose.
		/// </summary>
		private System.ComponentModel.IContainer components;
		internal GroupBox IncidentFileGroup;
		private Button incidentLoadButton;
		private Button incidentBrowseButton;
		internal TextBox IncidentFilePath;
		private Button closeButton;
		internal OpenFileDialog FileDialog;
		internal GroupBox CalloutFileGroup;
		private Button calloutLoadButton;
		private Button calloutBrowseButton;
		internal TextBox calloutFilePath;
		private Button deleteIncidentsButton;
		private Button deleteCalloutsButton;
		internal GroupBox StatsGroup;
		internal Label DescriptionLabel;
		internal Label DescriptionTitleLabel;
		internal Label IncidentCountLabel;
		internal Label IncidentCountTitleLabel;
		internal Label CalloutCountLabel;
		internal Label CalloutCountTitleLabel;
		internal Label CalloutProgressLabel;
		internal Label CalloutProgressCaptionLabel;
		internal Label IncidentProgressLabel;
		internal Label IncidentProgressCaptionLabel;
		internal Label CalloutProgressHintLabel;
		private Button callsignOptionsButton;
		internal Label HistoricRangeLabel;
		private Button cancelLoadButton;
		private LinkLabel websiteLinkLabel;

		/// <summary>
		/// Loaded once per form instance and shown by either loader when a load ends through
		/// cancellation.
		/// </summary>
		private string cancelledMessage = EmbeddedStringLoader.GetString(942395582);

		#region "Designer Code"

		/// <summary>
		/// InitializeComponent must run first so every control exists before its Name is reassigned
		/// below. The desktop reference is kept for profile reads and writes and for the connection
		/// check in the Load handler.
		/// </summary>
		public frmLoadIncidentData(Desktop sisDesktop)
		{
			// Constructor
			InitializeComponent();
			desktop = sisDesktop;
			// These assignments replace the Names set inside InitializeComponent. Only Name
			// changes, so Text, layout and the wired Click handlers are unaffected.
			incidentLoadButton.Name = EmbeddedStringLoader.GetString(942395479);
			incidentBrowseButton.Name = EmbeddedStringLoader.GetString(942395502);
			deleteIncidentsButton.Name = EmbeddedStringLoader.GetString(942395399);
			closeButton.Name = EmbeddedStringLoader.GetString(942369683);
			callsignOptionsButton.Name = EmbeddedStringLoader.GetString(942395423);
			calloutLoadButton.Name = EmbeddedStringLoader.GetString(942395432);
			calloutBrowseButton.Name = EmbeddedStringLoader.GetString(942395847);
			deleteCalloutsButton.Name = EmbeddedStringLoader.GetString(942395864);
			cancelLoadButton.Name = EmbeddedStringLoader.GetString(942395888);
			websiteLinkLabel.Name = EmbeddedStringLoader.GetString(942369873);

		}

		private void CloseButton_Click(System.Object sender, System.EventArgs e)
		{
			Close();
		}

		/// <summary>
		/// Runs once when the form first loads. The connection check comes before anything that
		/// reads the database. The attendance-only decision is also made here, so it holds for
		/// every load started from this form instance.
		/// </summary>
		private void frmLoadIncidentData_Load(System.Object sender, System.EventArgs e)
		{
			// Form Open Event
			GetCallsignOptionsButton().Visible = true;
		    // Closing and returning here keeps the count and date-range queries below from running
		    // without a connection.
		    if (ModellerUtilities.EnsureConnected(desktop, true) == false) {
		        // Exit if no database connection is available
		        Close();
		        return;
		    }

		    string unitConstr;

		    // A missing configuration value leaves attendanceOnly false, so both file groups stay
		    // usable.
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942395789), out unitConstr)) {
		        // The value is upper-cased and also compared with IgnoreCase, so any casing of
		        // either fixed text matches. The non-short-circuit | evaluates both comparisons
		        // every time.
		        if ((string.Compare(unitConstr.ToUpper(), EmbeddedStringLoader.GetString(942358550), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 |
		         (string.Compare(unitConstr.ToUpper(), EmbeddedStringLoader.GetString(942362485), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0))) {
		            attendanceOnly = true;
		        }
		    }

		    // In attendance-only mode incidents arrive through the callout file, so the separate
		    // incident file group is disabled.
		    if (attendanceOnly) {
		        IncidentFileGroup.Enabled = false;
		    }
		    DescriptionLabel.Text = ModellerUtilities.Database.Description;
			// An empty filter counts every row of the named table. The same calls refresh these
			// labels after each load or delete.
			IncidentCountLabel.Text = ModellerUtilities.Database.Count(DbCount.Table, EmbeddedStringLoader.GetString(942395828), string.Empty).ToString();
			CalloutCountLabel.Text = ModellerUtilities.Database.Count(DbCount.Table, EmbeddedStringLoader.GetString(942362110), string.Empty).ToString();
			// Restores the paths the browse handlers last saved under the same profile keys; an
			// unknown key gives an empty box.
			IncidentFilePath.Text = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942395719), string.Empty);
			calloutFilePath.Text = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942395754), string.Empty);
			// Shows an empty label when no incidents are stored or the range lookup throws.
			HistoricRangeLabel.Text = GetHistoricRangeText();
			HistoricRangeLabel.Visible = true;
        }

        /// <summary>
        /// Prepares the shared OpenFileDialog for a callout file and, when the user picks one,
        /// writes the path to the text box and to the profile. A missing filter configuration value
        /// shows a warning and stops before the dialog opens, though by then the title and initial
        /// folder have already been changed.
        /// </summary>
        private void CalloutBrowseButton_Click(System.Object sender, System.EventArgs e)
		{
			// Get path to callout file
			FileDialog.FileName = string.Empty;

			// The title shown depends on whether the callout file is also the incident source.
			if (attendanceOnly == true) {
				FileDialog.Title = EmbeddedStringLoader.GetString(942395677);
			} else {
				FileDialog.Title = EmbeddedStringLoader.GetString(942396116);
			}

			FileDialog.CheckFileExists = true;

		    string unitConstr;

		    // Only before the first successful browse on this form. IsNullOrWhiteSpace stops a
		    // blank box from producing a folder.
		    if (fileSelected == false && !string.IsNullOrWhiteSpace(calloutFilePath.Text)) {
				// Work out the initial folder for the open file dialog
				int pos = calloutFilePath.Text.LastIndexOf(EmbeddedStringLoader.GetString(942359051));

				// pos > 0 rejects both a missing separator (-1) and one at index 0, so nothing is
				// taken from such a path. With the separator at index 9, the first 9 characters
				// become the folder.
				if (pos > 0) {
					string fld = calloutFilePath.Text.Substring(0, pos);
					// Any exception from the path check is swallowed, and the dialog opens in
					// whatever folder it would otherwise use.
					try {
						if (System.IO.Directory.Exists(fld)) {
							FileDialog.InitialDirectory = fld;
						}
					} catch {
					}
				}
			}

		    // The filter text is required; without it the user gets a warning and no dialog.
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942396137), out unitConstr)) {
			    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942396033), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
		        return;
		    }
		    // The same configured value is used on both sides of a fixed string to build the
		    // Filter text.
		    FileDialog.Filter = unitConstr + EmbeddedStringLoader.GetString(942395968) + unitConstr;
			FileDialog.FilterIndex = 0;

			// Cancelling leaves the path, the profile and fileSelected untouched.
			if (FileDialog.ShowDialog() == DialogResult.OK) {
				calloutFilePath.Text = FileDialog.FileName;
				// Saved under the same profile key the Load handler reads, so the next opening of
				// the form shows this path.
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942395754), calloutFilePath.Text);
				fileSelected = true;
			}
		}

		/// <summary>
		/// Same steps as CalloutBrowseButton_Click, with a fixed title and the incident profile
		/// key. It shares fileSelected and the dialog, so a callout browse also stops this handler
		/// from reseeding the folder.
		/// </summary>
		private void IncidentBrowseButton_Click(System.Object sender, System.EventArgs e)
		{
			// Get path to incident file
			FileDialog.FileName = string.Empty;

			FileDialog.Title = EmbeddedStringLoader.GetString(942395991);
			FileDialog.CheckFileExists = true;

		    string unitConstr;

		    if (fileSelected == false && !string.IsNullOrWhiteSpace(IncidentFilePath.Text)) {
				// Work out the initial folder for the open file dialog
				int pos = IncidentFilePath.Text.LastIndexOf(EmbeddedStringLoader.GetString(942359051));

				if (pos > 0) {
					string fld = IncidentFilePath.Text.Substring(0, pos);
					try {
						if (System.IO.Directory.Exists(fld)) {
							FileDialog.InitialDirectory = fld;
						}
					} catch {
					}
				}
			}

		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942396137), out unitConstr)) {
			    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942396033), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
		        return;
		    }
		    FileDialog.Filter = unitConstr + EmbeddedStringLoader.GetString(942395968) + unitConstr;
			FileDialog.FilterIndex = 0;

			if (FileDialog.ShowDialog() == DialogResult.OK) {
				IncidentFilePath.Text = FileDialog.FileName;
				DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942395719), IncidentFilePath.Text);
				fileSelected = true;
			}
		}

		/// <summary>
		/// Validates the callout path before LoadCalloutFile runs. An empty box and a missing file
		/// each show a warning and start nothing.
		/// </summary>
		private void CalloutLoadButton_Click(System.Object sender, System.EventArgs e)
		{
			// Load attendance records
			string inputFile = calloutFilePath.Text;

			if (string.IsNullOrEmpty(inputFile)) {
				ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942396022), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}

			// File.Exists also returns false for a directory or for a path the process cannot
			// access, and those get the same warning.
			if (!File.Exists(inputFile)) {
			    ModellerUtilities.ShowMessage(inputFile + EmbeddedStringLoader.GetString(942395914), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}

			// Load callout data file
			CalloutFileGroup.Enabled = false;
			IncidentFileGroup.Enabled = false;
			// Both groups stay disabled for the whole load because the loader calls
			// Application.DoEvents. Without that, a click could start a second load or a browse in
			// the middle of this one.
			LoadCalloutFile(inputFile);
			CalloutFileGroup.Enabled = true;
			IncidentFileGroup.Enabled = true;
			// Pumps pending messages so the re-enabled controls repaint before the handler
			// returns.
			Application.DoEvents();
		}

		/// <summary>
		/// Same validation and control handling as CalloutLoadButton_Click, for the incident file.
		/// </summary>
		private void IncidentLoadButton_Click(System.Object sender, System.EventArgs e)
		{
			// Load incident data file
			string inputFile = IncidentFilePath.Text;
			if (string.IsNullOrEmpty(inputFile)) {
			    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942396022), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}

			if (!File.Exists(inputFile)) {
                ModellerUtilities.ShowMessage(inputFile + EmbeddedStringLoader.GetString(942395914), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}

			CalloutFileGroup.Enabled = false;
			IncidentFileGroup.Enabled = false;
			LoadIncidentFile(inputFile);
			// Refreshed only after incident loads, since the range is read from incident data.
			HistoricRangeLabel.Text = GetHistoricRangeText();
			CalloutFileGroup.Enabled = true;
			IncidentFileGroup.Enabled = true;
			Application.DoEvents();
		}

		/// <summary>
		/// Asks for confirmation, then removes all incident rows and refreshes the incident count
		/// and the date range. A No answer changes nothing.
		/// </summary>
		private void DeleteIncidentsButton_Click(System.Object sender, System.EventArgs e)
		{
			// Delete incident data
			if (ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942395936), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes) {
				Cursor.Current = Cursors.WaitCursor;

				// Null filter arguments select the whole table. A non-negative result is logged as
				// the number removed. A negative one is treated as failure and logs the database's
				// exception message followed by a fixed line.
				int dRet = ModellerUtilities.Database.Delete(DbDelete.Incidents, null, null);

				if (dRet >= 0) {
                    ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942396398) + dRet.ToString() + EmbeddedStringLoader.GetString(942396413), true);
				} else {
                    ModellerUtilities.WriteLogLine(ModellerUtilities.Database.ExceptionMessage, true);
                    ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942396318), true);
				}

				// Recounted from the table whether or not the delete succeeded, so the label
				// matches what is stored.
				IncidentCountLabel.Text = ModellerUtilities.Database.Count(DbCount.Table, EmbeddedStringLoader.GetString(942395828), string.Empty).ToString();
				HistoricRangeLabel.Text = GetHistoricRangeText();
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Same flow as DeleteIncidentsButton_Click for attendance rows. The historic range is not
		/// refreshed because it comes from incidents.
		/// </summary>
		private void DeleteCalloutsButton_Click(System.Object sender, System.EventArgs e)
		{
			// Delete callout data
			if (ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942396233), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes) {
				Cursor.Current = Cursors.WaitCursor;

				int dRet = ModellerUtilities.Database.Delete(DbDelete.Attendance, null, null);

				if (dRet >= 0) {
                    ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942396398) + dRet.ToString() + EmbeddedStringLoader.GetString(942396183), true);
				} else {
                    ModellerUtilities.WriteLogLine(ModellerUtilities.Database.ExceptionMessage, true);
                    ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942396611), true);
				}

				CalloutCountLabel.Text = ModellerUtilities.Database.Count(DbCount.Table, EmbeddedStringLoader.GetString(942362110), string.Empty).ToString();
				Cursor.Current = Cursors.Default;
			}
		}

		/// <summary>
		/// Disposes the designer container before the base form; the finally makes sure
		/// base.Dispose runs even if that throws.
		/// </summary>
		[System.Diagnostics.DebuggerNonUserCode]
		protected override void Dispose(bool disposing)
		{
			try {
				if (disposing && components != null) {
					components.Dispose();
				}
			} finally {
				base.Dispose(disposing);
			}
		}

		/// <summary>
		/// Creates and lays out the controls and wires each Click handler and the link handler. The
		/// progress labels, the historic range label and the cancel button start hidden; the Load
		/// handler and the loaders show and hide them.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmLoadIncidentData));
			this.IncidentFileGroup = new System.Windows.Forms.GroupBox();
			this.IncidentProgressLabel = new System.Windows.Forms.Label();
			this.IncidentProgressCaptionLabel = new System.Windows.Forms.Label();
			this.incidentLoadButton = new System.Windows.Forms.Button();
			this.incidentBrowseButton = new System.Windows.Forms.Button();
			this.IncidentFilePath = new System.Windows.Forms.TextBox();
			this.deleteIncidentsButton = new System.Windows.Forms.Button();
			this.closeButton = new System.Windows.Forms.Button();
			this.FileDialog = new System.Windows.Forms.OpenFileDialog();
			this.CalloutFileGroup = new System.Windows.Forms.GroupBox();
			this.callsignOptionsButton = new System.Windows.Forms.Button();
			this.CalloutProgressHintLabel = new System.Windows.Forms.Label();
			this.CalloutProgressLabel = new System.Windows.Forms.Label();
			this.CalloutProgressCaptionLabel = new System.Windows.Forms.Label();
			this.calloutLoadButton = new System.Windows.Forms.Button();
			this.calloutBrowseButton = new System.Windows.Forms.Button();
			this.calloutFilePath = new System.Windows.Forms.TextBox();
			this.deleteCalloutsButton = new System.Windows.Forms.Button();
			this.StatsGroup = new System.Windows.Forms.GroupBox();
			this.cancelLoadButton = new System.Windows.Forms.Button();
			this.HistoricRangeLabel = new System.Windows.Forms.Label();
			this.CalloutCountLabel = new System.Windows.Forms.Label();
			this.CalloutCountTitleLabel = new System.Windows.Forms.Label();
			this.IncidentCountLabel = new System.Windows.Forms.Label();
			this.IncidentCountTitleLabel = new System.Windows.Forms.Label();
			this.DescriptionLabel = new System.Windows.Forms.Label();
			this.DescriptionTitleLabel = new System.Windows.Forms.Label();
			this.websiteLinkLabel = new System.Windows.Forms.LinkLabel();
			this.IncidentFileGroup.SuspendLayout();
			this.CalloutFileGroup.SuspendLayout();
			this.StatsGroup.SuspendLayout();
			this.SuspendLayout();
			//
			// IncidentFileGroup
			//
			this.IncidentFileGroup.Controls.Add(this.IncidentProgressLabel);
			this.IncidentFileGroup.Controls.Add(this.IncidentProgressCaptionLabel);
			this.IncidentFileGroup.Controls.Add(this.incidentLoadButton);
			this.IncidentFileGroup.Controls.Add(this.incidentBrowseButton);
			this.IncidentFileGroup.Controls.Add(this.IncidentFilePath);
			this.IncidentFileGroup.Location = new System.Drawing.Point(16, 12);
			this.IncidentFileGroup.Name = EmbeddedStringLoader.GetString(942401492);
			this.IncidentFileGroup.Size = new System.Drawing.Size(550, 76);
			this.IncidentFileGroup.TabIndex = 0;
			this.IncidentFileGroup.TabStop = false;
			this.IncidentFileGroup.Text = EmbeddedStringLoader.GetString(942401516);
			//
			// IncidentProgressLabel
			//
			this.IncidentProgressLabel.AutoSize = true;
			this.IncidentProgressLabel.Location = new System.Drawing.Point(479, 50);
			this.IncidentProgressLabel.Name = EmbeddedStringLoader.GetString(942401410);
			this.IncidentProgressLabel.Size = new System.Drawing.Size(13, 13);
			this.IncidentProgressLabel.TabIndex = 8;
			this.IncidentProgressLabel.Text = EmbeddedStringLoader.GetString(942361735);
			this.IncidentProgressLabel.Visible = false;
			//
			// IncidentProgressCaptionLabel
			//
			this.IncidentProgressCaptionLabel.AutoSize = true;
			this.IncidentProgressCaptionLabel.Location = new System.Drawing.Point(376, 50);
			this.IncidentProgressCaptionLabel.Name = EmbeddedStringLoader.GetString(942401433);
			this.IncidentProgressCaptionLabel.Size = new System.Drawing.Size(102, 13);
			this.IncidentProgressCaptionLabel.TabIndex = 7;
			this.IncidentProgressCaptionLabel.Text = EmbeddedStringLoader.GetString(942401459);
			this.IncidentProgressCaptionLabel.Visible = false;
			//
			// incidentLoadButton
			//
			this.incidentLoadButton.Location = new System.Drawing.Point(463, 17);
			this.incidentLoadButton.Name = EmbeddedStringLoader.GetString(942401364);
			this.incidentLoadButton.Size = new System.Drawing.Size(81, 23);
			this.incidentLoadButton.TabIndex = 2;
			this.incidentLoadButton.Text = EmbeddedStringLoader.GetString(942401388);
			this.incidentLoadButton.UseVisualStyleBackColor = true;
			this.incidentLoadButton.Click += new System.EventHandler(this.IncidentLoadButton_Click);
			//
			// incidentBrowseButton
			//
			this.incidentBrowseButton.Location = new System.Drawing.Point(376, 17);
			this.incidentBrowseButton.Name = EmbeddedStringLoader.GetString(942401399);
			this.incidentBrowseButton.Size = new System.Drawing.Size(81, 23);
			this.incidentBrowseButton.TabIndex = 1;
			this.incidentBrowseButton.Text = EmbeddedStringLoader.GetString(942401289);
			this.incidentBrowseButton.UseVisualStyleBackColor = true;
			this.incidentBrowseButton.Click += new System.EventHandler(this.IncidentBrowseButton_Click);
			//
			// IncidentFilePath
			//
			this.IncidentFilePath.Location = new System.Drawing.Point(14, 19);
			this.IncidentFilePath.Name = EmbeddedStringLoader.GetString(942401305);
			this.IncidentFilePath.Size = new System.Drawing.Size(352, 20);
			this.IncidentFilePath.TabIndex = 0;
			//
			// deleteIncidentsButton
			//
			this.deleteIncidentsButton.Location = new System.Drawing.Point(162, 46);
			this.deleteIncidentsButton.Name = EmbeddedStringLoader.GetString(942401332);
			this.deleteIncidentsButton.Size = new System.Drawing.Size(81, 23);
			this.deleteIncidentsButton.TabIndex = 3;
			this.deleteIncidentsButton.Text = EmbeddedStringLoader.GetString(942405837);
			this.deleteIncidentsButton.UseVisualStyleBackColor = true;
			this.deleteIncidentsButton.Click += new System.EventHandler(this.DeleteIncidentsButton_Click);
			//
			// closeButton
			//
			this.closeButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
			this.closeButton.Location = new System.Drawing.Point(479, 304);
			this.closeButton.Name = EmbeddedStringLoader.GetString(942370682);
			this.closeButton.Size = new System.Drawing.Size(81, 26);
			this.closeButton.TabIndex = 1;
			this.closeButton.Text = EmbeddedStringLoader.GetString(942364379);
			this.closeButton.UseVisualStyleBackColor = true;
			this.closeButton.Click += new System.EventHandler(this.CloseButton_Click);
			//
			// FileDialog
			//
			this.FileDialog.FileName = EmbeddedStringLoader.GetString(942405842);
			//
			// CalloutFileGroup
			//
			this.CalloutFileGroup.Controls.Add(this.callsignOptionsButton);
			this.CalloutFileGroup.Controls.Add(this.CalloutProgressHintLabel);
			this.CalloutFileGroup.Controls.Add(this.CalloutProgressLabel);
			this.CalloutFileGroup.Controls.Add(this.CalloutProgressCaptionLabel);
			this.CalloutFileGroup.Controls.Add(this.calloutLoadButton);
			this.CalloutFileGroup.Controls.Add(this.calloutBrowseButton);
			this.CalloutFileGroup.Controls.Add(this.calloutFilePath);
			this.CalloutFileGroup.Location = new System.Drawing.Point(16, 94);
			this.CalloutFileGroup.Name = EmbeddedStringLoader.GetString(942405864);
			this.CalloutFileGroup.Size = new System.Drawing.Size(550, 74);
			this.CalloutFileGroup.TabIndex = 2;
			this.CalloutFileGroup.TabStop = false;
			this.CalloutFileGroup.Text = EmbeddedStringLoader.GetString(942405760);
			//
			// callsignOptionsButton
			//
			this.callsignOptionsButton.Location = new System.Drawing.Point(376, 45);
			this.callsignOptionsButton.Name = EmbeddedStringLoader.GetString(942405797);
			this.callsignOptionsButton.Size = new System.Drawing.Size(81, 23);
			this.callsignOptionsButton.TabIndex = 8;
			this.callsignOptionsButton.Text = EmbeddedStringLoader.GetString(942405815);
			this.callsignOptionsButton.UseVisualStyleBackColor = true;
			this.callsignOptionsButton.Click += new System.EventHandler(this.CallsignOptionsButton_Click);
			//
			// CalloutProgressHintLabel
			//
			this.CalloutProgressHintLabel.AutoSize = true;
			this.CalloutProgressHintLabel.Location = new System.Drawing.Point(291, 54);
			this.CalloutProgressHintLabel.Name = EmbeddedStringLoader.GetString(942405696);
			this.CalloutProgressHintLabel.Size = new System.Drawing.Size(35, 13);
			this.CalloutProgressHintLabel.TabIndex = 7;
			this.CalloutProgressHintLabel.Text = EmbeddedStringLoader.GetString(942405713);
			this.CalloutProgressHintLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.CalloutProgressHintLabel.Visible = false;
			//
			// CalloutProgressLabel
			//
			this.CalloutProgressLabel.AutoSize = true;
			this.CalloutProgressLabel.Location = new System.Drawing.Point(479, 54);
			this.CalloutProgressLabel.Name = EmbeddedStringLoader.GetString(942405733);
			this.CalloutProgressLabel.Size = new System.Drawing.Size(13, 13);
			this.CalloutProgressLabel.TabIndex = 6;
			this.CalloutProgressLabel.Text = EmbeddedStringLoader.GetString(942361735);
			this.CalloutProgressLabel.Visible = false;
			//
			// CalloutProgressCaptionLabel
			//
			this.CalloutProgressCaptionLabel.AutoSize = true;
			this.CalloutProgressCaptionLabel.Location = new System.Drawing.Point(376, 54);
			this.CalloutProgressCaptionLabel.Name = EmbeddedStringLoader.GetString(942405751);
			this.CalloutProgressCaptionLabel.Size = new System.Drawing.Size(102, 13);
			this.CalloutProgressCaptionLabel.TabIndex = 5;
			this.CalloutProgressCaptionLabel.Text = EmbeddedStringLoader.GetString(942401459);
			this.CalloutProgressCaptionLabel.Visible = false;
			//
			// calloutLoadButton
			//
			this.calloutLoadButton.Location = new System.Drawing.Point(463, 19);
			this.calloutLoadButton.Name = EmbeddedStringLoader.GetString(942405633);
			this.calloutLoadButton.Size = new System.Drawing.Size(81, 23);
			this.calloutLoadButton.TabIndex = 2;
			this.calloutLoadButton.Text = EmbeddedStringLoader.GetString(942401388);
			this.calloutLoadButton.UseVisualStyleBackColor = true;
			this.calloutLoadButton.Click += new System.EventHandler(this.CalloutLoadButton_Click);
			//
			// calloutBrowseButton
			//
			this.calloutBrowseButton.Location = new System.Drawing.Point(376, 19);
			this.calloutBrowseButton.Name = EmbeddedStringLoader.GetString(942405657);
			this.calloutBrowseButton.Size = new System.Drawing.Size(81, 23);
			this.calloutBrowseButton.TabIndex = 1;
			this.calloutBrowseButton.Text = EmbeddedStringLoader.GetString(942401289);
			this.calloutBrowseButton.UseVisualStyleBackColor = true;
			this.calloutBrowseButton.Click += new System.EventHandler(this.CalloutBrowseButton_Click);
			//
			// calloutFilePath
			//
			this.calloutFilePath.Location = new System.Drawing.Point(14, 19);
			this.calloutFilePath.Name = EmbeddedStringLoader.GetString(942405683);
			this.calloutFilePath.Size = new System.Drawing.Size(352, 20);
			this.calloutFilePath.TabIndex = 0;
			//
			// deleteCalloutsButton
			//
			this.deleteCalloutsButton.Location = new System.Drawing.Point(162, 71);
			this.deleteCalloutsButton.Name = EmbeddedStringLoader.GetString(942406094);
			this.deleteCalloutsButton.Size = new System.Drawing.Size(81, 23);
			this.deleteCalloutsButton.TabIndex = 4;
			this.deleteCalloutsButton.Text = EmbeddedStringLoader.GetString(942405837);
			this.deleteCalloutsButton.UseVisualStyleBackColor = true;
			this.deleteCalloutsButton.Click += new System.EventHandler(this.DeleteCalloutsButton_Click);
			//
			// StatsGroup
			//
			this.StatsGroup.Controls.Add(this.cancelLoadButton);
			this.StatsGroup.Controls.Add(this.HistoricRangeLabel);
			this.StatsGroup.Controls.Add(this.CalloutCountLabel);
			this.StatsGroup.Controls.Add(this.deleteIncidentsButton);
			this.StatsGroup.Controls.Add(this.CalloutCountTitleLabel);
			this.StatsGroup.Controls.Add(this.IncidentCountLabel);
			this.StatsGroup.Controls.Add(this.deleteCalloutsButton);
			this.StatsGroup.Controls.Add(this.IncidentCountTitleLabel);
			this.StatsGroup.Controls.Add(this.DescriptionLabel);
			this.StatsGroup.Controls.Add(this.DescriptionTitleLabel);
			this.StatsGroup.ForeColor = System.Drawing.Color.Blue;
			this.StatsGroup.Location = new System.Drawing.Point(16, 188);
			this.StatsGroup.Name = EmbeddedStringLoader.GetString(942406119);
			this.StatsGroup.Size = new System.Drawing.Size(548, 110);
			this.StatsGroup.TabIndex = 3;
			this.StatsGroup.TabStop = false;
			this.StatsGroup.Text = EmbeddedStringLoader.GetString(942357928);
			//
			// cancelLoadButton
			//
			this.cancelLoadButton.ForeColor = System.Drawing.Color.Red;
			this.cancelLoadButton.Location = new System.Drawing.Point(463, 13);
			this.cancelLoadButton.Name = EmbeddedStringLoader.GetString(942406135);
			this.cancelLoadButton.Size = new System.Drawing.Size(81, 26);
			this.cancelLoadButton.TabIndex = 11;
			this.cancelLoadButton.Text = EmbeddedStringLoader.GetString(942406029);
			this.cancelLoadButton.UseVisualStyleBackColor = true;
			this.cancelLoadButton.Visible = false;
			this.cancelLoadButton.Click += new System.EventHandler(this.CancelLoadButton_Click);
			//
			// HistoricRangeLabel
			//
			this.HistoricRangeLabel.AutoSize = true;
			this.HistoricRangeLabel.Location = new System.Drawing.Point(269, 51);
			this.HistoricRangeLabel.Name = EmbeddedStringLoader.GetString(942406032);
			this.HistoricRangeLabel.Size = new System.Drawing.Size(65, 13);
			this.HistoricRangeLabel.TabIndex = 10;
			this.HistoricRangeLabel.Text = EmbeddedStringLoader.GetString(942406061);
			this.HistoricRangeLabel.Visible = false;
			//
			// CalloutCountLabel
			//
			this.CalloutCountLabel.AutoSize = true;
			this.CalloutCountLabel.Location = new System.Drawing.Point(88, 76);
			this.CalloutCountLabel.Name = EmbeddedStringLoader.GetString(942406078);
			this.CalloutCountLabel.Size = new System.Drawing.Size(39, 13);
			this.CalloutCountLabel.TabIndex = 9;
			this.CalloutCountLabel.Text = EmbeddedStringLoader.GetString(942373180);
			//
			// CalloutCountTitleLabel
			//
			this.CalloutCountTitleLabel.AutoSize = true;
			this.CalloutCountTitleLabel.Location = new System.Drawing.Point(20, 76);
			this.CalloutCountTitleLabel.Name = EmbeddedStringLoader.GetString(942343245);
			this.CalloutCountTitleLabel.Size = new System.Drawing.Size(47, 13);
			this.CalloutCountTitleLabel.TabIndex = 8;
			this.CalloutCountTitleLabel.Text = EmbeddedStringLoader.GetString(942405969);
			//
			// IncidentCountLabel
			//
			this.IncidentCountLabel.AutoSize = true;
			this.IncidentCountLabel.Location = new System.Drawing.Point(88, 51);
			this.IncidentCountLabel.Name = EmbeddedStringLoader.GetString(942405985);
			this.IncidentCountLabel.Size = new System.Drawing.Size(39, 13);
			this.IncidentCountLabel.TabIndex = 3;
			this.IncidentCountLabel.Text = EmbeddedStringLoader.GetString(942373180);
			//
			// IncidentCountTitleLabel
			//
			this.IncidentCountTitleLabel.AutoSize = true;
			this.IncidentCountTitleLabel.Location = new System.Drawing.Point(20, 51);
			this.IncidentCountTitleLabel.Name = EmbeddedStringLoader.GetString(942373510);
			this.IncidentCountTitleLabel.Size = new System.Drawing.Size(53, 13);
			this.IncidentCountTitleLabel.TabIndex = 2;
			this.IncidentCountTitleLabel.Text = EmbeddedStringLoader.GetString(942406012);
			//
			// DescriptionLabel
			//
			this.DescriptionLabel.AutoSize = true;
			this.DescriptionLabel.Location = new System.Drawing.Point(88, 26);
			this.DescriptionLabel.Name = EmbeddedStringLoader.GetString(942405901);
			this.DescriptionLabel.Size = new System.Drawing.Size(39, 13);
			this.DescriptionLabel.TabIndex = 1;
			this.DescriptionLabel.Text = EmbeddedStringLoader.GetString(942373180);
			//
			// DescriptionTitleLabel
			//
			this.DescriptionTitleLabel.AutoSize = true;
			this.DescriptionTitleLabel.Location = new System.Drawing.Point(20, 26);
			this.DescriptionTitleLabel.Name = EmbeddedStringLoader.GetString(942367356);
			this.DescriptionTitleLabel.Size = new System.Drawing.Size(56, 13);
			this.DescriptionTitleLabel.TabIndex = 0;
			this.DescriptionTitleLabel.Text = EmbeddedStringLoader.GetString(942405919);
			//
			// websiteLinkLabel
			//
			this.websiteLinkLabel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
			this.websiteLinkLabel.AutoSize = true;
			this.websiteLinkLabel.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline;
			this.websiteLinkLabel.Location = new System.Drawing.Point(13, 311);
			this.websiteLinkLabel.Name = EmbeddedStringLoader.GetString(942367373);
			this.websiteLinkLabel.Size = new System.Drawing.Size(75, 13);
			this.websiteLinkLabel.TabIndex = 5;
			this.websiteLinkLabel.TabStop = true;
			this.websiteLinkLabel.Text = EmbeddedStringLoader.GetString(942367399);
			this.websiteLinkLabel.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.WebsiteLinkLabel_LinkClicked);
			//
			// frmLoadIncidentData
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(581, 342);
			this.ControlBox = false;
			this.Controls.Add(this.websiteLinkLabel);
			this.Controls.Add(this.StatsGroup);
			this.Controls.Add(this.CalloutFileGroup);
			this.Controls.Add(this.closeButton);
			this.Controls.Add(this.IncidentFileGroup);
			this.Icon = (System.Drawing.Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
			this.Name = EmbeddedStringLoader.GetString(942405935);
			this.Text = EmbeddedStringLoader.GetString(942406337);
			this.Load += new System.EventHandler(this.frmLoadIncidentData_Load);
			this.IncidentFileGroup.ResumeLayout(false);
			this.IncidentFileGroup.PerformLayout();
			this.CalloutFileGroup.ResumeLayout(false);
			this.CalloutFileGroup.PerformLayout();
			this.StatsGroup.ResumeLayout(false);
			this.StatsGroup.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		/// <summary>
		/// Synchronized locks this form instance for the call, and the getter only returns the
		/// field. The Load handler and the loaders use these getters to show and hide buttons.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal Button GetIncidentFileLoadButton()
		{
			return incidentLoadButton;
		}

		/// <summary>
		/// Detaches IncidentLoadButton_Click from the old button, stores the new one and attaches
		/// the handler there. A replaced button therefore stops firing the handler, the new one
		/// fires it once, and null leaves no button wired. Removal works with a fresh delegate
		/// because delegates compare by target and method.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetIncidentFileLoadButton(Button value)
		{
			if (incidentLoadButton != null) {
				incidentLoadButton.Click -= new System.EventHandler(IncidentLoadButton_Click);
			}
			incidentLoadButton = value;
			if (incidentLoadButton != null) {
				incidentLoadButton.Click += new System.EventHandler(IncidentLoadButton_Click);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal Button GetIncidentFileBrowseButton()
		{
			return incidentBrowseButton;
		}

		/// <summary>
		/// Same detach-then-attach swap as SetIncidentFileLoadButton, for the incident browse
		/// handler.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetIncidentFileBrowseButton(Button value)
		{
			if (incidentBrowseButton != null) {
				incidentBrowseButton.Click -= new System.EventHandler(IncidentBrowseButton_Click);
			}
			incidentBrowseButton = value;
			if (incidentBrowseButton != null) {
				incidentBrowseButton.Click += new System.EventHandler(IncidentBrowseButton_Click);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal Button GetCloseButton()
		{
			return closeButton;
		}

		/// <summary>
		/// Same swap for CloseButton_Click.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetCloseButton(Button value)
		{
			if (closeButton != null) {
				closeButton.Click -= new System.EventHandler(CloseButton_Click);
			}
			closeButton = value;
			if (closeButton != null) {
				closeButton.Click += new System.EventHandler(CloseButton_Click);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal Button GetCalloutFileLoadButton()
		{
			return calloutLoadButton;
		}

		/// <summary>
		/// Same swap for the callout load handler.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetCalloutFileLoadButton(Button value)
		{
			if (calloutLoadButton != null) {
				calloutLoadButton.Click -= new System.EventHandler(CalloutLoadButton_Click);
			}
			calloutLoadButton = value;
			if (calloutLoadButton != null) {
				calloutLoadButton.Click += new System.EventHandler(CalloutLoadButton_Click);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal Button GetCalloutFileBrowseButton()
		{
			return calloutBrowseButton;
		}

		/// <summary>
		/// Same swap for the callout browse handler.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetCalloutFileBrowseButton(Button value)
		{
			if (calloutBrowseButton != null) {
				calloutBrowseButton.Click -= new System.EventHandler(CalloutBrowseButton_Click);
			}
			calloutBrowseButton = value;
			if (calloutBrowseButton != null) {
				calloutBrowseButton.Click += new System.EventHandler(CalloutBrowseButton_Click);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal Button GetDeleteIncidentsButton()
		{
			return deleteIncidentsButton;
		}

		/// <summary>
		/// Same swap for the incident delete handler.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetDeleteIncidentsButton(Button value)
		{
			if (deleteIncidentsButton != null) {
				deleteIncidentsButton.Click -= new System.EventHandler(DeleteIncidentsButton_Click);
			}
			deleteIncidentsButton = value;
			if (deleteIncidentsButton != null) {
				deleteIncidentsButton.Click += new System.EventHandler(DeleteIncidentsButton_Click);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal Button GetDeleteCalloutsButton()
		{
			return deleteCalloutsButton;
		}

		/// <summary>
		/// Same swap for the callout delete handler.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetDeleteCalloutsButton(Button value)
		{
			if (deleteCalloutsButton != null) {
				deleteCalloutsButton.Click -= new System.EventHandler(DeleteCalloutsButton_Click);
			}
			deleteCalloutsButton = value;
			if (deleteCalloutsButton != null) {
				deleteCalloutsButton.Click += new System.EventHandler(DeleteCalloutsButton_Click);
			}
		}

		/// <summary>
		/// Used by the Load handler to show this button, and by LoadCalloutFile to hide it while a
		/// callout load runs and show it again at the normal end.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal Button GetCallsignOptionsButton()
		{
			return callsignOptionsButton;
		}

		/// <summary>
		/// Same swap for the callsign options handler.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetCallsignOptionsButton(Button value)
		{
			if (callsignOptionsButton != null) {
				callsignOptionsButton.Click -= new System.EventHandler(CallsignOptionsButton_Click);
			}
			callsignOptionsButton = value;
			if (callsignOptionsButton != null) {
				callsignOptionsButton.Click += new System.EventHandler(CallsignOptionsButton_Click);
			}
		}

		/// <summary>
		/// Used by both loaders to show the cancel button for the length of a load and hide it
		/// afterwards.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal Button GetCancelButton()
		{
			return cancelLoadButton;
		}

		/// <summary>
		/// Same swap for CancelLoadButton_Click.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetCancelButton(Button value)
		{
			if (cancelLoadButton != null) {
				cancelLoadButton.Click -= new System.EventHandler(CancelLoadButton_Click);
			}
			cancelLoadButton = value;
			if (cancelLoadButton != null) {
				cancelLoadButton.Click += new System.EventHandler(CancelLoadButton_Click);
			}
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal LinkLabel GetWebsiteLinkLabel()
		{
			return websiteLinkLabel;
		}

		/// <summary>
		/// Same swap for the link label's LinkClicked handler.
		/// </summary>
		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
		internal void SetWebsiteLinkLabel(LinkLabel value)
		{
			if (websiteLinkLabel != null) {
				websiteLinkLabel.LinkClicked -= new LinkLabelLinkClickedEventHandler(WebsiteLinkLabel_LinkClicked);
			}
			websiteLinkLabel = value;
			if (websiteLinkLabel != null) {
				websiteLinkLabel.LinkClicked += new LinkLabelLinkClickedEventHandler(WebsiteLinkLabel_LinkClicked);
			}
		}

		#endregion

		#region "User Functions"

		/// <summary>
		/// Writes one log line for a rejected incident record: a fixed prefix, the record's first
		/// field and the text for its error code.
		/// </summary>
		void LogIncidentError(string infn, int errCode)
		{
			// Write non-fatal error messages to log file
			string errStr = string.Empty;

			// LoadIncidentFile passes 2 for a missing or unreadable start time, 3 for an unusable
			// easting or northing, and 5 when the year or number conversion throws. It passes 4
			// when an insert fails with the recognised exception text. Any code without a case
			// gets the default text.
			switch (errCode) {
				case 1:
					errStr = EmbeddedStringLoader.GetString(942396553);
					break;
				case 2:
					errStr = EmbeddedStringLoader.GetString(942396584);
					break;
				case 3:
					errStr = EmbeddedStringLoader.GetString(942396495);
					break;
				case 4:
					errStr = EmbeddedStringLoader.GetString(942396535);
					break;
				case 5:
					errStr = EmbeddedStringLoader.GetString(942396463);
					break;
				default:
					errStr = EmbeddedStringLoader.GetString(942396882);
					break;
			}

            // Per-record lines like this pass false; the loaders' summary and failure lines pass
            // true.
            ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942396915) + infn + errStr, false);
		}

		/// <summary>
		/// Ends a load's transaction, at its end or when a failure ends it early: committing with
		/// nothing written would gain nothing, so an empty or fully rejected file is rolled back.
		/// </summary>
		void EndLoadTransaction(long updCount, bool restoreSpatialIndex)
		{
			// updCount counts successful callout or incident inserts only. Incident rows written
			// from callouts in attendance-only mode do not add to it, so whether they are kept
			// depends on the callout count.
			if (updCount > 0) {
				ModellerUtilities.Database.TransactionCommit();
			} else {
				ModellerUtilities.Database.TransactionRollBack();
			}
			// Callers pass true exactly when they turned the index off with
			// IncidentTableSpatialIndex(false): on every incident load, and on callout loads in
			// attendance-only mode. The index is turned back on after the commit or rollback,
			// never between rows.
			if (restoreSpatialIndex) {
				ModellerUtilities.Database.IncidentTableSpatialIndex(true);
			}
		}

		/// <summary>
		/// Writes one log line for a rejected row. Both loaders pass a row counter as incNo, so the
		/// line identifies the position in the file; ath carries the raw key text for code 11.
		/// </summary>
		void LogCalloutError(long incNo, int errCode, string ath)
		{
			// Write log messages to log file

			string errStr = string.Empty;

			// LoadCalloutFile passes 5 for the assigned time; 2, 3 and 4 for missing or unreadable
			// mobilised, attendance and release times; and 6, 7 and 8 when a stage falls more than
			// about 61 seconds before the previous one. It passes 9 for a blank key, 10 for an
			// all-blank row and 11 for a key BuildIncidentNumber rejects. LoadIncidentFile also
			// uses 11.
			switch (errCode) {
				case 1:
					errStr = EmbeddedStringLoader.GetString(942396803);
					break;
				case 2:
					errStr = EmbeddedStringLoader.GetString(942396832);
					break;
				case 3:
					errStr = EmbeddedStringLoader.GetString(942396750);
					break;
				case 4:
					errStr = EmbeddedStringLoader.GetString(942396789);
					break;
				case 5:
					errStr = EmbeddedStringLoader.GetString(942396695);
					break;
				case 6:
					errStr = EmbeddedStringLoader.GetString(942396721);
					break;
				case 7:
					errStr = EmbeddedStringLoader.GetString(942397165);
					break;
				case 8:
					errStr = EmbeddedStringLoader.GetString(942397093);
					break;
				case 9:
					errStr = EmbeddedStringLoader.GetString(942397020);
					break;
				// All-blank rows still add to keyNotUsedErrs and blankRecCnt in the loader; only
				// their log line is skipped, so trailing empty records do not fill the log.
				case 10:
					// Blank records are not logged
					return;
				// Only this code appends the key, and only when it has non-blank text, so a
				// rejected key appears in the log as typed in the file.
				case 11:
					errStr = EmbeddedStringLoader.GetString(942397048);
					if (!string.IsNullOrWhiteSpace(ath)) {
						errStr += string.Format(EmbeddedStringLoader.GetString(942396961), ath);
					}
					break;
				default:
					errStr = EmbeddedStringLoader.GetString(942396882);
					break;
			}

            // The row counter sits between a fixed prefix and the code's text.
            ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942396982) + incNo.ToString() + errStr, false);
		}

		/// <summary>
		/// Reports one list of values not found in a reference table. Every value gets its own log
		/// line, and a single message box gives the count, the first 29 values in sorted order and
		/// the log file path. The caller's list is emptied afterwards.
		/// </summary>
		void ReportUnrecognisedValues(System.Collections.ArrayList vid, string vidChr, string vehMsg)
		{
			// SubRoutine to provide unrecognised vehicles as info

			int maxMsgLines = 30;

			// An empty list produces neither log lines nor a message box, so the loaders pass
			// every list unconditionally.
			if (vid.Count > 0) {
				// Write errors out to log file
				StringBuilder str = new StringBuilder();

				// The header carries the full count, so it reports every value even when the box
				// lists only some.
				str.AppendFormat(EmbeddedStringLoader.GetString(942396986), vid.Count, vidChr, vehMsg);

				// ArrayList.Sort uses the default comparer, which orders strings by the current
				// culture.
				vid.Sort();

				int i = 0;

				foreach (string j in vid) {
					// Log file
					i++;

					// i starts at 1, so values 1 to 29 are listed and the 30th adds a fixed marker
					// instead. With 45 values the box shows 29 plus the marker, while the log gets
					// all 45.
					if (i < maxMsgLines) {
						str.Append( j + EmbeddedStringLoader.GetString(942362984));
					} else if (i == maxMsgLines) {
						str.Append(EmbeddedStringLoader.GetString(942397430));
					}

                    // Logged for every value regardless of the box limit.
                    ModellerUtilities.WriteLogLine(vidChr + EmbeddedStringLoader.GetString(942363593) + j + EmbeddedStringLoader.GetString(942397330) + vehMsg, false);
				}

				// Clear contents of the array
				vid.Clear();

				// Display a message
				str.Append(EmbeddedStringLoader.GetString(942397359) + ModellerUtilities.LogFilePath);
                // One box per non-empty list; the loaders call this after their row-error notice,
                // so these boxes follow it.
                ModellerUtilities.ShowMessage(str.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
		}

		/// <summary>
		/// Turns a record's key text into the stored integer incident number. The scheme is chosen
		/// by ModellerUtilities.ChartLayout, compared case-insensitively with four fixed layout
		/// names. Any exception, such as from non-numeric or out-of-range key text, makes the
		/// result -1, which both loaders treat as code 11.
		/// </summary>
		long BuildIncidentNumber(int inYear, string idNum)
		{
			// Return the integer incident number for the configured file format
			long intIdNum;

			try {
			    string userRegion = ModellerUtilities.ChartLayout ?? string.Empty;
			    if (string.Compare(userRegion, EmbeddedStringLoader.GetString(942353008), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
					// The key text is the number itself; Convert.ToInt32 limits it to the Int32
					// range.
					intIdNum = Convert.ToInt32(idNum);
				} else if (string.Compare(userRegion, EmbeddedStringLoader.GetString(942348255), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
					// Puts a two-digit year above eight digits of key. Year 2015 with key 1234
					// gives 15 × 100000000 + 1234 = 1500001234, and year 1998 with the same key
					// gives 98 × 100000000 + 1234. The L suffix makes the product a long.
					if (inYear >= 2000) {
						intIdNum = ((inYear - 2000) * 100000000L) + Convert.ToInt32(idNum);
					} else {
						intIdNum = ((inYear - 1900) * 100000000L) + Convert.ToInt32(idNum);
					}
				} else if (string.Compare(userRegion, EmbeddedStringLoader.GetString(942353019), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
					// Year times a million plus the key, computed in int arithmetic: year 2015
					// with key 42 gives 2015000042.
					intIdNum = (inYear * 1000000) + Convert.ToInt32(idNum);
				} else if (string.Compare(userRegion, EmbeddedStringLoader.GetString(942352910), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
					// Generate the number through the hashtable
					intIdNum = IncNumThroughHashtable(idNum);
				} else {
                    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942397258) + ModellerUtilities.ChartLayout + EmbeddedStringLoader.GetString(942397289), MessageBoxButtons.OK, MessageBoxIcon.Hand);
					// An unknown layout shows an error box; converting the empty string then
					// throws FormatException, so the catch returns -1 for that record.
					intIdNum = Convert.ToInt32(string.Empty);
				}
			} catch {
				intIdNum = -1;
			}
			return intIdNum;
		}

		/// <summary>
		/// Shows the callsign options form modally, centred on screen and given the same desktop;
		/// this handler waits until it closes.
		/// </summary>
		private void CallsignOptionsButton_Click(System.Object sender, System.EventArgs e)
		{
			new frmLoadCallsignOptions(desktop) {
				StartPosition = FormStartPosition.CenterScreen
			}.ShowDialog();
		}

		/// <summary>
		/// Splits one line into trimmed fields on delimIn, keeping delimiters that sit inside
		/// double quotes. A regex built around the delimiter finds every delimiter and quote, and
		/// the loop walks those matches with k as the start of the current field and i as the match
		/// index. With a comma, a,"b,c",d gives a, b,c and d. A trailing delimiter adds a final
		/// empty field, and a whitespace-only line gives one empty field.
		/// </summary>
		private string[] SplitRecord(string strIn, string delimIn)
		{
			int i;
			int j;
			string[] tmpString;
			const string doubleDell = "\"";

			// arraylist of items split out
			List<string> splitStrings = new List<string>();

			// Regex match of delimitter - "
			MatchCollection dMchs;

			int k;
			// StripPatternMatches runs before Trim, so every index below refers to the cleaned,
			// trimmed text rather than the raw line.
			string str = InputValidator.StripPatternMatches(strIn).Trim();

			int strLen = str.Length;

			// Look for " characters
			dMchs = Regex.Matches(str, EmbeddedStringLoader.GetString(942359520) + delimIn + EmbeddedStringLoader.GetString(942397186));

			k = 0;
			i = 0;
			// Each match is taken to be either the delimiter or a double quote. The loop stops
			// once all matches are used, and the text after the last delimiter is handled
			// afterwards.
			while (k <= strLen & i < dMchs.Count) {
				// A delimiter outside quotes closes the field running from k up to it.
				if (dMchs[i].Value == delimIn) {
					// Process this bit
					string str1 = str.Substring(k, dMchs[i].Index - k);
					splitStrings.Add(str1.Trim());

					// Increment start of string in idx
					k = dMchs[i].Index + 1;

					// Increment delim position in collection to next position
					i++;
				} else {
					// Point to the next character
					i++;

					// Find the next " character
					while (dMchs[i].Value != doubleDell) {
						i++;
					}
					// k + 1 skips the opening quote, which is expected at the field's start k, and
					// the length stops before the closing quote. In a,"b,c",d the quotes at 2 and
					// 6 give Substring(3, 3), that is b,c; the delimiter at 4 is passed over by
					// the inner search.
					string str2 = str.Substring(k + 1, dMchs[i].Index - k - 1);
					splitStrings.Add(str2.Trim());

					// Increment start of string in idx
					k = dMchs[i].Index + 1;

					// Increment delim position in collection to next position ahead of one after end of matching
					i++;
					// The match after the closing quote is taken as the delimiter ending the
					// quoted field, so k moves past it and the next i++ steps over it. At the end
					// of the line there is no such match, and k stays just after the quote.
					if (i < dMchs.Count) {
						// Increment start of string in idx
						k = dMchs[i].Index + 1;
					}
					i++;
				}
			}

			// Text after the last used delimiter becomes the final field, as d does in the example
			// above.
			if (k < strLen) {
				// Final bit of string if no delimeter - get text in between last point and end of string
				string str3 = str.Substring(k, strLen - k);
				splitStrings.Add(str3.Trim());
			} else if (k == strLen) {
				// k equals the length when the line ends in a delimiter, which gives an empty last
				// field, or in a closing quote, where no extra field is added.
				if (dMchs.Count == 0 || dMchs[dMchs.Count - 1].Value != doubleDell) {
					// Final bit of string if no delimeter - get text in between last point and end of string
					string str4 = str.Substring(k, strLen - k);
					splitStrings.Add(str4.Trim());
				}
			}


			// Move it to a dim'd string array
			tmpString = new string[splitStrings.Count];
			{
				j = 0;
				var ForEndVar = splitStrings.Count - 1;
				for (j = 0; j <= ForEndVar; j++) {
					// A field matching this fixed pattern, ignoring case, becomes empty, so the
					// loaders' IsNullOrEmpty checks treat it as missing.
					if (Regex.IsMatch(splitStrings[j], EmbeddedStringLoader.GetString(942397195), RegexOptions.IgnoreCase)) {
						tmpString[j] = string.Empty;
					} else {
						tmpString[j] = splitStrings[j];
					}
				}
			}

			// Release Memory
			splitStrings.Clear();

			// Return results from this sub
			return tmpString;

		}

		/// <summary>
		/// Imports a callout file in one transaction. Settings are read first, and any missing
		/// required column ends the method before the file is opened. For each non-empty line, the
		/// key and then the assigned, mobilised, attendance and release times are checked in that
		/// order; the first failure sets the error code, and a clean row is inserted as a callout.
		/// In attendance-only mode, the first successful callout for each incident number also
		/// writes an incident row from the same line.
		/// </summary>
		private void LoadCalloutFile(string inputFile)
		{
			// Sub routine to import callout records
			string[] reqArray;
			string testVal = string.Empty;
			DbGeneric.DI_Callout saveWorkload;
			DbGeneric.DI_Incident incidentUpdateStruct;

		    string unitConstr;

		    string delimiter;
		    // The delimiter is required because SplitRecord builds its match pattern around it.
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942397219), out delimiter)) {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942401732), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			    return;
			}

		    bool blHeader = false;
			string blString;
		    // The header flag counts only if the value matches the fixed text, ignoring case; a
		    // missing value means the first line is data.
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942401668), out blString) && string.Compare(blString.ToUpper(), EmbeddedStringLoader.GetString(942358550), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
				blHeader = true;
			}

		    // Character counts trimmed from the key before numbering. leftPadChrs removes
		    // characters from the end of the key and rightPadChrs from its start; both default to
		    // 0, meaning no trimming.
		    int leftPadChrs = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942401680), out unitConstr)) {
				leftPadChrs = int.Parse(unitConstr);
			}

		    int rightPadChrs = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942401719), out unitConstr)) {
				rightPadChrs = int.Parse(unitConstr);
			}

		    // Each required column number is 1-based, is read as reqArray[n - 1] and must be above
		    // zero. A missing or non-positive value stops the load with a warning before the file
		    // is opened.
		    int reqRCField;
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942401621), out unitConstr)) {
			    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942401651), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }
		    reqRCField = Convert.ToInt32(unitConstr);
		    if (reqRCField <= 0) {
			    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942401984), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }

		    int reqVehField;
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942401920), out unitConstr)) {
			    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942401953), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }
		    reqVehField = Convert.ToInt32(unitConstr);
		    if (reqVehField <= 0) {
		        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942401897), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }

		    int reqAssignedField;
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942401836), out unitConstr)) {
			    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942402251), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }
		    reqAssignedField = Convert.ToInt32(unitConstr);
		    if (reqAssignedField <= 0) {
		        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942402201), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }

		    int reqMobileField;
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402139), out unitConstr)) {
			    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942402051), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }
		    reqMobileField = Convert.ToInt32(unitConstr);
		    if (reqMobileField <= 0) {
		        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942402514), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }

		    int reqAttField;
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402460), out unitConstr)) {
			    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942402375), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }
		    reqAttField = Convert.ToInt32(unitConstr);
		    if (reqAttField <= 0) {
		        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942402321), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }

		    int reqTstopField;
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402782), out unitConstr)) {
			    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942402693), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }
		    reqTstopField = Convert.ToInt32(unitConstr);
		    if (reqTstopField <= 0) {
		        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942402635), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }

		    // Optional count of columns each row should have; 0 skips the check.
		    int expectedColumns = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402580), out unitConstr)) {
				expectedColumns = int.Parse(unitConstr);
			}

		    int reqIncYear = 0;
		    // A separate year column is read only for the two layouts whose numbers include a
		    // year. Otherwise reqIncYear stays 0 and the year comes from the assigned time.
		    if ((string.Compare(ModellerUtilities.ChartLayout, EmbeddedStringLoader.GetString(942348255), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 |
		     string.Compare(ModellerUtilities.ChartLayout, EmbeddedStringLoader.GetString(942353019), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) && ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402602), out unitConstr)) {
				reqIncYear = int.Parse(unitConstr);
			}

			double lOADate;
			double oadtMobilised;
			double oadtInAttendance;
			double oadtReleased;
		    // Tolerance in days for times that run backwards. A later stage may precede the
		    // earlier one by up to 0.000706018 × 86400 ≈ 61 seconds before the row is rejected
		    // with code 6, 7 or 8.
		    const double oadtDiffMax = -0.000706018;

			// Minutes to add when a time is missing
			double mobiliseMinutes = Convert.ToDouble(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942398848), EmbeddedStringLoader.GetString(942398909)));
			// Profile values in minutes, with a fixed default, used to fill missing times.
			// Dividing by 1440 turns minutes into the day fraction that OLE Automation dates use,
			// so 5 minutes adds about 0.00347.
			double attendanceMinutes = Convert.ToDouble(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942398791), EmbeddedStringLoader.GetString(942398909)));
			double releaseMinutes = Convert.ToDouble(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942398847), EmbeddedStringLoader.GetString(942398909)));

			// Each flag is true only when its profile value equals a fixed text, ignoring case.
			// The first three allow missing mobilised, attendance and release times to be
			// generated; the fourth allows a missing release time to be taken from the stored
			// incident stop.
			bool addMobiliseTime = string.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942398763), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
			bool addAttendanceTime = string.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942399200), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
			bool addReleaseTime = string.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942399128), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
			bool lookupIncidentStop = string.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942399060), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;

			// Open the file
			string fileStr = string.Empty;
			StreamReader objReader = null;
			try {
				// Byte-order mark detection is off, so the encoding from GetCharacterSet decides
				// how the file is read. If opening fails, the exception message is shown before
				// any transaction starts or any control changes.
				objReader = new StreamReader(inputFile, GetCharacterSet(), false);
			} catch (Exception oErr) {
			    ModellerUtilities.ShowMessage(oErr.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}

			// Distinct values not found in their reference tables, collected per load for
			// ReportUnrecognisedValues. In this loader only attendance-only mode fills the owning
			// station, type and life-risk lists.
			System.Collections.ArrayList errOwningStation = new System.Collections.ArrayList();
			System.Collections.ArrayList errCode = new System.Collections.ArrayList();
			System.Collections.ArrayList errLocation = new System.Collections.ArrayList();
			System.Collections.ArrayList errLifeRisk = new System.Collections.ArrayList();
			string protectChar1 = string.Empty;
			string protectChar2 = string.Empty;
			string protectChar3 = string.Empty;
			string protectChar4 = string.Empty;

			int startField = 0;
			int stopField = 0;
			int eastingField = 0;
			int northingField = 0;
			int reqIncTypeOrigField = 0;
			int reqOwningStationField = 0;
			int reqIncTypeField = 0;
			int rescue1Field = 0;
			int rescue2Field = 0;
			int rescue3Field = 0;
			int reqLRMainField = 0;
			int reqLRSubField = 0;
			int reqLRCatField = 0;
			int reqPropertyTypeField = 0;

			// Incident numbers already written as incident rows in this load, so later callouts
			// for the same incident do not update it again.
			System.Collections.Generic.List<long> dcfMultipleRecords = new System.Collections.Generic.List<long>();

			// The incident column numbers are optional here and stay 0 when not configured. The
			// reference patterns are read from the first column of each lookup table.
			if (attendanceOnly == true) {
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403030), out unitConstr)) {
					startField = int.Parse(unitConstr);
				}
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403051), out unitConstr)) {
					stopField = int.Parse(unitConstr);
				}
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402959), out unitConstr)) {
					eastingField = int.Parse(unitConstr);
				}
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402990), out unitConstr)) {
					northingField = int.Parse(unitConstr);
				}
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402894), out unitConstr)) {
					reqIncTypeOrigField = int.Parse(unitConstr);
				}
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942397967), out unitConstr)) {
					reqOwningStationField = int.Parse(unitConstr);
				}
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402922), out unitConstr)) {
					reqIncTypeField = int.Parse(unitConstr);
				}
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402836), out unitConstr)) {
					rescue1Field = int.Parse(unitConstr);
				}
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402870), out unitConstr)) {
					rescue2Field = int.Parse(unitConstr);
				}
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403281), out unitConstr)) {
					rescue3Field = int.Parse(unitConstr);
				}
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403314), out unitConstr)) {
					reqLRMainField = int.Parse(unitConstr);
				}
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403230), out unitConstr)) {
					reqLRSubField = int.Parse(unitConstr);
				}
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403257), out unitConstr)) {
					reqLRCatField = int.Parse(unitConstr);
				}
				if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403161), out unitConstr)) {
					reqPropertyTypeField = int.Parse(unitConstr);
				}

				protectChar1 = ModellerUtilities.ConcatenateFirstColumn(DbSelect.Unit);
				protectChar2 = ModellerUtilities.ConcatenateFirstColumn(DbSelect.cboIncidentType);
				protectChar3 = ModellerUtilities.ConcatenateFirstColumn(DbSelect.cboActualIncidentType);
				protectChar4 = ModellerUtilities.ConcatenateFirstColumn(DbSelect.cboLifeRiskCat);
			}

			// Per-load counters. rowIterCnt counts the header and non-empty lines and is the row
			// number written to the log; updCount counts successful callout inserts.
			// keyNotUsedErrs counts rejected rows, blankRecCnt all-blank rows, and dcfUpdateCount
			// the incident rows written in attendance-only mode.
			long incNo = 0;
			long rowIterCnt = 0;
			long updCount = 0;
			long keyNotUsedErrs = 0;
			long blankRecCnt = 0;
			long dcfUpdateCount = 0;
			System.DateTime dtTempDate;
			DayOfWeek dow;
			string oadtSave;

			System.Collections.ArrayList errVehicleNotConstred = new System.Collections.ArrayList();

            // The callsign options button is hidden and the progress and cancel controls are shown
            // for the load; the normal end restores them.
            ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942403077) + inputFile, true);
			Cursor.Current = Cursors.WaitCursor;
			GetCallsignOptionsButton().Visible = false;
			CalloutProgressCaptionLabel.Visible = true;
			CalloutProgressLabel.Visible = true;
			GetCancelButton().Visible = true;
			// Cleared before the loop so a cancel from an earlier load does not stop this one at
			// once.
			abortRequested = false;

			// Vehicle identifiers from the first column of the vehicles table, used to flag
			// unknown vehicles; a row with an unknown vehicle is still loaded.
			string protectVehicles = ModellerUtilities.ConcatenateFirstColumn(DbSelect.Vehicles);
			Stopwatch stopWatchImport = Stopwatch.StartNew();

			// Stop the spatial index from being modified with each record (avoid triggers creating indices for every record)
			if (attendanceOnly) {
				// Disabled for the bulk load and restored after commit or rollback, including
				// when a failed insert ends the load early.
				ModellerUtilities.Database.IncidentTableSpatialIndex(false);
			}

			// Start Database Transaction
			ModellerUtilities.Database.TransactionStart();

			// Advance past the header record
			if (blHeader == true) {
				// Skip first record
				objReader.ReadLine();
				// Counting the header keeps logged row numbers in step with the non-empty lines of
				// the file.
				rowIterCnt += 1;
			}

			// Main Loop that Processes Records in file
			do {
				// Escape clause
				if (abortRequested == true) {
					// Leaves the loop without ending the transaction; the code after the loop
					// commits or rolls back what was inserted so far.
					break;
				}

				// Default values for each record.
				incNo = 0;
				// Reset for every line so times from the previous row cannot leak into the checks
				// below.
				lOADate = 0;
				oadtMobilised = 0;
				oadtInAttendance = 0;
				oadtReleased = 0;
				testVal = string.Empty;
				// ReadLine returns null at the end of the file, which ends the do-while at its
				// condition; empty lines are skipped without being counted.
				fileStr = objReader.ReadLine();

				// Continue while there are values to get out of file and it was not blank
				if (!string.IsNullOrEmpty(fileStr)) {
					rowIterCnt += 1;
					// Every hundredth row updates the counter and pumps messages, which is where a
					// cancel click gets handled.
					if (rowIterCnt % 100 == 0) {
						CalloutProgressLabel.Text = rowIterCnt.ToString();
						Application.DoEvents();
					}

					// Read line from file
					reqArray = SplitRecord(fileStr, delimiter);

					// Check number of columns is as expected
					int numFlds = reqArray.GetUpperBound(0);
					// Only the row counted as 1 is checked, and numFlds is the highest index: with
					// expectedColumns 12, a row of 12 fields gives 11 and passes. A mismatch stops
					// the load, and with nothing inserted yet the transaction is rolled back.
					if (rowIterCnt == 1 && expectedColumns > 0 && (numFlds != expectedColumns - 1)) {
				        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942403103), MessageBoxButtons.OK, MessageBoxIcon.Hand);
						break;
					} else if (numFlds >= 5) {
						// Rows with at least six fields are processed; shorter ones count as
						// rejected with the default message.
						saveWorkload = new DbGeneric.DI_Callout();
						bool bRecErr = false;
						int errFld = 0;
						int incidentYear = 0;
						oadtSave = string.Empty;

						// A blank key is code 9. If the row is otherwise blank as well, it becomes
						// code 10 and counts as a blank record, whose log line LogCalloutError
						// suppresses.
						if (string.IsNullOrWhiteSpace(reqArray[reqRCField - 1])) {
							// Record has no incident number
							errFld = 9;
							bRecErr = true;
							bool allBlank = true;
							for (int fld = 0; fld <= numFlds - 1; fld++) {
								if (!string.IsNullOrWhiteSpace(reqArray[fld])) {
									allBlank = false;
									break;
								}
							}
							if (allBlank) {
								// Whole record is empty, stop message being sprayed out for each blank line at end of file
								errFld = 10;
								blankRecCnt += 1;
							}
						}

						// Assigned Date Checks
						if (!bRecErr) {
							// The assigned time is required: it is the baseline for the mobilised
							// check and supplies the year when no year column is set. A missing or
							// unreadable value gives code 5.
							if (!string.IsNullOrEmpty(reqArray[reqAssignedField - 1])) {
								try {
									// ParseDateTimeText gives an OLE Automation date as a double
									// for the checks, while the formatted string is what gets
									// stored.
									lOADate = ModellerUtilities.ParseDateTimeText(reqArray[reqAssignedField - 1]);
									saveWorkload.Assigned = ModellerUtilities.FormatDateTimeParts(reqArray[reqAssignedField - 1]);
									dtTempDate = System.DateTime.FromOADate(lOADate);
									incidentYear = dtTempDate.Year;
								} catch {
									bRecErr = true;
									errFld = 5;
								}
							} else {
								bRecErr = true;
								errFld = 5;
							}
						}

						// Work out Unique Incident Number
						if (!bRecErr) {
							// In the hashtable layout the raw key is kept as the original number
							// and mapped to an integer. testVal holds it for the incident row
							// written later in attendance-only mode.
							if (string.Compare(ModellerUtilities.ChartLayout, EmbeddedStringLoader.GetString(942352910), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
								// Generate internally
								testVal = reqArray[reqRCField - 1];
								saveWorkload.OriginalIncidentNumber = testVal;
								incNo = BuildIncidentNumber(0, testVal);
							} else {
								// Example: key AB123456X with leftPadChrs 1 and rightPadChrs 2
								// becomes AB123456, then 123456. Math.Max and Math.Min stop a
								// short key from throwing; such a key is left empty, and
								// BuildIncidentNumber then returns -1.
								string incidentNumOrg = reqArray[reqRCField - 1];
								// Manage Integer remainder lengths and start points
								if (leftPadChrs > 0) {
									//Remove trailing characters
									incidentNumOrg = incidentNumOrg.Substring(0, Math.Max(0, incidentNumOrg.Length - leftPadChrs));
								}
								if (rightPadChrs > 0) {
									//Remove leading characters
									incidentNumOrg = incidentNumOrg.Substring(Math.Min(rightPadChrs, incidentNumOrg.Length));
								}
								// Without a year column, the year of the assigned time is used. A
								// year column that does not parse as an integer makes the number
								// -1.
								bool yearOk = true;
								if (reqIncYear > 0) {
									yearOk = int.TryParse(reqArray[reqIncYear - 1], out incidentYear);
								}
								incNo = yearOk ? BuildIncidentNumber(incidentYear, incidentNumOrg) : -1;
							}
							saveWorkload.IncidentNo =(int) incNo;
							// Code 11 is logged here with the raw key. continue skips the rest of
							// the row, including the general error logging further down, so the
							// row is counted once.
							if (incNo == -1) {
								// Error Occurred - incident number not usable
								bRecErr = true;
								errFld = 11;
								LogCalloutError(rowIterCnt, errFld, reqArray[reqRCField - 1]);
								keyNotUsedErrs += 1;
								// continue inside a do-while jumps to the loop condition, which
								// holds because this line was not null, so reading goes on with
								// the next line.
								continue;
							}
						}

						if (!bRecErr) {
							// Vehicle Id
							string vehicleId = reqArray[reqVehField - 1];
							saveWorkload.VehicleId = vehicleId;
							// Each unknown vehicle enters the list once, checked with
							// ListContainsIgnoreCase, however often it appears in the file.
							if (!ModellerUtilities.MatchesPattern(protectVehicles, vehicleId) && !ModellerUtilities.ListContainsIgnoreCase(errVehicleNotConstred, vehicleId)) {
								errVehicleNotConstred.Add(vehicleId);
							}
						}

						if (!bRecErr) {
							// Validate Mobilised Date before using it
							if (!string.IsNullOrEmpty(reqArray[reqMobileField - 1])) {
								// A given mobilised time must not fall more than the tolerance
								// before the assigned time (code 6); an unreadable one is code 2.
								try {
									oadtMobilised = ModellerUtilities.ParseDateTimeText(reqArray[reqMobileField - 1]);
									if (oadtMobilised - lOADate < oadtDiffMax) {
										// Check Time Difference ok
										bRecErr = true;
										errFld = 6;
									}
									saveWorkload.Mobilised = ModellerUtilities.FormatDateTimeParts(reqArray[reqMobileField - 1]);
								} catch {
									bRecErr = true;
									errFld = 2;
								}
							} else if ((addMobiliseTime == true) & lOADate > 0) {
								// A generated mobilised time is the assigned time plus
								// mobiliseMinutes, capped at the attendance time, or at the
								// release time when attendance is empty. Assigned 10:00 with 3
								// minutes and attendance 10:02 gives 10:02. Without the flag or an
								// assigned time, a missing value is code 2.
								oadtMobilised = lOADate + mobiliseMinutes / (double)1440;
								try {
									if (!string.IsNullOrEmpty(reqArray[reqAttField - 1])) {
										// Do not go past the attendance time
										double tTime = ModellerUtilities.ParseDateTimeText(reqArray[reqAttField - 1]);
										if (oadtMobilised > tTime) {
											oadtMobilised = tTime;
										}
									} else if (!string.IsNullOrEmpty(reqArray[reqTstopField - 1])) {
										double testTim = ModellerUtilities.ParseDateTimeText(reqArray[reqTstopField - 1]);
										if (oadtMobilised > testTim) {
											oadtMobilised = testTim;
										}

									}
								} catch {
									bRecErr = true;
									errFld = 2;
								}
								// The generated value is stored in a fixed date-time format. The
								// same format is used for generated attendance and release times
								// and for parsing a looked-up incident stop.
								dtTempDate = System.DateTime.FromOADate(oadtMobilised);
								saveWorkload.Mobilised = dtTempDate.ToString(EmbeddedStringLoader.GetString(942351966));
							} else {
								bRecErr = true;
								errFld = 2;
							}
						}

						if (!bRecErr) {
							// Validate Attendance Time Availability 1st
							if (!string.IsNullOrEmpty(reqArray[reqAttField - 1])) {
								// OK - change to OADate
								try {
									// Attendance is checked against the mobilised time: code 7 if
									// it runs back by more than the tolerance, code 3 if it is
									// unreadable.
									oadtInAttendance = ModellerUtilities.ParseDateTimeText(reqArray[reqAttField - 1]);
									if (oadtInAttendance - oadtMobilised < oadtDiffMax) {
										// Check Time Difference ok
										bRecErr = true;
										errFld = 7;
									}
									saveWorkload.InAttendance = ModellerUtilities.FormatDateTimeParts(reqArray[reqAttField - 1]);
								} catch {
									bRecErr = true;
									errFld = 3;
								}
							} else if ((addAttendanceTime == true) & oadtMobilised > 0) {
								// Add a few minutes
								oadtInAttendance = oadtMobilised + attendanceMinutes / (double)1440;
								// A generated attendance time is the mobilised time plus
								// attendanceMinutes, capped at the release time if one is given.
								if (!string.IsNullOrEmpty(reqArray[reqTstopField - 1])) {
									// Do not go past the release time
									double tTime = ModellerUtilities.ParseDateTimeText(reqArray[reqTstopField - 1]);
									if (oadtInAttendance > tTime) {
										oadtInAttendance = tTime;
									}
								}
								dtTempDate = System.DateTime.FromOADate(oadtInAttendance);
								saveWorkload.InAttendance = dtTempDate.ToString(EmbeddedStringLoader.GetString(942351966));
							} else {
								bRecErr = true;
								errFld = 3;
							}
						}

						if (!bRecErr) {
							// Validate TStop Time Availabilty.
							if (!string.IsNullOrEmpty(reqArray[reqTstopField - 1])) {
								// OK - change to OADate
								try {
									oadtReleased = ModellerUtilities.ParseDateTimeText(reqArray[reqTstopField - 1]);
									// A release time that runs back from attendance by more than
									// the tolerance is code 8.
									if (oadtReleased - oadtInAttendance < oadtDiffMax) {
										// Check Time Difference ok
										bRecErr = true;
										errFld = 8;
									}

									oadtSave = Convert.ToString(System.DateTime.FromOADate(oadtReleased));

									// Test Value for day of week etc
									dtTempDate = System.DateTime.FromOADate(oadtReleased);
									// Any exception from these day-of-week, date-only and
									// time-only conversions sends the row to code 4 through the
									// catch.
									dow = dtTempDate.DayOfWeek;
									dow.ToString();

									Convert.ToString(System.DateTime.FromOADate(ModellerUtilities.ParseDateOnly(reqArray[reqTstopField - 1])));
									Convert.ToString(System.DateTime.FromOADate(ModellerUtilities.ParseTimeOnly(reqArray[reqTstopField - 1])));

								} catch {
									bRecErr = true;
									errFld = 4;
								}
							} else {
								// Null Tstop
								bRecErr = true;
								// A missing release time starts as code 4 and is cleared by either
								// recovery below. If both apply, the generated time is kept,
								// because the looked-up stop is used only while oadtReleased is
								// still 0.
								errFld = 4;

								// Calculate TStop from the attendance time
								if (addReleaseTime & oadtInAttendance > 0) {
									// Example: attendance at 10:00 with releaseMinutes 30 gives
									// 10:30.
									oadtReleased = oadtInAttendance + releaseMinutes / (double)1440;
									oadtSave = Convert.ToString(System.DateTime.FromOADate(oadtReleased));

									// Test Value for day of week etc
									dtTempDate = System.DateTime.FromOADate(oadtReleased);
									dow = dtTempDate.DayOfWeek;
									dow.ToString();

									Convert.ToString(System.DateTime.FromOADate(oadtReleased));
									Convert.ToString(System.DateTime.FromOADate(oadtReleased - Math.Floor(oadtReleased)));
									bRecErr = false;
								}
								// Looks up the stop time already stored for this incident number
								// and parses it with the fixed format and the invariant culture.
								if (lookupIncidentStop == true && ModellerUtilities.Database.GetIncidentStop(incNo, out oadtSave)) {
									dtTempDate = System.DateTime.ParseExact(oadtSave, EmbeddedStringLoader.GetString(942351966), CultureInfo.InvariantCulture);
									// oadtReleased is reset to 0 for every row, so 0 here means no
									// release time was generated.
									if (oadtReleased == 0) {
										oadtReleased = dtTempDate.ToOADate();
									}
									dow = dtTempDate.DayOfWeek;
									dow.ToString();
									oadtSave.Substring(0, 10);
									oadtSave.Substring(11, 8);
									bRecErr = false;
								}
							}
						}

						if (!bRecErr) {
							// OK Insert output into database.
							dtTempDate = System.DateTime.FromOADate(oadtReleased);
							// Every stored time is a formatted string; the release time is
							// formatted only once the row has passed all checks.
							saveWorkload.Released = dtTempDate.ToString(EmbeddedStringLoader.GetString(942351966));

							// A true result counts the callout; false ends the whole load in the
							// else branch below.
							if (ModellerUtilities.Database.TransactionUpdate(DbUpdate.DispatchIncidents, saveWorkload, null) == true) {
								// Successful updated record
								updCount += 1;
								// Runs only for the first successful callout of each incident
								// number in this load. If the incident write fails, the number is
								// not recorded, so the next callout for that incident tries again.
								if (attendanceOnly && !ModellerUtilities.ListContainsLong(dcfMultipleRecords, incNo)) {
									// Multiple callouts for an incident are common,
									// so only update each incident once from the callout input
									incidentUpdateStruct = new DbGeneric.DI_Incident();
									// Set when the start time or a coordinate is unusable. After
									// that the coordinates, incident types and life-risk fields
									// are left unset, while the owning station, start, stop and
									// rescue counts may still be filled.
									var mayNotChangeIncidentNumber = false;
									incidentUpdateStruct.IncidentNo =(int) incNo;
									if (reqOwningStationField > 0) {
										string owningStation = reqArray[reqOwningStationField - 1];
										if (!string.IsNullOrEmpty(owningStation)) {
											try {
												incidentUpdateStruct.OwningStation = owningStation;
												// Unknown owning stations are collected for the
												// report but still stored.
												if (!ModellerUtilities.MatchesPattern(protectChar1, owningStation) && !ModellerUtilities.ListContainsIgnoreCase(errOwningStation, owningStation)) {
													errOwningStation.Add(owningStation);
												}
											} catch {
											}
										}
									}
									// Any exception here sets the flag instead of rejecting the
									// callout, which is already inserted.
									try {
										incidentUpdateStruct.Start = ModellerUtilities.FormatDateTimeParts(reqArray[startField - 1]);
									} catch {
										// Record without a usable start time
										mayNotChangeIncidentNumber = true;
									}
									if (!string.IsNullOrEmpty(reqArray[stopField - 1]))
										incidentUpdateStruct.Stop = ModellerUtilities.FormatDateTimeParts(reqArray[stopField - 1]);
									if (!mayNotChangeIncidentNumber) {
										double coordValue;
										// A coordinate must be non-empty, differ from a fixed
										// placeholder text (ignoring case) and parse as a double;
										// otherwise the flag is set.
										if ((!string.IsNullOrEmpty(reqArray[eastingField - 1]) & string.Compare(reqArray[eastingField - 1], EmbeddedStringLoader.GetString(942345695), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0) && double.TryParse(reqArray[eastingField - 1], out coordValue)) {
											incidentUpdateStruct.Easting = coordValue;
										} else {
											// Easting not usable
											mayNotChangeIncidentNumber = true;
										}
									}
									if (!mayNotChangeIncidentNumber) {
										double coordValue;
										if ((!string.IsNullOrEmpty(reqArray[northingField - 1]) & string.Compare(reqArray[northingField - 1], EmbeddedStringLoader.GetString(942345695), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0) && double.TryParse(reqArray[northingField - 1], out coordValue)) {
											incidentUpdateStruct.Northing = coordValue;
										} else {
											// Northing not usable
											mayNotChangeIncidentNumber = true;
										}
									}
									// Rescue, injury and death counts are copied as text whenever
									// their columns are configured and non-empty, whatever the
									// flag says.
									if (rescue1Field > 0 && !string.IsNullOrEmpty(reqArray[rescue1Field - 1])) {
										incidentUpdateStruct.NumRescues = reqArray[rescue1Field - 1];
									}
									if (rescue2Field > 0 && !string.IsNullOrEmpty(reqArray[rescue2Field - 1])) {
										incidentUpdateStruct.NumInjuries = reqArray[rescue2Field - 1];
									}
									if (rescue3Field > 0 && !string.IsNullOrEmpty(reqArray[rescue3Field - 1])) {
										incidentUpdateStruct.NumDeaths = reqArray[rescue3Field - 1];
									}
									if (!mayNotChangeIncidentNumber) {
										string incTypeOrig = reqArray[reqIncTypeOrigField - 1];
										if (!string.IsNullOrEmpty(incTypeOrig)) {
											incidentUpdateStruct.IncidentTypeOriginal = incTypeOrig;
											if (!ModellerUtilities.MatchesPattern(protectChar3, incTypeOrig) && !ModellerUtilities.ListContainsIgnoreCase(errCode, incTypeOrig)) {
												errCode.Add(incTypeOrig);
											}
										}
									}
									// The actual type is optional and is checked against the
									// incident type pattern; unknown values are collected in
									// errLocation.
									if (!mayNotChangeIncidentNumber && reqIncTypeField > 0) {
										// Actual incident type
										string incTypeActual = reqArray[reqIncTypeField - 1];
										if (!string.IsNullOrEmpty(incTypeActual)) {
											incidentUpdateStruct.IncidentTypeActual = incTypeActual;
											if (!ModellerUtilities.MatchesPattern(protectChar2, incTypeActual) && !ModellerUtilities.ListContainsIgnoreCase(errLocation, incTypeActual)) {
												errLocation.Add(incTypeActual);
											}
										}
									}
									if (!mayNotChangeIncidentNumber) {
										if (reqLRMainField > 0) {
											incidentUpdateStruct.LifeRiskMainType = reqArray[reqLRMainField - 1];
										}
										if (reqLRSubField > 0) {
											incidentUpdateStruct.LifeRiskSubType = reqArray[reqLRSubField - 1];
										}
										if (reqLRCatField > 0) {
											string lifeRiskCat = reqArray[reqLRCatField - 1];
											if (!string.IsNullOrEmpty(lifeRiskCat)) {
												incidentUpdateStruct.LifeRiskCategory = lifeRiskCat;
												if (!ModellerUtilities.MatchesPattern(protectChar4, lifeRiskCat) && !ModellerUtilities.ListContainsIgnoreCase(errLifeRisk, lifeRiskCat)) {
													errLifeRisk.Add(lifeRiskCat);
												}
											}
										}
									}
									// The property type has a fixed substring replaced before
									// storing, as in LoadIncidentFile.
									if (!bRecErr && reqPropertyTypeField > 0 && !string.IsNullOrEmpty(reqArray[reqPropertyTypeField - 1])) {
										incidentUpdateStruct.PropertyType = reqArray[reqPropertyTypeField - 1].Replace(EmbeddedStringLoader.GetString(942360100), EmbeddedStringLoader.GetString(942360108));
									}
									// Only the hashtable layout has an original key text to carry
									// over.
									if (string.Compare(ModellerUtilities.ChartLayout, EmbeddedStringLoader.GetString(942352910), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
										incidentUpdateStruct.OriginalIncidentNumber = testVal;
									}


									// A failed incident write neither stops the load nor rejects
									// the callout. It is logged unless the exception text contains
									// a fixed marker, the same one LoadIncidentFile treats as its
									// code 4.
									if (ModellerUtilities.Database.TransactionUpdate(DbUpdate.Incidents, incidentUpdateStruct, null) == true) {
										// Successful updated incident attendance times
										dcfMultipleRecords.Add(incNo);
										dcfUpdateCount += 1;
									} else {
										if (!ModellerUtilities.Database.ExceptionMessage.Contains(EmbeddedStringLoader.GetString(942403539))) {
                                            ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942403555) + ModellerUtilities.Database.ExceptionMessage, true);
										}
									}
								}
							} else {
								// A failed callout insert ends the load at once. The file is
								// closed, the transaction is ended as at the end of a load, and
								// the counts are read back from the table.
								System.Windows.Forms.Cursor.Current = Cursors.Default;
                                // Callouts inserted before this row are committed if there are
                                // any; otherwise everything is rolled back.
                                ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942403470) + ModellerUtilities.Database.ExceptionMessage), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                                ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942403491) + ModellerUtilities.Database.ExceptionMessage, true);
                                ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942403519) + updCount.ToString(), true);
								objReader.Close();
								// The spatial index is restored only when attendance-only mode
								// turned it off.
								EndLoadTransaction(updCount, attendanceOnly);
								CalloutCountLabel.Text = ModellerUtilities.Database.Count(DbCount.Table, EmbeddedStringLoader.GetString(942362110), string.Empty).ToString();
								return;
							}
						} else {
							// Report Errors to Log File
							LogCalloutError(rowIterCnt, errFld, string.Empty);
							// Every rejected row, blank or not, adds to keyNotUsedErrs; the log
							// line comes from LogCalloutError.
							keyNotUsedErrs += 1;
						}
					} else {
						// File not in Correct Format
						keyNotUsedErrs += 1;
                        // Rows with fewer than six fields are logged with the default error text.
                        ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942396982) + rowIterCnt.ToString() + EmbeddedStringLoader.GetString(942396882), false);
					}
				}
			} while (!(fileStr == null));

			// Commit Transaction - only do if updateCount is incremented!!!
			// and restore the spatial index
			EndLoadTransaction(updCount, attendanceOnly);
			// The timing covers the reads, the inserts and the commit or rollback.
			stopWatchImport.Stop();

			if (ModellerUtilities.UseDateLabels) {
				// Whole seconds come from integer division, and Math.Max(1, …) avoids dividing by
				// zero. 5000 rows in 800 ms give 0 seconds and a rate of 5000; in 2500 ms they
				// give 2 seconds and 2500.
				long elapsedSeconds = stopWatchImport.ElapsedMilliseconds / (long) 1000;
				if (dcfUpdateCount == 0) {
                    ModellerUtilities.WriteLogRaw(string.Format(EmbeddedStringLoader.GetString(942403413), updCount, elapsedSeconds, updCount / Math.Max(1L, elapsedSeconds)));
				} else {
                    // When incident rows were written, the rate counts callouts and incidents
                    // together.
                    ModellerUtilities.WriteLogRaw(string.Format(EmbeddedStringLoader.GetString(942403357), new object[] {
						updCount,
						dcfUpdateCount,
						elapsedSeconds,
						(updCount + dcfUpdateCount) / Math.Max(1L, elapsedSeconds)
					}));
				}
			}

			GetCancelButton().Visible = false;

			// Only logged here; the message box comes after cleanup.
			if (abortRequested == true) {
				// User Aborted
                ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942399735), true);
			}

            ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942399633) + updCount.ToString(), true);

			// The blank-row figure is appended only when blank rows were seen; those rows are
			// already included in keyNotUsedErrs.
			if (blankRecCnt == 0) {
                ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942399663) + keyNotUsedErrs.ToString(), true);
			} else {
                ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942399663) + keyNotUsedErrs.ToString() + EmbeddedStringLoader.GetString(942399559) + blankRecCnt.ToString() + EmbeddedStringLoader.GetString(942399560), true);
			}

			// Number of distinct incidents written from the callout file.
			if (attendanceOnly == true) {
                ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942399597) + dcfMultipleRecords.Count.ToString(), true);
			}

			// close input file
			objReader.Close();

			// Release the original incident number lookup
			RemoveHashtable();

			// Close and re-open the database connection
			ModellerUtilities.Database.CloseAndOpenConnection();

			// Counts are read after the connection is reopened. The incident count is refreshed
			// too in attendance-only mode, because this load wrote incidents.
			CalloutCountLabel.Text = ModellerUtilities.Database.Count(DbCount.Table, EmbeddedStringLoader.GetString(942362110), string.Empty).ToString();
			if (attendanceOnly == true) {
				IncidentCountLabel.Text = ModellerUtilities.Database.Count(DbCount.Table, EmbeddedStringLoader.GetString(942395828), string.Empty).ToString();
			}

			// Re-instate The cursor
			Cursor.Current = Cursors.Default;

			// Restore the buttons and progress labels
			GetCallsignOptionsButton().Visible = true;
			CalloutProgressCaptionLabel.Visible = false;
			CalloutProgressLabel.Visible = false;

			// A cancelled load shows only the cancelled message; the error notice and
			// unrecognised-value reports are skipped, and the collected lists are discarded.
			if (abortRequested == true) {
                ModellerUtilities.ShowMessage(cancelledMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}

			// Now highlight errors
			if ((keyNotUsedErrs > 0) )  {
                // One notice for all rejected rows, pointing to the log file.
                ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942399493) + ModellerUtilities.LogFilePath), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}

			// One report per list, in this order: vehicles, owning stations, actual types,
			// original types, life-risk categories.
			ReportUnrecognisedValues(errVehicleNotConstred, EmbeddedStringLoader.GetString(942399941), EmbeddedStringLoader.GetString(942399957));
			ReportUnrecognisedValues(errOwningStation, EmbeddedStringLoader.GetString(942399969), EmbeddedStringLoader.GetString(942399988));
			ReportUnrecognisedValues(errLocation, EmbeddedStringLoader.GetString(942399995), EmbeddedStringLoader.GetString(942399895));
			ReportUnrecognisedValues(errCode, EmbeddedStringLoader.GetString(942399995), EmbeddedStringLoader.GetString(942399915));
			ReportUnrecognisedValues(errLifeRisk, EmbeddedStringLoader.GetString(942399817), EmbeddedStringLoader.GetString(942399833));
		}

		/// <summary>
		/// Imports an incident file in one transaction with the spatial index off. Required
		/// settings are read first. Each non-empty line with at least five fields is checked for
		/// start time, key and coordinates, optional fields are copied, and the row is inserted. A
		/// failed insert is either logged as a known error or makes the user choose whether to
		/// continue; the normal end matches LoadCalloutFile.
		/// </summary>
		private void LoadIncidentFile(string inputFile)
		{
			// Sub routine to import incident records
			string[] reqArray;
			string testVal = string.Empty;
			DbGeneric.DI_Incident saveWorkload;

		    string unitConstr;

		    string delimiter = string.Empty;
		    // Uses the same delimiter, header and trimming settings as the callout loader.
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942397219), out delimiter)) {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942401732), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			    return;
			}

		    bool blHeader = false;
			string blString;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942401668), out blString) && string.Compare(blString.ToUpper(), EmbeddedStringLoader.GetString(942358550), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
				blHeader = true;
			}

		    int leftPadChrs = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942401680), out unitConstr)) {
				leftPadChrs = Convert.ToInt32(unitConstr);
			}

		    int rightPadChrs = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942401719), out unitConstr)) {
				rightPadChrs = Convert.ToInt32(unitConstr);
			}

		    int recordKeyField;
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942399869), out unitConstr)) {
		        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942399771), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }
		    // The key, start, easting, northing and original-type columns are required and must be
		    // positive. The stop column must be configured but may be 0, which skips the stop
		    // time.
		    recordKeyField = Convert.ToInt32(unitConstr);
		    if (recordKeyField <= 0) {
		        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942400232), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }

			int startField = 0;
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403030), out unitConstr)) {
			    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942400187), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }
		    startField = Convert.ToInt32(unitConstr);
		    if (startField <= 0) {
		        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942400007), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }

		    int tStopField;
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403051), out unitConstr)) {
		        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942400457), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }
		    tStopField = Convert.ToInt32(unitConstr);

		    int eastingField;
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402959), out unitConstr)) {
			    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942400404), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }
		    eastingField = Convert.ToInt32(unitConstr);
		    if (eastingField <= 0) {
		        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942400338), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }

		    int northingField;
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402990), out unitConstr)) {
			    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942400294), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }
		    northingField = Convert.ToInt32(unitConstr);
		    if (northingField <= 0) {
		        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942400749), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }

		    int reqIncOrigCodeField;
		    if (!ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402894), out unitConstr)) {
		        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942400690), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }
		    reqIncOrigCodeField = Convert.ToInt32(unitConstr);
		    if (reqIncOrigCodeField <= 0) {
		        ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942400517), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
		    }

		    // Optional columns default to 0 and are skipped when 0.
		    int owningStationField = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942397967), out unitConstr)) {
				owningStationField = int.Parse(unitConstr);
			}

		    int resU1Field = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402922), out unitConstr)) {
				resU1Field = int.Parse(unitConstr);
			}

		    int rescue1Field = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402836), out unitConstr)) {
				rescue1Field = int.Parse(unitConstr);
			}

		    int rescue2Field = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942402870), out unitConstr)) {
				rescue2Field = int.Parse(unitConstr);
			}

		    int rescue3Field = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403281), out unitConstr)) {
				rescue3Field = int.Parse(unitConstr);
			}

		    int reqU4Field = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403314), out unitConstr)) {
				reqU4Field = int.Parse(unitConstr);
			}

		    int reqU5Field = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403230), out unitConstr)) {
				reqU5Field = int.Parse(unitConstr);
			}

		    // Used only in the first-row check below, as the number of columns a row should have.
		    int reqIncField = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942400982), out unitConstr)) {
				reqIncField = int.Parse(unitConstr);
			}

		    int reqU6Field = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403257), out unitConstr)) {
				reqU6Field = int.Parse(unitConstr);
			}

		    int UPRNField = 0;
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942403161), out unitConstr)) {
				UPRNField = int.Parse(unitConstr);
			}

		    int reqIncYear = 0;
		    // Same year-column rule as the callout loader; without a year column, the year comes
		    // from the start time.
		    if ((string.Compare(ModellerUtilities.ChartLayout, EmbeddedStringLoader.GetString(942348255), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 |
		     string.Compare(ModellerUtilities.ChartLayout, EmbeddedStringLoader.GetString(942353019), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) && ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942401013), out unitConstr)) {
				reqIncYear = int.Parse(unitConstr);
			}

		    string defIncType = string.Empty;
		    // Default original incident type, used when that field is blank.
		    if (ModellerUtilities.TryGetConfigValue(EmbeddedStringLoader.GetString(942400913), out unitConstr)) {
				defIncType = unitConstr;
			}

			// Open the file
			string fileStr = string.Empty;
			StreamReader objReader = null;
			try {
				// Opened without byte-order mark detection, as in LoadCalloutFile; on failure
				// nothing has started yet.
				objReader = new StreamReader(inputFile, GetCharacterSet(), false);
			} catch (Exception oErr) {
			    ModellerUtilities.ShowMessage(oErr.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}

			// Keep a count of the number of iterations
			long recordCount = 0;
			// recordCount counts non-empty lines and is the row number in the log. rowIterCnt
			// counts loop passes, including blank lines and the final end-of-file read, and drives
			// the progress display and the first-row check.
			long updCount = 0;
			long keyNotUsedErrs = 0;

			System.Collections.ArrayList errOwningStation = new System.Collections.ArrayList();
			System.Collections.ArrayList errCode = new System.Collections.ArrayList();
			System.Collections.ArrayList errLocation = new System.Collections.ArrayList();
			System.Collections.ArrayList errOrigIncRef = new System.Collections.ArrayList();

            ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942400944) + inputFile, true);
			Cursor.Current = Cursors.WaitCursor;
			IncidentProgressCaptionLabel.Visible = true;
			IncidentProgressLabel.Visible = true;
			GetCancelButton().Visible = true;
			abortRequested = false;

			// Reference patterns from the first column of each lookup table, used to flag unknown
			// values, which are still loaded.
			string protectChar1 = ModellerUtilities.ConcatenateFirstColumn(DbSelect.Unit);
			string protectChar2 = ModellerUtilities.ConcatenateFirstColumn(DbSelect.cboIncidentType);
			string protectChar3 = ModellerUtilities.ConcatenateFirstColumn(DbSelect.cboActualIncidentType);
			string protectChar4 = ModellerUtilities.ConcatenateFirstColumn(DbSelect.cboLifeRiskCat);

			// Stopwatch to record speed of database import
			Stopwatch stopWatchImport = Stopwatch.StartNew();

			// Stop the spatial index from being modified with each record (avoid update trigger overhead)
			ModellerUtilities.Database.IncidentTableSpatialIndex(false);

			// Start Database Transaction
			ModellerUtilities.Database.TransactionStart();

			// If header row exists then skip it
			if (blHeader == true) {
				// Skip first record
				objReader.ReadLine();
			}

			// Starts after the header skip, so the header is not counted here.
			long rowIterCnt = 0;

			// Main Loop that Processes Records in file
			do {
				// User abort
				if (abortRequested == true) {
					break;
				}

				// Incremented before the read, so a blank line or the end-of-file pass still
				// advances the progress counter.
				rowIterCnt += 1;
				// Update every 100 records at a time
				if (rowIterCnt % 100 == 0) {
					IncidentProgressLabel.Text = rowIterCnt.ToString();
					Application.DoEvents();
				}

				fileStr = objReader.ReadLine();

				if (!string.IsNullOrEmpty(fileStr)) {
					recordCount += 1;

					// Read line from file
					reqArray = SplitRecord(fileStr, delimiter);

					// Check number of columns is as it should be
					int numFlds = reqArray.GetUpperBound(0);
					// Applies only when the first line read after any header is non-empty.
					// Example: reqIncField 20 expects 20 fields, giving numFlds 19.
					if (rowIterCnt == 1 && reqIncField > 0 && (numFlds != reqIncField - 1)) {
					    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942403103), MessageBoxButtons.OK, MessageBoxIcon.Hand);
						break;
					} else if (numFlds >= 4) {
						// At minimum we need a start and incident number and easting and northing and Qty
						bool bRecErr = false;
						int errFld = 0;
						// Rows with at least five fields get a fresh record, so values from a
						// rejected row never carry over.
						saveWorkload = new DbGeneric.DI_Incident();

						// Start Time
						if (!string.IsNullOrEmpty(reqArray[startField - 1])) {
							// The start time is required. A missing or unreadable one is code 2,
							// and the checks after it are skipped.
							try {
								saveWorkload.Start = ModellerUtilities.FormatDateTimeParts(reqArray[startField - 1]);
							} catch {
								bRecErr = true;
								errFld = 2;
							}
						} else {
							bRecErr = true;
							errFld = 2;
						}

						// Unique ID
						if (!bRecErr) {
							long idRet = 0;
							// Handle numbering which needs generation of unique record at this level.
							if (string.Compare(ModellerUtilities.ChartLayout, EmbeddedStringLoader.GetString(942352910), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
								// In the hashtable layout the year is not used, and the raw key is
								// stored alongside the generated number.
								idRet = BuildIncidentNumber(0, reqArray[recordKeyField - 1]);
								saveWorkload.OriginalIncidentNumber = reqArray[recordKeyField - 1];
							} else {
								// Trimmed as in LoadCalloutFile: leftPadChrs characters come off
								// the end, then rightPadChrs off the start.
								string incidentNumOrg = reqArray[recordKeyField - 1];

								// Manage Integer remainder lengths and start points
								if (leftPadChrs > 0) {
									//Remove trailing characters
									incidentNumOrg = incidentNumOrg.Substring(0, incidentNumOrg.Length - leftPadChrs);
								}
								if (rightPadChrs > 0) {
									//Remove leading characters
									incidentNumOrg = incidentNumOrg.Substring(rightPadChrs);
								}

								// The year comes from the year column if one is configured,
								// otherwise from the start time re-parsed in the fixed format. Any
								// failure here is code 5, with idRet left at 0.
								try {
									int incidentYear = 0;
									if (reqIncYear > 0) {
										incidentYear = Convert.ToInt32(reqArray[reqIncYear - 1]);
									} else {
										incidentYear = DateTime.ParseExact(ModellerUtilities.FormatDateTimeParts(reqArray[startField - 1]), EmbeddedStringLoader.GetString(942351966), CultureInfo.InvariantCulture).Year;
									}
									idRet = BuildIncidentNumber(incidentYear, incidentNumOrg);
								} catch {
									bRecErr = true;
									errFld = 5;
								}
							}
							saveWorkload.IncidentNo =(int) idRet;
							// -1 is code 11, logged through LogCalloutError with the record count
							// and raw key; continue skips the rest of the row, so it is counted
							// only once.
							if (idRet == -1) {
								// Error Occurred - incident number not usable
								bRecErr = true;
								errFld = 11;
								LogCalloutError(recordCount, errFld, reqArray[recordKeyField - 1]);
								keyNotUsedErrs += 1;
								continue;
							}
						}

						// Owning Station
						if (!bRecErr && owningStationField > 0) {
							testVal = reqArray[owningStationField - 1];
							if (!string.IsNullOrEmpty(testVal)) {
								// The stored station has a fixed substring replaced, but the
								// reference check uses the text as read.
								saveWorkload.OwningStation = testVal.Replace(EmbeddedStringLoader.GetString(942360100), EmbeddedStringLoader.GetString(942360108));
								if (!ModellerUtilities.MatchesPattern(protectChar1, testVal) && !ModellerUtilities.ListContainsIgnoreCase(errOwningStation, testVal)) {
									errOwningStation.Add(testVal);
								}
							}
						}

						// Stop time - Has to be valid string
						if (!bRecErr && tStopField > 0 && !string.IsNullOrEmpty(reqArray[tStopField - 1])) {
							// The stop time is optional: an unreadable value is ignored, and a
							// formatted value starting with a fixed prefix is logged and left
							// unset, while the record is still loaded.
							try {
								string tsSave = ModellerUtilities.FormatDateTimeParts(reqArray[tStopField - 1]);

								if (tsSave.StartsWith(EmbeddedStringLoader.GetString(942353442))) {
                                    ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942396915) + reqArray[0] + EmbeddedStringLoader.GetString(942400842), false);
								} else {
									saveWorkload.Stop = tsSave;
								}
							} catch {
							}
						}

						if (!bRecErr) {
							// Easting
							double coordValue;
							if (!string.IsNullOrEmpty(reqArray[eastingField - 1]) & string.Compare(reqArray[eastingField - 1], EmbeddedStringLoader.GetString(942345695), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0 && double.TryParse(reqArray[eastingField - 1].Replace(EmbeddedStringLoader.GetString(942400888), string.Empty), out coordValue)) {
								// A configured character is removed before conversion. An empty
								// value, the placeholder or a non-numeric value is error 3.
								saveWorkload.Easting = coordValue;
							} else {
								bRecErr = true;
								errFld = 3;
							}
						}

						if (!bRecErr) {
							// Northing
							double coordValue;
							// Northing follows the same rules as easting; both must pass for the
							// record to be inserted.
							if (!string.IsNullOrEmpty(reqArray[northingField - 1]) & string.Compare(reqArray[northingField - 1], EmbeddedStringLoader.GetString(942345695), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0 && double.TryParse(reqArray[northingField - 1].Replace(EmbeddedStringLoader.GetString(942400888), string.Empty), out coordValue)) {
								saveWorkload.Northing = coordValue;
							} else {
								bRecErr = true;
								errFld = 3;
							}
						}

						if (!bRecErr) {
							// Incident Type - Original
							testVal = reqArray[reqIncOrigCodeField - 1];
							// A blank original type falls back to the configured default when one
							// exists; otherwise the field stays unset and the record is still
							// loaded.
							if (string.IsNullOrEmpty(testVal) & !string.IsNullOrEmpty(defIncType)) {
								testVal = defIncType;
							}
							if (!string.IsNullOrEmpty(testVal)) {
								saveWorkload.IncidentTypeOriginal = testVal;
								if (!ModellerUtilities.MatchesPattern(protectChar3, testVal) && !ModellerUtilities.ListContainsIgnoreCase(errCode, testVal)) {
									errCode.Add(testVal);
								}
							}
						}

						// Resource Code - Incident Type - Actual
						if (!bRecErr && resU1Field > 0) {
							// Unknown actual types are collected in errLocation.
							testVal = reqArray[resU1Field - 1];
							if (!string.IsNullOrEmpty(testVal)) {
								saveWorkload.IncidentTypeActual = testVal;
								if (!ModellerUtilities.MatchesPattern(protectChar2, testVal) && !ModellerUtilities.ListContainsIgnoreCase(errLocation, testVal)) {
									errLocation.Add(testVal);
								}
							}
						}

						// Resources Left Over - Rescues
						if (!bRecErr && rescue1Field > 0 && !string.IsNullOrEmpty(reqArray[rescue1Field - 1])) {
							saveWorkload.NumRescues = reqArray[rescue1Field - 1];
						}

						// Injuries
						if (!bRecErr && rescue2Field > 0 && !string.IsNullOrEmpty(reqArray[rescue2Field - 1])) {
							saveWorkload.NumInjuries = reqArray[rescue2Field - 1];
						}

						// Deaths
						if (!bRecErr && rescue3Field > 0 && !string.IsNullOrEmpty(reqArray[rescue3Field - 1])) {
							saveWorkload.NumDeaths = reqArray[rescue3Field - 1];
						}

						if (!bRecErr) {
							if (reqU4Field > 0) {
								// Main Life Risk Type
								saveWorkload.LifeRiskMainType = reqArray[reqU4Field - 1];
							}
							if (reqU5Field > 0) {
								// Sub Life Risk Type
								saveWorkload.LifeRiskSubType = reqArray[reqU5Field - 1];
							}
							if (reqU6Field > 0) {
								// Life Risk Category
								testVal = reqArray[reqU6Field - 1];
								if (!string.IsNullOrEmpty(testVal)) {
									saveWorkload.LifeRiskCategory = testVal;
									// Unknown life-risk categories are collected in errOrigIncRef
									// and reported with the life-risk texts.
									if (!ModellerUtilities.MatchesPattern(protectChar4, testVal) && !ModellerUtilities.ListContainsIgnoreCase(errOrigIncRef, testVal)) {
										errOrigIncRef.Add(testVal);
									}
								}
							}
						}

						// Property Type
						if (!bRecErr && UPRNField > 0 && !string.IsNullOrEmpty(reqArray[UPRNField - 1])) {
							// Same substring replacement as for the owning station.
							saveWorkload.PropertyType = reqArray[UPRNField - 1].Replace(EmbeddedStringLoader.GetString(942360100), EmbeddedStringLoader.GetString(942360108));
						}

						// Only a row with no error code is inserted.
						if (!bRecErr) {
							// OK Insert output into database.
							if (ModellerUtilities.Database.TransactionUpdate(DbUpdate.Incidents, saveWorkload, null) == true) {
								// Successful updated record
								updCount += 1;
							} else {
								// A failed insert counts as a rejected row in every case.
								keyNotUsedErrs += 1;
								// Failures whose exception text contains the fixed marker are
								// logged as code 4, and the load goes on without asking.
								if (ModellerUtilities.Database.ExceptionMessage.Contains(EmbeddedStringLoader.GetString(942403539))) {
									LogIncidentError(reqArray[0], 4);
								} else {
                                    // Other failures are logged and the user is asked whether to
                                    // continue; Yes carries on with the next line.
                                    ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942403555) + ModellerUtilities.Database.ExceptionMessage, true);
                                    // Answering No closes the file, ends the transaction and
                                    // restores the spatial index before leaving the load.
                                    if (ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942400768), ModellerUtilities.Database.ExceptionMessage), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No) {
										IncidentProgressCaptionLabel.Visible = false;
										IncidentProgressLabel.Visible = false;
										Cursor.Current = Cursors.Default;
                                        ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942400829), true);
                                        ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942399633) + updCount.ToString(), true);
										objReader.Close();
										// Earlier inserts are committed if there are any, and the
										// spatial index is turned back on.
										EndLoadTransaction(updCount, true);
										IncidentCountLabel.Text = ModellerUtilities.Database.Count(DbCount.Table, EmbeddedStringLoader.GetString(942395828), string.Empty).ToString();
										return;
									}
								}
							}
						} else {
							// Report Errors to Log File
							LogIncidentError(reqArray[0], errFld);
							keyNotUsedErrs += 1;
						}
					} else {
						// Lines with fewer than five fields are counted and logged with the
						// default text.
						keyNotUsedErrs += 1;
                        ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942396982) + recordCount.ToString() + EmbeddedStringLoader.GetString(942396882), false);
					}
				}
			} while (!(fileStr == null));

			// Commit Transaction and restore the spatial index
			EndLoadTransaction(updCount, true);
			// The timing includes the commit or rollback just made.
			stopWatchImport.Stop();

			if (ModellerUtilities.UseDateLabels) {
				long elapsedSeconds = stopWatchImport.ElapsedMilliseconds / (long) 1000;
				// Same whole-second rate as the callout loader, with Math.Max guarding against
				// zero seconds.
				ModellerUtilities.WriteLogRaw(string.Format(EmbeddedStringLoader.GetString(942401233), updCount, elapsedSeconds, updCount / Math.Max(1L, elapsedSeconds)));
			}

			// Progress controls are hidden before the summary lines are written.
			IncidentProgressCaptionLabel.Visible = false;
			IncidentProgressLabel.Visible = false;
			GetCancelButton().Visible = false;

			if (abortRequested == true) {
				// User Aborted
                ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942399735), true);
			}

            ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942399633) + updCount.ToString(), true);
            ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942399663) + keyNotUsedErrs.ToString(), true);

			// Closing the file, dropping the hashtable and reopening the connection happen at
			// every normal end, cancelled or not.
			objReader.Close();

			// Release the original incident number lookup
			RemoveHashtable();

			// Close and re-open the database connection
			ModellerUtilities.Database.CloseAndOpenConnection();

			IncidentCountLabel.Text = ModellerUtilities.Database.Count(DbCount.Table, EmbeddedStringLoader.GetString(942395828), string.Empty).ToString();

			Cursor.Current = Cursors.Default;

			// A cancelled load skips the error notice and the unrecognised-value reports.
			if (abortRequested == true) {
                ModellerUtilities.ShowMessage(cancelledMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}

			// Notify the user of errors
			if ((keyNotUsedErrs > 0) ) {
                ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942401178), ModellerUtilities.LogFilePath), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}

			// Reports owning stations, actual types, original types and life-risk categories; no
			// vehicle list is kept in this loader.
			ReportUnrecognisedValues(errOwningStation, EmbeddedStringLoader.GetString(942399969), EmbeddedStringLoader.GetString(942399988));
			ReportUnrecognisedValues(errLocation, EmbeddedStringLoader.GetString(942399995), EmbeddedStringLoader.GetString(942399895));
			ReportUnrecognisedValues(errCode, EmbeddedStringLoader.GetString(942399995), EmbeddedStringLoader.GetString(942399915));
			ReportUnrecognisedValues(errOrigIncRef, EmbeddedStringLoader.GetString(942399817), EmbeddedStringLoader.GetString(942399833));
		}

		/// <summary>
		/// Builds the label text for the span of stored incident dates, or returns an empty string
		/// when there are no incidents or anything fails.
		/// </summary>
		private string GetHistoricRangeText()
		{
			// Gives start and end date of the incident data loaded
			string dateString;

			// No error checking is done to determine if data actually exists in a day
			try {
				System.DateTime startDate, endDate;
				System.Nullable<System.DateTime> startDt = null;
				System.Nullable<System.DateTime> endDt = null;
				// Both ends come back as nullable dates; a null start means no incidents.
				ModellerUtilities.Database.GetHistoricIncidentDateRange(out startDt, out endDt);

				if (startDt == null) {
					dateString = string.Empty;
					return dateString;
				} else {
					startDate = startDt.Value;
					// If the start is present but the end is null, .Value throws and the catch
					// returns an empty string.
					endDate = endDt.Value;
				}

				// Both dates use the same fixed format between fixed texts.
				dateString = EmbeddedStringLoader.GetString(942401125) + startDate.ToString(EmbeddedStringLoader.GetString(942361903)) + EmbeddedStringLoader.GetString(942401138) + endDate.ToString(EmbeddedStringLoader.GetString(942361903)) + EmbeddedStringLoader.GetString(942401028);
			} catch {
				dateString = string.Empty;
			}

			return dateString;
		}

		/// <summary>
		/// Maps the configured character set name to an Encoding for the StreamReader in both
		/// loaders.
		/// </summary>
		Encoding GetCharacterSet()
		{
			// Look up the configured character set
		    string regVal;
		    // The configuration key is the plain name incidentCharacterSet; the names below are
		    // compared case-insensitively.
		    ModellerUtilities.TryGetConfigValue("incidentCharacterSet", out regVal);

			string charString = regVal.ToUpper() ?? string.Empty;

			if (string.Compare(charString, "ASCII", CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
				return Encoding.ASCII;
	        }

			if (string.Compare(charString, "UTF-7", CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
				return Encoding.UTF7;
	        }

			if (string.Compare(charString, "UTF-8", CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
				return Encoding.UTF8;
	        }

			if (string.Compare(charString, "UTF-16", CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
				// Encoding.Unicode is UTF-16 little-endian.
				return Encoding.Unicode;
	        }
            // Any other name falls back to Encoding.Default, whose meaning depends on the runtime.
            return Encoding.Default;
		}

		// Some input formats need massaging to get unique original numbers

		long IncNumThroughHashtable(string OriginalIncidentNumberString)
		{
			// Filled lazily on first use in a load and reused for every later key until
			// RemoveHashtable runs.
			if (originalIncidentNumbers == null) {
				FillHashtable();
			}

			// If found use previous identifier
			if (originalIncidentNumbers.Contains(OriginalIncidentNumberString)) {
				// Hashtable keys compare as exact, case-sensitive strings, so AB1 and ab1 get
				// different numbers.
				return Convert.ToInt32(originalIncidentNumbers[OriginalIncidentNumberString]);
			} else {
				// Generate new one
				lastOriginalIncidentKey += 1;
				// A new key text gets the next integer. It is kept in memory and written through
				// TransactionUpdate in the load's transaction, so later rows with the same text
				// reuse it.
				originalIncidentNumbers.Add(OriginalIncidentNumberString, lastOriginalIncidentKey);
				ModellerUtilities.Database.TransactionUpdate(DbUpdate.HashOriginalIncidentNumber, new DbGeneric.DI_OriginalIncidentNumber(OriginalIncidentNumberString, lastOriginalIncidentKey), null);
				return lastOriginalIncidentKey;
			}
		}

		/// <summary>
		/// Rebuilds the map from stored rows of key text and integer, starting from zero so
		/// lastOriginalIncidentKey ends at the largest stored integer.
		/// </summary>
		void FillHashtable()
		{
			// 50000 is only the starting capacity; the table grows past it.
			originalIncidentNumbers = new Hashtable(50000);
			lastOriginalIncidentKey = 0;

			// Fill the Hash with current data
		    DataTable RS = ModellerUtilities.Database.GetData(DbSelect.IncidentOriginalNumberViaHash);
			// Column 0 is the key text and column 1 its integer. Hashtable.Add throws if the same
			// text appears twice in the result.
			for (int i = 0; i <= RS.Rows.Count - 1; i++) {
				string str1 = RS.Rows[i][0].ToString();
				long val1 = Convert.ToInt32(RS.Rows[i][1]);
				if (val1 > lastOriginalIncidentKey) {
					// Highest value in the Hashcollection
					lastOriginalIncidentKey =(int) val1;
				}
				// Add row to the hashtable
				originalIncidentNumbers.Add(str1, val1);
			}
		}

		/// <summary>
		/// Called at the end of each completed load, so the next BuildIncidentNumber call reloads
		/// the map from the database, including keys committed since.
		/// </summary>
		void RemoveHashtable()
		{
			// Clear the hash table from memory
			if (originalIncidentNumbers != null) {
				originalIncidentNumbers.Clear();
				originalIncidentNumbers = null;
				lastOriginalIncidentKey = 0;
			}
		}

		/// <summary>
		/// Only sets the flag. The running loop stops at its next check, and the normal end of the
		/// load commits or rolls back the rows inserted so far.
		/// </summary>
		private void CancelLoadButton_Click(System.Object sender, System.EventArgs e)
		{
			// Request the running import to stop
			abortRequested = true;
		}

		private void WebsiteLinkLabel_LinkClicked(System.Object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			// Hands the log file path to Process.Start, which opens it with the program registered
			// for its file type.
			Process.Start(ModellerUtilities.LogFilePath);
		}

        #endregion
	}
}
