using System.Globalization;

/// <summary>
/// Placeholder for the missing half of StringDecoder, whose table is not in the project: it hands
/// back the id as text. No table and no decoder are written (see README).
/// </summary>
internal static partial class StringDecoder
{
    internal static string DecodeString(int id, bool cacheResult)
    {
        return id.ToString(CultureInfo.InvariantCulture);
    }
}
