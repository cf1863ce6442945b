using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using SisHost;
using Talbenor.WorkloadModeller.Database;
using WorkloadModeller;
using Xunit;

/// <summary>The workload workbook export, here run as a batch operation.</summary>
public class PredictionJobTests
{
    private static GivenDatabase Fleet()
    {
        var db = new GivenDatabase();
        db.Tables[Select.List_RD_LK_and_RD_NT_IDs] = GivenDatabase.Table(new[] { "VehicleClass" }, new object[] { 1 });
        db.Tables[Select.pm] = GivenDatabase.Table(new[] { "VehicleClass" }, new object[] { 1 });
        db.Tables[Select.qd] = GivenDatabase.Table(new[] { "Criterion" }, new object[] { "Pump" });
        // The classes, shifts, resources and stations, in the columns their readers name.
        db.Tables[Select.SELECT_VEHICLE_CLASSES] = GivenDatabase.Table(new[] { "942366120", "942364149", "942351675", "942351650", "942352080", "942366110", "942345257" },
            new object[] { 1, "Pump", false, 8.0, 40.0, "Pump", 1 });
        db.Tables[Select.LOAD_AVL_REACTION_SHIFT_NAMES] = GivenDatabase.Table(new[] { "ShiftId", "Name", "Comment", "ShiftType", "NumberOfDays", "FirstDay" },
            new object[] { 7, "Day", DBNull.Value, 1, DBNull.Value, DBNull.Value });
        db.Tables[Select.LOAD_AVL_REACTION_SHIFTS] = GivenDatabase.Table(new[] { "ShiftId", "DayName", "DayNumber", "StartTime", "EndTime", "AdditionalReactionTime", "StaffingLevelId" },
            new object[] { 7, "Tuesday", DBNull.Value, new DateTime(1899, 12, 30, 8, 0, 0), new DateTime(1899, 12, 30, 18, 0, 0), 2.0, 100 });
        db.Tables[Select.ResourceSetTemplate] = GivenDatabase.Table(new[] { "942364133", "942364149", "942364032", "942376138" },
            new object[] { "P1", "Pump", "STN1", "Day" }, new object[] { "P2", "Pump", "STN2", "Day" });
        db.Tables[Select.Bases_ForModelling_Full] = GivenDatabase.Table(new[] { "BaseId", "BaseName", "BaseX", "BaseY", "DelayMinutes", "Max_Appliances", "CoverSuppliedAfter_Mins" },
            new object[] { "STN1", "North", 1000.0, 2000.0, 1.0, 2, DBNull.Value }, new object[] { "STN2", "South", 5000.0, 2000.0, 0.0, DBNull.Value, 15 });
        db.Tables[Select.BaseVehicleCapacity] = GivenDatabase.Table(new[] { "BaseId", "VehicleClass", "Capacity" },
            new object[] { "STN1", 1, 1 }, new object[] { "STN2", 1, 2 });
        return db;
    }

    /// <summary>
    /// The operation loads the resources with their class, shift and base and the stations with
    /// their slots, checks them, and starts the workbook, which stops at the first cell address
    /// the add-in hides (the placeholder hands back the id, which is no address).
    /// </summary>
    [Fact]
    public void WorkloadWorkbookLoadsTheFleetThenStopsAtItsFirstHiddenCellAddress()
    {
        string file = Reach.TempFile(".xlsx");
        Exception stop = null;
        using (var errors = new UserErrors())
        using (var windows = new Windows(form =>
        {
            if (!(form is FormBatch))
                return;
            var grid = Reach.Get<DataGridView>(form, "dgvBatch");
            // The row the station prediction dialog leaves when added to the list.
            var row = new PredictModel(ClassWorkloadModeller.SisDesktop, "Callouts2023", "Appliances2023", "Stations2023", file);
            grid.Rows.Add(row.Operation, row);
            grid.Rows[0].Selected = true;
            stop = Record.Exception(() => Reach.Call(form, "MnuRun_Selected_Click", null, EventArgs.Empty));
        }))
        {
            Host host = AddIn.Start(Fleet());
            host.Click(AddIn.Batch);
            Assert.Empty(windows.Errors);
            Assert.Empty(errors.Errors);
        }

        Assert.IsType<ArgumentException>(stop);
        Assert.Contains("'942388914' is not A1 address", stop.Message);
        var fleet = Reach.Get<List<AppUtilities.Incident>>(typeof(AppUtilities), "Records");
        Assert.Equal(new[] { "P1", "P2" }, fleet.Select(r => r.Name));
        AppUtilities.Incident pump = fleet[0];
        Assert.Equal((1, "Pump", "STN1", 7L), (pump.Id, pump.Code, pump.Description, pump.Size));
        // Speed and attendance target of the class; the position of the base; an accompanying class.
        Assert.Equal((40.0, 8.0, 1000.0, 2000.0, true), (pump.Load, pump.MaxValue, pump.Length, pump.Width, pump.IsReadOnly));
        var stations = Reach.Get<List<AppUtilities.Allocation>>(typeof(AppUtilities), "Entries");
        Assert.Equal(new[] { "STN1", "STN2" }, stations.Select(s => s.Caption));
        Assert.Equal((2, -1, 1.0), (stations[0].StartRow, stations[0].Level, stations[0].Score));
        Assert.Equal(new[] { 1, 0, 0 }, stations[1].RowIndexes);
        Assert.Equal(new[] { 2, 0, 0 }, stations[1].ColumnIndexes);
        Assert.Equal((-1, 15), (stations[1].StartRow, stations[1].Level));
    }
}
