using System;

namespace Talbenor.SIS.GisLink.Library
{
    /// <summary>
    /// A class attribute that identifies a GisLink program, optionally with a name and a user-specified tag.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class GisLinkProgramAttribute : System.Attribute
    {
        private object m_objTag;
        private string m_strName = "";

        public GisLinkProgramAttribute()
        {
        }

        /// <summary>
        /// Identifies the GisLink program by name.
        /// </summary>
        /// <param name="inName">Your GisLink Program name</param>
        public GisLinkProgramAttribute(string inName)
        {
            // A null name is stored as an empty string, so Name never returns null.
            m_strName = (inName == null) ? "" : inName;
        }

        /// <summary>
        /// Identifies the GisLink program by name, together with a user-specified tag.
        /// </summary>
        /// <param name="inName">The GisLink Program name</param>
        /// <param name="inTag">A user-specified item to pass to the GisLink Program</param>
        public GisLinkProgramAttribute(string inName, object inTag)
        {
            // Same null-to-empty rule as the single-argument constructor; the tag is kept as
            // given, null included.
            m_strName = (inName == null) ? "" : inName;
            m_objTag = inTag;
        }

        /// <summary>
        /// Specify the GisLink programs name or an empty string if the name is not specified.
        /// </summary>
        public string Name
        {
            get { return m_strName; }
        }

        /// <summary>
        /// Returns the user-specified item previously set in the construction of this <see cref="GisLinkProgramAttribute"/>
        /// or <see langword="null"/> if no tag was specified.
        /// </summary>
        public object Tag
        {
            get { return m_objTag; }
        }
    }
}
