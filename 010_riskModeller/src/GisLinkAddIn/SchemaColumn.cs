using Talbenor.SIS.GisLink.Library;

namespace GisLinkAddIn
{
    /// <summary>
    /// One column of an overlay's schema: its formula (the property name with its type character,
    /// or an expression) and its description (the name shown).
    /// </summary>
    public class SchemaColumn
    {
        private const int SchemaColumnAttribute = 12;

        /// <summary>A blank column: the "none" entry of a list.</summary>
        public SchemaColumn()
        {
            Formula = "";
            Description = "";
        }

        /// <summary>Column n of the schema loaded last (LoadSchema).</summary>
        public SchemaColumn(Desktop sis, int columnNo)
        {
            Formula = sis.GetStr(SchemaColumnAttribute, columnNo, "formula");
            Description = sis.GetStr(SchemaColumnAttribute, columnNo, "description");
        }

        public SchemaColumn ThisObject { get { return this; } }

        public string Formula { get; private set; }
        public string Description { get; private set; }

        /// <summary>An integer (&amp;) or float (#) column, by the type character its formula ends with.</summary>
        public bool IsIntOrFloat
        {
            get { return Formula.EndsWith("&") || Formula.EndsWith("#"); }
        }

        public override string ToString()
        {
            return Description;
        }
    }
}
