using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

/// <summary>
/// Runs a dialog of the add-in as a test step: each message box is answered Yes (or OK) and its
/// text kept; every other form the dialog opens is handed once to onOther. After 60 s every open
/// form is closed, so a test that goes wrong still ends.
/// </summary>
static class Windows
{
    public static T Get<T>(object form, string field) =>
        (T)form.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);

    public static List<T> All<T>(Control parent) where T : Control
    {
        var found = new List<T>();
        foreach (Control c in parent.Controls)
        {
            if (c is T t)
                found.Add(t);
            found.AddRange(All<T>(c));
        }
        return found;
    }

    /// <summary>Presses the wizard's Next (or Finish) button, which must be enabled.</summary>
    public static void Next(Form form)
    {
        Button next = All<Button>(form).First(b => b.Text == "Next >" || b.Text == "Finish");
        if (!next.Enabled)
            throw new InvalidOperationException("Next is disabled on " + form.Text);
        next.PerformClick();
    }

    /// <summary>
    /// Shows the form modally, runs the script once it is shown, then closes it; returns the message
    /// boxes' texts. Disposes the form and the forms it handled; a form that the dialog leaves open
    /// and that no step handled (such as a report) stays open for the test.
    /// </summary>
    public static List<string> Run(Form form, Action script, Action<Form> onOther = null)
    {
        var messages = new List<string>();
        var errors = new List<Exception>();
        var seen = new List<Form>();
        DateTime started = DateTime.Now;
        var timer = new Timer { Interval = 50 };
        timer.Tick += (s, e) =>
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                if (!f.Visible || seen.Contains(f) || f == form)
                    continue;
                if (f.GetType().Name == "MessageBoxForm")
                {
                    seen.Add(f);
                    messages.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(f));
                    Button answer = All<Button>(f).FirstOrDefault(b => b.Text.Replace("&", "") == "Yes" || b.Text.Replace("&", "") == "OK");
                    if (answer != null) answer.PerformClick(); else f.Close();
                }
                else if (onOther != null)
                {
                    seen.Add(f);
                    f.BeginInvoke(new Action(() => { try { onOther(f); } catch (Exception ex) { errors.Add(ex); f.Close(); } }));
                }
            }
            if ((DateTime.Now - started).TotalSeconds > 60)
                foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                    f.Close();
        };
        timer.Start();
        form.Shown += (s, e) => form.BeginInvoke(new Action(() =>
        {
            try { script(); }
            catch (Exception ex) { errors.Add(ex); }
            if (!form.IsDisposed) form.Close();
        }));
        form.ShowDialog();
        timer.Dispose();
        foreach (Form f in seen.Concat(new[] { form }))
            f.Dispose();
        if (errors.Count > 0)
            throw new AggregateException(errors);
        return messages;
    }
}
