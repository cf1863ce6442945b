/*
 * Base for classes that produce annotated commands for one table; it keeps the target spatial
 * database and a TableInfo of placeholder values that subclasses pass on when building commands.
 */
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.TableCompatibilifier.Resources.Sql;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.Data.TableCompatibilifier
{
    abstract public class TableCompatibilifer
    {
        protected SpatialDatabase Database;
        protected TableInfo TableInformation;

        public abstract List<AnnotatedDbCommand> GetCommands();

        /// <summary>
        /// This constructor leaves TableInformation null, so a subclass that uses it must set that
        /// field itself.
        /// </summary>
        public TableCompatibilifer(SpatialDatabase db)
        {
            Database = db;
        }

        public TableCompatibilifer(string tableName, string primaryKeyColName, SpatialDatabase db) : this(db)
        {            
            TableInformation = new TableInfo(tableName, primaryKeyColName);
        }                
    }
}
