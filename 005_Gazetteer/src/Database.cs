/*
 * Base class for one gazetteer data source: it holds connection settings, table name and owner,
 * and builds and runs the address and metadata queries. Subclasses supply the database-specific
 * parts: the connection, the data adapter, the WHERE and postcode conditions, and the table-list
 * and column queries. Each of these throws here. The shared queries all go through ExecuteQuery.
 * ExecuteQuery binds any values queued earlier by Parameter, so Parameter calls must come before
 * the query that uses them, and the queue is emptied after every run. Failures are shown in
 * message boxes and reported to callers as a null table.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data.Common;
using Npgsql;
using System.Data;
using System.Data.SqlClient;
using System.Windows;
using Oracle.ManagedDataAccess.Client;

namespace Gazetteer
{
    public class Database
    {
        /// <summary>
        /// The DatabaseType of each kind of database, also the type attribute of the XML definitions
        /// </summary>
        public const string PostGis = "PostGres";
        /// <summary>
        /// These strings are compared with DatabaseType, so they must match the type values written
        /// in definition files exactly.
        /// </summary>
        public const string SqlServer = "SQL Server";
        public const string Oracle = "Oracle Spatial";
        public const string MsAccess = "Microsoft Access";

        /// <summary>
        /// Owner of a table that has none
        /// </summary>
        public const string NoOwner = "";

        #region Private
        protected DbConnection _connection;
        private string _databasetype;
        private string _source;
        private string _port;
        private string _user;
        protected string _pw;
        private string _table;
        private string _dbname;
        private string _owner;
        private bool _winAuth;
        /// <summary>
        /// Read only by the Spatialite error branch of ExecuteQuery; false selects the message that
        /// the file may not be a valid database.
        /// </summary>
        internal bool sourceAccessible = true;

        /// <summary>
        /// Values of the @p0, @p1 ... placeholders of the next query, added by Parameter
        /// </summary>
        private List<object> _parameters = new List<object>();

        /// <summary>
        /// This key is used to encrypt passwords stored in the ldt
        /// </summary>
        private string _encryptKey = "QWERTYUIOPASDFGHJKLZXCVBNM";

        #endregion Private

        #region Public



        //default constructor, to be used in data binding
        public Database()
        {
        }

        public virtual string DatabaseType {get { return _databasetype; } set { _databasetype = value; } }

        public virtual string Source { get { return _source; } set { _source = value; } }

        public virtual string Port { get { return _port; } set { _port = value; } }

        public virtual string User { get { return _user; } set { _user = value; } }

        /// <summary>
        /// _pw always holds the plain password. Reading the property returns it encrypted as Base64
        /// with _encryptKey, and setting it decrypts, so stored definitions hold only the encrypted
        /// form. Null, empty or whitespace values pass through unchanged both ways.
        /// </summary>
        public virtual string Password { get
            {
                if (!string.IsNullOrWhiteSpace(_pw))
                {
                    // We have something
                    encryption encrypt = new encryption();
                    return encrypt.EncryptToBase64String(_pw, _encryptKey);
                }

                // No password provided
                return _pw;
            }
            set
            {
                if (!string.IsNullOrWhiteSpace(value))
                {
                    // We have something to decrypt
                    encryption encrypt = new encryption();
                    _pw = encrypt.DecryptFromBase64String(value, _encryptKey);
                    return;
                }

                _pw = value;
            }
        }

        /// <summary>
        /// Used to set password field with unencrypted password
        /// </summary>
        /// <param name="UserInput"></param>
        public void SetUnencryptedPassword(string UserInput)
        {
            // Bypasses the decrypting setter, for text typed by the user.
            this._pw = UserInput;
        }

        

        public virtual string Table { get { return _table; } set{_table = value;} }

        public virtual string DbName
        {
            get
            {
                return _dbname;
            }
            set
            {
                _dbname = value;
            }
        }

        public virtual string Owner
        {
            get
            {
                return _owner;
            }
            set
            {
                _owner = value;
            }
        }

        public virtual bool WindowsAuthentication
        {
            get
            {
                return _winAuth;
            }
            set
            {
                _winAuth = value;
            }
        }

        /// <summary>
        /// Returns the table name, prefixed with its owner when one is set
        /// </summary>
        /// <returns></returns>
        internal string QualifiedTableName()
        {
            // A null or whitespace owner gives the bare table name; owner dbo and table addr give
            // dbo.addr.
            string tableName = null;
            if (string.IsNullOrWhiteSpace(this._owner))
            {
                tableName = this.Table;
            }
            else
            {
                tableName = this._owner + "." + this.Table;
            }

            return tableName;
        }

        #endregion Public
        #region SQL

        public virtual DbConnection Connection()
        {
            throw new Exception("Virtual method - descendent classes need to implement this method");
        }

        /// <summary>
        /// Opens and closes one connection to prove the settings work; any error is shown to the
        /// user and gives false instead of propagating.
        /// </summary>
        public bool TestConnection()
        {
            bool result = false;
            try
            {
                DbConnection conn = Connection();
                conn.Open();
                conn.Close();
                result = true;
            }
            catch(Exception ex)
            {
                Utils.Show(() => MessageBox.Show(ex.Message, Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Warning));
            }
            return result;
        }

        public virtual DataAdapter DataApapter()
        {
            throw new Exception("Virtual method - descendent classes need to implement this method");
        }

        public virtual string GetWhereClause(Gazetteer gaz, List<GazetteerSearchField> searchCriteria, string searchAll, string searchOption, bool forceUpperCaseInDatabase)
        {
            throw new Exception("Virtual method - descendent classes need to implement this method");
        }

        internal virtual string BuildPostCodeCondition(string postcodeColumnName, string postCode, bool forceUpperCaseInDatabase)
        {
            throw new Exception("Virtual method - descendent classes need to implement this method");
        }

        /// <summary>
        /// Builds the address search. Easting and northing come first, then each result field
        /// aliased to its display name. The statement is wrapped as a derived table named results.
        /// With one result field Street shown as Street Name, the text is SELECT * FROM ( SELECT E,
        /// N, Street AS "Street Name" FROM owner.table WHERE … ) results. A null WHERE clause from
        /// the subclass means no filter.
        /// </summary>
        public virtual DataTable FindAddresses(Gazetteer gaz, List<GazetteerSearchField> searchCriteria, string searchAll, string searchOption, bool forceUpperCaseInDatabase)
        {
            StringBuilder sql = new StringBuilder(@"SELECT * FROM ( ");
            sql.AppendFormat(@" SELECT {0}, {1}", gaz.EastingField.Name, gaz.NorthingField.Name);
            for (int i = 0; i < gaz.ResultFields.Count; i++)
            {
                sql.AppendFormat(@", {0} AS ""{1}""", gaz.ResultFields[i].Name, gaz.ResultFields[i].DisplayName);
            }
            sql.AppendFormat(@" FROM {0} ", QualifiedTableName());
            string where = this.GetWhereClause(gaz, searchCriteria, searchAll, searchOption, forceUpperCaseInDatabase);
            if (where != null)
            {
                sql.Append(" WHERE ").Append(where);
            }
            sql.Append(" ) results");
            return this.ExecuteQuery(sql.ToString());
        }

        public virtual DataTable FindAddressesForPostCode(Gazetteer gaz, string AddressColumnName, string PostCode, bool forceUpperCaseInDatabase)
        {
            var sql = new StringBuilder();
            // executes a query with the address string, that contains the postcode.
            string PostcodeColumn;
            PostcodeColumn = null;

            // With no configured postcode field, the first search field named POSTCODE (any case)
            // is used, and then the result fields are checked the same way.
            if (gaz.PostcodeField == null)
            {
                // Not defined, so have a guess...
                // Check the search fields to see if any of them are 'POSTCODE'

                foreach (GazetteerField g in gaz.SearchFields)
                {
                    if (g.Name.ToUpper() == "POSTCODE") { PostcodeColumn = g.Name; break; }
                }

                // Not found yet, so try result fields
                if (PostcodeColumn == null)
                {
                    foreach (GazetteerField g in gaz.ResultFields)
                    {
                        if (g.Name.ToUpper() == "POSTCODE") { PostcodeColumn = g.Name; break; }
                    }
                }
            }
            else { PostcodeColumn = gaz.PostcodeField.Name; }


            if (PostcodeColumn != null)
            {
                // Returns easting, northing and the address column for rows whose address is
                // non-empty and which meet the subclass's postcode condition.
                sql.AppendFormat(@"SELECT {0}, {1}, {2} FROM {3} WHERE LENGTH({2}) > 0 AND {4}", gaz.EastingField.Name, gaz.NorthingField.Name, AddressColumnName, QualifiedTableName(), this.BuildPostCodeCondition(PostcodeColumn, PostCode, forceUpperCaseInDatabase));
                return this.ExecuteQuery(sql.ToString());
            }
            else
            {
                // Without a postcode column no query runs, and the caller gets an empty table
                // rather than null.
                return new DataTable();
            }
        }

        internal virtual string BuildTableListQuery()
        {
            throw new Exception("Virtual method - descendent classes need to implement this method");
        }

        public virtual DataTable TableList()
        {
            return this.ExecuteQuery(BuildTableListQuery());
        }


        internal virtual string BuildColumnQuery(string schemaName, string tableName)
        {
            throw new Exception("Virtual method - descendent classes need to implement this method");
        }

        /// <summary>
        /// Returns a table containing the columns along with their data types - first column is the name, 2nd column is the data type
        /// </summary>
        /// <param name="schemaName"></param>
        /// <param name="tableName"></param>
        /// <returns></returns>
        public DataTable TableColumns(string schemaName, string tableName)
        {
            // ExecuteQuery returns null on failure; the renaming below then throws and is caught,
            // so callers may still receive null.
            DataTable dt = ExecuteQuery(BuildColumnQuery(schemaName, tableName));
            
            // Rename the columns for ease of use later
            try
            {
                // Later code can use colName and dataType whatever names the database used for the
                // first two columns.
                dt.Columns[0].ColumnName = "colName";
                dt.Columns[1].ColumnName = "dataType";
            }
            catch
            {
                // Must already be set
            }
            
            return dt;
        }

        public virtual List<GazetteerField> TableColumnsAsGazetteerFields(string schemaName, string tableName)
        {
            List<GazetteerField> cols = new List<GazetteerField>();
            DataTable dt = TableColumns(schemaName, tableName);
            if (dt == null)
            {
                return cols;
            }
            foreach (DataRow row in dt.Rows)
            {
                // Column 0 is taken as the name and column 1 as the data type, matching the order
                // the column query returns.
                GazetteerField f = new GazetteerField(row[0].ToString(), row[1].ToString());
                cols.Add(f);
            }
            return cols;
        }


        /// <summary>
        /// Runs in two stages. First the command is built and the queued parameters are attached;
        /// an error here is shown to the user and the result becomes null. Then the query is filled
        /// through the subclass adapter between Open and Close. An error in that stage also gives
        /// null. The caller checks for null; no exception reaches it.
        /// </summary>
        internal DataTable ExecuteQuery(string sql)
        {
            DataTable data = new DataTable();
            DbCommand command = null;
            try
            {
                command = Connection().CreateCommand();
                command.CommandText = sql;
                command.CommandType = CommandType.Text;
                // CommandTimeout is in seconds, so a query may run up to one minute.
                command.CommandTimeout = 60;
                for (int i = 0; i < _parameters.Count; i++)
                {
                    DbParameter parameter = command.CreateParameter();
                    // Names @p0, @p1 … follow list order, matching the placeholders Parameter
                    // returned when the values were queued.
                    parameter.ParameterName = "@p" + i;
                    parameter.Value = _parameters[i];
                    command.Parameters.Add(parameter);
                }
            }
            catch(Exception ex)
            {
                // For Spatialite the source is a file path, so a missing file or an unreadable
                // file gets its own message before the raw error.
                if (this.DatabaseType == "Spatialite")
                {
                    // Check if the database file has been relocated/moved
                    if (!System.IO.File.Exists(this.Source))
                    {
                        Utils.Show(() => MessageBox.Show(string.Format("The file '{0}' does not exist. \n\nThe file may have been relocated or renamed.", this.Source), Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Warning));
                    }
                    else if (!sourceAccessible)
                    {
                        Utils.Show(() => MessageBox.Show(string.Format("Cannot read the file '{0}' - it may not be a valid sqlite .db file.", this.Source), Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Warning));
                    }
                    else
                    {
                        Utils.Show(() => MessageBox.Show(ex.Message, Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Warning));
                    }
                }
                else
                {
                    Utils.Show(() => MessageBox.Show(ex.Message, Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Warning));
                }


                data = null;
            }
            // Cleared whether or not building succeeded, so the next query's placeholders start
            // again at @p0.
            _parameters.Clear();

            if (command != null)
            {
                // The subclass adapter is cast to DbDataAdapter so it can take the command as its
                // SelectCommand.
                DbDataAdapter adapter = (DbDataAdapter)DataApapter();
                adapter.SelectCommand = command;

                try
                {
                    Connection().Open();
                    adapter.Fill(data);


                }

                catch (Exception ex)
                {

                    // This one SAP Iq driver error is shown as an information message with the
                    // driver prefix removed; every other error shows its raw text.
                    if (this.DatabaseType == "SAP Iq" && ex.Message.StartsWith("[Sybase][ODBC Driver][SQL Anywhere]SELECT Command with intermediate query results cannot be an updatable cursor."))
                    {
                        StringBuilder sb = new StringBuilder("SELECT Command with intermediate query results cannot be an updatable cursor.");
                        Utils.Show(() => MessageBox.Show(sb.ToString(), Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Information));
                    }

                    else
                    {
                        Utils.Show(() => MessageBox.Show(ex.Message, Loader.AppName, MessageBoxButton.OK, MessageBoxImage.Warning));
                    }

                    data = null;
                }
                finally
                {
                    // Closes in finally so a failed fill does not leave the connection open.
                    Connection().Close();

                }
                
            }

            return data;
        }

        /// <summary>
        /// Adds a value for the next query and returns its placeholder
        /// </summary>
        internal string Parameter(object value)
        {
            // Null is queued as DBNull.Value so the provider sends SQL NULL; two calls return @p0
            // then @p1.
            _parameters.Add(value ?? DBNull.Value);
            return "@p" + (_parameters.Count - 1);
        }

        /// <summary>
        /// The base assumes case-insensitive comparison; subclasses can override it, and
        /// IsCaseSensitive reports the result.
        /// </summary>
        internal virtual bool CaseSensitiveByDefault()
        {
            return false;
        }

        public bool IsCaseSensitive
        {
            get
            {
                return CaseSensitiveByDefault();
            }
        }

        #endregion SQL

    }

}
