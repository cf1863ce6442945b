namespace Talbenor.WorkloadModeller.Database
{
    /// <summary>
    /// The code's own hidden strings (SQL text and names). The string table is not part of the
    /// project, so each call hands back its id as text.
    /// </summary>
    public static class StringLookup
    {
        public static string bw(int id)
        {
            return id.ToString();
        }

        public static string Get(int id)
        {
            return id.ToString();
        }
    }
}
