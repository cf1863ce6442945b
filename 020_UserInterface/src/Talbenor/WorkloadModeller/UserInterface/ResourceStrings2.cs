using System.Globalization;

namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// Placeholder for the class that hides this library's own strings (see the project's guide):
    /// it has only the called signature and hands back the id as text. No table, no decoder.
    /// </summary>
    internal static class ResourceStrings2
    {
        internal static string bu(int id)
        {
            return id.ToString(CultureInfo.InvariantCulture);
        }
    }
}
