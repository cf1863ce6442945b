// Stand-in for Excel's Worksheet automation object (Microsoft.Office.Interop.Excel): the members 011 and
// 021 call, over a ClosedXML sheet. Late-bound calls such as sheet.Range("G17") and sheet.Cells(r, c)
// reach the same ranges as sheet.Range["G17"] and sheet.Cells[r, c].
using System;
using System.Dynamic;
using ClosedXML.Excel;

namespace Microsoft.Office.Interop.Excel
{
    public interface _Worksheet
    {
        Range get_Range(object Cell1, object Cell2 = null);

        void Delete();
    }

    public class Worksheet : DynamicObject, _Worksheet
    {
        private readonly global::Microsoft.Office.Interop.Excel.ChartObjects charts = new global::Microsoft.Office.Interop.Excel.ChartObjects();
        private readonly string codeName;

        internal Worksheet(Workbook book, IXLWorksheet sheet, string codeName)
        {
            Book = book;
            this.codeName = codeName;
            XL = sheet;
        }

        internal IXLWorksheet XL { get; }

        internal Workbook Book { get; }

        public string Name
        {
            get => XL.Name;
            set => XL.Name = value;
        }

        /// <summary>The VBA code name stored in the file; empty for a sheet that has none.</summary>
        public string CodeName => codeName ?? string.Empty;

        /// <summary>All cells of the sheet; indexed by (row, column) or by an address.</summary>
        public Range Cells => new Range(this, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber, RangeKind.Cells);

        /// <summary>Indexed by an address ("A1", "A1:C3") or by two corner cells or addresses.</summary>
        public Range Range => Cells;

        public Range Columns => new Range(this, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber, RangeKind.Columns);

        /// <summary>From the first to the last cell with content; A1 on an empty sheet.</summary>
        public Range UsedRange
        {
            get
            {
                IXLRange used = XL.RangeUsed();
                if (used == null)
                    return new Range(this, 1, 1, 1, 1, RangeKind.Cells);
                IXLRangeAddress address = used.RangeAddress;
                return new Range(this, address.FirstAddress.RowNumber, address.FirstAddress.ColumnNumber,
                    address.LastAddress.RowNumber, address.LastAddress.ColumnNumber, RangeKind.Cells);
            }
        }

        public Range get_Range(object Cell1, object Cell2 = null)
        {
            return Cells.Span(Cell1, Cell2);
        }

        /// <summary>The sheet's embedded charts, or one of them by 1-based index.</summary>
        public dynamic ChartObjects(object Index = null)
        {
            return Application.Given(Index) ? (object)charts.Item(Convert.ToInt32(Index)) : charts;
        }

        /// <summary>Removes the sheet (the next one becomes active); a workbook keeps at least one sheet, as in Excel.</summary>
        public void Delete()
        {
            if (Book.XL.Worksheets.Count == 1)
                throw new InvalidOperationException("A workbook must contain at least one worksheet.");
            if (Book.ActiveSheet == this)
                Book.ActiveSheet = Book.Wrap(Book.XL.Worksheet(XL.Position < Book.XL.Worksheets.Count ? XL.Position + 1 : XL.Position - 1));
            Book.Forget(XL);
            XL.Delete();
        }

        public void Activate()
        {
            Book.ActiveSheet = this;
        }

        public override bool TryInvokeMember(InvokeMemberBinder binder, object[] args, out object result)
        {
            object second = args.Length > 1 ? args[1] : null;
            switch (binder.Name)
            {
                case "Range":
                    result = get_Range(args[0], second);
                    return true;
                case "Cells":
                    result = Cells.At(args[0], second);
                    return true;
                default:
                    result = null;
                    return false;
            }
        }
    }
}
