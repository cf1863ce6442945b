// Stand-in for Excel's automation enums (Microsoft.Office.Interop.Excel): only the members that
// 011 and 021 name, with Excel's documented values, so settings and colour indexes keep their meaning.
namespace Microsoft.Office.Interop.Excel
{
    public enum Constants { xlCenter = -4108 }

    public enum XlHAlign { xlHAlignGeneral = 1, xlHAlignCenter = -4108, xlHAlignLeft = -4131, xlHAlignRight = -4152 }

    public enum XlVAlign { xlVAlignCenter = -4108, xlVAlignTop = -4160 }

    public enum XlOrientation { xlUpward = -4171 }

    public enum XlLineStyle { xlContinuous = 1, xlDouble = -4119 }

    public enum XlBordersIndex { xlEdgeLeft = 7, xlEdgeTop = 8, xlEdgeBottom = 9, xlEdgeRight = 10 }

    public enum XlBorderWeight { xlThin = 2 }

    public enum XlColorIndex { xlColorIndexAutomatic = -4105 }

    public enum XlFileFormat { xlExcel5 = 39, xlOpenXMLWorkbook = 51 }

    public enum XlSaveAsAccessMode { xlNoChange = 1 }

    public enum XlAxisGroup { xlPrimary = 1 }

    public enum XlAxisType { xlCategory = 1, xlValue = 2 }

    public enum XlTickLabelOrientation { xlTickLabelOrientationUpward = -4171 }

    public enum XlRowCol { xlColumns = 2 }

    public enum XlDataLabelsType { xlDataLabelsShowNone = -4142, xlDataLabelsShowValue = 2 }

    public enum XlChartType { xlLine = 4, xlColumnClustered = 51 }

    public enum XlLegendPosition { xlLegendPositionRight = -4152 }
}

namespace Microsoft.Office.Core
{
    // Stand-in for the Office shape enums (Microsoft.Office.Core) that 021's utilisation chart uses.
    public enum MsoAutoShapeType { msoShapeRectangle = 1 }

    public enum MsoLineDashStyle { msoLineSolid = 1, msoLineRoundDot = 3, msoLineSysDash = 10 }

    public enum MsoTextOrientation { msoTextOrientationHorizontal = 1 }
}
