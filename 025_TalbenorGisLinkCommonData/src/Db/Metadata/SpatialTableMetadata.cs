/*
 * Describes the spatial metadata of one table's geometry column: its names, extents, SRID, a
 * non-negative tolerance and a cache status. Identity is the pair of table and geometry column
 * names, which Id joins with a comma and IdToArray splits back, so both names reject commas. The
 * Populate overloads set extents, SRID and tolerance together and mark the cache Valid. The
 * name-only constructor leaves the cache Unpopulated.
 */
using System;
using System.Linq;
using Talbenor.GisLink.Common.Data.Db.Repository;
using Talbenor.GisLink.Common.Utility.Geo;

namespace Talbenor.GisLink.Common.Data.Db.Metadata
{
    public class SpatialTableMetadata : IEquatable<SpatialTableMetadata>, IUniqueId
    {
        //Fields
        private string                  m_tableName;
        private string                  m_geometryColumn;
        private double?                 m_tolerance;

        //Propeties
        public string                   TableName
        { 
            get{ return m_tableName; }
            // Commas are refused because Id joins the two names with a comma, and IdToArray
            // requires exactly two parts after splitting.
            set
            {
                if ( value.Contains(",") )
                    throw new ArgumentException("TableName string must not contain commas.");

                m_tableName = value;
            }
        }
        public SpatialExtents           Extents         { get; set; }
        public string                   GeometryColumn
        {
            get{ return m_geometryColumn; }
            set
            {
                if ( value.Contains(",") )
                    throw new ArgumentException("GeometryColumn string must not contain commas.");

                m_geometryColumn = value;
            }
        }
        public string                   SRID            { get; set; }
        public double?                  Tolerance       
        {
            get{ return m_tolerance; }
            // Example: setting -0.005 stores 0.005, and null stays null.
            set
            {
                //Assign the absolute value, tolerances cannot be negative.
                m_tolerance = (value.HasValue == true)
                                ? Math.Abs(value.Value)
                                : (double?)null;
            }
        }
        /// <summary>
        /// Set to Unpopulated by the name-only constructor, to Valid by Populate, and to Invalid
        /// only through SetCacheInvalid.
        /// </summary>
        public CacheStatus              Cache           { get; set; }
        /// <summary>
        /// Example: table "ROADS" with column "GEOM" gives "ROADS,GEOM", which IdToArray splits
        /// back into the two names.
        /// </summary>
        public string                   Id
        {
            get{ return String.Join( ",", new[]{TableName, GeometryColumn} ); }
        }
        public ISpatialTableMetadataCalculator Calculator { get; set; }
        

        //Constructs, Destructs, Copies.
        public SpatialTableMetadata( SpatialTableMetadata original )
        {
            #pragma warning disable CC0038 // Remove call?  No, readability takes precedence.
            this.TableName          = (original.TableName == null) ? (string)null : original.TableName;
            this.GeometryColumn     = (original.GeometryColumn == null) ? (string)null :  original.GeometryColumn;
            #pragma warning restore CC0038 // Remove call?

            // Extents, SRID and tolerance are copied only when all three are set on the original;
            // otherwise the copy keeps just the two names.
            if ( original.Extents != null && original.SRID != null )
            {
                if ( original.Tolerance != null )
                {
                    //Copy the object, not the reference.
                    var extentsCopy     = new SpatialExtents( original.Extents.LowerX, original.Extents.LowerY, original.Extents.UpperX, original.Extents.UpperY );

                    //Populate this object's properties.
                    Populate( extentsCopy, original.SRID, original.Tolerance );
                }
            }
        }


        /// <summary>
        /// Tolerance may be null. A negative tolerance is stored as its absolute value by the
        /// Tolerance setter, and the cache ends up Valid through Populate.
        /// </summary>
        public SpatialTableMetadata( 
                                   string table,
                                   string geomColumn,
                                   double lowerX,
                                   double lowerY,
                                   double upperX,
                                   double upperY,
                                   string srid,
                                   double? tolerance )
        {
            //Assign the properties using the overloaded public Populate method.
            this.TableName           = table;
            this.GeometryColumn      = geomColumn;
            var extents              = new SpatialExtents( lowerX, lowerY, upperX, upperY );
            this.Populate( extents, srid, tolerance );
        }

        public SpatialTableMetadata( 
                                   string table,
                                   string geomColumn,
                                   SpatialExtents extents,
                                   string srid,
                                   double? tolerance )
        {
            //Assign the properties using the overloaded public Populate method.
            this.TableName = table;
            this.GeometryColumn = geomColumn;
            // Stores the given extents object itself rather than a copy, then marks the cache
            // Valid.
            this.Populate( extents, srid, tolerance );
        }

        /// <summary>
        /// Leaves Extents, SRID and Tolerance unset and marks the cache Unpopulated. The
        /// repositories use this for name-only listings.
        /// </summary>
        public SpatialTableMetadata( string table, string geomColumn )
        {
            this.TableName      = table;
            this.GeometryColumn = geomColumn;
            this.Cache          = CacheStatus.Unpopulated;
        }

        public void SetCacheInvalid()
        {
            this.Cache = CacheStatus.Invalid;
        }

        public void SetCacheValid()
        {
            this.Cache = CacheStatus.Valid;
        }

        /// <summary>
        /// Compares only the two names, with case-sensitive ordinal string equality. Items with
        /// different extents or SRIDs are equal when their names match, but "roads" and "ROADS" are
        /// not equal.
        /// </summary>
        public bool     Equals( SpatialTableMetadata other )
        {
            if ( this.TableName == other.TableName && this.GeometryColumn == other.GeometryColumn )
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Replaces all three values at once and marks the cache Valid, even when the values passed
        /// are null.
        /// </summary>
        public void     Populate( 
                                    SpatialExtents extents,
                                    string srid,
                                    double? tolerance )
        {
            this.Extents    = extents; 
            this.SRID       = srid;
            this.Tolerance  = tolerance;

            //Flag the cache as valid..
            this.SetCacheValid();
        }
        public void     Populate(
                                    double lowerX,
                                    double lowerY,
                                    double upperX,
                                    double upperY,
                                    string srid,
                                    double? tolerance )
        {
            var extents    = new SpatialExtents( lowerX, lowerY, upperX, upperY );
            Populate( extents, srid, tolerance );
        }

        /// <summary>
        /// Example: "ROADS,GEOM" gives ["ROADS", "GEOM"], while "ROADS" or "A,B,C" throw
        /// ArgumentException. Empty parts survive the split, so "ROADS," passes with an empty
        /// column name.
        /// </summary>
        public static string[]  IdToArray( string id )
        {
            string[]        id_pair                 = id.Split( new[] { ',' } );
            if (id_pair.Length != 2)
                throw new ArgumentException
                (
                    "Non-conformant ID string. ID string must follow the pattern 'table,column'."
                );

            return id_pair;
        }
    }
}
