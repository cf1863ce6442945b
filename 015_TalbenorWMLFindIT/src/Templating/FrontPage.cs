/*
 * Fills placeholders on the summary pages of a constraint search report. EndPage writes the search
 * date, time, polygon id and feature total into the document and swaps a base64 context map into a
 * template picture. FrontPage and BackPage inherit that behaviour unchanged. Both methods change
 * the Document passed to the constructor in place.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using Spire.Doc;
using System;
using System.Drawing;
using System.IO;

namespace Talbenor.WML.FindIT.Templating
{
    public class EndPage : PageBase
    {
        public EndPage(Document docx) : base(docx)
        {

        }

        public virtual void SetSummaryInfo(ConstraintSearchResults results)
        {
            Document.Replace("%SEARCHDATE%", results.SearchDateTime.ToString("dd/MM/yyyy"), false, true);
            Document.Replace("%SEARCHTIME%", results.SearchDateTime.ToString("HH:mm:ss"), false, true);
            // A null polygon id is written as empty text, so the placeholder still disappears.
            Document.Replace("%POLYGONID%", results.PolygonId ?? "", false, true);
            Document.Replace("%RESULTS_TOTAL%", results.TotalFeatures.ToString(), false, true);
        }

        /// <summary>
        /// Does nothing when the results have no context image.
        /// </summary>
        public virtual  void SetContextImage(ConstraintSearchResults results)
        {
            if(results.ContextImage != null)
            {
                int count = 0;
                foreach (Section section in Document.Sections)
                {
                    foreach (Spire.Doc.Documents.Paragraph paragraph in section.Paragraphs)
                    {
                        // Only paragraphs holding %CONTEXTMAP% are touched; every picture in such
                        // a paragraph gets the same image, and the marker text is removed
                        // afterwards.
                        if (paragraph.Text.Contains("%CONTEXTMAP%"))
                        {
                            foreach(Spire.Doc.DocumentObject childObject in paragraph.ChildObjects)
                            {
                                if(childObject.DocumentObjectType == Spire.Doc.Documents.DocumentObjectType.Picture)
                                {
                                    Spire.Doc.Fields.DocPicture pic = childObject as Spire.Doc.Fields.DocPicture;
                                    float existingImageWidth = pic.Width;
                                    // Drops any data-URL prefix up to the first comma; with no
                                    // comma, IndexOf returns -1, so the whole string is decoded.
                                    string base64Image = results.ContextImage.Substring(results.ContextImage.IndexOf(',') + 1);
                                    byte[] bytes = Convert.FromBase64String(base64Image);
                                    MemoryStream ms = new MemoryStream(bytes);
                                    Image image = Image.FromStream(ms);
                                    pic.LoadImage(image);
                                    // Keeps the template's width and scales the height by the
                                    // loaded picture's aspect. If the picture reports 800 by 600
                                    // and the template was 400 wide, the height becomes 300 and
                                    // the width 400.
                                    float ratio = pic.Height / pic.Width;
                                    pic.Height = existingImageWidth * ratio;
                                    pic.Width = existingImageWidth;
                                    count++;
                                } 
                            }        
                            paragraph.Replace("%CONTEXTMAP%", "", false, true);
                        }        
                    }
                }
               
            }
            
        }
    }

    public class FrontPage : EndPage
    {
        public FrontPage(Document docx) : base(docx)
        {
        }

       
        
    }

    public class BackPage : EndPage
    {
        public BackPage(Document docx) : base(docx)
        {
        }


    }
}
