/*
 * Reads a DataRow cell by column name with an unboxing cast, so a DBNull or another stored type
 * throws.
 */
using System.Data;

namespace Talbenor.GisLink.Common.Data.Db
{
    public static class DataRowExtender
    {
        public static TResult GetByColumnName<TResult>(this DataRow row, string columnName)
        {
            return (TResult)row[columnName];
        }
    }
}
