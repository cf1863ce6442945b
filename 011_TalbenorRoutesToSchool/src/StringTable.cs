namespace Talbenor.RoutesToSchool
{
    /// <summary>
    /// Placeholder for the add-in's hidden string table, which the first commit does not hold:
    /// each call hands back the id as text (no table, no decoder; see shared/GUIDE.md, "Hidden
    /// strings").
    /// </summary>
    internal static class StringTable
    {
        public static string GetString(int id)
        {
            return id.ToString();
        }
    }
}
