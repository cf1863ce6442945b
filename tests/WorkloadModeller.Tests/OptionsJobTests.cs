using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using SisHost;
using WorkloadModeller;
using Xunit;

/// <summary>The add-in's options, the folder of its settings file.</summary>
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

    /// <summary>
    /// Browse picks a folder that holds a settings file (the folder dialog gives it with no
    /// trailing separator): the file is read there, and again at the next start from the folder
    /// the profile keeps.
    /// </summary>
    [Fact]
    public void BrowsedFolderHoldingASettingsFileIsReadThereAndAtTheNextStart()
    {
        string folder = Reach.TempFile("");
        Directory.CreateDirectory(folder);
        File.Copy(ModellerUtilities.ExecutableFolder + "942366364", Path.Combine(folder, "942366364"));
        try
        {
            Host host;
            using (new Windows())
                host = AddIn.Start();
            host.Document.Profile["942368822"] = folder;
            ClassWorkloadModeller.SetingsFileRead = false;
            using (var windows = new Windows(form =>
            {
                // The folder dialog opens on the folder shown, which is confirmed.
                if (form is FormAddInOptions)
                    Reach.Get<Button>(form, "browseButton").PerformClick();
                else
                    Reach.All<Button>(form).First(b => b.Text.Replace("&", "") == "OK").PerformClick();
            }))
            {
                host.Click(AddIn.Options);
                Assert.Equal(new[] { "942369137" }, windows.Messages);
            }
            Assert.True(ClassWorkloadModeller.SetingsFileRead);

            ClassWorkloadModeller.SetingsFileRead = false;
            ModellerUtilities.CloseLogFile();
            var next = new Host();
            next.Document.Profile["942368822"] = folder;
            using (new Windows())
                next.Load(typeof(ClassWorkloadModeller));
            Assert.Equal(folder, ClassWorkloadModeller.SettingsFolder);
            Assert.True(ClassWorkloadModeller.SetingsFileRead);
        }
        finally
        {
            Directory.Delete(folder, true);
        }
    }
}
