/*
 * Pairs a school reference with its name and, for one particular reference, extracts a tag from
 * the name.
 */
using System.Text.RegularExpressions;

namespace Talbenor.RoutesToSchool
{
    public class ClassSchool
    {
        #region Properties

        private string schoolRef;
        public string SchoolReference
        {
            get { return schoolRef; }
            set { schoolRef = value; }
        }
        private string schoolName;
        public string SchoolName
        {
            get { return schoolName; }
            set { schoolName = value; }
        }
        /// <summary>
        /// Returns null for every other reference; for the matching one it returns the text inside
        /// the first parentheses, so "Park School (Upper)" gives "Upper", and a name without
        /// parentheses gives an empty string. The name must not be null here, as Regex.Match throws
        /// on a null input.
        /// </summary>
        public string getTag
        {
            get
            {
                string tag = null;
                if (this.schoolRef == "0610016")
                {
                    tag = Regex.Match(this.schoolName, @"\((?<tag>[^\)]*)\)", RegexOptions.IgnoreCase).Groups["tag"].ToString();
                }
                return tag;
            }
        }

        #endregion

        #region Public Methods

        public ClassSchool()
        {
        }

        public ClassSchool(string schoolRef, string schoolName)
        {
            this.schoolRef = schoolRef;
            this.schoolName = schoolName;
        }
        
        public override string ToString()
        {
            return this.schoolName;
        }

        #endregion
    }
}
