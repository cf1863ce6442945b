// Stand-in for the SIS GIS desktop that loads GisLink add-ins (a host program, not rebuilt):
// its start and its one window.
//   mono bin/SisHost/SisHost.exe <add-in.dll> [map.json]
// The window shows each add-in's ribbon group title, a button for each registered control and
// menu item (sub-items as "parent > item"), the registered triggers with a Fire button, and a box
// for the positions that GetPos/GetPosEx hand out. The profile and the call log are kept in
// SisHost/profile.json and SisHost/calls.log under the user's application-data folder.
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Talbenor.SIS.GisLink.Library;

namespace SisHost
{
    public sealed class HostForm : Form
    {
        readonly Host m_host;
        readonly FlowLayoutPanel m_ribbon = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true, Padding = new Padding(4) };
        readonly ListBox m_triggers = new ListBox { Dock = DockStyle.Fill };
        readonly TextBox m_picks = new TextBox { Dock = DockStyle.Fill };
        readonly Label m_status = new Label { Dock = DockStyle.Bottom, Height = 40 };

        public HostForm(Host host, string addIn)
        {
            m_host = host;
            Text = "SisHost - " + Path.GetFileName(addIn);
            Size = new Size(900, 480);
            var fire = new Button { Text = "Fire trigger", Dock = DockStyle.Right };
            fire.Click += (s, e) => Run(() => m_host.Fire((string)m_triggers.SelectedItem));
            var queue = new Button { Text = "Queue positions", Dock = DockStyle.Right, Width = 130 };
            queue.Click += (s, e) => Run(QueuePicks);
            var triggers = new Panel { Dock = DockStyle.Fill };
            triggers.Controls.Add(m_triggers);
            triggers.Controls.Add(fire);
            var picks = new Panel { Dock = DockStyle.Bottom, Height = 28 };
            picks.Controls.Add(m_picks);
            picks.Controls.Add(queue);
            picks.Controls.Add(new Label { Text = "GetPos positions (x,y;x,y):", Dock = DockStyle.Left, Width = 180 });
            Controls.Add(triggers);
            Controls.Add(picks);
            Controls.Add(m_status);
            Controls.Add(m_ribbon);
            m_host.Changed += () => { if (IsHandleCreated) BeginInvoke((Action)Rebuild); };
            Load += (s, e) => Rebuild();
        }

        void QueuePicks()
        {
            foreach (string pos in m_picks.Text.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
            {
                double[] c = pos.Split(',').Select(v => double.Parse(v, CultureInfo.InvariantCulture)).ToArray();
                m_host.Pick(c[0], c[1], c.Length > 2 ? c[2] : 0);
            }
            m_status.Text = m_host.Document.Picks.Count + " positions queued";
        }

        void Rebuild()
        {
            m_ribbon.Controls.Clear();
            foreach (SisApplication app in m_host.Applications)
            {
                m_ribbon.Controls.Add(new Label { Text = app.RibbonGroup.Text, Font = new Font(Font, FontStyle.Bold), AutoSize = true, Margin = new Padding(8, 8, 4, 0) });
                foreach (HostControl c in m_host.Controls.Where(c => c.Application == app && c.Kind != 3 && c.Kind != 6))
                {
                    string text = c.Text;
                    for (object parent = ParentOf(c.Control); parent != null; parent = ParentOf(parent))
                        if (!(parent is SisRibbonControlGroup))
                            text = parent.GetType().GetProperty("Text")?.GetValue(parent) + " > " + text;
                    if (c.Kind == 4)
                    {
                        m_ribbon.Controls.Add(new Label { Text = text, AutoSize = true, Margin = new Padding(4, 8, 4, 0) });
                        continue;
                    }
                    var b = new Button { Text = (c.Kind == 0 ? "Menu: " : "") + text, AutoSize = true, Enabled = c.Enabled };
                    b.Click += (s, e) => Run(() => m_host.Click(c.Text));
                    m_ribbon.Controls.Add(b);
                }
            }
            m_triggers.DataSource = m_host.Triggers.Keys.ToList();
        }

        internal static object ParentOf(object control) =>
            control is SisRibbonControl r ? r.ParentControl : (object)((control as SisMenuItem)?.Parent as SisMenuItem);

        void Run(Action action)
        {
            try
            {
                action();
                m_status.Text = "";
            }
            catch (Exception e)
            {
                m_status.Text = e.GetType().Name + ": " + e.Message;
            }
        }

        [STAThread]
        static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: SisHost.exe <add-in.dll> [map.json]");
                return 2;
            }
            var host = new Host(args.Length > 1 ? args[1] : null,
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SisHost"));
            var form = new HostForm(host, args[0]);
            host.Window = form;
            host.Load(args[0]);
            foreach (SisApplication app in host.Applications)
                Console.WriteLine("SisHost: group \"" + app.RibbonGroup.Text + "\": " + string.Join(", ", host.Controls.Where(c => c.Application == app).Select(c => "\"" + c.Text + "\"")));
            Console.WriteLine("SisHost: triggers " + string.Join(", ", host.Triggers.Keys) + "; call log " + host.LogFile);
            Application.Run(form);
            return 0;
        }
    }
}
