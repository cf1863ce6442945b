/*
 * Connects through the managed Oracle client and supplies the catalogue queries and
 * search-condition text that the shared Database base class runs. GetWhereClause turns search
 * criteria into a condition in brackets, calling BuildPostCodeCondition for a string postcode
 * field. When forceUpperCaseInDatabase is set, columns are wrapped in Upper and values are
 * upper-cased so that matching ignores case, because this back end is case sensitive by default.
 * Exact searches first run InitialiseOnlineProcessing once, which caches the column names of the
 * configured Owner and Table; string fields found in that list are then matched with CONTAINS.
 * Values go into the SQL as literal text, with double quotes removed and single quotes doubled.
 */
namespace Gazetteer
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;
    using Oracle.ManagedDataAccess.Client;

    public class dbOracle : Database
    {
        /// <summary>
        /// The SQL function wrapped around columns for case-blind matching, and also used by
        /// BuildPostCodeCondition when upper-casing.
        /// </summary>
        private string databaseFunctionUpper = "Upper";
        /// <summary>
        /// Set once InitialiseOnlineProcessing has run, whether or not its query succeeded, so the
        /// catalogue lookup runs at most once per instance.
        /// </summary>
        private bool initial_online_processing_done;
        /// <summary>
        /// Null until InitialiseOnlineProcessing runs; the exact-match branch of GetWhereClause
        /// reads it and relies on that method having run first.
        /// </summary>
        private List<string> columnsAvailable;

        public dbOracle()
        {
        }

        /// <summary>
        /// Only keeps the credentials; Connection builds the OracleConnection lazily from them.
        /// </summary>
        public dbOracle(string server, string userId, string password)
        {
            Source = server;
            User = userId;
            _pw = password;
        }

        public override string DatabaseType
        {
            get
            {
                return "Oracle Spatial";
            }
        }

        /// <summary>
        /// Creates the connection on first call and caches it without opening it, so any connection
        /// error appears only when a caller opens it.
        /// </summary>
        public override DbConnection Connection()
        {
            if (_connection == null)
            {
                _connection = new OracleConnection(ConnectionString());
            }
            return _connection;
        }

        public override DataAdapter DataApapter()
        {
            return new OracleDataAdapter();
        }

        /// <summary>
        /// Built afresh on each call from Source, User and _pw, which are placed in the string as
        /// given.
        /// </summary>
        private string ConnectionString()
        {
            return string.Format("DATA SOURCE={0};USER ID={1};PASSWORD={2}", Source, User, _pw);
        }

        /// <summary>
        /// Returns true, so this back end reports text comparison as case sensitive;
        /// forceUpperCaseInDatabase is how GetWhereClause gets case-blind matches here.
        /// </summary>
        internal override bool CaseSensitiveByDefault()
        {
            return true;
        }

        /// <summary>
        /// Tables and views of every owner but SYS and SYSTEM: owner, then name
        /// </summary>
        internal override string BuildTableListQuery()
        {
            return "SELECT OWNER AS \"Owner\", TABLE_NAME AS \"Table Name\" FROM ALL_CATALOG WHERE TABLE_TYPE IN ('TABLE', 'VIEW') AND OWNER NOT IN ('SYS', 'SYSTEM') ORDER BY 1, 2";
        }

        /// <summary>
        /// Column names with their types named as the GazetteerField type checks read them (text as
        /// varchar, whole numbers as int, other numbers as float). Oracle binds :p0, :p1 in order.
        /// </summary>
        internal override string BuildColumnQuery(string schemaName, string tableName)
        {
            // Every '@' in the text returned by Parameter is changed to ':'. A NUMBER column with
            // a null DATA_SCALE fails the "= 0" test and is reported as 'float'. TABLE_NAME is
            // compared exactly, so tableName must match the catalogue's case.
            string sql = "SELECT COLUMN_NAME, CASE WHEN DATA_TYPE LIKE '%CHAR%' THEN 'varchar' WHEN DATA_TYPE = 'NUMBER' AND DATA_SCALE = 0 THEN 'int' WHEN DATA_TYPE IN ('NUMBER', 'FLOAT', 'BINARY_FLOAT', 'BINARY_DOUBLE') THEN 'float' WHEN DATA_TYPE = 'SDO_GEOMETRY' THEN 'geometry' ELSE DATA_TYPE END FROM ALL_TAB_COLUMNS WHERE TABLE_NAME = " + Parameter(tableName).Replace('@', ':');
            // The owner filter is added only when schemaName is given; without it, same-named
            // tables of every visible owner are listed together.
            if (!string.IsNullOrWhiteSpace(schemaName))
            {
                sql += " AND OWNER = " + Parameter(schemaName).Replace('@', ':');
            }
            return sql + " ORDER BY COLUMN_ID";
        }

        /// <summary>
        /// Fills columnsAvailable from the catalogue for the configured Owner and Table. Any error
        /// is swallowed and leaves the list empty, so every exact criterion then falls back to
        /// plain equality.
        /// </summary>
        private void InitialiseOnlineProcessing()
        {
            if (this.initial_online_processing_done)
            {
                return;
            }
            this.columnsAvailable = new List<string>();
            try
            {
                // Owner and Table are quoted with their single quotes doubled; a null becomes an
                // empty string, so the query simply returns no rows.
                string sql = string.Format("SELECT COLUMN_NAME FROM ALL_TAB_COLUMNS WHERE OWNER = '{0}' AND TABLE_NAME = '{1}'", (this.Owner ?? string.Empty).Replace("'", "''"), (this.Table ?? string.Empty).Replace("'", "''"));
                DataTable dataTable = this.ExecuteQuery(sql);
                if (dataTable != null)
                {
                    for (int index = 0; index < dataTable.Rows.Count; ++index)
                    {
                        this.columnsAvailable.Add(dataTable.Rows[index][0].ToString());
                    }
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                this.initial_online_processing_done = true;
            }
        }

        /// <summary>
        /// Joins conditions with OR under searchAll and with AND otherwise. Numeric fields are
        /// compared unquoted, and string fields are matched by the first four letters of
        /// searchOption. Example: forceUpperCaseInDatabase with searchAll "high st", string field
        /// Street and option "STARTS" gives "(Upper(Street) LIKE 'HIGH ST%')". Returns null when no
        /// condition was written.
        /// </summary>
        public override string GetWhereClause(
          Gazetteer gaz,
          List<GazetteerSearchField> searchCriteria,
          string searchAll,
          string searchOption,
          bool forceUpperCaseInDatabase)
        {
            // Only exact searches need the column list, so other options never query the
            // catalogue. A null searchOption passes here, but it fails later once a string
            // criterion reads it.
            if (searchOption != null && searchOption.StartsWith("EXAC", StringComparison.OrdinalIgnoreCase))
            {
                this.InitialiseOnlineProcessing();
            }
            string whereClause = null;
            string postcodeField = null;
            if (gaz.PostcodeField != null && gaz.PostcodeField.IsString())
            {
                postcodeField = gaz.PostcodeField.Name;
            }
            StringBuilder stringBuilder = new StringBuilder("(");
            string searchAllText = null;
            if (!string.IsNullOrWhiteSpace(searchAll))
            {
                // Double quotes are removed and single quotes doubled so the value fits inside a
                // quoted SQL literal.
                searchAllText = searchAll.Replace("\"", "").Replace("'", "''");
            }
            bool postcodeConditionAdded = false;
            int conditionCount = 0;
            foreach (GazetteerSearchField searchCriterion in searchCriteria)
            {
                string searchText = searchAllText;
                if (searchAllText == null && !string.IsNullOrWhiteSpace(searchCriterion.SearchFor))
                {
                    searchText = searchCriterion.SearchFor.Replace("\"", "").Replace("'", "''");
                }
                if (searchText != null)
                {
                    bool valueFitsField = true;
                    // Integer fields accept only runs of digits, and decimal fields only text that
                    // TryParse accepts; a criterion that fails adds no condition and no joiner.
                    if (searchCriterion.Field.IsInteger() && !Regex.IsMatch(searchText, "^[0-9]+$"))
                    {
                        valueFitsField = false;
                    }
                    if (valueFitsField && searchCriterion.Field.IsDecimal())
                    {
                        double result = -1.0;
                        if (!double.TryParse(searchText, out result))
                        {
                            valueFitsField = false;
                        }
                    }
                    if (valueFitsField)
                    {
                        // The joiner goes before a condition, and only once one condition exists.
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
                            stringBuilder.AppendFormat("{0} = {1}", searchCriterion.Field.Name, searchText);
                        }
                        else if (searchCriterion.Field.IsString())
                        {
                            // Checks for -, %, _, ?, [, ], # or a quote. A quote doubled above
                            // always counts. When upper-casing is off, such a value gets an extra
                            // comparison against its upper-cased form, ORed in front inside
                            // brackets.
                            bool hasSpecialCharacters = Regex.IsMatch(searchText, "[-%_\\?\\[\\]\\#\\']");
                            if (searchCriterion.Field.Name == postcodeField)
                            {
                                // The postcode condition gets forceUpperCaseInDatabase as its
                                // upper-casing flag, and is ORed with the option condition inside
                                // a bracket that is closed below.
                                stringBuilder.AppendFormat("({0} OR ", this.BuildPostCodeCondition(postcodeField, searchText, forceUpperCaseInDatabase));
                                postcodeConditionAdded = true;
                            }
                            // The first four upper-cased letters select the match: TERM means ends
                            // with, STAR means starts with, EXAC means equals or CONTAINS, and
                            // PART means contains. Anything else throws, and text shorter than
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
                                        if (forceUpperCaseInDatabase)
                                        {
                                            // Example: "mill" on Street gives "Upper(Street) LIKE
                                            // '%MILL%'".
                                            stringBuilder.AppendFormat("{2}({0}) LIKE '%{1}%'", searchCriterion.Field.Name, searchText.ToUpper(), this.databaseFunctionUpper);
                                        }
                                        else
                                        {
                                            if (hasSpecialCharacters)
                                            {
                                                // In the contains case the extra comparison is an
                                                // equality, not a LIKE. Example: "A-B" on Name gives
                                                // "(Name = 'A-B' OR Name LIKE '%A-B%')".
                                                stringBuilder.AppendFormat("({0} = '{1}' OR ", searchCriterion.Field.Name, searchText.ToUpper());
                                            }
                                            stringBuilder.AppendFormat("{0} LIKE '%{1}%'", searchCriterion.Field.Name, searchText);
                                            if (hasSpecialCharacters)
                                            {
                                                stringBuilder.Append(")");
                                            }
                                        }
                                    }
                                    else if (this.columnsAvailable.Contains<string>(searchCriterion.Field.Name, StringComparer.OrdinalIgnoreCase))
                                    {
                                        // Because columnsAvailable holds every column of the
                                        // configured table, this branch is taken for any field of
                                        // that table whenever the lookup succeeded. It uses the
                                        // Oracle Text CONTAINS operator with label 1, which needs
                                        // a text index on the column.
                                        stringBuilder.AppendFormat("CONTAINS({0}, '{1}', 1) > 0", searchCriterion.Field.Name, searchText);
                                    }
                                    else if (forceUpperCaseInDatabase)
                                    {
                                        // Exact match made case blind by upper-casing both sides.
                                        stringBuilder.AppendFormat("{2}({0}) = '{1}'", searchCriterion.Field.Name, searchText.ToUpper(), this.databaseFunctionUpper);
                                    }
                                    else
                                    {
                                        if (hasSpecialCharacters)
                                        {
                                            stringBuilder.AppendFormat("({0} = '{1}' OR ", searchCriterion.Field.Name, searchText.ToUpper());
                                        }
                                        stringBuilder.AppendFormat("{0} = '{1}'", searchCriterion.Field.Name, searchText);
                                        if (hasSpecialCharacters)
                                        {
                                            stringBuilder.Append(")");
                                        }
                                    }
                                }
                                else
                                {
                                    if (forceUpperCaseInDatabase)
                                    {
                                        // Starts-with match made case blind by upper-casing both
                                        // sides.
                                        stringBuilder.AppendFormat("{2}({0}) LIKE '{1}%'", searchCriterion.Field.Name, searchText.ToUpper(), this.databaseFunctionUpper);
                                    }
                                    else
                                    {
                                        if (hasSpecialCharacters)
                                        {
                                            // Special characters add an upper-cased starts-with
                                            // comparison in front, inside brackets.
                                            stringBuilder.AppendFormat("({0} LIKE '{1}%' OR ", searchCriterion.Field.Name, searchText.ToUpper());
                                        }
                                        stringBuilder.AppendFormat("{0} LIKE '{1}%'", searchCriterion.Field.Name, searchText);
                                        if (hasSpecialCharacters)
                                        {
                                            stringBuilder.Append(")");
                                        }
                                    }
                                }
                            }
                            else if (forceUpperCaseInDatabase)
                            {
                                // Ends-with match made case blind by upper-casing both sides.
                                stringBuilder.AppendFormat("{2}({0}) LIKE '%{1}'", searchCriterion.Field.Name, searchText.ToUpper(), this.databaseFunctionUpper);
                            }
                            else
                            {
                                if (hasSpecialCharacters)
                                {
                                    // Special characters add an upper-cased ends-with comparison
                                    // in front, inside brackets.
                                    stringBuilder.AppendFormat("({0} LIKE '%{1}' OR ", searchCriterion.Field.Name, searchText.ToUpper());
                                }
                                stringBuilder.AppendFormat("{0} LIKE '%{1}'", searchCriterion.Field.Name, searchText);
                                if (hasSpecialCharacters)
                                {
                                    stringBuilder.Append(")");
                                }
                            }
                            if (searchCriterion.Field.Name == postcodeField)
                            {
                                // Closes the bracket that was opened with the postcode condition.
                                stringBuilder.Append(")");
                            }
                        }
                        else
                        {
                            // A field that is neither numeric nor text aborts the whole clause.
                            throw new Exception(string.Format("Unknown or Unsupported DataType \"{0}\"", searchCriterion.Field.DataType));
                        }
                    }
                }
            }
            // With searchAll set and a string postcode field that no criterion covered, the
            // postcode condition is still ORed on.
            if (searchAllText != null && postcodeField != null && !postcodeConditionAdded)
            {
                if (conditionCount > 0)
                {
                    stringBuilder.Append(" OR ");
                }
                stringBuilder.Append(this.BuildPostCodeCondition(postcodeField, searchAllText, forceUpperCaseInDatabase));
            }
            // A lone "(" means no condition was written, so null is returned.
            if (stringBuilder.ToString() != "(")
            {
                whereClause = stringBuilder.ToString() + ")";
            }
            return whereClause;
        }

        /// <summary>
        /// Matches a postcode whether or not it contains a space. With UpCaseSearchTerm, the term
        /// is upper-cased before the pattern tests, so lower-case input also qualifies, and the
        /// column is wrapped in Upper. Example: "ab1 2cd" becomes input "AB12CD", which fits the
        /// last pattern and gives "REPLACE(Upper(pc), ' ', '') LIKE 'AB12CD' OR Upper(pc) LIKE 'AB1
        /// 2CD'". Without the flag the same input fails every pattern, because the patterns need
        /// capital letters.
        /// </summary>
        internal override string BuildPostCodeCondition(
          string defaultPostcodeField,
          string searchFor,
          bool UpCaseSearchTerm = false)
        {
            bool hasSpecialCharacters = Regex.IsMatch(searchFor, "[-%_\\?\\[\\]\\#\\']");
            string searchText = searchFor;
            if (UpCaseSearchTerm)
            {
                searchText = searchText.ToUpper();
            }
            // Spaces are removed for the pattern tests and the unspaced comparison; the column
            // side strips its spaces with REPLACE, so both sides compare unspaced.
            string input = searchText.Replace(" ", string.Empty);
            string upperFunction = string.Empty;
            if (UpCaseSearchTerm)
            {
                upperFunction = this.databaseFunctionUpper;
            }
            string condition = null;
            // Patterns are tried only for input of at most 8 characters that contains a digit.
            if (input.Length <= 8 && Regex.IsMatch(input, "[0-9]+"))
            {
                if (Regex.IsMatch(input, "^[A-Z]{1,2}[0-9]{1,2}[A-Z]{1}[0-9]{1}[A-Z]{2}$"))
                {
                    // The space is inserted before the final digit-plus-two-letters. Example:
                    // "AB1C2DE" matches at index 4 and splits into "AB1C" and "2DE".
                    Match match = Regex.Match(input, "[0-9][A-Z]{2}$");
                    if (UpCaseSearchTerm)
                    {
                        condition = string.Format("REPLACE({4}({0}), ' ', '') LIKE '{1}' OR {4}({0}) LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index), input.Substring(match.Index), this.databaseFunctionUpper);
                    }
                    else
                    {
                        StringBuilder stringBuilder = new StringBuilder();
                        if (hasSpecialCharacters)
                        {
                            stringBuilder.Append(string.Format("REPLACE(UPPER({0}), ' ', '') LIKE '{1}' ESCAPE '{2}' OR UPPER({0}) LIKE '{3} {4}' ESCAPE '{2}' OR", defaultPostcodeField, input.ToUpper(), input.Substring(0, match.Index).ToUpper(), input.Substring(match.Index).ToUpper()));
                        }
                        // Without upper-casing, the column is compared as stored: unspaced against
                        // input, and as is against the spaced form.
                        stringBuilder.Append(string.Format("REPLACE({0}, ' ', '') LIKE '{1}' OR {0} LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index), input.Substring(match.Index), upperFunction));
                        condition = stringBuilder.ToString();
                    }
                }
                else if (Regex.IsMatch(input, "^[A-Z]{2}[0-9]{1,2}[A-Z]{1}[0-9]{1}[A-Z]{2}$"))
                {
                    Match match = Regex.Match(input, "[0-9][A-Z]{2}$");
                    if (UpCaseSearchTerm)
                    {
                        condition = string.Format("REPLACE({4}({0}), ' ', '') LIKE '{1}' OR {4}({0}) LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index), input.Substring(match.Index), this.databaseFunctionUpper);
                    }
                    else
                    {
                        StringBuilder stringBuilder = new StringBuilder();
                        if (hasSpecialCharacters)
                        {
                            stringBuilder.Append(string.Format("REPLACE(UPPER({0}), ' ', '') LIKE '{1}' ESCAPE '{2}' OR UPPER({0}) LIKE '{3} {4}' ESCAPE '{2}' OR", defaultPostcodeField, input.ToUpper(), input.Substring(0, match.Index).ToUpper(), input.Substring(match.Index).ToUpper()));
                        }
                        stringBuilder.Append(string.Format("REPLACE({0}, ' ', '') LIKE '{1}' OR {0} LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index), input.Substring(match.Index)));
                        condition = stringBuilder.ToString();
                    }
                }
                else if (Regex.IsMatch(input, "^[A-Z]{1,2}[0-9]{1,2}[A-Z]{2}$"))
                {
                    Match match = Regex.Match(input, "[0-9][A-Z]{2}$");
                    if (UpCaseSearchTerm)
                    {
                        condition = string.Format("REPLACE({4}({0}), ' ', '') LIKE '{1}' OR {4}({0}) LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index), input.Substring(match.Index), upperFunction);
                    }
                    else
                    {
                        StringBuilder stringBuilder = new StringBuilder();
                        if (hasSpecialCharacters)
                        {
                            stringBuilder.Append(string.Format("REPLACE(UPPER({0}), ' ', '') LIKE '{1}' ESCAPE '{2}' OR UPPER({0}) LIKE '{3} {4}' ESCAPE '{2}' OR", defaultPostcodeField, input.ToUpper(), input.Substring(0, match.Index).ToUpper(), input.Substring(match.Index).ToUpper()));
                        }
                        stringBuilder.Append(string.Format("REPLACE({0}, ' ', '') LIKE '{1}' OR {0} LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index), input.Substring(match.Index)));
                        condition = stringBuilder.ToString();
                    }
                }
            }
            // Input that fits no pattern falls back here.
            if (condition == null)
            {
                if (UpCaseSearchTerm)
                {
                    // With upper-casing, the fallback is an equality on the unspaced, upper-cased
                    // column against the unspaced input, so "ab 12" matches a stored "AB12".
                    condition = string.Format("REPLACE(UPPER({0}), ' ', '') = '{1}'", defaultPostcodeField, input);
                }
                else
                {
                    StringBuilder stringBuilder = new StringBuilder();
                    if (hasSpecialCharacters)
                    {
                        // Without upper-casing, LIKE compares the original searchFor, spaces
                        // included; special characters add an upper-cased LIKE in front.
                        stringBuilder.Append(string.Format("UPPER({0}) LIKE '{1}' OR ", defaultPostcodeField, searchFor.ToUpper()));
                    }
                    stringBuilder.Append(string.Format("{0} LIKE '{1}'", defaultPostcodeField, searchFor));
                    condition = stringBuilder.ToString();
                }
            }
            return condition;
        }
    }
}
