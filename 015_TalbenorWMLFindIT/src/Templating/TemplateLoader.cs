/*
 * Loads report templates from disk and gives each caller its own clone, so pages can fill
 * placeholders without touching one another's document.
 */
using Spire.Doc;

namespace Talbenor.WML.FindIT.Templating
{
    public class TemplateLoader
    {
        private static readonly object TableTemplateLock;
        private static readonly object BackPageTemplateLock;
        private static readonly object FrontPageTemplateLock;

        static TemplateLoader()
        {
            TableTemplateLock = new object();
            BackPageTemplateLock = new object();
            FrontPageTemplateLock = new object();
        }

        public static Document GetTableTemplate(string tableTemplatePath)
        {
            // Each template kind has its own lock, so loads of one kind run one at a time while
            // different kinds may load at once; the file is read again on every call.
            lock (TableTemplateLock)
            {
                using (Document docx = new Document())
                {
                    docx.LoadFromFile(tableTemplatePath);
                    // The clone is returned, and the loaded document is disposed when the using
                    // block ends.
                    return docx.Clone();
                }
            }
        }

        public static Document GetBackPageTemplate(string backPageTemplatePath)
        {
            lock (BackPageTemplateLock)
            {
                using (Document docx = new Document())
                {
                    docx.LoadFromFile(backPageTemplatePath);
                    return docx.Clone();
                }
            }
        }

        public static Document GetFrontPageTemplate(string frontPageTemplatePath)
        {
            lock (FrontPageTemplateLock)
            {
                using (Document docx = new Document())
                {
                    docx.LoadFromFile(frontPageTemplatePath);
                    return docx.Clone();
                }
            }
        }
    }

    
}
