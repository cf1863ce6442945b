/*
 * Simulates dispatching of units to incidents, with every time held as an OLE Automation date in
 * days and minute values divided by 1440 before they are added. FindNearestUnit, CountUnitsInState
 * and TallyUnitsByStatus scan the unit list to pick or count units by group, description, shift
 * and the Rate time at which each unit is free again. DispatchIncident mobilises the chosen unit
 * and then each queued entry in the shared activeItems list, then asks for cover at the affected
 * locations and clears that list. So callers must fill activeItems before each call. MobiliseUnit
 * works out the mobilised, in-attendance and back-at-base times, looks for a dual-staffing partner
 * and writes the row to the simulation table. CreateRouteOverlay sets up a display overlay for one
 * incident.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;
using Talbenor.SIS.GisLink.Library;
using System.Data;
using System.Text;
using System.Globalization;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json;

static partial class AppUtilities
{
    /// <summary>
    /// Picks, among units whose Id is in groupIds and which are in shift at time, the one with the
    /// smallest wait plus travel, both in days. It returns that unit's Name, or an empty string
    /// when none qualifies.
    /// </summary>
    private static String FindNearestUnit(List<Incident> units, double time, List<int> groupIds, double x, double y, ref string description, ref double unitX, ref double unitY, ref double waitTime, ref double load, ref double shiftTime)
    {
        double bestWait, wait;
        string bestName = string.Empty;

        // Large sentinels, so the first in-shift candidate always beats the starting sum of
        // 20,000,000.
        bestWait = 10000000;
        double travel;
        double bestTravel = 10000000;
        string bestDescription = string.Empty;
        double bestX = 0;
        double bestY = 0;
        double bestShift = 0;

        foreach (Incident unit in units)
        {
            if (groupIds.Contains(unit.Id))
            {
                // Rate is the time the unit becomes free, so a unit that is already free gets a
                // wait of zero. For example, Rate 0.51 and time 0.50 give a wait of 0.01 days,
                // about 14.4 minutes.
                wait = unit.Rate - time;
                if (wait < 0)
                {
                    wait = 0;
                }

                // This is a quick pre-filter on wait against the best wait plus travel. The real
                // choice below compares wait plus travel.
                if (wait <= bestWait + bestTravel)
                {
                    travel = 0;
                    bool inShift = false;
                    double shiftOffset = 0;
                    // Units out of shift keep inShift false and are never chosen. The shift offset
                    // from the shift table is added to the scaled distance as extra minutes.
                    if (shifts.timeInShift((int)unit.Size, time, ref shiftOffset))
                    {
                        inShift = true;
                        travel = ModellerUtilities.DistanceScaled(x, y, unit.Length, unit.Width, unit.Load) + shiftOffset;
                        // Minutes to days. For example, distance 10 plus offset 2 gives 12/1440 ≈
                        // 0.00833 days, so with the wait above the total is ≈ 0.01833.
                        travel = travel / 1440;
                    }

                    // The strict less-than keeps the earlier unit in the list when two totals tie.
                    if ((inShift == true) && (wait + travel < bestWait + bestTravel))
                    {
                        bestTravel = travel;
                        bestWait = wait;
                        bestName = unit.Name;
                        bestX = unit.Length;
                        bestY = unit.Width;
                        bestDescription = unit.Description;
                        bestShift = shiftOffset;
                        // load is written to the caller each time a better unit is found. The
                        // other outputs are copied only after the loop.
                        load = unit.Load;
                    }
                }
            }
        }

        // When no unit qualifies, description, unitX, unitY, waitTime and shiftTime are left as
        // the caller passed them, so callers must check for an empty return.
        if (!string.IsNullOrEmpty(bestName))
        {
            if (bestWait < 0)
            {
                bestWait = 0f;
            }

            waitTime = bestWait;
            description = bestDescription;
            unitX = bestX;
            unitY = bestY;
            shiftTime = bestShift;
        }

        return bestName;
    }

    /// <summary>
    /// Returns the Load of the first unit whose Id matches, or 30 when no unit matches.
    /// </summary>
    private static double GetTurnoutTime(List<Incident> units, int id)
    {
        double turnout = 0;

        turnout = 30;

        foreach (Incident unit in units)
        {
            if (unit.Id == id)
            {
                turnout = unit.Load;
                break;
            }
        }

        return turnout;
    }

    /// <summary>
    /// Counts units whose Description matches the given one, optionally limited to one Id and to
    /// units flagged IsDefault.
    /// </summary>
    private static int CountUnitsInState(List<Incident> units, string description, int id, bool defaultOnly)
    {
        int count = 0;

        count = 0;
        foreach (Incident unit in units)
        {
            // Culture-aware, ignoring case, kana type and width. A null description on either side
            // compares as an empty string, so null matches "".
            if (string.Compare(unit.Description ?? "", description ?? "", CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                // Only a positive id restricts by Id. Zero or a negative id counts matching units
                // of any Id.
                if (id > 0)
                {
                    if (unit.Id == id)
                    {
                        if (defaultOnly)
                        {
                            if (unit.IsDefault)
                            {
                                count += 1;
                            }
                        }
                        else
                        {
                            count += 1;
                        }
                    }
                }
                else if (defaultOnly)
                {
                    if (unit.IsDefault)
                    {
                        count += 1;
                    }
                }
                else
                {
                    count += 1;
                }
            }
        }

        return count;
    }

    /// <summary>
    /// Resets the three counters and then puts each matching unit into exactly one of busy,
    /// available or off shift at the given time.
    /// </summary>
    private static void TallyUnitsByStatus(List<Incident> units, string description, int id, double time, ref int busy, ref int available, ref int offShift, List<string> availableNames)
    {
        busy = 0;
        available = 0;
        offShift = 0;

        foreach (Incident unit in units)
        {
            // A unit matches on Description and either the exact Id or, when id is -1, any unit
            // with IsReadOnly set.
            if (string.Compare(unit.Description ?? "", description ?? "", CultureInfo.CurrentCulture,
                CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 &&
                (unit.Id == id | (id == -1 & unit.IsReadOnly)))
            {
                // A unit whose Rate equals time still counts as busy. Only a Rate strictly before
                // time makes it free.
                if (unit.Rate < time)
                {
                    double shiftOffset = -1;
                    if (shifts.timeInShift((int)unit.Size, time, ref shiftOffset))
                    {
                        available++;
                        // availableNames is optional, and names are added only when a list is
                        // passed.
                        availableNames?.Add(unit.Name);
                    }
                    else
                    {
                        offShift++;
                    }
                }
                else
                {
                    busy++;
                }
            }
        }
    }

    /// <summary>
    /// Mobilises the primary vehicle and then each queued active item for the same incident, then
    /// raises cover moves for every location that lost a unit.
    /// </summary>
    private static void DispatchIncident(List<Incident> units, List<Allocation> allocations, string vehicleId, string location, double distance, long incidentNo, double startTime, double returnTime, string tableName,
        double waitTime, string lifeRisk, string originalType, double additionalTime, double incidentX, double incidentY, int index, double travelTime)
    {
        Allocation allocation;
        List<string> locations;
        double routeDistance = distance;
        double routeCost;
        double routeTime = travelTime;
        if (secondaryDatabase != null)
        {
            // routeTime is replaced by the out value whether or not the route lookup succeeds.
            // Only the distance falls back to the straight-line value when the cost is negative.
            routeCost = secondaryDatabase.GetRouteCost(location, incidentNo.ToString(), GetIncidentCount(index), startTime, out routeTime);
            if (routeCost >= 0)
            {
                routeDistance = routeCost;
            }
            else
            {
                ModellerUtilities.WriteLogLine("Error getting route distance for " + location + " to " + incidentNo + ", falling back to as-the-crow-flies distance of " + distance.ToString(), false);
            }
        }

        // The primary unit is flagged as part of a multi-unit response whenever active items are
        // queued. Note that the route distance is passed on as MobiliseUnit's duration.
        WriteRecord(currentIncidentNo, location, incidentX, incidentY, incidentNo, originalType, index, startTime, returnTime, (int)units[FindLayerIndex(units, vehicleId)].Size, activeItems.Count > 0, vehicleId);
        MobiliseUnit(units, vehicleId, location, routeDistance, incidentNo, startTime, returnTime, tableName, waitTime, lifeRisk, originalType, additionalTime, activeItems.Count > 0, routeTime);

        foreach (ActiveItem item in activeItems)
        {
            WriteRecord(currentIncidentNo, item.GetSecondText(), incidentX, incidentY, incidentNo, originalType, index, startTime, returnTime, (int)units[FindLayerIndex(units, item.GetFirstText())].Size, true, item.GetFirstText());
            // Each item supplies the vehicle id, location, duration, additional time and travel
            // time, and is always mobilised as a replacement.
            MobiliseUnit(units, item.GetFirstText(), item.GetSecondText(), item.GetFirstValue(), incidentNo, startTime, returnTime, tableName, waitTime, lifeRisk, originalType, item.GetSecondValue(), true, item.GetThirdValue());
        }

        if (AnyItemActive(units, allocations))
        {
            // Distinct set of locations: the primary location first, then each item location not
            // already present.
            locations = new List<string>();
            locations.Add(location);
            foreach (ActiveItem item in activeItems)
            {
                if (!locations.Contains(item.GetSecondText()))
                {
                    locations.Add(item.GetSecondText());
                }
            }

            foreach (string name in locations)
            {
                allocation = FindLinkByName(allocations, name);
                // A negative Level means no cover action for that location.
                if (allocation.Level >= 0)
                {
                    string resourceName = string.Empty;
                    double resourceTime = 0;
                    if (TryAssignResource(units, -1, allocation.Caption, startTime, ref resourceName, ref resourceTime))
                    {
                        // Level 0 reallocates cover at once at startTime. Any higher level is
                        // queued as a cover request carrying that level.
                        if (allocation.Level == 0)
                        {
                            ReallocateCover(units, allocations, allocation.Caption, allocation.Amount, allocation.Weight, startTime, 0);
                        }
                        else
                        {
                            AddCoverRequest(startTime, allocation.Caption, allocation.Amount, allocation.Weight, allocation.Level);
                        }
                    }
                }
            }
        }

        // Emptied so the next dispatch does not mobilise these items again.
        activeItems.Clear();
    }

    /// <summary>
    /// Computes one unit's mobilisation timeline and records it. For enabled layers it first looks
    /// for a partner unit to dual-staff the vehicle.
    /// </summary>
    private static void MobiliseUnit(List<Incident> units, string vehicleId, string location, double duration, long incidentNo, double startTime, double returnTime, string tableName, double waitTime,
        string lifeRisk, string originalType, double additionalTime, bool isReplacement, double travelTime)
    {
        string dualStaffedBy;
        int unitIndex;
        double turnout, backAtBase;

        double wait = waitTime;
        // Sets the vehicle's shift code for the location before any partner search.
        SetShiftCode(ref units, vehicleId, location, false);
        dualStaffedBy = string.Empty;
        if (IsLayerEnabled(units, vehicleId))
        {
            unitIndex = FindLayerIndex(units, vehicleId);
            double bestTime = 99999.99;
            // First partner search: for each group the resource with the lowest time wins, and
            // that time becomes the extra turnout.
            foreach (int group in units[unitIndex].Groups)
            {
                string partnerName = string.Empty;
                double partnerTime = 0;
                if (TryAssignResource(units, group, units[unitIndex].Description, startTime, ref partnerName, ref partnerTime))
                {
                    if (partnerTime < bestTime)
                    {
                        bestTime = partnerTime;
                        dualStaffedBy = partnerName;
                        additionalTime = bestTime;
                    }
                }
            }

            // Second search, only if the first failed: the first group with a free slot in the
            // location's zone that has an in-shift resource. Its offset becomes the extra turnout.
            if (string.IsNullOrEmpty(dualStaffedBy))
            {
                Allocation zone = FindZone(location);
                foreach (int group in units[unitIndex].Groups)
                {
                    if (IsSlotAvailable(zone, group))
                    {
                        double offset = 0;
                        string resource = FindResourceForShiftTime(units, group, startTime, ref offset);
                        if (!string.IsNullOrEmpty(resource))
                        {
                            SetShiftCode(ref units, resource, location, false);
                            dualStaffedBy = resource;
                            additionalTime = offset;
                            break;
                        }
                    }
                }
            }

            // Third search: candidate ranking per group, where the lowest score wins and the
            // partner's shift offset at startTime becomes the extra turnout.
            if (string.IsNullOrEmpty(dualStaffedBy))
            {
                List<Candidate> candidates = new List<Candidate>();
                double bestScore = 999999.99;
                foreach (int group in units[unitIndex].Groups)
                {
                    string candidateName = string.Empty;
                    string partnerName = string.Empty;
                    double score = 0;
                    double candidateValue = 0;
                    BuildCandidateRanking(Entries, units, units[unitIndex].Length, units[unitIndex].Width, Entries.Count, group, startTime, candidates);
                    if (TryGetBestCandidate(candidates, ref candidateName, ref score, ref partnerName, ref candidateValue))
                    {
                        if (score < bestScore)
                        {
                            bestScore = score;
                            dualStaffedBy = partnerName;
                            additionalTime = GetShiftOffset(partnerName, startTime);
                        }
                    }
                }
            }

            if (string.IsNullOrEmpty(dualStaffedBy))
            {
                // Last search: the incident coordinates are read from row 0, columns 0 and 1, of
                // the constants table. The partner with the shortest wait is chosen.
                System.Data.DataTable constants = ModellerUtilities.Database.GetData(Select.OD_GisConstant, incidentNo.ToString());
                double bestWait = 999999.99;
                foreach (int group in units[unitIndex].Groups)
                {
                    string description = string.Empty;
                    double unitX = 0;
                    double unitY = 0;
                    double unitWait = 0;
                    double load = 0;
                    double shiftTime = 0;
                    string vehicle = FindNextVehicle(units, startTime, group, Convert.ToDouble(constants.Rows[0][0]), Convert.ToDouble(constants.Rows[0][1]), ref description, ref unitX, ref unitY, ref unitWait, ref load, ref shiftTime);
                    if (!string.IsNullOrEmpty(vehicle))
                    {
                        if (unitWait < bestWait)
                        {
                            bestWait = unitWait;
                            dualStaffedBy = vehicle;
                            // Here the partner's own wait is added on top of the wait passed in,
                            // which delays mobilisation.
                            wait = waitTime + unitWait;
                            additionalTime = shiftTime;
                        }
                    }
                }
            }
        }

        double start = startTime;
        turnout = 0;
        // Turnout comes from the partner when one was found, else from the vehicle itself. On
        // failure an alert is shown and turnout stays 0.
        if (string.IsNullOrEmpty(dualStaffedBy))
        {
            if (!TryGetShiftValue(units, vehicleId, ref turnout))
            {
                ShowAlert(EmbeddedStringLoader.GetString(942297652), MessageBoxIcon.Hand);
            }
        }
        else if (!TryGetShiftValue(units, dualStaffedBy, ref turnout))
        {
            ShowAlert(EmbeddedStringLoader.GetString(942297652), MessageBoxIcon.Hand);
        }

        turnout = turnout + additionalTime;
        // Turnout and duration are minutes and are turned into days. For example, 2 minutes is
        // 0.001389 days, so start 45000.5 with wait 0 and duration 10 gives in attendance ≈
        // 45000.5083.
        turnout = turnout / 1440;
        double mobilised = start + turnout + wait;
        double inAttendance = mobilised + duration / 1440;
        // returnTime is added unchanged, so it must already be in days.
        backAtBase = inAttendance + returnTime; // time back at base

        if (!string.IsNullOrEmpty(tableName))
        {
            // Wait is turned back from days into minutes. The Distance column receives the travel
            // time, not the route distance.
            DbGeneric.MO_Parameters parameters = new DbGeneric.MO_Parameters(start, backAtBase)
            {
                IncidentNo = (int)incidentNo,
                VehicleId = vehicleId,
                Mobilised = mobilised,
                InAttendance = inAttendance,
                WaitInMinutes = wait * 24 * 60,
                LifeRiskCategory = lifeRisk,
                IncidentTypeOriginal = originalType,
                Distance = travelTime,
                RecordId = currentRowId
            };
            if (!string.IsNullOrEmpty(dualStaffedBy))
            {
                parameters.DualStaffedBy = dualStaffedBy;
            }

            if (isReplacement)
            {
                // Replacement mobilisations are tagged so they can be told apart from the primary
                // unit.
                parameters.RepN = "RepPAS";
            }

            ModellerUtilities.Database.UpdateTable(Update.ES_CurrentSimulation, tableName, parameters);
        }

        // The vehicle is marked out until backAtBase against the incident. A partner is marked out
        // for the same span with incident number -1.
        RecordShiftTimeOut(ref units, vehicleId, backAtBase, incidentNo);
        if (!string.IsNullOrEmpty(dualStaffedBy))
        {
            RecordShiftTimeOut(ref units, dualStaffedBy, backAtBase, -1);
        }
        // The log line labelled "Mob:" shows the back-at-base time.
        if (hasPending)
        {
            StringBuilder log = new StringBuilder("Incident: ");
            log.Append(location);
            log.Append(", ");
            log.Append("Vehicle: ");
            log.Append(vehicleId);
            log.Append(", ");
            log.Append("Incident No.: ");
            log.Append(incidentNo.ToString());
            log.Append(", ");
            log.Append("Start: ");
            log.Append(DateTime.FromOADate(start));
            log.Append(", ");
            log.Append("Mob: ");
            log.Append(DateTime.FromOADate(backAtBase));
            ModellerUtilities.WriteLogLine(log.ToString(), false);
        }

        if (pendingWarning)
        {
            StringBuilder warning = new StringBuilder();
            warning.AppendFormat("{0}: {1} ({2}) is available for next allocation {3} at {4}", 
                "MDTAvailableForNextAllocation", 
                vehicleId, 
                units[FindLayerIndex(units, vehicleId)].Code,
                location, 
                "at", 
                DateTime.FromOADate(backAtBase - startTime));
            ModellerUtilities.WriteLogRaw(warning.ToString());
        }
    }

    /// <summary>
    /// Adds a display overlay and, when both identifiers are given, attaches an IncidentSymbols
    /// schema column filtered on them. It returns the overlay handle, or -1 when the overlay could
    /// not be added.
    /// </summary>
    private static Int32 CreateRouteOverlay(
      string overlayName,
      string incidentId,
      string incident)
    {
        Int32 overlay = ModellerUtilities.Database.AddOverlay(desktop, overlayName, overlayName, string.Empty, 1, true);
        if (overlay != -1)
        {
            StringBuilder filter = new StringBuilder("IncidentID:");
            filter.Append(incidentId);
            filter.Append(",Incident:");
            filter.Append(incident);
            // The overlay is still returned without schema changes when either identifier is null
            // or empty.
            if (!(string.IsNullOrEmpty(incident) | string.IsNullOrEmpty(incidentId)))
            {
                // Order matters here: the schema is copied from the overlay and loaded, then
                // edited, stored, and finally set back on the overlay.
                DesktopBridge.GetOverlaySchema(desktop, overlay, "IncidentSymbols");
                DesktopBridge.LoadSchema(desktop, "IncidentSymbols");
                // ReportId is shared static state, overwritten by each call and then used for both
                // schema edits.
                ReportId = desktop.GetInt(11, 0, "08E53E76-D43F-4ba0-8714-3BF60BA29C62");
                DesktopBridge.InsertSchemaColumn(desktop, filter.ToString(), ReportId);
                DesktopBridge.SafeSetString(desktop, 12, ReportId, "2A93E754-89C8-4735-84CE-704B0EBD59E1", "incNo");
                DesktopBridge.StoreSchema(desktop, "IncidentSymbols");
                DesktopBridge.SetOverlaySchema(desktop, overlay, "IncidentSymbols");
            }
        }

        return overlay;
    }
}
