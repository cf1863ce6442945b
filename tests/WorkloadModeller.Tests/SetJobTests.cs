using System;
using System.Data.SqlClient;
using System.Linq;
using System.Windows.Forms;
using SisHost;
using WorkloadModeller;
using Xunit;

/// <summary>Managing the shared sets, here the shifts and a new rolling shift.</summary>
public class SetJobTests
{
    [Fact]
    public void NewRollingShiftNeedsANameThatIsNoNumberThenAskedOfTheDatabase()
    {
        Exception stored = null;
        bool stillOpen = false;
        using (var errors = new UserErrors())
        using (var windows = new Windows(form =>
        {
            if (form is frmManageModellingSet)
            {
                // Add, then the rolling shift item of the menu it opens.
                Reach.Call(form, "OnMenuRollingShiftClick", null, EventArgs.Empty);
                return;
            }
            Reach.Get<NumericUpDown>(form, "DaysUpDown").Value = 4;
            Reach.Get<DataGridView>(form, "gridActivities").Rows.Add(2, "08:00:00", "18:00:00", 2, 100);
            var name = Reach.Get<TextBox>(form, "NameTextBox");
            name.Text = "4 on 4 off";
            Reach.Get<Button>(form, "ctlOK").PerformClick();
            name.Text = "Four on four off";
            stored = Record.Exception(() => Reach.Get<Button>(form, "ctlOK").PerformClick());
            stillOpen = form.Visible;
        }))
        {
            Host host = AddIn.Start(AddIn.Unreachable());
            host.Click(AddIn.SetsView3);

            Assert.Empty(windows.Errors);
            Assert.Equal(new[] { "frmManageModellingSet", "FormRollingShift" }, windows.FormTypes);
            Assert.Contains("Name must not begin with a number.", windows.Messages);
            // The list of shifts failed as the dialog opened: its query is not in the database layer.
            Assert.Equal("Unknown Select statement 'NamedShifts'", Assert.Single(errors.Errors).Message);
        }
        // Whether the name is taken is asked of the database, whose server does not answer.
        Assert.Contains("SNI_ERROR_40", Assert.IsType<SqlException>(stored).Message);
        Assert.True(stillOpen);
    }

    /// <summary>
    /// An edited deployment rule is saved from its grid: a grid that does not load (here no row)
    /// is refused and the stored rule stays.
    /// </summary>
    [Fact]
    public void EditedDeploymentRuleIsKeptWhenItsGridDoesNotLoad()
    {
        var database = new GivenDatabase();
        using (new UserErrors())
        using (var windows = new Windows())
        using (var rule = new FormDeploymentRule("Dwelling fire", "Two pumps"))
        {
            ModellerUtilities.Database = database;
            // As Load shows the rule being edited.
            Reach.Get<TextBox>(rule, "NameBox").Text = "Dwelling fire";
            Reach.Call(rule, "SaveButton_Click", null, EventArgs.Empty);
            Assert.Equal(new[] { "942362729" }, windows.Messages);
        }
        Assert.DoesNotContain(database.Calls, call => call.StartsWith("Delete"));
    }

    /// <summary>An edited named period is saved from its grid in the same way.</summary>
    [Fact]
    public void EditedNamedPeriodIsKeptWhenItsGridDoesNotLoad()
    {
        var database = new GivenDatabase();
        using (new UserErrors())
        using (new Windows())
        using (var period = new FormNamedPeriod("Summer", "June to August"))
        {
            ModellerUtilities.Database = database;
            // As Load shows the period being edited.
            Reach.Get<TextBox>(period, "NameTextBox").Text = "Summer";
            // Its rows are read by a column name that is a hidden string, so no grid loads here.
            Assert.IsType<ArgumentException>(Record.Exception(() => Reach.Call(period, "OnButtonOKClick", null, EventArgs.Empty)));
        }
        Assert.DoesNotContain(database.Calls, call => call.StartsWith("Delete"));
    }

    /// <summary>
    /// A day's periods copied onto a group of days replace that group's periods and leave the
    /// other days' alone.
    /// </summary>
    [Theory]
    [InlineData("Weekday (Mon-friday)", "Friday 08:00:00,Monday 08:00:00,Saturday 10:00:00,Sunday 10:00:00,Thursday 08:00:00,Tuesday 08:00:00,Wednesday 08:00:00")]
    [InlineData("Weekend (Sat-Sun)", "Friday 09:00:00,Monday 08:00:00,Saturday 08:00:00,Sunday 08:00:00")]
    public void DayCopiedOntoAGroupReplacesTheDaysItNames(string group, string expected)
    {
        using (new UserErrors())
        using (var shift = new FormShift())
        {
            ModellerUtilities.Database = new GivenDatabase();
            shift.Show();
            var grid = Reach.Get<DataGridView>(shift, "gridActivities");
            grid.Rows.Add("Monday", "08:00:00", "18:00:00", 2, 100);
            grid.Rows.Add("Friday", "09:00:00", "17:00:00", 1, 100);
            grid.Rows.Add("Saturday", "10:00:00", "12:00:00", 1, 100);
            grid.Rows.Add("Sunday", "10:00:00", "12:00:00", 1, 100);
            Reach.Get<ComboBox>(shift, "DayTypeComboBox").SelectedItem = group;
            var from = Reach.Get<ComboBox>(shift, "cboNaming");
            Reach.Call(shift, "cboNaming_Click", null, EventArgs.Empty);
            from.SelectedItem = "Monday";
            Reach.Call(shift, "ctlDuplicate_Click", null, EventArgs.Empty);
            var days = grid.Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow)
                .Select(r => r.Cells["dayPeriod"].Value + " " + r.Cells["StartTime"].Value).OrderBy(d => d, StringComparer.Ordinal);
            Assert.Equal(expected, string.Join(",", days));
        }
    }
}
