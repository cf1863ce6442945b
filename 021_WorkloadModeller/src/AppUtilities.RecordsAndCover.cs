/*
 * Records modelled events as line features through DesktopBridge and manages cover, where a unit
 * from a nearby group is lent to a callsign and later taken back. WriteRecord and
 * WriteRecordSimple switch the shared OUTPUT_ASSIGN setting to the requested event reference, draw
 * and attribute a line, and then put back the earlier reference. The cover methods share the
 * static groupKey: RebuildCoverTable creates the table and sets it, AddCoverRequest and
 * RemoveCoverRequest write request rows into it, ApplyCoverEvents turns due rows into
 * ReallocateCover or revert calls, and ReleaseCoverRequests reverts whatever is left and drops the
 * table. The other helpers validate inputs, rank candidate allocations, test response windows and
 * apply accompanying-vehicle business rules. Times are OLE Automation day values, and minutes
 * become days by dividing by 1440.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.UserInterface;
using Talbenor.WorkloadModeller.Utilities;
using WorkloadModeller;

internal static partial class AppUtilities
{
    /// <summary>
    /// Draws one incident line from the zone point of incidentCode to (x, y) into event reference
    /// eventRef and fills in its attributes. A negative eventRef writes nothing. OUTPUT_ASSIGN is
    /// read first so that the earlier reference can be put back before the method returns.
    /// </summary>
    private static void WriteRecord(int eventRef, string incidentCode, double x, double y, long startTime, string activity, int priority, double callTime, double clearTime, int attendanceId, bool isReclear, string disposition)
    {
        if (eventRef >= 0)
        {
            // Save current event reference
            int savedRef = DesktopBridge.SafeGetInt(desktop, 4, 0, "OUTPUT_ASSIGN");

            // Find the currently edited feature PK so that we can reset it afterwards
            Boolean restoreRef = false;
            // A restore is needed only when a valid, different reference was active. When savedRef
            // is negative nothing is restored, and OUTPUT_ASSIGN stays at eventRef after the call.
            if (savedRef >= 0 && savedRef != eventRef)
            {
                restoreRef = true;
            }

            // The value is set only when it changes. When savedRef already equals eventRef, both
            // this set and the later restore are skipped.
            if (savedRef != eventRef)
            {
                DesktopBridge.SafeSetInt(desktop, 4, 0, "OUTPUT_ASSIGN", eventRef);
            }

            // (0, 0) is the line start unless GetZoneCoordinates assigns new values through its
            // ref parameters.
            double startX = 0.0;
            double startY = 0.0;
            GetZoneCoordinates(incidentCode, ref startX, ref startY);
            // MoveTo and LineTo define the geometry before StoreAsLine. Every attribute set below
            // sits between StoreAsLine and UpdateItem.
            DesktopBridge.MoveTo(desktop, startX, startY, 0);
            DesktopBridge.LineTo(desktop, x, y, 0.0);

            DesktopBridge.StoreAsLine(desktop);
            // The cast truncates startTime to int. A value outside the int range wraps in the
            // default unchecked context rather than throwing.
            DesktopBridge.SafeSetInt(desktop, 0, 0, "START_TIME", (int)startTime);
            DesktopBridge.SafeSetString(desktop, 0, 0, "INCIDENT_CODE", incidentCode);
            DesktopBridge.SafeSetString(desktop, 0, 0, "ACTIVITY", activity);
            // PRIORITY holds the text that GetLayerName returns for the number, not the number
            // itself.
            DesktopBridge.SafeSetString(desktop, 0, 0, "PRIORITY", GetLayerName(priority));
            // callTime and clearTime are OLE Automation day values. They are stored raw in
            // CALL_TIME and CLEAR_TIME and converted with DateTime.FromOADate for the datetime
            // fields.
            DesktopBridge.SafeSetFloat(desktop, 0, 0, "CALL_TIME", callTime);
            DesktopBridge.SafeSetFloat(desktop, 0, 0, "CLEAR_TIME", clearTime);
            DesktopBridge.SafeSetProperty(desktop, 0, 0, "CALL_DATETIME", DateTime.FromOADate(callTime));
            // CLEAR_DATETIME is written as a TIMETOSTR expression string wrapped around the
            // formatted date, not as a DateTime. A fractional day of 0.5 formats as 12:00:00. The
            // lowercase 'yyyy-mm-dd hh:mm:ss' inside the expression is passed on as literal text;
            // the .NET pattern "yyyy-MM-dd HH:mm:ss" produces the quoted value.
            DesktopBridge.SafeSetString(desktop, 0, 0, "CLEAR_DATETIME", string.Format("TIMETOSTR('yyyy-mm-dd hh:mm:ss', '{0}')", DateTime.FromOADate(clearTime).ToString("yyyy-MM-dd HH:mm:ss")));
            string attendanceName = attendance.GetText(attendanceId);
            // ATTENDANCE is left untouched when the attendance id gives a null or empty name.
            if (!string.IsNullOrEmpty(attendanceName))
            {
                DesktopBridge.SafeSetString(desktop, 0, 0, "ATTENDANCE", attendanceName);
            }
            // OUTCOME is written only for reclears; other records leave it unset.
            if (isReclear)
            {
                DesktopBridge.SafeSetString(desktop, 0, 0, "OUTCOME", "Reclear");
            }
            DesktopBridge.SafeSetString(desktop, 0, 0, "DISPOSITION", disposition);

            // UpdateItem runs after all the attribute sets, so they are written together with the
            // stored line.
            DesktopBridge.UpdateItem(desktop);
            // The updated item is also added to the named list, but only in CoverMode.am and only
            // when listName is set.
            if (mode == CoverMode.am && !string.IsNullOrEmpty(listName))
            {
                desktop.AddToList(listName);
            }

            // The saved reference is put back last, after UpdateItem and any list addition have
            // run with eventRef assigned.
            if (restoreRef == true)
            {
                DesktopBridge.SafeSetInt(desktop, 4, 0, "OUTPUT_ASSIGN", savedRef);
            }
        }
    }

    /// <summary>
    /// Draws a cover line from (fromX, fromY) to (toX, toY) into eventRef. It saves, switches and
    /// restores OUTPUT_ASSIGN the same way as WriteRecord, but skips the zone lookup, the list
    /// addition, OUTCOME and DISPOSITION. ReallocateCover calls it with the lending group's
    /// position as the start and the requesting callsign's position as the end.
    /// </summary>
    private static void WriteRecordSimple(int eventRef, string groupName, double fromX, double fromY, string name, double toX, double toY, int classId, double startTime, double duration, int shiftId, int delay)
    {
        if (eventRef >= 0)
        {
            // Save current event reference
            int savedRef = DesktopBridge.SafeGetInt(desktop, 4, 0, "OUTPUT_ASSIGN");

            // Find the currently edited feature PK so that we can reset it afterwards
            Boolean restoreRef = false;
            if (savedRef >= 0 && savedRef != eventRef)
            {
                restoreRef = true;
            }

            if (savedRef != eventRef)
            {
                DesktopBridge.SafeSetInt(desktop, 4, 0, "OUTPUT_ASSIGN", eventRef);
            }

            DesktopBridge.MoveTo(desktop, fromX, fromY, 0.0);
            DesktopBridge.LineTo(desktop, toX, toY, 0.0);

            DesktopBridge.StoreAsLine(desktop);
            // VEH_CLASS receives the group name and INCIDENT_CODE the requesting name, so the
            // WriteRecord columns also carry cover data.
            DesktopBridge.SafeSetString(desktop, 0, 0, "VEH_CLASS", groupName);
            DesktopBridge.SafeSetString(desktop, 0, 0, "INCIDENT_CODE", name);
            DesktopBridge.SafeSetString(desktop, 0, 0, "PRIORITY", GetLayerName(classId));
            DesktopBridge.SafeSetFloat(desktop, 0, 0, "CALL_TIME", startTime);
            // CLEAR_TIME takes the duration argument unchanged, and CLEAR_DATETIME formats the
            // same value as a date, so the argument is handled as an OLE Automation day value.
            DesktopBridge.SafeSetFloat(desktop, 0, 0, "CLEAR_TIME", duration);
            DesktopBridge.SafeSetProperty(desktop, 0, 0, "CALL_DATETIME", DateTime.FromOADate(startTime));
            DesktopBridge.SafeSetString(desktop, 0, 0, "CLEAR_DATETIME", string.Format("TIMETOSTR('yyyy-mm-dd hh:mm:ss', '{0}')", DateTime.FromOADate(duration).ToString("yyyy-MM-dd HH:mm:ss")));
            // delay is stored without conversion. AddCoverRequest treats the same delay as minutes
            // when it shifts a request time.
            DesktopBridge.SafeSetInt(desktop, 0, 0, "QUEUE_DURN_SECS", delay);
            // shiftId selects the attendance text. A null or empty name leaves ATTENDANCE
            // untouched.
            string attendanceName = attendance.GetText(shiftId);
            if (!string.IsNullOrEmpty(attendanceName))
            {
                DesktopBridge.SafeSetString(desktop, 0, 0, "ATTENDANCE", attendanceName);
            }
            DesktopBridge.UpdateItem(desktop);
            if (restoreRef == true)
            {
                DesktopBridge.SafeSetInt(desktop, 4, 0, "OUTPUT_ASSIGN", savedRef);
            }
        }
    }

    /// <summary>
    /// Scans the Code of every incident and keeps the largest length. An empty list returns 0, and
    /// a null Code raises NullReferenceException.
    /// </summary>
    private static int MaxLabelLength(List<Incident> incidents)
    {
        // Return the length of the longest incident code
        int longest = 0;
        foreach (Incident incident in incidents)
        {
            int length = incident.Code.Length;
            if (length > longest)
            {
                longest = length;
            }
        }
        return longest;
    }

    /// <summary>
    /// Builds a label from the prefix, a space and the digits of text, capped at 30 characters.
    /// Example: prefix "Station", shorten true and text "AB-12/7" give "Sta 127". With shorten set,
    /// the prefix must have at least three characters, because Append(string, int, int) throws
    /// ArgumentOutOfRangeException otherwise.
    /// </summary>
    private static string BuildLabel(string prefix, bool shorten, string text)
    {
        StringBuilder label = new StringBuilder();
        if (shorten)
        {
            label.Append(prefix, 0, 3);
        }
        else
        {
            label.Append(prefix);
        }
        label.Append(" ");
        // The pattern removes every non-digit character. Text with no digits leaves only the
        // prefix and a trailing space.
        label.Append(Regex.Replace(text, "[^\\d]", string.Empty));
        // Longer labels are cut to their first 30 characters, which can drop trailing digits.
        if (label.Length <= 30)
        {
            return label.ToString();
        }
        return label.ToString().Substring(0, 30);
    }

    /// <summary>
    /// Returns false and shows an alert when incidents have Priority 0, which the message calls a
    /// missing response time. The check runs only in route mode Wm1 and outside the outOfHours
    /// routing type; any other mode passes without looking at the list. Both mode names are
    /// compared in the current culture, ignoring case, kana type and width.
    /// </summary>
    private static Boolean ValidateIncidentNames(List<Incident> incidents)
    {
        if (CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, "Wm1", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
        {
            return true;
        }
        if (CultureInfo.CurrentCulture.CompareInfo.Compare(primaryDatabase.RoutingType, "outOfHours", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
        {
            return true;
        }

        // Collect the codes without a response time
        StringBuilder message;
        // Each code is added only once whatever its letter case, because ListContainsIgnoreCase is
        // checked before adding.
        List<string> missing = new List<string>();
        foreach (Incident incident in incidents)
        {
            if (incident.Priority == 0 && !InputValidator.ListContainsIgnoreCase(missing, incident.Code))
            {
                missing.Add(incident.Code);
            }
        }

        // The sorted codes follow the explanation, one per line in single quotes. The method then
        // logs a line and returns false.
        if (missing.Count > 0)
        {
            message = new StringBuilder();
            missing.Sort();
            message.Append("Some allocation response times are missing. These are commonly the result of callsigns not matching between vehicle to incident times and the routing model. Details are given below:");
            foreach (string code in missing)
            {
                message.Append('\n');
                message.Append('\'');
                message.Append(code);
                message.Append('\'');
            }
            ShowAlert(message.ToString(), MessageBoxIcon.Exclamation);
            ModellerUtilities.WriteLogRaw("Nothing done.");
            return false;
        }

        return true;
    }

    /// <summary>
    /// Appends up to count candidates to results, sorted with CompareCandidates. They come from a
    /// ranking for status merged with an earlier ranking for -status. count is maxCount when
    /// UseFixedCount is set, otherwise allocations.Count, and it shrinks to the merged size.
    /// Example: maxCount 3 with UseFixedCount and five merged candidates adds the first three; with
    /// two merged candidates, both are added. results is appended to, not cleared.
    /// </summary>
    private static void FillAllocations(List<Allocation> allocations, List<Incident> incidents, double startTime, double endTime, int maxCount, int status, List<Candidate> results)
    {
        // Returns the resources which are eligible and which can get there in time, in response order

        List<Candidate> ranked;
        List<Candidate> earlier = new List<Candidate>();
        ranked = new List<Candidate>();

        int count, index;
        Boolean exists;

        int earlierIndex;
        int last;

        String title;

        int inState = 0; int pending = 0;
        // CountByStatus fills inState and pending by ref. Only pending is used, to decide whether
        // to build the extra ranking with the negated status.
        CountByStatus(status, ref inState, ref pending);

        if (pending > 0)
        {
            // The earlier ranking passes -status and 0.0, while the main ranking passes status and
            // -1.0. These arguments are passed on unchanged.
            BuildCandidateRanking(allocations, Records, startTime, endTime, VehicleClass, -status, 0.0, earlier);
        }

        BuildCandidateRanking(allocations, Records, startTime, endTime, VehicleClass, status, -1.0, ranked);
        count = maxCount;
        if (!UseFixedCount)
        {
            count = allocations.Count;
        }

        int earlierCount = earlier.Count;
        // An earlier candidate is merged only if no ranked candidate has the same TitleText. A
        // title found in both lists keeps the main ranking's entry.
        for (earlierIndex = 0, last = earlierCount - 1; earlierIndex <= last; earlierIndex++)
        {
            title = earlier[earlierIndex].TitleText;
            exists = false;
            foreach (Candidate candidate in ranked)
            {
                // Null titles compare as empty strings, so two null titles count as a match.
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(candidate.TitleText ?? string.Empty, title ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    exists = true;
                    break;
                }
            }

            if (!exists)
            {
                ranked.Add(earlier[earlierIndex]);
            }
        }

        // Sort the candidates
        ranked.Sort(CompareCandidates);

        // Reduce list to required maximum number
        if (ranked.Count < count)
        {
            count = ranked.Count;
        }
        int lastIndex;

        // Copies ranked[0] to ranked[count - 1] in sorted order. A count of zero copies nothing.
        for (index = 0, lastIndex = count - 1; index <= lastIndex; index++)
        {
            results.Add(ranked[index]);
        }
    }

    /// <summary>
    /// Returns whether the combined queue, scene and travel minutes meet the optional overall limit
    /// and up to two response rules. A relative rule compares the arrival moment (now plus total
    /// minutes in days) with the in-attendance time of the rule's preceding position plus the rule
    /// weight in minutes. An absolute rule compares total directly with the weight. Example: now
    /// D+0.49 and total 30 give D+0.5108; preceding attendance at D+0.5 with weight 20 gives
    /// D+0.5139, so the rule passes.
    /// </summary>
    private static Boolean IsWithinShiftWindow(long incidentId, double now, double travelTime, double queueTime, double sceneTime, Boolean useLimit, double limit, Boolean checkFirst, ModellerUtilities.ResponseRule firstRule, Boolean checkSecond, ModellerUtilities.ResponseRule secondRule, string tableName)
    {
        // total is in minutes, which matches the /1440.0 conversions below that turn minutes into
        // fractions of a day.
        double total = queueTime + sceneTime + travelTime;

        // First see if the limit fails
        if (useLimit && limit > 0.0 && total > limit)
        {
            return false;
        }

        // Each rule applies only when its check flag is set. Skipping the first rule does not stop
        // the second from being tested.
        if (checkFirst)
        {
            if (firstRule.IsRelative)
            {
                DateTime firstDate;
                firstDate = default(DateTime);

                // If the preceding position has no in-attendance time in tableName, the relative
                // rule fails outright. incidentId is truncated to int for the lookup.
                if (ModellerUtilities.Database.GetInAttendanceDateTime(tableName, (int)incidentId, firstRule.PrecedingPosition, out firstDate))
                {
                    if (now + total / 1440.0 > firstDate.ToOADate() + firstRule.Weight / 1440.0)
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }
            else
            {
                // The absolute test fails only when total is strictly greater than the weight, so
                // a total equal to the weight passes.
                if (total > firstRule.Weight)
                {
                    return false;
                }
            }
        }

        if (checkSecond)
        {
            if (secondRule.IsRelative)
            {
                DateTime secondDate;
                secondDate = default(DateTime);

                if (ModellerUtilities.Database.GetInAttendanceDateTime(tableName, (int)incidentId, secondRule.PrecedingPosition, out secondDate))
                {
                    if (now + total / 1440.0 > secondDate.ToOADate() + secondRule.Weight / 1440.0)
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }
            else
            {
                if (total > secondRule.Weight)
                {
                    return false;
                }
                else
                {
                    // A passing absolute second rule returns true here, which is the same result
                    // as reaching the end of the method.
                    return true;
                }
            }
        }
        return true;
    }

    /// <summary>
    /// Copies the rows of tableName into event reference eventRef and stamps each with the given
    /// code and colour. Nothing happens when Count.jy reports no rows. The rows are loaded as a
    /// temporary overlay and turned into the FID list. After the copy, the overlay and the list are
    /// removed again.
    /// </summary>
    private static void AddOverlayLayer(string tableName, int eventRef, string code, int colour)
    {
        if (ModellerUtilities.Database.Count(Count.jy, tableName, string.Empty) > 0)
        {
            // Save current event reference
            int savedRef = DesktopBridge.SafeGetInt(desktop, 4, 0, "OUTPUT_ASSIGN");

            Boolean restoreRef = false;
            // Unlike WriteRecord, this restores any non-negative saved reference, even one equal
            // to eventRef.
            if (savedRef >= 0)
            {
                restoreRef = true;
            }

            int overlay = ModellerUtilities.Database.AddOverlay(desktop, tableName, "Default Run", string.Empty, 0.0, true);

            DesktopBridge.CreateListFromOverlay(desktop, overlay, "FID");

            // The switch to eventRef happens after the list is built from the overlay and before
            // CopyListItems.
            DesktopBridge.SafeSetInt(desktop, 4, 0, "OUTPUT_ASSIGN", eventRef);

            DesktopBridge.CopyListItems(desktop, "FID");

            // Code and Colour are set through the FID list before the overlay is removed and the
            // list is cleared.
            DesktopBridge.SetListString(desktop, "FID", "Code", code);
            DesktopBridge.SetListInt(desktop, "FID", "Colour", colour);

            // Removing the overlay and clearing FID leave no temporary layer or list for the next
            // call.
            DesktopBridge.RemoveOverlayIfValid(desktop, overlay);
            DesktopBridge.ClearList(desktop, "FID");

            // Restore current event reference
            if (restoreRef == true)
            {
                DesktopBridge.SafeSetInt(desktop, 4, 0, "OUTPUT_ASSIGN", savedRef);
            }
        }
    }

    /// <summary>
    /// Looks up a Priority value in Records. An id of zero returns the first positive Priority. Any
    /// other id is matched against Id by its absolute value, so -4 and 4 both find the entry with
    /// Id 4; that entry's Priority is returned even if it is zero. The result is 0 when nothing
    /// matches or Records is empty.
    /// </summary>
    private static int GetIncidentCount(int id)
    {
        if (id == 0)
        {
            // Zero returns the first value specified
            foreach (Incident incident in Records)
            {
                if (incident.Priority > 0)
                {
                    return incident.Priority;
                }
            }
        }
        else
        {
            foreach (Incident incident in Records)
            {
                if (incident.Id == Math.Abs(id))
                {
                    return incident.Priority;
                }
            }
        }
        return 0;
    }

    /// <summary>
    /// Returns true only when every non-blank resource name in tableName resolves against
    /// resources. Otherwise it returns false and shows the unmatched names. The one exception is
    /// when JoinMissingNames returns exactly "-1": the alert is skipped, but the result is still
    /// false.
    /// </summary>
    private static Boolean ShowCoverWarning(string tableName, string resources)
    {
        // Check for unmatched vehicles
        string missing = JoinMissingNames(tableName, resources);
        if (string.IsNullOrEmpty(missing))
        {
            return true;
        }
        if (CultureInfo.CurrentCulture.CompareInfo.Compare(missing, "-1", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
        {
            StringBuilder message = new StringBuilder("The resource attending criteria or qualifier columns contain elements which no longer match the contents of the resource library. Details of the unmatched elements are given below:");
            message.Append('\n');
            message.Append(missing);
            ShowAlert(message.ToString(), MessageBoxIcon.Exclamation);
        }
        return false;
    }

    /// <summary>
    /// Reads the column values through Select.qd and skips null or whitespace names. It keeps each
    /// name for which ResolveResourceIds returns no ids and joins them with the separator string in
    /// the order read. If no name is unmatched, the result is an empty string, which
    /// ShowCoverWarning treats as success.
    /// </summary>
    private static string JoinMissingNames(string tableName, string resources)
    {
        System.Collections.Generic.List<string> missing = new System.Collections.Generic.List<string>();

        // Obtain all unique vehicle callsign strings
        var names = ModellerUtilities.GetColumnValues(Select.qd, tableName, null, false, 0);
        foreach (string name in names)
        {
            if (!string.IsNullOrWhiteSpace(name))
            {
                if (ResolveResourceIds(name, resources).Count == 0)
                {
                    missing.Add(name);
                }
            }
        }

        if (missing.Count == 0)
        {
            return string.Empty;
        }

        {
            StringBuilder joined; bool separate = false;

            // Concatenate unmatched names
            joined = new StringBuilder();
            foreach (string name in missing)
            {
                // The separate flag places the separator only between names, never before the
                // first or after the last.
                if (separate)
                {
                    joined.Append(" ó ");
                }
                joined.Append(name);
                separate = true;
            }
            return joined.ToString();
        }
    }

    /// <summary>
    /// Finds the first Records entry whose Name matches, ignoring case, and uses its Size truncated
    /// to int as the shift id. It returns the time-in-shift value that timeInShift writes into
    /// remaining. If no entry matches, -1 is passed as the shift id; if timeInShift returns false,
    /// the result is 0.0.
    /// </summary>
    private static double GetShiftOffset(string name, double time)
    {
        // Get time in shift at the given time for the named callsign
        int shiftId = -1;
        double remaining = 0.0;
        foreach (Incident incident in Records)
        {
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(incident.Name ?? string.Empty, name ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                shiftId = (int)incident.Size;
                break;
            }
        }

        if (shifts.timeInShift(shiftId, time, ref remaining))
        {
            return remaining;
        }
        return 0.0;
    }

    /// <summary>
    /// Returns true when every Records entry has a non-empty Description, and also when Records is
    /// empty. The first blank entry ends the scan with false.
    /// </summary>
    private static Boolean AllLocationsKnown()
    {
        foreach (Incident incident in Records)
        {
            if (string.IsNullOrEmpty(incident.Description))
            {
                return false;
            }
        }
        return true;
    }

    /// <summary>
    /// With a null list, the ids come from the database through Select.pm. Otherwise they are the
    /// distinct Ids of entries with IsReadOnly set, in list order. An empty list gives an empty
    /// result, not a database read.
    /// </summary>
    private static System.Collections.Generic.List<int> GetAccompanyingShiftIds(System.Collections.Generic.List<Incident> incidents)
    {
        // Return the ids from the database, or of the flagged entries in the supplied list

        System.Collections.Generic.List<int> ids;
        if (incidents == null)
        {
            ids = ModellerUtilities.GetFirstIntColumn(Select.pm);
        }
        else
        {
            ids = new System.Collections.Generic.List<int>();
            foreach (Incident incident in incidents)
            {
                if (incident.IsReadOnly == true && !ids.Contains(incident.Id))
                {
                    ids.Add(incident.Id);
                }
            }
        }
        return ids;
    }

    /// <summary>
    /// Keeps entries whose Offset equals offset and whose Rate is strictly after time, in list
    /// order. CanAccompanyAllocate passes the incident id as the offset.
    /// </summary>
    private static System.Collections.Generic.List<Incident> SelectByType(System.Collections.Generic.List<Incident> incidents, long offset, double time)
    {
        // Return entries with the given offset whose rate is greater than the given time
        System.Collections.Generic.List<Incident> selected = new System.Collections.Generic.List<Incident>();
        foreach (Incident incident in incidents)
        {
            if (incident.Offset == offset && incident.Rate > time)
            {
                selected.Add(incident);
            }
        }
        return selected;
    }

    /// <summary>
    /// Decides whether the named vehicle may attend incidentCode at time under the
    /// accompanying-vehicle rules. A vehicle with IsReadOnly or IsEnabled set passes at once.
    /// Otherwise each rule whose VehicleCodePk equals the vehicle's Id, and whose incident code
    /// matches or is "Any", is tried in order. The first rule that is both satisfied and in period
    /// returns true. An unrecognised qualifier returns false at once, and running out of rules also
    /// returns false.
    /// </summary>
    private static Boolean CanAccompanyAllocate(string name, System.Collections.Generic.List<Incident> incidents, long incidentId, string incidentCode, double time, System.Collections.Generic.List<Allocation> allocations, double startTime, double endTime)
    {
        // Returns true if a business rule for the vehicle is satisfied for this incident

        int required, index, filled, available;

        // FindLayerIndex gives the vehicle's position in incidents. That index supplies its Id and
        // flags throughout the method.
        int vehicleIndex = FindLayerIndex(incidents, name);
        // Both flags are evaluated with the non-short-circuit |; either one being set is enough.
        if (incidents[vehicleIndex].IsReadOnly | incidents[vehicleIndex].IsEnabled)
        {
            return true;
        }

        Boolean satisfied;
        double bestTime;
        System.Collections.Generic.List<Candidate> ownClassCandidates;
        Boolean inPeriod;
        string[] names;
        Boolean found;
        double[] times;
        System.Collections.Generic.List<Candidate> classCandidates;
        System.Collections.Generic.List<Incident> pending;
        int sameClass;

        System.Collections.Generic.List<Candidate> candidates;

        double[] steps;

        System.Collections.Generic.List<string> units;

        Boolean allInTime;

        string qualifier;
        int last;

        ActiveItem item;

        int ratio;

        foreach (ClassVehIncPara rule in additVehicleParams.items)
        {
            // Check for specific vehicle class and incident code or incident wildcard
            if (rule.VehicleCodePk == incidents[vehicleIndex].Id && (CultureInfo.CurrentCulture.CompareInfo.Compare(rule.incidentCode ?? string.Empty, incidentCode ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 | CultureInfo.CurrentCulture.CompareInfo.Compare(rule.incidentCode, "Any", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0))
            {
                inPeriod = false;
                satisfied = false;

                // A rule with no named period applies at any time. Otherwise
                // periods.dateTimeInPeriod decides, using time converted from its OLE Automation
                // day value.
                if (string.IsNullOrEmpty(rule.namedPeriod))
                {
                    inPeriod = true;
                }
                else
                {
                    // The business rule is only to be applied if the current date and time is within the named period specified
                    string periodName = string.Empty;
                    if (periods.dateTimeInPeriod(rule.namedPeriod, DateTime.FromOADate(time), ref periodName))
                    {
                        inPeriod = true;
                    }
                }

                // mustAccompany 0 marks the rule satisfied whatever the qualifier. The final check
                // still requires inPeriod, so such a rule does not pass outside its period.
                if (rule.mustAccompany == 0)
                {
                    satisfied = true;
                }
                else if (inPeriod)
                {
                    // The qualifier is upper-cased and also compared ignoring case, so "single"
                    // and "Single" both select this branch.
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(rule.qualifier.ToUpper(), "SINGLE", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                    {
                        // Vehicle must not travel alone
                        required = Convert.ToInt32(rule.para1);
                        // para1 gives the number of vehicles required. A requirement of 1 is met
                        // by the vehicle itself.
                        if (required == 1)
                        {
                            satisfied = true;
                        }
                        else
                        {
                            // Get all resources which can travel from current position and make it there within the selected maximum time
                            candidates = new System.Collections.Generic.List<Candidate>();
                            // AssignRoutes receives the required count and the vehicle's Id and
                            // fills candidates. Their MinimumValue and StepValue are copied into
                            // the slots below.
                            AssignRoutes(allocations, incidents, (int)incidentId, startTime, endTime, required, incidents[vehicleIndex].Id, time, candidates);

                            // Each array has required + 1 slots, but at most required are filled.
                            // Unfilled slots keep 0.0 times and null names.
                            names = new string[required + 1];
                            times = new double[required + 1];
                            steps = new double[required + 1];

                            // filled is the index of the last used slot and starts at -1 for none,
                            // so filled + 1 is the number of slots in use.
                            filled = -1;

                            foreach (Candidate candidate in candidates)
                            {
                                int inState = 0;
                                int committed = 0;
                                int other = 0;
                                units = new System.Collections.Generic.List<string>();

                                // TallyUnitsByStatus fills units with the candidate group's units
                                // for this vehicle's class at time. The counts returned by ref are
                                // not read here.
                                TallyUnitsByStatus(incidents, candidate.TitleText, incidents[vehicleIndex].Id, time, ref inState, ref committed, ref other, units);

                                // Add the specified number of vehicles of the eligible type to the combined list
                                foreach (string unit in units)
                                {
                                    // Once required slots are used, further units are skipped, and
                                    // the outer loop adds nothing more. Example: required 3 with
                                    // groups of 2 and 4 units fills slots 0 and 1 from the first
                                    // group and slot 2 from the second.
                                    if (filled + 1 >= required)
                                    {
                                        break;
                                    }
                                    filled++;
                                    names[filled] = unit;
                                    times[filled] = candidate.MinimumValue;
                                    steps[filled] = candidate.StepValue;
                                }
                            }

                            if (filled + 1 >= required)
                            {
                                found = false;
                                bestTime = 0.0;

                                // mustAccompany -1 asks for a companion of any class returned by
                                // GetAccompanyingShiftIds and takes the smallest first-candidate
                                // MinimumValue across those classes. A positive value asks only
                                // for that class.
                                if (rule.mustAccompany == -1)
                                {
                                    // Vehicle must travel with a vehicle of its own class
                                    foreach (int classId in GetAccompanyingShiftIds(incidents))
                                    {
                                        ownClassCandidates = new System.Collections.Generic.List<Candidate>();
                                        AssignRoutes(allocations, incidents, (int)incidentId, startTime, endTime, 1, classId, time, ownClassCandidates);
                                        if (ownClassCandidates.Count > 0)
                                        {
                                            if (found == false)
                                            {
                                                bestTime = ownClassCandidates[0].MinimumValue;
                                                found = true;
                                            }
                                            else if (bestTime > ownClassCandidates[0].MinimumValue)
                                            {
                                                bestTime = ownClassCandidates[0].MinimumValue;
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    // Vehicle must travel with vehicle of a specific class
                                    classCandidates = new System.Collections.Generic.List<Candidate>();
                                    AssignRoutes(allocations, incidents, (int)incidentId, startTime, endTime, 1, rule.mustAccompany, time, classCandidates);
                                    if (classCandidates.Count > 0)
                                    {
                                        bestTime = classCandidates[0].MinimumValue;
                                        found = true;
                                    }
                                }

                                // If no companion candidate is found, the rule stays unsatisfied.
                                if (found)
                                {
                                    // Check that each accompanying vehicle can make it in time
                                    allInTime = true;
                                    // Every slot, including unused zero-time slots, must have a
                                    // time no later than bestTime, the companion's earliest
                                    // MinimumValue.
                                    foreach (double candidateTime in times)
                                    {
                                        if (candidateTime > bestTime)
                                        {
                                            allInTime = false;
                                        }
                                    }

                                    if (allInTime)
                                    {
                                        satisfied = true;

                                        // Record which vehicles are to accompany
                                        for (index = 1, last = required - 1; index <= last; index++)
                                        {
                                            // Slot 0 is not recorded; items are made for slots 1
                                            // to required - 1. Each name is converted with
                                            // Convert.ToInt32 for FindNameById, so these names
                                            // must be integer strings. Example: required 3 adds
                                            // items for names[1] and names[2].
                                            item = new ActiveItem(names[index], FindNameById(incidents, Convert.ToInt32(names[index])), times[index], GetShiftOffset(names[index], time), steps[index]);
                                            activeItems.Add(item);
                                        }
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // pending holds entries linked to this incident through Offset whose Rate
                        // is still after time.
                        pending = SelectByType(incidents, incidentId, time);

                        if (pending.Count > 0)
                        {
                            // With mustAccompany -1, every IsReadOnly pending entry counts.
                            // Otherwise only entries whose Id equals mustAccompany count.
                            available = 0;

                            // Count each type
                            foreach (Incident entry in pending)
                            {
                                if (rule.mustAccompany == -1)
                                {
                                    if (entry.IsReadOnly)
                                    {
                                        available++;
                                    }
                                }
                                else if (entry.Id == rule.mustAccompany)
                                {
                                    available++;
                                }
                            }

                            // When nothing is available, the qualifier is never examined. Even an
                            // unrecognised qualifier then leaves the rule unsatisfied without an
                            // alert.
                            if (available > 0)
                            {
                                // Check with qualifier state
                                qualifier = rule.qualifier.ToUpper() ?? string.Empty;
                                if (CultureInfo.CurrentCulture.CompareInfo.Compare(qualifier, "AT_LEAST", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                                {
                                    // AT_LEAST is met when available reaches para1. Example: para1
                                    // 2 with three available passes.
                                    if (available >= Convert.ToInt32(rule.para1))
                                    {
                                        satisfied = true;
                                    }
                                }
                                else if (CultureInfo.CurrentCulture.CompareInfo.Compare(qualifier, "EXACTLY", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                                {
                                    sameClass = 0;
                                    foreach (Incident entry in pending)
                                    {
                                        if (entry.Id == incidents[vehicleIndex].Id)
                                        {
                                            sameClass++;
                                        }
                                    }

                                    // EXACTLY uses integer division. Example: available 5 and
                                    // para1 2 give a ratio of 2, so one pending entry of the
                                    // vehicle's own class passes and two do not. A para1 of 0
                                    // raises DivideByZeroException.
                                    ratio = available / Convert.ToInt32(rule.para1);

                                    // Test ratio
                                    if (sameClass < ratio)
                                    {
                                        satisfied = true;
                                    }
                                }
                                else
                                {
                                    // Unrecognised option
                                    ShowAlert(string.Format("Unrecognised accompanying vehicle criterion [{0}]", rule.qualifier), MessageBoxIcon.Hand);
                                    // Returning false here ends the whole rule scan, so later
                                    // rules for the vehicle are not tried.
                                    return false;
                                }
                            }
                        }
                    }
                }

                // Both conditions are required. An unsatisfied rule lets the loop move on to the
                // next matching rule.
                if (satisfied && inPeriod)
                {
                    // Business rule choice is satisfied for the given vehicle class to attend the incident
                    return true;
                }
            }
        }

        return false;
    }

    /// <summary>
    /// Returns false when there is no cover table or no allocation has a Level of 0 or more.
    /// Otherwise it returns true when every IsReadOnly incident has a Description. If some do not,
    /// it returns true only when accompanying class ids exist and IsSlotAvailable is false for
    /// every pair of class and allocation.
    /// </summary>
    private static Boolean AnyItemActive(System.Collections.Generic.List<Incident> incidents, System.Collections.Generic.List<Allocation> allocations)
    {
        // Return if there is no cover table
        if (string.IsNullOrEmpty(groupKey))
        {
            return false;
        }

        Boolean hasLevel = false;

        foreach (Allocation allocation in allocations)
        {
            // The scan keeps going after a match; all that matters is whether at least one level
            // is non-negative.
            if (allocation.Level >= 0)
            {
                hasLevel = true;
            }
        }

        if (!hasLevel)
        {
            return false;
        }

        Boolean hasUnassigned;
        System.Collections.Generic.List<int> classIds;

        hasUnassigned = false;
        foreach (Incident incident in incidents)
        {
            if (incident.IsReadOnly && string.IsNullOrEmpty(incident.Description))
            {
                hasUnassigned = true;
                break;
            }
        }

        if (!hasUnassigned)
        {
            return true;
        }

        classIds = GetAccompanyingShiftIds(incidents);

        if (classIds.Count == 0)
        {
            return false;
        }

        // The first available slot for any class ends the search with false.
        foreach (int classId in classIds)
        {
            foreach (Allocation allocation in allocations)
            {
                if (IsSlotAvailable(allocation, classId))
                {
                    return false;
                }
            }
        }

        return true;
    }

    /// <summary>
    /// Lends a unit from the nearest other group to callsign name at (x, y). Without a cover table
    /// it does nothing. If no group qualifies, it logs that none was available. Otherwise it logs
    /// the assignment, passes a return request to RemoveCoverRequest and writes a cover line from
    /// the group to (x, y) through WriteRecordSimple.
    /// </summary>
    private static void ReallocateCover(List<Incident> incidents, List<Allocation> allocations, string name, double x, double y, double time, int delay)
    {
        if (string.IsNullOrEmpty(groupKey))
        {
            return;
        }

        double releaseTime;

        string replacement;
        System.Collections.Generic.List<string> units;

        int index;

        string replacementGroup;

        Boolean found;
        int replacementIndex;

        // 999999999999.0 is an upper bound, so the first qualifying group always becomes the best.
        // The same bound starts the release-time search below.
        double bestDistance = 999999999999.0;
        replacement = string.Empty;
        replacementGroup = string.Empty;

        double groupX = 0.0;
        double groupY = 0.0;

        double distance;
        int committed, unitIndex;

        // Find the nearest group which has more than one uncommitted vehicle
        foreach (Allocation allocation in allocations)
        {
            // Skip if this is the same as the original callsign
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(allocation.Caption ?? string.Empty, name ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
            {
                // An allocation's Amount and Weight serve as the group's x and y, both for the
                // distance and later as the start of the cover line.
                distance = ModellerUtilities.Distance2D(x, y, allocation.Amount, allocation.Weight);

                // bestDistance changes only when a group qualifies, so a nearer group with no
                // spare units does not block a farther one.
                if (distance < bestDistance)
                {
                    int inState = 0; committed = 0; int other = 0;

                    units = new System.Collections.Generic.List<string>();
                    TallyUnitsByStatus(incidents, allocation.Caption, -1, time, ref inState, ref committed, ref other, units);

                    // A group must tally more than one committed unit, and more than one must
                    // remain after units with Notes are dropped, so it never gives up its last
                    // available unit.
                    if (committed > 1)
                    {
                        // Remove vehicles which already have notes
                        for (index = units.Count - 1; index >= 0; index--)
                        {
                            // The loop walks backwards so that removals do not shift the indexes
                            // still to be visited.
                            unitIndex = FindLayerIndex(incidents, units[index]);
                            if (!string.IsNullOrEmpty(incidents[unitIndex].Notes))
                            {
                                units.Remove(units[index]);
                            }
                        }

                        if (units.Count > 1)
                        {
                            bestDistance = distance;
                            // The first remaining unit becomes the replacement.
                            replacement = units[0];
                            replacementGroup = allocation.Caption;

                            groupX = allocation.Amount;
                            groupY = allocation.Weight;
                        }
                    }
                }
            }
        }

        if (string.IsNullOrEmpty(replacement))
        {
            // No replacement is available
            LogCoverNoneAvailable(time, name, delay);
            return;
        }

        // Find the earliest release time
        releaseTime = 999999999999.0;
        {
            found = false;
            foreach (Incident incident in incidents)
            {
                // Two kinds of entry supply a candidate time. A unit at location name with no
                // Notes supplies its Rate, and a unit whose Notes equal name supplies its Average.
                // Only IsReadOnly entries count, and the smallest value wins.
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(incident.Description ?? string.Empty, name ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 & string.IsNullOrEmpty(incident.Notes) && incident.IsReadOnly && incident.Rate < releaseTime)
                {
                    releaseTime = incident.Rate;
                    found = true;
                }

                if (CultureInfo.CurrentCulture.CompareInfo.Compare(incident.Notes ?? string.Empty, name ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 && incident.IsReadOnly && incident.Average < releaseTime)
                {
                    releaseTime = incident.Average;
                    found = true;
                }
            }

            if (!found)
            {
                // An ApplicationException is thrown when no entry qualifies, so callers must
                // expect it when no unit is linked to name.
                throw new ApplicationException("Replacement time finder fault");
            }

            // When the release time is not after time, nothing is applied, logged or written.
            if (releaseTime > time)
            {
                // ApplyShiftOverride receives the replacement, the callsign and releaseTime.
                // LogCoverAssigned then records the loan at time, with the lending group and the
                // delay.
                ApplyShiftOverride(incidents, replacement, name, releaseTime);

                LogCoverAssigned(time, replacement, replacementGroup, name, delay);

                // The replacement's index supplies its Id and Size, which become the class and
                // shift arguments of WriteRecordSimple.
                replacementIndex = FindLayerIndex(incidents, replacement);
                if (delay > 0 & releaseTime <= time & incidents[replacementIndex].Rate <= time)
                {
                    RevertShiftOverride(incidents, replacement);
                    LogCoverReleased(releaseTime, replacement);
                }
                else
                {
                    // releaseTime and the replacement name go to CoverRequestAddUnSet on the
                    // current cover table.
                    RemoveCoverRequest(releaseTime, replacement);
                }

                // The duration argument is releaseTime, the absolute time at which the cover ends.
                // Example: if time is 0.5 and releaseTime is 0.5625, the record lasts 0.0625 days,
                // which is 90 minutes.
                WriteRecordSimple(currentIncidentNo, replacementGroup, groupX, groupY, name, x, y, incidents[replacementIndex].Id, time, releaseTime, (int)incidents[replacementIndex].Size, delay);
            }
        }
    }

    /// <summary>
    /// Replaces the cover table. The old table is always dropped, and a new one is created only
    /// when Count.ju reports rows. groupKey is empty after the call unless creation succeeded, and
    /// the cover methods that test groupKey then do nothing.
    /// </summary>
    private static void RebuildCoverTable()
    {
        DropCoverTable();

        if (ModellerUtilities.Database.Count(Count.ju, string.Empty, string.Empty) > 0)
        {
            if (ModellerUtilities.Database.CreateTable(null, TableType.jx, string.Empty, string.Empty))
            {
                // The created table or view name becomes groupKey, the key that every later cover
                // call passes to the database.
                groupKey = ModellerUtilities.Database.CreatedTableOrView;
                return;
            }

            // Unable to create the table
            groupKey = string.Empty;
            // On failure an alert is shown and groupKey stays empty.
            ShowAlert("NOT writing result set 'Management_vehicles' (check name spec and for table with same name existing in database, possibly inside another application)", MessageBoxIcon.Exclamation);
        }
    }

    private static void DropCoverTable()
    {
        // Clearing groupKey after the drop makes a second call do nothing.
        if (!string.IsNullOrEmpty(groupKey))
        {
            ModellerUtilities.Database.DropTable(groupKey);
            groupKey = string.Empty;
        }
    }

    /// <summary>
    /// Queues a cover request that falls due delay minutes after time. Example: time 0.5 and delay
    /// 30 give 0.5 + 30/1440 = 0.520833. The unshifted delay is stored too and later passed to
    /// ReallocateCover. groupKey is used as it stands, so RebuildCoverTable must have created the
    /// table first.
    /// </summary>
    private static void AddCoverRequest(double time, string name, double x, double y, int delay)
    {
        ModellerUtilities.Database.CoverRequestAddSet(groupKey, (time + delay / 1440.0), name, x, y, delay);
    }

    /// <summary>
    /// Passes the time and name to CoverRequestAddUnSet on the current cover table, with no check
    /// of groupKey.
    /// </summary>
    private static void RemoveCoverRequest(double time, string name)
    {
        ModellerUtilities.Database.CoverRequestAddUnSet(groupKey, time, name);
    }

    /// <summary>
    /// Processes the cover requests that Select.bg returns for time. A Set row calls
    /// ReallocateCover at the row's own time, and an Unset row reverts the named unit once it is
    /// free. Handled ids are deleted in one call at the end, so unhandled rows stay for a later
    /// call.
    /// </summary>
    private static void ApplyCoverEvents(List<Incident> incidents, List<Allocation> allocations, double time)
    {
        int row;
        System.Data.DataTable requests;

        System.Collections.Generic.List<int> handled = new System.Collections.Generic.List<int>();

        // Get all waiting requests which reference a time before the current time
        requests = ModellerUtilities.Database.GetData(Select.bg, groupKey, time.ToString());

        {
            row = 0;
            string kind, name;
            int requestId;
            int lastRow = requests.Rows.Count - 1;
            for (; row <= lastRow; row++)
            {
                requestId = Convert.ToInt32(requests.Rows[row][0]);
                double requestTime = Convert.ToDouble(requests.Rows[row][1]);

                // Column 2 is 'Set' or 'Unset'
                kind = requests.Rows[row][2] as string;
                if (kind != null)
                {
                    // The comparisons are ordinal and case-sensitive. Any other text leaves the
                    // row unhandled.
                    if (kind == "Set")
                    {
                        string coverName = Convert.ToString(requests.Rows[row][4]);
                        double coverX = Convert.ToDouble(requests.Rows[row][5]);
                        double coverY = Convert.ToDouble(requests.Rows[row][6]);
                        int delay = Convert.ToInt32(requests.Rows[row][7]);

                        ReallocateCover(incidents, allocations, coverName, coverX, coverY, requestTime, delay);
                        // A Set row is always marked handled, even when ReallocateCover found no
                        // replacement.
                        handled.Add(requestId);
                    }
                    else if (kind == "Unset")
                    {
                        name = Convert.ToString(requests.Rows[row][3]);

                        foreach (Incident incident in incidents)
                        {
                            // The unit must be free at time by both Average and Rate. If no
                            // incident qualifies, the Unset row is kept and tried again on a later
                            // call. The last test is joined with &, so both sides are evaluated.
                            if (CultureInfo.CurrentCulture.CompareInfo.Compare(incident.Name ?? string.Empty, name ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 && incident.Average <= time & incident.Rate <= time)
                            {
                                // Return the resource
                                RevertShiftOverride(incidents, name);
                                // The release is logged at the unit's Average time, not at the
                                // processing time.
                                LogCoverReleased(incident.Average, name);

                                // Add to the list of handled requests so they can be deleted afterwards
                                handled.Add(requestId);
                                // Only the first matching incident is reverted for each row.
                                break;
                            }
                        }
                    }
                }
            }
        }

        // Rows are deleted after the loop, so the table does not change while requests is being
        // read.
        ModellerUtilities.Database.Delete(Delete.bb, groupKey, handled);
    }

    /// <summary>
    /// Reverts every remaining cover request, logging each release, then deletes the rows and drops
    /// the cover table. Unlike ApplyCoverEvents, it does not check whether a unit is free.
    /// </summary>
    private static void ReleaseCoverRequests(System.Collections.Generic.List<Incident> incidents)
    {
        // Nothing to do without a cover table
        if (string.IsNullOrEmpty(groupKey))
        {
            return;
        }

        int row;
        System.Data.DataTable requests = ModellerUtilities.Database.GetData(Select.bh, groupKey);

        string name;
        // Read all waiting requests in order
        System.Collections.Generic.List<int> handled = new System.Collections.Generic.List<int>();

        {
            row = 0;
            int lastRow = requests.Rows.Count - 1;
            for (; row <= lastRow; row++)
            {
                int requestId = Convert.ToInt32(requests.Rows[row][0]);
                Convert.ToDouble(requests.Rows[row][1]);
                // Here column 2 holds the unit name, while ApplyCoverEvents reads the name from
                // column 3 of Unset rows. The two methods use different selections, Select.bh and
                // Select.bg.
                name = Convert.ToString(requests.Rows[row][2]);

                int index = FindLayerIndex(incidents, name);

                // The release is logged at the unit's Average, which is read before
                // RevertShiftOverride runs.
                double releaseTime = incidents[index].Average;
                RevertShiftOverride(incidents, name);
                LogCoverReleased(releaseTime, name);

                // Add to the list of handled requests so they can be deleted afterwards
                handled.Add(requestId);
            }
        }

        ModellerUtilities.Database.Delete(Delete.bb, groupKey, handled);

        // Dropping the table empties groupKey, so later cover calls that test it do nothing until
        // RebuildCoverTable runs again.
        DropCoverTable();
    }

    /// <summary>
    /// Records a cover assignment in the output named by eventOutputName.
    /// </summary>
    private static void LogCoverAssigned(double time, string vehicle, string group, string name, int delay)
    {
        ModellerUtilities.Database.CoverEventOutputAssign(eventOutputName, time, vehicle, group, name, delay);
    }

    /// <summary>
    /// Records a unit's release at the given time in the same eventOutputName output.
    /// </summary>
    private static void LogCoverReleased(double time, string vehicle)
    {
        ModellerUtilities.Database.CoverEventOutputReleased(eventOutputName, time, vehicle);
    }

    /// <summary>
    /// Records that no replacement was found for name, with the time and delay.
    /// </summary>
    private static void LogCoverNoneAvailable(double time, string name, int delay)
    {
        ModellerUtilities.Database.CoverEventOutputNoneAvailable(eventOutputName, time, name, delay);
    }

    /// <summary>
    /// Returns true when every non-blank Description matches an allocation Caption, ignoring case.
    /// Otherwise it lists the unmatched descriptions and asks the operator. In ExportMode 0 the
    /// Yes/No answer decides; in any other mode the message is logged and true is returned.
    /// </summary>
    private static Boolean ConfirmUnknownLocations(System.Collections.Generic.List<Incident> incidents, System.Collections.Generic.List<Allocation> allocations)
    {
        // Return false if not all described resources are known
        System.Text.StringBuilder message;
        Boolean confirmed;
        System.Collections.Generic.List<string> unknown = new System.Collections.Generic.List<string>();

        confirmed = true;
        bool known;
        foreach (Incident incident in incidents)
        {
            if (!string.IsNullOrWhiteSpace(incident.Description))
            {
                known = false;
                foreach (Allocation allocation in allocations)
                {
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(allocation.Caption ?? string.Empty, incident.Description ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                    {
                        known = true;
                        break;
                    }
                }

                if (!known)
                {
                    confirmed = false;
                    // The duplicate check is case-sensitive while the match above ignores case, so
                    // descriptions that differ only in case are both listed.
                    if (!unknown.Contains(incident.Description))
                    {
                        unknown.Add(incident.Description);
                    }
                }
            }
        }

        // Warn and request that the operator fix it
        if (!confirmed)
        {
            message = new StringBuilder("An incident has been found which requires the following non-clear callsigns...");
            // The names are sorted and each is printed on its own tab-indented line after the
            // heading.
            unknown.Sort();
            foreach (string name in unknown)
            {
                message.Append('\n');
                message.Append('\t');
                message.Append(name);
            }
            message.Append('\n');
            message.Append('\n');
            message.Append("Mo1OJJI or cancel (yes=repair, no=leave incident undispatched)?");

            // Any nonzero ExportMode is treated as command line mode: the message is logged and
            // yes is assumed.
            if ((int)ModellerUtilities.ExportMode == 0)
            {
                confirmed = ModellerUtilities.ShowMessage(message.ToString(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
            }
            else
            {
                ModellerUtilities.WriteLogRaw(message.ToString());
                ModellerUtilities.WriteLogRaw("Command line mode: assuming yes");
                confirmed = true;
            }
        }
        return confirmed;
    }

    /// <summary>
    /// Logs a header and then one line per incident describing its shift state at time. With quiet
    /// set, nothing is written, though each line is still built.
    /// </summary>
    private static void ReportShiftStatus(System.Collections.Generic.List<Incident> incidents, double time, string header, Boolean quiet)
    {
        if (!quiet)
        {
            ModellerUtilities.WriteLogRaw(header);
            ModellerUtilities.WriteLogRaw("\n  ");
        }

        string status;
        System.Text.StringBuilder line;
        string remaining;

        foreach (Incident incident in incidents)
        {
            line = new StringBuilder();

            double shiftTime = -1;
            // Size truncated to int is the shift id, as in GetShiftOffset. timeInShift's return
            // value decides between the in-shift states and "n/a".
            Boolean inShift = shifts.timeInShift((int)incident.Size, time, ref shiftTime);
            status = string.Empty;
            remaining = "";

            if (inShift)
            {
                // Inside a shift, a Rate after time means an outstanding commitment. If Rate
                // equals Ratio it is reported as mutual aid; otherwise the status is its Offset,
                // with the remaining time.
                if (incident.Rate > time)
                {
                    // Something outstanding
                    if (incident.Rate == incident.Ratio)
                    {
                        status = "mutual aid";
                    }
                    else
                    {
                        long offset = incident.Offset;
                        status = offset.ToString();
                        // remaining converts the day difference with FromOADate and wraps the
                        // default DateTime text in a TIMETOSTR expression. Example: 0.25 days
                        // becomes a DateTime six hours after the OLE Automation epoch.
                        remaining = string.Format("TIMETOSTR('yyyy-mm-dd hh:mm:ss', '{0}')", DateTime.FromOADate(incident.Rate - time));
                    }
                }
                else
                {
                    status = "location";
                }
            }
            else
            {
                status = "n/a";
            }

            // The format uses indexes 3, 0, 1, 2 and 5: Description, a tab, Name, "is", Code and
            // remaining in brackets. Example: Description "B1", Name "V1" and Code "C" with
            // nothing remaining give "B1<tab>V1 is C (time )".
            line.AppendFormat("{3}{0} {1} is {2} (time {5})", "\t", incident.Name, incident.Code, incident.Description, status, remaining);

            if (!quiet)
            {
                ModellerUtilities.WriteLogRaw(line.ToString());
            }
        }
    }
}
