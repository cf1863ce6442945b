/*
 * Adds two style column names to the basic table placeholders, so that ReplaceExposedProperties
 * also fills {MasterMapStyleCol} and {LandLineStyleCol} alongside {Table} and
 * {PrimaryKeyColumnName}.
 */
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.TableCompatibilifier.Resources.Annotations;
using Talbenor.GisLink.Common.Data.TableCompatibilifier.Resources.Sql;

namespace Talbenor.GisLink.Common.Data.TableCompatibilifier
{
    internal class MapInfoTableInfo : TableInfo
    {
        public MapInfoTableInfo(string tableName, string primaryKeyColName, string masterMapStyleColName, string landLineStyleColName): base(tableName, primaryKeyColName)
        {
            _exposedproperties.Add("{MasterMapStyleCol}", masterMapStyleColName);
            _exposedproperties.Add("{LandLineStyleCol}", landLineStyleColName);
        }                
    }
}
