using System;

namespace WorkloadModeller
{
    /// <summary>
    /// Profile keys of the callout-loading options (frmLoadCallsignOptions). The same keys are
    /// read by the callout load in frmLoadIncidentData: the three rows give the minutes added to
    /// a missing mobilised, in-attendance and released time, each with its tick box.
    /// </summary>
    internal static class WMTags
    {
        internal static readonly string CALLING_LNG_HOURS = EmbeddedStringLoader.GetString(942398848);
        internal static readonly string CALLING_LNG_MINO_CHECKED = EmbeddedStringLoader.GetString(942398763);
        internal static readonly string CALLING_LNG_LENGTH = EmbeddedStringLoader.GetString(942398791);
        internal static readonly string CALLING_LNG_HOUR_CHECKED = EmbeddedStringLoader.GetString(942399200);
        internal static readonly string CALLING_LNG_MINS = EmbeddedStringLoader.GetString(942398847);
        internal static readonly string CALLING_LNG_HOURS_CHECKED = EmbeddedStringLoader.GetString(942399128);
        internal static readonly string CALLING_LNG_LABEL_MARKER_CHECKED = EmbeddedStringLoader.GetString(942399060);
        internal static readonly string AVERAGE_CALLS = EmbeddedStringLoader.GetString(942398909);
        internal static readonly string TRUE_STR = EmbeddedStringLoader.GetString(942360601);
        internal static readonly string FALSE_STR = EmbeddedStringLoader.GetString(942360668);
    }

    /// <summary>
    /// The kind of set FormCopySet copies; frmManageModellingSet passes its set type (0, 2 to 6).
    /// </summary>
    public enum CopySetKind
    {
        Table = 0,
        ActivityTypeHierarchy = 2,
        ActivityList = 3,
        UserFieldDefinition = 4,
        View = 5,
        ResourceTypeHierarchy = 6,
        NamedShifts = 3,
        NamedPeriods = 4,
        DeploymentRules = 5,
        Prioritisations = 6
    }

    /// <summary>
    /// The kind of an exported workbook, as wmWorkbook.openWorkbook recognises it. Batch
    /// operations without a workbook keep NotRecognized (0).
    /// </summary>
    public enum wmWorkbookType
    {
        NotRecognized = 0,
        AnalysisAttendanceByTargets = 1,
        UtilisationByStation = 2,
        AnalysisAttendanceByCoalescedTargets = 3
    }

    /// <summary>
    /// The file type of a workbook in the compare dialog: none chosen yet.
    /// </summary>
    public enum eExcelFileType
    {
        mwbNone = 0
    }

    /// <summary>
    /// Texts and control names of the compare-workbooks dialog.
    /// </summary>
    internal static class IWMCommon
    {
        internal const string sWMBaseWorkbook = "btnCompare";
        internal const string sWMCompareWorkbook = "btnCancel";
        internal const string sWMAddWorkbookToList = "btnBrowseBase";
        internal const string sWMRemoteWorkbookFromList = "btnBrowseCompare";
        internal const string sWMWorkbookList = "lstCompare";
        internal const string sWMBatchBaseBtn = "btnAdd";
        internal const string sWMBatchCompareBtn = "btnRemove";
        internal const string sWMBatchCompareLinks = "link_batchcompare_base";
        internal const string sWMBatchCompareLinksScenario = "link_batchcompare_compare";
        internal const string sWMLoadWorkbooks = "Load Workbooks";
        internal const string sWMWorkbookReader = "Workbook Reader";
        internal const string sWMFormatted_Workbook_Type = "Workbook type: {0}";
        internal const string sWMBrowse_For_File = "Browse for workbook";
        internal const string sWMExcel_workbook_filter = "Excel workbooks (*.xlsx;*.xls)|*.xlsx;*.xls|All files (*.*)|*.*";
        internal const string sWMcompareBase = "The base workbook is not a recognised Workload Modeller workbook.";
        internal const string sWMcompareCompare = "The scenario workbook is not a recognised Workload Modeller workbook.";
        internal const string sWMcompareTheSame = "The scenario workbook must be of the same type as the base workbook.";
        internal const string sWMListItemNotSelected = "No scenario workbook is selected.";
        internal const string sWMCaption_Compare_Fail = "Comparison failed";
        internal const string sWMCaption_Compare_Success = "Comparison complete.";
    }

    /// <summary>
    /// Profile keys of the compare-workbooks dialog.
    /// </summary>
    internal static class HKCU
    {
        internal const string sWMLastCaptionDir = "WmLastWorkbookFolder";
    }

    /// <summary>
    /// Columns of the shift table (Shift).
    /// </summary>
    internal static class SHIFT_NAMES
    {
        internal const string ID = "ShiftId";
        internal const string SHIFT_NAME = "Name";
        internal const string SHIFT_COMMENT = "Comment";
        internal const string MODE = "ShiftType";
        internal const string KEYCOUNT = "NumberOfDays";
        internal const string STARTDAYDATE = "FirstDay";
    }

    /// <summary>
    /// Columns of the shift element table (ShiftElement).
    /// </summary>
    internal static class SHIFTS
    {
        internal const string DAYNAME = "DayName";
        internal const string DAYNUMBER = "DayNumber";
        internal const string STARTTIME = "StartTime";
        internal const string ENDTIME = "EndTime";
        internal const string REACTIONMINUTES = "AdditionalReactionTime";
        internal const string AVAILABILITYPERCENT = "StaffingLevelId";
    }

    /// <summary>
    /// The day names a day-name shift stores in its elements.
    /// </summary>
    internal static class DateTimeInfo
    {
        internal const string AVL_DAY_SUNDAY = "Sunday";
        internal const string AVL_DAY_MONDAY = "Monday";
        internal const string AVL_DAY_TUESDAY = "Tuesday";
        internal const string AVL_DAY_WEDNESDAY = "Wednesday";
        internal const string AVL_DAY_THURSDAY = "Thursday";
        internal const string AVL_DAY_FRIDAY = "Friday";
        internal const string AVL_DAY_SATURDAY = "Saturday";
    }

    /// <summary>
    /// Where the text of a shape in the utilisation report is placed.
    /// </summary>
    public enum LabelPlacement
    {
        eLeftJust,
        eLeftJustTop,
        eCenterJustTop,
        Left = eLeftJust
    }
}

internal static partial class AppUtilities
{
    /// <summary>
    /// The state of a model run.
    /// </summary>
    private enum CoverMode
    {
        Idle,
        Running,
        Finished,
        am
    }

    /// <summary>
    /// What LoadAndValidateShifts chooses for a model run.
    /// </summary>
    internal partial struct ModelSelection
    {
    }
}
