// Stand-in for Excel's Range automation object and its Font, Interior, Borders and Comment
// (Microsoft.Office.Interop.Excel), over ClosedXML cells. A value written as text is taken as Excel
// takes typed text: "=..." is a formula, and numbers, TRUE/FALSE, times and dates become values.
// Reading Value gives null, double, string, bool or DateTime, and an Excel error code for an error;
// formulas are calculated by ClosedXML when read.
using System;
using System.Globalization;
using System.Text.RegularExpressions;
using ClosedXML.Excel;

namespace Microsoft.Office.Interop.Excel
{
    internal enum RangeKind { Cells, Columns, Rows }

    public class Range
    {
        private static readonly Regex TimeText = new Regex(@"^\s*(\d+):([0-5]?\d)(?::([0-5]?\d(?:\.\d+)?))?\s*$");
        private static readonly int[] ErrorCodes = { 2000, 2007, 2015, 2023, 2029, 2036, 2042 };

        private readonly Worksheet sheet;
        private readonly int row1, column1, row2, column2;
        private readonly RangeKind kind;

        internal Range(Worksheet sheet, int row1, int column1, int row2, int column2, RangeKind kind)
        {
            this.sheet = sheet;
            this.row1 = row1;
            this.column1 = column1;
            this.row2 = row2;
            this.column2 = column2;
            this.kind = kind;
        }

        private static CultureInfo Culture => CultureInfo.CurrentCulture;

        internal IXLRange XL => sheet.XL.Range(row1, column1, row2, column2);

        private IXLCell First => sheet.XL.Cell(row1, column1);

        /// <summary>
        /// A cell by (row, column) counted from this range's top-left, a cell by position across the rows,
        /// a column or row of a Columns or Rows range, or a range by address or by two corners.
        /// Assigning to it sets the Value.
        /// </summary>
        public dynamic this[object RowIndex, object ColumnIndex = null]
        {
            get => At(RowIndex, ColumnIndex);
            set => At(RowIndex, ColumnIndex).Value = value;
        }

        internal Range At(object index, object columnIndex)
        {
            if (index is string || index is Range)
                return Span(index, columnIndex);
            int offset = Convert.ToInt32(index) - 1;
            if (kind == RangeKind.Columns)
                return new Range(sheet, row1, column1 + offset, row2, column1 + offset, RangeKind.Columns);
            if (kind == RangeKind.Rows)
                return new Range(sheet, row1 + offset, column1, row1 + offset, column2, RangeKind.Rows);
            if (!Application.Given(columnIndex))
            {
                int width = column2 - column1 + 1;
                return Cell(row1 + offset / width, column1 + offset % width);
            }
            return Cell(row1 + offset, column1 + Convert.ToInt32(columnIndex) - 1);
        }

        /// <summary>The range at an address or given as a range, or the smallest range holding both corners.</summary>
        internal Range Span(object first, object second)
        {
            Range a = first as Range ?? Address(Convert.ToString(first));
            if (!Application.Given(second))
                return a;
            Range b = second as Range ?? Address(Convert.ToString(second));
            return new Range(sheet, Math.Min(a.row1, b.row1), Math.Min(a.column1, b.column1),
                Math.Max(a.row2, b.row2), Math.Max(a.column2, b.column2), kind);
        }

        private Range Address(string address)
        {
            IXLRangeAddress found = sheet.XL.Range(address).RangeAddress;
            return new Range(sheet, found.FirstAddress.RowNumber, found.FirstAddress.ColumnNumber,
                found.LastAddress.RowNumber, found.LastAddress.ColumnNumber, kind);
        }

        private Range Cell(int row, int column)
        {
            return new Range(sheet, row, column, row, column, RangeKind.Cells);
        }

        public int Count => kind == RangeKind.Columns ? column2 - column1 + 1
            : kind == RangeKind.Rows ? row2 - row1 + 1
            : (row2 - row1 + 1) * (column2 - column1 + 1);

        public Range Columns => new Range(sheet, row1, column1, row2, column2, RangeKind.Columns);

        public Range Rows => new Range(sheet, row1, column1, row2, column2, RangeKind.Rows);

        public Range EntireColumn => new Range(sheet, 1, column1, XLHelper.MaxRowNumber, column2, RangeKind.Columns);

        /// <summary>The top-left cell's value; setting it sets every cell of the range.</summary>
        public dynamic Value
        {
            get => ToObject(First.Value);
            set
            {
                object entry = value is Range other ? other.Value : value;
                for (int row = row1; row <= row2; row++)
                    for (int column = column1; column <= column2; column++)
                        Enter(sheet.XL.Cell(row, column), entry);
            }
        }

        public dynamic get_Value(object RangeValueDataType = null)
        {
            return Value;
        }

        public void set_Value(object RangeValueDataType, object value)
        {
            Value = value;
        }

        /// <summary>The top-left cell's formula ("=..."), or its value as text; setting it enters the text.</summary>
        public dynamic Formula
        {
            get => First.HasFormula ? "=" + First.FormulaA1 : Convert.ToString((object)Value, Culture) ?? string.Empty;
            set => Value = value;
        }

        /// <summary>The top-left cell's value as shown with its number format.</summary>
        public dynamic Text => First.GetFormattedString(Culture);

        public dynamic NumberFormat
        {
            set => XL.Style.NumberFormat.Format = Convert.ToString((object)value);
        }

        public dynamic HorizontalAlignment
        {
            set
            {
                switch ((XlHAlign)Convert.ToInt32((object)value))
                {
                    case XlHAlign.xlHAlignCenter: XL.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center; break;
                    case XlHAlign.xlHAlignLeft: XL.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Left; break;
                    case XlHAlign.xlHAlignRight: XL.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Right; break;
                    default: XL.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.General; break;
                }
            }
        }

        /// <summary>xlUpward turns the text to 90 degrees; a number is taken as degrees.</summary>
        public dynamic Orientation
        {
            set
            {
                int degrees = Convert.ToInt32((object)value);
                XL.Style.Alignment.TextRotation = degrees == (int)XlOrientation.xlUpward ? 90 : degrees < 0 ? 90 - degrees : degrees;
            }
        }

        /// <summary>Applies a style added through Workbook.Styles.Add.</summary>
        public dynamic Style
        {
            set => sheet.Book.Styles.Apply(Convert.ToString((object)value), this);
        }

        public dynamic ColumnWidth
        {
            get => sheet.XL.Column(column1).Width;
            set => sheet.XL.Columns(column1, column2).Width = Convert.ToDouble((object)value);
        }

        public Font Font => new Font(this);

        public Interior Interior => new Interior(this);

        public Borders Borders => new Borders(this);

        public void Merge(object Across = null)
        {
            if (row1 != row2 || column1 != column2)
                XL.Merge();
        }

        public Range Resize(object RowSize = null, object ColumnSize = null)
        {
            return new Range(sheet, row1, column1,
                Application.Given(RowSize) ? row1 + Convert.ToInt32(RowSize) - 1 : row2,
                Application.Given(ColumnSize) ? column1 + Convert.ToInt32(ColumnSize) - 1 : column2, kind);
        }

        /// <summary>Fits the width of the range's columns, up to the last used one, to their contents.</summary>
        public void AutoFit()
        {
            IXLColumn lastUsed = sheet.XL.LastColumnUsed();
            int last = Math.Min(column2, lastUsed == null ? 0 : lastUsed.ColumnNumber());
            if (last >= column1)
                sheet.XL.Columns(column1, last).AdjustToContents();
        }

        public Comment AddComment(object Text = null)
        {
            IXLComment comment = First.CreateComment();
            if (Application.Given(Text))
                comment.AddText(Convert.ToString(Text));
            return new Comment();
        }

        public void BorderAround2(object LineStyle = null, XlBorderWeight Weight = XlBorderWeight.xlThin,
            XlColorIndex ColorIndex = XlColorIndex.xlColorIndexAutomatic, object Color = null, object ThemeColor = null)
        {
            XL.Style.Border.OutsideBorder = Border.ToClosedXml(LineStyle);
        }

        internal IXLRange Edge(XlBordersIndex edge)
        {
            switch (edge)
            {
                case XlBordersIndex.xlEdgeTop: return sheet.XL.Range(row1, column1, row1, column2);
                case XlBordersIndex.xlEdgeBottom: return sheet.XL.Range(row2, column1, row2, column2);
                case XlBordersIndex.xlEdgeLeft: return sheet.XL.Range(row1, column1, row2, column1);
                default: return sheet.XL.Range(row1, column2, row2, column2);
            }
        }

        private static object ToObject(XLCellValue value)
        {
            switch (value.Type)
            {
                case XLDataType.Blank: return null;
                case XLDataType.Boolean: return value.GetBoolean();
                case XLDataType.Number: return value.GetNumber();
                case XLDataType.Text: return value.GetText();
                case XLDataType.DateTime: return value.GetDateTime();
                case XLDataType.TimeSpan: return value.GetTimeSpan().TotalDays;
                default: return unchecked((int)0x800A0000) + ErrorCodes[(int)value.GetError()];
            }
        }

        private static void Enter(IXLCell cell, object value)
        {
            if (value == null)
                cell.Value = Blank.Value;
            else if (value is string text)
                EnterText(cell, text);
            else
                cell.Value = XLCellValue.FromObject(value, Culture);
        }

        private static void EnterText(IXLCell cell, string text)
        {
            Match time = TimeText.Match(text);
            if (text.Length > 1 && text[0] == '=')
                cell.FormulaA1 = text;
            else if (text.Length > 0 && text[0] == '\'')
                cell.Value = text.Substring(1);
            else if (double.TryParse(text, NumberStyles.Float, Culture, out double number) && !double.IsNaN(number) && !double.IsInfinity(number))
                cell.Value = number;
            else if (bool.TryParse(text.Trim(), out bool logical))
                cell.Value = logical;
            else if (time.Success)
            {
                int hours = int.Parse(time.Groups[1].Value, CultureInfo.InvariantCulture);
                double seconds = time.Groups[3].Success ? double.Parse(time.Groups[3].Value, CultureInfo.InvariantCulture) : 0;
                cell.Value = (hours * 3600 + int.Parse(time.Groups[2].Value, CultureInfo.InvariantCulture) * 60 + seconds) / 86400;
                if (IsGeneral(cell))
                    cell.Style.NumberFormat.Format = hours >= 24 ? "[h]:mm:ss" : time.Groups[3].Success ? "h:mm:ss" : "h:mm";
            }
            else if (text.IndexOfAny(new[] { '/', '-', Culture.DateTimeFormat.DateSeparator[0] }) > 0
                && DateTime.TryParse(text, Culture, DateTimeStyles.AllowWhiteSpaces, out DateTime date))
            {
                cell.Value = date;
                if (IsGeneral(cell))
                    cell.Style.NumberFormat.NumberFormatId = date.TimeOfDay == TimeSpan.Zero ? 14 : 22;
            }
            else
                cell.Value = text;
        }

        private static bool IsGeneral(IXLCell cell)
        {
            return cell.Style.NumberFormat.NumberFormatId <= 0 && string.IsNullOrEmpty(cell.Style.NumberFormat.Format);
        }
    }

    /// <summary>The font of a range, or of a shape's text, which keeps the settings it is given.</summary>
    public class Font
    {
        private readonly Range range;

        internal Font(Range range)
        {
            this.range = range;
        }

        internal XLColor KeptColor { get; private set; }

        internal bool? KeptBold { get; private set; }

        internal bool? KeptItalic { get; private set; }

        internal double? KeptSize { get; private set; }

        /// <summary>An OLE colour (red + green * 256 + blue * 65536).</summary>
        public dynamic Color
        {
            set => SetColor(Colours.FromOle((object)value));
        }

        public dynamic ColorIndex
        {
            set => SetColor(Colours.FromIndex((object)value));
        }

        public dynamic Bold
        {
            set
            {
                KeptBold = Convert.ToBoolean((object)value);
                if (range != null)
                    range.XL.Style.Font.Bold = KeptBold.Value;
            }
        }

        public dynamic Italic
        {
            set
            {
                KeptItalic = Convert.ToBoolean((object)value);
                if (range != null)
                    range.XL.Style.Font.Italic = KeptItalic.Value;
            }
        }

        public dynamic Size
        {
            set
            {
                KeptSize = Convert.ToDouble((object)value);
                if (range != null)
                    range.XL.Style.Font.FontSize = KeptSize.Value;
            }
        }

        private void SetColor(XLColor colour)
        {
            KeptColor = colour;
            if (range != null)
                range.XL.Style.Font.FontColor = colour;
        }
    }

    /// <summary>The fill of a range, or of a style.</summary>
    public class Interior
    {
        private readonly Range range;

        internal Interior(Range range)
        {
            this.range = range;
        }

        internal XLColor Fill { get; private set; }

        public dynamic Color
        {
            set => Set(Colours.FromOle((object)value));
        }

        public dynamic ColorIndex
        {
            set => Set(Colours.FromIndex((object)value));
        }

        private void Set(XLColor colour)
        {
            if (range == null)
                Fill = colour;
            else
                range.XL.Style.Fill.BackgroundColor = colour;
        }
    }

    public class Borders
    {
        private readonly Range range;

        internal Borders(Range range)
        {
            this.range = range;
        }

        public Border this[XlBordersIndex Index] => new Border(range, Index);

        /// <summary>Sets every border of every cell of the range.</summary>
        public dynamic LineStyle
        {
            set
            {
                XLBorderStyleValues style = Border.ToClosedXml((object)value);
                range.XL.Style.Border.OutsideBorder = style;
                range.XL.Style.Border.InsideBorder = style;
            }
        }
    }

    public class Border
    {
        private readonly Range range;
        private readonly XlBordersIndex edge;

        internal Border(Range range, XlBordersIndex edge)
        {
            this.range = range;
            this.edge = edge;
        }

        /// <summary>Sets this edge of the range.</summary>
        public dynamic LineStyle
        {
            set
            {
                XLBorderStyleValues style = ToClosedXml((object)value);
                IXLBorder border = range.Edge(edge).Style.Border;
                switch (edge)
                {
                    case XlBordersIndex.xlEdgeTop: border.TopBorder = style; break;
                    case XlBordersIndex.xlEdgeBottom: border.BottomBorder = style; break;
                    case XlBordersIndex.xlEdgeLeft: border.LeftBorder = style; break;
                    default: border.RightBorder = style; break;
                }
            }
        }

        internal static XLBorderStyleValues ToClosedXml(object lineStyle)
        {
            return (XlLineStyle)Convert.ToInt32(lineStyle) == XlLineStyle.xlDouble ? XLBorderStyleValues.Double : XLBorderStyleValues.Thin;
        }
    }

    /// <summary>A cell note added through Range.AddComment; it is saved with the workbook.</summary>
    public class Comment
    {
        internal Comment()
        {
        }
    }

    internal static class Colours
    {
        internal static XLColor FromOle(object value)
        {
            int ole = Convert.ToInt32(value);
            return XLColor.FromArgb(ole & 0xFF, (ole >> 8) & 0xFF, (ole >> 16) & 0xFF);
        }

        /// <summary>Excel's colour index n is entry n + 7 of the workbook palette; a negative index is automatic.</summary>
        internal static XLColor FromIndex(object value)
        {
            int index = Convert.ToInt32(value);
            return index < 0 ? XLColor.NoColor : XLColor.FromIndex(index + 7);
        }
    }
}
