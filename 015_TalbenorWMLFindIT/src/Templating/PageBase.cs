using Spire.Doc;
using System.IO;

namespace Talbenor.WML.FindIT.Templating
{
    /// <summary>
    /// A wrapper around a document <see cref="Spire.Doc.Document"/>
    /// Can be subclassed to add custom page formatting
    /// </summary>
    public class PageBase
    {
        /// <summary>
        /// The page keeps the document it is given rather than a copy, so later changes such as
        /// page numbers affect the caller's instance.
        /// </summary>
        public PageBase(Document docx)
        {
            Document = docx;
        }

        public Document Document { get; }

        /// <summary>
        /// Returns a memory stream of the document in docx format.
        /// </summary>
        public virtual MemoryStream Save()
        {
            var ms = new MemoryStream();
            Document.SaveToStream(ms, FileFormat.Docx);

            return ms;
        }

        /// <summary>
        /// Replaces every match of each placeholder, case-insensitive and whole words only.
        /// Placeholders are gone after the first call, so numbering can only be set once.
        /// </summary>
        public virtual void SetPageNumber(int i, int total)
        {
            Document.Replace("%PAGE_NUMBER%", $"{i}", false, true);
            Document.Replace("%PAGES%", $"{total}", false, true);
        }
    }
}
