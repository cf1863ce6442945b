/*
 * Works out how many units of each record type the allocation entries can take, and builds the
 * filter strings, tables and counts that come from the items of a drawing layer. The methods share
 * static state: Entries (allocation entries, each with parallel per-slot arrays RowIndexes for the
 * type and ColumnIndexes for the capacity, plus StartRow as a group limit where -1 means none and
 * EndRow as a working counter), Records (incidents), LastSlot, SlotCount, SavedSlots, desktop,
 * LayerId, FieldName and ReportId. Layer readers follow one pattern: build a named list from an
 * overlay, load its schema, open a cursor with a column list, split each row's joined values, and
 * look up any unnamed item by its nearest node. Slot values are saved, cleared or restored per
 * layer index before being redrawn.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Text;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;

internal static partial class AppUtilities
{
    /// <summary>
    /// The list is cleared first, so repeated calls replace its contents rather than add to them.
    /// ReadIds with -1 gathers ids from all three queries, already free of duplicates, and each is
    /// stored as a string. The result is the count after conversion: for example, id 7 from query 0
    /// and id 12 from both queries 1 and 2 give "7" and "12", and the method returns 2.
    /// </summary>
    private static int LoadIdStrings(string FROM_TO, ref ArrayList LinkIDs)
    {
        // converts link ids from ints to strings and returns number of them
        LinkIDs.Clear();
        foreach (int LinkID in ReadIds(FROM_TO, -1))
        {
            LinkIDs.Add(LinkID.ToString());
        }
        return LinkIDs.Count;
    }

    /// <summary>
    /// Matches are collected first and removed in a second pass, because removing items from an
    /// ArrayList while a foreach runs over it throws InvalidOperationException. Each string is
    /// converted back to int for the status lookup, so every item must be numeric text. Remove
    /// deletes only the first equal string, which is enough when the list came from LoadIdStrings,
    /// because that list holds no duplicates.
    /// </summary>
    private static void RemovePairedIds(ArrayList LinkIDs)
    {
        // removes link ids whose resource status is 2
        ArrayList LinkIDsToRemove = new ArrayList();
        foreach (string LinkID in LinkIDs)
        {
            if (GetResourceStatus(Records, Convert.ToInt32(LinkID)) == 2)
            {
                LinkIDsToRemove.Add(LinkID);
            }
        }
        foreach (string LinkID in LinkIDsToRemove)
        {
            LinkIDs.Remove(LinkID);
        }
    }

    /// <summary>
    /// With -1, query types 0, 1 and 2 run in that order into the same list, so the duplicate check
    /// in FetchIds applies across all three and the ids keep their first-seen order. Any other
    /// value goes straight to FetchIds. A value outside 0 to 2 there shows an alert and returns an
    /// empty list.
    /// </summary>
    private static List<int> ReadIds(string FROM_TO, int Type)
    {
        // gets link ids for every query type (when type = -1) or for the given one
        List<int> OutInt = new List<int>();
        if (Type == -1)
        {
            for (int i = 0; i <= 2; i++)
            {
                FetchIds(FROM_TO, ref OutInt, i);
            }
        }
        else
        {
            FetchIds(FROM_TO, ref OutInt, Type);
        }
        return OutInt;
    }

    /// <summary>
    /// Appends to the caller's list rather than replacing it, which lets ReadIds combine several
    /// queries. FROM_TO is passed unchanged to every query. An unknown type shows an alert and
    /// leaves the list untouched.
    /// </summary>
    private static void FetchIds(string FROM_TO, ref List<int> OutInt, int Type)
    {
        // gets the link ids for a query and adds to the list
        DataTable Query;
        switch (Type)
        {
            case 0:
                Query = ModellerUtilities.Database.GetData(Select.List_RD_LK_and_RD_NT_IDs, FROM_TO);
                break;
            case 1:
                Query = ModellerUtilities.Database.GetData(Select.List_RD_LK_From_Nds, FROM_TO);
                break;
            case 2:
                Query = ModellerUtilities.Database.GetData(Select.List_RD_LK_To_Nds, FROM_TO);
                break;
            default:
                ShowAlert(EmbeddedStringLoader.GetString(942298925), MessageBoxIcon.Hand);
                return;
        }

        // A null table adds nothing and raises no error.
        if (Query != null)
        {
            // Only the first column of each row is used, converted to int. Ids already in the list
            // are skipped. The Contains check is a linear scan, so the cost grows with the square
            // of the row count.
            for (int i = 0, loopTo = Query.Rows.Count - 1; i <= loopTo; i++)
            {
                int LinkID = Convert.ToInt32(Query.Rows[i][0]);
                if (!OutInt.Contains(LinkID))
                {
                    OutInt.Add(LinkID);
                }
            }
        }
    }

    /// <summary>
    /// Only the first slot of the entry whose type equals QueryType decides the result; later slots
    /// of the same type are never looked at. A zero capacity rejects the slot at once. Otherwise
    /// one more unit must still fit: with capacity 3 and 2 units counted, 2 + 1 &lt;= 3 passes, but
    /// with 3 counted it fails. After that, StartRow acts as a group limit: -1 means no limit, and
    /// any other value requires the type-0 count for this caption to be below it. An entry with no
    /// slot of this type returns false.
    /// </summary>
    private static bool IsSlotAvailable(Allocation Settings, int QueryType)
    {
        for (int i = 0, loopTo = LastSlot; i <= loopTo; i++)
        {
            if (Settings.RowIndexes[i] == QueryType)
            {
                if (Settings.ColumnIndexes[i] == 0)
                {
                    return false;
                }
                if (CountUnitsInState(Records, Settings.Caption, QueryType, false) + 1 <= Settings.ColumnIndexes[i])
                {
                    if (Settings.StartRow == -1)
                    {
                        // no limit
                        return true;
                    }
                    if (CountUnitsInState(Records, Settings.Caption, 0, false) < Settings.StartRow)
                    {
                        // group limit applies
                        return true;
                    }
                    return false;
                }
                return false;
            }
        }
        return false;
    }

    /// <summary>
    /// Counts slots, not entries, so an entry with two slots of the type adds 2. A slot counts when
    /// its capacity is positive and the entry's group limit is either -1 or not yet reached. The
    /// units already using the slot's own type are not checked here, unlike in IsSlotAvailable.
    /// </summary>
    private static int CountAvailable(int Type)
    {
        // get number of allocation slots of a type that still have room
        int Cnt = 0;
        foreach (Allocation Settings in Entries)
        {
            for (int i = 0, loopTo = LastSlot; i <= loopTo; i++)
            {
                if (Settings.RowIndexes[i] == Type)
                {
                    if (Settings.ColumnIndexes[i] > 0)
                    {
                        if (Settings.StartRow == -1)
                        {
                            // no limit
                            Cnt++;
                        }
                        else if (CountUnitsInState(Records, Settings.Caption, 0, false) < Settings.StartRow)
                        {
                            // needs to be less than limit still
                            Cnt++;
                        }
                    }
                }
            }
        }

        return Cnt;
    }

    /// <summary>
    /// Uses the first entry whose caption matches LoName in the current culture, ignoring case,
    /// kana type and width, with null on either side treated as empty. On a match, Amount, Weight
    /// and Score are copied into the three ref arguments and true is returned. With no match, those
    /// arguments keep whatever the caller passed in.
    /// </summary>
    private static bool TryGetPosition(string LoName, ref double MaxR, ref double MaxT, ref double POSN)
    {
        foreach (Allocation Settings1 in Entries)
        {
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(Settings1.Caption ?? string.Empty, LoName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                MaxR = Settings1.Amount;
                MaxT = Settings1.Weight;
                POSN = Settings1.Score;
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// Uses the same caption match as TryGetPosition and returns the group limit of the first
    /// matching entry. When no entry matches it returns 0, which differs from the -1 that the slot
    /// checks treat as "no limit".
    /// </summary>
    private static int GetLimit(string LoName)
    {
        foreach (Allocation Settings in Entries)
        {
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(Settings.Caption ?? string.Empty, LoName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                return Settings.StartRow;
            }
        }
        return 0;
    }

    private static string FindNameById(List<Incident> AickSettingInfo, int QueryType)
    {
        // gets the text describing the record
        foreach (Incident Settings in AickSettingInfo)
        {
            if (Convert.ToDouble(Settings.Name) == QueryType)
            {
                return Settings.Description;
            }
        }

        return string.Empty;
    }

    /// <summary>
    /// Both counters are reset here, so whatever values the caller passes in are ignored. A record
    /// counts as blank when its Description is null or empty. For example, three records with this
    /// Id whose descriptions are "A", "" and null give RecordCount 3 and BlankCount 2.
    /// </summary>
    private static void CountByStatus(int SettingNumber, ref int RecordCount, ref int BlankCount)
    {
        // get count of number of records and number where the description is empty
        RecordCount = 0;
        BlankCount = 0;
        foreach (Incident Settings in Records)
        {
            if (Settings.Id == SettingNumber)
            {
                RecordCount += 1;
                if (string.IsNullOrEmpty(Settings.Description))
                {
                    BlankCount += 1;
                }
            }
        }
    }

    /// <summary>
    /// Reads one integer property for each layer index from 0 to SlotCount - 1 of object kind 5
    /// into SavedSlots. SavedSlots must have at least SlotCount places. RestoreSlotValues writes
    /// back this same property, so this method must run first for the restore to return the earlier
    /// values.
    /// </summary>
    private static void SaveSlotValues()
    {
        for (int i = 0, loopTo = SlotCount - 1; i <= loopTo; i++)
        {
            SavedSlots[i] = DesktopBridge.SafeGetInt(desktop, 5, i, EmbeddedStringLoader.GetString(942358187));
        }
    }

    /// <summary>
    /// Each write has its own try block, so a failing index is skipped and the remaining indexes
    /// are still restored. The view is redrawn once, after every write.
    /// </summary>
    private static void RestoreSlotValues()
    {
        for (int i = 0, loopTo = SlotCount - 1; i <= loopTo; i++)
        {
            try
            {
                DesktopBridge.SafeSetInt(desktop, 5, i, EmbeddedStringLoader.GetString(942358187), SavedSlots[i]);
            }
            catch
            {
            }
        }

        DesktopBridge.RedrawView(desktop, 1);
    }

    /// <summary>
    /// Sets the same per-layer property to 0 for every index and then redraws once. This is unlike
    /// SetSlotValue, which redraws after each single write.
    /// </summary>
    private static void ClearSlotValues()
    {
        for (int i = 0, loopTo = SlotCount - 1; i <= loopTo; i++)
        {
            DesktopBridge.SafeSetInt(desktop, 5, i, EmbeddedStringLoader.GetString(942358187), 0);
        }

        DesktopBridge.RedrawView(desktop, 1);
    }

    /// <summary>
    /// Writes one layer's value and redraws at once, so calling this in a loop redraws once per
    /// call.
    /// </summary>
    private static void SetSlotValue(int LayerIndex, int Value)
    {
        DesktopBridge.SafeSetInt(desktop, 5, LayerIndex, EmbeddedStringLoader.GetString(942358187), Value);
        DesktopBridge.RedrawView(desktop, 1);
    }

    /// <summary>
    /// A layer is considered only when a second per-layer property equals 1. Its overlay is then
    /// scanned into a named list, and that list is cleared right away so the next scan starts
    /// empty. The first index whose scan finds at least one item is returned.
    /// </summary>
    private static int FindFirstActiveSlot()
    {
        // returns the index of the first active layer that yields items, or -1 if none
        for (int i = 0, loopTo = SlotCount - 1; i <= loopTo; i++)
        {
            if (DesktopBridge.SafeGetInt(desktop, 5, i, EmbeddedStringLoader.GetString(942358144)) == 1)
            {
                long Found = DesktopBridge.ScanOverlay(desktop, EmbeddedStringLoader.GetString(942303458), i, EmbeddedStringLoader.GetString(942294451), string.Empty);
                DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942303458));
                if (Found > 0)
                {
                    return i;
                }
            }
        }
        return -1;
    }

    /// <summary>
    /// Type must be numeric text, because Convert.ToInt32 throws on anything else. i counts the
    /// terms written so far, and the separator goes before every term except the first.
    /// </summary>
    private static string BuildFilterClause(string FROM_TO, string Type)
    {
        StringBuilder Selection;
        int i;
        int v = Convert.ToInt32(Type);
        // creates the filter string selecting every slot of this type that has capacity
        i = 0;
        Selection = new StringBuilder();
        foreach (Allocation Settings1 in Entries)
        {
            for (int j = 0, loopTo = LastSlot; j <= loopTo; j++)
            {
                // Each slot of the type with positive capacity adds a term of the form
                // FROM_TO="Caption". A caption whose entry has two such slots therefore appears
                // twice. For example, entries A and B each with one matching slot give
                // FROM_TO="A", then the separator, then FROM_TO="B".
                if (Settings1.RowIndexes[j] == v && Settings1.ColumnIndexes[j] > 0)
                {
                    i += 1;
                    if (i > 1)
                    {
                        Selection.Append(EmbeddedStringLoader.GetString(942303473));
                    }
                    Selection.Append(FROM_TO);
                    Selection.Append('=');
                    Selection.Append('\"');
                    Selection.Append(Settings1.Caption);
                    Selection.Append('\"');
                }
            }
        }
        // add the records of this type that have a description and are not included yet
        string Query = Selection.ToString();
        foreach (Incident Settings in Records)
        {
            // The single & evaluates both sides, so the description check runs even when the Id
            // does not match. Only records of this type that have a non-empty description are
            // added.
            if (Settings.Id == v & !string.IsNullOrEmpty(Settings.Description))
            {
                string Desc = FROM_TO + EmbeddedStringLoader.GetString(942303364) + Settings.Description + EmbeddedStringLoader.GetString(942353123);
                // The test is an ordinal, case-insensitive substring search, so a term differing
                // only in case from one already present is not added.
                if (Query.IndexOf(Desc, StringComparison.OrdinalIgnoreCase) == -1)
                {
                    // When the entry pass wrote nothing, i is still 0, so the first record term
                    // gets no leading separator.
                    if (i > 0)
                    {
                        Selection.Append(EmbeddedStringLoader.GetString(942303473));
                    }
                    Selection.Append(Desc);
                    i++;
                }
            }
        }

        return Selection.ToString();
    }

    /// <summary>
    /// Builds a table of 13 typed columns. MinimumCapacity 200 reserves room for that many rows
    /// ahead of time. RecordCounter receives the number of items in the layer's list, and
    /// RecordUpdated the number of rows whose name had to be looked up. The returned DataSet holds
    /// just this one table, which is empty when the layer has no items.
    /// </summary>
    private static DataSet LoadWorkloadTable(int CurrentDrawingLayerIndex, ref int RecordCounter, ref int RecordUpdated)
    {
        // loads the items of the layer into a local table
        DataSet Retval = new DataSet();
        DataTable Vehicles = new DataTable(EmbeddedStringLoader.GetString(942303373));
        Vehicles.MinimumCapacity = 200;
        Vehicles.Columns.Add(EmbeddedStringLoader.GetString(942299716), typeof(long));
        Vehicles.Columns.Add(EmbeddedStringLoader.GetString(942372116), typeof(double));
        Vehicles.Columns.Add(EmbeddedStringLoader.GetString(942393474), typeof(double));
        Vehicles.Columns.Add(EmbeddedStringLoader.GetString(942372217), typeof(double));
        Vehicles.Columns.Add(EmbeddedStringLoader.GetString(942393490), typeof(double));
        Vehicles.Columns.Add(EmbeddedStringLoader.GetString(942393505), typeof(string));
        Vehicles.Columns.Add(EmbeddedStringLoader.GetString(942299700), typeof(double));
        Vehicles.Columns.Add(EmbeddedStringLoader.GetString(942361698), typeof(double));
        Vehicles.Columns.Add(EmbeddedStringLoader.GetString(942298822), typeof(double));
        Vehicles.Columns.Add(EmbeddedStringLoader.GetString(942363009), typeof(long));
        Vehicles.Columns.Add(EmbeddedStringLoader.GetString(942374433), typeof(string));
        Vehicles.Columns.Add(EmbeddedStringLoader.GetString(942366120), typeof(int));
        Vehicles.Columns.Add(EmbeddedStringLoader.GetString(942372569), typeof(string));

        // The named list is refilled from the layer, and its size sets how many cursor rows the
        // loop below reads.
        DesktopBridge.CreateListFromOverlay(desktop, CurrentDrawingLayerIndex, EmbeddedStringLoader.GetString(942385455));
        RecordCounter = DesktopBridge.GetListSize(desktop, EmbeddedStringLoader.GetString(942385455));

        RecordUpdated = 0;
        if (RecordCounter > 0)
        {
            // The layer schema is loaded before the cursor opens, so that the column list can be
            // read through that schema.
            DesktopBridge.GetOverlaySchema(desktop, CurrentDrawingLayerIndex, EmbeddedStringLoader.GetString(942297862));
            DesktopBridge.LoadSchema(desktop, EmbeddedStringLoader.GetString(942297862));

            string Expression = DesktopBridge.SafeGetString(desktop, 12, ReportId, EmbeddedStringLoader.GetString(942351416));
            string ColumnList;
            // The column list wraps the report expression in one of two prefixes. Which one is
            // used depends on whether the database type matches a given name, compared ignoring
            // case, kana type and width.
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(ModellerUtilities.Database.DatabaseType, EmbeddedStringLoader.GetString(942352577), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                ColumnList = EmbeddedStringLoader.GetString(942303387) + Expression + EmbeddedStringLoader.GetString(942303321);
            }
            else
            {
                ColumnList = EmbeddedStringLoader.GetString(942303286) + Expression + EmbeddedStringLoader.GetString(942303321);
            }
            DesktopBridge.OpenListCursor(desktop, EmbeddedStringLoader.GetString(942303733), EmbeddedStringLoader.GetString(942385455), ColumnList);
            for (int i = 0, loopTo = RecordCounter - 1; i <= loopTo; i++)
            {
                // Each row comes back as one string joined by a separator, with a marker string
                // given for a third argument. The string is split on each character of that same
                // separator. Indexes 0 to 11 are used, so fewer parts throw
                // IndexOutOfRangeException.
                string[] StringOut = DesktopBridge.GetCursorFieldValues(desktop, EmbeddedStringLoader.GetString(942303733), EmbeddedStringLoader.GetString(942362956), EmbeddedStringLoader.GetString(942345695)).Split(EmbeddedStringLoader.GetString(942362956).ToCharArray());
                // Positions are parsed with the current culture's number format.
                double PosX = Convert.ToDouble(StringOut[6]);
                double PosY = Convert.ToDouble(StringOut[7]);
                DataRow NewRow = Vehicles.NewRow();
                NewRow[EmbeddedStringLoader.GetString(942299716)] = Convert.ToInt32(StringOut[0]);
                // Four values pass through ParseCompactDateTime and are stored in double columns.
                NewRow[EmbeddedStringLoader.GetString(942372116)] = ModellerUtilities.ParseCompactDateTime(StringOut[1]);
                NewRow[EmbeddedStringLoader.GetString(942393474)] = ModellerUtilities.ParseCompactDateTime(StringOut[2]);
                NewRow[EmbeddedStringLoader.GetString(942372217)] = ModellerUtilities.ParseCompactDateTime(StringOut[3]);
                NewRow[EmbeddedStringLoader.GetString(942393490)] = ModellerUtilities.ParseCompactDateTime(StringOut[4]);
                NewRow[EmbeddedStringLoader.GetString(942299700)] = PosX;
                NewRow[EmbeddedStringLoader.GetString(942361698)] = PosY;
                // This column is set to -1 on every row rather than being read from the cursor.
                NewRow[EmbeddedStringLoader.GetString(942298822)] = -1;
                NewRow[EmbeddedStringLoader.GetString(942363009)] = Convert.ToInt32(StringOut[8]);
                NewRow[EmbeddedStringLoader.GetString(942374433)] = StringOut[9];
                NewRow[EmbeddedStringLoader.GetString(942366120)] = Convert.ToInt32(StringOut[10]);

                // Part 11 is stored only when it differs from the marker; otherwise that column
                // stays DBNull.
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(StringOut[11], EmbeddedStringLoader.GetString(942345695), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                {
                    NewRow[EmbeddedStringLoader.GetString(942372569)] = StringOut[11];
                }

                // When the name part equals the marker, the item is given the name of the nearest
                // node on LayerId, not on the layer being read, and the row is counted in
                // RecordUpdated.
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(StringOut[5], EmbeddedStringLoader.GetString(942345695), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    RecordUpdated = RecordUpdated + 1;
                    SelectNearestNode(LayerId, PosX, PosY);
                    string NodeName = DesktopBridge.SafeEvaluateString(desktop, 0, 0, FieldName);
                    NewRow[EmbeddedStringLoader.GetString(942393505)] = NodeName;
                }
                else
                {
                    NewRow[EmbeddedStringLoader.GetString(942393505)] = StringOut[5];
                }

                Vehicles.Rows.Add(NewRow);
                // The cursor advances one row per loop pass, so the loop runs exactly
                // RecordCounter times.
                DesktopBridge.MoveCursor(desktop, EmbeddedStringLoader.GetString(942303733), 1);
            }
        }

        // The cursor is closed and the list cleared even when the list was empty, so no named list
        // carries over to the next reader.
        DesktopBridge.CloseCursor(desktop, EmbeddedStringLoader.GetString(942303733));
        DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942385455));
        Retval.Tables.Add(Vehicles);
        return Retval;
    }

    /// <summary>
    /// Scans the layer into a named list and measures from the point to two float properties of
    /// each item. Strict less-than means that on a tie the lower index is kept. Because the start
    /// value is 9.99999999e+08, items at or beyond that distance are never chosen. The winner is
    /// opened again at the end, and callers read FieldName with arguments 0, 0 right after this
    /// call, so that item is the one they name. With no item found, nothing is opened.
    /// </summary>
    private static void SelectNearestNode(int CurrentDrawingLayerIndex, double dX, double dY)
    {
        // selects the item of the layer whose position is closest to the given point
        DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942303622));
        double DIST = 9.99999999e+08;
        int UseFirst = -1;
        int i = DesktopBridge.ScanOverlay(desktop, EmbeddedStringLoader.GetString(942303622), CurrentDrawingLayerIndex, EmbeddedStringLoader.GetString(942294371), string.Empty);
        if (i != 0)
        {
            for (int NodeIndex = 0, loopTo = i - 1; NodeIndex <= loopTo; NodeIndex++)
            {
                DesktopBridge.OpenList(desktop, EmbeddedStringLoader.GetString(942303622), NodeIndex);
                double BB_X2 = DesktopBridge.SafeGetFloat(desktop, 0, 0, EmbeddedStringLoader.GetString(942357054));
                double BB_Y2 = DesktopBridge.SafeGetFloat(desktop, 0, 0, EmbeddedStringLoader.GetString(942357441));
                double D = ModellerUtilities.Distance2D(dX, dY, BB_X2, BB_Y2);
                if (D < DIST)
                {
                    DIST = D;
                    UseFirst = NodeIndex;
                }
            }
        }
        if (UseFirst != -1)
        {
            DesktopBridge.OpenList(desktop, EmbeddedStringLoader.GetString(942303622), UseFirst);
        }
        DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942303622));
    }

    /// <summary>
    /// Builds one line: Prefix, a separator, Number, another text, and then a type-specific part.
    /// Type 1 appends Total, a text, Count, a space, the record code and a closing text. Type 2
    /// appends a text, the code, a text, Count and a closing text; Total is not used. Any other
    /// type shows an error and adds nothing to Messages.
    /// </summary>
    private static void AppendMessage(ArrayList Messages, string Prefix, int Number, int MessageType, int Id, int Count, int Total)
    {
        StringBuilder Message = new StringBuilder();
        Message.Append(Prefix);
        Message.Append(EmbeddedStringLoader.GetString(942303627));
        Message.Append(Number.ToString());
        Message.Append(EmbeddedStringLoader.GetString(942363500));
        switch (MessageType)
        {
            case 1:
                Message.Append(Total.ToString());
                Message.Append(EmbeddedStringLoader.GetString(942303641));
                Message.Append(Count.ToString());
                Message.Append(' ');
                Message.Append(GetNameById(Id));
                Message.Append(EmbeddedStringLoader.GetString(942303660));
                break;
            case 2:
                Message.Append(EmbeddedStringLoader.GetString(942303605));
                Message.Append(GetNameById(Id));
                Message.Append(EmbeddedStringLoader.GetString(942303509));
                Message.Append(Count.ToString());
                Message.Append(EmbeddedStringLoader.GetString(942303533));
                break;
            default:
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942303549), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
        }
        Messages.Add(Message.ToString());
    }

    /// <summary>
    /// Returns the Code of the first record with this Id. When no record matches, a fixed loaded
    /// text is returned.
    /// </summary>
    private static string GetNameById(int Id)
    {
        foreach (Incident Settings in Records)
        {
            if (Settings.Id == Id)
            {
                return Settings.Code;
            }
        }
        return EmbeddedStringLoader.GetString(942303965);
    }

    /// <summary>
    /// Returns true at once when AllLocationsKnown says so. Otherwise it compares, for each type,
    /// the records that need it with the total slot capacity for it. When no type is short it
    /// returns true. When a type is short, in export mode 0 the user answers a Yes/No question and
    /// only Yes returns true; in other modes the report is written to the log and true is returned.
    /// </summary>
    private static bool CheckCapacity()
    {
        // compares the number of records of each type with the slots available for it
        // and asks whether to go on when there are more records than slots
        if (AllLocationsKnown())
        {
            return true;
        }

        // Types, Available and Required share one index. Slot types fill it first, and record
        // types with no slot are appended after them with Available left at 0. The arrays hold
        // one place for every slot of every entry and for every record.
        int Size = (LastSlot + 1) * Entries.Count;
        // Each slot and each record can add at most one new type, so this size is an upper bound
        // on the number of distinct types and Last can never run past the arrays.
        foreach (Incident Record in Records)
        {
            Size++;
        }
        int[] Types = new int[Size];
        int[] Available = new int[Size];
        int[] Required = new int[Size];
        int Last = -1;
        bool OverCapacity = false;

        foreach (Allocation Settings in Entries)
        {
            for (int i = 0, loopTo = LastSlot; i <= loopTo; i++)
            {
                // Only slot types above 0 count. The capacities of all slots of one type are
                // summed across all entries. For example, entry A with type 2 capacity 3, and
                // entry B with type 2 capacity 1 and type 5 capacity 2, give Types [2, 5] and
                // Available [4, 2].
                if (Settings.RowIndexes[i] > 0)
                {
                    bool Found = false;
                    for (int j = 0, loopTo2 = Last; j <= loopTo2; j++)
                    {
                        if (Settings.RowIndexes[i] == Types[j])
                        {
                            Available[j] = Available[j] + Settings.ColumnIndexes[i];
                            Found = true;
                        }
                    }
                    if (!Found)
                    {
                        Last++;
                        Types[Last] = Settings.RowIndexes[i];
                        Available[Last] = Settings.ColumnIndexes[i];
                    }
                }
            }
        }

        // Records with Id 0 or below are ignored. A type with no slot is appended with Available
        // 0. Continuing the example, three type-2 records, four type-5 records and one type-7
        // record give Required [3, 4, 1] with Types [2, 5, 7]. Types 5 (4 > 2) and 7 (1 > 0) are
        // then short.
        foreach (Incident Record in Records)
        {
            if (Record.Id > 0)
            {
                bool Found = false;
                for (int j = 0, loopTo = Last; j <= loopTo; j++)
                {
                    if (Types[j] == Record.Id)
                    {
                        Required[j]++;
                        Found = true;
                    }
                }
                if (!Found)
                {
                    Last++;
                    Types[Last] = Record.Id;
                    Required[Last] = 1;
                }
            }
        }

        for (int j = 0, loopTo = Last; j <= loopTo; j++)
        {
            if (Required[j] > Available[j])
            {
                OverCapacity = true;
            }
        }

        if (!OverCapacity)
        {
            return true;
        }

        StringBuilder Message = new StringBuilder(EmbeddedStringLoader.GetString(942303997));
        Message.Append('\n');
        Message.Append('\n');
        // Only short types are listed. The wording switches between singular and plural texts when
        // a count is exactly 1.
        for (int j = 0, loopTo = Last; j <= loopTo; j++)
        {
            if (Required[j] > Available[j])
            {
                double Unused = 0d;
                bool Flag = false;
                string Description = string.Empty;
                if (Required[j] == 1)
                {
                    Message.Append(EmbeddedStringLoader.GetString(942303819));
                }
                else
                {
                    Message.Append(EmbeddedStringLoader.GetString(942303835));
                }
                Message.Append(Required[j].ToString());
                Message.Append(' ');
                // The description comes from the type number as text. Unused receives both numeric
                // outputs and is then discarded.
                ModellerUtilities.LoadSingleRecordSettings(Types[j].ToString(), ref Description, ref Unused, ref Flag, ref Unused);
                Message.Append(Description);
                if (Required[j] == 1)
                {
                    Message.Append(EmbeddedStringLoader.GetString(942303860));
                }
                else
                {
                    Message.Append(EmbeddedStringLoader.GetString(942303748));
                }
                Message.Append(EmbeddedStringLoader.GetString(942303765));
                Message.Append(Available[j].ToString());
                if (Available[j] == 1)
                {
                    Message.Append(EmbeddedStringLoader.GetString(942303776));
                }
                else
                {
                    Message.Append(EmbeddedStringLoader.GetString(942303807));
                }
                Message.Append('\n');
            }
        }
        Message.Append('\n');
        Message.Append(EmbeddedStringLoader.GetString(942300575));

        // Only mode 0 asks the user. Every other mode logs the report and goes on as if Yes had
        // been chosen.
        if ((int)ModellerUtilities.ExportMode == 0)
        {
            return ModellerUtilities.ShowMessage(Message.ToString(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
        }
        ModellerUtilities.WriteLogRaw(Message.ToString());
        ModellerUtilities.WriteLogRaw(EmbeddedStringLoader.GetString(942300606));
        return true;
    }

    /// <summary>
    /// Sets EndRow, used here as a per-entry item counter, back to 0 for every entry. Each element
    /// is copied out, changed and written back to Entries[i], which is what makes the change reach
    /// the list when Allocation is a value type.
    /// </summary>
    private static void ResetCounters()
    {
        for (int i = 0, loopTo = Entries.Count - 1; i <= loopTo; i++)
        {
            Allocation Settings = Entries[i];
            Settings.EndRow = 0;
            Entries[i] = Settings;
        }
    }

    /// <summary>
    /// Adds 1 to EndRow of the first entry whose caption matches, ignoring case, kana type and
    /// width, and then stops. A name that matches no entry is not counted anywhere.
    /// </summary>
    private static void IncrementCount(string LoName)
    {
        for (int i = 0, loopTo = Entries.Count - 1; i <= loopTo; i++)
        {
            Allocation Settings = Entries[i];
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(Settings.Caption ?? string.Empty, LoName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                Settings.EndRow = Settings.EndRow + 1;
                Entries[i] = Settings;
                return;
            }
        }
    }

    /// <summary>
    /// Counts how many entries have at least one item of the layer. It first resets every entry's
    /// counter, then adds one per item to the entry named by that item. An empty layer returns 0
    /// before any cursor is opened.
    /// </summary>
    private static int CountSelected(int CurrentDrawingLayerIndex)
    {
        // counts the entries that at least one item of the layer belongs to
        ResetCounters();
        // The named list is cleared before it is rebuilt, so items left over from an earlier use
        // do not get counted.
        DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942385455));
        DesktopBridge.CreateListFromOverlay(desktop, CurrentDrawingLayerIndex, EmbeddedStringLoader.GetString(942385455));
        int RecordCounter = DesktopBridge.GetListSize(desktop, EmbeddedStringLoader.GetString(942385455));
        if (RecordCounter > 0)
        {
            DesktopBridge.GetOverlaySchema(desktop, CurrentDrawingLayerIndex, EmbeddedStringLoader.GetString(942297862));
            DesktopBridge.LoadSchema(desktop, EmbeddedStringLoader.GetString(942297862));
            string ColumnList = DesktopBridge.SafeGetString(desktop, 12, ReportId, EmbeddedStringLoader.GetString(942351416)) + EmbeddedStringLoader.GetString(942304215);
            DesktopBridge.OpenListCursor(desktop, EmbeddedStringLoader.GetString(942303733), EmbeddedStringLoader.GetString(942385455), ColumnList);
            for (int i = 0, loopTo = RecordCounter - 1; i <= loopTo; i++)
            {
                string[] StringOut = DesktopBridge.GetCursorFieldValues(desktop, EmbeddedStringLoader.GetString(942303733), EmbeddedStringLoader.GetString(942362956), EmbeddedStringLoader.GetString(942345695)).Split(EmbeddedStringLoader.GetString(942362956).ToCharArray());
                string NodeName = StringOut[0];
                // Part 0 is the name and parts 1 and 2 are the position. When the name equals the
                // marker, the point is first snapped within 1e+06. Only when that finds nothing is
                // the nearest node on LayerId selected. In both cases the name is then read from
                // FieldName.
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(NodeName, EmbeddedStringLoader.GetString(942345695), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    double PosX = Convert.ToDouble(StringOut[1]);
                    double PosY = Convert.ToDouble(StringOut[2]);
                    if (string.IsNullOrEmpty(DesktopBridge.GetSnappedPoint(desktop, PosX, PosY, 1e+06, false, EmbeddedStringLoader.GetString(942384402), string.Empty, string.Empty)))
                    {
                        SelectNearestNode(LayerId, PosX, PosY);
                    }
                    NodeName = DesktopBridge.SafeGetString(desktop, 0, 0, FieldName);
                }
                // Items whose name still equals the marker after the lookup are passed on as they
                // are, and count only if some entry has that caption.
                IncrementCount(NodeName);
                DesktopBridge.MoveCursor(desktop, EmbeddedStringLoader.GetString(942303733), 1);
            }
        }
        else
        {
            return 0;
        }

        DesktopBridge.CloseCursor(desktop, EmbeddedStringLoader.GetString(942303733));
        DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942385455));
        int Cnt = 0;
        foreach (Allocation Settings in Entries)
        {
            if (Settings.EndRow > 0)
            {
                Cnt++;
            }
        }
        return Cnt;
    }

    /// <summary>
    /// Returns a one-column table holding one row per item, with duplicates kept so BuildCountTable
    /// can count them. Unnamed items are named by the same snap-then-nearest lookup as in
    /// CountSelected. An item still equal to the marker gets no row and shows one message for each
    /// such item.
    /// </summary>
    private static DataTable LoadNameTable(int CurrentDrawingLayerIndex)
    {
        // loads the name of each item of the layer into a table
        DataTable Names = new DataTable(EmbeddedStringLoader.GetString(942366260));
        Names.Columns.Add(EmbeddedStringLoader.GetString(942304224), typeof(string));
        DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942385455));
        DesktopBridge.CreateListFromOverlay(desktop, CurrentDrawingLayerIndex, EmbeddedStringLoader.GetString(942385455));
        int RecordCounter = DesktopBridge.GetListSize(desktop, EmbeddedStringLoader.GetString(942385455));
        if (RecordCounter > 0)
        {
            DesktopBridge.GetOverlaySchema(desktop, CurrentDrawingLayerIndex, EmbeddedStringLoader.GetString(942297862));
            DesktopBridge.LoadSchema(desktop, EmbeddedStringLoader.GetString(942297862));
            string ColumnList = DesktopBridge.SafeGetString(desktop, 12, ReportId, EmbeddedStringLoader.GetString(942351416)) + EmbeddedStringLoader.GetString(942304215);
            DesktopBridge.OpenListCursor(desktop, EmbeddedStringLoader.GetString(942303733), EmbeddedStringLoader.GetString(942385455), ColumnList);
            for (int i = 0, loopTo = RecordCounter - 1; i <= loopTo; i++)
            {
                string[] StringOut = DesktopBridge.GetCursorFieldValues(desktop, EmbeddedStringLoader.GetString(942303733), EmbeddedStringLoader.GetString(942362956), EmbeddedStringLoader.GetString(942345695)).Split(EmbeddedStringLoader.GetString(942362956).ToCharArray());
                string NodeName = StringOut[0];
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(NodeName, EmbeddedStringLoader.GetString(942345695), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    double PosX = Convert.ToDouble(StringOut[1]);
                    double PosY = Convert.ToDouble(StringOut[2]);
                    if (string.IsNullOrEmpty(DesktopBridge.GetSnappedPoint(desktop, PosX, PosY, 1e+06, false, EmbeddedStringLoader.GetString(942384402), string.Empty, string.Empty)))
                    {
                        SelectNearestNode(LayerId, PosX, PosY);
                    }
                    NodeName = DesktopBridge.SafeGetString(desktop, 0, 0, FieldName);
                }
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(NodeName, EmbeddedStringLoader.GetString(942345695), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                {
                    DataRow NewRow = Names.NewRow();
                    NewRow[EmbeddedStringLoader.GetString(942304224)] = NodeName;
                    Names.Rows.Add(NewRow);
                }
                else
                {
                    ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942304235), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
                DesktopBridge.MoveCursor(desktop, EmbeddedStringLoader.GetString(942303733), 1);
            }
            DesktopBridge.CloseCursor(desktop, EmbeddedStringLoader.GetString(942303733));
        }
        DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942385455));
        return Names;
    }

    /// <summary>
    /// Copies the node-name column of a table shaped like LoadWorkloadTable's output into a new
    /// table with the same shape as LoadNameTable's. Row order is kept. A DBNull name becomes an
    /// empty string through Convert.ToString.
    /// </summary>
    private static DataTable CopyNames(DataTable Source)
    {
        DataTable Names = new DataTable(EmbeddedStringLoader.GetString(942366260));
        Names.Columns.Add(EmbeddedStringLoader.GetString(942304224), typeof(string));
        for (int i = 0, loopTo = Source.Rows.Count - 1; i <= loopTo; i++)
        {
            string NodeName = Convert.ToString(Source.Rows[i][EmbeddedStringLoader.GetString(942393505)]);
            DataRow NewRow = Names.NewRow();
            NewRow[EmbeddedStringLoader.GetString(942304224)] = NodeName;
            Names.Rows.Add(NewRow);
        }
        return Names;
    }

    /// <summary>
    /// The first pass keeps one spelling per name as decided by ListContainsIgnoreCase, keeping the
    /// spelling seen first. The second pass counts the rows equal to each kept name, ignoring case,
    /// kana type and width. If UniqueNames holds only "North", rows "North", "north" and "South"
    /// would give North 2. Each name needs a full pass over the source, so the cost is the number
    /// of unique names times the number of rows.
    /// </summary>
    private static DataTable BuildCountTable(DataTable Source)
    {
        // counts how often each name occurs in the source table
        DataTable Counts = new DataTable(EmbeddedStringLoader.GetString(942304151));
        Counts.Columns.Add(EmbeddedStringLoader.GetString(942304224), typeof(string));
        Counts.Columns.Add(EmbeddedStringLoader.GetString(942383247), typeof(int));
        ArrayList UniqueNames = new ArrayList();
        foreach (DataRow Row in Source.Rows)
        {
            string NodeName = Convert.ToString(Row[EmbeddedStringLoader.GetString(942304224)]);
            if (!ModellerUtilities.ListContainsIgnoreCase(UniqueNames, NodeName))
            {
                UniqueNames.Add(NodeName);
            }
        }
        foreach (string UniqueName in UniqueNames)
        {
            int Cnt = 0;
            foreach (DataRow Row in Source.Rows)
            {
                string NodeName = Convert.ToString(Row[EmbeddedStringLoader.GetString(942304224)]);
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(NodeName ?? string.Empty, UniqueName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    Cnt++;
                }
            }
            DataRow NewRow = Counts.NewRow();
            NewRow[EmbeddedStringLoader.GetString(942304224)] = UniqueName;
            NewRow[EmbeddedStringLoader.GetString(942383247)] = Cnt;
            Counts.Rows.Add(NewRow);
        }
        return Counts;
    }

    /// <summary>
    /// The term is built from Field, the value and two fixed pieces. String.Replace is ordinal and
    /// case-sensitive and removes every occurrence. For example, with terms a, b and c, removing b
    /// drops the separator before it and leaves a then c. With b first, the first replace changes
    /// nothing and the second removes b with the separator after it. With b alone, only the bare
    /// term is removed.
    /// </summary>
    private static void RemoveAttribute(ref string Selection, string Value, string Field)
    {
        // removes the term for this value from the filter string, with its separator if present
        string Desc = Field + EmbeddedStringLoader.GetString(942303364) + Value + EmbeddedStringLoader.GetString(942353123);
        string Original = Selection;
        // The term is removed together with its leading separator first. Only when that changes
        // nothing is the term removed with its following separator, which covers a term standing
        // first in the string, and failing that the bare term is removed.
        Selection = Selection.Replace(EmbeddedStringLoader.GetString(942303473) + Desc, string.Empty);
        if (CultureInfo.CurrentCulture.CompareInfo.Compare(Selection ?? string.Empty, Original ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
        {
            Selection = Selection.Replace(Desc + EmbeddedStringLoader.GetString(942303473), string.Empty);
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(Selection ?? string.Empty, Original ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                Selection = Selection.Replace(Desc, string.Empty);
            }
        }
    }

    /// <summary>
    /// Returns false when any unlocked record of this Id has a description equal to LoName,
    /// ignoring case, kana type and width. Precedence groups the test as (name match &amp; Id
    /// match) &amp;&amp; not locked, so locked records never block a name. A null on either side
    /// counts as empty, so a null LoName matches records with a blank description. With no records
    /// the result is true.
    /// </summary>
    public static bool IsNameAvailable(string LoName, int Id)
    {
        bool Available = true;
        foreach (Incident Settings in Records)
        {
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(Settings.Description ?? string.Empty, LoName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 & Settings.Id == Id && !Settings.IsLocked)
            {
                Available = false;
                break;
            }
        }
        return Available;
    }

    /// <summary>
    /// Returns the names of matching items inside a circle around the point, each with its distance
    /// to that point. The radius is 1e+06 unless the limit is on and the shift duration is
    /// positive; then Radius = Duration / 60 * Turnout * 1609.344. For example, Duration 30 and
    /// Turnout 40 give 0.5 * 40 * 1609.344 = 32186.88. ShiftId passes through Math.Abs, so -4 and 4
    /// look up the same shift.
    /// </summary>
    private static DataTable BuildDistanceTable(int CurrentDrawingLayerIndex, double dX, double dY, string LoName, int ShiftId)
    {
        // lists the other items within reach of the point with their distance to it
        DataTable Distances = new DataTable(EmbeddedStringLoader.GetString(942304173));
        Distances.MinimumCapacity = 200;
        Distances.Columns.Add(EmbeddedStringLoader.GetString(942363514), typeof(string));
        Distances.Columns.Add(EmbeddedStringLoader.GetString(942297529), typeof(double));
        double Radius = 1e+06;
        if (LimitEnabled)
        {
            double Turnout = GetTurnoutTime(Records, Math.Abs(ShiftId));
            double Duration = GetDurationByShiftId(Records, Math.Abs(ShiftId));
            if (Duration > 0d)
            {
                Radius = Duration / 60d * Turnout * 1609.344;
            }
        }
        DesktopBridge.CreateCircleLocus(desktop, EmbeddedStringLoader.GetString(942304190), dX, dY, Radius);
        DesktopBridge.ChangeLocusTestMode(desktop, EmbeddedStringLoader.GetString(942304190), 2, 1);
        // The property filter compares FieldName with the quoted LoName. The scan below applies
        // both this filter and the circle locus.
        StringBuilder Filter = new StringBuilder();
        Filter.Append(FieldName);
        Filter.Append(EmbeddedStringLoader.GetString(942304085));
        Filter.Append('\"');
        Filter.Append(LoName);
        Filter.Append('\"');
        DesktopBridge.TryCreatePropertyFilter(desktop, EmbeddedStringLoader.GetString(942304094), Filter.ToString());
        int RecordCounter = DesktopBridge.ScanOverlay(desktop, EmbeddedStringLoader.GetString(942385455), CurrentDrawingLayerIndex, EmbeddedStringLoader.GetString(942304094), EmbeddedStringLoader.GetString(942304190));
        if (RecordCounter > 0)
        {
            for (int i = 0, loopTo = RecordCounter - 1; i <= loopTo; i++)
            {
                DesktopBridge.OpenList(desktop, EmbeddedStringLoader.GetString(942385455), i);
                string NodeName = DesktopBridge.SafeGetString(desktop, 0, 0, FieldName);
                // Items named LoName, ignoring case, kana type and width, are skipped. For the
                // rest, the distance goes to the closest vertex within Radius of the point. An
                // item with no such vertex gets no row.
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(NodeName ?? string.Empty, LoName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
                {
                    string Vertex = DesktopBridge.GetClosestVertexText(desktop, dX, dY, Radius);
                    if (!string.IsNullOrEmpty(Vertex))
                    {
                        double PosX = 0d;
                        double PosY = 0d;
                        double PosZ = 0d;
                        DesktopBridge.SplitPosition(desktop, ref PosX, ref PosY, ref PosZ, Vertex);
                        double D = ModellerUtilities.Distance2D(dX, dY, PosX, PosY);
                        DataRow NewRow = Distances.NewRow();
                        NewRow[EmbeddedStringLoader.GetString(942363514)] = NodeName;
                        NewRow[EmbeddedStringLoader.GetString(942297529)] = D;
                        Distances.Rows.Add(NewRow);
                    }
                }
            }
        }
        DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942385455));
        return Distances;
    }

    /// <summary>
    /// Snaps within a circle of radius 1 around the point. When a point is found, the label is the
    /// evaluation of an expression joining FirstField and SecondField with fixed texts. When
    /// nothing snaps, the result is an empty string.
    /// </summary>
    private static string BuildLocationLabel(double dX, double dY, string FirstField, string SecondField)
    {
        // evaluates a label for the item found at the point, or returns an empty string
        string Label = string.Empty;
        double Radius = 1d;
        DesktopBridge.CreateCircleLocus(desktop, EmbeddedStringLoader.GetString(942304190), dX, dY, Radius);
        DesktopBridge.ChangeLocusTestMode(desktop, EmbeddedStringLoader.GetString(942304190), 7, 2);
        if (!string.IsNullOrEmpty(DesktopBridge.GetSnappedPoint(desktop, dX, dY, Radius, false, EmbeddedStringLoader.GetString(942384363), string.Empty, EmbeddedStringLoader.GetString(942304190))))
        {
            StringBuilder Expression = new StringBuilder(EmbeddedStringLoader.GetString(942297958));
            Expression.Append(FirstField);
            Expression.Append(EmbeddedStringLoader.GetString(942297980));
            Expression.Append(SecondField);
            Label = DesktopBridge.SafeEvaluateString(desktop, 0, 0, Expression.ToString());
        }
        return Label;
    }
}
