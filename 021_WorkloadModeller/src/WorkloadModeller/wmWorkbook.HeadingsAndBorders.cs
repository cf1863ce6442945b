/*
 * Writes a worksheet's heading row as a row of column blocks, then draws a border around each
 * block over a span of rows, and can reset a member of some columns to 20. There is one block per
 * period plus a leading block 0. Block 0 starts at firstColumn and is firstBlockWidth columns
 * wide. Block p (p ≥ 1) starts at firstColumn + firstBlockWidth + (p − 1) × blockWidth.
 * WriteHeadingRow and DrawRowBorders both repeat that formula, so each border encloses the cells
 * written for its block. Cell and column members are set through dynamic call sites held in static
 * cache fields; each site is created on first use and then reused by every later call.
 */
using Microsoft.CSharp.RuntimeBinder;
using Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Text;

namespace WorkloadModeller
{
  public partial class wmWorkbook
  {
    /// <summary>
    /// Fills one row with block headings and advances the caller's row by one. Cells in
    /// even-numbered ("shaded") blocks also get an extra member assignment.
    /// </summary>
    private void WriteHeadingRow(Worksheet sheet, int periodCount, ref int row, bool showExtraColumn, bool compact)
    {
      // Default (non-compact) layout. As the loop below writes it, block 0 covers columns 4–8 and
      // block 1 covers columns 9–17, or 9–18 when showExtraColumn adds a column.
      int firstColumn = 4;
      int firstBlockWidth = 5;
      int blockWidth = 9;
      if (showExtraColumn)
        ++blockWidth;
      // Compact mode replaces all three values, and blockWidth still gains one column for
      // showExtraColumn in compact mode.
      if (compact)
      {
        firstColumn = 3;
        firstBlockWidth = 3;
        blockWidth = showExtraColumn ? 7 : 6;
      }
      // The header text depends on the mode. It is written once per block and, in period blocks,
      // again after a loaded prefix.
      string header = EmbeddedStringLoader.GetString(942366260);
      if (compact)
        header = EmbeddedStringLoader.GetString(942366272);
      // Columns 1 and 2 are labelled in both modes. Column 3 is labelled only in non-compact mode,
      // because compact block 0 starts at column 3 and would overwrite that label.
      sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942385682);
      sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942278031);
      if (!compact)
        sheet.Cells[row, 3] = EmbeddedStringLoader.GetString(942385702);
      // The loop runs periodCount + 1 times: block 0 plus one block per period. A periodCount of 0
      // writes only block 0.
      for (int period = 0; period <= periodCount; ++period)
      {
        // Blocks 0, 2, 4 and so on are shaded; odd blocks get only the text and any centring
        // assignments.
        bool shaded = period % 2 == 0;
        int column = firstColumn;
        // For example, in non-compact mode with the extra column, period 2 starts at 4 + 5 + 1 ×
        // 10 = 19.
        if (period > 0)
          column = firstColumn + firstBlockWidth + (period - 1) * blockWidth;
        // The extra column appears only in period blocks and comes first in the block. It reuses
        // the label text written to column 1.
        if (showExtraColumn && period > 0)
        {
          sheet.Cells[row, column] = EmbeddedStringLoader.GetString(942385682);
          if (shaded)
          {
            // The call site is created on the first shaded cell of this kind and cached in a
            // static field. It binds a set of the member named by the loaded string, and the value
            // is passed as a constant string.
            if (wmWorkbook.HeadingCallSiteCache.bvb == null)
            {
              wmWorkbook.HeadingCallSiteCache.bvb = CallSite<Func<CallSite, object, string, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942278949), typeof (wmWorkbook), new CSharpArgumentInfo[2]
              {
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
              }));
            }
            // As required for a dynamic call site, the site itself is passed as the first argument
            // to its Target delegate.
            wmWorkbook.HeadingCallSiteCache.bvb.Target(wmWorkbook.HeadingCallSiteCache.bvb, sheet.Cells[row, column], EmbeddedStringLoader.GetString(942306636));
          }
          ++column;
        }
        // This leading cell exists only in non-compact mode. Dropping it is one reason compact
        // blocks are narrower.
        if (!compact)
        {
          sheet.Cells[row, column] = EmbeddedStringLoader.GetString(942385717);
          if (shaded)
          {
            if (wmWorkbook.HeadingCallSiteCache.bvc == null)
            {
              wmWorkbook.HeadingCallSiteCache.bvc = CallSite<Func<CallSite, object, string, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942278949), typeof (wmWorkbook), new CSharpArgumentInfo[2]
              {
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
              }));
            }
            wmWorkbook.HeadingCallSiteCache.bvc.Target(wmWorkbook.HeadingCallSiteCache.bvc, sheet.Cells[row, column], EmbeddedStringLoader.GetString(942306636));
          }
          ++column;
        }
        // The header cell is written in every block in both modes, so it is the first cell of
        // compact block 0.
        sheet.Cells[row, column] = header;
        if (shaded)
        {
          if (wmWorkbook.HeadingCallSiteCache.bvd == null)
          {
            wmWorkbook.HeadingCallSiteCache.bvd = CallSite<Func<CallSite, object, string, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942278949), typeof (wmWorkbook), new CSharpArgumentInfo[2]
            {
              CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
              CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
            }));
          }
          wmWorkbook.HeadingCallSiteCache.bvd.Target(wmWorkbook.HeadingCallSiteCache.bvd, sheet.Cells[row, column], EmbeddedStringLoader.GetString(942306636));
        }
        ++column;
        if (period > 0)
        {
          // Only period blocks carry this second header cell, made of a loaded prefix followed by
          // the header text.
          sheet.Cells[row, column] = EmbeddedStringLoader.GetString(942278053) + header;
          if (shaded)
          {
            if (wmWorkbook.HeadingCallSiteCache.bve == null)
            {
              wmWorkbook.HeadingCallSiteCache.bve = CallSite<Func<CallSite, object, string, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942278949), typeof (wmWorkbook), new CSharpArgumentInfo[2]
              {
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
              }));
            }
            wmWorkbook.HeadingCallSiteCache.bve.Target(wmWorkbook.HeadingCallSiteCache.bve, sheet.Cells[row, column], EmbeddedStringLoader.GetString(942306636));
          }
          ++column;
        }
        // This cell is written in every block and both modes.
        sheet.Cells[row, column] = EmbeddedStringLoader.GetString(942385722);
        if (shaded)
        {
          if (wmWorkbook.HeadingCallSiteCache.bvf == null)
          {
            wmWorkbook.HeadingCallSiteCache.bvf = CallSite<Func<CallSite, object, string, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942278949), typeof (wmWorkbook), new CSharpArgumentInfo[2]
            {
              CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
              CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
            }));
          }
          wmWorkbook.HeadingCallSiteCache.bvf.Target(wmWorkbook.HeadingCallSiteCache.bvf, sheet.Cells[row, column], EmbeddedStringLoader.GetString(942306636));
        }
        ++column;
        if (period > 0)
        {
          // This cell is written in period blocks only, in both modes.
          sheet.Cells[row, column] = EmbeddedStringLoader.GetString(942278056);
          if (shaded)
          {
            if (wmWorkbook.HeadingCallSiteCache.bvg == null)
            {
              wmWorkbook.HeadingCallSiteCache.bvg = CallSite<Func<CallSite, object, string, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942278949), typeof (wmWorkbook), new CSharpArgumentInfo[2]
              {
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
              }));
            }
            wmWorkbook.HeadingCallSiteCache.bvg.Target(wmWorkbook.HeadingCallSiteCache.bvg, sheet.Cells[row, column], EmbeddedStringLoader.GetString(942306636));
          }
          ++column;
        }
        // This cell is written in every block. Unlike the shading assignment, the centring
        // assignment that follows applies whether or not the block is shaded.
        sheet.Cells[row, column] = EmbeddedStringLoader.GetString(942359391);
        if (shaded)
        {
          if (wmWorkbook.HeadingCallSiteCache.bvh == null)
          {
            wmWorkbook.HeadingCallSiteCache.bvh = CallSite<Func<CallSite, object, string, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942278949), typeof (wmWorkbook), new CSharpArgumentInfo[2]
            {
              CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
              CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
            }));
          }
          wmWorkbook.HeadingCallSiteCache.bvh.Target(wmWorkbook.HeadingCallSiteCache.bvh, sheet.Cells[row, column], EmbeddedStringLoader.GetString(942306636));
        }
        if (wmWorkbook.HeadingCallSiteCache.bvi == null)
        {
          // This separate cached site assigns Constants.xlCenter to the member named by this
          // loaded string. It is bound with Constants rather than string as the value type.
          wmWorkbook.HeadingCallSiteCache.bvi = CallSite<Func<CallSite, object, Constants, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942379441), typeof (wmWorkbook), new CSharpArgumentInfo[2]
          {
            CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
            CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
          }));
        }
        wmWorkbook.HeadingCallSiteCache.bvi.Target(wmWorkbook.HeadingCallSiteCache.bvi, sheet.Cells[row, column], Constants.xlCenter);
        ++column;
        // This cell is in period blocks only and is centred in every such block. In compact mode
        // it is the last cell of the block: for period 1 that is column 11 of 6–11.
        if (period > 0)
        {
          sheet.Cells[row, column] = EmbeddedStringLoader.GetString(942277965);
          if (shaded)
          {
            if (wmWorkbook.HeadingCallSiteCache.bvj == null)
            {
              wmWorkbook.HeadingCallSiteCache.bvj = CallSite<Func<CallSite, object, string, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942278949), typeof (wmWorkbook), new CSharpArgumentInfo[2]
              {
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
              }));
            }
            wmWorkbook.HeadingCallSiteCache.bvj.Target(wmWorkbook.HeadingCallSiteCache.bvj, sheet.Cells[row, column], EmbeddedStringLoader.GetString(942306636));
          }
          if (wmWorkbook.HeadingCallSiteCache.bvk == null)
          {
            wmWorkbook.HeadingCallSiteCache.bvk = CallSite<Func<CallSite, object, Constants, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942379441), typeof (wmWorkbook), new CSharpArgumentInfo[2]
            {
              CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
              CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
            }));
          }
          wmWorkbook.HeadingCallSiteCache.bvk.Target(wmWorkbook.HeadingCallSiteCache.bvk, sheet.Cells[row, column], Constants.xlCenter);
          ++column;
        }
        // Compact mode drops this column and the one after it. This leaves compact block 0 with
        // three columns and later compact blocks with six, or seven with the extra column.
        if (!compact)
        {
          // In non-compact mode this cell is last in block 0, at column 8. In period blocks it is
          // followed by one more centred cell, which closes the block: column 17 for period 1
          // without the extra column.
          sheet.Cells[row, column] = EmbeddedStringLoader.GetString(942386122);
          if (shaded)
          {
            if (wmWorkbook.HeadingCallSiteCache.bvl == null)
            {
              wmWorkbook.HeadingCallSiteCache.bvl = CallSite<Func<CallSite, object, string, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942278949), typeof (wmWorkbook), new CSharpArgumentInfo[2]
              {
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
              }));
            }
            wmWorkbook.HeadingCallSiteCache.bvl.Target(wmWorkbook.HeadingCallSiteCache.bvl, sheet.Cells[row, column], EmbeddedStringLoader.GetString(942306636));
          }
          if (wmWorkbook.HeadingCallSiteCache.bvm == null)
          {
            wmWorkbook.HeadingCallSiteCache.bvm = CallSite<Func<CallSite, object, Constants, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942379441), typeof (wmWorkbook), new CSharpArgumentInfo[2]
            {
              CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
              CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
            }));
          }
          wmWorkbook.HeadingCallSiteCache.bvm.Target(wmWorkbook.HeadingCallSiteCache.bvm, sheet.Cells[row, column], Constants.xlCenter);
          ++column;
          if (period > 0)
          {
            sheet.Cells[row, column] = EmbeddedStringLoader.GetString(942277970);
            if (shaded)
            {
              if (wmWorkbook.HeadingCallSiteCache.bvn == null)
              {
                wmWorkbook.HeadingCallSiteCache.bvn = CallSite<Func<CallSite, object, string, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942278949), typeof (wmWorkbook), new CSharpArgumentInfo[2]
                {
                  CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
                  CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
                }));
              }
              wmWorkbook.HeadingCallSiteCache.bvn.Target(wmWorkbook.HeadingCallSiteCache.bvn, sheet.Cells[row, column], EmbeddedStringLoader.GetString(942306636));
            }
            if (wmWorkbook.HeadingCallSiteCache.bvo == null)
            {
              wmWorkbook.HeadingCallSiteCache.bvo = CallSite<Func<CallSite, object, Constants, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942379441), typeof (wmWorkbook), new CSharpArgumentInfo[2]
              {
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
                CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.Constant, null)
              }));
            }
            wmWorkbook.HeadingCallSiteCache.bvo.Target(wmWorkbook.HeadingCallSiteCache.bvo, sheet.Cells[row, column], Constants.xlCenter);
            ++column;
          }
        }
      }
      // Moving past the heading row lets the caller's next write start on the following row.
      ++row;
    }

    /// <summary>
    /// Draws one thin continuous border, in the automatic colour, around each block from firstRow
    /// down to lastRow − 1. Its block layout constants must match those in WriteHeadingRow.
    /// </summary>
    private void DrawRowBorders(Worksheet sheet, int periodCount, int firstRow, int lastRow, bool showExtraColumn, bool compact)
    {
      int firstColumn = 4;
      int firstBlockWidth = 5;
      int blockWidth = 9;
      if (showExtraColumn)
        ++blockWidth;
      if (compact)
      {
        firstColumn = 3;
        firstBlockWidth = 3;
        blockWidth = showExtraColumn ? 7 : 6;
      }
      // Block start columns are computed exactly as in WriteHeadingRow. This way each border encloses
      // the header cells written there.
      for (int period = 0; period <= periodCount; ++period)
      {
        // This is the same start-column formula as in WriteHeadingRow. In non-compact mode, block
        // 0 starts at column 4 and block 1 at column 9.
        int startColumn = firstColumn;
        if (period > 0)
          startColumn = firstColumn + firstBlockWidth + (period - 1) * blockWidth;
        // Builds an A1-style range address: start column letters and firstRow, a colon, then end
        // column letters and lastRow − 1.
        StringBuilder stringBuilder = new StringBuilder();
        stringBuilder.Append(ModellerUtilities.ToColumnLetters(startColumn));
        stringBuilder.Append(firstRow.ToString());
        stringBuilder.Append(':');
        // Period blocks end blockWidth − 1 columns after their start, and block 0 ends
        // firstBlockWidth − 1 columns after its start. For example, non-compact block 0 spans
        // columns 4–8, and block 1 spans 9–17.
        if (period > 0)
          stringBuilder.Append(ModellerUtilities.ToColumnLetters(startColumn + (blockWidth - 1)));
        else
          stringBuilder.Append(ModellerUtilities.ToColumnLetters(startColumn + firstBlockWidth - 1));
        // lastRow is exclusive: with firstRow 5 and lastRow 10, the border encloses rows 5 through
        // 9.
        stringBuilder.Append((lastRow - 1).ToString());
        ((_Worksheet) sheet).get_Range(stringBuilder.ToString(), Type.Missing).BorderAround2(XlLineStyle.xlContinuous, XlBorderWeight.xlThin, XlColorIndex.xlColorIndexAutomatic, Type.Missing, Type.Missing);
      }
    }

    /// <summary>
    /// Reads a member of column 1. If its integer value exceeds 20, sets that member to 20 on
    /// column 1 and on one column per period. The blockWidth here takes no compact flag, so it
    /// follows the non-compact widths only.
    /// </summary>
    private void AutoSizeColumns(Worksheet sheet, int periodCount, bool showExtraColumn)
    {
      int blockWidth = 9;
      if (showExtraColumn)
        ++blockWidth;
      // This cached site converts the dynamic result of the Convert call to an int.
      if (wmWorkbook.ColumnCallSiteCache.ConvertToInt == null)
      {
        wmWorkbook.ColumnCallSiteCache.ConvertToInt = CallSite<Func<CallSite, object, int>>.Create(Binder.Convert(CSharpBinderFlags.None, typeof (int), typeof (wmWorkbook)));
      }
      Func<CallSite, object, int> toIntTarget = wmWorkbook.ColumnCallSiteCache.ConvertToInt.Target;
      CallSite<Func<CallSite, object, int>> toIntSite = wmWorkbook.ColumnCallSiteCache.ConvertToInt;
      if (wmWorkbook.ColumnCallSiteCache.InvokeConvert == null)
      {
        // This cached site invokes the method named by the loaded string on the static Convert
        // type. The IsStaticType flag binds the call to the type rather than to an instance, and
        // the single argument is dynamic.
        wmWorkbook.ColumnCallSiteCache.InvokeConvert = CallSite<Func<CallSite, Type, object, object>>.Create(Binder.InvokeMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942388995), null, typeof (wmWorkbook), new CSharpArgumentInfo[2]
        {
          CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.IsStaticType, null),
          CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null)
        }));
      }
      Func<CallSite, Type, object, object> invokeTarget = wmWorkbook.ColumnCallSiteCache.InvokeConvert.Target;
      CallSite<Func<CallSite, Type, object, object>> invokeSite = wmWorkbook.ColumnCallSiteCache.InvokeConvert;
      // The Convert type is passed as the receiver argument of the static-method call site.
      Type convertType = typeof (Convert);
      if (wmWorkbook.ColumnCallSiteCache.GetColumnMember == null)
      {
        wmWorkbook.ColumnCallSiteCache.GetColumnMember = CallSite<Func<CallSite, object, object>>.Create(Binder.GetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942277997), typeof (wmWorkbook), new CSharpArgumentInfo[1]
        {
          CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null)
        }));
      }
      // The chain runs inside out: get the named member of column 1, pass it through the Convert
      // method, then convert the result to int.
      int firstColumnWidth = toIntTarget(toIntSite, invokeTarget(invokeSite, convertType, wmWorkbook.ColumnCallSiteCache.GetColumnMember.Target(wmWorkbook.ColumnCallSiteCache.GetColumnMember, sheet.Columns[1, Type.Missing])));
      // Nothing changes unless the value exceeds 20; a value of 20 or less leaves every column
      // untouched.
      if (firstColumnWidth > 20)
      {
        if (wmWorkbook.ColumnCallSiteCache.SetFirstColumnMember == null)
        {
          wmWorkbook.ColumnCallSiteCache.SetFirstColumnMember = CallSite<Func<CallSite, object, object, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942277997), typeof (wmWorkbook), new CSharpArgumentInfo[2]
          {
            CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
            CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType, null)
          }));
        }
        // Column 1's member is set back to exactly 20 before the per-period columns are handled.
        wmWorkbook.ColumnCallSiteCache.SetFirstColumnMember.Target(wmWorkbook.ColumnCallSiteCache.SetFirstColumnMember, sheet.Columns[1, Type.Missing], 20);
        // The loop runs over periods 1 to periodCount and does nothing when periodCount is below
        // 1.
        int period = 1;
        for (int lastPeriod = periodCount; period <= lastPeriod; ++period)
        {
          // One column per period, stepping by blockWidth from column 8. Period 1 gives column 8,
          // and period 2 gives 17, or 18 with the extra column.
          int column = 8 + (period - 1) * blockWidth;
          if (wmWorkbook.ColumnCallSiteCache.SetPeriodColumnMember == null)
          {
            wmWorkbook.ColumnCallSiteCache.SetPeriodColumnMember = CallSite<Func<CallSite, object, object, object>>.Create(Binder.SetMember(CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942277997), typeof (wmWorkbook), new CSharpArgumentInfo[2]
            {
              CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null),
              CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType, null)
            }));
          }
          // The same member is set to 20 on each selected column through its own cached site.
          wmWorkbook.ColumnCallSiteCache.SetPeriodColumnMember.Target(wmWorkbook.ColumnCallSiteCache.SetPeriodColumnMember, sheet.Columns[column, Type.Missing], 20);
        }
      }
    }
  }
}
