/*
 * Turns a layer's attributes into document pages and names the percent-wrapped placeholder tokens
 * used for paging, results, features, search details, layers and the context map.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using System.Collections.Generic;

namespace Talbenor.WML.FindIT.Templating.PageFormatting
{
    public interface IFormatLayerStrategy
    {
        /// <summary>
        /// Yields the pages built from one layer's attributes.
        /// </summary>
        IEnumerable<Page> FormatLayer(LayerAttributes layer);
    }

    /// <summary>
    /// These are compile-time const strings, so assemblies that reference them embed the literal
    /// values and must be rebuilt after any change here.
    /// </summary>
    public static class TemplateVars
    {
        public const string PageNumber = "%PAGE_NUMBER%";
        public const string PageTotal = "%PAGES%";
        public const string ResultsTable = "%RESULTS_TABLE%";
        public const string FeatureId = "%ID%";
        public const string FeatureIdValue = "%IDVALUE%";
        public const string ColumnName = "%COLUMN_NAME%";
        public const string ColumnValue = "%ATTRIBUTE%";
        public const string SearchDate = "%SEARCHDATE%";
        public const string SearchTime = "%SEARCHTIME%";
        public const string PolygonId = "%POLYGONID%";
        public const string ResultsTotal = "%RESULTS_TOTAL%";
        
        public const string LayerName = "%LAYERNAME%";
        public const string LayerTotalFeatures = "%LAYER_TOTAL_FEATURES%";

        public const string ContextMap = "%CONTEXTMAP%";
    }
}
