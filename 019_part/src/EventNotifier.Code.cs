/*
 * Sends messages either to the Windows event log or to a topmost message box, chosen by the static
 * consoleMode flag, and pulls one named regex group out of a string. WriteEventLogEntry registers
 * its event source on first use and discards any failure, so callers never see an exception from
 * it.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using System.Text.RegularExpressions;

internal sealed class EventNotifier
{
	public EventNotifier()
	{
	}

	private static bool consoleMode = false;

	public static string eventSourceName = ResourceStrings.ce(-281252814);

	public static void WriteEventLogEntry(string description, EventLogEntryType eventLogEntryType)
	{
		try
		{
			string sourceName = ResourceStrings.ce(-281252814);
			string logName = ResourceStrings.ce(-281251940);
			// CreateEventSource needs the source to be absent, so it is only called the first
			// time.
			if (!EventLog.SourceExists(sourceName))
			{
				EventLog.CreateEventSource(sourceName, logName);
			}
			EventLog.WriteEntry(sourceName, description, eventLogEntryType);
		}
		catch (Exception)
		{
		}
	}

	public static void ShowNotification(string msg, EventLogEntryType eventLogEntryType)
	{
		if (consoleMode)
		{
			WriteEventLogEntry(msg, eventLogEntryType);
			return;
		}
		// Any type other than Warning or Error, including Information, keeps the asterisk icon.
		MessageBoxIcon icon = MessageBoxIcon.Asterisk;
		if (eventLogEntryType == EventLogEntryType.Warning)
		{
			icon = MessageBoxIcon.Warning;
		}
		else if (eventLogEntryType == EventLogEntryType.Error)
		{
			icon = MessageBoxIcon.Hand;
		}
		// A new topmost owner form keeps the box in front even when the calling form is hidden.
		MessageBox.Show(new Form
		{
			TopMost = true,
			ShowInTaskbar = true
		}, msg, eventSourceName, MessageBoxButtons.OK, icon);
	}

	public static string ExtractMatchGroup(string name)
	{
		// If the pattern does not match, the group is unsuccessful and its ToString gives an empty
		// string.
		return Regex.Match(name, ResourceStrings.ce(-281251922), RegexOptions.IgnoreCase).Groups[ResourceStrings.ce(-281252279)].ToString();
	}
}
