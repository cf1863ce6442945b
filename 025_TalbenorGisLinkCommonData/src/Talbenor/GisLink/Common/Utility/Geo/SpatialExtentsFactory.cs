/*
 * Builds SpatialExtents from one DataRow by reading four named columns as doubles.
 */
using Talbenor.GisLink.Common.Data.Db;
using System.Data;

namespace Talbenor.GisLink.Common.Utility.Geo
{
    public static class SpatialExtentsFactory
    {
        public static SpatialExtents Instantiate(DataRow row, string lowerXColumn, string lowerYColumn, string upperXColumn, string upperYColumn)
        {
            // A DBNull or non-double cell fails the unboxing cast, so the Oracle caller tests
            // lowerX for null before calling.
            double minX = row.GetByColumnName<double>(lowerXColumn), minY = row.GetByColumnName<double>(lowerYColumn), maxX = row.GetByColumnName<double>(upperXColumn), maxY = row.GetByColumnName<double>(upperYColumn);
            return new SpatialExtents(minX, minY, maxX, maxY);
        }
    }
}
