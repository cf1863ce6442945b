// Stand-in for the Oracle client for .NET Framework, which is not served for net48; no Oracle
// server can be had here either. The connection string is parsed as the callers build it, and
// Open always raises an OracleException saying that no Oracle server is available, so every
// Oracle job runs its own error path.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

namespace Oracle.ManagedDataAccess.Client
{
    public sealed class OracleConnection : DbConnection
    {
        // The keywords the callers write: "Data Source=..;User Id=..;Password=..;".
        private static readonly HashSet<string> Keywords = new HashSet<string>(StringComparer.OrdinalIgnoreCase) { "data source", "user id", "password" };

        private string _connectionString = string.Empty;
        private string _dataSource = string.Empty;

        public OracleConnection()
        {
        }

        public OracleConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public override string ConnectionString
        {
            get { return _connectionString; }
            set
            {
                var builder = new DbConnectionStringBuilder { ConnectionString = value ?? string.Empty };
                foreach (string keyword in builder.Keys)
                {
                    if (!Keywords.Contains(keyword))
                    {
                        throw new ArgumentException(string.Format("Connection string keyword '{0}' is not supported.", keyword));
                    }
                }
                object dataSource;
                _dataSource = builder.TryGetValue("data source", out dataSource) ? dataSource.ToString() : string.Empty;
                _connectionString = value ?? string.Empty;
            }
        }

        public override string DataSource
        {
            get { return _dataSource; }
        }

        public override string Database
        {
            get { return string.Empty; }
        }

        public override string ServerVersion
        {
            get { throw NotOpen(); }
        }

        // Open never succeeds, so the connection stays closed.
        public override ConnectionState State
        {
            get { return ConnectionState.Closed; }
        }

        public override void Open()
        {
            throw new OracleException(12541, string.Format("ORA-12541: cannot connect to data source '{0}': no Oracle server is available here.", _dataSource));
        }

        public override void Close()
        {
        }

        public override void ChangeDatabase(string databaseName)
        {
            throw NotOpen();
        }

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            throw NotOpen();
        }

        protected override DbCommand CreateDbCommand()
        {
            return new OracleCommand { Connection = this };
        }

        internal static InvalidOperationException NotOpen()
        {
            return new InvalidOperationException("The connection is not open: no Oracle server is available here.");
        }
    }
}
