/*
 * Static helpers that connect the WPF front end to a host desktop object, to saved connection
 * files in the local application-data folder and to running processes. A saved database is a .wld
 * file whose first line is JSON that OpenDatabaseConnection turns into an RcDb, and whose optional
 * second line is JSON for a DbGeneric; the file loaders and TryOpenDesktopDatabase all end in that
 * call. The overlay helpers open a named desktop cursor, read its values joined by commas, close
 * it and then split them, and several set the DBSCANLIST value before creating or copying items.
 * ShowMessage sends prompts through the desktop object kept in application properties and falls
 * back to a standard message box.
 */
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.UserInterface;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Interop;
using Properties = Talbenor.WorkloadModeller.UserInterface.Properties;
using App = System.Windows.Application;

#region Common helpers
/// <summary>
/// No instance state is kept and all fields and methods are static, so the public constructor has
/// no effect.
/// </summary>
internal sealed class AppHelpers
{
    #region constructor
    public AppHelpers()
    {
    }
    #endregion
    #region fields
    /// <summary>
    /// Both names keep their ".exe" suffix, and the process helpers drop the last four characters
    /// before comparing, because Process.ProcessName carries no extension; "WMExpressions9.exe" is
    /// therefore matched as "WMExpressions9".
    /// </summary>
    public static string AppProcessName = "WorkloadModeller9.exe";
    public static string HelperProcessName = "WMExpressions9.exe";
    #endregion
    #region closewindow
    /// <summary>
    /// Closes only the WPF window whose native handle equals the current process's main window
    /// handle and leaves other open windows alone; any exception, such as a missing
    /// Application.Current, is swallowed.
    /// </summary>
    public static void CloseAllWindows()
    {
        try
        {
            IntPtr procId = Process.GetCurrentProcess().MainWindowHandle;
            foreach (Window window in Application.Current.Windows.OfType<Window>())
            {
                if (new WindowInteropHelper(window).Handle == procId)
                {
                    window.Close();
                }
            }
        }
        catch { }
    }

    /// <summary>
    /// Same loop as CloseAllWindows but against a caller-supplied handle, so every open window with
    /// that handle is closed; errors are swallowed.
    /// </summary>
    public static void CloseWindowByHandle(IntPtr procId)
    {
        try
        {
            foreach (Window window in Application.Current.Windows.OfType<Window>())
            {
                if (new WindowInteropHelper(window).Handle == procId)
                {
                    window.Close();
                }
            }
        }
        catch { }
    }
    #endregion
    #region GetCurrentAssemblyFileName
    public static string GetAssemblyFileName()
    {
        string dllPathAndFilename = Application.Current.MainWindow.GetType().Assembly.CodeBase;
        int lStr = dllPathAndFilename.LastIndexOf('/');
        if (lStr <= 1) return string.Empty;
        return dllPathAndFilename.Substring(lStr + 1, dllPathAndFilename.Length - lStr - 1);
    }
    #endregion
    #region LoadLastParameters
    /// <summary>
    /// Each name is the file name with its 18-character prefix "WorkloadModeller9_" and its last 4
    /// characters dropped, so "WorkloadModeller9_X.wld" gives "X". An empty list is returned when
    /// the folder is missing.
    /// </summary>
    public static List<string> GetLocalDatabaseNames()
    {
        List<string> dbList = new List<string>();
        if (Directory.Exists(DbGeneric.AppDataLocalFolder))
        {
            DirectoryInfo di = new DirectoryInfo(DbGeneric.AppDataLocalFolder);
            foreach (FileInfo fi in di.GetFiles("WorkloadModeller9_*.wld"))
            {
                // "WorkloadModeller9_" is 18 characters and ".wld" is 4, so 22 characters are
                // removed in total; "WorkloadModeller9_Depot.wld" (27 characters) gives
                // Substring(18, 5) = "Depot".
                dbList.Add(fi.Name.Substring(18, fi.Name.Length - 22));
            }
        }
        else
        {
            // When the local folder is absent, the roaming application folder is created instead
            // and any failure is ignored; the returned list is empty in this branch.
            try
            {
                Directory.CreateDirectory(DbGeneric.AppDataRoamingFolder);
            }
            catch { }
        }
        return dbList;
    }
    public static bool TryReadLocalConfig(out string dbName, out int batchRowCount, out string dbConnectionString)
    {
        bool to_return = false;
        string parametersFile, line;
        int iLineNo;
        List<int> hubLayers;

        dbName = string.Empty;
        batchRowCount = 0;
        dbConnectionString = null;
        parametersFile = DbGeneric.AppDataLocalFolder + "\\WorkloadModeller9.wlp";
        if (File.Exists(parametersFile))
        {
            StreamReader sr = new StreamReader(parametersFile);
            line = null;
            iLineNo = 0;
            while ((line = sr.ReadLine()) != null)
            {
                iLineNo = iLineNo + 1;
                switch (iLineNo)
                {
                    case 1:
                        // The same 18-character prefix and 4-character suffix are trimmed as for
                        // the .wld names, so a line of 22 characters or fewer leaves dbName empty.
                        if (line.Length > 22)
                        {
                            dbName = line.Substring(18, line.Length - 22);
                        }
                        break;
                    case 2:
                        // Only a line that begins with "{" is kept as the connection, so a plain
                        // name or an empty line leaves dbConnectionString null.
                        if (line.StartsWith("{"))
                        {
                            dbConnectionString = line;
                        }
                        break;
                    case 3:
                        int i;
                        // A non-numeric or empty third line leaves batchRowCount at 0.
                        if (Int32.TryParse(line, out i))
                            batchRowCount = i;
                        break;
                    case 4:
                        hubLayers = new List<int>();
                        foreach (string arr in line.Split(','))
                        {
                            int j;
                            if (Int32.TryParse(arr, out j))
                                hubLayers.Add(j);
                        }
                        break;
                }
            }
            sr.Close();
            to_return = true;
        }
        return to_return;
    }
    #endregion
    #region IsWorkloadModellerOpen
    /// <summary>
    /// One pass over all processes sets isModellerOpen when any process matches the application
    /// name and counts the processes matching the helper name; both comparisons ignore case. For
    /// example, one WorkloadModeller9 and two WMExpressions9 processes give a result of 2 with
    /// isModellerOpen true.
    /// </summary>
    public static int CountHelperProcesses(out bool isModellerOpen)
    {
        int modellerCount = 0;
        isModellerOpen = false;
        foreach (Process clsProcess in Process.GetProcesses())
        {
            if (clsProcess.ProcessName.Equals(AppProcessName.Substring(0, AppProcessName.Length - 4), StringComparison.OrdinalIgnoreCase))
            {
                isModellerOpen = true;
            }
            if (clsProcess.ProcessName.Equals(HelperProcessName.Substring(0, HelperProcessName.Length - 4), StringComparison.OrdinalIgnoreCase))
            {
                modellerCount++;
            }
        }
        return modellerCount;
    }

    /// <summary>
    /// Counts only the helpers whose Kill call did not throw; a process that has already exited or
    /// refuses termination is skipped silently. Kill does not wait for the process to end, so the
    /// count reflects requests sent rather than confirmed exits.
    /// </summary>
    public static int KillHelperProcesses()
    {
        int modellerCount = 0;
        foreach (Process clsProcess in Process.GetProcesses())
        {
            if (clsProcess.ProcessName.Equals(HelperProcessName.Substring(0, HelperProcessName.Length - 4), StringComparison.OrdinalIgnoreCase))
            {
                try
                {
                    clsProcess.Kill();
                    modellerCount++;
                }
                catch (Exception) { }
            }
        }
        return modellerCount;
    }
    #endregion
    #region ParseToRcDB
    /// <summary>
    /// Blank input returns null without parsing. Otherwise the JSON is deserialized and
    /// DatabaseType picks the back end: SQL Server is built from the server, authentication flag,
    /// user, decrypted password and database, and gets its Schema only after CanConnectToDatabase
    /// succeeds; SQLite checks the Database value as its connection target. A failed connection
    /// check returns null, while an unknown type or any other error surfaces as a plain Exception.
    /// </summary>
    public static RcDb OpenDatabaseConnection(string dbConnectionString)
    {
        RcDb to_return = null;
        if (!String.IsNullOrWhiteSpace(dbConnectionString))
        {
            try
            {
                DbGeneric.JsConnection jsdb = DbGeneric.JsConnection.Deserialize(dbConnectionString);
                switch (jsdb.DatabaseType)
                {
                    case Globals.DBTYPE_SQLSERVER:
                        DbSqlServer db = new DbSqlServer(jsdb.Server, jsdb.WindowsAuthentication, jsdb.User, jsdb.UnencryptedPassword(), jsdb.Database);
                        if (db.CanConnectToDatabase())
                        {
                            db.Schema = jsdb.Schema;
                            to_return = new RcDb(db);
                        }
                        break;
                    case Globals.DBTYPE_SQLITE:
                        DbSQLite dbs = new DbSQLite();
                        if (dbs.CanConnectToDatabase(jsdb.Database))
                        {
                            to_return = new RcDb(dbs);
                        }
                        break;
                    default:
                        throw new Exception(string.Format("Unknown database type: {0}.", jsdb.DatabaseType));
                }
            }
            catch (Exception ex) { throw new Exception(ex.Message); }
        }
        return to_return;
    }
    #endregion
    #region RemoveLastDb
    /// <summary>
    /// removes the last db file
    /// </summary>
    /// <returns></returns>
    public static bool TryDeleteFile(string dbfn)
    {
        // True when the file is absent or was deleted; false only when File.Delete throws, for
        // example while the file is locked.
        bool to_return = true;
        if (File.Exists(dbfn))
        {
            try { File.Delete(dbfn); }
            catch { to_return = false; }
        }
        return to_return;
    }
    #endregion
    #region LoadDbFromFile
    /// <summary>
    /// loads the content of the dbfilename to a RmDb class
    /// </summary>
    /// <param name="dbfn"></param>
    /// <param name="rcDb"></param>
    /// <returns></returns>
    public static bool TryLoadDatabase(string dbfn, out RcDb rcDb)
    {
        DbGeneric dbDesk;
        // Only the connection line is requested, so the desktop line is not parsed and dbDesk is
        // discarded. Exceptions from OpenDatabaseConnection are not caught here and reach the
        // caller.
        LoadDbFromFile(dbfn, true, out rcDb, false, out dbDesk);
        return rcDb != null;
    }
    /// <summary>
    /// loads the content of the dbfilename to a RmDb class
    /// </summary>
    /// <param name="dbfn"></param>
    /// <param name="rcDb"></param>
    /// <returns></returns>
    public static bool TryLoadDatabaseWithDetails(string dbfn, out RcDb rcDb, out DbGeneric dbDesk)
    {
        LoadDbFromFile(dbfn,true, out rcDb, true, out dbDesk);
        // Both parts are required: a file with only one line leaves dbDesk null and returns false
        // even when rcDb was opened.
        return (rcDb != null && dbDesk!=null);
    }

    /// <summary>
    /// The name is expanded with the same pattern as GetDatabaseFilePath; a blank name, a missing
    /// file or whitespace-only content leaves both outputs null.
    /// </summary>
    private static void LoadDbFromFile(string dbfn, bool isRcRequired, out RcDb rcDb, bool isDeskRequired, out DbGeneric dbDesk)
    {
        rcDb = null;
        dbDesk = null;
        if (!String.IsNullOrWhiteSpace(dbfn))
        {
            string fn = String.Format("{0}\\WorkloadModeller9_{1}.wld", Talbenor.WorkloadModeller.Database.DbGeneric.AppDataLocalFolder, dbfn);
            if (File.Exists(fn))
            {
                string allline = File.ReadAllText(fn);
                if (!String.IsNullOrWhiteSpace(allline))
                {
                    // Splitting on Environment.NewLine with RemoveEmptyEntries drops blank lines,
                    // so a blank line between the two JSON lines does not shift their indexes.
                    // Because the text is not all whitespace, at least one entry remains and
                    // lines[0] exists.
                    string[] lines = allline.Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
                                           
                    if (isRcRequired)
                    {
                        rcDb = OpenDatabaseConnection(lines[0]);
                    }
                    // GetUpperBound(0) > 0 means there are at least two entries, so a one-line
                    // file never reaches lines[1].
                    if (isDeskRequired && lines.GetUpperBound(0)>0)
                    {
                        dbDesk = DbGeneric.FromJson(lines[1]);
                    }
                }
            }
        }
    }
    #endregion
    #region OpenNWDB
    /// <summary>
    /// A blank name shows a warning and returns false before the desktop is touched. Otherwise
    /// ShowStatusWindow opens the .wld file in the desktop, and two strings are read back from its
    /// settings at (4, 0): "LocalName" as the connection JSON and DBLINE_RCDATA as the DbGeneric
    /// JSON. A blank connection, or any exception while opening, closes the desktop document with
    /// SwdClose(0) and returns false. True means only that no exception occurred, so rcDb can still
    /// be null after a failed connection check.
    /// </summary>
    public static bool TryOpenDesktopDatabase(Desktop desktop, string dbname, out RcDb rcDb, out DbGeneric dbDesk)
    {
        rcDb = null;
        dbDesk = null;
        if (String.IsNullOrWhiteSpace(dbname))
        {
            ShowMessage(Properties.Resource.strNodataName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
            return false;
        }


        AppHelpers.ShowStatusWindow(desktop, dbname);

        string line1 = desktop.GetStr(4, 0, "LocalName");
        string line2 = desktop.GetStr(4, 0, Globals.DBLINE_RCDATA);
        if (String.IsNullOrWhiteSpace(line1))
        {
            desktop.SwdClose(0);
            ShowMessage(Properties.Resource.strNetworkLoad, MessageBoxButton.OK, MessageBoxImage.Exclamation);
            return false;
        }
        else
        {
            try
            {
                rcDb = OpenDatabaseConnection(line1);
                if (!String.IsNullOrWhiteSpace(line2))
                {
                    // A blank second value leaves dbDesk null without failing the call.
                    dbDesk = DbGeneric.FromJson(line2);
                }
                return true;
            }
            catch (Exception)
            {
                desktop.SwdClose(0);
                return false;
            }
        }
    }
    #endregion
    #region GetHubLayers
    /// <summary>
    /// The desktop joins the values with "," and they are split again here, so a value that itself
    /// contains a comma becomes several items; blank pieces are dropped, so an empty value string
    /// gives an empty list.
    /// </summary>
    public static List<string> ReadCursorItems(Desktop desktop, int overlayId)
    {
        List<string> to_return = new List<string>();
        desktop.OpenOverlayCursor(Globals.WLMODELLEROVRCURTMP, overlayId, "Localname", 0);
        string lays = desktop.GetCursorValues(Globals.WLMODELLEROVRCURTMP, 0, 0, ",", string.Empty);
        desktop.CloseCursor(Globals.WLMODELLEROVRCURTMP);
        foreach (string l in lays.Split(','))
        {
            if(!string.IsNullOrWhiteSpace(l))
                to_return.Add(l);
        }
        return to_return;
    }
    #endregion
    #region GetParameterFileName
    /// <summary>
    /// The argument fills the name slot of the file pattern, so "Depot" gives "&lt;local
    /// folder&gt;\WorkloadModeller9_Depot.wld", the reverse of the trimming in
    /// GetLocalDatabaseNames.
    /// </summary>
    public static string GetDatabaseFilePath(string directory)
    {
        return string.Format(
            "{0}\\WorkloadModeller9_{1}.wld",
            DbGeneric.AppDataLocalFolder,
            directory
        );
    }
    #endregion
    #region CreateInternalHubOverlayNet
    /// <summary>
    /// The new overlay takes its number from the OVRCURSORID setting and becomes the DBSCANLIST
    /// target before any point is made. For each hub name, the first hubData row whose column 0
    /// matches supplies x from column 2 and y from column 3; the point is tagged with the hub name
    /// and committed with UpdateItem. A hub with no matching row gets no point, while a hub listed
    /// twice gets two. The overlay number is returned for later calls.
    /// </summary>
    public static int CreatePointsForItems(Desktop desktop, List<string> hubList, DataTable hubData)
    {
        int ovr = desktop.GetInt(4, 0, Globals.OVRCURSORID);
        desktop.CreateInternalOverlay("New Overlay4333", ovr);
        desktop.SetInt(4, 0, Globals.DBSCANLIST, ovr);
        foreach (string hub in hubList)
        {
            for (int r = 0; r < hubData.Rows.Count; r++)
            {
                if (hubData.Rows[r][0].ToString() == hub)
                {
                    desktop.CreatePoint(
                        Convert.ToDouble(hubData.Rows[r][2]),
                        Convert.ToDouble(hubData.Rows[r][3]), 
                        0, 
                        string.Empty, 
                        0, 
                        1
                    );
                    desktop.SetStr(0, 0, Globals.DBLINE_HUBLAYERNAME, hub);
                    desktop.UpdateItem();
                    // Stopping at the first matching row means duplicate rows for one hub still
                    // add a single point.
                    break;
                }
            }
        }
        return ovr;
    }
    #endregion
    #region ScanNonSnappedHubs
    /// <summary>
    /// Opens a temporary cursor on overlayId over the parameterfile + "_Layers" field, builds a
    /// scan overlay at overlayId + 1 from the database file, and collects the parameterfile values
    /// found there as the snapped set. Every cursor row whose first field is not in that set is
    /// stored through rcDb.InsertUnSnappedPoint and counted, and overlayId is then removed. Any
    /// exception is shown as an error message and returns false, with ctnInsert holding the rows
    /// inserted before it.
    /// </summary>
    public static bool InsertUnsnappedPoints(Desktop desktop, int overlayId, string dbfn, string parameterfile, RcDb rcDb, out int ctnInsert)
    {
        string[] row;
        bool to_return = true;
        ctnInsert = 0;
        try
        {
            desktop.OpenOverlayCursor(Globals.WLMODELLEROVRCURTMP, overlayId, parameterfile + "_Layers", 0);
            desktop.CreateInternalOverlay(desktop.GetStr(5, overlayId, "overlayname") + "New51123", overlayId + 1);
            desktop.SetInt(4, 0, Globals.DBSCANLIST, overlayId + 1);
            // The DBOVERLAYDBSCAN command runs on the temporary cursor with dbfn as the source
            // file, with both merge options off and the destination named after overlay 0.
            desktop.Process(Globals.WLMODELLEROVRCURTMP, String.Format("DBOVERLAYDBSCAN:DWFILE={0}:DESTOVERLAY={1}:MERGEOVERLAYS=N:MERGESIMILARLAYERS=N", dbfn, desktop.GetStr(5, 0, "overlayname")));

            // The HashSet gives constant-time lookups in the row loop below and collapses repeated
            // names.
            HashSet<string> Snapped = new HashSet<string>();
            desktop.OpenOverlayCursor("New_2passHubSnap1", overlayId + 1, parameterfile, 0);
            string hubNames = desktop.GetCursorValues("New_2passHubSnap1", 0, 0, ",", string.Empty);
            desktop.CloseCursor("New_2passHubSnap1");

            foreach (string sName in hubNames.Split(','))
            {
                if (!String.IsNullOrWhiteSpace(sName))
                {
                    Snapped.Add(sName);
                }
            }

            desktop.MoveCursorToBegin(Globals.WLMODELLEROVRCURTMP);
            do
            {
                // Each row's fields are joined by tabs: field 0 is the name checked against the
                // snapped set, and fields 1 and 2 are parsed as x and y with the current culture.
                row = desktop.GetCursorFieldValues(Globals.WLMODELLEROVRCURTMP, "\t", string.Empty).Split('\t');
                if (!Snapped.Contains(row[0]))
                {
                    ctnInsert+=1;
                    rcDb.InsertUnSnappedPoint(row[0], double.Parse(row[1]), double.Parse(row[2]), overlayId);
                }
            }
            while (desktop.MoveCursor(Globals.WLMODELLEROVRCURTMP, 1) == 1);
            desktop.CloseCursor(Globals.WLMODELLEROVRCURTMP);
            desktop.RemoveOverlay(overlayId);
        }
        catch (Exception ex)
        {
            ShowMessage(ex.Message, MessageBoxButton.OK, MessageBoxImage.Error);
            to_return = false;
        }
        return to_return;
    }
    #endregion
    #region CreateCalcProgressTable
    /// <summary>
    /// Splits each routing expression's trips into batches and writes one progress record per
    /// expression, hub layer and batch. CalcMode decides where the trip count comes from:
    /// ANALYSISLINEBYTSKS reads overlay index 2 and SOLUTIONSINGLEANLAYS reads index 1 for every
    /// expression, while SOLUTIONBYANLAYS looks up, for each expression, the first overlay from
    /// index 2 whose name starts with the expression name. Any other mode throws. Expression rows
    /// supply the name in column 0 and the cost id in column 2.
    /// </summary>
    public static void InsertCalcProgressRecords(Desktop desktop, int hubOverlayId, RcDb rcDb)
    {
        int i, j;
        DataTable dataTable = rcDb.GetRoutingExpressions(false);
        int trip_count, iOvrID;
        string calcmode;
        int iCtn;
        int workers;
        List<string> hL = GetHubLayerList(desktop, hubOverlayId, "Localname");

        // A missing CalcMode parameter defaults to ANALYSISLINEBYTSKS.
        calcmode = rcDb.GetParameter("CalcMode", Globals.ANALYSISLINEBYTSKS);
        // iCtn serves both as the overlay index that supplies the trip count and as the last value
        // stored with each record.
        iCtn = 2;
        if (calcmode == Globals.SOLUTIONSINGLEANLAYS)
        {
            iCtn = 1;
        }

        if (calcmode == Globals.ANALYSISLINEBYTSKS || calcmode == Globals.SOLUTIONSINGLEANLAYS)
        {
            trip_count = desktop.GetInt(6, desktop.GetInt(5, iCtn, "overlayid"), "ItemCount");
            // The +1 always adds a worker. With BatchSz 1000, 2500 trips give 3 workers of 833 and
            // the ranges 1–833, 834–1666 and 1667–2500. Exactly 2000 trips also give 3 workers of
            // 666, with the ranges 1–666, 667–1332 and 1333–2000. A BatchSz of 0 throws
            // DivideByZeroException.
            workers = trip_count / Convert.ToInt32(rcDb.GetParameter("BatchSz", "1000")) + 1;
            int DD = trip_count / workers;
            for (i = 0; i < dataTable.Rows.Count; i++)
            {
                int costid = Convert.ToInt32(dataTable.Rows[i][2]);
                foreach (string hl in hL)
                {
                    for (j = 0; j < workers; j++)
                    {
                        int ctR1 = j * DD + 1;
                        int ctR2 = (j + 1) * DD;
                        // The last batch always ends at trip_count and takes up the remainder of
                        // the integer division; with 0 trips the single batch runs from 1 to 0.
                        if (j == workers - 1)
                        {
                            ctR2 = trip_count;
                        }
                        rcDb.InserCalcProgressRecord(costid, hl, ctR1, ctR2, iCtn);
                    }
                }
            }
        }
        else if (calcmode == Globals.SOLUTIONBYANLAYS)
        {
            for (i = 0; i < dataTable.Rows.Count; i++)
            {
                string sCalcName = dataTable.Rows[i][0].ToString();
                int overlayCount = desktop.GetInt(4, 0, Globals.OVRCURSORID);
                iOvrID = -1;
                // The search runs from index 2 up to, but not including, the OVRCURSORID value;
                // when no name matches, iOvrID stays -1 and is used as it is for the item count
                // lookup and for the records.
                for(j = 2; j < overlayCount; j++)
                {
                    if (desktop.GetStr(5, j, "overlayname").StartsWith(sCalcName))
                    {
                        iOvrID = j;
                        break;
                    }
                }
                trip_count = desktop.GetInt(6, desktop.GetInt(5, iOvrID, "overlayid"), "ItemCount");
                // Same batch arithmetic as above, but computed for each expression from that
                // expression's own overlay.
                workers = trip_count / Convert.ToInt32(rcDb.GetParameter("BatchSz", "1000")) + 1;
                int DD = trip_count / workers;
                int costid = Convert.ToInt32(dataTable.Rows[i][2]);
                foreach (string hl in hL)
                {
                    for (j = 0; j < workers; j++)
                    {
                        int ctR1 = j * DD + 1;
                        int ctR2 = (j + 1) * DD;
                        if (j == workers - 1)
                        {
                            ctR2 = trip_count;
                        }
                        rcDb.InserCalcProgressRecord(costid, hl, ctR1, ctR2, iOvrID);
                    }
                }
            }
        }
        else
        {
            throw new Exception("Calc mode error!");
        }
    }
    #endregion
    #region GetHubLayerList
    /// <summary>
    /// Same read as ReadCursorItems, with its own cursor name and a column chosen by the caller;
    /// blank names are dropped.
    /// </summary>
    private static List<string> GetHubLayerList(Desktop desktop, int iOvrID, string column)
    {
        List<string> hubLayerList = new List<string>();

        desktop.OpenOverlayCursor("New_GetLayers", iOvrID, column, 0);
        string hubNames = desktop.GetCursorValues("New_GetLayers", 0, 0, ",", string.Empty);
        desktop.CloseCursor("New_GetLayers");

        foreach (string hName in hubNames.Split(','))
        {
            if (!String.IsNullOrWhiteSpace(hName))
            {
                hubLayerList.Add(hName);
            }
        }
        return hubLayerList;
    }
    #endregion
    #region RemoveTempOvr
    /// <summary>
    /// Scans every item of the temporary overlay into a named list; when there are any, DBSCANLIST
    /// is pointed at the hub overlay, the items are copied and the list is emptied. The temporary
    /// overlay is removed in every case, including when it held nothing.
    /// </summary>
    public static void ClearScannedOverlay(Desktop desktop, int hubOverlayId, int TmpScanList)
    {
        int ctItems = desktop.ScanOverlay("New_BPB34_ovrDBScanTmps", TmpScanList, string.Empty, string.Empty);
        if (ctItems > 0)
        {
            desktop.SetInt(4, 0, Globals.DBSCANLIST, hubOverlayId);
            desktop.CopyListItems("New_BPB34_ovrDBScanTmps");
            desktop.EmptyList("New_BPB34_ovrDBScanTmps");
        }
        desktop.RemoveOverlay(TmpScanList);
    }
    #endregion
    #region ReturnToNetworkDesk
    /// <summary>
    /// Shows a modeless message window centred on the main window, opens the database's .wld file
    /// in the desktop, and closes the window as soon as SwdOpen returns; errors from Close are
    /// ignored.
    /// </summary>
    public static void ShowStatusWindow(Desktop desktop, string dbfn)
    {
        WindowTextBox windowTextBox = new WindowTextBox(String.Empty, String.Format(Properties.Resource.strConvertDBtestNWDesk,dbfn))
        {
            Owner = App.Current.MainWindow,
            WindowStartupLocation = WindowStartupLocation.CenterOwner
        };
        windowTextBox.Show();
        desktop.SwdOpen(GetDatabaseFilePath(dbfn),0);
        try { windowTextBox.Close(); }
        catch { }
    }
    #endregion
    #region CloseNetworkWindow_ProcessId
    /// <summary>
    /// Same pattern as ShowStatusWindow around SwdClose(1), which uses a different argument from
    /// the SwdClose(0) used when opening fails.
    /// </summary>
    public static void ShowClosingWindow(Desktop desktop)
    {
        WindowTextBox windowTextBox = new WindowTextBox(String.Empty, Properties.Resource.strCloseNWStart){Owner = App.Current.MainWindow,WindowStartupLocation = WindowStartupLocation.CenterOwner};
        windowTextBox.Show();
        desktop.SwdClose(1);
        try { windowTextBox.Close(); }
        catch { }
    }
    #endregion
    #region SplitExtent
    /// <summary>
    /// SplitExtent fills all six values through out parameters, so the values passed in are
    /// ignored. Success means it returned 1, the integer form of true. Any exception sets all six
    /// values to -1 and returns false; because the catch covers every Exception, the saved culture
    /// is restored on both paths.
    /// </summary>
    public static bool TrySplitExtent(Desktop desktop, ref double xleft, ref double ybottom, ref double zbottom, ref double xright, ref double ytop, ref double ztop, string extentstring)
    {
        bool to_return = false;
        var currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture;     // the culture used in MM is important for .split method                                                                                          
        System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture;
        try
        {
            to_return = (desktop.SplitExtent(out xleft, out ybottom, out zbottom, out xright, out ytop, out ztop, extentstring) == Convert.ToInt32(true));
        }
        catch (Exception)
        {
            xleft = -1;
            ybottom = -1;
            zbottom = -1;
            xright = -1;
            ytop = -1;
            ztop = -1;
            to_return = false;
        }
        System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture;        // returning the culture
        return to_return;
    }
    #endregion
    #region ZoomExtents
    /// <summary>
    /// The extent of the data overlay is parsed into corners and applied to the view only when it
    /// has positive width or height. A failed split leaves every value at -1, and an all-zero
    /// extent keeps 0; in both cases the comparison is false and the view keeps its current extent,
    /// so the return value of TrySplitExtent is not needed for this check.
    /// </summary>
    public static void ApplyDatasetExtent(Desktop desktop, int ovrDataId)
    {
        double xleft, ybottom, xright, ytop;
        string d = desktop.GetDatasetExtent(desktop.GetInt(5, ovrDataId, "overlayid"));
        xleft = 0;
        ybottom = 0;
        double zbottom1 = 0;
        xright = 0;
        ytop = 0;
        double ztop1 = 0;

        AppHelpers.TrySplitExtent(desktop, ref xleft, ref ybottom, ref zbottom1, ref xright, ref ytop, ref ztop1, d);
        if (xright > xleft || ytop > ybottom)
            desktop.SetViewExtent(xleft, ybottom, zbottom1, xright, ytop, ztop1);
    }
    #endregion
    #region ShowUI

    /// <summary>
    /// Json.NET target for the desktop dialog's reply; ShowMessage reads only its Button string.
    /// </summary>
    private sealed class ButtonResponse
    {
        public string Button { get; set; }
        internal sealed class CheckState
        {
            public bool Checked { get; set; }
        }
    }
    /// <summary>
    /// wrapper for MesgBox.Show to prevent the actual window to fall behin MessageBox
    /// </summary>
    /// <param name="text"></param>
    /// <param name="button"></param>
    /// <param name="image"></param>
    /// <returns></returns>
    public static MessageBoxResult ShowMessage(string text, MessageBoxButton button, MessageBoxImage image)
    {
        // OK is the result whenever the reply names no known button.
        MessageBoxResult to_return = MessageBoxResult.OK;
        Window window = null;
        bool isTopMost = false;
        try
        {
            // The window is looked up under the "MainWindow" application property. If that
            // property is absent or not a Window, the exception is ignored, isTopMost stays false
            // and window stays null.
            window = (Window)Application.Current.Properties["MainWindow"];
            isTopMost = window.Topmost;
        }
        catch { }
        string captionImage = "MMInformation";
        string captionButton = "MMOKCANCEL";
        // For OK, the image picks the title key (asterisk, exclamation or hand) and the button key
        // stays at its MMOKCANCEL default. YesNo and YesNoCancel change only the button key and
        // keep the MMInformation title, and other button sets keep both defaults.
        if (button == MessageBoxButton.OK)
        {
            if (image == MessageBoxImage.Asterisk)
            {
                captionImage = "MMINFOTITLE";
            }
            else if(image == MessageBoxImage.Exclamation)
            {
                captionImage = "MMWARNINGTITLE";
            }
            else if (image == MessageBoxImage.Hand)
            {
                captionImage = "MMFATALTITLE";
            }
        }
        else if (button == MessageBoxButton.YesNo)
        {
            captionButton = "MMYESNO";
        }
        else if (button == MessageBoxButton.YesNoCancel)
        {
            captionButton = "MMYESNOCANCEL";
        }
        // The text is sent inside a comma-separated "PrintLine,text,buttons" command after
        // CAPTIONTOREPLACE is swapped for CAPTIONREPLACEMENT.
        string captionNewLine = text.Replace(Globals.CAPTIONTOREPLACE, Globals.CAPTIONREPLACEMENT);
        try
        {
            if (isTopMost)
                window.Topmost = false;

            Desktop desktop = (Desktop)Application.Current.Properties["GeoMediaDesktop"];
            string objDeserializedOutput = desktop.ShowUI(captionImage, String.Format("PrintLine,{0},{1}", captionNewLine, captionButton));

            if (isTopMost)
                window.Topmost = true;

            // The reply's Button value is upper-cased, so "yes" and "Yes" both map to Yes, and
            // unknown values fall to OK.
            string dialogResult = JsonConvert.DeserializeObject<ButtonResponse>(objDeserializedOutput).Button.ToUpper();                
            switch (dialogResult)
            {
                case "CANCEL":
                    to_return = MessageBoxResult.Cancel;
                    break;
                case "NO":
                    to_return = MessageBoxResult.No;
                    break;
                case "OK":
                    to_return = MessageBoxResult.OK;
                    break;
                case "YES":
                    to_return = MessageBoxResult.Yes;
                    break;
                default:
                    to_return = MessageBoxResult.OK;
                    break;
            }
        }
        catch(Exception)
        {
            // Any failure, such as no desktop object in the application properties or an
            // unreadable reply, falls back to a standard message box that shows the original,
            // unreplaced text with the strPlatformMissing caption.
            to_return = MessageBox.Show(text, Properties.Resource.strPlatformMissing, button, image);
        }

        if (window != null)
        {
            // The main window is activated on both paths so that focus returns to it after the
            // dialog.
            window.Activate();
        }
        return to_return;
    }
    #endregion
}
#endregion
