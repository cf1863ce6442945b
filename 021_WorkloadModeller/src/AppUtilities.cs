/*
 * Runs one workload model pass. It reads options from the desktop profile and checks the incident,
 * resource and shift tables. Depending on the route mode, it may set up a route overlay or open
 * route databases. It then takes the incident rows in call-time order and calls TryAssignVehicle
 * once per row, then writes the output parameters and reports how the run ended. The static fields
 * hold the run's state for helper methods declared elsewhere in this partial class. RunModel
 * resets or reloads most of them before the row loop and releases several afterwards.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Globalization;
using System.Text;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using static Talbenor.WorkloadModeller.Database.DbGeneric;
using WorkloadModeller;

internal static partial class AppUtilities
{
	/// <summary>
	/// Created on first use in RunModel and kept for later runs; loadShifts is still called on
	/// every run.
	/// </summary>
	private static ClassShifts shifts;

	private static int LastSlot = 2;

	private static int ReportId = -1;

	private static int VehicleClass = 0;

	/// <summary>
	/// Passed to LoadAndValidateShifts together with the resource table, then to every check and
	/// per-row call that takes the incident list in both row loops.
	/// </summary>
	private static List<Incident> Records = new List<Incident>();

	/// <summary>
	/// Passed to GetShiftDuration with the shift table, then to the location check,
	/// ApplyCoverEvents and TryAssignVehicle.
	/// </summary>
	private static List<Allocation> Entries = new List<Allocation>();

	private static int SlotCount = 0;

	/// <summary>
	/// Field initializers run in textual order, so SlotCount is still 0 here and the array gets
	/// length 1.
	/// </summary>
	private static int[] SavedSlots = new int[SlotCount + 1];

	private static string FieldName = string.Empty;

	/// <summary>
	/// Stays -1 unless the overlay route mode finds its layer; the end of RunModel clears the
	/// overlay filter only when it is not -1.
	/// </summary>
	private static int LayerId = -1;

	private static string layerName = string.Empty;

	private static bool hasPending = false;

	private static List<BoundingBox> pendingItems = new List<BoundingBox>();

	private static int pendingCount = -1;

	private static bool logEnabled = false;

	/// <summary>
	/// Holds the overlay number returned by AddInternalOverlay when logging is on, otherwise -1;
	/// the view is redrawn at the end only when it is zero or more.
	/// </summary>
	private static int currentIncidentNo = -1;

	private static int outputIndex = -1;

	/// <summary>
	/// Reset at the start of each run; when set by the end, the user is pointed to the log file.
	/// </summary>
	private static bool hadWarnings = false;

	/// <summary>
	/// Reset at the start of each run; any value above zero produces a closing alert naming the log
	/// file.
	/// </summary>
	private static int FailureCount = 0;

	/// <summary>
	/// Replaced from the profile on each run before it is used; every comparison against it goes
	/// through IsTextEqual.
	/// </summary>
	private static string RouteMode = EmbeddedStringLoader.GetString(942361912);

	private static bool LimitEnabled = false;

	private static double LimitFactor = 0d;

	/// <summary>
	/// Together with UseSecondLimit, decides whether a response rule list is loaded and whether
	/// per-incident counts are read and stored.
	/// </summary>
	private static bool UseFirstLimit = false;

	/// <summary>
	/// Loaded fresh for each run before RebuildCoverTable and cleared once the rows are processed.
	/// </summary>
	private static ModellerUtilities.CutCollection attendance;

	private static bool UseSecondLimit = false;

	private static bool UseFixedCount = false;

	/// <summary>
	/// Recreated at the start of the run and set to null at the end, as is additVehicleParams.
	/// </summary>
	private static namedPeriods periods = null;

	private static ClassAdditVehIncParas additVehicleParams = null;

	private static Desktop desktop;

	private static List<ActiveItem> activeItems = new List<ActiveItem>();

	/// <summary>
	/// When non-empty, ApplyCoverEvents runs up to each row's call time before that row is
	/// assigned, in the reader loop only.
	/// </summary>
	private static string groupKey = string.Empty;

	/// <summary>
	/// Built from the output table's name with its prefix removed and the events prefix added, so
	/// the related tables share one base name.
	/// </summary>
	private static string eventOutputName = string.Empty;

	private static string auxTableName = string.Empty;

	private static ClassPrioritisations Prioritisations = null;

	/// <summary>
	/// Set from IsPrescribed on the incident table; it picks the progress title and is required
	/// before a deployment rule is built.
	/// </summary>
	private static bool IncidentMode = false;

	/// <summary>
	/// Computed twice: once with no incident list before validation, then again from the loaded
	/// list.
	/// </summary>
	private static List<int> IncidentClasses = null;

	private static WorkloadModeller.DeploymentRule DeploymentRule = null;

	/// <summary>
	/// Set when a selected incident is reported, so that a failed assignment for that row is
	/// logged; cleared after every reader row.
	/// </summary>
	private static bool pendingWarning = false;

	private static bool UseCostWithLoad = false;

	private static CoverMode mode = CoverMode.Idle;

	/// <summary>
	/// Only initialized when the HasChanges profile option is on.
	/// </summary>
	private static Random random = null;

	private static string listName = string.Empty;

	private static bool UsePrioritisation = false;

	/// <summary>
	/// Opened by OpenDatabases in the database route mode and closed at the end of that run;
	/// secondaryDatabase may stay null.
	/// </summary>
	private static RcDb primaryDatabase = null;

	/// <summary>
	/// Updated from each reader row and compared with the stop row id to end the loop early.
	/// </summary>
	private static int currentRowId = 0;

	private static RcDb secondaryDatabase = null;

	/// <summary>
	/// Culture-aware comparison that ignores case, kana type and character width, so "Abc" equals
	/// "aBC", and full-width and half-width forms of the same letters compare equal.
	/// </summary>
	private static bool IsTextEqual(string left, string right)
	{
		return CultureInfo.CurrentCulture.CompareInfo.Compare(left, right, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
	}

	/// <summary>
	/// Reads the profile value with a default and returns true only when the stored text matches
	/// the enabling constant under IsTextEqual; desktop must already be assigned.
	/// </summary>
	private static bool IsProfileSet(string key)
	{
		return IsTextEqual(DesktopBridge.GetProfileString(desktop, key, EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601));
	}

	/// <summary>
	/// In the overlay route mode, restores the slot values that were saved and cleared before the
	/// overlay was created, then removes the overlay itself.
	/// </summary>
	private static void ReleaseRouteOverlay(int routeOverlay)
	{
		if (IsTextEqual(RouteMode, EmbeddedStringLoader.GetString(942362294)))
		{
			RestoreSlotValues();
		}
		// RemoveOverlayIfValid skips -1, the run without a route overlay.
		DesktopBridge.RemoveOverlayIfValid(desktop, routeOverlay);
	}

	/// <summary>
	/// Runs the whole model for the named tables; useAlternative selects the text written to the
	/// log overlay and is passed to every assignment. Most failed checks show an alert or message
	/// and return early; once route setup has happened, those returns first call
	/// ReleaseRouteOverlay.
	/// </summary>
	public static void RunModel(Desktop sisDesktop, string incidentTable, string resourceTable, string shiftTable, string outputTable, bool useAlternative)
	{
		ModellerUtilities.WriteLogRaw(string.Format(EmbeddedStringLoader.GetString(942294511), outputTable, resourceTable, incidentTable, shiftTable));
		mode = CoverMode.Running;
		// Must be set before any IsProfileSet or profile read below, since they all go through
		// this desktop.
		desktop = sisDesktop;
		// Clears the stored last output name; it is written again only when a run finishes without
		// being cancelled.
		DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942371734), string.Empty);
		DesktopBridge.CreateClassTreeFilter(desktop, EmbeddedStringLoader.GetString(942294451), EmbeddedStringLoader.GetString(942294347));
		DesktopBridge.CreateClassTreeFilter(desktop, EmbeddedStringLoader.GetString(942294371), EmbeddedStringLoader.GetString(942294394));
		DesktopBridge.CreateClassTreeFilter(desktop, EmbeddedStringLoader.GetString(942294290), EmbeddedStringLoader.GetString(942294305));
		ModellerUtilities.HasChanges = IsProfileSet(EmbeddedStringLoader.GetString(942358824));
		if (ModellerUtilities.HasChanges)
		{
			InitializeRandom(desktop);
			ModellerUtilities.WriteLogRaw(EmbeddedStringLoader.GetString(942294323));
		}

		bool reportSelected = IsProfileSet(EmbeddedStringLoader.GetString(942350063));
		string selectedText = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942349981), string.Empty);
		List<long> selectedIds = new List<long>();
		// The profile holds a comma-separated id list; unparsable parts are skipped, so " 12,
		// x,15" gives 12 and 15.
		if (!string.IsNullOrWhiteSpace(selectedText))
		{
			foreach (string part in selectedText.Split(','))
			{
				long selectedId = -1;
				if (long.TryParse(part.Trim(), out selectedId)) { selectedIds.Add(selectedId); }
			}
		}
		// With no usable ids, per-incident status reporting is turned off for the whole run.
		if (selectedIds.Count == 0)
		{
			reportSelected = false;
		}

		bool stopAtRow = IsProfileSet(EmbeddedStringLoader.GetString(942349903));
		long stopRowId = -1;
		long stopIncident = -1;
		// An incident number that does not parse drops the stop option silently; one that parses
		// but has no row (-1 from LookupRowId) aborts the run with an alert.
		if (stopAtRow)
		{
			if (long.TryParse(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942349949), string.Empty).Trim(), out stopIncident))
			{
				stopRowId = LookupRowId(incidentTable, stopIncident);
				if (stopRowId == -1)
				{
					ShowAlert(string.Format(EmbeddedStringLoader.GetString(942294739), stopIncident), MessageBoxIcon.Exclamation);
					return;
				}
			}
			else {
				stopAtRow = false;
			}
		}

		bool stoppedAtRow = false;
		UseCostWithLoad = IsProfileSet(EmbeddedStringLoader.GetString(942355158));
		activeItems.Clear();
		bool cancelled = false;
		hadWarnings = false;
		FailureCount = 0;
		if (!SelectMatchingEntry())
		{
			return;
		}
		// This row count also sizes the progress steps further down.
		long incidentCount = ModellerUtilities.Database.Count(Count.TABLE_ROWS, incidentTable, string.Empty);
		if (incidentCount == 0L)
		{
			ShowAlert(EmbeddedStringLoader.GetString(942294605), MessageBoxIcon.Exclamation);
			return;
		}
		IncidentMode = ModellerUtilities.Database.IsPrescribed(incidentTable);
		// A deployment rule is built only for prescribed incident tables with the option on; a
		// missing rule name aborts the run.
		if (IncidentMode && IsProfileSet(EmbeddedStringLoader.GetString(942355081)))
		{
			string ruleName = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942356726), string.Empty);
			if (string.IsNullOrEmpty(ruleName))
			{
				ShowAlert(EmbeddedStringLoader.GetString(942294531), MessageBoxIcon.Exclamation);
				return;
			}
			DeploymentRule = new WorkloadModeller.DeploymentRule(ruleName, null);
			namedPeriods rulePeriods = new namedPeriods();
			DeploymentRule.namedPeriodList = rulePeriods;
		}
		else {
			DeploymentRule = null;
		}
		if (ModellerUtilities.Database.Count(Count.TABLE_ROWS, resourceTable, string.Empty) == 0L)
		{
			ShowAlert(EmbeddedStringLoader.GetString(942294574), MessageBoxIcon.Exclamation);
			return;
		}
		// First check, made before any shift records are loaded; it is repeated after loading.
		IncidentClasses = GetAccompanyingShiftIds(null);
		if (IncidentClasses.Count == 0)
		{
			// With ExportMode 0 the user is asked whether to go on; any other value logs the
			// message and ends the run.
			if (ModellerUtilities.ExportMode == 0)
			{
				if (ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942294995), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
				{
					return;
				}
			}
			else {
				ModellerUtilities.WriteLogRaw(EmbeddedStringLoader.GetString(942294975));
				return;
			}
		}
		// Each of these three checks can end the run; ReportEmptyQuery returns false when stations
		// are missing.
		if (!ShowCoverWarning(incidentTable, resourceTable))
		{
			return;
		}
		if (!ConfirmDataWarnings())
		{
			return;
		}
		if (!ReportEmptyQuery(incidentTable, resourceTable))
		{
			return;
		}

		// NormalizeNumeric cleans the profile text before conversion, with a profile default used
		// when no value is stored.
		VehicleClass = Convert.ToInt32(InputValidator.NormalizeNumeric(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358552), EmbeddedStringLoader.GetString(942361735)), true, true));
		RouteMode = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362339), EmbeddedStringLoader.GetString(942362272));
		LimitEnabled = IsProfileSet(EmbeddedStringLoader.GetString(942358988));
		LimitFactor = Convert.ToDouble(InputValidator.NormalizeNumeric(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942359035), EmbeddedStringLoader.GetString(942358967)), true, false));
		UseFixedCount = IsProfileSet(EmbeddedStringLoader.GetString(942358630));
		hasPending = false;
		periods = new namedPeriods();
		additVehicleParams = new ClassAdditVehIncParas();
		attendance = ModellerUtilities.LoadCutCollection();
		// Runs after the attendance collection is loaded for this run.
		RebuildCoverTable();
		Prioritisations = new ClassPrioritisations();
		Prioritisations.LoadAll();

		// -1 means no route overlay; ReleaseRouteOverlay tolerates it, so every later exit can
		// call it unconditionally.
		int routeOverlay = -1;
		string routeMode = RouteMode ?? string.Empty;
		// Three route modes are recognised: one needs no setup, one builds a route overlay from a
		// map layer and field, and one opens route databases; any other value aborts.
		if (!IsTextEqual(routeMode, EmbeddedStringLoader.GetString(942377532)))
		{
			if (IsTextEqual(routeMode, EmbeddedStringLoader.GetString(942362294)))
			{
				layerName = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362178), string.Empty);
				LayerId = DesktopBridge.FindListItemIndex(desktop, layerName, false);
				FieldName = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362235), string.Empty);
				// These returns happen before any slot values are changed or an overlay is made,
				// so there is nothing to undo yet.
				if (LayerId == -1)
				{
					ShowAlert(EmbeddedStringLoader.GetString(942294800), MessageBoxIcon.Exclamation);
					return;
				}
				if (string.IsNullOrEmpty(FieldName))
				{
					ShowAlert(EmbeddedStringLoader.GetString(942299334), MessageBoxIcon.Exclamation);
					return;
				}
				if (!ClearMatchingOverlay(LayerId, FieldName))
				{
					ShowAlert(EmbeddedStringLoader.GetString(942299373), MessageBoxIcon.Exclamation);
					return;
				}
				// Order matters: the slots are saved before being cleared so that
				// ReleaseRouteOverlay can restore them, and only the chosen layer's slot is then
				// set to 2 before the overlay is built.
				SaveSlotValues();
				ClearSlotValues();
				SetSlotValue(LayerId, 2);
				routeOverlay = CreateRouteOverlay(incidentTable, layerName, FieldName);
			}
			else if (IsTextEqual(routeMode, EmbeddedStringLoader.GetString(942362173)))
			{
				if (!OpenDatabases(sisDesktop))
				{
					ShowAlert(EmbeddedStringLoader.GetString(942299324), MessageBoxIcon.Exclamation);
					return;
				}
			}
			else {
				ShowAlert(EmbeddedStringLoader.GetString(942299234), MessageBoxIcon.Exclamation);
				return;
			}
		}

		ModelSelection firstSelection = default(ModelSelection);
		ModelSelection secondSelection = default(ModelSelection);
		// From here on, every early exit releases the route overlay and restores the slots.
		if (!LoadAndValidateShifts(resourceTable, Records, ref firstSelection, ref secondSelection))
		{
			ReleaseRouteOverlay(routeOverlay);
			return;
		}
		IncidentClasses = GetAccompanyingShiftIds(Records);
		if (IncidentClasses.Count == 0)
		{
			if (ModellerUtilities.ExportMode == 0)
			{
				if (ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942299161), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
				{
					ReleaseRouteOverlay(routeOverlay);
					return;
				}
			}
			else {
				ShowAlert(EmbeddedStringLoader.GetString(942299646), MessageBoxIcon.Exclamation);
				ReleaseRouteOverlay(routeOverlay);
				return;
			}
		}
		else {
			// Collects each distinct code of visible records that are among the accompanying
			// classes and warns once with them listed one per line; the run continues.
			List<string> visibleCodes = new List<string>();
			foreach (Incident record in Records)
			{
				if (IncidentClasses.Contains(record.Id) && record.IsVisible && !visibleCodes.Contains(record.Code))
				{
					visibleCodes.Add(record.Code);
				}
			}
			if (visibleCodes.Count > 0)
			{
				StringBuilder message = new StringBuilder(EmbeddedStringLoader.GetString(942299465));
				foreach (string code in visibleCodes)
				{
					message.Append('\n');
					message.Append(code);
				}
				ShowAlert(message.ToString(), MessageBoxIcon.Exclamation);
			}
		}
		if (!ValidateIncidentNames(Records))
		{
			ReleaseRouteOverlay(routeOverlay);
			return;
		}
		GetShiftDuration(Entries, shiftTable);
		if (!ConfirmCostWarnings())
		{
			ReleaseRouteOverlay(routeOverlay);
			return;
		}
		if (!ConfirmUnknownLocations(Records, Entries))
		{
			ReleaseRouteOverlay(routeOverlay);
			return;
		}
		if (!CheckCapacity())
		{
			ReleaseRouteOverlay(routeOverlay);
			return;
		}
		// Created only once per process; loadShifts runs on each call.
		if (shifts == null)
		{
			shifts = new ClassShifts();
		}
		if (!shifts.loadShifts())
		{
			ReleaseRouteOverlay(routeOverlay);
			return;
		}
		if (!ModellerUtilities.Database.CreateTable(null, TableType.TURNOUT_MODEL_OUTPUT, outputTable, string.Empty))
		{
			ReleaseRouteOverlay(routeOverlay);
			return;
		}
		eventOutputName = ModellerUtilities.Database.PrefixedTableName(TableType.TURNOUT_EVENTS, ModellerUtilities.Database.TableNameWithNoPrefix(outputTable));
		auxTableName = ModellerUtilities.Database.PrefixedTableName(TableType.TURNOUT_LOG, ModellerUtilities.Database.TableNameWithNoPrefix(outputTable));

		UseFirstLimit = IsProfileSet(EmbeddedStringLoader.GetString(942358975));
		UseSecondLimit = IsProfileSet(EmbeddedStringLoader.GetString(942358898));

		// Keyed by incident id, it carries a count across rows so that later rows for the same
		// incident see the value stored after earlier successful assignments; 10000 is only the
		// starting capacity.
		Hashtable counts = new Hashtable(10000);
		int count = 0;
		List<ModellerUtilities.ResponseRule> secondRules = new List<ModellerUtilities.ResponseRule>();
		List<ModellerUtilities.ResponseRule> firstRules = new List<ModellerUtilities.ResponseRule>();

		// A rule list is loaded only when its option is on, and a load failure ends the run.
		if (UseSecondLimit && !ModellerUtilities.LoadResponseRules(secondRules, EmbeddedStringLoader.GetString(942372177))) {
			ReleaseRouteOverlay(routeOverlay);
			return;
		}
		if (UseFirstLimit && !ModellerUtilities.LoadResponseRules(firstRules, EmbeddedStringLoader.GetString(942372162))) {
			ReleaseRouteOverlay(routeOverlay);
			return;
		}

		logEnabled = IsProfileSet(EmbeddedStringLoader.GetString(942358690));
		// With logging on, an internal overlay is created for this output and tagged with the
		// output table and the mode text chosen by useAlternative.
		if (logEnabled)
		{
			currentIncidentNo = DesktopBridge.AddInternalOverlay(desktop, string.Format(EmbeddedStringLoader.GetString(942299415), outputTable));
			int overlayItem = DesktopBridge.SafeGetInt(desktop, 5, currentIncidentNo, EmbeddedStringLoader.GetString(942357460));
			if (useAlternative)
			{
				DesktopBridge.SafeSetString(desktop, 6, overlayItem, EmbeddedStringLoader.GetString(942299441), EmbeddedStringLoader.GetString(942404865));
			}
			else {
				DesktopBridge.SafeSetString(desktop, 6, overlayItem, EmbeddedStringLoader.GetString(942299441), EmbeddedStringLoader.GetString(942404942));
			}
			DesktopBridge.SafeSetString(desktop, 6, overlayItem, EmbeddedStringLoader.GetString(942299849), outputTable);
			DesktopBridge.SafeSetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942407635), Convert.ToInt32(false));
		}
		else {
			currentIncidentNo = -1;
		}

		Stopwatch timer = Stopwatch.StartNew();
		// Rows per one percent of progress, using banker's rounding: 2500 rows gives 25, and 150
		// rows gives 1.5, which rounds to 2. Under 50 rows it rounds to 0, which stepCounter never
		// equals after its increment, so the bar does not move until the end.
		int progressStep = (int)Math.Round(incidentCount / 100d);
		int stepCounter = 0;

		frmProcessing progressForm = new frmProcessing();
		progressForm.StartPosition = FormStartPosition.CenterScreen;
		if (IncidentMode)
		{
			progressForm.Text = string.Format(EmbeddedStringLoader.GetString(942299877), incidentCount);
		}
		else {
			progressForm.Text = string.Format(EmbeddedStringLoader.GetString(942299784), incidentCount);
		}
		progressForm.Show();
		progressForm.Progress.Minimum = 1;
		progressForm.Progress.Maximum = 100;
		progressForm.Progress.Value = 1;
		progressForm.Progress.Step = 1;
		// Paired with ModelEnd after the loops, which is passed whether the run was cancelled.
		ModellerUtilities.Database.ModelStart();

		string runMode = RouteMode ?? string.Empty;
		// Both the mode needing no setup and the database mode, plus one further mode, read
		// incidents through the database reader in time order; the overlay mode reads from a table
		// built from the overlay instead.
		bool useReader = IsTextEqual(runMode, EmbeddedStringLoader.GetString(942377532))
			|| IsTextEqual(runMode, EmbeddedStringLoader.GetString(942299816))
			|| IsTextEqual(runMode, EmbeddedStringLoader.GetString(942362173));
		if (useReader)
		{
			if (ModellerUtilities.Database.ReaderOpen(Select.INCIDENTS_BY_TIME, incidentTable))
			{
				while (ModellerUtilities.Database.Reader.Read())
				{
					DateTime value = Convert.ToDateTime(ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942372116)]);
					// Times are converted to OLE Automation dates, counted in days, so the
					// duration passed on is in days; one hour is about 0.0417.
					double callTime = value.ToOADate();
					if (!string.IsNullOrEmpty(groupKey))
					{
						ApplyCoverEvents(Records, Entries, callTime);
					}
					value = Convert.ToDateTime(ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942372217)]);
					double startTime = value.ToOADate();
					value = Convert.ToDateTime(ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942393490)]);
					double endTime = value.ToOADate();
					long incidentId = Convert.ToInt32(ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942363009)]);
					string responseCode = Convert.ToString(ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942374433)]);
					string attendanceCode = string.Empty;
					currentRowId = Convert.ToInt32(ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942299716)]);
					if (ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942372569)] != DBNull.Value)
					{
						attendanceCode = Convert.ToString(ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942372569)]);
					}
					// The stored count for this incident is read before rules are looked up,
					// because FindResponseRule chooses a rule by code and count.
					if (UseFirstLimit | UseSecondLimit)
					{
						count = GetCountOrDefault(incidentId, counts);
					}
					ModellerUtilities.ResponseRule firstRule = new ModellerUtilities.ResponseRule();
					if (UseFirstLimit)
					{
						ModellerUtilities.FindResponseRule(firstRules, responseCode, count, ref firstRule);
					}
					ModellerUtilities.ResponseRule secondRule = new ModellerUtilities.ResponseRule();
					if (UseSecondLimit)
					{
						ModellerUtilities.FindResponseRule(secondRules, attendanceCode, count, ref secondRule);
					}
					// For selected incidents, the current shift status is reported before
					// assignment and pendingWarning is set so a failure gets logged.
					if (reportSelected && selectedIds.Contains(Convert.ToInt32(ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942363009)])))
					{
						ReportShiftStatus(Records, callTime, string.Format(EmbeddedStringLoader.GetString(942299723), ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942363009)], ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942372116)]), false);
						pendingWarning = true;
					}
					if (TryAssignVehicle(Entries, Records, Convert.ToInt32(ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942363009)]), Convert.ToDouble(ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942342951)]), Convert.ToDouble(ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942343383)]), Convert.ToString(ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942374433)]), callTime, endTime - startTime, Convert.ToInt32(ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942366120)]), resourceTable, FormatSignedId(outputTable, true), firstRule, secondRule, attendanceCode, useAlternative))
					{
						// Only a successful assignment stores the count back for this incident.
						if (UseFirstLimit | UseSecondLimit)
						{
							SetCount(incidentId, counts, count);
						}
					}
					else if (pendingWarning)
					{
						ModellerUtilities.WriteLogRaw(string.Format(EmbeddedStringLoader.GetString(942299760), ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942363009)], ModellerUtilities.Database.Reader[EmbeddedStringLoader.GetString(942372116)]));
					}
					pendingWarning = false;
					stepCounter++;
					// The cancel button is checked only on step rows; Application.DoEvents lets
					// the form process the click.
					if (stepCounter == progressStep)
					{
						if (progressForm.Progress.Value < progressForm.Progress.Maximum)
						{
							progressForm.Progress.Value++;
							Application.DoEvents();
							stepCounter = 0;
						}
						Application.DoEvents();
						if (progressForm.CancelClicked)
						{
							cancelled = true;
							break;
						}
					}
					// Checked after the row is processed, so the stop incident itself is included
					// in the output.
					if (stopAtRow && currentRowId == stopRowId)
					{
						stoppedAtRow = true;
						break;
					}
				}
				// Only reached when ReaderOpen succeeded.
				ModellerUtilities.Database.ReaderClose();
			}
		}
		else if (IsTextEqual(runMode, EmbeddedStringLoader.GetString(942362294)))
		{
			int firstCount = 0;
			int secondCount = 0;
			// The overlay-derived table is sorted by the call-time column so rows follow the same
			// time order as the reader query.
			DataView rows = new DataView(LoadWorkloadTable(routeOverlay, ref firstCount, ref secondCount).Tables[0]);
			rows.Sort = EmbeddedStringLoader.GetString(942372116);
			foreach (DataRowView row in rows)
			{
				long incidentId = Convert.ToInt32(row[EmbeddedStringLoader.GetString(942363009)]);
				double callTime = Convert.ToDouble(row[EmbeddedStringLoader.GetString(942372116)]);
				double startTime = Convert.ToDouble(row[EmbeddedStringLoader.GetString(942372217)]);
				double endTime = Convert.ToDouble(row[EmbeddedStringLoader.GetString(942393490)]);
				string attendanceCode = string.Empty;
				if (row[EmbeddedStringLoader.GetString(942372569)] != DBNull.Value)
				{
					attendanceCode = Convert.ToString(row[EmbeddedStringLoader.GetString(942372569)]);
				}
				string responseCode = Convert.ToString(row[EmbeddedStringLoader.GetString(942374433)]);
				if (UseFirstLimit | UseSecondLimit)
				{
					count = GetCountOrDefault(incidentId, counts);
				}
				ModellerUtilities.ResponseRule firstRule = new ModellerUtilities.ResponseRule();
				if (UseFirstLimit)
				{
					ModellerUtilities.FindResponseRule(firstRules, responseCode, count, ref firstRule);
				}
				ModellerUtilities.ResponseRule secondRule = new ModellerUtilities.ResponseRule();
				if (UseSecondLimit)
				{
					ModellerUtilities.FindResponseRule(secondRules, attendanceCode, count, ref secondRule);
				}
				// This loop uses different coordinate columns and does not call ApplyCoverEvents
				// or the selected-incident report.
				if (TryAssignVehicle(Entries, Records, incidentId, Convert.ToDouble(row[EmbeddedStringLoader.GetString(942299700)]), Convert.ToDouble(row[EmbeddedStringLoader.GetString(942361698)]), Convert.ToString(row[EmbeddedStringLoader.GetString(942374433)]), callTime, endTime - startTime, Convert.ToInt32(row[EmbeddedStringLoader.GetString(942366120)]), resourceTable, FormatSignedId(outputTable, true), firstRule, secondRule, attendanceCode, useAlternative) && (UseFirstLimit | UseSecondLimit))
				{
					SetCount(incidentId, counts, count);
				}
				stepCounter++;
				if (stepCounter == progressStep)
				{
					if (progressForm.Progress.Value < progressForm.Progress.Maximum)
					{
						progressForm.Progress.Value++;
						Application.DoEvents();
						stepCounter = 0;
					}
					Application.DoEvents();
					if (progressForm.CancelClicked)
					{
						cancelled = true;
						break;
					}
				}
				if (stopAtRow && Convert.ToInt32(row[EmbeddedStringLoader.GetString(942299716)]) == stopRowId)
				{
					stoppedAtRow = true;
					break;
				}
			}
		}
		else {
			ShowAlert(EmbeddedStringLoader.GetString(942299708), MessageBoxIcon.Hand);
			return;
		}

		// Runs on normal end, cancellation and early stop alike, before ModelEnd closes the model.
		ReleaseCoverRequests(Records);
		ModellerUtilities.Database.ModelEnd(!cancelled);
		if (LayerId != -1)
		{
			DesktopBridge.SetOverlayFilter(desktop, LayerId, string.Empty);
		}
		progressForm.Progress.Value = progressForm.Progress.Maximum;
		Application.DoEvents();
		if (UseSecondLimit)
		{
			secondRules.Clear();
		}
		if (UseFirstLimit)
		{
			firstRules.Clear();
		}
		// Written before the progress form closes and the per-run collections are released.
		SaveShiftParameters(outputTable);
		progressForm.Close();
		periods = null;
		additVehicleParams = null;
		attendance.Clear();
		Prioritisations.Clear();
		ReleaseRouteOverlay(routeOverlay);
		// Only the database route mode opened these databases; the second one is optional.
		if (IsTextEqual(RouteMode, EmbeddedStringLoader.GetString(942362173)))
		{
			primaryDatabase.CloseDatabase();
			if (secondaryDatabase != null)
			{
				secondaryDatabase.CloseDatabase();
			}
		}
		pendingItems.Clear();
		// Sets back to true the desktop value that was set to false when logging was enabled.
		DesktopBridge.SafeSetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942407635), Convert.ToInt32(true));
		if (currentIncidentNo >= 0) { DesktopBridge.RedrawView(desktop, 1); }
		timer.Stop();
		if (ModellerUtilities.UseDateLabels)
		{
			ShowAlert(EmbeddedStringLoader.GetString(942300140) + ModellerUtilities.FormatElapsed(timer.ElapsedMilliseconds), MessageBoxIcon.Asterisk);
		}
		string resultMessage = EmbeddedStringLoader.GetString(942300157);
		if (cancelled)
		{
			resultMessage = EmbeddedStringLoader.GetString(942300052);
		}
		else {
			DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942371734), outputTable);
			string routeDatabase = null;
			string secondRouteDatabase = null;
			string savedMode = RouteMode ?? string.Empty;
			// For the two non-database modes the mode text itself is recorded as the route source;
			// for the database mode, the project of each open database is recorded.
			if (IsTextEqual(savedMode, EmbeddedStringLoader.GetString(942377532)))
			{
				routeDatabase = EmbeddedStringLoader.GetString(942377532);
			}
			else if (IsTextEqual(savedMode, EmbeddedStringLoader.GetString(942362294)))
			{
				routeDatabase = EmbeddedStringLoader.GetString(942362294);
			}
			else if (IsTextEqual(savedMode, EmbeddedStringLoader.GetString(942362173)))
			{
				routeDatabase = primaryDatabase.Project;
				if (secondaryDatabase != null)
				{
					secondRouteDatabase = secondaryDatabase.Project;
				}
			}
			Turnout_Parameters parameters =
				new Turnout_Parameters() {
					tblMO_table = outputTable,
					Calculated = ModellerUtilities.Database.DbFormatDateTime(DateTime.Now),
					tblRST_table = resourceTable,
					tblSST_table = shiftTable,
					tblART_table = incidentTable,
					RouteCostDatabase = routeDatabase,
					RouteCostDatabase2 = secondRouteDatabase
				};
			ModellerUtilities.Database.UpdateData(Update.TURNOUT_PARAMETERS, parameters);
		}
		// An early stop replaces the completion text with one naming the stop incident.
		if (stoppedAtRow)
		{
			resultMessage = string.Format(EmbeddedStringLoader.GetString(942300078), stopIncident);
		}
		ShowAlert(resultMessage + EmbeddedStringLoader.GetString(942299991) + outputTable + EmbeddedStringLoader.GetString(942360100), MessageBoxIcon.Asterisk);
		if (hadWarnings)
		{
			ShowAlert(EmbeddedStringLoader.GetString(942300001) + ModellerUtilities.LogFilePath, MessageBoxIcon.Asterisk);
		}
		if (FailureCount > 0)
		{
			ShowAlert(EmbeddedStringLoader.GetString(942299948) + ModellerUtilities.LogFilePath, MessageBoxIcon.Asterisk);
		}
		mode = CoverMode.Idle;
	}

	/// <summary>
	/// Returns true when the query finds no missing stations. Otherwise it joins them with the
	/// separator placed between items, so A and B become A, separator, B, shows them in an alert
	/// and returns false so RunModel stops.
	/// </summary>
	private static bool ReportEmptyQuery(string incidentTable, string resourceTable)
	{
		List<string> missing = ModellerUtilities.GetColumnValues(Select.MISSING_STATIONS, resourceTable, incidentTable, false, 0);
		StringBuilder text = new StringBuilder();

		foreach (string item in missing)
		{
			if (!string.IsNullOrEmpty(text.ToString()))
			{
				text.Append(EmbeddedStringLoader.GetString(942363500));
			}
			text.Append(item);
		}
		bool isEmpty = missing.Count == 0;
		if (!isEmpty)
		{
			ShowAlert(EmbeddedStringLoader.GetString(942300402) + text.ToString(), MessageBoxIcon.Exclamation);
		}
		return isEmpty;
	}
}
