/// <summary>
/// Placeholder for the hidden string table of this assembly, which is not in the project: it hands
/// back the id as text. No table and no decoder are written (see README).
/// </summary>
internal static class ResourceStrings
{
    internal static string GetString(int id)
    {
        return id.ToString(System.Globalization.CultureInfo.InvariantCulture);
    }
}
