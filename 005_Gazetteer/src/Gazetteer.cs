/*
 * Holds one gazetteer's definition: its name, the database object it queries, the fields to search
 * on and to show, and the fields that carry easting, northing and postcode.
 */
using System.Collections.Generic;

namespace Gazetteer
{
    public class Gazetteer
    {
        private string _name;
        private Database _database;
        private List<GazetteerField> _searchFields;
        private List<GazetteerField> _resultFields;
        private GazetteerField _eastingField;
        private GazetteerField _northingField;
        private GazetteerField _postcodeField;

        /// <summary>
        /// Leaves both field lists null. GazetteerDefinitions.Deserialize builds instances through
        /// JavaScriptSerializer, which uses this constructor, so the lists exist only when the JSON
        /// supplies them.
        /// </summary>
        public Gazetteer()
        { }

        /// <summary>
        /// Starts with empty lists, which ParseGazetteerNode relies on when it calls Add.
        /// </summary>
        public Gazetteer(string name)
        {
            _name = name;
            _searchFields = new List<GazetteerField>();
            _resultFields = new List<GazetteerField>();
        }

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public List<GazetteerField> SearchFields
        {
            get { return _searchFields; }
            set { _searchFields = value; }
        }

        public List<GazetteerField> ResultFields
        {
            get { return _resultFields; }
            set { _resultFields = value; }
        }

        public Database Database
        {
            get { return _database; }
            set { _database = value; }
        }

        /// <summary>
        /// ParseGazetteerNode stores the same GazetteerField instance here that it may also add to
        /// SearchFields or ResultFields.
        /// </summary>
        public GazetteerField EastingField
        {
            get { return _eastingField; }
            set { _eastingField = value; }
        }

        public GazetteerField NorthingField
        {
            get { return _northingField; }
            set { _northingField = value; }
        }

        public GazetteerField PostcodeField
        {
            get { return _postcodeField; }
            set { _postcodeField = value; }
        }

    }
}
