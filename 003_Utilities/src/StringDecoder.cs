/*
 * Returns strings by integer id, serving them from a shared thread-safe cache and otherwise
 * handing the id to the two-argument DecodeString overload.
 */
using System.Collections.Concurrent;
using System.Runtime.CompilerServices;

internal static partial class StringDecoder
{
    private static ConcurrentDictionary<int, string> cache;

    static StringDecoder()
    {
        cache = new ConcurrentDictionary<int, string>();
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    internal static string DecodeString(int id)
    {
        string value;
        return cache.TryGetValue(id, out value) ? value : DecodeString(id, true);
    }
}
