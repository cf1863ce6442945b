// Stand-in for the SIS GIS desktop that loads GisLink add-ins (a host program, not rebuilt).
// Host is what SisHost.exe runs on, and what an add-in test creates in process, without a window:
//   var host = new Host("map.json");          // or new Host(): an empty document, nothing on disk
//   host.Load(typeof(MyLoader));              // or host.Load("bin/X/X.dll"): every [GisLinkProgram] class
//   host.Pick(10, 20);                        // the next GetPos/GetPosEx position
//   host.Answers["GisShowUI$"] = a => "OK";   // a reply of a test's own, in place of the document's
//   host.Click("Settings");                   // a ribbon button or menu item, by its text
//   host.Fire("NEW_SEL");                     // a registered trigger
//   host.Document.Overlays[0].Items, host.Document.Profile, host.Calls
// It follows 014's protocol: it builds a SisApplication with its callback, calls the add-in's
// constructor, then FinalConstruct; a click or trigger gets a fresh Desktop from SisProduct.Create.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;

namespace SisHost
{
    /// <summary>A ribbon control or context-menu item that an add-in registered.</summary>
    public sealed class HostControl
    {
        public object Control;
        public Delegate OnClick;
        /// <summary>0 menu item, 1 button, 2 check box, 3 control group, 4 label, 5 launch button, 6 separator.</summary>
        public int Kind;
        public string Text;
        public SisApplication Application;
        /// <summary>False when it or a control it hangs under (a button of its sub-items) is disabled.</summary>
        public bool Enabled
        {
            get
            {
                for (object c = Control; c != null; c = HostForm.ParentOf(c))
                    if (c.GetType().GetProperty("Enabled")?.GetValue(c) is false)
                        return false;
                return true;
            }
        }
    }

    public sealed class Host
    {
        public readonly Document Document;
        /// <summary>Every call from the add-ins, with its arguments and reply, as the log file has it.</summary>
        public readonly List<string> Calls = new List<string>();
        public readonly List<SisApplication> Applications = new List<SisApplication>();
        public readonly List<object> Programs = new List<object>();
        public readonly List<HostControl> Controls = new List<HostControl>();
        public readonly Dictionary<string, Delegate> Triggers = new Dictionary<string, Delegate>();
        /// <summary>Replies by command name with its marker (e.g. "GisShowUI$"), asked before the document.</summary>
        public readonly Dictionary<string, Func<object[], object>> Answers = new Dictionary<string, Func<object[], object>>();
        /// <summary>The window handed to clicks and triggers as SisClickArgs.MainWindow (none in a test).</summary>
        public IWin32Window Window;
        /// <summary>Raised when the add-ins register, change or remove a control or trigger.</summary>
        public event Action Changed;

        readonly Func<int, object, object[], object> m_callback;
        readonly string m_logFile;

        /// <param name="mapJson">Overlays to start from (see Document.cs), or null.</param>
        /// <param name="dataFolder">Folder of the profile (profile.json) and the call log (calls.log), or null to keep both in memory.</param>
        public Host(string mapJson = null, string dataFolder = null)
        {
            m_callback = Callback;
            if (dataFolder != null)
            {
                Directory.CreateDirectory(dataFolder);
                m_logFile = Path.Combine(dataFolder, "calls.log");
                File.WriteAllText(m_logFile, "");
            }
            Document = new Document(mapJson, dataFolder == null ? null : Path.Combine(dataFolder, "profile.json"));
        }

        public string LogFile => m_logFile;

        /// <summary>Loads every public [GisLinkProgram] class of the assembly.</summary>
        public void Load(string assemblyPath)
        {
            string folder = Path.GetDirectoryName(Path.GetFullPath(assemblyPath));
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                string file = Path.Combine(folder, new AssemblyName(e.Name).Name + ".dll");
                return File.Exists(file) ? Assembly.LoadFrom(file) : null;
            };
            Type[] types;
            try
            {
                types = Assembly.LoadFrom(assemblyPath).GetTypes();
            }
            catch (ReflectionTypeLoadException e)
            {
                types = e.Types.Where(t => t != null).ToArray();
            }
            foreach (Type t in types.Where(t => t.IsVisible && t.IsDefined(typeof(GisLinkProgramAttribute), false)))
                Load(t);
        }

        /// <summary>Builds the SisApplication, calls the add-in's constructor, then FinalConstruct.</summary>
        public object Load(Type programType)
        {
            object[] p = { m_callback, null };
            var app = new SisApplication(p);
            Applications.Add(app);
            object program = Invoke(() => Activator.CreateInstance(programType, app));
            Programs.Add(program);
            Invoke(() => ((Delegate)p[1]).DynamicInvoke(program));
            Changed?.Invoke();
            return program;
        }

        public Desktop NewDesktop() => (Desktop)SisProduct.Create(new object[] { 1, m_callback, 0 });

        /// <summary>Clicks the enabled button or menu item with this text.</summary>
        public void Click(string text)
        {
            HostControl c = Controls.FirstOrDefault(x => x.Text == text && x.OnClick != null && (x.Kind <= 2 || x.Kind == 5))
                ?? throw new ArgumentException("No button or menu item " + text);
            if (!c.Enabled)
                throw new InvalidOperationException(text + " is disabled");
            Invoke(() => c.OnClick.DynamicInvoke(new SisClickArgs(NewDesktop(), Window, null)));
        }

        public void Fire(string trigger)
        {
            if (!Triggers.TryGetValue(trigger, out Delegate fire))
                throw new ArgumentException("No trigger " + trigger);
            Invoke(() => fire.DynamicInvoke(new SisTriggerArgs(NewDesktop(), Window, trigger)));
        }

        public void Pick(double x, double y, double z = 0)
        {
            lock (Document)
                Document.Picks.Enqueue(new[] { x, y, z });
        }

        /// <summary>Runs a call into the add-in and rethrows what it throws as it was thrown.</summary>
        static object Invoke(Func<object> call)
        {
            try
            {
                return call();
            }
            catch (TargetInvocationException e)
            {
                ExceptionDispatchInfo.Capture(e.InnerException).Throw();
                throw;
            }
        }

        static string TextOf(object control, SisApplication app, int kind)
        {
            if (kind == 5)
                return app.RibbonGroup.Text + " (launch)";
            return control.GetType().GetProperty("Text")?.GetValue(control) as string ?? "";
        }

        static SisApplication ApplicationOf(object control) =>
            control is SisRibbonControl r ? r.GetApplication() : ((SisMenuItem)control).GetContextMenu()?.GetApplication();

        /// <summary>The callback 014 calls: (ECallback, subject, arguments) -> reply.</summary>
        object Callback(int kind, object subject, object[] args)
        {
            object reply = null;
            string error = null;
            try
            {
                lock (Document)
                    reply = Dispatch(kind, subject, args);
                return reply;
            }
            catch (Exception e)
            {
                error = e.GetType().Name + (e is GisLinkException g ? " " + g.GisError : "") + ": " + e.Message;
                throw;
            }
            finally
            {
                Log(kind, subject, args, reply, error);
            }
        }

        object Dispatch(int kind, object subject, object[] args)
        {
            switch (kind)
            {
                case 0: // Execute
                    Document.Answer((string)subject, args ?? new object[0]);
                    return null;
                case 1: // GetArg
                    return Document.NextArg();
                case 3: // Request
                {
                    string name = (string)subject;
                    char marker = name[name.Length - 1];
                    object value = Answers.TryGetValue(name, out var answer) ? answer(args ?? new object[0])
                        : Document.Answer(name.Substring(0, name.Length - 1), args ?? new object[0]);
                    return Coerce(marker, value);
                }
                case 4: // Takeover: an IModeller is a Desktop here
                    return SisProduct.Create(new object[] { (int)subject == 9 ? 1 : (int)subject, m_callback, 0 });
                case 5: // ControlAdded
                {
                    SisApplication app = ApplicationOf(subject);
                    Controls.Add(new HostControl { Control = subject, OnClick = (Delegate)args[0], Kind = (int)args[1], Application = app, Text = TextOf(subject, app, (int)args[1]) });
                    break;
                }
                case 6: // ControlModified
                    foreach (HostControl c in Controls.Where(c => c.Control == subject))
                        c.Text = TextOf(subject, c.Application, c.Kind);
                    break;
                case 7: // ControlRemoved
                    Controls.RemoveAll(c => c.Control == subject);
                    break;
                case 8: // TriggerAdded
                    Triggers[(string)subject] = (Delegate)args[0];
                    break;
                case 9: // TriggerRemoved
                    Triggers.Remove((string)subject);
                    break;
                default: // 2 Release, 10 SetFgWnd
                    return null;
            }
            Changed?.Invoke();
            return null;
        }

        /// <summary>The reply in the exact type of the command's marker; nothing becomes the empty value.</summary>
        static object Coerce(char marker, object value)
        {
            switch (marker)
            {
                case '$':
                    return Document.Text(value);
                case '#':
                    return value is string s ? (double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out double d) ? d : 0.0) : Convert.ToDouble(value ?? 0.0, CultureInfo.InvariantCulture);
                case '&':
                case '%':
                    return value is string t ? (int.TryParse(t, NumberStyles.Integer, CultureInfo.InvariantCulture, out int i) ? i : 0) : Convert.ToInt32(value ?? 0, CultureInfo.InvariantCulture);
                default:
                    return value;
            }
        }

        static readonly string[] s_kinds = { "Execute", "GetArg", "Release", "Request", "Takeover", "ControlAdded", "ControlModified", "ControlRemoved", "TriggerAdded", "TriggerRemoved", "SetFgWnd" };

        static string Show(object v) =>
            v == null ? "null" : v is string s ? "\"" + s + "\"" : v is Delegate ? "<delegate>" : v is double || v is int || v is bool ? Document.Text(v) : v.GetType().Name + (v is SisRibbonControl || v is SisMenuItem ? " \"" + (v.GetType().GetProperty("Text")?.GetValue(v) ?? "") + "\"" : "");

        void Log(int kind, object subject, object[] args, object reply, string error)
        {
            string line = s_kinds[kind] + " " + (subject == null ? "" : subject is string name ? name : Show(subject)) + "(" + string.Join(", ", (args ?? new object[0]).Select(Show)) + ")"
                + (kind == 1 || kind == 3 || kind == 4 ? " = " + Show(reply) : "") + (error != null ? " ! " + error : "");
            lock (Calls)
            {
                Calls.Add(line);
                if (m_logFile != null)
                    File.AppendAllText(m_logFile, line + Environment.NewLine);
            }
        }
    }
}
