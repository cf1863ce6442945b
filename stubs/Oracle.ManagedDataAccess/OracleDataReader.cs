// Stand-in for the Oracle client's reader and transaction (see OracleConnection.cs). Both need an
// open connection, and no connection opens here, so none is ever made: the callers only name the
// types and call the ADO.NET base members on them.
using System.Data.Common;

namespace Oracle.ManagedDataAccess.Client
{
    public abstract class OracleDataReader : DbDataReader
    {
    }

    public abstract class OracleTransaction : DbTransaction
    {
    }
}
