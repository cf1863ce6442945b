/*
 * Writes a block of summary rows into an Excel worksheet, one row per labelled item, with two
 * integer counts per item and period read from SQLite and each later period compared against
 * period 0. WriteRows drives the work: for each item and period it fills a fixed group of columns,
 * colours the differences and writes a ratio, while items with certain titles get worksheet
 * formulas over the rows above instead of queried values. Cell styling, fills and value reads use
 * late-bound member access whose member names come from EmbeddedStringLoader. All of these helpers
 * share one static cache of call sites, so each binder is built once per key.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Drawing;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Text;
using Microsoft.CSharp.RuntimeBinder;
using Microsoft.Office.Interop.Excel;

namespace WorkloadModeller
{
    public partial class wmWorkbook
    {
        /// <summary>
        /// Static cache of dynamic call sites shared by every instance, keyed by an operation
        /// prefix plus a member name (or the fixed keys "double" and "index"); each key must always
        /// be paired with the same delegate type or the cast in GetDynamicSite throws.
        /// </summary>
        private static readonly Dictionary<string, CallSite> dynamicSites = new Dictionary<string, CallSite>();

        /// <summary>
        /// Writes one row per item, starting at row and leaving row pointing past the block and one
        /// blank row. Period 0 takes columns 3 to 5 (first value, second value, ratio). Each later
        /// period p takes six columns starting at 6 + (p-1)*6: first, first delta, second, second
        /// delta, ratio, ratio delta. For example, period 2 spans columns 12 to 17.
        /// </summary>
        private void WriteRows(SQLiteCommand command, Worksheet sheet, ref int row, List<CellLabel> primaryItems, List<CellLabel> extraItems, int periodCount)
        {
            int column;
            int period;
            // Merges the two lists into a working copy, so removing and appending below never
            // changes the caller's lists.
            List<CellLabel> items = new List<CellLabel>();
            items.AddRange(primaryItems);
            if (extraItems.Count > 0)
            {
                items.AddRange(extraItems);
            }
            int baseFirst;
            int baseSecond;
            int periodFirst;
            int periodSecond;
            SQLiteDataReader reader;
            double baseRatio;
            double periodRatio;
            // Iterates backwards so removing an entry does not shift indexes that are still to be
            // visited; titles matching 942277518 or 942277522 are dropped from wherever they
            // appear.
            for (int index = items.Count - 1; index >= 0; index--)
            {
                if (TitleMatches(items[index], 942277518) | TitleMatches(items[index], 942277522))
                {
                    items.Remove(items[index]);
                }
            }
            // Three fixed titles are appended after all caller items, so their rows come last and
            // the rows above them are already written when any formula refers to them.
            items.Add(new CellLabel(EmbeddedStringLoader.GetString(942277538), -1));
            items.Add(new CellLabel(EmbeddedStringLoader.GetString(942308995), -1));
            items.Add(new CellLabel(EmbeddedStringLoader.GetString(942298548), -1));
            // Remembers the first row of the block; rows matching 942277442 use it as the top of
            // their formula range, covering every row written so far by this call.
            int firstRow = row;
            int firstValue;
            int secondValue;
            double previousValue;
            double baseValue;
            StringBuilder query;
            foreach (CellLabel item in items)
            {
                // Items whose title matches 942277564 get no row at all, and the row counter does
                // not advance for them.
                bool skip = false;
                if (TitleMatches(item, 942277564))
                {
                    skip = true;
                }
                if (!skip)
                {
                    // Column 1 gets a fixed text and column 2 the item title; for rows matching
                    // 942277518 or 942277442, column 1 is later overwritten with the row above's
                    // value at period 0.
                    sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942392560);
                    sheet.Cells[row, 2] = item.GetTitle();
                    // -1 means "no value" for the counts and ratios; base values are kept across
                    // the period loop so every later period can be compared against period 0.
                    baseFirst = -1;
                    baseSecond = -1;
                    baseRatio = -1.0;
                    // Runs from 0 to periodCount inclusive, so periodCount later periods are
                    // written after the base period.
                    for (period = 0; period <= periodCount; period++)
                    {
                        // Even periods, including the base period 0, get the alternate style on
                        // every cell they write.
                        bool shaded = (period & 1) == 0;
                        periodFirst = -1;
                        periodSecond = -1;
                        periodRatio = -1.0;
                        firstValue = -1;
                        secondValue = -1;
                        // Rows built from formulas (titles 942277518 and 942277442) skip the
                        // query; every other item queries per period.
                        if (!TitleMatches(item, 942277518) & !TitleMatches(item, 942277442))
                        {
                            // Single quotes in the title are doubled before being formatted into
                            // the SQL text, so a title such as O'Neil stays inside its string
                            // literal.
                            query = new StringBuilder(string.Format(EmbeddedStringLoader.GetString(942277768), period, item.GetTitle().Replace("'", "''")));
                            command.CommandText = query.ToString();
                            reader = command.ExecuteReader();
                            // Only the first result row is read; a missing row or a NULL column
                            // leaves the matching value at -1, and the cell is left empty.
                            if (reader.HasRows)
                            {
                                reader.Read();
                                if (!reader.IsDBNull(0))
                                {
                                    firstValue = reader.GetInt32(0);
                                }
                                if (!reader.IsDBNull(1))
                                {
                                    secondValue = reader.GetInt32(1);
                                }
                            }
                            reader.Close();
                        }
                        // Period 0 starts at column 3; period 1 starts at 6, period 3 at 18.
                        column = 3;
                        if (period > 0)
                        {
                            column = 6 + (period - 1) * 6;
                        }
                        sheet.Cells[row, column] = string.Empty;
                        if (shaded)
                        {
                            ApplyAlternateStyle(sheet, row, column);
                        }
                        // Formula built from format 942277483 over this column, spanning the two
                        // rows directly above.
                        if (TitleMatches(item, 942277518))
                        {
                            sheet.Range[BuildCellAddress(column, row)].Formula = string.Format(EmbeddedStringLoader.GetString(942277483), ModellerUtilities.ToColumnLetters(column), row - 2, row - 1);
                            sheet.Range[BuildCellAddress(column, row)].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
                            // Copies column 1 only once per row, not again for each period.
                            if (period == 0)
                            {
                                sheet.Cells[row, 1] = sheet.Cells[row - 1, 1];
                            }
                        }
                        else if (TitleMatches(item, 942277442))
                        {
                            // Same formula format, but the range runs from firstRow down to the
                            // row above, so it covers every earlier row in the block.
                            sheet.Range[BuildCellAddress(column, row)].Formula = string.Format(EmbeddedStringLoader.GetString(942277483), ModellerUtilities.ToColumnLetters(column), firstRow, row - 1);
                            sheet.Range[BuildCellAddress(column, row)].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
                            if (period == 0)
                            {
                                sheet.Cells[row, 1] = sheet.Cells[row - 1, 1];
                            }
                        }
                        else if (firstValue != -1)
                        {
                            // Stores the first count as base at period 0 or as this period's value
                            // otherwise, for the delta and ratio below.
                            sheet.Cells[row, column] = firstValue;
                            if (period == 0)
                            {
                                baseFirst = firstValue;
                            }
                            else
                            {
                                periodFirst = firstValue;
                            }
                        }
                        column++;
                        // Delta columns exist only for periods after 0.
                        if (period > 0)
                        {
                            sheet.Cells[row, column] = string.Empty;
                            if (shaded)
                            {
                                ApplyAlternateStyle(sheet, row, column);
                            }
                            // ApplyStatusFormat takes the same row span as the formula in the
                            // neighbouring cell; true marks the first-value delta column.
                            if (TitleMatches(item, 942277518))
                            {
                                ApplyStatusFormat(sheet, row - 2, row, column, true);
                            }
                            else if (TitleMatches(item, 942277442))
                            {
                                ApplyStatusFormat(sheet, firstRow, row, column, true);
                            }
                            else if (periodFirst != -1 && baseFirst > -1)
                            {
                                // Difference against the base period. For example, base 10 and
                                // period 12 write 2 with a red fill, because a rise in the first
                                // count is coloured red and a fall green.
                                sheet.Cells[row, column] = periodFirst - baseFirst;
                                if (periodFirst > baseFirst)
                                {
                                    SetFillColour(sheet, row, column, Color.Red);
                                }
                                if (periodFirst < baseFirst)
                                {
                                    SetFillColour(sheet, row, column, Color.Green);
                                }
                            }
                            column++;
                        }
                        sheet.Cells[row, column] = string.Empty;
                        if (shaded)
                        {
                            ApplyAlternateStyle(sheet, row, column);
                        }
                        // Rows matching 942277518 leave the second-value cell empty.
                        if (!TitleMatches(item, 942277518))
                        {
                            if (TitleMatches(item, 942277442))
                            {
                                sheet.Range[BuildCellAddress(column, row)].Formula = string.Format(EmbeddedStringLoader.GetString(942277483), ModellerUtilities.ToColumnLetters(column), firstRow, row - 1);
                                sheet.Range[BuildCellAddress(column, row)].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
                            }
                            else if (secondValue != -1)
                            {
                                // Records the second count as base or period value, mirroring the
                                // first count.
                                sheet.Cells[row, column] = secondValue;
                                if (period == 0)
                                {
                                    baseSecond = secondValue;
                                }
                                else
                                {
                                    periodSecond = secondValue;
                                }
                            }
                            else
                            {
                                sheet.Cells[row, column] = string.Empty;
                            }
                        }
                        column++;
                        if (period > 0)
                        {
                            sheet.Cells[row, column] = string.Empty;
                            if (shaded)
                            {
                                ApplyAlternateStyle(sheet, row, column);
                            }
                            if (!TitleMatches(item, 942277518))
                            {
                                if (TitleMatches(item, 942277442))
                                {
                                    ApplyStatusFormat(sheet, firstRow, row, column, false);
                                }
                                else if (periodSecond != -1 && baseSecond > -1)
                                {
                                    // Opposite colours to the first delta: a rise in the second
                                    // count is green and a fall red. For example, base 6 and
                                    // period 4 write -2 in red.
                                    sheet.Cells[row, column] = periodSecond - baseSecond;
                                    if (periodSecond > baseSecond)
                                    {
                                        SetFillColour(sheet, row, column, Color.Green);
                                    }
                                    if (periodSecond < baseSecond)
                                    {
                                        SetFillColour(sheet, row, column, Color.Red);
                                    }
                                }
                            }
                            column++;
                        }
                        sheet.Cells[row, column] = string.Empty;
                        if (shaded)
                        {
                            ApplyAlternateStyle(sheet, row, column);
                        }
                        // The ratio cell gets the ratio style whether or not a value is written.
                        ApplyRatioStyle(sheet, row, column);
                        // Formula rows compute their ratio from the sheet instead of from queried
                        // values.
                        if (TitleMatches(item, 942277442))
                        {
                            if (period == 0)
                            {
                                // At period 0 the ratio sits at column 5, so column - 2 is the
                                // first-value cell (3) and column - 1 the second (4). A zero first
                                // value writes 0 instead of the formula 942277400.
                                if (sheet.Range[BuildCellAddress(column - 2, row)].Value == 0)
                                {
                                    sheet.Range[BuildCellAddress(column, row)].Value = 0;
                                }
                                else
                                {
                                    sheet.Range[BuildCellAddress(column, row)].Formula = string.Format(EmbeddedStringLoader.GetString(942277400), ModellerUtilities.ToColumnLetters(column - 1), row, ModellerUtilities.ToColumnLetters(column - 2));
                                }
                                sheet.Range[BuildCellAddress(column, row)].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
                            }
                            else
                            {
                                // In later periods the ratio sits four columns after the period
                                // start: column - 4 is the first value and column - 2 the second.
                                if (sheet.Range[BuildCellAddress(column - 4, row)].Value == 0)
                                {
                                    sheet.Range[BuildCellAddress(column, row)].Value = 0;
                                }
                                else
                                {
                                    sheet.Range[BuildCellAddress(column, row)].Formula = string.Format(EmbeddedStringLoader.GetString(942277400), ModellerUtilities.ToColumnLetters(column - 2), row, ModellerUtilities.ToColumnLetters(column - 4));
                                }
                                sheet.Range[BuildCellAddress(column, row)].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
                            }
                        }
                        else if (period == 0)
                        {
                            // A base ratio is written only when both base counts exist. For
                            // example, first 4 and second 6 give 6 / 4.0 = 1.5, formatted with
                            // 942277429.
                            if (baseFirst != -1 & baseSecond != -1)
                            {
                                // Both counts zero give 0.0 instead of NaN. If only the first
                                // count is zero, the double division yields positive infinity.
                                if (baseFirst == 0 & baseSecond == 0)
                                {
                                    baseRatio = 0.0;
                                }
                                else
                                {
                                    baseRatio = baseSecond / (double)baseFirst;
                                }
                                sheet.Cells[row, column] = string.Format(EmbeddedStringLoader.GetString(942277429), baseRatio);
                            }
                        }
                        else if (periodFirst != -1 & periodSecond != -1)
                        {
                            // Same rule as the base ratio, applied to this period's counts.
                            if (periodFirst == 0 & periodSecond == 0)
                            {
                                periodRatio = 0.0;
                            }
                            else
                            {
                                periodRatio = periodSecond / (double)periodFirst;
                            }
                            sheet.Cells[row, column] = string.Format(EmbeddedStringLoader.GetString(942277429), periodRatio);
                        }
                        column++;
                        if (period > 0)
                        {
                            sheet.Cells[row, column] = string.Empty;
                            if (shaded)
                            {
                                ApplyAlternateStyle(sheet, row, column);
                            }
                            ApplyRatioStyle(sheet, row, column);
                            // For formula rows the ratio delta is a formula 942277830 over this
                            // period's ratio cell and the base ratio in column 5, both on this
                            // row.
                            if (TitleMatches(item, 942277442))
                            {
                                sheet.Range[BuildCellAddress(column, row)].Formula = string.Format(EmbeddedStringLoader.GetString(942277830), ModellerUtilities.ToColumnLetters(column - 1), row, ModellerUtilities.ToColumnLetters(5));
                                sheet.Range[BuildCellAddress(column, row)].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
                                // Reads both ratio cells back as numbers to choose the fill: a
                                // base above this period's ratio gives red, a base below gives
                                // green.
                                previousValue = ReadCellNumber(sheet, row, column - 1);
                                baseValue = ReadCellNumber(sheet, row, 5);
                                if (baseValue > previousValue)
                                {
                                    SetFillColour(sheet, row, column, Color.Red);
                                }
                                if (baseValue < previousValue)
                                {
                                    SetFillColour(sheet, row, column, Color.Green);
                                }
                            }
                            else if (periodRatio > -1.0 & baseRatio > -1.0)
                            {
                                // Difference between this period's ratio and the base ratio,
                                // written only when both were computed; a rise is green and a fall
                                // red.
                                sheet.Cells[row, column] = string.Format(EmbeddedStringLoader.GetString(942277429), periodRatio - baseRatio);
                                if (periodRatio > baseRatio)
                                {
                                    SetFillColour(sheet, row, column, Color.Green);
                                }
                                if (periodRatio < baseRatio)
                                {
                                    SetFillColour(sheet, row, column, Color.Red);
                                }
                            }
                            column++;
                        }
                    }
                    // Advances once per written item, after all its periods.
                    row = row + 1;
                }
            }
            // Clears column 1 of the row after the block and skips it, leaving one blank row
            // before whatever the caller writes next.
            sheet.Cells[row, 1] = string.Empty;
            row = row + 1;
        }

        /// <summary>
        /// Upper-cases the title with the current culture, then compares it with the embedded text
        /// while ignoring case, kana type and width; only an exact match under those options
        /// returns true.
        /// </summary>
        private static bool TitleMatches(CellLabel item, int textId)
        {
            return CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(textId), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
        }

        /// <summary>
        /// Concatenates the column letters and the row number with no separator.
        /// </summary>
        private static string BuildCellAddress(int column, int row)
        {
            return string.Concat(ModellerUtilities.ToColumnLetters(column), row.ToString());
        }

        /// <summary>
        /// Sets the cell member named by 942278949 to the text 942306636 through late binding.
        /// </summary>
        private static void ApplyAlternateStyle(Worksheet sheet, int row, int column)
        {
            object cell = sheet.Cells[row, column];
            SetMemberByName(cell, EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
        }

        /// <summary>
        /// Same late-bound set as ApplyAlternateStyle, but with member 942277389 and value
        /// 942379285.
        /// </summary>
        private static void ApplyRatioStyle(Worksheet sheet, int row, int column)
        {
            object cell = sheet.Cells[row, column];
            SetMemberByName(cell, EmbeddedStringLoader.GetString(942277389), EmbeddedStringLoader.GetString(942379285));
        }

        /// <summary>
        /// Reads the indexed member 942383176 on the sheet with the cell as both corner arguments,
        /// giving a one-cell object. It then takes that object's member 942383173 and sets its
        /// member 942383281 to the colour as an OLE integer (Color.Red becomes 255).
        /// </summary>
        private static void SetFillColour(Worksheet sheet, int row, int column, Color colour)
        {
            object cell = sheet.Cells[row, column];
            object range = GetIndexedMember(sheet, EmbeddedStringLoader.GetString(942383176), cell, cell);
            object fill = GetMemberByName(range, EmbeddedStringLoader.GetString(942383173));
            SetMemberByName(fill, EmbeddedStringLoader.GetString(942383281), ColorTranslator.ToOle(colour));
        }

        /// <summary>
        /// Reads the cell member 942389009, passes it to the static method named 942295665 on
        /// System.Convert, and converts that result to double through a dynamic conversion.
        /// </summary>
        private static double ReadCellNumber(Worksheet sheet, int row, int column)
        {
            object cell = sheet.Cells[row, column];
            object cellValue = GetMemberByName(cell, EmbeddedStringLoader.GetString(942389009));
            string methodName = EmbeddedStringLoader.GetString(942295665);
            // The first argument is flagged as a static type, so the binder calls a static method
            // on System.Convert instead of a method on a Type instance.
            CallSite<Func<CallSite, Type, object, object>> convertSite = GetDynamicSite<Func<CallSite, Type, object, object>>("invoke:" + methodName, () => Binder.InvokeMember(CSharpBinderFlags.None, methodName, null, typeof(wmWorkbook), new[] { CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType | CSharpArgumentInfoFlags.IsStaticType, null), CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null) }));
            // The cache key "double" is shared by every caller wanting an object-to-double
            // conversion site.
            CallSite<Func<CallSite, object, double>> doubleSite = GetDynamicSite<Func<CallSite, object, double>>("double", () => Binder.Convert(CSharpBinderFlags.None, typeof(double), typeof(wmWorkbook)));
            return doubleSite.Target(doubleSite, convertSite.Target(convertSite, typeof(Convert), cellValue));
        }

        /// <summary>
        /// Late-bound property get; the site for each member name is created once and reused
        /// through the cache.
        /// </summary>
        private static object GetMemberByName(object target, string memberName)
        {
            CallSite<Func<CallSite, object, object>> site = GetDynamicSite<Func<CallSite, object, object>>("get:" + memberName, () => Binder.GetMember(CSharpBinderFlags.None, memberName, typeof(wmWorkbook), new[] { CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null) }));
            return site.Target(site, target);
        }

        /// <summary>
        /// Late-bound property set; the returned object is discarded.
        /// </summary>
        private static void SetMemberByName(object target, string memberName, object value)
        {
            CallSite<Func<CallSite, object, object, object>> site = GetDynamicSite<Func<CallSite, object, object, object>>("set:" + memberName, () => Binder.SetMember(CSharpBinderFlags.None, memberName, typeof(wmWorkbook), new[] { CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null), CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null) }));
            site.Target(site, target, value);
        }

        /// <summary>
        /// Gets the named member of the sheet as an indexable result, then indexes it with the two
        /// arguments. Only the first site depends on memberName; the "index" site is shared by
        /// every call.
        /// </summary>
        private static object GetIndexedMember(Worksheet sheet, string memberName, object first, object second)
        {
            CallSite<Func<CallSite, Worksheet, object>> memberSite = GetDynamicSite<Func<CallSite, Worksheet, object>>("indexed:" + memberName, () => Binder.GetMember(CSharpBinderFlags.ResultIndexed, memberName, typeof(wmWorkbook), new[] { CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.UseCompileTimeType, null) }));
            CallSite<Func<CallSite, object, object, object, object>> indexSite = GetDynamicSite<Func<CallSite, object, object, object, object>>("index", () => Binder.GetIndex(CSharpBinderFlags.None, typeof(wmWorkbook), new[] { CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null), CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null), CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null) }));
            return indexSite.Target(indexSite, memberSite.Target(memberSite, sheet), first, second);
        }

        /// <summary>
        /// Returns the cached site for key, or builds one with createBinder on first use and stores
        /// it; createBinder runs only on a cache miss.
        /// </summary>
        private static CallSite<T> GetDynamicSite<T>(string key, Func<CallSiteBinder> createBinder) where T : class
        {
            CallSite site;
            if (!dynamicSites.TryGetValue(key, out site))
            {
                // The key must identify T uniquely, because a site stored under the same key with
                // another delegate type makes the cast below throw.
                site = CallSite<T>.Create(createBinder());
                dynamicSites[key] = site;
            }
            return (CallSite<T>)site;
        }
    }
}
