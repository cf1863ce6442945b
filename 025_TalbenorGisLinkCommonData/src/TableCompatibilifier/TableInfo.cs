/*
 * Holds a table's name and primary key column as placeholder-to-value pairs and substitutes them
 * into template text.
 */
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.Data.TableCompatibilifier
{
    public class TableInfo
    {
        protected Dictionary<string, string> _exposedproperties;
        private string _tablename;
        public virtual Dictionary<string, string> ExposedProperties => _exposedproperties;

        public string TableName => _tablename;

        private string _primaryKeyColName;
        public string PrimaryKeyColName => _primaryKeyColName;

        public TableInfo(string tableName, string primaryKeyColName)
        {
            _tablename = tableName;
            _exposedproperties = new Dictionary<string, string>();
            _exposedproperties.Add("{Table}", tableName);
            _primaryKeyColName = primaryKeyColName;
            _exposedproperties.Add("{PrimaryKeyColumnName}", primaryKeyColName);
        }

        /// <summary>
        /// Applies each pair with ordinal, case-sensitive String.Replace in the dictionary's
        /// enumeration order. For example, "drop table {Table}" for table roads gives "drop table
        /// roads"; placeholders that are not in the dictionary stay as written.
        /// </summary>
        public string ReplaceExposedProperties(string str)
        {
            foreach(var v in ExposedProperties)
            {
                str = str.Replace(v.Key, v.Value);
            }

            return str;
        }
    }
}
