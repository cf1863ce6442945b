// Stand-in for the Xceed DocX library (Xceed.Words.NET and Xceed.Document.NET; not served) that the
// older report path of 015's ConstraintTemplate calls. For now compile-only, so that
// ConstraintService builds: every member throws NotImplementedException until issue F15b.
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;

namespace Xceed.Document.NET
{
    public class Document : IDisposable
    {
        public List<Paragraph> Paragraphs => throw new NotImplementedException();
        public List<Table> Tables => throw new NotImplementedException();
        public void ReplaceText(string searchValue, string newValue) => throw new NotImplementedException();
        public Table AddTable(int rowCount, int columnCount) => throw new NotImplementedException();
        public Paragraph InsertParagraph(string text) => throw new NotImplementedException();
        public void SaveAs(Stream stream) => throw new NotImplementedException();
        public void Dispose() => throw new NotImplementedException();
    }

    public class Table
    {
        public XElement Xml { get => throw new NotImplementedException(); set => throw new NotImplementedException(); }
        public List<Row> Rows => throw new NotImplementedException();
        public List<Paragraph> Paragraphs => throw new NotImplementedException();
        public Row InsertRow(Row row) => throw new NotImplementedException();
        public void InsertPageBreakBeforeSelf() => throw new NotImplementedException();
    }

    public class Row
    {
        public void ReplaceText(string searchValue, string newValue) => throw new NotImplementedException();
        public void Remove() => throw new NotImplementedException();
    }

    public class Paragraph
    {
        public string Text => throw new NotImplementedException();
        public void ReplaceText(string searchValue, string newValue) => throw new NotImplementedException();
        public Table InsertTableAfterSelf(Table table) => throw new NotImplementedException();
        public Paragraph InsertParagraphAfterSelf(string text) => throw new NotImplementedException();
    }
}

namespace Xceed.Words.NET
{
    public class DocX : Xceed.Document.NET.Document
    {
        public static DocX Load(string filename) => throw new NotImplementedException();
        public DocX Copy() => throw new NotImplementedException();
    }
}
