// Stand-in for the Oracle client's exception (see OracleConnection.cs): raised when a connection
// is opened, since no Oracle server is available here.
using System.Data.Common;

namespace Oracle.ManagedDataAccess.Client
{
    public sealed class OracleException : DbException
    {
        internal OracleException(int number, string message)
            : base(message)
        {
            Number = number;
        }

        /// <summary>The ORA error number; 024's interpreter reads it by this name.</summary>
        public int Number { get; }
    }
}
