using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using WorkloadModeller;

/// <summary>
/// What the add-in throws on the message loop while a test runs (SIS shows it to the user as an
/// error and the form stays open); disposing closes what a job that stopped left open (such as its
/// progress form) and puts the add-in's shared state back.
/// </summary>
sealed class UserErrors : IDisposable
{
    public readonly List<Exception> Errors = new List<Exception>();
    private readonly ThreadExceptionEventHandler handler;

    public UserErrors()
    {
        handler = (s, e) => Errors.Add(e.Exception);
        Application.ThreadException += handler;
    }

    public void Dispose()
    {
        Application.ThreadException -= handler;
        foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
            form.Dispose();
        ModellerUtilities.Database = null;
        ModellerUtilities.ExportMode = ModellerUtilities.ExportKind.None;
    }
}

static class Reach
{
    /// <summary>A private field of a form or class, such as one of its controls.</summary>
    public static T Get<T>(object owner, string field)
    {
        Type type = owner as Type ?? owner.GetType();
        return (T)type.GetField(field, BindingFlags.Instance | BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.Public).GetValue(owner is Type ? null : owner);
    }

    public static void Set(object owner, string field, object value)
    {
        Type type = owner as Type ?? owner.GetType();
        type.GetField(field, BindingFlags.Instance | BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.Public).SetValue(owner is Type ? null : owner, value);
    }

    /// <summary>Runs a private method (by name and argument count), as its caller in the add-in would.</summary>
    public static object Call(object owner, string method, params object[] args)
    {
        Type type = owner as Type ?? owner.GetType();
        MethodInfo info = type.GetMethods(BindingFlags.Instance | BindingFlags.Static | BindingFlags.NonPublic | BindingFlags.Public)
            .First(m => m.Name == method && m.GetParameters().Length == args.Length);
        try
        {
            return info.Invoke(owner is Type ? null : owner, args);
        }
        catch (TargetInvocationException e)
        {
            System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.InnerException).Throw();
            throw;
        }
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
    /// Waits until an open or save file dialog has listed its folder. Mono lists it on a worker
    /// thread that then hands the list to the dialog's form, whose handle goes when the dialog
    /// closes: a dialog closed before that ends the run with an unhandled exception on that thread.
    /// </summary>
    public static void AwaitListing(Form dialog)
    {
        if (!(dialog.GetType().GetField("owner", BindingFlags.Instance | BindingFlags.NonPublic)?.GetValue(dialog) is FileDialog owner))
            return;
        object folders = typeof(FileDialog).GetField("vfs", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(owner);
        FieldInfo worker = folders.GetType().GetField("worker", BindingFlags.Instance | BindingFlags.NonPublic);
        Thread listing;
        do
        {
            listing = (Thread)worker.GetValue(folders);
            listing?.Join();
            // The list reaches the form from the message loop.
            Application.DoEvents();
        }
        while (listing != worker.GetValue(folders));
    }

    /// <summary>Types the file name into an open or save file dialog and confirms it.</summary>
    public static void ChooseFile(Form dialog, string path)
    {
        All<ComboBox>(dialog).First(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown).Text = path;
        All<Button>(dialog).First(b => b.Text.Replace("&", "") == "Open" || b.Text.Replace("&", "") == "Save").PerformClick();
    }

    public static string TempFile(string extension)
    {
        return Path.Combine(Path.GetTempPath(), "wm-" + Guid.NewGuid().ToString("N") + extension);
    }
}
