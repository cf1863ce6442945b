using Spire.Doc;
using System.IO;

namespace Talbenor.WML.FindIT.Templating
{
    /// <summary>
    /// Wrapper around a template populated with data from the report.
    /// </summary>
    public class InterpolatedTemplate
    {
        public InterpolatedTemplate(Xceed.Document.NET.Document docx)
        {
            m_docx = docx;
        }
        /// <summary>
        /// Returns a memory stream of the current template in PDF format.
        /// </summary>
        public MemoryStream SaveAsPdfStream()
        {
            // The stream is rewound because Spire reads from the current position.
            var ms = new MemoryStream();
            m_docx.SaveAs(ms);
            
            ms.Position = 0;

            var pdfDocument = new Document();
            pdfDocument.LoadFromStream(ms, FileFormat.Docx);
            MemoryStream pdfStream = new MemoryStream();

            // Plain PDF output; unlike the page path, no PDF/A conformance is set.
            pdfDocument.SaveToStream(pdfStream, FileFormat.PDF);
            pdfStream.Position = 0;
            return pdfStream;
        }

        private Xceed.Document.NET.Document m_docx;
    }
}
