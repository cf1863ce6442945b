using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Text;
using System.Windows.Forms;
using Talbenor.WorkloadModeller.Database;
using WorkloadModeller;

/// <summary>
/// The shift and resource-assignment piece of the model: loading the resources and stations of a
/// run, and finding, placing and releasing the vehicles as incidents are replayed. A resource is an
/// Incident record: Name is the vehicle id, Id its class, Code the class name, Description its
/// current base, Length and Width that base's position, Size its shift, Load the class speed (mph),
/// MaxValue the class attendance target (minutes), Cost its own turnout allowance (minutes), Rate
/// the time it is next free, Offset the incident it attends, IsDefault set once it has been used
/// from a base, Notes its home base while it covers another, Average the end of that cover and
/// Label the standby base it was sent to. A station is an Allocation: Caption its id, Category its
/// name, Amount and Weight its position, Score its turnout delay, RowIndexes and ColumnIndexes the
/// class and capacity of each slot, StartRow its appliance limit (-1 none) and Level when cover is
/// supplied after (-1 never).
/// </summary>
internal static partial class AppUtilities
{
    private const CompareOptions ShiftTextCompare = CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth;

    /// <summary>
    /// Resource table whose class names ResolveResourceIds last read, and those names with their
    /// class keys, so a run reads the table once rather than once per incident.
    /// </summary>
    private static string resolvedTable = null;

    private static List<KeyValuePair<string, int>> resolvedClasses = new List<KeyValuePair<string, int>>();

    private static bool SameText(string left, string right)
    {
        return string.Compare(left ?? string.Empty, right ?? string.Empty, CultureInfo.CurrentCulture, ShiftTextCompare) == 0;
    }

    private static object ColumnValue(DataRow row, string column)
    {
        if (!row.Table.Columns.Contains(column))
        {
            return DBNull.Value;
        }
        return row[column];
    }

    private static double ColumnDouble(DataRow row, string column, double fallback)
    {
        object value = ColumnValue(row, column);
        return value == DBNull.Value ? fallback : Convert.ToDouble(value);
    }

    /// <summary>
    /// Loads the vehicles of the resource table into records, with their class, shift and base, and
    /// rejects the set when a vehicle names a class or a shift the database does not hold. The two
    /// selections are left as the caller gave them.
    /// </summary>
    private static bool LoadAndValidateShifts(string resourceTable, List<Incident> records, ref ModelSelection firstSelection, ref ModelSelection secondSelection)
    {
        records.Clear();
        if (shifts == null)
        {
            shifts = new ClassShifts();
        }
        if (!shifts.loadShifts())
        {
            return false;
        }
        listOfVehicleClasses classes = new listOfVehicleClasses();
        List<int> accompanying = GetAccompanyingShiftIds(null);
        // The routing expression of each class comes from the route-cost database, open only when
        // the run routes by it.
        bool routedByDatabase = IsTextEqual(RouteMode, EmbeddedStringLoader.GetString(942362173)) && primaryDatabase != null;
        DataTable table = ModellerUtilities.Database.GetData(Select.ResourceSetTemplate, resourceTable);
        List<string> rejected = new List<string>();
        foreach (DataRow row in table.Rows)
        {
            string vehicleId = Convert.ToString(row[EmbeddedStringLoader.GetString(942364133)]);
            string className = Convert.ToString(row[EmbeddedStringLoader.GetString(942364149)]);
            string shiftName = Convert.ToString(row[EmbeddedStringLoader.GetString(942376138)]);
            vehicleClass vc = classes.items.Find(item => SameText(item.name, className));
            int shiftId = string.IsNullOrWhiteSpace(shiftName) ? -1 : shifts.getShiftId(shiftName);
            if (vc == null || shiftId == -1)
            {
                rejected.Add(string.Format("{0} ({1}, {2})", vehicleId, className, shiftName));
                continue;
            }
            Incident record = new Incident();
            record.Name = vehicleId;
            record.Id = vc.ClassKey;
            record.Code = vc.name;
            record.Description = Convert.ToString(row[EmbeddedStringLoader.GetString(942364032)]);
            record.Size = shiftId;
            record.Load = vc.averageMPH;
            record.MaxValue = vc.inAttendanceTarget;
            record.IsVisible = vc.isDualStaffed;
            record.Groups = new List<int>(vc.resourcedBy);
            record.IsReadOnly = accompanying.Contains(vc.ClassKey);
            record.Priority = routedByDatabase ? primaryDatabase.GetRoutingExpressionId(vc.ClassKey) : 0;
            record.Offset = -1;
            record.Notes = string.Empty;
            record.Label = string.Empty;
            GetZoneCoordinates(record.Description, ref record.Length, ref record.Width);
            records.Add(record);
        }
        if (rejected.Count > 0)
        {
            StringBuilder message = new StringBuilder("These resources name a vehicle class or a shift that is not in the database:");
            foreach (string item in rejected)
            {
                message.Append('\n');
                message.Append(item);
            }
            ShowAlert(message.ToString(), MessageBoxIcon.Exclamation);
            return false;
        }
        if (records.Count == 0)
        {
            ShowAlert("The resource set holds no resources: " + resourceTable, MessageBoxIcon.Exclamation);
            return false;
        }
        return true;
    }

    /// <summary>
    /// Loads the stations of the station table into entries: position, delay, appliance limit,
    /// cover level and up to LastSlot + 1 class capacities. Resources already loaded take the
    /// position of their base.
    /// </summary>
    private static void GetShiftDuration(List<Allocation> entries, string stationTable)
    {
        entries.Clear();
        DataTable stations = ModellerUtilities.Database.GetData(Select.Bases_ForModelling_Full, stationTable);
        DataTable capacities = ModellerUtilities.Database.GetData(Select.BaseVehicleCapacity, stationTable);
        foreach (DataRow row in stations.Rows)
        {
            Allocation entry = new Allocation();
            entry.Caption = Convert.ToString(ColumnValue(row, "BaseId"));
            entry.Category = Convert.ToString(ColumnValue(row, "BaseName"));
            entry.Amount = ColumnDouble(row, "BaseX", 0.0);
            entry.Weight = ColumnDouble(row, "BaseY", 0.0);
            entry.Score = ColumnDouble(row, "DelayMinutes", 0.0);
            entry.StartRow = (int)ColumnDouble(row, "Max_Appliances", -1);
            entry.Level = (int)ColumnDouble(row, "CoverSuppliedAfter_Mins", -1);
            entry.RowIndexes = new int[LastSlot + 1];
            entry.ColumnIndexes = new int[LastSlot + 1];
            int slot = 0;
            foreach (DataRow capacity in capacities.Rows)
            {
                if (slot <= LastSlot && SameText(Convert.ToString(ColumnValue(capacity, "BaseId")), entry.Caption))
                {
                    entry.RowIndexes[slot] = (int)ColumnDouble(capacity, "VehicleClass", 0);
                    entry.ColumnIndexes[slot] = (int)ColumnDouble(capacity, "Capacity", 0);
                    slot++;
                }
            }
            entries.Add(entry);
        }
        for (int i = 0; i < Records.Count; i++)
        {
            Incident record = Records[i];
            GetZoneCoordinates(record.Description, ref record.Length, ref record.Width);
            Records[i] = record;
        }
    }

    /// <summary>
    /// The attendance target (minutes) of the vehicle's class, or 0 when the vehicle is unknown.
    /// </summary>
    private static double GetShiftDuration(List<Incident> resources, string vehicleId)
    {
        int index = FindLayerIndex(resources, vehicleId);
        return index < 0 ? 0.0 : resources[index].MaxValue;
    }

    /// <summary>
    /// The attendance target (minutes) of a class, from its first resource; 0 when the class has
    /// none.
    /// </summary>
    private static double GetDurationByShiftId(List<Incident> resources, int classId)
    {
        foreach (Incident resource in resources)
        {
            if (resource.Id == classId)
            {
                return resource.MaxValue;
            }
        }
        return 0.0;
    }

    /// <summary>
    /// 0 when no resource has the class, 2 when every one of them is crewed from another class and
    /// so is modelled with it, else 1.
    /// </summary>
    private static int GetResourceStatus(List<Incident> resources, int classId)
    {
        int count = 0;
        int paired = 0;
        foreach (Incident resource in resources)
        {
            if (resource.Id == classId)
            {
                count++;
                if (resource.IsVisible)
                {
                    paired++;
                }
            }
        }
        if (count == 0)
        {
            return 0;
        }
        return paired == count ? 2 : 1;
    }

    /// <summary>
    /// The keys of the classes named by an attending criterion that the resource table holds.
    /// </summary>
    private static List<int> ResolveResourceIds(string criterion, string resourceTable)
    {
        if (resolvedTable == null || !SameText(resolvedTable, resourceTable))
        {
            resolvedClasses.Clear();
            listOfVehicleClasses classes = new listOfVehicleClasses();
            foreach (DataRow row in ModellerUtilities.Database.GetData(Select.ResourceSetTemplate, resourceTable).Rows)
            {
                string className = Convert.ToString(row[EmbeddedStringLoader.GetString(942364149)]);
                vehicleClass vc = classes.items.Find(item => SameText(item.name, className));
                if (vc != null && !resolvedClasses.Exists(item => item.Value == vc.ClassKey))
                {
                    resolvedClasses.Add(new KeyValuePair<string, int>(vc.name, vc.ClassKey));
                }
            }
            resolvedTable = resourceTable;
        }
        List<int> ids = new List<int>();
        foreach (KeyValuePair<string, int> item in resolvedClasses)
        {
            if (SameText(item.Key, criterion) && !ids.Contains(item.Value))
            {
                ids.Add(item.Value);
            }
        }
        return ids;
    }

    /// <summary>
    /// Whether a resource is free at the time and its shift covers it; reaction gets the shift's
    /// reaction time in minutes.
    /// </summary>
    private static bool IsFreeInShift(Incident resource, double time, ref double reaction)
    {
        double value = 0.0;
        if (resource.Rate <= time && shifts.timeInShift((int)resource.Size, time, ref value))
        {
            reaction = value;
            return true;
        }
        return false;
    }

    /// <summary>
    /// A vehicle of the class with no base yet that is free and in shift at the time, the one with
    /// the shortest reaction first; empty when there is none.
    /// </summary>
    private static string FindResourceForShiftTime(List<Incident> resources, int classId, double time, ref double shiftTime)
    {
        string best = string.Empty;
        double bestReaction = double.MaxValue;
        foreach (Incident resource in resources)
        {
            double reaction = 0.0;
            if (resource.Id == classId && string.IsNullOrEmpty(resource.Description) && IsFreeInShift(resource, time, ref reaction) && reaction < bestReaction)
            {
                bestReaction = reaction;
                best = resource.Name;
            }
        }
        if (!string.IsNullOrEmpty(best))
        {
            shiftTime = bestReaction;
        }
        return best;
    }

    /// <summary>
    /// A vehicle of the class (-1: any accompanying class) at the station that is free and in shift
    /// at the time, the one with the shortest reaction first.
    /// </summary>
    private static bool TryAssignResource(List<Incident> resources, int classId, string station, double time, ref string resource, ref double shiftTime)
    {
        string best = string.Empty;
        double bestReaction = double.MaxValue;
        foreach (Incident item in resources)
        {
            double reaction = 0.0;
            if ((item.Id == classId || (classId == -1 && item.IsReadOnly)) && SameText(item.Description, station) && IsFreeInShift(item, time, ref reaction) && reaction < bestReaction)
            {
                bestReaction = reaction;
                best = item.Name;
            }
        }
        if (string.IsNullOrEmpty(best))
        {
            return false;
        }
        resource = best;
        shiftTime = bestReaction;
        return true;
    }

    /// <summary>
    /// Whether the named vehicle, wherever it is, is free and in shift at the time.
    /// </summary>
    private static bool TryAssignOotResource(List<Incident> resources, string vehicleId, double time, ref double shiftTime)
    {
        int index = FindLayerIndex(resources, vehicleId);
        return index >= 0 && IsFreeInShift(resources[index], time, ref shiftTime);
    }

    /// <summary>
    /// The vehicle's own turnout allowance in minutes; false when the vehicle is unknown.
    /// </summary>
    private static bool TryGetShiftValue(List<Incident> resources, string vehicleId, ref double value)
    {
        int index = FindLayerIndex(resources, vehicleId);
        if (index < 0)
        {
            return false;
        }
        value = resources[index].Cost;
        return true;
    }

    /// <summary>
    /// Ranks the stations nearest the point by straight line. Class 0 takes every station at its
    /// distance; a class takes the stations with a vehicle of it free and in shift at the time (any
    /// vehicle of it when the time is negative) at its scaled travel time; a negated class takes the
    /// stations with a free slot for it. At most maxCount are added to results.
    /// </summary>
    private static void BuildCandidateRanking(List<Allocation> allocations, List<Incident> resources, double x, double y, int maxCount, int classId, double time, List<Candidate> results)
    {
        List<Allocation> nearest = new List<Allocation>(allocations);
        nearest.Sort((a, b) => ModellerUtilities.Distance2D(x, y, a.Amount, a.Weight).CompareTo(ModellerUtilities.Distance2D(x, y, b.Amount, b.Weight)));
        int added = 0;
        foreach (Allocation station in nearest)
        {
            if (added >= maxCount)
            {
                break;
            }
            double distance = ModellerUtilities.Distance2D(x, y, station.Amount, station.Weight);
            string vehicleId = string.Empty;
            double shiftTime = 0.0;
            bool accept = false;
            double cost = distance;
            if (classId == 0)
            {
                accept = true;
            }
            else if (classId > 0)
            {
                accept = time < 0 ? CountUnitsInState(resources, station.Caption, classId, false) > 0
                    : TryAssignResource(resources, classId, station.Caption, time, ref vehicleId, ref shiftTime);
                cost = ModellerUtilities.DistanceScaled(x, y, station.Amount, station.Weight, GetTurnoutTime(resources, classId));
            }
            else
            {
                accept = CountUnitsInState(resources, station.Caption, -classId, false) < LookupSlotValue(station.Caption, -classId);
                cost = ModellerUtilities.DistanceScaled(x, y, station.Amount, station.Weight, GetTurnoutTime(resources, -classId));
            }
            if (accept)
            {
                Candidate candidate = new Candidate();
                candidate.TitleText = station.Caption;
                candidate.UnitText = vehicleId;
                candidate.MinimumValue = cost;
                candidate.MaximumValue = station.Score + shiftTime;
                candidate.StepValue = distance;
                results.Add(candidate);
                added++;
            }
        }
    }

    /// <summary>
    /// Orders candidates by cost, with the load added when costs are compared with load; a missing
    /// route (negative cost) sorts last.
    /// </summary>
    private static int CompareCandidates(Candidate first, Candidate second)
    {
        if ((first.MinimumValue < 0) != (second.MinimumValue < 0))
        {
            return first.MinimumValue < 0 ? 1 : -1;
        }
        double firstValue = first.MinimumValue;
        double secondValue = second.MinimumValue;
        if (UseCostWithLoad)
        {
            firstValue += first.MaximumValue;
            secondValue += second.MaximumValue;
        }
        return firstValue.CompareTo(secondValue);
    }

    /// <summary>
    /// Bases the vehicle at the station (or, with clear, takes it off its base) and marks it used.
    /// </summary>
    private static void SetShiftCode(ref List<Incident> resources, string vehicleId, string station, bool clear)
    {
        int index = FindLayerIndex(resources, vehicleId);
        if (index < 0)
        {
            return;
        }
        Incident resource = resources[index];
        resource.Description = clear ? string.Empty : station;
        resource.IsDefault = !clear;
        GetZoneCoordinates(resource.Description, ref resource.Length, ref resource.Width);
        resources[index] = resource;
    }

    /// <summary>
    /// Sends a vehicle with no base to a standby station.
    /// </summary>
    private static void SetShiftLabel(ref List<Incident> resources, string vehicleId, string station)
    {
        int index = FindLayerIndex(resources, vehicleId);
        if (index < 0)
        {
            return;
        }
        Incident resource = resources[index];
        resource.Label = station;
        resource.Description = station;
        GetZoneCoordinates(station, ref resource.Length, ref resource.Width);
        resources[index] = resource;
    }

    /// <summary>
    /// Marks the vehicle out until the time it is back at base, attending the incident (-1 none).
    /// </summary>
    private static void RecordShiftTimeOut(ref List<Incident> resources, string vehicleId, double backAtBase, long incidentNo)
    {
        int index = FindLayerIndex(resources, vehicleId);
        if (index < 0)
        {
            return;
        }
        Incident resource = resources[index];
        resource.Rate = backAtBase;
        resource.Offset = incidentNo;
        resources[index] = resource;
    }

    /// <summary>
    /// Moves a vehicle to cover the station until the release time, keeping its home base.
    /// </summary>
    private static void ApplyShiftOverride(List<Incident> resources, string vehicleId, string station, double releaseTime)
    {
        int index = FindLayerIndex(resources, vehicleId);
        if (index < 0)
        {
            return;
        }
        Incident resource = resources[index];
        if (string.IsNullOrEmpty(resource.Notes))
        {
            resource.Notes = resource.Description;
        }
        resource.Description = station;
        resource.Average = releaseTime;
        GetZoneCoordinates(station, ref resource.Length, ref resource.Width);
        resources[index] = resource;
    }

    /// <summary>
    /// Returns a covering vehicle to its home base.
    /// </summary>
    private static void RevertShiftOverride(List<Incident> resources, string vehicleId)
    {
        int index = FindLayerIndex(resources, vehicleId);
        if (index < 0 || string.IsNullOrEmpty(resources[index].Notes))
        {
            return;
        }
        Incident resource = resources[index];
        resource.Description = resource.Notes;
        resource.Notes = string.Empty;
        resource.Average = 0.0;
        GetZoneCoordinates(resource.Description, ref resource.Length, ref resource.Width);
        resources[index] = resource;
    }

    /// <summary>
    /// The capacity of the station's slot for the class; 0 when it has none.
    /// </summary>
    private static int LookupSlotValue(string station, int classId)
    {
        Allocation entry = FindZone(station);
        if (entry.RowIndexes == null)
        {
            return 0;
        }
        for (int slot = 0; slot <= LastSlot; slot++)
        {
            if (entry.RowIndexes[slot] == classId)
            {
                return entry.ColumnIndexes[slot];
            }
        }
        return 0;
    }

    private static int GetStationSlotValue(string station, string classId)
    {
        return LookupSlotValue(station, Convert.ToInt32(classId));
    }

    /// <summary>
    /// Sets the capacity of the station's slot for the class.
    /// </summary>
    private static void SetStationSlot(string station, int classId, int value)
    {
        Allocation entry = FindZone(station);
        if (entry.RowIndexes == null)
        {
            return;
        }
        for (int slot = 0; slot <= LastSlot; slot++)
        {
            if (entry.RowIndexes[slot] == classId)
            {
                entry.ColumnIndexes[slot] = value;
            }
        }
    }
}
