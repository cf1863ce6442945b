using System.Data;
using System.Reflection;
using System.Text.RegularExpressions;

namespace Talbenor.DataAccess
{
    /// <summary>
    /// Read-only copy of one row of the DataSourceInformation schema collection; fields are filled
    /// by column name through reflection, and any column without a matching field is ignored.
    /// </summary>
    public class DataSourceInformation
    {

        /// <summary>
        /// instantiate a new DataSource Information object using the parameter dsiRow
        /// </summary>
        /// <param name="dsiRow">an instance of DataRow containing DataSource information properties.</param>
        /// <remarks>See http://msdn2.microsoft.com/en-us/library/ms254969.aspx </remarks>
        public DataSourceInformation(DataRow dsiRow)
        {
            foreach (DataColumn col in dsiRow.Table.Columns)
            {
                string column = col.ColumnName;
                object value = dsiRow[col.ColumnName];

                // DBNull columns are skipped, so a field keeps its initial value (an empty string,
                // false or 0) when the provider reports no value.
                if (value == System.DBNull.Value)
                    value = null;

                if (!string.IsNullOrEmpty(column) && value != null)
                {
                    switch (column)
                    {
                        case "QuotedIdentifierCase":
                            // These two columns hold regex text and are compiled here; an invalid
                            // pattern from the provider throws ArgumentException from the
                            // constructor.
                            _quotedIdentifierCase = new Regex(value.ToString());
                            break;
                        case "StringLiteralPattern":
                            _stringLiteralPattern = new Regex(value.ToString());
                            break;
                        default:
                            // The field name is "_" plus the column name, matched without regard
                            // to case; SetValue throws if the column's runtime type differs from
                            // the field type, for example a boolean column stored as a string.
                            FieldInfo fieldInfo = _Type.GetField("_" + column, BindingFlags.IgnoreCase | BindingFlags.Instance | BindingFlags.NonPublic);
                            if (fieldInfo != null)
                                fieldInfo.SetValue(this, value);

                            break;
                    }
                }
            }
        }

        private static readonly System.Type _Type = typeof(DataSourceInformation);
        
        /// <summary>
        /// A regex pattern used for matching compostite database objects
        /// </summary>
        private readonly string _compositeIdentifierSeparatorPattern = string.Empty;
        
        /// <summary>
        /// marks if the provider interprets ORDER BY columns in a SELECT query on
        /// the same columns used in thre SELECT
        /// </summary>
        private readonly bool _orderByColumnsInSelect;

        private readonly string _dataSourceProductName = string.Empty;
        
        private readonly string _dataSourceProductVersion = string.Empty;
        
        private readonly string _dataSourceProductVersionNormalized = string.Empty;
        
        private readonly string _identifierPattern = string.Empty;

        /// <summary>
        /// A format string used for building a parameter
        /// </summary>
        private readonly string _parameterMarkerFormat = string.Empty;

        /// <summary>
        /// A regex pattern used for matching a parameter
        /// </summary>
        private readonly string _parameterMarkerPattern = string.Empty;

        /// <summary>
        /// The maximum length of a parameter name
        /// </summary>
        private readonly int _parameterNameMaxLength;

        /// <summary>
        /// A regex pattern used for matching a parameter name
        /// </summary>
        private readonly string _parameterNamePattern = string.Empty;

        /// <summary>
        /// A regex pattern used for matching a quoted identifier (e.g. [some_key])
        /// </summary>
        private readonly string _quotedIdentifierPattern = string.Empty;

        /// <summary>
        /// A regex representing how quote identifiers are affected by upper and
        /// lowercase
        /// </summary>
        private readonly Regex _quotedIdentifierCase = null;

        private readonly string _statementSeparatorPattern = string.Empty;

        /// <summary>
        /// A regex pattern used to match string literals
        /// </summary>
        private readonly Regex _stringLiteralPattern = null;

        /// <summary>
        /// Gets the CompositeIdentifierSeparatorPattern of the database
        /// </summary>
        public string CompositeIdentifierSeparatorPattern
        {
            get { return _compositeIdentifierSeparatorPattern; }
        }

        /// <summary>
        /// Gets the name of the database product
        /// </summary>
        public string DataSourceProductName
        {
            get { return _dataSourceProductName; }
        }

        /// <summary>
        /// Gets the version string of the database
        /// </summary>
        public string DataSourceProductVersion
        {
            get { return _dataSourceProductVersion; }
        }

        /// <summary>
        /// A normalized version of the version string retreived through
        /// DataSourceProductVersion, represented in two-part dot notation
        /// suitable for conversion to integer or Version object.
        /// </summary>
        public string DataSourceProductVersionNormalized
        {
            get { return _dataSourceProductVersionNormalized; }
        }

        /// <summary>
        /// Gets the Identifier Pattern
        /// </summary>
        public string IdentifierPattern
        {
            get { return _identifierPattern; }
        }

        /// <summary>
        /// Gets whether ORDER BY columns must be in the SELECT list
        /// </summary>
        public bool OrderByColumnsInSelect
        {
            get { return _orderByColumnsInSelect; }
        }

        /// <summary>
        /// Gets the ParameterMarkerFormat
        /// </summary>
        public string ParameterMarkerFormat
        {
            get { return _parameterMarkerFormat; }
        }

        /// <summary>
        /// Gets the ParameterMarkerPattern
        /// </summary>
        public string ParameterMarkerPattern
        {
            get { return _parameterMarkerPattern; }
        }

        /// <summary>
        /// Gets the ParameterNameMaxLength
        /// </summary>
        public int ParameterNameMaxLength
        {
            get { return _parameterNameMaxLength; }
        }

        /// <summary>
        /// Gets the ParameterNamePattern
        /// </summary>
        public string ParameterNamePattern
        {
            get { return _parameterNamePattern; }
        }

        /// <summary>
        /// Gets the QuotedIdentifierPattern
        /// </summary>
        public string QuotedIdentifierPattern
        {
            get { return _quotedIdentifierPattern; }
        }

        /// <summary>
        /// Gets the QuotedIdentifierCase
        /// </summary>
        public Regex QuotedIdentifierCase
        {
            get { return _quotedIdentifierCase; }
        }

        /// <summary>
        /// Gets the StatementSeperatorPattern
        /// </summary>
        public string StatementSeparatorPattern
        {
            get { return _statementSeparatorPattern; }
        }

        /// <summary>
        /// Gets the StringLiteralPattern
        /// </summary>
        public Regex StringLiteralPattern
        {
            get { return _stringLiteralPattern; }
        }
    }
}
