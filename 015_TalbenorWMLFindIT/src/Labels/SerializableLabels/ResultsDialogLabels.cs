/*
 * Carries every string the results dialog shows, each serialized under the camelCase name set by
 * its JsonProperty attribute. ConstraintsLabelFactory.GetResultsDialogLabels fills all fifteen of
 * them.
 */
using Newtonsoft.Json;

namespace Talbenor.WML.FindIT.Labels.SerializableLabels
{
    public class ResultsDialogLabels
    {
        /// <summary>
        /// The declaration order here differs from the factory's assignment order. Newtonsoft.Json
        /// writes members in declaration order by default, so this order is the order of keys in
        /// the JSON output.
        /// </summary>
        [JsonProperty("copyrightStatement")]
        public string CopyrightStatement { get; set; }

        [JsonProperty("downloadPdfLink")]
        public string DownloadPdfLink { get; set; }

        [JsonProperty("endOfResultsNotice")]
        public string EndOfResultsNotice { get; set; }

        [JsonProperty("layerNameTitle")]
        public string LayerNameTitle { get; set; }

        [JsonProperty("polygonIdTitle")]
        public string PolygonIdTitle { get; set; }

        [JsonProperty("searchDateTimeTitle")]
        public string SearchDateTimeTitle { get; set; }

        [JsonProperty("resultsDialogTitle")]
        public string ResultsDialogTitle { get; set; }

        [JsonProperty("errorSavingResultsDb")]
        public string ErrorSavingResultsDb { get; set; }

        [JsonProperty("errorDownloadingPdf")]
        public string ErrorDownloadingPdf { get; set; }

        [JsonProperty("filePrefix")]
        public string FilePrefix { get; set; }

        [JsonProperty("noResults")]
        public string NoResults { get; set; }

        [JsonProperty("noSearchId")]
        public string NoSearchId { get; set; }

        [JsonProperty("resultCountText")]
        public string ResultCountText { get; set; }

        [JsonProperty("showButtonText")]
        public string ShowButtonText { get; set; }

        [JsonProperty("creatingPdfText")]
        public string CreatingPdfText { get; set; }
    }
}
