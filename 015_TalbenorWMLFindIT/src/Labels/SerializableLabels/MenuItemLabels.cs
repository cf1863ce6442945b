/*
 * Holds the menu button caption, serialized as 'menuButtonText'.
 */
using Newtonsoft.Json;

namespace Talbenor.WML.FindIT.Labels.SerializableLabels
{
    public class MenuItemLabels
    {
        [JsonProperty("menuButtonText")]
        public string MenuButtonText { get; set; }
    }
}
