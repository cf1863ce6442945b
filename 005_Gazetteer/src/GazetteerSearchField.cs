namespace Gazetteer
{
    /// <summary>
    /// Object to hold a gazetteer field and its search critera
    /// </summary>
    public class GazetteerSearchField
    {
        private string _searchFor;
        private GazetteerField _field;
        private string _gazetteerName;

        /// <summary>
        /// With this constructor the gazetteer name stays null until set.
        /// </summary>
        public GazetteerSearchField(GazetteerField gazField)
        {
            _field = gazField;
        }

        public GazetteerSearchField(string gazetteerName, GazetteerField gazField)
        {
            _gazetteerName = gazetteerName;
            _field = gazField;
        }

        /// <summary>
        /// Gazetteer field
        /// </summary>
        public GazetteerField Field
        {
            get { return _field; }
        }

        /// <summary>
        /// The search string, typically entered by a user
        /// </summary>
        public string SearchFor
        {
            get { return _searchFor; }
            set { _searchFor = value; }
        }

        /// <summary>
        /// The Gazetteer field caption/display name
        /// </summary>
        public string Caption
        {
            // Throws when the wrapped field is null.
            get { return _field.DisplayName; }
        }

        /// <summary>
        /// Records which gazetteer the field belongs to when search fields from several gazetteers
        /// are held together.
        /// </summary>
        public string GazetteerName
        {
            get { return _gazetteerName; }
            set { _gazetteerName = value; }
        }
    }
}
