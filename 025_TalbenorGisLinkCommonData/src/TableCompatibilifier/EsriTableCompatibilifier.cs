/*
 * Builds the list of annotated SQL commands that adapt one spatial table, fixing its primary key
 * column name to objectid and drawing every step from the EsriTableCompat resource set. Each group
 * of named steps goes to CompatibilifierCommands together with the base class's TableInformation
 * and Database. The groups are then joined into one list for the caller to run. A flag chosen at
 * construction switches the view-creation steps between plain and materialised variants.
 */
using Talbenor.GisLink.Common.Data.TableCompatibilifier.Resources.Annotations;
using Talbenor.GisLink.Common.Data.Db;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.Data.TableCompatibilifier
{
    public class EsriTableCompatibilifier : TableCompatibilifer, IEsriTableCompatibilifier
    {
        private static readonly string PrimaryKeyColName = "objectid";
        private static readonly string EsriResourceName = "EsriTableCompat";

        /// <summary>
        /// When true, GetCommands uses the step names ending in ViewMat instead of View; the
        /// Register steps are the same either way.
        /// </summary>
        public bool UseMaterialisedViews { get; set; }

        public EsriTableCompatibilifier(string tableName, SpatialDatabase db): base(tableName, PrimaryKeyColName, db)
        {
            UseMaterialisedViews = false;
        }

        public EsriTableCompatibilifier(string tableName, SpatialDatabase db, bool useMaterialisedViews) : base(tableName, PrimaryKeyColName, db)
        {
            UseMaterialisedViews = useMaterialisedViews;
        }

        public override List<AnnotatedDbCommand> GetCommands()
        {
            var retVal = new List<AnnotatedDbCommand>();

            var primKeyCommands = new CompatibilifierCommands(
                TableInformation, Database, EsriResourceName,
                new List<string>
                {
                    "CreatePrimaryKeyColumn", "PopulatePrimaryKeyColumn", "SetNotNullConstraint",
                    "CreateUniqueIndex", "CreateSequence", "CreateTrigger", "CreateBitmapIndex"
                });

            var convPointsToLinesCommands = new CompatibilifierCommands(
                TableInformation, Database, EsriResourceName,
                new List<string>
                {
                    "PointsToLines"
                });

            CompatibilifierCommands registerViewsCommand;
            // Only the three Create steps differ between the two branches; the step count and the
            // RegisterPointsView, RegisterLinesView and RegisterAreasView names stay the same.
            if (UseMaterialisedViews)
                registerViewsCommand = new CompatibilifierCommands(
                    TableInformation, Database, EsriResourceName,
                    new List<string>
                    {
                        "CreatePointsViewMat", "RegisterPointsView",
                        "CreateLinesViewMat", "RegisterLinesView",
                        "CreateAreasViewMat", "RegisterAreasView"
                    });
            else
                registerViewsCommand = new CompatibilifierCommands(
                    TableInformation, Database, EsriResourceName,
                    new List<string>
                    {
                        "CreatePointsView", "RegisterPointsView",
                        "CreateLinesView", "RegisterLinesView",
                        "CreateAreasView", "RegisterAreasView"
                    });

            // The result holds the primary key steps, then the view steps, then the PointsToLines
            // step, even though the points-to-lines group is built before the view group above.
            retVal.AddRange(primKeyCommands.Commands);
            retVal.AddRange(registerViewsCommand.Commands);
            retVal.AddRange(convPointsToLinesCommands.Commands);
   
            return retVal;
        }
    }
}
