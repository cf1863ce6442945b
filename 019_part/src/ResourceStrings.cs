using System.Globalization;

/// <summary>
/// Placeholder for the worker's hidden strings, whose table is not in the project: it hands back
/// the id as text. No table and no decoder are written (see README).
/// </summary>
internal static class ResourceStrings
{
	internal static string ce(int id)
	{
		return id.ToString(CultureInfo.InvariantCulture);
	}
}
