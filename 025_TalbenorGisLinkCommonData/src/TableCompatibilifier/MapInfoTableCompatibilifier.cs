/*
 * Builds the ordered list of SQL commands that prepare a spatial table for MapInfo. First come
 * setup commands loaded by name through CompatibilifierCommands under the MapInfoTableCompat
 * resource name, then one UPDATE that fills the two style columns, then a point-to-line
 * conversion. The constructor used decides the UPDATE: the two-argument form sets
 * UseMasterMapStyles to false and writes NULL to both columns, while the dictionary form builds
 * CASE expressions that map SIS_FC codes to style values. SQL templates use {Table}-style
 * placeholders that TableInformation replaces, and every inserted value is passed as a command
 * parameter.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
using System.Resources;
using System.Text;
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Data.TableCompatibilifier.Resources.Annotations;


namespace Talbenor.GisLink.Common.Data.TableCompatibilifier
{
    public class MapInfoTableCompatibilifier : TableCompatibilifer, IMapInfoTableCompatibilifier
    {
        /// <summary>
        /// These column names go into MapInfoTableInfo, which substitutes them for the {…}
        /// placeholders in the SQL templates.
        /// </summary>
        private static readonly string PrimaryKeyColName = "mi_prinx";
        private static readonly string MapInfoResourceName = "MapInfoTableCompat";
        private static readonly string MasterMapStyleColName = "mi_mastermap_style";
        private static readonly string LandLineStyleColName = "mi_landline_style";

        /// <summary>
        /// Each key is a style value and maps to the SIS_FC codes that receive it. The codes are
        /// parsed as integers. Only the four-argument constructor sets these.
        /// </summary>
        public Dictionary<string, List<string>> MasterMapStyles;
        public Dictionary<string, List<string>> LandLineStyles;
        
        public bool UseMasterMapStyles { get; set; }

        public MapInfoTableCompatibilifier(string tableName, SpatialDatabase db)
            : base(db)
        {
            TableInformation = new MapInfoTableInfo(tableName, PrimaryKeyColName, MasterMapStyleColName, LandLineStyleColName);
            UseMasterMapStyles = false;
        }

        public MapInfoTableCompatibilifier(string tableName, 
                                           SpatialDatabase db,
                                           Dictionary<string, List<string>> masterMapStyles,
                                           Dictionary<string, List<string>> landLineStyles)
            : base(db)
        {
            TableInformation = new MapInfoTableInfo(tableName, PrimaryKeyColName, MasterMapStyleColName, LandLineStyleColName);
            MasterMapStyles = masterMapStyles;
            LandLineStyles = landLineStyles;
            UseMasterMapStyles = true;
        }

        /// <summary>
        /// Appends one WHEN clause per dictionary entry with matching parameters and returns the
        /// next free index, so a second call continues the numbering. For example, with beginIndex
        /// 0 and the entry {"A": ["10","20"]}, valueParamName is Mi0, Sis0=10 and Sis1=20 are
        /// added, the clause reads WHEN (SIS_FC in (Sis0,Sis1)) THEN Mi0 in parameter-string form,
        /// Mi0="A", and the method returns 3.
        /// </summary>
        private int AddMasterMapStylesToDbCmd(int beginIndex, DbCommand cmd, Dictionary<string, List<string>> stylesDict, StringBuilder sql)
        {
            int i = beginIndex;
            
            foreach (KeyValuePair<string, List<string>> kvp in stylesDict)
            {
                string valueParamName = String.Format("Mi{0}", i.ToString());
                sql.Append("WHEN (SIS_FC in (");
                foreach (string sisValue in kvp.Value)
                {
                    string paramName = String.Format("Sis{0}", i.ToString());
                    sql.Append(Database.GetParameterString(paramName));
                    sql.Append(",");

                    DbParameter dbParam1 = cmd.CreateParameter();
                    dbParam1.ParameterName = paramName;
                    // int.Parse throws on a non-numeric code, which aborts building the command.
                    dbParam1.Value = int.Parse(sisValue);
                    cmd.Parameters.Add(dbParam1);

                    i++;
                }
                // Strips the comma that follows the last code parameter.
                sql.Remove(sql.Length - 1, 1);
                sql.AppendFormat(")) THEN {0} ", Database.GetParameterString(valueParamName));

                DbParameter dbParam2 = cmd.CreateParameter();
                dbParam2.ParameterName = valueParamName;
                dbParam2.Value = kvp.Key;
                cmd.Parameters.Add(dbParam2);

                i++;
            }

            return i;
        }

        /// <summary>
        /// The commands are returned in this order: six setup commands, then the style UPDATE
        /// annotated as PopulateFeatureCodeColumns, then ConvertPointsToLines. A runner executes
        /// them in that sequence.
        /// </summary>
        public override List<AnnotatedDbCommand> GetCommands()
        {
            List<AnnotatedDbCommand> commands = new List<AnnotatedDbCommand>();
            CompatibilifierCommands prePopCommands, postPopCommands;
            DbCommand popCommand;

            prePopCommands = new CompatibilifierCommands(
                TableInformation,
                Database,
                MapInfoResourceName,
                new List<string>() 
                {
                  "CreatePrimaryKeyColumn",
                  "PopulatePrimaryKeyColumn",
                  "CreateFeatureCodeColumns",
                  "CreatePrimaryIndex",
                  "CreateSequence",
                  "CreateTrigger"
                });

            postPopCommands = new CompatibilifierCommands(
                TableInformation,
                Database,
                MapInfoResourceName,
                new List<string>() { "ConvertPointsToLines" });

            // The flag decides the command, not the dictionaries; the constructors set the flag,
            // but callers may change it afterwards.
            if (UseMasterMapStyles)
            {
                popCommand = GetMasterMapStyleCommand(MasterMapStyles, LandLineStyles);
            }
            else
            {
                popCommand = GetNoStyleCommand();
            }

            commands.AddRange(prePopCommands.Commands);
            commands.Add(
                new AnnotatedDbCommand(
                    popCommand,
                    MapInfoTableCompat.PopulateFeatureCodeColumns));
            commands.AddRange(postPopCommands.Commands);

            return commands;
        }

        private DbCommand GetMasterMapStyleCommand(Dictionary<string, List<string>> masterMapStyles, Dictionary<string, List<string>> landLineStyles)
        {
            DbCommand cmd = Database.GetCommand();
            StringBuilder sql = new StringBuilder();

            // The finished SQL has no WHERE clause, so it updates every row. Rows whose SIS_FC
            // matches no entry get NULL in that column.
            sql.Append("UPDATE {Table} SET {MasterMapStyleCol} = ");
            sql.Append("(CASE ");
            int i = 0;

            // The returned index seeds the land-line call so its parameter names follow the
            // master-map ones, and the second call's result is not needed.
            i = AddMasterMapStylesToDbCmd(i, cmd, masterMapStyles, sql);
            sql.Append("ELSE NULL END), ");
            sql.Append("{LandLineStyleCol} = ");
            sql.Append("(CASE ");
            AddMasterMapStylesToDbCmd(i, cmd, landLineStyles, sql);
            sql.Append("ELSE NULL END) ");

            cmd.CommandText = TableInformation.ReplaceExposedProperties(sql.ToString());
            // AnnotatedDbCommandRunner opens and closes connections based on this reference, so it
            // must be set here.
            cmd.Connection = Database.Connection;

            return cmd;
        }

        /// <summary>
        /// Sets both style columns to NULL on every row, passing DBNull as parameter values rather
        /// than writing literal NULLs into the SQL text.
        /// </summary>
        private DbCommand GetNoStyleCommand()
        {
            DbCommand cmd = Database.GetCommand();

            //All insertion is done through paramaters to stop SQL having unicode characters
            string mmNullParam = Database.GetParameterString("mmNull");
            string llNullParam = Database.GetParameterString("llNull");

            string sqlctr = "UPDATE {Table} SET {MasterMapStyleCol}=" + mmNullParam + ", {LandLineStyleCol}=" + llNullParam + " ";

            DbParameter mmNullParamObj = cmd.CreateParameter();
            mmNullParamObj.ParameterName = mmNullParam;
            mmNullParamObj.Value = DBNull.Value;

            DbParameter llNullParamObj = cmd.CreateParameter();
            llNullParamObj.ParameterName = llNullParam;
            llNullParamObj.Value = DBNull.Value;

            cmd.Parameters.Add(mmNullParamObj);
            cmd.Parameters.Add(llNullParamObj);

            cmd.CommandText = TableInformation.ReplaceExposedProperties(sqlctr);
            cmd.Connection = Database.Connection;

            return cmd;
        }
    }
}
