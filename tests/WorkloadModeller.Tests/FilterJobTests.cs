using System.Windows.Forms;
using SisHost;
using Talbenor.WorkloadModeller.Database;
using WorkloadModeller;
using Xunit;

/// <summary>The incident filters, kept in the SIS profile where the filtered views read them.</summary>
public class FilterJobTests
{
    [Fact]
    public void TickedFilterIsKeptWhereTheFilteredViewsReadIt()
    {
        using (var errors = new UserErrors())
        {
            Host host;
            using (new Windows())
                host = AddIn.Start(AddIn.Unreachable());
            bool shownAgain = false;
            using (var windows = new Windows(form => Reach.Get<CheckBox>(form, "chkVehicleType").Checked = true))
                host.Click(AddIn.Filters);
            // A second opening shows the filter as the first left it.
            using (var windows = new Windows(form => shownAgain = Reach.Get<CheckBox>(form, "chkVehicleType").Checked))
                host.Click(AddIn.Filters);

            Assert.Equal("True", host.Document.Profile[WmFilter.SectionVehicleType + "_Apply"]);
            Assert.True(shownAgain);
            // Each opening counts the spatial mask in the database, whose server does not answer.
            Assert.Equal(2, errors.Errors.Count);
            Assert.Contains("SNI_ERROR_40", ModellerUtilities.Database.ExceptionMessage);
        }
    }
}
