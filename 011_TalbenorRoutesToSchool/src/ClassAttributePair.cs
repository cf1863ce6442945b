/*
 * Holds a mutable pair of strings, Name and Value, set by constructor or property.
 */
namespace Talbenor.RoutesToSchool
{
    public class ClassAttributePair
    {
        private string ClassName;
        private string AttrName;

        public ClassAttributePair()
        {
        }

        /// <summary>
        /// Value stays null until assigned through the Value property.
        /// </summary>
        public ClassAttributePair(string Name)
        {
            this.ClassName = Name;
        }

        public ClassAttributePair(string Name, string Value)
        {
            this.ClassName = Name;
            this.AttrName = Value;
        }

        public string Name
        {
            get { return ClassName; }
            set { ClassName = value; }
        }
        /// <summary>
        /// Backed by AttrName, which the two-argument constructor fills from its second argument.
        /// </summary>
        public string Value
        {
            get { return AttrName; }
            set { AttrName = value; }

        }
    }
}
