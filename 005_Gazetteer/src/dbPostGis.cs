namespace Gazetteer
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Text.RegularExpressions;
    using Npgsql;

    /// <summary>
    /// A gazetteer table in PostgreSQL/PostGIS. Search values are passed as query parameters.
    /// </summary>
    public class dbPostGis : Database
    {
        public dbPostGis()
        {
        }

        public override string DatabaseType
        {
            get
            {
                return PostGis;
            }
        }

        public override DbConnection Connection()
        {
            if (_connection == null)
            {
                _connection = new NpgsqlConnection(ConnectionString());
            }
            return _connection;
        }

        public override DataAdapter DataApapter()
        {
            return new NpgsqlDataAdapter();
        }

        /// <summary>
        /// The port defaults to PostgreSQL's own when none is given
        /// </summary>
        private string ConnectionString()
        {
            NpgsqlConnectionStringBuilder builder = new NpgsqlConnectionStringBuilder();
            builder.Host = Source;
            builder.Port = string.IsNullOrWhiteSpace(Port) ? 5432 : int.Parse(Port);
            builder.Database = DbName;
            builder.Username = User;
            builder.Password = _pw;
            return builder.ConnectionString;
        }

        internal override bool CaseSensitiveByDefault()
        {
            return true;
        }

        /// <summary>
        /// Tables and views of every schema but the system ones: schema, then name
        /// </summary>
        internal override string BuildTableListQuery()
        {
            return "SELECT table_schema AS \"Owner\", table_name AS \"Table Name\" FROM information_schema.tables WHERE table_schema NOT IN ('pg_catalog', 'information_schema') ORDER BY 1, 2";
        }

        /// <summary>
        /// Column names with their type names (varchar, int4, float8, geometry ...), which the
        /// GazetteerField type checks understand
        /// </summary>
        internal override string BuildColumnQuery(string schemaName, string tableName)
        {
            string sql = "SELECT column_name, udt_name FROM information_schema.columns WHERE table_name = " + Parameter(tableName);
            if (!string.IsNullOrWhiteSpace(schemaName))
            {
                sql += " AND table_schema = " + Parameter(schemaName);
            }
            return sql + " ORDER BY ordinal_position";
        }

        /// <summary>
        /// Each search field with a value gives one condition, joined by AND; a search-all value
        /// is looked for in every search field and the postcode, joined by OR. Returns null when
        /// there is nothing to search for.
        /// </summary>
        public override string GetWhereClause(Gazetteer gaz, List<GazetteerSearchField> searchCriteria, string searchAll, string searchOption, bool forceUpperCaseInDatabase)
        {
            string postcodeField = (gaz.PostcodeField != null && gaz.PostcodeField.IsString()) ? gaz.PostcodeField.Name : null;
            string allFields = string.IsNullOrWhiteSpace(searchAll) ? null : searchAll.Trim();
            List<string> conditions = new List<string>();
            bool postcodeSearched = false;
            foreach (GazetteerSearchField criterion in searchCriteria)
            {
                string searchFor = allFields ?? (string.IsNullOrWhiteSpace(criterion.SearchFor) ? null : criterion.SearchFor.Trim());
                GazetteerField field = criterion.Field;
                if (searchFor == null)
                {
                    continue;
                }
                if (field.IsInteger() && Regex.IsMatch(searchFor, "^[0-9]+$"))
                {
                    conditions.Add(string.Format("{0} = {1}", field.Name, Parameter(long.Parse(searchFor))));
                }
                else if (field.IsDecimal() && !field.IsInteger())
                {
                    double number;
                    if (double.TryParse(searchFor, out number))
                    {
                        conditions.Add(string.Format("{0} = {1}", field.Name, Parameter(number)));
                    }
                }
                else if (field.IsString())
                {
                    string condition = TextCondition(field.Name, forceUpperCaseInDatabase ? searchFor.ToUpper() : searchFor, searchOption);
                    if (field.Name == postcodeField)
                    {
                        condition = string.Format("({0} OR {1})", BuildPostCodeCondition(postcodeField, searchFor, forceUpperCaseInDatabase), condition);
                        postcodeSearched = true;
                    }
                    conditions.Add(condition);
                }
                else if (!field.IsInteger())
                {
                    throw new Exception(string.Format("Unknown or Unsupported DataType \"{0}\"", field.DataType));
                }
            }
            if (allFields != null && postcodeField != null && !postcodeSearched)
            {
                conditions.Add(BuildPostCodeCondition(postcodeField, allFields, forceUpperCaseInDatabase));
            }
            if (conditions.Count == 0)
            {
                return null;
            }
            return "(" + string.Join(allFields == null ? " AND " : " OR ", conditions) + ")";
        }

        /// <summary>
        /// Matches the text by the search option: Starts with, Terminates with, Exact or Partial
        /// </summary>
        private string TextCondition(string columnName, string searchFor, string searchOption)
        {
            switch (searchOption.ToUpper().Substring(0, 4))
            {
                case "TERM":
                    return string.Format("{0} LIKE {1}", columnName, Parameter("%" + searchFor));
                case "STAR":
                    return string.Format("{0} LIKE {1}", columnName, Parameter(searchFor + "%"));
                case "EXAC":
                    return string.Format("{0} = {1}", columnName, Parameter(searchFor));
                case "PART":
                    return string.Format("{0} LIKE {1}", columnName, Parameter("%" + searchFor + "%"));
                default:
                    throw new Exception(string.Format("Unknown or Unsupported search option \"{0}\"", searchOption));
            }
        }

        /// <summary>
        /// A postcode matches with its spaces and case ignored, so "ab1 2cd" finds "AB1 2CD"
        /// </summary>
        internal override string BuildPostCodeCondition(string postcodeColumnName, string postCode, bool forceUpperCaseInDatabase)
        {
            return string.Format("REPLACE(UPPER({0}), ' ', '') = {1}", postcodeColumnName, Parameter(postCode.Replace(" ", string.Empty).ToUpper()));
        }
    }
}
