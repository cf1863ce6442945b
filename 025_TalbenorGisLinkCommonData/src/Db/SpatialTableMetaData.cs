using Talbenor.GisLink.Common.Utility.Geo;
using Talbenor.GisLink.Common.Utility.Validation;
using System;
using System.Linq;

namespace Talbenor.GisLink.Common.Data.Db
{
	/// <summary>
	/// Metadata for one geometry column of one table. Identity is based only on the table and
	/// column names.
	/// </summary>
	public class SpatialTableMetaData : IEquatable<SpatialTableMetaData>
	{
		/// <summary>
		/// The name of the table from which the information was retrieved
		/// </summary>
		public String TableName { get; set; }

		/// <summary>
		/// The <see cref="SpatialExtents"/> for the geometry column.
		/// This is in the same unit as the <see cref="SRID"/> for this object.
		/// </summary>
		public SpatialExtents Extents { get; set; }

		public String GeometryColumn { get; set; }

		/// <summary>
		/// The SRID of the geometry column described in this meta data.
		/// This is a string because the value may be non-numeric
		/// </summary>
		public String SRID { get; set; }

		/// <summary>
		/// The tolerance used when applying operations to the geometry column
		/// </summary>
		public double Tolerance { get; set; }

		/// <summary>
		/// Unpopulated after the two-argument constructor, Valid after Populate, and Invalid only
		/// after an explicit call to InvalidateCache.
		/// </summary>
		public CacheStatus Cache { get; set; }

		public SpatialTableMetaData(string table, string geomColumn, double lowerX, double lowerY, double upperX, double upperY, string srid, double tolerance)
		{
			TableName = table;
			GeometryColumn = geomColumn;

			SpatialExtents extents = new SpatialExtents(lowerX, lowerY, upperX, upperY);
			Populate(extents, srid, tolerance);
		}

		public SpatialTableMetaData(string table, string geomColumn, SpatialExtents extents, string srid, double tolerance)
		{
			TableName = table;
			GeometryColumn = geomColumn;

			Populate(extents, srid, tolerance);
		}

		/// <summary>
		/// Instantiate a data meta with out populating the meta data
		/// Shouldn't use this constructor unless you mean it...
		/// </summary>
		public SpatialTableMetaData(string table, string geomColumn)
		{
			TableName = table;
			GeometryColumn = geomColumn;
			Cache = CacheStatus.Unpopulated;
		}

		public void InvalidateCache()
		{
			Cache = CacheStatus.Invalid;
		}

		public void ValidateCache()
		{
			Cache = CacheStatus.Valid;
		}

		public bool Equals(SpatialTableMetaData other)
		{
			// Names are compared with ==, so the match is case-sensitive, unlike the UPPER lookups
			// in the database code. Extents, SRID and tolerance are ignored.
			if (other != null
					&& TableName == other.TableName
					&& GeometryColumn == other.GeometryColumn)
			{
				return true;
			}

			return false;
		}

		/// <summary>
		/// The clone shares the same Extents reference, and its cache state is always set to Valid
		/// by Populate, whatever the source's state.
		/// </summary>
		public SpatialTableMetaData Clone()
		{
			return new SpatialTableMetaData(TableName, GeometryColumn, Extents, SRID, Tolerance);
		}

		/// <summary>
		/// Populate the extents, srid, and tolerance in a single method without having to set each individually.
		/// </summary>
		public void Populate(SpatialExtents extents, string srid, double tolerance)
		{
			Extents = extents;
			SRID = srid;
			Tolerance = tolerance;
			Cache = CacheStatus.Valid;
		}
	}
}
