/// <summary>
/// Placeholder for the hidden string table of this program, which is not in the project: it hands
/// back the id as text. No table and no decoder are written (see README).
/// </summary>
internal static class StringResolver
{
	internal static string LookupString( int id )
	{
		return id.ToString( System.Globalization.CultureInfo.InvariantCulture );
	}
}
