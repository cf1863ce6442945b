using System;
using System.Data.Common;
using System.Globalization;

namespace Talbenor.GisLink.Common.Utility.Validation
{
    /// <summary>
    /// Reads numeric columns whatever numeric type the provider returns; a null column reads as
    /// zero.
    /// </summary>
    public static class DbDataReaderExtender
    {
        public static int SafeGetInt32(this DbDataReader reader, int ordinal)
        {
            return reader.IsDBNull(ordinal) ? 0 : Convert.ToInt32(reader.GetValue(ordinal), CultureInfo.InvariantCulture);
        }

        public static double SafeGetDouble(this DbDataReader reader, int ordinal)
        {
            return reader.IsDBNull(ordinal) ? 0.0 : Convert.ToDouble(reader.GetValue(ordinal), CultureInfo.InvariantCulture);
        }
    }
}
