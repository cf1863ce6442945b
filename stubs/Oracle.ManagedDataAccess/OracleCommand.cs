// Stand-in for the Oracle client's command (see OracleConnection.cs). A command runs only on an
// open connection, and no connection opens here, so every Execute call raises the
// InvalidOperationException of a closed connection.
using System.Data;
using System.Data.Common;

namespace Oracle.ManagedDataAccess.Client
{
    public sealed class OracleCommand : DbCommand
    {
        private readonly OracleParameterCollection _parameters = new OracleParameterCollection();

        public OracleCommand()
        {
        }

        public OracleCommand(string commandText)
        {
            CommandText = commandText;
        }

        public OracleCommand(string commandText, OracleConnection connection)
        {
            CommandText = commandText;
            Connection = connection;
        }

        /// <summary>Whether parameters are bound by name (":MyTable") rather than by position.</summary>
        public bool BindByName { get; set; }

        public override string CommandText { get; set; }

        /// <summary>
        /// This stub starts CommandTimeout at 30 seconds, unlike ODP.NET's OracleCommand, whose
        /// default of 0 sets no limit; nothing in this stub reads the value.
        /// </summary>
        public override int CommandTimeout { get; set; } = 30;

        public override CommandType CommandType { get; set; } = CommandType.Text;

        public override bool DesignTimeVisible { get; set; }

        public override UpdateRowSource UpdatedRowSource { get; set; }

        protected override DbConnection DbConnection { get; set; }

        protected override DbTransaction DbTransaction { get; set; }

        public new OracleParameterCollection Parameters
        {
            get { return _parameters; }
        }

        protected override DbParameterCollection DbParameterCollection
        {
            get { return _parameters; }
        }

        public override void Cancel()
        {
        }

        public override int ExecuteNonQuery()
        {
            throw OracleConnection.NotOpen();
        }

        public override object ExecuteScalar()
        {
            throw OracleConnection.NotOpen();
        }

        public new OracleDataReader ExecuteReader()
        {
            throw OracleConnection.NotOpen();
        }

        public new OracleDataReader ExecuteReader(CommandBehavior behavior)
        {
            throw OracleConnection.NotOpen();
        }

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            throw OracleConnection.NotOpen();
        }

        public override void Prepare()
        {
            throw OracleConnection.NotOpen();
        }

        protected override DbParameter CreateDbParameter()
        {
            return new OracleParameter();
        }
    }
}
