/*
 * Holds one settable connection information object, so every page sharing this source reads
 * whatever object is currently assigned.
 */
using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.SqlServerArchiveManager
{
    public class UserInformationSource : IDbConnectionInformationSource
    {
        public IDbConnectionInformation ConnectionInformation { get; set; }

        public UserInformationSource(IDbConnectionInformation connectionInformation)
        {
            ConnectionInformation = connectionInformation;
        }
    }
}
