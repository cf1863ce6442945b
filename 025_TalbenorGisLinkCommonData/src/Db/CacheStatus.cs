#if !MONO
using System.IO.Compression;
using Talbenor.GisLink.Common.Data.Config;
using Oracle.ManagedDataAccess;
using Oracle.ManagedDataAccess.Client;

namespace Talbenor.GisLink.Common.Data.Db
{
    public enum CacheStatus { Unpopulated, Valid, Invalid }
}
#endif
