using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using AeroWizard;
using Talbenor.SqlServerArchiveManager;
using Talbenor.SqlServerArchiveManager.Properties;
using Xunit;

/// <summary>
/// Opens the archive manager's wizard as Main does once the licence check has passed, and works it
/// as the user does.
/// </summary>
static class Wizard
{
    public static MainForm Open()
    {
        var main = new MainForm(FormText.MainTitle, "System.Data.SqlClient");
        main.Form.Show();
        Application.DoEvents();
        return main;
    }

    public static T Field<T>(MainForm main, string name)
        => (T)typeof(MainForm).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(main);

    /// <summary>Presses Next (or Finish), which must be enabled.</summary>
    public static void PressNext(WizardControl wizard)
    {
        Button next = Descendants(wizard).OfType<Button>().Single(b => b.Text == "Next >" || b.Text == wizard.FinishButtonText);
        Assert.True(next.Enabled);
        next.PerformClick();
        Application.DoEvents();
    }

    /// <summary>Pumps messages until the condition holds, for work that runs off the UI thread.</summary>
    public static void WaitFor(Func<bool> condition)
    {
        for (int i = 0; i < 600 && !condition(); i++)
        {
            Application.DoEvents();
            System.Threading.Thread.Sleep(50);
        }
        Application.DoEvents();
    }

    public static IEnumerable<Control> Descendants(Control parent)
    {
        foreach (Control child in parent.Controls)
        {
            yield return child;
            foreach (Control inner in Descendants(child))
                yield return inner;
        }
    }
}
