using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

/// <summary>
/// Closes each message box a page shows as soon as it opens and keeps its text, so a test can
/// follow a flow that shows one to its end (Mono's message box form keeps its text in a field).
/// </summary>
sealed class MessageBoxes : IDisposable
{
    public readonly List<string> Texts = new List<string>();
    readonly Timer m_Timer = new Timer { Interval = 50 };

    public MessageBoxes()
    {
        m_Timer.Tick += (s, e) =>
        {
            foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
            {
                var field = box.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
                Texts.Add(box.Text + "|" + field?.GetValue(box));
                box.Close();
            }
        };
        m_Timer.Start();
    }

    public void Dispose() => m_Timer.Dispose();
}
