using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

/// <summary>
/// Handles the windows the add-in opens while a test runs a dialog: each message box is closed and
/// its text kept; every other form is handed once to the test's step, which runs from the message
/// loop. After 60 s every open form is closed, so a test that goes wrong still ends.
/// </summary>
sealed class Windows : IDisposable
{
    public readonly List<string> Messages = new List<string>();
    /// <summary>What the test's steps threw, with the form they were on closed.</summary>
    public readonly List<Exception> Errors = new List<Exception>();
    private readonly List<Form> seen = new List<Form>();
    private readonly Timer timer = new Timer { Interval = 50 };
    private readonly DateTime started = DateTime.Now;

    public Windows(Action<Form> onForm)
    {
        timer.Tick += (s, e) => Tick(onForm);
        timer.Start();
    }

    private void Tick(Action<Form> onForm)
    {
        foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
        {
            if (!form.Visible || seen.Contains(form))
                continue;
            seen.Add(form);
            if (form.GetType().Name == "MessageBoxForm")
            {
                Messages.Add((string)form.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form));
                form.Close();
            }
            else
            {
                form.BeginInvoke(new Action(() =>
                {
                    try
                    {
                        onForm(form);
                    }
                    catch (Exception e)
                    {
                        Errors.Add(e);
                        form.Close();
                    }
                }));
            }
        }
        if ((DateTime.Now - started).TotalSeconds > 60)
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                form.Close();
    }

    /// <summary>A private field of a form, such as one of its controls.</summary>
    public static T Get<T>(object form, string field)
    {
        return (T)form.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
    }

    public static void Set(object form, string field, object value)
    {
        form.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic).SetValue(form, value);
    }

    /// <summary>Every control on the form, at any depth, of this type.</summary>
    public static List<T> All<T>(Control parent) where T : Control
    {
        List<T> found = new List<T>();
        foreach (Control c in parent.Controls)
        {
            if (c is T t)
                found.Add(t);
            found.AddRange(All<T>(c));
        }
        return found;
    }

    /// <summary>
    /// Types the file name into an open or save file dialog and confirms it, once the dialog has
    /// listed its folder. Mono lists it on a worker thread that then hands the list to the dialog's
    /// form, whose handle goes when the dialog closes: a dialog closed before that ends the run with
    /// an unhandled exception on that thread.
    /// </summary>
    public static void ChooseFile(Form dialog, string path)
    {
        object folders = typeof(FileDialog).GetField("vfs", BindingFlags.Instance | BindingFlags.NonPublic)
            .GetValue(dialog.GetType().GetField("owner", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(dialog));
        FieldInfo worker = folders.GetType().GetField("worker", BindingFlags.Instance | BindingFlags.NonPublic);
        System.Threading.Thread listing;
        do
        {
            listing = (System.Threading.Thread)worker.GetValue(folders);
            listing?.Join();
            // The list reaches the form from the message loop.
            Application.DoEvents();
        }
        while (listing != worker.GetValue(folders));
        All<ComboBox>(dialog).First(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown).Text = path;
        All<Button>(dialog).First(b => b.Text.Replace("&", "") == "Open" || b.Text.Replace("&", "") == "Save").PerformClick();
    }

    /// <summary>
    /// Shows the dialog modally and runs the script once it is shown (after its Load), then closes
    /// it; every other form it opens goes to onOther. Returns the message boxes' texts.
    /// </summary>
    public static List<string> Run(Form form, Action script, Action<Form> onOther = null)
    {
        using (var windows = new Windows(f => { if (f != form) onOther?.Invoke(f); }))
        {
            form.Shown += (s, e) => form.BeginInvoke(new Action(() =>
            {
                try
                {
                    script();
                }
                catch (Exception ex)
                {
                    windows.Errors.Add(ex);
                }
                form.Close();
            }));
            form.ShowDialog();
            // Disposed here, not left to their finalizers, which Mono may run after the fonts are gone.
            foreach (Form seen in windows.seen.Concat(new[] { form }))
                seen.Dispose();
            if (windows.Errors.Count > 0)
                throw new AggregateException(windows.Errors);
            return windows.Messages;
        }
    }

    public void Dispose()
    {
        timer.Dispose();
    }
}
