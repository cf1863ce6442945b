// Stand-in for the Spire.Doc document library (not served) behind FindIT's PDF report: the members
// that 015's Templating calls. For now compile-only, so that ConstraintService builds: every member
// throws NotImplementedException until issue F15b writes the report.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text.RegularExpressions;
using Spire.Doc.Documents;
using Spire.Doc.Fields;
using Spire.Doc.Formatting;
using Spire.Doc.Interface;

namespace Spire.Doc
{
    public enum FileFormat { Docx, PDF }

    public class ToPdfParameterList
    {
        public Spire.Pdf.PdfConformanceLevel PdfConformanceLevel { get; set; }
    }

    public class DocumentObject
    {
        public virtual DocumentObjectType DocumentObjectType => throw new NotImplementedException();
    }

    public class Document : IDisposable
    {
        public Document() => throw new NotImplementedException();
        public Document(Stream stream, FileFormat format) => throw new NotImplementedException();
        public List<Section> Sections => throw new NotImplementedException();
        public void LoadFromFile(string path) => throw new NotImplementedException();
        public void LoadFromStream(Stream stream, FileFormat format) => throw new NotImplementedException();
        public Document Clone() => throw new NotImplementedException();
        public void SaveToStream(Stream stream, FileFormat format) => throw new NotImplementedException();
        public void SaveToStream(Stream stream, ToPdfParameterList parameters) => throw new NotImplementedException();
        public int Replace(string given, string replace, bool caseSensitive, bool wholeWord) => throw new NotImplementedException();
        public void Dispose() => throw new NotImplementedException();
    }

    public class Section
    {
        public List<ITable> Tables => throw new NotImplementedException();
        public List<Paragraph> Paragraphs => throw new NotImplementedException();
    }

    public class Table : ITable
    {
        public Table Clone() => throw new NotImplementedException();
        public TableRow FirstRow => throw new NotImplementedException();
        public List<TableRow> Rows => throw new NotImplementedException();
        public TextSelection Find(Regex pattern) => throw new NotImplementedException();
        public int Replace(string given, string replace, bool caseSensitive, bool wholeWord) => throw new NotImplementedException();
    }

    public class TableRow
    {
        public List<TableCell> Cells => throw new NotImplementedException();
        public TableRow Clone() => throw new NotImplementedException();
    }

    public class TableCell
    {
        public List<Paragraph> Paragraphs => throw new NotImplementedException();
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
    public enum DocumentObjectType { Paragraph, TextRange, Picture, Table }

    public class Paragraph : DocumentObject
    {
        public string Text { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public List<DocumentObject> ChildObjects => throw new NotImplementedException();
        public TextSelection Find(string given, bool caseSensitive, bool wholeWord) => throw new NotImplementedException();
        public int Replace(Regex pattern, string replace) => throw new NotImplementedException();
        public int Replace(string given, string replace, bool caseSensitive, bool wholeWord) => throw new NotImplementedException();
    }

    public class TextSelection
    {
        public TextRange GetAsOneRange() => throw new NotImplementedException();
    }
}

namespace Spire.Doc.Fields
{
    public class TextRange : DocumentObject
    {
        public CharacterFormat CharacterFormat => throw new NotImplementedException();
    }

    public class DocPicture : DocumentObject
    {
        public float Width { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public float Height { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public void LoadImage(Image image) => throw new NotImplementedException();
    }
}

namespace Spire.Doc.Formatting
{
    public class CharacterFormat
    {
    }
}

namespace Spire.Pdf
{
    public enum PdfConformanceLevel { None, Pdf_A1B }
}
