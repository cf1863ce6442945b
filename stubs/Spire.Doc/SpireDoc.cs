// Stand-in for the Spire.Doc document library (not served) behind FindIT's PDF report: the members
// that 015's Templating calls, as a small working replacement. A Document is a .docx held in
// memory and edited through DocumentFormat.OpenXml, with one section over its body. Text is found
// and replaced across the runs of a paragraph; a found text becomes one run of its own, whose
// formatting (its run properties) can be read and set; a picture takes a new image. PDF comes
// from LibreOffice, headless ("soffice" on the PATH: Debian's libreoffice-writer-nogui), as
// PDF/A-1b when asked.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using Spire.Doc.Documents;
using Spire.Doc.Fields;
using Spire.Doc.Formatting;
using Spire.Doc.Interface;
using A = DocumentFormat.OpenXml.Drawing;
using DW = DocumentFormat.OpenXml.Drawing.Wordprocessing;
using W = DocumentFormat.OpenXml.Wordprocessing;

namespace Spire.Doc
{
    /// <summary>
    /// Each wrapper type below is built fresh over an element of the one Open XML package a
    /// Document holds, so finds, replacements and collection changes edit that package directly and
    /// show up in the next save or PDF conversion.
    /// </summary>
    public enum FileFormat { Docx, PDF }

    public class ToPdfParameterList
    {
        public Spire.Pdf.PdfConformanceLevel PdfConformanceLevel { get; set; }
    }

    /// <summary>A part of a document, over its Open XML element.</summary>
    public abstract class DocumentObject
    {
        internal DocumentObject(OpenXmlElement element)
        {
            Element = element;
        }

        internal OpenXmlElement Element { get; }

        public abstract DocumentObjectType DocumentObjectType { get; }
    }

    /// <summary>The child objects of one kind under an element, read and changed in place.</summary>
    public class DocumentObjectCollection<T> : IEnumerable<T>
    {
        private readonly Func<IEnumerable<OpenXmlElement>> m_items;
        private readonly Action<OpenXmlElement> m_add;
        private readonly Func<OpenXmlElement, T> m_wrap;

        internal DocumentObjectCollection(Func<IEnumerable<OpenXmlElement>> items, Action<OpenXmlElement> add, Func<OpenXmlElement, T> wrap)
        {
            m_items = items;
            m_add = add;
            m_wrap = wrap;
        }

        public int Count => m_items().Count();

        public T this[int index] => m_wrap(m_items().ElementAt(index));

        public void Add(T item) => m_add(ElementOf(item));

        public void Remove(T item) => ElementOf(item).Remove();

        public void RemoveAt(int index) => m_items().ElementAt(index).Remove();

        public IEnumerator<T> GetEnumerator() => m_items().ToList().Select(m_wrap).GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        private static OpenXmlElement ElementOf(T item) => ((DocumentObject)(object)item).Element;
    }

    public class Document : IDisposable
    {
        private static readonly object ConvertLock = new object();
        private WordprocessingDocument m_word;

        /// <summary>
        /// A document made here holds no package: Sections is empty, and Replace, Clone and saving
        /// throw until LoadFromFile or LoadFromStream has run, whereas Spire.Doc can fill and save
        /// a new Document.
        /// </summary>
        public Document()
        {
        }

        public Document(Stream stream, FileFormat format)
        {
            LoadFromStream(stream, format);
        }

        public List<Section> Sections { get; private set; } = new List<Section>();

        public void LoadFromFile(string path) => Open(File.ReadAllBytes(path));

        /// <summary>Reads the whole .docx stream, from its start where it can seek.</summary>
        public void LoadFromStream(Stream stream, FileFormat format)
        {
            // Only .docx is read here; Spire.Doc also loads other word-processing formats such as
            // .doc and .rtf.
            if (format != FileFormat.Docx)
                throw new NotSupportedException("Only .docx documents are read.");
            if (stream.CanSeek)
                stream.Position = 0;
            var bytes = new MemoryStream();
            stream.CopyTo(bytes);
            Open(bytes.ToArray());
        }

        private void Open(byte[] docx)
        {
            m_word?.Dispose();
            var package = new MemoryStream();
            package.Write(docx, 0, docx.Length);
            m_word = WordprocessingDocument.Open(package, true);
            // The whole body becomes a single Section even when it holds several section breaks,
            // whereas Spire.Doc gives one Section per section.
            Sections = new List<Section> { new Section(m_word.MainDocumentPart.Document.Body) };
        }

        public Document Clone()
        {
            var copy = new Document();
            copy.Open(ToDocx());
            return copy;
        }

        public void SaveToStream(Stream stream, FileFormat format)
        {
            byte[] bytes = format == FileFormat.PDF ? ToPdf(false) : ToDocx();
            stream.Write(bytes, 0, bytes.Length);
        }

        public void SaveToStream(Stream stream, ToPdfParameterList parameters)
        {
            // Only Pdf_A1B changes the output here, giving PDF/A-1b, and None gives a plain PDF;
            // Spire.Doc's ToPdfParameterList carries further settings that this one lacks.
            byte[] bytes = ToPdf(parameters.PdfConformanceLevel == Spire.Pdf.PdfConformanceLevel.Pdf_A1B);
            stream.Write(bytes, 0, bytes.Length);
        }

        /// <summary>Replaces the text in every paragraph of the body, the headers and the footers.</summary>
        public int Replace(string given, string replace, bool caseSensitive, bool wholeWord)
        {
            MainDocumentPart main = m_word.MainDocumentPart;
            IEnumerable<OpenXmlElement> parts = new OpenXmlElement[] { main.Document.Body }
                .Concat(main.HeaderParts.Select(h => h.Header))
                .Concat(main.FooterParts.Select(f => f.Footer));
            return parts.SelectMany(p => p.Descendants<W.Paragraph>()).ToList()
                .Sum(p => new Paragraph(p).Replace(given, replace, caseSensitive, wholeWord));
        }

        public void Dispose() => m_word?.Dispose();

        private byte[] ToDocx()
        {
            var docx = new MemoryStream();
            m_word.Clone(docx).Dispose();
            return docx.ToArray();
        }

        /// <summary>The document as PDF, through LibreOffice (one conversion at a time, on a profile of this process).</summary>
        private byte[] ToPdf(bool pdfA1b)
        {
            string folder = Path.Combine(Path.GetTempPath(), "spire-doc-" + Guid.NewGuid().ToString("N"));
            string profile = Path.Combine(Path.GetTempPath(), "spire-doc-libreoffice-" + Process.GetCurrentProcess().Id);
            Directory.CreateDirectory(folder);
            try
            {
                string docx = Path.Combine(folder, "document.docx");
                File.WriteAllBytes(docx, ToDocx());
                string filter = pdfA1b ? "pdf:writer_pdf_Export:{\"SelectPdfVersion\":{\"type\":\"long\",\"value\":\"1\"}}" : "pdf";
                var start = new ProcessStartInfo("soffice", $"'-env:UserInstallation=file://{profile}' --headless --norestore --convert-to '{filter}' --outdir '{folder}' '{docx}'")
                {
                    UseShellExecute = false,
                    RedirectStandardOutput = true,
                    RedirectStandardError = true
                };
                string output;
                lock (ConvertLock)
                {
                    using (Process soffice = Process.Start(start))
                    {
                        var errors = soffice.StandardError.ReadToEndAsync();
                        output = soffice.StandardOutput.ReadToEnd() + errors.Result;
                        soffice.WaitForExit();
                    }
                }
                string pdf = Path.ChangeExtension(docx, ".pdf");
                // When the conversion leaves no PDF in the folder, this throws
                // InvalidOperationException with soffice's combined output, whereas Spire.Doc
                // renders PDF itself with no outside program.
                if (!File.Exists(pdf))
                    throw new InvalidOperationException("LibreOffice made no PDF: " + output);
                return File.ReadAllBytes(pdf);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }

    /// <summary>The body of a document, as its one section.</summary>
    public class Section
    {
        private readonly W.Body m_body;

        internal Section(W.Body body)
        {
            m_body = body;
        }

        public DocumentObjectCollection<ITable> Tables =>
            new DocumentObjectCollection<ITable>(() => m_body.Elements<W.Table>(), Append, e => new Table((W.Table)e));

        public DocumentObjectCollection<Paragraph> Paragraphs =>
            new DocumentObjectCollection<Paragraph>(() => m_body.Elements<W.Paragraph>(), Append, e => new Paragraph((W.Paragraph)e));

        /// <summary>Adds at the end of the body, before its section properties.</summary>
        private void Append(OpenXmlElement element)
        {
            var properties = m_body.GetFirstChild<W.SectionProperties>();
            if (properties != null)
                properties.InsertBeforeSelf(element);
            else
                m_body.AppendChild(element);
        }
    }

    public class Table : DocumentObject, ITable
    {
        internal Table(W.Table table) : base(table)
        {
        }

        public override DocumentObjectType DocumentObjectType => DocumentObjectType.Table;

        public Table Clone() => new Table((W.Table)Element.CloneNode(true));

        public TableRow FirstRow => Rows[0];

        public DocumentObjectCollection<TableRow> Rows =>
            new DocumentObjectCollection<TableRow>(() => Element.Elements<W.TableRow>(), e => Element.AppendChild(e), e => new TableRow((W.TableRow)e));

        /// <summary>The first match in the table's paragraphs, or null.</summary>
        public TextSelection Find(Regex pattern) => Paragraphs().Select(p => p.Find(pattern)).FirstOrDefault(s => s != null);

        public int Replace(string given, string replace, bool caseSensitive, bool wholeWord) =>
            Paragraphs().Sum(p => p.Replace(given, replace, caseSensitive, wholeWord));

        private List<Paragraph> Paragraphs() => Element.Descendants<W.Paragraph>().Select(p => new Paragraph(p)).ToList();
    }

    public class TableRow : DocumentObject
    {
        internal TableRow(W.TableRow row) : base(row)
        {
        }

        public override DocumentObjectType DocumentObjectType => DocumentObjectType.TableRow;

        public DocumentObjectCollection<TableCell> Cells =>
            new DocumentObjectCollection<TableCell>(() => Element.Elements<W.TableCell>(), e => Element.AppendChild(e), e => new TableCell((W.TableCell)e));

        public TableRow Clone() => new TableRow((W.TableRow)Element.CloneNode(true));
    }

    public class TableCell : DocumentObject
    {
        internal TableCell(W.TableCell cell) : base(cell)
        {
        }

        public override DocumentObjectType DocumentObjectType => DocumentObjectType.TableCell;

        public DocumentObjectCollection<Paragraph> Paragraphs =>
            new DocumentObjectCollection<Paragraph>(() => Element.Elements<W.Paragraph>(), e => Element.AppendChild(e), e => new Paragraph((W.Paragraph)e));
    }
}

namespace Spire.Doc.Interface
{
    public interface ITable
    {
    }
}

namespace Spire.Doc.Documents
{
    /// <summary>
    /// Only six kinds exist here; Spire.Doc's DocumentObjectType has many more, such as Section,
    /// Body and Field.
    /// </summary>
    public enum DocumentObjectType { Paragraph, TextRange, Picture, Table, TableRow, TableCell }

    public class Paragraph : DocumentObject
    {
        internal Paragraph(W.Paragraph paragraph) : base(paragraph)
        {
        }

        public override DocumentObjectType DocumentObjectType => DocumentObjectType.Paragraph;

        /// <summary>The paragraph's text; set, it becomes one plain run in place of all the runs.</summary>
        public string Text
        {
            get => string.Concat(Texts().Select(t => t.Text));
            set
            {
                foreach (OpenXmlElement child in Element.ChildElements.Where(c => !(c is W.ParagraphProperties)).ToList())
                    child.Remove();
                Element.AppendChild(new W.Run(new W.Text(value) { Space = SpaceProcessingModeValues.Preserve }));
            }
        }

        /// <summary>
        /// Only the paragraph's direct runs are listed: a run holding a drawing is given as a
        /// DocPicture and any other run as a TextRange. Runs nested in other elements such as
        /// hyperlinks, and bookmarks, do not appear, though Spire.Doc's ChildObjects lists such
        /// items as objects of their own.
        /// </summary>
        public DocumentObjectCollection<DocumentObject> ChildObjects =>
            new DocumentObjectCollection<DocumentObject>(() => Element.Elements<W.Run>(), e => Element.AppendChild(e),
                e => e.Descendants<W.Drawing>().Any() ? new DocPicture((W.Run)e) : (DocumentObject)new TextRange((W.Run)e));

        public TextSelection Find(string given, bool caseSensitive, bool wholeWord) =>
            Matches(Pattern(given, caseSensitive), wholeWord).Select(m => new TextSelection(this, m.Index, m.Length)).FirstOrDefault();

        internal TextSelection Find(Regex pattern) =>
            Matches(pattern, false).Select(m => new TextSelection(this, m.Index, m.Length)).FirstOrDefault();

        /// <summary>Replaces each match with the text as given; each keeps the formatting of its first run.</summary>
        public int Replace(Regex pattern, string replace) => ReplaceAll(Matches(pattern, false), replace);

        public int Replace(string given, string replace, bool caseSensitive, bool wholeWord) =>
            ReplaceAll(Matches(Pattern(given, caseSensitive), wholeWord), replace);

        private static Regex Pattern(string given, bool caseSensitive) =>
            new Regex(Regex.Escape(given), caseSensitive ? RegexOptions.None : RegexOptions.IgnoreCase);

        /// <summary>Non-empty matches; a whole word has no letter, digit or '_' on either side.</summary>
        private List<Match> Matches(Regex pattern, bool wholeWord)
        {
            string text = Text;
            return pattern.Matches(text).Cast<Match>()
                .Where(m => m.Length > 0 && (!wholeWord || IsBoundary(text, m.Index - 1) && IsBoundary(text, m.Index + m.Length)))
                .ToList();
        }

        private static bool IsBoundary(string text, int index) =>
            index < 0 || index >= text.Length || !char.IsLetterOrDigit(text[index]) && text[index] != '_';

        private int ReplaceAll(List<Match> matches, string replace)
        {
            // From the last, so that the offsets of the others stay.
            for (int i = matches.Count - 1; i >= 0; i--)
            {
                W.Text text = Isolate(matches[i].Index, matches[i].Length).GetFirstChild<W.Text>();
                text.Text = replace;
                text.Space = SpaceProcessingModeValues.Preserve;
            }
            return matches.Count;
        }

        private IEnumerable<W.Text> Texts() => Element.Descendants<W.Text>().Where(t => t.Parent is W.Run);

        /// <summary>
        /// Makes the text from start, of the given length, one run of its own: split from the runs
        /// around it, and joined into its first run where it spans several.
        /// </summary>
        internal W.Run Isolate(int start, int length)
        {
            SplitAt(start + length);
            SplitAt(start);
            W.Text first = null;
            int offset = 0;
            foreach (W.Text text in Texts().ToList())
            {
                int end = offset + text.Text.Length;
                if (offset >= start && end <= start + length && text.Text.Length > 0)
                {
                    if (first == null)
                    {
                        first = text;
                    }
                    else
                    {
                        first.Text += text.Text;
                        OpenXmlElement run = text.Parent;
                        text.Remove();
                        if (!run.ChildElements.Any(c => !(c is W.RunProperties)))
                            run.Remove();
                    }
                }
                offset = end;
            }
            first.Space = SpaceProcessingModeValues.Preserve;
            return (W.Run)first.Parent;
        }

        /// <summary>Splits the run whose text holds the position inside it into two runs.</summary>
        private void SplitAt(int position)
        {
            int offset = 0;
            foreach (W.Text text in Texts().ToList())
            {
                int length = text.Text.Length;
                if (position > offset && position < offset + length)
                {
                    var run = (W.Run)text.Parent;
                    var tail = (W.Run)run.CloneNode(true);
                    List<OpenXmlElement> children = run.ChildElements.ToList();
                    List<OpenXmlElement> tailChildren = tail.ChildElements.ToList();
                    int index = children.IndexOf(text);
                    // The run keeps what comes up to this text, the tail what comes from it on.
                    for (int c = 0; c < children.Count; c++)
                    {
                        if (children[c] is W.RunProperties)
                            continue;
                        if (c > index)
                            children[c].Remove();
                        else if (c < index)
                            tailChildren[c].Remove();
                    }
                    var tailText = (W.Text)tailChildren[index];
                    tailText.Text = text.Text.Substring(position - offset);
                    tailText.Space = SpaceProcessingModeValues.Preserve;
                    text.Text = text.Text.Substring(0, position - offset);
                    text.Space = SpaceProcessingModeValues.Preserve;
                    run.InsertAfterSelf(tail);
                    return;
                }
                offset += length;
            }
        }
    }

    /// <summary>A found text: its paragraph, start and length.</summary>
    public class TextSelection
    {
        private readonly Paragraph m_paragraph;
        private readonly int m_start;
        private readonly int m_length;

        internal TextSelection(Paragraph paragraph, int start, int length)
        {
            m_paragraph = paragraph;
            m_start = start;
            m_length = length;
        }

        public TextRange GetAsOneRange() => new TextRange(m_paragraph.Isolate(m_start, m_length));
    }
}

namespace Spire.Doc.Fields
{
    public class TextRange : DocumentObject
    {
        internal TextRange(W.Run run) : base(run)
        {
        }

        public override DocumentObjectType DocumentObjectType => DocumentObjectType.TextRange;

        public CharacterFormat CharacterFormat => new CharacterFormat((W.Run)Element);
    }

    /// <summary>A picture in a run; its size is in points.</summary>
    public class DocPicture : DocumentObject
    {
        private const float EmuPerPoint = 12700f;

        internal DocPicture(W.Run run) : base(run)
        {
        }

        public override DocumentObjectType DocumentObjectType => DocumentObjectType.Picture;

        private DW.Extent Extent => Element.Descendants<DW.Extent>().First();

        public float Width
        {
            get => Extent.Cx.Value / EmuPerPoint;
            set => SetSize(value, Height);
        }

        public float Height
        {
            get => Extent.Cy.Value / EmuPerPoint;
            set => SetSize(Width, value);
        }

        private void SetSize(float width, float height)
        {
            long cx = (long)Math.Round(width * EmuPerPoint);
            long cy = (long)Math.Round(height * EmuPerPoint);
            Extent.Cx = cx;
            Extent.Cy = cy;
            foreach (A.Extents extents in Element.Descendants<A.Extents>())
            {
                extents.Cx = cx;
                extents.Cy = cy;
            }
        }

        /// <summary>Shows the image (kept as PNG) in the picture's place, at its own size (at 96 dpi when it has none).</summary>
        public void LoadImage(Image image)
        {
            MainDocumentPart main = Element.Ancestors<W.Document>().First().MainDocumentPart;
            ImagePart part = main.AddImagePart(ImagePartType.Png);
            using (var png = new MemoryStream())
            {
                image.Save(png, ImageFormat.Png);
                png.Position = 0;
                part.FeedData(png);
            }
            Element.Descendants<A.Blip>().First().Embed = main.GetIdOfPart(part);
            SetSize(image.Width * 72f / Dpi(image.HorizontalResolution), image.Height * 72f / Dpi(image.VerticalResolution));
        }

        private static float Dpi(float resolution) => resolution > 0 ? resolution : 96f;
    }
}

namespace Spire.Doc.Formatting
{
    /// <summary>The formatting of one run.</summary>
    public class CharacterFormat
    {
        private readonly W.Run m_run;

        internal CharacterFormat(W.Run run)
        {
            m_run = run;
        }

        /// <summary>All of the run's formatting (a copy of its run properties; null for none).</summary>
        public W.RunProperties RunProperties
        {
            // Formatting can only be reached here as a whole copy of the run's Open XML
            // properties, whereas Spire.Doc's CharacterFormat has separate properties such as
            // Bold, FontSize and TextColor.
            get => (W.RunProperties)m_run.RunProperties?.CloneNode(true);
            set
            {
                m_run.RunProperties?.Remove();
                if (value != null)
                    m_run.PrependChild((W.RunProperties)value.CloneNode(true));
            }
        }
    }
}

namespace Spire.Pdf
{
    public enum PdfConformanceLevel { None, Pdf_A1B }
}
