internal static partial class AppUtilities {
    /// <summary>
    /// Runs a full week of workload modelling and writes one Excel sheet per weekday and vehicle
    /// class. Profile settings are read first, then a chain of checks that each show an alert and
    /// return. Once the work table exists, routing is set up, Excel is started, and an hour-by-hour
    /// loop builds database views, allocates each incident to a resource and writes counts. Every
    /// stop inside the loops either breaks out or jumps to the shared cleanup label, which saves
    /// the workbook and reports the outcome.
    /// </summary>
    public static void ExportWorkloadWorkbook(Talbenor.SIS.GisLink.Library.Desktop sisDesktop, string incidentTable, string stationTable, string resourceTable, string outputPath) {
        // The log template receives its four arguments in the order output path, station table,
        // incident table, resource table, so the placeholders in the stored template must follow
        // that order.
        ModellerUtilities.WriteLogRaw(string.Format(EmbeddedStringLoader.GetString(942297895), outputPath, stationTable, incidentTable, resourceTable));
        // mode stays Running until the last statement sets Finished; every early return in the
        // checks below leaves it at Running.
        mode = CoverMode.Running;
        // Later statements in this method pass the desktop field rather than the parameter, so it
        // is set before the first DesktopBridge call; the parameter is used directly only for
        // CreateTable and OpenDatabases.
        desktop = sisDesktop;
        // Three class tree filters are created, each from a pair of stored strings, before any
        // check runs, so they exist even when a check stops the run.
        DesktopBridge.CreateClassTreeFilter(desktop, EmbeddedStringLoader.GetString(942294451), EmbeddedStringLoader.GetString(942294347));
        DesktopBridge.CreateClassTreeFilter(desktop, EmbeddedStringLoader.GetString(942294371), EmbeddedStringLoader.GetString(942294394));
        DesktopBridge.CreateClassTreeFilter(desktop, EmbeddedStringLoader.GetString(942294290), EmbeddedStringLoader.GetString(942294305));
        // Each yes/no setting in this method is read the same way: the profile value, falling back
        // to the same stored default, is compared with one stored string under the current
        // culture, ignoring case, kana type and width, and equality means on. Here the result goes
        // to ModellerUtilities.HasChanges, and when it is on, InitializeRandom is called with the
        // desktop and a line is logged.
        ModellerUtilities.HasChanges = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358824), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;
        if (ModellerUtilities.HasChanges) {
            InitializeRandom(desktop);
            ModellerUtilities.WriteLogRaw(EmbeddedStringLoader.GetString(942294323));
        }
        // activeItems and FailureCount carry state from a previous run. FailureCount is added to
        // after each route build and checked at the very end to decide whether the failure alert
        // is shown, so it must start at zero here.
        activeItems.Clear();
        FailureCount = 0;
        // writeWorkbook is set to true here and never changed, so every branch guarded by it runs.
        bool writeWorkbook = true;
        // cancelled turns true on a Cancel click or when a check inside the loop stops the run. It
        // only changes the wording of the final alert; the workbook is still saved.
        bool cancelled = false;
        // With firstDayOnly on, the day loop breaks at day 2 and the hour loop breaks at hour 12,
        // so only hours 0 to 11 of day 1 are modelled.
        bool firstDayOnly = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358345), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;
        // UseFixedCount caps both candidate scans: a scan breaks once its index exceeds
        // VehicleClass, so indexes 0 to VehicleClass are tried. With a profile value of 2,
        // VehicleClass is 3 and at most four candidates are looked at.
        UseFixedCount = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358630), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;
        bool recalculateLinks = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358273), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;
        double linkPercentage = System.Convert.ToDouble(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358320), EmbeddedStringLoader.GetString(942346020)));
        string routeLabel;
        System.Collections.ArrayList messages;
        bool addOverlay;
        System.Diagnostics.Stopwatch stopwatch;
        int hoursPerDay;
        int progressStep;
        // useCache and extraFilter are passed unchanged to CreatePredictViews for every hour;
        // extraFilter falls back to an empty string when the profile has no value.
        bool useCache = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358102), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;
        string extraFilter = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358019), string.Empty);
        Microsoft.Office.Interop.Excel.Workbook workbook = null;
        Microsoft.Office.Interop.Excel.Worksheet previousSheet = null;
        // LoadIdStrings fills classIds from the incident table and returns a first sheet count.
        // After RemovePairedIds shrinks the list, sheetCount is reset to classIds.Count, and that
        // later value sizes the sheet array and the autofit loop.
        System.Collections.ArrayList classIds = new System.Collections.ArrayList();
        int sheetCount = LoadIdStrings(incidentTable, ref classIds);
        // incidentCounts holds per-incident counts for the response rules, with an initial
        // capacity of 10000 entries. It is emptied at the start of every hour, so a count never
        // carries from one hour slot to the next.
        System.Collections.Hashtable incidentCounts = new System.Collections.Hashtable(10000);
        int incidentCount = 0;
        // SelectMatchingEntry and ConfirmDataWarnings can end the run before any table, view or
        // Excel instance exists, so plain returns need no cleanup here.
        if (!SelectMatchingEntry()) {
            return;
        }
        if (!ConfirmDataWarnings()) {
            return;
        }
        // hasPending switches on the detailed log lines written during the loop: the output path
        // per day, the day and hour, each class id, and each row left unallocated.
        hasPending = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358469), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;
        LimitEnabled = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358988), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;
        // LimitFactor is normalised by InputValidator.NormalizeNumeric before conversion. It
        // multiplies each class's shift duration to give the window passed to IsWithinShiftWindow,
        // so a factor of 1.5 on a duration of 60 gives 90.
        LimitFactor = System.Convert.ToDouble(InputValidator.NormalizeNumeric(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942359035), EmbeddedStringLoader.GetString(942358967)), true, false));
        // VehicleClass is the profile value plus one, and it only bounds the candidate scans when
        // UseFixedCount is on.
        VehicleClass = System.Convert.ToInt32(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358552), EmbeddedStringLoader.GetString(942361541))) + 1;
        // UseFirstLimit and UseSecondLimit decide three things: whether each rule list is loaded,
        // whether per-incident counts are looked up and written back, and whether a rule is found
        // for each row's first or second rule key.
        UseFirstLimit = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358975), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;
        UseSecondLimit = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358898), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;
        // An empty incident table stops the run with an alert; the station table is checked the
        // same way after the prescribed check.
        if (ModellerUtilities.Database.Count(Talbenor.WorkloadModeller.Database.Count.TableRows, incidentTable, string.Empty) == 0L) {
            ShowAlert(EmbeddedStringLoader.GetString(942298364), System.Windows.Forms.MessageBoxIcon.Exclamation);
            return;
        }
        // IncidentMode is stored from IsPrescribed and, when true, stops the run, so only tables
        // for which IsPrescribed is false go on.
        IncidentMode = ModellerUtilities.Database.IsPrescribed(incidentTable);
        if (IncidentMode) {
            ShowAlert(EmbeddedStringLoader.GetString(942298271), System.Windows.Forms.MessageBoxIcon.Exclamation);
            return;
        }
        if (ModellerUtilities.Database.Count(Talbenor.WorkloadModeller.Database.Count.TableRows, stationTable, string.Empty) == 0) {
            ShowAlert(EmbeddedStringLoader.GetString(942298207), System.Windows.Forms.MessageBoxIcon.Exclamation);
            return;
        }
        // IncidentClasses comes from GetAccompanyingShiftIds with a null argument. When it is
        // empty and ExportMode casts to zero, the user can go on by answering Yes; under any other
        // ExportMode a line is logged and the run stops without asking.
        IncidentClasses = GetAccompanyingShiftIds(null);
        if (IncidentClasses.Count == 0) {
            if ((int)ModellerUtilities.ExportMode == 0) {
                if (ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942294995), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.No) {
                    return;
                }
            } else {
                ModellerUtilities.WriteLogRaw(EmbeddedStringLoader.GetString(942294975));
                return;
            }
        } else {
            // Codes of visible records whose Id is in IncidentClasses are collected once each, in
            // the order Records yields them, and shown one per line under a stored heading. The
            // alert is a warning only, and the run goes on afterwards.
            var hiddenCodes = new System.Collections.Generic.List<string>();
            foreach (Incident incident in Records) {
                if (IncidentClasses.Contains(incident.Id) && incident.IsVisible && !hiddenCodes.Contains(incident.Code)) {
                    hiddenCodes.Add(incident.Code);
                }
            }
            if (hiddenCodes.Count > 0) {
                System.Text.StringBuilder warning;
                warning = new System.Text.StringBuilder(EmbeddedStringLoader.GetString(942299465));
                foreach (string code in hiddenCodes) {
                    warning.Append('\n');
                    warning.Append(code);
                }
                ShowAlert(warning.ToString(), System.Windows.Forms.MessageBoxIcon.Exclamation);
            }
        }
        // ShowCoverWarning and ReportEmptyQuery each return false to stop the run before the work
        // table is created.
        if (!ShowCoverWarning(incidentTable, stationTable)) {
            return;
        }
        if (!ReportEmptyQuery(incidentTable, stationTable)) {
            return;
        }
        string workTable = string.Empty;
        // The work table name is read from CreatedTableOrView straight after CreateTable succeeds,
        // the same way every view name below is read right after its create call. The table is
        // dropped at the cleanup label, and a failed create ends the run.
        if (ModellerUtilities.Database.CreateTable(sisDesktop, Talbenor.WorkloadModeller.Database.TableType.PredictWork, string.Empty, string.Empty)) {
            workTable = ModellerUtilities.Database.CreatedTableOrView;
        } else {
            return;
        }
        string overlayName = string.Empty;
        // RouteMode picks the routing method for the whole run. One value, called overlay mode in
        // these comments, uses a map layer and field. Every non-overlay mode builds its results
        // with BuildRouteResults, and database mode also opens route databases and asks them for
        // costs. Every later branch compares RouteMode with the same culture and options as the
        // yes/no settings.
        RouteMode = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362339), EmbeddedStringLoader.GetString(942362272));
        // routeLabel is set to a stored string here and again in overlay mode. It is used only as
        // the tail of the alert for an unknown cost type.
        routeLabel = EmbeddedStringLoader.GetString(942363887);
        // periods, additVehicleParams and attendance are fresh for each run, and they are set to
        // null or cleared at the cleanup label.
        periods = new WorkloadModeller.namedPeriods();
        additVehicleParams = new WorkloadModeller.ClassAdditVehIncParas();
        attendance = ModellerUtilities.LoadCutCollection();
        // Overlay routing needs a named layer and a field. Slot values are saved and cleared
        // before SetSlotValue, and RestoreSlotValues puts them back at the end, or when a check
        // below stops the run.
        if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942362294), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0) {
            routeLabel = EmbeddedStringLoader.GetString(942363887);
            overlayName = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362178), string.Empty);
            FieldName = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362235), string.Empty);
            // FindListItemIndex returns -1 when no overlay has the configured name, which stops
            // the run. A LayerId other than -1 also makes the cleanup label clear that layer's
            // filter.
            LayerId = DesktopBridge.FindListItemIndex(desktop, overlayName, false);
            if (LayerId == -1)
            {
                ShowAlert(EmbeddedStringLoader.GetString(942294800), System.Windows.Forms.MessageBoxIcon.Exclamation);
                return;
            }
            if (string.IsNullOrEmpty(FieldName))
            {
                ShowAlert(EmbeddedStringLoader.GetString(942299334), System.Windows.Forms.MessageBoxIcon.Exclamation);
                return;
            }
            if (!ClearMatchingOverlay(LayerId, FieldName))
            {
                ShowAlert(EmbeddedStringLoader.GetString(942299373), System.Windows.Forms.MessageBoxIcon.Exclamation);
                return;
            }
            SaveSlotValues();
            ClearSlotValues();
            SetSlotValue(LayerId, 2);
        }
        // failedRoutes collects, once each, the incident ids for which the database route cost
        // came back negative. They are logged with a running number and summed up in an alert
        // after the workbook is saved.
        var failedRoutes = new System.Collections.Generic.List<int>();
        // Databases are opened only in database mode and are closed at the cleanup label only in
        // that mode; a failed open stops the run before shift data is loaded.
        if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942362173), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0 && !OpenDatabases(sisDesktop)) {
            ShowAlert(EmbeddedStringLoader.GetString(942299324), System.Windows.Forms.MessageBoxIcon.Exclamation);
            return;
        }
        // messages gathers notes from AppendMessage, added when a class has more selected stations
        // than available units or when LoadWorkloadTable reports an excess.
        messages = new System.Collections.ArrayList();
        // firstSelection and secondSelection are passed by reference to LoadAndValidateShifts here
        // and again after every class that had incidents, so whatever it stores in them carries
        // from one call to the next.
        ModelSelection firstSelection = default(ModelSelection);
        ModelSelection secondSelection = default(ModelSelection);
        if (!LoadAndValidateShifts(stationTable, Records, ref firstSelection, ref secondSelection)) {
            // From this check on, a failed step calls ReleaseRouteOverlay(-1) before returning.
            ReleaseRouteOverlay(-1);
            return;
        }
        if (!ValidateIncidentNames(Records)) {
            ReleaseRouteOverlay(-1);
            return;
        }
        // GetShiftDuration runs once here and again after every reload of the shifts inside the
        // loop, so durations follow the reloaded data.
        GetShiftDuration(Entries, resourceTable);
        if (!ConfirmCostWarnings()) {
            ReleaseRouteOverlay(-1);
            return;
        }
        // RemovePairedIds edits classIds in place, so sheetCount is refreshed from it before
        // CheckCapacity and before the sheet array is sized.
        RemovePairedIds(classIds);
        sheetCount = classIds.Count;
        if (!CheckCapacity()) {
            ReleaseRouteOverlay(-1);
            return;
        }
        // The shifts object is created only when the field is null, so one left by an earlier run
        // is reused. loadShifts is still called on it every run, and a false result stops the run.
        if (shifts == null) {
            shifts = new WorkloadModeller.ClassShifts();
        }
        if (!shifts.loadShifts()) {
            ReleaseRouteOverlay(-1);
            return;
        }
        // An existing output file is deleted first, so SaveAs at the end writes a new file. When
        // deletion throws, the exception message is appended to the alert and the run stops.
        if (System.IO.File.Exists(outputPath)) {
            try {
                System.IO.File.Delete(outputPath);
            } catch (System.Exception ex) {
                ShowAlert(EmbeddedStringLoader.GetString(942383049) + ex.Message, System.Windows.Forms.MessageBoxIcon.Exclamation);
                ReleaseRouteOverlay(-1);
                return;
            }
        }
        // Excel is started by its ProgId and gets a new workbook. It is only closed and quit at the
        // end of the run, which a cancel or a check that stops the run midway also reaches; the
        // returns before the hour loop leave that instance running.
        Microsoft.Office.Interop.Excel.Application excel = (Microsoft.Office.Interop.Excel.Application)Microsoft.VisualBasic.Interaction.CreateObject("Excel.Application");
        // Workbooks.Add with Type.Missing makes a workbook with Excel's default sheets, which are
        // deleted by name once the report sheet exists.
        workbook = excel.Workbooks.Add(System.Type.Missing);
        var secondRules = new System.Collections.Generic.List<ModellerUtilities.ResponseRule>();
        var firstRules = new System.Collections.Generic.List<ModellerUtilities.ResponseRule>();
        // Each rule list is loaded only when its limit is on, because && skips LoadResponseRules
        // otherwise; a load failure stops the run.
        if (UseSecondLimit && !ModellerUtilities.LoadResponseRules(secondRules, EmbeddedStringLoader.GetString(942372177)))
        {
            ReleaseRouteOverlay(-1);
            return;
        }
        if (UseFirstLimit && !ModellerUtilities.LoadResponseRules(firstRules, EmbeddedStringLoader.GetString(942372162)))
        {
            ReleaseRouteOverlay(-1);
            return;
        }
        string limitTable = string.Empty;
        // limitTable is created only when AnyItemActive finds an active item in either rule list.
        // Otherwise it stays empty, is passed as empty to IsWithinShiftWindow and
        // DispatchIncident, and is not dropped at the end.
        if (AnyItemActive(firstRules, secondRules))
        {
            limitTable = CreateTempTable();
            if (string.IsNullOrEmpty(limitTable))
            {
                ReleaseRouteOverlay(-1);
                return;
            }
        }
        // With logging on, an internal overlay is added and its number kept in currentIncidentNo,
        // and listName is set so each hour can write to that list. With logging off, listName is
        // empty and currentIncidentNo is -1, which the end of the run uses when deciding on a
        // redraw.
        logEnabled = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358690), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;
        if (logEnabled) {
            currentIncidentNo = DesktopBridge.AddInternalOverlay(desktop, EmbeddedStringLoader.GetString(942298234));
            // The stored setting written here from false is written back from true at the cleanup
            // label; the output-overlay branch below writes the same false value.
            DesktopBridge.SafeSetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942407635), System.Convert.ToInt32(false));
            listName = EmbeddedStringLoader.GetString(942298149);
        } else {
            listName = string.Empty;
            currentIncidentNo = -1;
        }
        // With addOverlay on, outputIndex is read from the desktop and an internal overlay is
        // created at that index, and after each hour AddOverlayLayer adds the hour view to it. The
        // sheet name is set only when DefaultSheetName is not empty, and the chart scale only
        // when, in addition, its absolute value exceeds 0.001.
        addOverlay = System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358413), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0;
        if (addOverlay) {
            outputIndex = DesktopBridge.SafeGetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942372033));
            DesktopBridge.CreateInternalOverlay(desktop, EmbeddedStringLoader.GetString(942298170), (short)outputIndex);
            DesktopBridge.SafeSetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942407635), System.Convert.ToInt32(false));
            if (!string.IsNullOrEmpty(ModellerUtilities.DefaultSheetName)) {
                DesktopBridge.SafeSetString(desktop, 5, outputIndex, EmbeddedStringLoader.GetString(942385784), ModellerUtilities.DefaultSheetName);
                if (System.Math.Abs(ModellerUtilities.ChartScale) > 0.001) {
                    DesktopBridge.SafeSetFloat(desktop, 5, outputIndex, EmbeddedStringLoader.GetString(942407677), ModellerUtilities.ChartScale);
                }
            }
        }
        // The stopwatch covers everything from here to the final alerts, including the save; its
        // time is shown only when UseDateLabels is on.
        stopwatch = System.Diagnostics.Stopwatch.StartNew();
        hoursPerDay = 24;
        progressStep = 2;
        int stepCounter = 0;
        WorkloadModeller.frmProcessing progressForm = new WorkloadModeller.frmProcessing();
        progressForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
        progressForm.Text = EmbeddedStringLoader.GetString(942298606);
        progressForm.Show();
        progressForm.Progress.Minimum = 1;
        // The bar runs from 1 to round(24 × 7 / 2 + 1) = 85 and moves one step every two hours
        // modelled. It reaches 85 after 168 hours, the end of day 7, so the eighth pass of the day
        // loop cannot move it further.
        progressForm.Progress.Maximum = (int)System.Math.Round((double)(hoursPerDay * 7) / (double)progressStep + 1d);
        progressForm.Progress.Value = 1;
        // One sheet is kept per weekday (first index 0 to 6) and per class (second index in
        // classIds order); the eighth pass writes no sheets.
        Microsoft.Office.Interop.Excel.Worksheet[,] sheets = new Microsoft.Office.Interop.Excel.Worksheet[7, sheetCount];
        if (writeWorkbook) {
            // The report sheet is added first and becomes previousSheet, so each class sheet is
            // added after the last one and the workbook reads report, day 1 classes, day 2 classes
            // and so on. Deleting the default sheets swallows every exception, for example when a
            // default sheet has another name.
            Microsoft.Office.Interop.Excel.Worksheet reportSheet = (Microsoft.Office.Interop.Excel.Worksheet)workbook.Worksheets.Add(System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing);
            reportSheet.Name = EmbeddedStringLoader.GetString(942379591);
            WriteReportSheet(reportSheet, EmbeddedStringLoader.GetString(942298619), incidentTable, stationTable, resourceTable);
            previousSheet = reportSheet;
            try {
                workbook.Worksheets[EmbeddedStringLoader.GetString(942354016)].Delete();
                workbook.Worksheets[EmbeddedStringLoader.GetString(942354037)].Delete();
                workbook.Worksheets[EmbeddedStringLoader.GetString(942354042)].Delete();
            } catch {
            }
        }
        // dayNames is indexed by day from 1 to 8, so index 0 is never read. Entries 7 and 8 are
        // loaded from the same string ids as entries 0 and 1.
        string[] dayNames = new string[]
        {
            EmbeddedStringLoader.GetString(942360216),
            EmbeddedStringLoader.GetString(942360239),
            EmbeddedStringLoader.GetString(942360273),
            EmbeddedStringLoader.GetString(942360294),
            EmbeddedStringLoader.GetString(942360308),
            EmbeddedStringLoader.GetString(942360196),
            EmbeddedStringLoader.GetString(942360203),
            EmbeddedStringLoader.GetString(942360216),
            EmbeddedStringLoader.GetString(942360239)
        };
        int[] dayCounts = new int[8];
        // Sheet names are built by BuildLabel from the day name, the class text and longLabels.
        // longLabels is on when the longest label among Records is 19 characters or more.
        bool longLabels = MaxLabelLength(Records) >= 19;
        ModellerUtilities.CountDaysOfWeek(ref dayCounts, incidentTable);
        // Days 1 to 7 each build views and write sheets. Day 8 goes through the hour loop without
        // building views or writing rows, so it only advances the log lines, the list updates and
        // the cancel checks.
        for (int day = 1; day <= 8; day++) {
            if (firstDayOnly & day > 1) {
                break;
            }
            // stationColumns fixes the autofit width. Column 1 holds the hour, then one column per
            // station, then the sum, incident total and unallocated columns, which makes
            // stationColumns + 4 columns; 10 stations autofit up to column 14.
            int stationColumns = Entries.Count;
            // rowOffset ends as the first data row: 3 with station names (names in row 1, headers
            // in row 2) and 2 without them. Each sheet resets it to 1 and ends on the same value,
            // and rows are then written at hour + rowOffset. With no class ids it stays 1.
            int rowOffset = 1;
            if (day < 8) {
                if (writeWorkbook) {
                    int sheetIndex = 0;
                    foreach (string classKey in classIds) {
                        rowOffset = 1;
                        // Each sheet is inserted after previousSheet, which then moves to it,
                        // keeping the sheets in the order they were created.
                        sheets[day - 1, sheetIndex] = (Microsoft.Office.Interop.Excel.Worksheet)workbook.Worksheets.Add(System.Type.Missing, previousSheet, System.Type.Missing, System.Type.Missing);
                        sheets[day - 1, sheetIndex].Name = BuildLabel(dayNames[day], longLabels, ExtractText(classKey));
                        previousSheet = sheets[day - 1, sheetIndex];
                        // The optional names row puts each Allocation.Category from column 2
                        // onwards, centred and turned upward, in the same Entries order used for
                        // the captions and counts.
                        if (ModellerUtilities.ExcelOptions.OutputStationNames) {
                            int nameColumn = 2;
                            foreach (Allocation allocation in Entries) {
                                sheets[day - 1, sheetIndex].Cells[rowOffset, nameColumn] = allocation.Category;
                                sheets[day - 1, sheetIndex].Cells[rowOffset, nameColumn].HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter;
                                sheets[day - 1, sheetIndex].Cells[rowOffset, nameColumn].Orientation = Microsoft.Office.Interop.Excel.XlOrientation.xlUpward;
                                nameColumn++;
                            }
                            rowOffset++;
                        }
                        // The header row must match the data rows column for column: hour, one
                        // caption per station in Entries order, then three total headers, and in
                        // overlay mode only a fourth for the excess count.
                        sheets[day - 1, sheetIndex].Cells[rowOffset, 1] = EmbeddedStringLoader.GetString(942363876);
                        sheets[day - 1, sheetIndex].Cells[1, 1].HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight;
                        int column = 2;
                        foreach (Allocation allocation in Entries) {
                            sheets[day - 1, sheetIndex].Cells[rowOffset, column] = allocation.Caption;
                            sheets[day - 1, sheetIndex].Cells[rowOffset, column].Font.ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndexHeading;
                            if (ModellerUtilities.ExcelOptions.RotateStationIds) {
                                sheets[day - 1, sheetIndex].Cells[rowOffset, column].HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignCenter; sheets[day - 1, sheetIndex].Cells[rowOffset, column].Orientation = Microsoft.Office.Interop.Excel.XlOrientation.xlUpward;
                            } else {
                                sheets[day - 1, sheetIndex].Cells[rowOffset, column].HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight;
                            }
                            column++;
                        }
                        sheets[day - 1, sheetIndex].Cells[rowOffset, column] = EmbeddedStringLoader.GetString(942298548);
                        sheets[day - 1, sheetIndex].Cells[rowOffset, column].HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight;
                        column++;
                        sheets[day - 1, sheetIndex].Cells[rowOffset, column] = EmbeddedStringLoader.GetString(942298552);
                        sheets[day - 1, sheetIndex].Cells[rowOffset, column].HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight;
                        column++;
                        sheets[day - 1, sheetIndex].Cells[rowOffset, column] = EmbeddedStringLoader.GetString(942298447);
                        sheets[day - 1, sheetIndex].Cells[rowOffset, column].HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight;
                        if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942362294), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0) {
                            column++;
                            sheets[day - 1, sheetIndex].Cells[rowOffset, column] = EmbeddedStringLoader.GetString(942384526);
                            sheets[day - 1, sheetIndex].Cells[rowOffset, column].HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight;
                        }
                        rowOffset++;
                        sheetIndex++;
                    }
                }
                // For days 1 to 7 the status label shows the day name; the eighth pass shows a
                // separate stored text.
                progressForm.StatusLabel.Text = dayNames[day];
            } else {
                progressForm.StatusLabel.Text = EmbeddedStringLoader.GetString(942387583);
            }
            // DoEvents lets the progress form repaint and take a Cancel click between days while
            // this method holds the UI thread.
            System.Windows.Forms.Application.DoEvents();
            if (hasPending) {
                ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942298457) + outputPath, false);
            }
            for (int hour = 0; hour <= (hoursPerDay - 1); hour++) {
                // Every hour starts with an empty incidentCounts table and a new processedIds
                // list.
                incidentCounts.Clear();
                if (firstDayOnly & hour > 11) {
                    break;
                }
                if (hasPending) {
                    ModellerUtilities.WriteLogLine(dayNames[day] + EmbeddedStringLoader.GetString(942362956) + hour.ToString(), false);
                }
                var processedIds = new System.Collections.Generic.List<string>();
                // hourFraction is the hour as a fraction of a day, as OLE Automation dates use.
                // For hour 9, 9/24 = 0.375 gives 09:00:00, and adding one hour less one second
                // gives 09:59:59, so each slot covers one whole hour with no overlap with the
                // next.
                double hourFraction = hour / 24d;
                if (day < 8) {
                    System.DateTime slotTime = System.DateTime.FromOADate(hourFraction);
                    string slotStart = slotTime.ToString(EmbeddedStringLoader.GetString(942361871));
                    slotTime = System.DateTime.FromOADate(hourFraction + (1.0 / 24) - (1.0 / 86400));
                    string slotEnd = slotTime.ToString(EmbeddedStringLoader.GetString(942361871));
                    // The hour view covers this day and time slot of the work table. Its name is
                    // taken from CreatedTableOrView before any sub view is created, and it is
                    // dropped after every class of the hour is done.
                    ModellerUtilities.Database.CreatePredictViews(incidentTable, workTable, new Talbenor.WorkloadModeller.Database.DbGeneric.HourSlot(day, slotStart, slotEnd), useCache, extraFilter);
                    string hourView = ModellerUtilities.Database.CreatedTableOrView;
                    // incidentTypeIds, the ids ReadIds returns for kind 0, is read once per hour
                    // and passed to the sub-view builder for kinds 1 and 2.
                    var incidentTypeIds = ReadIds(hourView, 0);
                    // Each of the three kinds reads its own class id list from the hour view, so a
                    // class listed under more than one kind is modelled once per kind. Kind 0 uses
                    // CreatePredictSubViewVc, while kinds 1 and 2 call the same builder with the
                    // same arguments.
                    for (int viewKind = 0; viewKind <= 2; viewKind++) {
                        foreach (int classId in ReadIds(hourView, viewKind)) {
                            if (hasPending) {
                                ModellerUtilities.WriteLogLine(ExtractText(classId.ToString()), false);
                            }
                            // A class for which GetResourceStatus returns 2 is skipped whole: no
                            // sub view, no sheet row and no marking of processed records.
                            if (GetResourceStatus(Records, classId) == 2) {
                                continue;
                            }
                            // speed comes from GetTurnoutTime and is used as a speed in the
                            // distance conversions. The shift duration is looked up by the
                            // absolute class id, so a negative id shares the duration of its
                            // positive one.
                            double speed = GetTurnoutTime(Records, classId);
                            double shiftDuration = GetDurationByShiftId(Records, System.Math.Abs(classId));
                            int unallocated = 0;
                            string subView = string.Empty;
                            switch (viewKind)
                            {
                                case 0:
                                    ModellerUtilities.Database.CreatePredictSubViewVc(hourView, classId);
                                    subView = ModellerUtilities.Database.CreatedTableOrView;
                                    break;
                                case 1:
                                    ModellerUtilities.Database.CreatePredictSubViewVcAndIncidentType(hourView, classId, incidentTypeIds);
                                    subView = ModellerUtilities.Database.CreatedTableOrView;
                                    break;
                                case 2:
                                    ModellerUtilities.Database.CreatePredictSubViewVcAndIncidentType(hourView, classId, incidentTypeIds);
                                    subView = ModellerUtilities.Database.CreatedTableOrView;
                                    break;
                            }
                            // A class with no incidents in its sub view writes no sheet row,
                            // leaving those cells empty, and does not reload the shifts. Its sub
                            // view is still dropped and marked processed.
                            int incidentTotal = ModellerUtilities.Database.Count(Talbenor.WorkloadModeller.Database.Count.TableRows, subView, string.Empty);
                            if (incidentTotal > 0) {
                                // availableCount and otherCount start at -1 and are filled by
                                // CountByStatus. availableCount is the number of units that the
                                // station removal below trims the selection down to.
                                int availableCount = -1, otherCount = -1;
                                CountByStatus(classId, ref availableCount, ref otherCount);
                                CountAvailable(classId);
                                // overlayId stays -1 outside overlay mode and is passed as such to
                                // RemoveOverlayIfValid. recordCount and excessCount start at 0 and
                                // are filled only by the calls that take them by reference.
                                int overlayId = -1;
                                long recordCount = 0L;
                                int excessCount = 0;
                                long failures = 0L;
                                System.Data.DataSet results;
                                string routeType = RouteMode ?? string.Empty;
                                if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(routeType, EmbeddedStringLoader.GetString(942362294), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0) {
                                    // In overlay mode the layer is filtered to the class. A
                                    // non-empty clause from BuildFilterClause is saved under a
                                    // stored filter name and applied to the layer, while an empty
                                    // clause clears the layer filter. The route overlay is then
                                    // built from the sub view.
                                    string filter = BuildFilterClause(FieldName, classId.ToString());
                                    if (!string.IsNullOrEmpty(filter)) {
                                        DesktopBridge.TryCreatePropertyFilter(desktop, EmbeddedStringLoader.GetString(942298480), filter);
                                        DesktopBridge.SetOverlayFilter(desktop, (short)LayerId, EmbeddedStringLoader.GetString(942298480));
                                    } else {
                                        DesktopBridge.SetOverlayFilter(desktop, (short)LayerId, string.Empty);
                                    }
                                    overlayId = CreateRouteOverlay(subView, overlayName, FieldName);
                                    int selectedCount = CountSelected(overlayId);
                                    // When more stations are selected than units are available,
                                    // the surplus names are taken out of the filter in the order
                                    // of nameView. Names that fail IsNameAvailable are skipped,
                                    // and the loop stops at the end of nameView when too few pass.
                                    if (availableCount < selectedCount) {
                                        AppendMessage(messages, dayNames[day], hour, 2, classId, selectedCount, 0);
                                        var nameView = new System.Data.DataView(BuildCountTable(LoadNameTable(overlayId)));
                                        nameView.Sort = EmbeddedStringLoader.GetString(942383247);
                                        // Example: 5 stations selected with 3 units available give
                                        // toRemove = 2. The first two names in sorted order that
                                        // pass IsNameAvailable are dropped from the filter, which
                                        // is then saved and applied again under the same name.
                                        int toRemove = selectedCount - availableCount;
                                        int removed = 0;
                                        int position = 0;
                                        while (removed < toRemove && position < nameView.Count) {
                                            string name = System.Convert.ToString(nameView[position].Row[0]);
                                            if (IsNameAvailable(name, classId)) {
                                                RemoveAttribute(ref filter, name, FieldName);
                                                removed++;
                                            }
                                            position++;
                                        }
                                        DesktopBridge.TryCreatePropertyFilter(desktop, EmbeddedStringLoader.GetString(942298480), filter);
                                        DesktopBridge.SetOverlayFilter(desktop, (short)LayerId, EmbeddedStringLoader.GetString(942298480));
                                    } else if (recalculateLinks)
                                    {
                                        // linkTime is the hour as a day fraction plus 0.00002 of a
                                        // day, about 1.7 seconds; for hour 6 it is 0.25002. The
                                        // link count is taken only when linkPercentage is above
                                        // 0.0001, and otherwise it stays 0.
                                        double linkTime = (hour / 24d) + (20d / 1000000d);
                                        int linkCount = 0;
                                        if (linkPercentage > 0.0001)
                                        {
                                            recordCount = GetRecordCount(overlayId);
                                            // Math.Round here rounds halves to the even integer:
                                            // 25 records at 10 percent give 2.5, which becomes 2,
                                            // while 35 records give 3.5, which becomes 4.
                                            linkCount = (int)System.Math.Round((recordCount * (linkPercentage / 100d)));
                                        }
                                        RecalculateLinks(overlayId, classId.ToString(), linkTime, linkCount);
                                    }
                                    // LoadWorkloadTable gets a copy of recordCount and reports the
                                    // excess by reference. Any excess is noted in messages
                                    // together with the record count and is later written to the
                                    // extra overlay column.
                                    int loadedCount = (int)recordCount;
                                    results = LoadWorkloadTable(overlayId, ref loadedCount, ref excessCount);
                                    if (excessCount > 0) {
                                        AppendMessage(messages, dayNames[day], hour, 1, classId, (int)recordCount, excessCount);
                                    }
                                } else {
                                    // Any route type not handled in either branch stops the run,
                                    // through the normal cleanup, as a cancelled one.
                                    if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(routeType, EmbeddedStringLoader.GetString(942299816), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) != 0
                                        && System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(routeType, EmbeddedStringLoader.GetString(942377532), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) != 0
                                        && System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(routeType, EmbeddedStringLoader.GetString(942362173), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) != 0) {
                                        ShowAlert(EmbeddedStringLoader.GetString(942298391) + RouteMode, System.Windows.Forms.MessageBoxIcon.Hand);
                                        cancelled = true;
                                        goto endOfRun;
                                    }
                                    // BuildRouteResults fills recordCount and failures by
                                    // reference, and each build's failures are added to
                                    // FailureCount, so a rebuild after station removal adds its
                                    // own failures on top.
                                    results = BuildRouteResults(subView, RouteMode, classId, speed, ref recordCount, ref failures);
                                    FailureCount = (int)(FailureCount + failures);
                                    // countTable holds the station names of the results, one row
                                    // per station, and countView sorts it with the same stored key
                                    // as the overlay branch. Its row count is the number of
                                    // stations the routes used.
                                    System.Data.DataTable countTable = BuildCountTable(CopyNames(results.Tables[0]));
                                    var countView = new System.Data.DataView(countTable);
                                    countView.Sort = EmbeddedStringLoader.GetString(942383247);
                                    int stationTotal = countTable.Rows.Count;
                                    // Surplus stations are turned off by setting their slot to 0,
                                    // and the routes are rebuilt. Because of that, results only
                                    // reflect stations that still have units. The search ends at
                                    // the last row of countView when too few names are free.
                                    if (availableCount < stationTotal) {
                                        // Example: routes using 6 stations with 4 units available
                                        // give toRemove = 2. Two stations that pass
                                        // IsNameAvailable have their slot set to 0, the old
                                        // results are cleared, and BuildRouteResults runs again
                                        // for the remaining stations.
                                        int toRemove = stationTotal - availableCount;
                                        int removed = 0;
                                        int position = 0;
                                        while (removed < toRemove && position < countView.Count) {
                                            string name = System.Convert.ToString(countView[position].Row[0]);
                                            if (IsNameAvailable(name, classId)) {
                                                SetStationSlot(name, classId, 0);
                                                removed++;
                                            }
                                            position++;
                                        }
                                        results.Clear();
                                        results = BuildRouteResults(subView, RouteMode, classId, speed, ref recordCount, ref failures);
                                        FailureCount = (int)(FailureCount + failures);
                                    } else if (recalculateLinks)
                                    {
                                        double linkTime = (hour / 24d) + (20d / 1000000d);
                                        int linkCount = 0;
                                        if (linkPercentage > 0.0001)
                                        {
                                            // In this branch the link count is based on the result
                                            // rows, and it overwrites the recordCount from
                                            // BuildRouteResults. RecalculateFromView then works
                                            // from the sorted station view.
                                            recordCount = results.Tables[0].Rows.Count;
                                            linkCount = (int)System.Math.Round((recordCount * (linkPercentage / 100d)));
                                        }
                                        RecalculateFromView(countView, classId.ToString(), linkTime, linkCount);
                                    }
                                }
                                // Rows are visited sorted by the same column that gives callTime,
                                // so a class's incidents are allocated in call-time order within
                                // the hour and earlier calls take units first.
                                System.Data.DataView resultView = new System.Data.DataView(results.Tables[0]);
                                resultView.Sort = EmbeddedStringLoader.GetString(942372116);
                                foreach (System.Data.DataRowView row in resultView) {
                                    double callTime = System.Convert.ToDouble(row[EmbeddedStringLoader.GetString(942372116)]);
                                    double endTime = System.Convert.ToDouble(row[EmbeddedStringLoader.GetString(942393490)]);
                                    double startTime = System.Convert.ToDouble(row[EmbeddedStringLoader.GetString(942372217)]);
                                    string station = System.Convert.ToString(row[EmbeddedStringLoader.GetString(942393505)]);
                                    double x = System.Convert.ToDouble(row[EmbeddedStringLoader.GetString(942299700)]);
                                    double y = System.Convert.ToDouble(row[EmbeddedStringLoader.GetString(942361698)]);
                                    double defaultCost = System.Convert.ToDouble(row[EmbeddedStringLoader.GetString(942298822)]);
                                    string resource = string.Empty;
                                    double routeCost = -1d;
                                    // The incident id is converted with ToInt32 and held as a
                                    // long. The second rule key becomes an empty string when its
                                    // column is DBNull, while the first key is converted without
                                    // that check.
                                    long incidentId = System.Convert.ToInt32(row[EmbeddedStringLoader.GetString(942363009)]);
                                    string firstRuleKey = System.Convert.ToString(row[EmbeddedStringLoader.GetString(942374433)]);
                                    string secondRuleKey = string.Empty;
                                    if (row[EmbeddedStringLoader.GetString(942372569)] != System.DBNull.Value) {
                                        secondRuleKey = System.Convert.ToString(row[EmbeddedStringLoader.GetString(942372569)]);
                                    }
                                    double shiftTime = 0;
                                    // incidentCount is looked up only when a limit is on. With
                                    // both limits off it keeps its last value, and every use of it
                                    // is behind the same flags.
                                    if (UseFirstLimit | UseSecondLimit) {
                                        incidentCount = GetCountOrDefault(incidentId, incidentCounts);
                                    }
                                    // When a limit is off its rule stays default-constructed, and
                                    // IsWithinShiftWindow receives the flag along with it.
                                    ModellerUtilities.ResponseRule firstRule = new ModellerUtilities.ResponseRule();
                                    if (UseFirstLimit) {
                                        ModellerUtilities.FindResponseRule(firstRules, firstRuleKey, incidentCount, ref firstRule);
                                    }
                                    ModellerUtilities.ResponseRule secondRule = new ModellerUtilities.ResponseRule();
                                    if (UseSecondLimit) {
                                        ModellerUtilities.FindResponseRule(secondRules, secondRuleKey, incidentCount, ref secondRule);
                                    }
                                    // The row's own station is tried first, and success keeps that
                                    // station. Outside overlay mode the row's default cost becomes
                                    // the route cost, while overlay mode leaves routeCost at -1
                                    // until the cost step sets it to 0.
                                    if (TryAssignResource(Records, classId, station, callTime, ref resource, ref shiftTime)) {
                                        if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942362294), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) != 0) {
                                            routeCost = defaultCost;
                                        }
                                    } else {
                                        // Otherwise candidate stations are ranked. Overlay mode
                                        // builds a distance table from the layer and the incident
                                        // position, and other modes build a cost table from the
                                        // route mode, speed and call time. In both, column 0 is
                                        // the station name and column 1 is the value read as
                                        // travel time.
                                        System.Data.DataTable candidates;
                                        if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942362294), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0) {
                                            candidates = BuildDistanceTable(LayerId, x, y, station, classId);
                                        } else {
                                            candidates = BuildCostTable(RouteMode, classId.ToString(), speed, callTime, x, y, station);
                                        }
                                        int candidateCount = candidates.Rows.Count;
                                        if (candidateCount > 0) {
                                            System.Data.DataView candidateView = new System.Data.DataView(candidates);
                                            candidateView.Sort = EmbeddedStringLoader.GetString(942297529);
                                            for (int i = 0; i <= (candidateCount - 1); i++) {
                                                if (UseFixedCount & i > VehicleClass) {
                                                    break;
                                                }
                                                double travelTime = System.Convert.ToDouble(candidateView[i].Row[1]);
                                                if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942362294), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0) {
                                                    // Overlay distances are converted from metres to
                                                    // minutes: divided by 1609.344 metres per mile, then
                                                    // by speed, then multiplied by 60. For example,
                                                    // 8046.72 metres at a speed of 30 gives 5 miles, a
                                                    // sixth of an hour, 10 minutes.
                                                    travelTime = (((travelTime / 1609.344) / speed) * 60d);
                                                }
                                                // A candidate for which IsWithinShiftWindow returns
                                                // false is skipped without ending the scan, so a
                                                // later candidate can still qualify.
                                                if (!IsWithinShiftWindow(incidentId, callTime, travelTime, 0.0, 0.0, LimitEnabled, shiftDuration * LimitFactor, UseFirstLimit, firstRule, UseSecondLimit, secondRule, limitTable)) {
                                                    continue;
                                                }
                                                string candidateStation = System.Convert.ToString(candidateView[i].Row[0]);
                                                // The first candidate that TryAssignResource accepts
                                                // becomes the station. Outside overlay mode its
                                                // unconverted column 1 value is the route cost, and
                                                // in overlay mode routeCost stays -1.
                                                if (TryAssignResource(Records, classId, candidateStation, callTime, ref resource, ref shiftTime)) {
                                                    station = candidateStation;
                                                    if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942362294), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                                                    {
                                                        break;
                                                    }
                                                    routeCost = System.Convert.ToDouble(candidateView[i].Row[1]);
                                                    break;
                                                }
                                            }
                                        }
                                        // With no resource yet, the row's own station is checked
                                        // for free capacity. Its slot value for the class must
                                        // exceed the units CountUnitsInState counts for the class,
                                        // and its limit must be -1 or above the count
                                        // CountUnitsInState gives with 0 in place of the class id.
                                        // FindResourceForShiftTime then picks the resource, which
                                        // may still be empty.
                                        if (string.IsNullOrEmpty(resource)) {
                                            int busyCount = CountUnitsInState(Records, station, classId, false);
                                            if (GetStationSlotValue(station, classId.ToString()) > busyCount) {
                                                int limit = GetLimit(station);
                                                int stationBusy = CountUnitsInState(Records, station, 0, false);
                                                if (limit == -1 | stationBusy < limit) {
                                                    resource = FindResourceForShiftTime(Records, classId, callTime, ref shiftTime);
                                                    if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942362294), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) != 0) {
                                                        routeCost = defaultCost;
                                                    }
                                                }
                                            }
                                        }
                                        // The fallback scan walks the same sorted candidates with
                                        // the same cap and window test, but checks slot capacity
                                        // instead of calling TryAssignResource. A candidate with
                                        // free slots whose station is at its limit ends the scan
                                        // at once, without trying later candidates.
                                        if (string.IsNullOrEmpty(resource) && candidateCount > 0) {
                                            System.Data.DataView fallbackView = new System.Data.DataView(candidates);
                                            fallbackView.Sort = EmbeddedStringLoader.GetString(942297529);
                                            for (int i = 0; i <= (candidateCount - 1); i++) {
                                                if (UseFixedCount & i > VehicleClass) {
                                                    break;
                                                }
                                                double travelTime = System.Convert.ToDouble(fallbackView[i].Row[1]);
                                                if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942362294), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0) {
                                                    travelTime = (((travelTime / 1609.344) / speed) * 60d);
                                                }
                                                if (!IsWithinShiftWindow(incidentId, callTime, travelTime, 0.0, 0.0, LimitEnabled, shiftDuration * LimitFactor, UseFirstLimit, firstRule, UseSecondLimit, secondRule, limitTable)) {
                                                    continue;
                                                }
                                                string fallbackStation = System.Convert.ToString(fallbackView[i].Row[0]);
                                                int fallbackBusy = CountUnitsInState(Records, fallbackStation, classId, false);
                                                if (GetStationSlotValue(fallbackStation, classId.ToString()) > fallbackBusy) {
                                                    int fallbackLimit = GetLimit(fallbackStation);
                                                    int fallbackStationBusy = CountUnitsInState(Records, fallbackStation, 0, false);
                                                    if (!(fallbackLimit == -1 | fallbackStationBusy < fallbackLimit)) {
                                                        break;
                                                    }
                                                    resource = FindResourceForShiftTime(Records, classId, callTime, ref shiftTime);
                                                    station = fallbackStation;
                                                    if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942362294), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                                                    {
                                                        break;
                                                    }
                                                    routeCost = System.Convert.ToDouble(fallbackView[i].Row[1]);
                                                    break;
                                                }
                                            }
                                        }
                                    }
                                    // A found resource is dropped when CanAccompanyAllocate
                                    // rejects it, and the row is then counted as unallocated.
                                    if (!string.IsNullOrEmpty(resource) && !CanAccompanyAllocate(resource, Records, incidentId, firstRuleKey, callTime, Entries, x, y)) {
                                        resource = string.Empty;
                                    }
                                    // The route cost depends on the mode. For one mode, a cost
                                    // still below 0 is replaced by DistanceScaled from the
                                    // incident to the station's zone position. Overlay mode and
                                    // the mode whose text matches routeLabel use 0. Database mode
                                    // asks the primary database, which also returns the distance,
                                    // and any other mode stops the run.
                                    if (!string.IsNullOrEmpty(resource)) {
                                        double routeDistance = 0;
                                        string costType = RouteMode ?? string.Empty;
                                        if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(costType, EmbeddedStringLoader.GetString(942377532), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                                        {
                                            if (routeCost < 0)
                                            {
                                                double stationX = 0, stationY = 0;
                                                GetZoneCoordinates(station, ref stationX, ref stationY);
                                                routeCost = ModellerUtilities.DistanceScaled(x, y, stationX, stationY, speed);
                                            }
                                        } else if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(costType, EmbeddedStringLoader.GetString(942363887), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0
                                            || System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(costType, EmbeddedStringLoader.GetString(942362294), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0) {
                                            routeCost = 0;
                                        } else if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(costType, EmbeddedStringLoader.GetString(942362173), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0) {
                                            // A negative cost from GetRouteCost is still passed on
                                            // to DispatchIncident, and the incident id goes into
                                            // failedRoutes only once, however many classes fail
                                            // for it. routeDistance stays 0 in every other mode.
                                            routeCost = primaryDatabase.GetRouteCost(station, incidentId.ToString(), GetIncidentCount(classId), callTime, out routeDistance);
                                            if (routeCost < 0 && !failedRoutes.Contains((int)incidentId)) {
                                                failedRoutes.Add((int)incidentId);
                                            }
                                        } else {
                                            ShowAlert(EmbeddedStringLoader.GetString(942298834) + routeLabel, System.Windows.Forms.MessageBoxIcon.Hand);
                                            cancelled = true;
                                            goto endOfRun;
                                        }
                                        // DispatchIncident gets the job length as end time minus
                                        // start time. The id in the processed column is queued for
                                        // marking, and the incident's count entry is written back
                                        // when a limit is on.
                                        DispatchIncident(Records, Entries, resource, station, routeCost, incidentId, callTime, endTime - startTime, limitTable, 0.0, secondRuleKey, firstRuleKey, shiftTime, x, y, classId, routeDistance);
                                        processedIds.Add(System.Convert.ToString(row[EmbeddedStringLoader.GetString(942299716)]));
                                        if (UseFirstLimit | UseSecondLimit) {
                                            SetCount(incidentId, incidentCounts, incidentCount);
                                        }
                                    } else {
                                        // A row without a resource only raises unallocated, which
                                        // goes to the sheet; with hasPending on, two of its
                                        // columns are logged.
                                        unallocated++;
                                        if (hasPending) {
                                            System.Text.StringBuilder logLine = new System.Text.StringBuilder(EmbeddedStringLoader.GetString(942298781));
                                            logLine.Append(System.Convert.ToString(row[EmbeddedStringLoader.GetString(942299716)]));
                                            logLine.Append(EmbeddedStringLoader.GetString(942298690));
                                            logLine.Append(System.Convert.ToString(row[EmbeddedStringLoader.GetString(942363009)]));
                                            ModellerUtilities.WriteLogLine(logLine.ToString(), false);
                                        }
                                    }
                                }
                                // The route overlay is removed after each class whether or not
                                // rows were allocated; outside overlay mode the id passed is -1.
                                DesktopBridge.RemoveOverlayIfValid(desktop, overlayId);
                                if (writeWorkbook) {
                                    // The sheet for the class is found by matching classId's text
                                    // in classIds, so ids from the views must appear there with
                                    // the same text.
                                    int sheetPosition = IndexOfName(classIds, classId.ToString());
                                    int dataColumn = 1;
                                    // Data rows sit at hour + rowOffset, so with a names row hour
                                    // 5 lands on row 8. Each station cell holds the units counted
                                    // by CountUnitsInState with its last argument true. Counts of
                                    // 1, 2, 3 and higher each get their own colour index, and 0
                                    // keeps the default font.
                                    sheets[day - 1, sheetPosition].Cells[hour + rowOffset, dataColumn] = hour;
                                    foreach (Allocation allocation in Entries) {
                                        dataColumn++;
                                        int unitCount = CountUnitsInState(Records, allocation.Caption, classId, true);
                                        sheets[day - 1, sheetPosition].Cells[hour + rowOffset, dataColumn] = unitCount;
                                        switch (unitCount)
                                        {
                                            case 1:
                                                sheets[day - 1, sheetPosition].Cells[hour + rowOffset, dataColumn].Font.ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndex1;
                                                break;
                                            case 2:
                                                sheets[day - 1, sheetPosition].Cells[hour + rowOffset, dataColumn].Font.ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndex2;
                                                break;
                                            case 3:
                                                sheets[day - 1, sheetPosition].Cells[hour + rowOffset, dataColumn].Font.ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndex3;
                                                break;
                                            case 0:
                                                break;
                                            default:
                                                sheets[day - 1, sheetPosition].Cells[hour + rowOffset, dataColumn].Font.ColorIndex = ModellerUtilities.ExcelOptions.ChartColourIndexHigher;
                                                break;
                                        }
                                    }
                                    dataColumn++;
                                    // The sum covers the station columns of the same row. The
                                    // stored prefix opens the expression, and the row number and
                                    // the column ToColumnLetters gives for Entries.Count + 1 close
                                    // it, because station counts start in column 2; with 10
                                    // stations it ends at column 11 of that row.
                                    System.Text.StringBuilder sumFormula = new System.Text.StringBuilder(EmbeddedStringLoader.GetString(942298727));
                                    sumFormula.Append((hour + rowOffset).ToString());
                                    sumFormula.Append(':');
                                    sumFormula.Append(ModellerUtilities.ToColumnLetters(Entries.Count + 1));
                                    sumFormula.Append((hour + rowOffset).ToString());
                                    sumFormula.Append(')');
                                    sheets[day - 1, sheetPosition].Cells[hour + rowOffset, dataColumn] = sumFormula.ToString();
                                    dataColumn++;
                                    // After the sum come the sub view's incident total and the
                                    // unallocated count, the latter in font colour index 3 when
                                    // above zero. In overlay mode the excess count follows, in the
                                    // same order as the header row.
                                    sheets[day - 1, sheetPosition].Cells[hour + rowOffset, dataColumn] = incidentTotal;
                                    dataColumn++;
                                    sheets[day - 1, sheetPosition].Cells[hour + rowOffset, dataColumn] = unallocated;
                                    if (unallocated > 0) {
                                        sheets[day - 1, sheetPosition].Cells[hour + rowOffset, dataColumn].Font.ColorIndex = 3;
                                    }
                                    if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942362294), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0) {
                                        dataColumn++;
                                        sheets[day - 1, sheetPosition].Cells[hour + rowOffset, dataColumn] = excessCount;
                                    }
                                }
                                // After each class with incidents, the shifts are loaded and
                                // checked again and durations recomputed, so the next class starts
                                // from freshly loaded shift data. A failure jumps to cleanup as a
                                // cancelled run.
                                if (!LoadAndValidateShifts(stationTable, Records, ref firstSelection, ref secondSelection)) {
                                    cancelled = true;
                                    goto endOfRun;
                                }
                                GetShiftDuration(Entries, resourceTable);
                            }
                            // The sub view is dropped and this class's processed ids are marked in
                            // the work table. The list is then emptied for the next class.
                            ModellerUtilities.Database.DropView(subView);
                            ModellerUtilities.Database.PredictMarkRecordsProcessed(workTable, processedIds, classId.ToString());
                            processedIds.Clear();
                        }
                    }
                    // Once all kinds of the hour are done, the hour view is added to the output
                    // overlay if that option is on, processed records are deleted from the work
                    // table, and the hour view is dropped.
                    if (addOverlay) {
                        AddOverlayLayer(hourView, outputIndex, dayNames[day], hour);
                    }
                    ModellerUtilities.Database.Delete(Talbenor.WorkloadModeller.Database.Delete.ProcessedRecords, workTable, null);
                    ModellerUtilities.Database.DropView(hourView);
                }
                // stepCounter resets only when the bar still has room. The Cancel flag is read
                // whenever stepCounter equals progressStep, and a Cancel leaves the hour loop; the
                // day loop then ends too.
                stepCounter++;
                if (stepCounter == progressStep) {
                    if (progressForm.Progress.Value < progressForm.Progress.Maximum) {
                        progressForm.Progress.Value = progressForm.Progress.Value + 1;
                        System.Windows.Forms.Application.DoEvents();
                        stepCounter = 0;
                    }
                    System.Windows.Forms.Application.DoEvents();
                    if (progressForm.CancelClicked) {
                        cancelled = true;
                        break;
                    }
                }
                // When logging is on and the list has entries, the hour and day name are written
                // into it and the list is then emptied, so each hour starts with an empty list.
                if (logEnabled && DesktopBridge.GetListSize(desktop, listName) > 0) {
                    desktop.SetListInt(listName, EmbeddedStringLoader.GetString(942298751), hour);
                    desktop.SetListStr(listName, EmbeddedStringLoader.GetString(942298627), dayNames[day]);
                    desktop.EmptyList(listName);
                }
            }
            if (day < 8) {
                if (writeWorkbook) {
                    // The columns of every class sheet for the day are autofitted once its 24
                    // hours are written; an Excel error here is only logged.
                    for (int i = 0; i <= (sheetCount - 1); i++) {
                        string lastColumn = ModellerUtilities.ToColumnLetters(stationColumns + 4);
                        try {
                            sheets[day - 1, i].get_Range(EmbeddedStringLoader.GetString(942388306), lastColumn + EmbeddedStringLoader.GetString(942361672)).EntireColumn.AutoFit();
                        } catch (System.Exception ex) {
                            ModellerUtilities.WriteLogLine(EmbeddedStringLoader.GetString(942298646), false);
                            ModellerUtilities.WriteLogLine(ex.Message, false);
                        }
                    }
                }
            }
            // The Cancel flag is read again after each day, so a Cancel also stops the day loop
            // once the hour loop has broken.
            if (progressForm.CancelClicked) {
                break;
            }
        }
        // Temporary tables are dropped and the layer filter is cleared on normal completion, on
        // cancel and when a check stops the run midway, which then ends as a cancelled one.
        endOfRun:
        ModellerUtilities.Database.DropTable(workTable);
        if (!string.IsNullOrEmpty(limitTable))
        {
            ModellerUtilities.Database.DropTable(limitTable);
        }
        // LayerId is a field, so the filter is cleared for any layer id it holds other than -1.
        if (LayerId != -1) {
            DesktopBridge.SetOverlayFilter(desktop, (short)LayerId, string.Empty);
        }
        // The bar is filled and the form closed before the workbook is saved, so a cancelled run
        // also ends on a full bar.
        progressForm.Progress.Value = progressForm.Progress.Maximum;
        System.Windows.Forms.Application.DoEvents();
        if (UseFirstLimit) {
            firstRules.Clear();
        }
        if (UseSecondLimit) {
            secondRules.Clear();
        }
        progressForm.Close();
        progressForm = null;
        periods = null;
        additVehicleParams = null;
        attendance.Clear();
        pendingItems.Clear();
        // The stored setting switched off at the start of the run is switched back on here,
        // whether the run ended, was cancelled or was stopped by a check inside the loop.
        DesktopBridge.SafeSetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942407635), System.Convert.ToInt32(true));
        // A redraw is asked for when currentIncidentNo or outputIndex is 0 or more, that is, when
        // either internal overlay index is set.
        if (currentIncidentNo >= 0 | outputIndex >= 0) {
            DesktopBridge.RedrawView(desktop, 1);
        }
        if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942362294), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0) {
            RestoreSlotValues();
        }
        // In database mode the primary database is closed, and the secondary one only when it is
        // not null.
        if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942362173), System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0) {
            primaryDatabase.CloseDatabase();
            if (secondaryDatabase != null)
            {
                secondaryDatabase.CloseDatabase();
            }
        }
        if (writeWorkbook) {
            // The ending of the output path picks the file format: a match saves as an Open XML
            // workbook, anything else as Excel 5, and a matching value is written to the profile.
            // EndsWith here is case-sensitive, so an ending that differs only in case takes the
            // second branch.
            if (outputPath.EndsWith(EmbeddedStringLoader.GetString(942357279))) {
                workbook.SaveAs(outputPath, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing);
                DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942357127), EmbeddedStringLoader.GetString(942357161));
            } else {
                workbook.SaveAs(outputPath, Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel5, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing);
                DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942357127), EmbeddedStringLoader.GetString(942357283));
            }
            // The workbook is closed and Excel is told to quit once the file is saved.
            workbook.Close(System.Type.Missing, System.Type.Missing, System.Type.Missing);
            excel.Quit();
        }
        stopwatch.Stop();
        // The elapsed milliseconds are formatted by FormatElapsed and shown only when
        // UseDateLabels is on.
        if (ModellerUtilities.UseDateLabels) {
            ShowAlert(EmbeddedStringLoader.GetString(942300140) + ModellerUtilities.FormatElapsed(stopwatch.ElapsedMilliseconds), System.Windows.Forms.MessageBoxIcon.Asterisk);
        }
        // The result alert picks the completed or cancelled text and names only the file part of
        // the output path.
        string resultText = EmbeddedStringLoader.GetString(942300157);
        if (cancelled) {
            resultText = EmbeddedStringLoader.GetString(942300052);
        }
        ShowAlert(resultText + EmbeddedStringLoader.GetString(942299991) + Talbenor.WorkloadModeller.Utilities.Common.GetFileNameFromFullPath(outputPath) + EmbeddedStringLoader.GetString(942360100), System.Windows.Forms.MessageBoxIcon.Asterisk);
        // Failed route ids are written to the log numbered from 1. The alert uses one stored text
        // for a single failure and a formatted text with the count for more, followed by the log
        // file path.
        if (failedRoutes.Count > 0) {
            ModellerUtilities.LogWriter.WriteLine(EmbeddedStringLoader.GetString(942299078), false);
            int failedNumber = 0;
            foreach (int failedId in failedRoutes) {
                failedNumber++;
                ModellerUtilities.LogWriter.WriteLine(string.Format(EmbeddedStringLoader.GetString(942299016), failedNumber, failedId));
            }
            string failedText = EmbeddedStringLoader.GetString(942299039);
            if (failedRoutes.Count > 1) {
                failedText = string.Format(EmbeddedStringLoader.GetString(942298954), failedRoutes.Count);
            }
            ShowAlert(failedText + EmbeddedStringLoader.GetString(942298881) + ModellerUtilities.LogFilePath, System.Windows.Forms.MessageBoxIcon.Asterisk);
        }
        // FailureCount totals the failures from every BuildRouteResults call, rebuilds included,
        // and any failure adds an alert pointing at the log file.
        if (FailureCount > 0) {
            ShowAlert(EmbeddedStringLoader.GetString(942299948) + ModellerUtilities.LogFilePath, System.Windows.Forms.MessageBoxIcon.Asterisk);
        }
        // Only a run that reaches this statement sets mode to Finished.
        mode = CoverMode.Finished;
    }
}
