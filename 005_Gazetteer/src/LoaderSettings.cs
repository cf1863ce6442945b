namespace Gazetteer
{
    public partial class Loader
    {
        /// <summary>
        /// Extension of a definitions file saved as JSON settings
        /// </summary>
        public const string GAZ_SETTINGS_DEFINITION_EXT = ".json";

        /// <summary>
        /// Profile key of the definitions file last opened
        /// </summary>
        public const string LastDefinitionFile = "LastDefinitionFile";

        /// <summary>
        /// Profile key of the definitions themselves, as JSON
        /// </summary>
        public const string GazetteerDefinitionsJson = "GazetteerDefinitions";
    }
}
