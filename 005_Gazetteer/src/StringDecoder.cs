using System.Globalization;

namespace Gazetteer
{
    /// <summary>
    /// Placeholder for the class that hides this add-in's own strings; its table is not in the
    /// project. It hands back the id as text: no table and no decoder are written (see README).
    /// </summary>
    internal static class StringDecoder
    {
        internal static string DecodeString(int id)
        {
            return id.ToString(CultureInfo.InvariantCulture);
        }
    }
}
