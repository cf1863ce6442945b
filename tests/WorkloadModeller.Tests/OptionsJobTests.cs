using System.IO;
using System.Windows.Forms;
using SisHost;
using WorkloadModeller;
using Xunit;

/// <summary>WM-15: the add-in's options, the folder of its settings file.</summary>
public class OptionsJobTests
{
    [Fact]
    public void ResetGoesBackToTheAddInsFolderAndRereadsItsSettingsFile()
    {
        string folder = Path.GetTempPath();
        string shown = null;
        Host host;
        using (new Windows())
            host = AddIn.Start();
        // A folder chosen earlier, with no settings file in it.
        host.Document.Profile["942368822"] = folder;
        ClassWorkloadModeller.SetingsFileRead = false;
        using (var windows = new Windows(form =>
        {
            shown = ((FormAddInOptions)form).FolderTextBox.Text;
            Reach.Get<Button>(form, "resetButton").PerformClick();
        }))
        {
            host.Click(AddIn.Options);
            Assert.Equal(new[] { "942369261" }, windows.Messages);
        }

        Assert.Equal(folder, shown);
        Assert.Equal("", host.Document.Profile["942368822"]);
        Assert.Equal(ModellerUtilities.ExecutableFolder, ClassWorkloadModeller.SettingsFolder);
        Assert.True(ClassWorkloadModeller.SetingsFileRead);
    }
}
