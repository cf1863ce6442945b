using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using Talbenor.WorkloadModeller.Utilities;

namespace Talbenor.WorkloadModeller.Database
{
    /// <summary>
    /// Paths, unique names and the SQL list texts the database classes build from filter settings.
    /// </summary>
    public static class FileUtilities
    {
        /// <summary>
        /// The folder this library was loaded from, ending with a separator.
        /// </summary>
        public static string ApplicationPath()
        {
            return Common.GetFolderFromFileName(typeof(FileUtilities).Assembly.Location);
        }

        public static string GetFileExtensionFromFullPath(string fullPath)
        {
            return Path.GetExtension((fullPath ?? string.Empty).Replace('\\', Path.DirectorySeparatorChar));
        }

        /// <summary>
        /// A suffix that makes a table or view name unique: letters and digits only.
        /// </summary>
        public static string GenerateUniqueString()
        {
            return Guid.NewGuid().ToString("N");
        }

        /// <summary>
        /// The names as a list of quoted SQL literals: 'a','b'.
        /// </summary>
        public static string StrArrayStringify(List<string> names)
        {
            return string.Join(",", names.Select(n => "'" + (n ?? string.Empty).Replace("'", "''") + "'"));
        }

        /// <summary>
        /// A filter's comma separated values as a list of quoted SQL literals.
        /// </summary>
        public static string FilterStringify(string filter)
        {
            return FilterStringify(filter, null);
        }

        /// <summary>
        /// As FilterStringify(filter), leaving out one value (the "not a life risk" entry, tested on its own).
        /// </summary>
        public static string FilterStringify(string filter, string leaveOut)
        {
            return StrArrayStringify(WmFilter.SplitValues(filter).Where(v => leaveOut == null || !v.Equals(leaveOut, StringComparison.OrdinalIgnoreCase)).ToList());
        }

        /// <summary>
        /// The life-risk lookup of the database: a value held in an overlay to its life-risk
        /// category.
        /// </summary>
        public static Dictionary<string, string> LifeRiskLookup(DbGeneric db)
        {
            Dictionary<string, string> lookup = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            DataTable table = db.GetData(Select.LifeRiskSpatialDefinition);
            if (table != null)
            {
                foreach (DataRow row in table.Rows)
                {
                    lookup[row[0].ToString()] = row[1].ToString();
                }
            }
            return lookup;
        }
    }
}
