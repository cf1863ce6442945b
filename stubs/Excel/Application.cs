// Stand-in for Excel's automation server (CreateObject("Excel.Application"), Microsoft.Office.Interop.Excel):
// Application, Workbooks, Workbook, Sheets and Styles with the members 011 and 021 call. Workbooks are real
// .xlsx files read and written through ClosedXML; every save writes the .xlsx (Office Open XML) format,
// also when xlExcel5 is asked for, since no served package writes the old binary format.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using ClosedXML.Excel;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;

namespace Microsoft.Office.Interop.Excel
{
    [ProgId("Excel.Application")]
    public class Application
    {
        public Application()
        {
            Workbooks = new Workbooks();
        }

        public Workbooks Workbooks { get; }

        /// <summary>Closes every open workbook without saving.</summary>
        public void Quit()
        {
            foreach (Workbook workbook in Workbooks.OpenBooks.ToArray())
                workbook.Close(false);
        }

        /// <summary>True when an optional automation argument was passed (not null and not Type.Missing).</summary>
        internal static bool Given(object argument)
        {
            return argument != null && !(argument is Missing);
        }
    }

    public class Workbooks
    {
        internal readonly List<Workbook> OpenBooks = new List<Workbook>();

        /// <summary>A new workbook holding one empty sheet, Sheet1, which is active.</summary>
        public Workbook Add(object Template = null)
        {
            XLWorkbook book = new XLWorkbook();
            book.AddWorksheet("Sheet1");
            return Track(new Workbook(this, book, null, null));
        }

        public Workbook Open(string Filename, object UpdateLinks = null, object ReadOnly = null, object Format = null,
            object Password = null, object WriteResPassword = null, object IgnoreReadOnlyRecommended = null,
            object Origin = null, object Delimiter = null, object Editable = null, object Notify = null,
            object Converter = null, object AddToMru = null, object Local = null, object CorruptLoad = null)
        {
            byte[] content = File.ReadAllBytes(Filename);
            XLWorkbook book = new XLWorkbook(new MemoryStream(content));
            return Track(new Workbook(this, book, Path.GetFullPath(Filename), ReadCodeNames(content)));
        }

        private Workbook Track(Workbook workbook)
        {
            OpenBooks.Add(workbook);
            return workbook;
        }

        /// <summary>The VBA code name of each sheet (sheetPr codeName), by sheet name.</summary>
        private static Dictionary<string, string> ReadCodeNames(byte[] content)
        {
            Dictionary<string, string> codeNames = new Dictionary<string, string>();
            using (SpreadsheetDocument document = SpreadsheetDocument.Open(new MemoryStream(content), false))
            {
                foreach (Sheet sheet in document.WorkbookPart.Workbook.Sheets.Elements<Sheet>())
                {
                    if (!(document.WorkbookPart.GetPartById(sheet.Id) is WorksheetPart part))
                        continue;
                    using (OpenXmlReader reader = OpenXmlReader.Create(part))
                    {
                        while (reader.Read() && reader.ElementType != typeof(SheetData))
                        {
                            if (reader.ElementType == typeof(SheetProperties) && reader.IsStartElement)
                            {
                                codeNames[sheet.Name] = reader.Attributes.FirstOrDefault(a => a.LocalName == "codeName").Value;
                                break;
                            }
                        }
                    }
                }
            }
            return codeNames;
        }
    }

    public interface _Workbook
    {
        void SaveAs(object Filename, object FileFormat = null, object Password = null, object WriteResPassword = null,
            object ReadOnlyRecommended = null, object CreateBackup = null,
            XlSaveAsAccessMode AccessMode = XlSaveAsAccessMode.xlNoChange, object ConflictResolution = null,
            object AddToMru = null, object TextCodepage = null, object TextVisualLayout = null, object Local = null);

        void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null);
    }

    public class Workbook : _Workbook
    {
        private readonly Workbooks owner;
        private readonly Dictionary<string, string> codeNames;
        private readonly Dictionary<IXLWorksheet, Worksheet> sheets = new Dictionary<IXLWorksheet, Worksheet>();
        private string path;

        internal Workbook(Workbooks owner, XLWorkbook book, string path, Dictionary<string, string> codeNames)
        {
            this.owner = owner;
            this.path = path;
            this.codeNames = codeNames;
            XL = book;
            IXLWorksheet active = book.Worksheets.FirstOrDefault(s => s.TabActive) ?? book.Worksheet(1);
            ActiveSheet = Wrap(active);
            Worksheets = new Sheets(this);
            Styles = new Styles();
        }

        internal XLWorkbook XL { get; }

        internal Worksheet ActiveSheet { get; set; }

        public Sheets Worksheets { get; }

        public Sheets Sheets => Worksheets;

        public Styles Styles { get; }

        internal Worksheet Wrap(IXLWorksheet sheet)
        {
            if (!sheets.TryGetValue(sheet, out Worksheet wrapper))
            {
                string codeName = null;
                codeNames?.TryGetValue(sheet.Name, out codeName);
                wrapper = new Worksheet(this, sheet, codeName);
                sheets[sheet] = wrapper;
            }
            return wrapper;
        }

        internal void Forget(IXLWorksheet sheet)
        {
            sheets.Remove(sheet);
        }

        public void SaveAs(object Filename, object FileFormat = null, object Password = null, object WriteResPassword = null,
            object ReadOnlyRecommended = null, object CreateBackup = null,
            XlSaveAsAccessMode AccessMode = XlSaveAsAccessMode.xlNoChange, object ConflictResolution = null,
            object AddToMru = null, object TextCodepage = null, object TextVisualLayout = null, object Local = null)
        {
            path = Path.GetFullPath(Convert.ToString(Filename));
            foreach (IXLWorksheet sheet in XL.Worksheets)
                sheet.SetTabActive(false).SetTabSelected(false);
            ActiveSheet.XL.SetTabActive().SetTabSelected();
            // Saved through memory: under Mono the package writer closes a FileStream before ClosedXML is done with it.
            MemoryStream content = new MemoryStream();
            XL.SaveAs(content);
            File.WriteAllBytes(path, content.ToArray());
        }

        /// <summary>Saves first only when SaveChanges is true (to Filename when given), then discards the workbook.</summary>
        public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null)
        {
            if (Application.Given(SaveChanges) && Convert.ToBoolean(SaveChanges))
            {
                object target = Application.Given(Filename) ? Filename : path;
                if (target == null)
                    throw new InvalidOperationException("The workbook has never been saved: give a file name to save it.");
                SaveAs(target);
            }
            owner.OpenBooks.Remove(this);
            XL.Dispose();
        }
    }

    public class Sheets
    {
        private readonly Workbook book;

        internal Sheets(Workbook book)
        {
            this.book = book;
        }

        public int Count => book.XL.Worksheets.Count;

        /// <summary>A sheet by 1-based position or by name.</summary>
        public dynamic this[object Index]
        {
            get
            {
                IXLWorksheet sheet = Index is string name ? book.XL.Worksheet(name) : book.XL.Worksheet(Convert.ToInt32(Index));
                return book.Wrap(sheet);
            }
        }

        /// <summary>
        /// Adds a sheet before Before, after After, or else before the active sheet. The new sheet is named
        /// SheetN with the first free N, and becomes the active sheet.
        /// </summary>
        public dynamic Add(object Before = null, object After = null, object Count = null, object Type = null)
        {
            int position = Application.Given(Before) ? ((Worksheet)Before).XL.Position
                : Application.Given(After) ? ((Worksheet)After).XL.Position + 1
                : book.ActiveSheet.XL.Position;
            int number = this.Count + 1;
            while (book.XL.Worksheets.Contains("Sheet" + number))
                number++;
            Worksheet sheet = book.Wrap(book.XL.AddWorksheet("Sheet" + number, position));
            book.ActiveSheet = sheet;
            return sheet;
        }
    }

    public class Styles
    {
        private readonly Dictionary<string, Style> styles = new Dictionary<string, Style>(StringComparer.OrdinalIgnoreCase);

        public Style Add(string Name, object BasedOn = null)
        {
            if (styles.ContainsKey(Name))
                throw new ArgumentException("A style named '" + Name + "' already exists.", nameof(Name));
            Style style = new Style(Name);
            styles[Name] = style;
            return style;
        }

        /// <summary>
        /// Gives the range the formatting of the named style. Only styles added through Add carry
        /// formatting here; Excel's built-in styles (such as "Input") leave the range unchanged.
        /// </summary>
        internal void Apply(string name, Range range)
        {
            if (styles.TryGetValue(name, out Style style) && style.Interior.Fill != null)
                range.XL.Style.Fill.BackgroundColor = style.Interior.Fill;
        }
    }

    public class Style
    {
        internal Style(string name)
        {
            Name = name;
            Interior = new Interior(null);
        }

        public string Name { get; }

        public Interior Interior { get; }
    }
}
