/// <summary>
/// The code's own hidden strings. Their table is not part of the project, so each id is handed
/// back as text (and cached like a looked-up string).
/// </summary>
internal static partial class EmbeddedStringLoader
{
    internal static string GetString(int id, bool cacheResult)
    {
        string str = id.ToString();
        if (cacheResult)
            cache[id] = str;
        return str;
    }
}
