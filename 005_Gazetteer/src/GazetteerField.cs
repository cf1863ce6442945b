/*
 * GazetteerField holds a field's name, an optional display label and a lower-cased data type, and
 * sorts that type by plain string tests, which can overlap. SearchWizard is a window that shows
 * the criteria page in its frame once built.
 */
using System.Text.RegularExpressions;
using System.Windows;

namespace Gazetteer
{
    public class GazetteerField
    {
        /// <summary>
        /// Data type of a text field in the XML definitions, and the type it is kept as
        /// </summary>
        public const string FieldTypeString = "string";
        public const string FieldTypeText = "varchar";

        string name;
        string dataType;
        string displayName;

        public GazetteerField() { }
        public GazetteerField(string name) { this.name = name; }
        /// <summary>
        /// Lower-casing here and in the DataType setter lets the checks below compare against
        /// lower-case literals; a null type throws.
        /// </summary>
        public GazetteerField(string name, string dataType) { this.name = name; this.dataType = dataType.ToLower(); }

        public string Name { get { return name; } set { name = value; } }
        /// <summary>
        /// Falls back to Name while no label is set; assigning null restores the fallback.
        /// </summary>
        public string DisplayName { get { if (displayName == null) { return name; }else { return displayName; } } set { displayName = value; } }
        public string DataType { get { return dataType; } set { dataType = value.ToLower(); } }
        public bool IsInteger()
        {
            if (dataType == "int") { return true; }
            // Matches forms such as "bigint" or "smallint"; Contains throws if DataType was never
            // set.
            if (dataType.Contains("int")) { return true; }
            if (dataType == "long" || dataType == "biginteger") { return true; }
            // A type ending in digits with a fraction, such as "10.2", also counts as integer.
            if (Regex.IsMatch(dataType, "[0-9]+(\\.[0-9]+)$")) { return true; }
            return false;
        }
        public bool IsDecimal()
        {
            if (dataType == "double") { return true; }
            if (dataType.Contains("float")) { return true; }
            if (dataType.Contains("numeric")) { return true; }
            // Trailing digits with an optional fraction, such as "8" or "10.2", count as decimal.
            if (Regex.IsMatch(dataType, "[0-9]+(\\.[0-9]+)?$")) { return true; }
            return false;
        }
        public bool IsString()
        {
            if (dataType == "string") { return true; }
            if (dataType.Contains("varchar") || dataType.Contains("character")) { return true; }
            return false;
        }
        public bool IsTextIndex()
        {
            if (dataType == "textindex") { return true; }
            return false;
        }
        public bool IsGeometry()
        {
            if (dataType == "geometry") { return true; }
            return false;
        }
    }

    /// <summary>
    /// Interaction logic for SearchWizard.xaml
    /// </summary>
    public partial class SearchWizard : Window
    {
        public SearchWizard()
        {
            InitializeComponent();
            // PageFrame exists only after InitializeComponent, so navigation must follow it.
            PageFrame.Navigate(new SearchWizardCriteriaPage());
        }
    }
}
