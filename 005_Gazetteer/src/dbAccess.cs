/*
 * Wraps a Microsoft Access file behind the shared Database contract: it opens an OLE DB
 * connection, lists tables, reads column schemas and turns gazetteer search criteria into SQL
 * text. FindAddresses builds the SELECT list and FROM part, appends the condition from
 * GetWhereClause, and hands the finished string to ExecuteQuery. GetWhereClause calls
 * BuildPostCodeCondition whenever a string postcode field is involved. Connection caches one
 * OleDbConnection in _connection; TableList and TableColumnsAsGazetteerFields open it only if it
 * is closed and close it again once the schema is read. Search values go into the SQL as literal
 * text, with double quotes dropped and single quotes doubled.
 */
namespace Gazetteer
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.OleDb;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;

    public class dbAccess : Database
    {
        public dbAccess()
        {
        }

        /// <summary>
        /// Only stores the file path in Source; nothing is opened until Connection is first called.
        /// </summary>
        public dbAccess(string DatabaseFile)
        {
            this.Source = DatabaseFile;
        }

        public override string DatabaseType
        {
            get
            {
                return "Microsoft Access";
            }
        }

        /// <summary>
        /// Returns false, so this back end reports text comparison as not case sensitive by
        /// default.
        /// </summary>
        internal override bool CaseSensitiveByDefault()
        {
            return false;
        }

        /// <summary>
        /// On first use it tries the ACE 12.0 provider and, if that throws, the Jet 4.0 provider.
        /// Each attempt opens and closes at once only to prove that the provider and file work, so
        /// the cached connection is handed back closed. If both attempts fail, null is returned.
        /// sourceAccessible is then false only when the message starts "Cannot open database", and
        /// stays true for any other error.
        /// </summary>
        public override DbConnection Connection()
        {
            if (this._connection == null)
            {
                // Reset before each attempt so that a result from an earlier failed call does not
                // linger.
                this.sourceAccessible = true;
                try
                {
                    string connectionString = string.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};", this.Source);
                    this._connection = new OleDbConnection(connectionString);
                    this._connection.Open();
                    this._connection.Close();
                }
                catch (Exception)
                {
                    try
                    {
                        string connectionString = string.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};", this.Source);
                        this._connection = new OleDbConnection(connectionString);
                        this._connection.Open();
                        this._connection.Close();
                    }
                    catch (Exception ex)
                    {
                        // Left null so the next call runs both provider attempts again instead of
                        // returning a broken object.
                        this._connection = null;
                        this.sourceAccessible = !ex.Message.StartsWith("Cannot open database");
                    }
                }
            }
            return this._connection;
        }

        /// <summary>
        /// Each call returns a new adapter with no command attached.
        /// </summary>
        public override DataAdapter DataApapter()
        {
            return new OleDbDataAdapter();
        }

        /// <summary>
        /// Returns a two-column table, Owner and Table Name. Owner is null in every row because the
        /// file has no owner level. Both schema reads share one open/close of the cached
        /// connection.
        /// </summary>
        public override DataTable TableList()
        {
            if (this.Connection().State == ConnectionState.Closed)
            {
                this.Connection().Open();
            }
            DataTable tableList;
            // The fourth restriction slot filters on table type, so tablesSchema holds only rows
            // of type TABLE.
            string[] restrictions = new string[4];
            restrictions[3] = "TABLE";
            DataTable tablesSchema = this._connection.GetSchema("Tables", restrictions);
            // This second read has no restriction, so it also covers views and every other table
            // type.
            DataTable viewsSchema = this._connection.GetSchema("Tables");
            // Closed before merging, because both schema tables are already in memory.
            this.Connection().Close();
            DataTable allTables = new DataTable();
            allTables.Merge(tablesSchema);
            allTables.Merge(viewsSchema);
            tableList = new DataTable();
            tableList.Columns.Add("Owner", typeof(string));
            tableList.Columns.Add("Table Name", typeof(string));
            foreach (DataRow row in allTables.Rows)
            {
                // Takes the third column of each schema row as the table name.
                tableList.Rows.Add(null, row.ItemArray[2].ToString());
            }
            return tableList;
        }

        /// <summary>
        /// Reads the column schema for the whole file, then keeps only the rows whose table name
        /// matches tableName, ignoring case; schemaName is not used. The match anchors the schema's
        /// table name with ^ and $, so tableName "addresses" matches a row for "Addresses". Each
        /// kept row becomes a field named from index 3, with its type taken from index 11 through
        /// dataTypeFromID.
        /// </summary>
        public override List<GazetteerField> TableColumnsAsGazetteerFields(string schemaName, string tableName)
        {
            List<GazetteerField> gazetteerFieldList = new List<GazetteerField>();
            if (this.Connection().State == ConnectionState.Closed)
            {
                this.Connection().Open();
            }
            DataTable columnsSchema = this._connection.GetSchema("Columns");
            this.Connection().Close();
            foreach (DataRow row in columnsSchema.Rows)
            {
                if (Regex.IsMatch(tableName, "^" + row.ItemArray[2].ToString() + "$", RegexOptions.IgnoreCase))
                {
                    GazetteerField gazetteerField = new GazetteerField(row.ItemArray[3].ToString(), dataTypeFromID((int)row.ItemArray[11]));
                    gazetteerFieldList.Add(gazetteerField);
                }
            }
            return gazetteerFieldList;
        }

        /// <summary>
        /// Maps the numeric type code from the column schema to a display name. Codes 3 and 72 both
        /// give "Long integer", and any code not listed gives "unknown type" rather than null.
        /// </summary>
        private string dataTypeFromID(int id)
        {
            string typeName = null;
            switch (id)
            {
                case 2:
                    typeName = "Short integer";
                    break;
                case 3:
                    typeName = "Long integer";
                    break;
                case 4:
                    typeName = "Single";
                    break;
                case 5:
                    typeName = "Double";
                    break;
                case 7:
                    typeName = "Date/Time";
                    break;
                case 11:
                    typeName = "Boolean";
                    break;
                case 17:
                    typeName = "Auto-increment";
                    break;
                case 72:
                    typeName = "Long integer";
                    break;
                case 128:
                    typeName = "Long binary";
                    break;
                case 130:
                    typeName = "Text";
                    break;
                case 131:
                    typeName = "Exact decimal";
                    break;
                default:
                    typeName = "unknown type";
                    break;
            }
            return typeName;
        }

        /// <summary>
        /// Returns the condition wrapped in brackets, or null when no criterion produced one. A
        /// non-blank searchAll replaces every criterion's own value and the conditions are joined
        /// with OR; without it, each criterion uses its SearchFor and the conditions are joined
        /// with AND. forceUpperCaseInDatabase is not used here. Example: searchAll "12", an integer
        /// field Num and a string field Street, option "PART" gives "(Num = 12 OR Street LIKE
        /// '%12%')".
        /// </summary>
        public override string GetWhereClause(
          Gazetteer gaz,
          List<GazetteerSearchField> searchCriteria,
          string searchAll,
          string searchOption,
          bool forceUpperCaseInDatabase)
        {
            string whereClause = null;
            string postcodeField = null;
            // A postcode field counts only when it is a string field; otherwise no postcode
            // condition is ever added.
            if (gaz.PostcodeField != null && gaz.PostcodeField.IsString())
            {
                postcodeField = gaz.PostcodeField.Name;
            }
            StringBuilder stringBuilder = new StringBuilder("(");
            string searchAllText = null;
            if (!string.IsNullOrWhiteSpace(searchAll))
            {
                // Double quotes are removed and single quotes doubled so the value can sit inside
                // a quoted SQL string.
                searchAllText = searchAll.Replace("\"", "").Replace("'", "''");
            }
            bool postcodeConditionAdded = false;
            int conditionCount = 0;
            foreach (GazetteerSearchField searchCriterion in searchCriteria)
            {
                string searchText = searchAllText;
                // A criterion's own value is used only when there is no searchAll; a criterion
                // with a blank SearchFor adds nothing.
                if (searchAllText == null && !string.IsNullOrWhiteSpace(searchCriterion.SearchFor))
                {
                    searchText = searchCriterion.SearchFor.Replace("\"", "").Replace("'", "''");
                }
                if (searchText != null)
                {
                    bool valueFitsField = true;
                    // Integer fields accept only runs of digits, so "-5" or "12a" makes that
                    // criterion add nothing, not even a joiner.
                    if (searchCriterion.Field.IsInteger() && !Regex.IsMatch(searchText, "^[0-9]+$"))
                    {
                        valueFitsField = false;
                    }
                    if (valueFitsField && searchCriterion.Field.IsDecimal())
                    {
                        double result = -1.0;
                        // TryParse follows the current culture when reading decimal separators.
                        if (!double.TryParse(searchText, out result))
                        {
                            valueFitsField = false;
                        }
                    }
                    if (valueFitsField)
                    {
                        // The joiner is written before a condition, and only once one condition
                        // already exists, so criteria that are skipped leave no stray AND or OR.
                        if (conditionCount > 0)
                        {
                            if (searchAllText == null)
                            {
                                stringBuilder.Append(" AND ");
                            }
                            else
                            {
                                stringBuilder.Append(" OR ");
                            }
                        }
                        ++conditionCount;
                        if (searchCriterion.Field.IsDecimal() || searchCriterion.Field.IsInteger())
                        {
                            // Numeric values are written without quotes.
                            stringBuilder.AppendFormat("{0} = {1}", searchCriterion.Field.Name, searchText);
                        }
                        else if (searchCriterion.Field.IsString())
                        {
                            if (searchCriterion.Field.Name == postcodeField)
                            {
                                // For the postcode field, the postcode condition and the
                                // search-option condition are ORed inside an extra bracket, which
                                // is closed further down.
                                stringBuilder.AppendFormat("({0} OR ", this.BuildPostCodeCondition(postcodeField, searchText, false));
                                postcodeConditionAdded = true;
                            }
                            // Only the first four letters of searchOption, upper-cased, are used:
                            // TERM means ends with, STAR means starts with, EXAC means equals and
                            // PART means contains; anything else throws. An option shorter than
                            // four characters makes Substring throw.
                            string option = searchOption.ToUpper().Substring(0, 4);
                            if (!(option == "TERM"))
                            {
                                if (!(option == "STAR"))
                                {
                                    if (!(option == "EXAC"))
                                    {
                                        if (!(option == "PART"))
                                        {
                                            throw new Exception(string.Format("Unknown or Unsupported search option \"{0}\"", searchOption));
                                        }
                                        stringBuilder.AppendFormat("{0} LIKE '%{1}%'", searchCriterion.Field.Name, searchText);
                                    }
                                    else
                                    {
                                        stringBuilder.AppendFormat("{0} = '{1}'", searchCriterion.Field.Name, searchText);
                                    }
                                }
                                else
                                {
                                    stringBuilder.AppendFormat("{0} LIKE '{1}%'", searchCriterion.Field.Name, searchText);
                                }
                            }
                            else
                            {
                                stringBuilder.AppendFormat("{0} LIKE '%{1}'", searchCriterion.Field.Name, searchText);
                            }
                            if (searchCriterion.Field.Name == postcodeField)
                            {
                                stringBuilder.Append(")");
                            }
                        }
                        else
                        {
                            // A field that is neither numeric nor text aborts the whole clause
                            // with an exception.
                            throw new Exception(string.Format("Unknown or Unsupported DataType \"{0}\"", searchCriterion.Field.DataType));
                        }
                    }
                }
            }
            // With searchAll set and a string postcode field that none of the criteria covered,
            // the postcode condition is still ORed on, so a postcode typed in the search-all box
            // is still matched.
            if (searchAllText != null && postcodeField != null && !postcodeConditionAdded)
            {
                if (conditionCount > 0)
                {
                    stringBuilder.Append(" OR ");
                }
                stringBuilder.Append(this.BuildPostCodeCondition(postcodeField, searchAllText, false));
            }
            // If nothing was added, only "(" remains, and null is returned rather than "()".
            if (stringBuilder.ToString() != "(")
            {
                whereClause = stringBuilder.ToString() + ")";
            }
            return whereClause;
        }

        /// <summary>
        /// Builds a condition that matches both the unspaced and the spaced form of a postcode.
        /// Spaces are removed first, and the patterns are tried only when the result has at most 8
        /// characters and contains a digit; the patterns accept only upper-case letters.
        /// UpCaseSearchTerm is ignored.
        /// </summary>
        internal override string BuildPostCodeCondition(
          string defaultPostcodeField,
          string searchFor,
          bool UpCaseSearchTerm = false)
        {
            string condition = null;
            string input = searchFor.Replace(" ", string.Empty);
            if (input.Length <= 8 && Regex.IsMatch(input, "[0-9]+"))
            {
                if (Regex.IsMatch(input, "^[A-Z]{1,2}[0-9]{1,2}[A-Z]{1}[0-9]{1}[A-Z]{2}$"))
                {
                    // The match finds the final digit-plus-two-letters, and the space is put
                    // before it. Example: "AB1C2DE" matches at index 4, giving "pc LIKE 'AB1C2DE'
                    // OR pc LIKE 'AB1C 2DE'".
                    Match match = Regex.Match(input, "[0-9][A-Z]{2}$");
                    StringBuilder stringBuilder = new StringBuilder();
                    stringBuilder.Append(string.Format("{0} LIKE '{1}' OR {0} LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index), input.Substring(match.Index)));
                    condition = stringBuilder.ToString();
                }
                else if (Regex.IsMatch(input, "^[A-Z]{2}[0-9]{1,2}[A-Z]{1}[0-9]{1}[A-Z]{2}$"))
                {
                    Match match = Regex.Match(input, "[0-9][A-Z]{2}$");
                    StringBuilder stringBuilder = new StringBuilder();
                    stringBuilder.Append(string.Format("{0} LIKE '{1}' OR {0} LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index), input.Substring(match.Index)));
                    condition = stringBuilder.ToString();
                }
                else if (Regex.IsMatch(input, "^[A-Z]{1,2}[0-9]{1,2}[A-Z]{2}$"))
                {
                    // Example: "AB12CD" matches "2CD" at index 3, giving "pc LIKE 'AB12CD' OR pc
                    // LIKE 'AB1 2CD'".
                    Match match = Regex.Match(input, "[0-9][A-Z]{2}$");
                    StringBuilder stringBuilder = new StringBuilder();
                    stringBuilder.Append(string.Format("{0} LIKE '{1}' OR {0} LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index), input.Substring(match.Index)));
                    condition = stringBuilder.ToString();
                }
            }
            // Anything else, such as lower-case or longer input, falls back to a single LIKE on
            // the original text, spaces included.
            if (condition == null)
            {
                StringBuilder stringBuilder = new StringBuilder();
                stringBuilder.Append(string.Format("{0} LIKE '{1}'", defaultPostcodeField, searchFor));
                condition = stringBuilder.ToString();
            }
            return condition;
        }

        /// <summary>
        /// Selects x and y as the easting and northing divided by 1000, followed by every result
        /// field aliased to its display name. A display name containing a space is put in square
        /// brackets, so "Street Name" becomes "[Street Name]". The result of GetWhereClause is
        /// appended directly after the FROM part; when it is null nothing is appended, so no
        /// criteria means no filter.
        /// </summary>
        public override DataTable FindAddresses(
          Gazetteer gaz,
          List<GazetteerSearchField> searchCriteria,
          string searchAll,
          string searchOption,
          bool forceUpperCaseInDatabase)
        {
            StringBuilder stringBuilder = new StringBuilder("SELECT ");
            stringBuilder.AppendFormat("({0}/1000) AS x, ({1}/1000) AS y", gaz.EastingField.Name, gaz.NorthingField.Name);
            for (int index = 0; index < gaz.ResultFields.Count; ++index)
            {
                if (gaz.ResultFields[index].DisplayName.Contains(" "))
                {
                    stringBuilder.AppendFormat(", {0} AS [{1}]", gaz.ResultFields[index].Name, gaz.ResultFields[index].DisplayName);
                }
                else
                {
                    stringBuilder.AppendFormat(", {0} AS {1}", gaz.ResultFields[index].Name, gaz.ResultFields[index].DisplayName);
                }
            }
            stringBuilder.AppendFormat(" FROM {0}", this.QualifiedTableName());
            stringBuilder.Append(this.GetWhereClause(gaz, searchCriteria, searchAll, searchOption, forceUpperCaseInDatabase));
            return this.ExecuteQuery(stringBuilder.ToString());
        }
    }
}
