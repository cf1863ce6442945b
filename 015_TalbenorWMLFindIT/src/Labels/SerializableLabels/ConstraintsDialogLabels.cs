/*
 * Defines the label objects that carry the search dialog's text, with Newtonsoft.Json attributes
 * fixing the camelCase name that each property gets when serialized. ConstraintsDialogLabels holds
 * the shared strings plus one nested object per search mode. Each mode type derives from
 * SearchUILabelBase to get the title and the search and discard prompts, and adds its own fields.
 */
using Newtonsoft.Json;

namespace Talbenor.WML.FindIT.Labels.SerializableLabels
{
    public class ConstraintsDialogLabels
    {
        [JsonProperty("discardButtonLabel")]
        public string DiscardButtonLabel { get; set; }

        [JsonProperty("searchButtonLabel")]
        public string SearchButtonLabel { get; set; }

        [JsonProperty("constraintsDialogTitle")]
        public string ConstraintsDialogTitle { get; set; }

        [JsonProperty("searchingText")]
        public string SearchingText { get; set; }

        /// <summary>
        /// The JSON name puts its words in a different order from the property name. The attribute,
        /// not the property name, sets the key that is written out, so renaming the property leaves
        /// the JSON unchanged.
        /// </summary>
        [JsonProperty("enabledSnappingImageText")]
        public string SnappingEnabledImageText { get; set; }

        [JsonProperty("disabledSnappingImageText")]
        public string SnappingDisabledImageText { get; set; }

        [JsonProperty("searchFailed")]
        public string SearchFailedLabel { get; set; }

        [JsonProperty("drawText")]
        public string DrawText { get; set; }

        [JsonProperty("selectText")]
        public string SelectText { get; set; }

        [JsonProperty("selectMMText")]
        public string SelectMMText { get; set; }

        [JsonProperty("bufferText")]
        public string BufferText { get; set; }

        /// <summary>
        /// Each nested object serializes as a nested JSON object under its key. A null one is
        /// written as null under Newtonsoft.Json's default settings.
        /// </summary>
        [JsonProperty("freeHand")]
        public FreehandLabels FreeHand { get; set; }

        [JsonProperty("selectFeature")]
        public SelectLabels SelectFeature { get; set; }

        [JsonProperty("bufferFeature")]
        public BufferLabels BufferFeature { get; set; }

        [JsonProperty("selectMMFeature")]
        public SelectMMLabels SelectMMFeature { get; set; }
    }

    /// <summary>
    /// Base for the per-mode label types. Its three keys appear inside each mode's nested object
    /// alongside the keys of the subclass.
    /// </summary>
    public class SearchUILabelBase
    {
        [JsonProperty("title")]
        public string Title { get; set; }

        [JsonProperty("pressSearchText")]
        public string PressSearchText { get; set; }

        [JsonProperty("pressDiscardText")]
        public string PressDiscardText { get; set; }
    }

    public class FreehandLabels : SearchUILabelBase
    {
        [JsonProperty("drawSearchAreaText")]
        public string DrawSearchAreaText { get; set; }

        [JsonProperty("enableSnappingLabel")]
        public string EnableSnappingLabel { get; set; }
    }

    public class SelectLabels : SearchUILabelBase
    {
        [JsonProperty("selectFeatureText")]
        public string SelectFeatureText { get; set; }

        [JsonProperty("findingFeaturesText")]
        public string FindingFeaturesText { get; set; }

        [JsonProperty("noFeaturesFoundText")]
        public string NoFeaturesFoundText { get; set; }

        [JsonProperty("layerColumnText")]
        public string LayerColumnText { get; set; }

        [JsonProperty("attributeColumnText")]
        public string AttributeColumnText { get; set; }
    }

    public class BufferLabels : SearchUILabelBase
    {
        [JsonProperty("bufferText")]
        public string BufferText { get; set; }
    }

    public class SelectMMLabels : SearchUILabelBase
    {
        /// <summary>
        /// SelectLabels also uses 'selectFeatureText', but the two sit in separate nested objects,
        /// so the keys do not collide.
        /// </summary>
        [JsonProperty("selectFeatureText")]
        public string SelectFeatureText { get; set; }

        [JsonProperty("itemIdText")]
        public string ItemIdText { get; set; }
    }
}
