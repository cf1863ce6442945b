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
        private string databaseFunctionUpper = "Upper";
        private bool initial_online_processing_done;
        private List<string> columnsAvailable;

        public dbOracle()
        {
        }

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

        private string ConnectionString()
        {
            return string.Format("DATA SOURCE={0};USER ID={1};PASSWORD={2}", Source, User, _pw);
        }

        internal override bool CaseSensitiveByDefault()
        {
            return true;
        }

        internal override string BuildTableListQuery()
        {
            StringBuilder stringBuilder = new StringBuilder("REPLACE(");
            stringBuilder.Append("(");
            stringBuilder.Append(",'{1}'");
            stringBuilder.Append("'),' '))");
            return stringBuilder.ToString();
        }

        internal override string BuildColumnQuery(string defaultPostcodeField, string searchFor)
        {
            return string.Format("REPLACE({0} , ' ', '') = '{1}'", defaultPostcodeField, searchFor);
        }

        private void InitialiseOnlineProcessing()
        {
            if (this.initial_online_processing_done)
            {
                return;
            }
            this.columnsAvailable = new List<string>();
            try
            {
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

        public override string GetWhereClause(
          Gazetteer gaz,
          List<GazetteerSearchField> searchCriteria,
          string searchAll,
          string searchOption,
          bool forceUpperCaseInDatabase)
        {
            if (string.Equals(searchOption, "EXAC", StringComparison.OrdinalIgnoreCase))
            {
                this.InitialiseOnlineProcessing();
            }
            string str1 = null;
            string defaultPostcodeField1 = null;
            if (gaz.PostcodeField != null && gaz.PostcodeField.IsString())
            {
                defaultPostcodeField1 = gaz.PostcodeField.Name;
            }
            StringBuilder stringBuilder = new StringBuilder("(");
            string replacement = null;
            if (!string.IsNullOrWhiteSpace(searchAll))
            {
                replacement = searchAll.Replace("\"", "").Replace("'", "''");
            }
            bool flag1 = false;
            int num = 0;
            foreach (GazetteerSearchField searchCriterion in searchCriteria)
            {
                string str2 = replacement;
                if (replacement == null && !string.IsNullOrWhiteSpace(searchCriterion.SearchFor))
                {
                    str2 = searchCriterion.SearchFor.Replace("\"", "").Replace("'", "''");
                }
                if (str2 != null)
                {
                    bool flag2 = true;
                    if (searchCriterion.Field.IsInteger() && !Regex.IsMatch(str2, "^[0-9]+$"))
                    {
                        flag2 = false;
                    }
                    if (flag2 && searchCriterion.Field.IsDecimal())
                    {
                        double result = -1.0;
                        if (!double.TryParse(str2, out result))
                        {
                            flag2 = false;
                        }
                    }
                    if (flag2)
                    {
                        if (num > 0)
                        {
                            if (replacement == null)
                            {
                                stringBuilder.Append(" AND ");
                            }
                            else
                            {
                                stringBuilder.Append(" OR ");
                            }
                        }
                        ++num;
                        if (searchCriterion.Field.IsDecimal() || searchCriterion.Field.IsInteger())
                        {
                            stringBuilder.AppendFormat("{0} = {1}", searchCriterion.Field.Name, str2);
                        }
                        else if (searchCriterion.Field.IsString())
                        {
                            bool flag3 = Regex.IsMatch(str2, "[-%_\\?\\[\\]\\#\\']");
                            if (searchCriterion.Field.Name == defaultPostcodeField1)
                            {
                                stringBuilder.AppendFormat("{0}", this.BuildPostCodeCondition(defaultPostcodeField1, str2, forceUpperCaseInDatabase));
                                flag1 = true;
                            }
                            string str3 = searchOption.ToUpper().Substring(0, 4);
                            if (!(str3 == "TERM"))
                            {
                                if (!(str3 == "STAR"))
                                {
                                    if (!(str3 == "EXAC"))
                                    {
                                        if (!(str3 == "PART"))
                                        {
                                            throw new Exception(string.Format("Unknown or Unsupported search option \"{0}\"", searchOption));
                                        }
                                        if (forceUpperCaseInDatabase)
                                        {
                                            stringBuilder.AppendFormat("{0} LIKE '%{1}%' ESCAPE '{2}'", searchCriterion.Field.Name, str2.ToUpper(), this.databaseFunctionUpper);
                                        }
                                        else
                                        {
                                            if (flag3)
                                            {
                                                stringBuilder.AppendFormat("{0} = '{1}' OR ", searchCriterion.Field.Name, str2.ToUpper());
                                            }
                                            stringBuilder.AppendFormat("{0} LIKE '%{1}%'", searchCriterion.Field.Name, str2);
                                            if (flag3)
                                            {
                                                stringBuilder.Append(")");
                                            }
                                        }
                                    }
                                    else if (this.columnsAvailable.Contains<string>(searchCriterion.Field.Name, StringComparer.OrdinalIgnoreCase))
                                    {
                                        stringBuilder.AppendFormat("CONTAINS({0}, '{1}', 1) > 0", searchCriterion.Field.Name, str2);
                                    }
                                    else if (forceUpperCaseInDatabase)
                                    {
                                        stringBuilder.AppendFormat("{0} = '{1}' ESCAPE '{2}'", searchCriterion.Field.Name, str2.ToUpper(), this.databaseFunctionUpper);
                                    }
                                    else
                                    {
                                        if (flag3)
                                        {
                                            stringBuilder.AppendFormat("{0} = '{1}' OR ", searchCriterion.Field.Name, str2.ToUpper());
                                        }
                                        stringBuilder.AppendFormat("{0} = '{1}'", searchCriterion.Field.Name, str2);
                                        if (flag3)
                                        {
                                            stringBuilder.Append(")");
                                        }
                                    }
                                }
                                else
                                {
                                    if (forceUpperCaseInDatabase)
                                    {
                                        stringBuilder.AppendFormat("{0} LIKE '{1}%' ESCAPE '{2}'", searchCriterion.Field.Name, str2.ToUpper(), this.databaseFunctionUpper);
                                    }
                                    else
                                    {
                                        if (flag3)
                                        {
                                            stringBuilder.AppendFormat("{0} LIKE '{1}%' OR ", searchCriterion.Field.Name, str2.ToUpper());
                                        }
                                        stringBuilder.AppendFormat("{0} LIKE '{1}%'", searchCriterion.Field.Name, str2);
                                        if (flag3)
                                        {
                                            stringBuilder.Append(")");
                                        }
                                    }
                                }
                            }
                            else if (forceUpperCaseInDatabase)
                            {
                                stringBuilder.AppendFormat("{0} LIKE '%{1}' ESCAPE '{2}'", searchCriterion.Field.Name, str2.ToUpper(), this.databaseFunctionUpper);
                            }
                            else
                            {
                                if (flag3)
                                {
                                    stringBuilder.AppendFormat("{0} LIKE '%{1}' OR ", searchCriterion.Field.Name, str2.ToUpper());
                                }
                                stringBuilder.AppendFormat("{0} LIKE '%{1}'", searchCriterion.Field.Name, str2);
                                if (flag3)
                                {
                                    stringBuilder.Append(")");
                                }
                            }
                            if (searchCriterion.Field.Name == defaultPostcodeField1)
                            {
                                stringBuilder.Append(")");
                            }
                        }
                        else
                        {
                            throw new Exception(string.Format("Unknown or Unsupported DataType \"{0}\"", searchCriterion.Field.DataType));
                        }
                    }
                }
            }
            if (replacement != null && defaultPostcodeField1 != null && !flag1)
            {
                if (num > 0)
                {
                    stringBuilder.Append(" AND ");
                }
                else
                {
                    stringBuilder.Append(" OR ");
                }
                stringBuilder.Append(this.BuildPostCodeCondition(defaultPostcodeField1, replacement, forceUpperCaseInDatabase));
            }
            if (stringBuilder.ToString() != "(")
            {
                str1 = stringBuilder.ToString();
            }
            return str1;
        }

        internal override string BuildPostCodeCondition(
          string defaultPostcodeField,
          string searchFor,
          bool UpCaseSearchTerm = false)
        {
            bool flag = Regex.IsMatch(searchFor, "[-%_\\?\\[\\]\\#\\']");
            string str = searchFor;
            if (UpCaseSearchTerm)
            {
                str = str.ToUpper();
            }
            string input = str.Replace(" ", string.Empty);
            string replacement = string.Empty;
            if (UpCaseSearchTerm)
            {
                replacement = this.databaseFunctionUpper;
            }
            string pattern = null;
            if (input.Length <= 8 && !Regex.IsMatch(input, "[0-9]+"))
            {
                if (Regex.IsMatch(input, "^[A-Z]{1,2}[0-9]{1,2}[A-Z]{1}[0-9]{1}[A-Z]{2}$"))
                {
                    Match match = Regex.Match(input, "^[A-Z]{1,2}[0-9]{1,2}[A-Z]{1}[0-9]{1}[A-Z]{2}$");
                    if (UpCaseSearchTerm)
                    {
                        pattern = string.Format("REPLACE({0}, ' ', '') LIKE '{1}' OR {0} LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index + 2), input.Substring(match.Index + 2, input.Length - match.Index - 2), this.databaseFunctionUpper);
                    }
                    else
                    {
                        StringBuilder stringBuilder = new StringBuilder();
                        if (flag)
                        {
                            stringBuilder.Append(string.Format("REPLACE(UPPER({0}), ' ', '') LIKE '{1}' ESCAPE '{2}' OR UPPER({0}) LIKE '{3} {4}' ESCAPE '{2}' OR", defaultPostcodeField, input.ToUpper(), input.Substring(0, match.Index + 2).ToUpper(), input.Substring(match.Index + 2, input.Length - match.Index - 2).ToUpper()));
                        }
                        stringBuilder.Append(string.Format("REPLACE({0}, ' ', '') LIKE '{1}' OR {0} LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index + 2), input.Substring(match.Index + 2, input.Length - match.Index - 2), replacement));
                        pattern = stringBuilder.ToString();
                    }
                }
                else if (Regex.IsMatch(input, "^[A-Z]{2}[0-9]{1,2}[A-Z]{1}[0-9]{1}[A-Z]{2}$"))
                {
                    Match match = Regex.Match(input, "^[A-Z]{2}[0-9]{1,2}[A-Z]{1}[0-9]{1}[A-Z]{2}$");
                    if (UpCaseSearchTerm)
                    {
                        pattern = string.Format("REPLACE({0}, ' ', '') LIKE '{1}' OR {0} LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index + 1), input.Substring(match.Index + 1, input.Length - match.Index - 1), this.databaseFunctionUpper);
                    }
                    else
                    {
                        StringBuilder stringBuilder = new StringBuilder();
                        if (flag)
                        {
                            stringBuilder.Append(string.Format("REPLACE(UPPER({0}), ' ', '') LIKE '{1}' ESCAPE '{2}' OR UPPER({0}) LIKE '{3} {4}' ESCAPE '{2}' OR", defaultPostcodeField, input.ToUpper(), input.Substring(0, match.Index + 1).ToUpper(), input.Substring(match.Index + 1, input.Length - match.Index - 1).ToUpper()));
                        }
                        stringBuilder.Append(string.Format("REPLACE({0}, ' ', '') LIKE '{1}' OR {0} LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index + 1), input.Substring(match.Index + 1, input.Length - match.Index - 1)));
                        pattern = stringBuilder.ToString();
                    }
                }
                else if (Regex.IsMatch(input, "^[A-Z]{1,2}[0-9]{1,2}[A-Z]{2}$"))
                {
                    Match match = Regex.Match(input, "^[A-Z]{1,2}[0-9]{1,2}[A-Z]{2}$");
                    if (UpCaseSearchTerm)
                    {
                        pattern = string.Format("REPLACE({0}, ' ', '') LIKE '{1}' OR {0} LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index + 2), input.Substring(match.Index + 2, input.Length - match.Index - 2), replacement);
                    }
                    else
                    {
                        StringBuilder stringBuilder = new StringBuilder();
                        if (flag)
                        {
                            stringBuilder.Append(string.Format("REPLACE(UPPER({0}), ' ', '') LIKE '{1}' ESCAPE '{2}' OR UPPER({0}) LIKE '{3} {4}' ESCAPE '{2}' OR", defaultPostcodeField, input.ToUpper(), input.Substring(0, match.Index + 2).ToUpper(), input.Substring(match.Index + 2, input.Length - match.Index - 2).ToUpper()));
                        }
                        stringBuilder.Append(string.Format("REPLACE({0}, ' ', '') LIKE '{1}' OR {0} LIKE '{2} {3}'", defaultPostcodeField, input, input.Substring(0, match.Index + 2), input.Substring(match.Index + 2, input.Length - match.Index - 2)));
                        pattern = stringBuilder.ToString();
                    }
                }
            }
            if (pattern == null)
            {
                if (UpCaseSearchTerm)
                {
                    pattern = string.Format("REPLACE(UPPER({0}), ' ', '{2}') = '{1}'", defaultPostcodeField, searchFor, this.databaseFunctionUpper);
                }
                else
                {
                    StringBuilder stringBuilder = new StringBuilder();
                    if (flag)
                    {
                        stringBuilder.Append(string.Format("UPPER({0}) LIKE '{1}' OR ", defaultPostcodeField, searchFor.ToUpper()));
                    }
                    stringBuilder.Append(string.Format("{0} LIKE '{1}'", defaultPostcodeField, searchFor));
                    pattern = stringBuilder.ToString();
                }
            }
            return pattern;
        }
    }
}
