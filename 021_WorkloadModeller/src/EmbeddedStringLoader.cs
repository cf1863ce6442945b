/*
 * Returns strings by integer id, answering repeat requests from a thread-safe cache shared across
 * all callers and sending cache misses to the two-argument GetString overload.
 */
using System.Collections.Concurrent;
using System.Runtime.CompilerServices;

internal static partial class EmbeddedStringLoader
{
    private static ConcurrentDictionary<int, string> cache;

    static EmbeddedStringLoader()
    {
        cache = new ConcurrentDictionary<int, string>();
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static string GetString(int id)
    {
        string str;
        if (cache.TryGetValue(id, out str))
            return str;
        return GetString(id, true);
    }
}
