using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

/// <summary>
/// The worker's command line: each argument is --Name:value, --Name=value (also with - or /), or
/// a bare --Name switch. Names are matched without regard to case; the last one given wins.
/// </summary>
internal sealed class CommandLineArguments
{
	private readonly Dictionary<string, string> parameters = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

	public CommandLineArguments(string[] args)
	{
		foreach (string arg in args)
		{
			Match match = Regex.Match(arg, "^(?:--|-|/)(?<name>[^:=]+)(?:[:=](?<value>.*))?$", RegexOptions.Singleline);
			if (match.Success)
			{
				this.parameters[match.Groups["name"].Value] = match.Groups["value"].Value.Trim('"');
			}
		}
	}

	public bool ParameterSupplied(string name)
	{
		return this.parameters.ContainsKey(name);
	}

	/// <summary>The value given for the name; null when it was not given.</summary>
	public string ParameterValue(string name)
	{
		string value;
		return this.parameters.TryGetValue(name, out value) ? value : null;
	}
}
