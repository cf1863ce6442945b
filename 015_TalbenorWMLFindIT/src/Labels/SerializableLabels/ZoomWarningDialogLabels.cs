/*
 * Holds the four zoom warning dialog strings that ConstraintsLabelFactory fills, serialized by
 * Newtonsoft.Json under the camelCase names given below.
 */
using Newtonsoft.Json;

namespace Talbenor.WML.FindIT.Labels.SerializableLabels
{
    public class ZoomWarningDialogLabels
    {
        [JsonProperty("warningExplanationText")]
        public string WarningExplanationText { get; set; }

        [JsonProperty("zoomButtonExplanationText")]
        public string ZoomButtonExplanationText { get; set; }

        [JsonProperty("zoomWarningTitle")]
        public string ZoomWarningTitle { get; set; }

        [JsonProperty("zoomButtonLabel")]
        public string ZoomButtonLabel { get; set; }
    }
}
