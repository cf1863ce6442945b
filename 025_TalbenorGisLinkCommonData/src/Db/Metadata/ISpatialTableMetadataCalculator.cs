using Talbenor.GisLink.Common.Utility.Geo;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace Talbenor.GisLink.Common.Data.Db.Metadata
{
    // tag::definition[]
    public interface ISpatialTableMetadataCalculator
    {
        /// <summary>
        /// Gets the SRID of the first item from the target gemoetry column.
        /// </summary>
        /// <param name="db"></param>
        /// <param name="nRetries">
        ///     Number of additional checks if the result is zero. Passing zero will perform no retry.
        /// </param>
        /// <returns>SRID</returns>
        /// <exception cref="System.Data.Common.DbException"/>
        string GetSridFromGeom(
            ConnectionInfoDbDatabase db,
            int nRetries = 3);

        /// <summary>
        /// Calculates the MBR (i.e., X- and Y-Extents or MinX, MaxX, MinY, and MaxY) from a target geometry column.
        /// </summary>
        /// <param name="db"></param>
        /// <param name="token"></param>
        /// <returns></returns>
        Task<SpatialExtents> CalculateMbrFromGeometry(
            ConnectionInfoDbDatabase db,
            CancellationToken token);
    }
    // end::definition[]
}
