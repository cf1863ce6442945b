/*
 * Writes one block of worksheet rows per resource name. Each label gets a row, with a five-column
 * block for period 0 and a wider block for each later period, and each later value is compared
 * with period 0 and coloured by direction. Ordinary labels get their data from LoadMatchDetails,
 * and later periods fall back to ResolveAndLoadDetails. Two special titles instead get Excel
 * formulas built over the rows already written above them. The two reflection helpers read and set
 * cell properties by a name held in an embedded string; the caller's row is advanced past the
 * block and a blank row, and the names collected along the way are then written through the same
 * SQLite command.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Drawing;
using System.Globalization;
using System.Reflection;
using System.Text;
using Excel = Microsoft.Office.Interop.Excel;

namespace WorkloadModeller
{
	public partial class wmWorkbook
	{
		/// <summary>
		/// Reads a property by name through reflection on the object's run-time type. The result is
		/// dynamic, so callers can compare it with numbers (as with == 0 and &gt; 0 below) without
		/// a cast, and the comparison binds at run time.
		/// </summary>
		private static dynamic GetLateBoundValue(object target, string memberName)
		{
			return target.GetType().InvokeMember(memberName, BindingFlags.GetProperty, null, target, null);
		}

		/// <summary>
		/// Uses the same reflection path to write. The value is passed as the single argument of
		/// the property setter.
		/// </summary>
		private static void SetLateBoundValue(object target, string memberName, object value)
		{
			target.GetType().InvokeMember(memberName, BindingFlags.SetProperty, null, target, new object[] { value });
		}

		/// <summary>
		/// row is both input and output: rows are written from its starting value, and on return it
		/// points one past a blank separator row. periodCount is inclusive, so periods 0 to
		/// periodCount are written, and period 0 is the baseline every later period is compared
		/// with. For example, periodCount 2 writes three period blocks on each label row.
		/// </summary>
		private void WriteResourceRows(SQLiteCommand command, Excel.Worksheet sheet, ref int row, string state, List<CellLabel> primaryLabels, List<CellLabel> secondaryLabels, int periodCount, string name, bool showNames)
		{
			// A later period block holds a value, the first count and its change, the second count
			// and its change, the ratio and its change, and the duration and its change: nine
			// columns. showNames adds one leading name column. Period 0 uses only columns 4 to 8,
			// because it skips the change columns.
			int columnsPerPeriod = 9;
			if (showNames)
			{
				columnsPerPeriod++;
			}
			// Collects distinct (period, name) pairs found while loading. They are written to the
			// database only after every row is done.
			List<ReportEntry> entries = new List<ReportEntry>();
			List<CellLabel> labels = new List<CellLabel>();
			labels.AddRange(primaryLabels);
			if (secondaryLabels.Count > 0)
			{
				labels.AddRange(secondaryLabels);
			}
			// Walks backwards so that removing an item does not shift the index of labels still to
			// be checked. Titles are upper-cased and compared ignoring case, kana type and width,
			// the same test used for every title comparison in this method.
			for (int i = labels.Count - 1; i >= 0; i--)
			{
				if (CultureInfo.CurrentCulture.CompareInfo.Compare(labels[i].GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 | CultureInfo.CurrentCulture.CompareInfo.Compare(labels[i].GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277522), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
				{
					labels.Remove(labels[i]);
				}
			}
			// The three appended labels have count -1, so column 3 stays empty for them, since
			// only counts above zero are written. Being last in the list, they are written after
			// every input label.
			labels.Add(new CellLabel(EmbeddedStringLoader.GetString(942277538), -1));
			labels.Add(new CellLabel(EmbeddedStringLoader.GetString(942308995), -1));
			labels.Add(new CellLabel(EmbeddedStringLoader.GetString(942298548), -1));
			// Marks the top of the block; formulas for the spanning title cover firstRow down to
			// the row above the current one.
			int firstRow = row;
			foreach (CellLabel label in labels)
			{
				bool skip = false;
				// One title is skipped unless state matches the same embedded string passed to
				// every ReportEntry. The non-short-circuit & evaluates both comparisons every
				// time.
				if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277564), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 & CultureInfo.CurrentCulture.CompareInfo.Compare(state.ToUpper(), EmbeddedStringLoader.GetString(942306330), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
				{
					skip = true;
				}
				// SelectIdByName is called again for each label with the same name. When it
				// returns zero or less, no row is written for any label, and row only moves past
				// the blank separator at the end.
				if (!skip && this.SelectIdByName(command, name) > 0)
				{
					if (!string.IsNullOrWhiteSpace(name))
					{
						sheet.Cells[row, 1] = name;
					}
					sheet.Cells[row, 2] = label.GetTitle();
					if (label.GetCount() > 0)
					{
						sheet.Cells[row, 3] = label.GetCount();
					}
					// Baseline values live outside the period loop so that period 0 can set them
					// and every later period of the same label can read them; they are reset for
					// each label. -1 and -999 are the "not loaded" markers tested further on.
					double baseValue = -1.0;
					int baseFirstCount = -1;
					int baseSecondCount = -1;
					double baseRatio = -1.0;
					bool baseFlag = false;
					double baseDuration = -999.0;
					for (int period = 0; period <= periodCount; period++)
					{
						// Blocks of periods 0, 2, 4 and so on get an extra property set on each
						// cell they write, so neighbouring period blocks differ.
						bool isEven = (period & 1) == 0;
						// Per-period values are reset on each pass, so a period with no data
						// cannot show the previous period's numbers.
						double periodValue = -1.0;
						int periodFirstCount = -1;
						int periodSecondCount = -1;
						double periodRatio = -1.0;
						string matchText = string.Empty;
						double value = -1.0;
						int firstCount = -1;
						int secondCount = -1;
						bool flagged = false;
						double duration = -999.0;
						// Only titles other than the two formula-driven ones read data. For those
						// two, matchText stays empty and the value fields keep their -1 and -999
						// markers.
						if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0 & CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
						{
							// Records the row's own name for each period; Contains keeps out
							// entries that ReportEntry considers equal.
							ReportEntry entry = new ReportEntry(period, name, EmbeddedStringLoader.GetString(942306330));
							if (!entries.Contains(entry))
							{
								entries.Add(entry);
							}
							this.LoadMatchDetails(command, label, period, state, name, ref matchText, ref value, ref firstCount, ref secondCount, ref flagged, ref duration);
							// When the direct lookup found nothing in a later period,
							// ResolveAndLoadDetails gets a second chance, and any name it finds is
							// recorded too. Period 0 has no fallback.
							if (string.IsNullOrEmpty(matchText))
							{
								if (period != 0)
								{
									this.ResolveAndLoadDetails(command, label, period, state, name, ref matchText, ref value, ref firstCount, ref secondCount, ref flagged, ref duration);
									if (!string.IsNullOrWhiteSpace(matchText))
									{
										ReportEntry resolvedEntry = new ReportEntry(period, matchText, EmbeddedStringLoader.GetString(942306330));
										if (!entries.Contains(resolvedEntry))
										{
											entries.Add(resolvedEntry);
										}
									}
								}
							}
							else if (CultureInfo.CurrentCulture.CompareInfo.Compare(matchText ?? string.Empty, name ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0 && !string.IsNullOrWhiteSpace(matchText))
							{
								// A non-blank matched name that differs from the row's name is
								// recorded as its own entry for this period. A match equal to name
								// adds nothing beyond the entry already added for name.
								ReportEntry matchedEntry = new ReportEntry(period, matchText, EmbeddedStringLoader.GetString(942306330));
								if (!entries.Contains(matchedEntry))
								{
									entries.Add(matchedEntry);
								}
							}
						}
						// With showNames false (9 columns per period), period 1 starts at column 9
						// and period 2 at 18; with showNames true (10), period 2 starts at 19.
						// Period 0 always starts at 4, after name, title and count in columns 1 to
						// 3.
						int column = 4;
						if (period > 0)
						{
							column = 9 + (period - 1) * columnsPerPeriod;
						}
						if (showNames && period > 0)
						{
							// The name column shows the matched name. Formula-driven titles
							// instead copy the cell above and take matchText from that cell's
							// property, so the dark-blue test below uses the copied name.
							sheet.Cells[row, column] = matchText;
							if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 | CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
							{
								sheet.Cells[row, column] = sheet.Cells[row - 1, column];
								matchText = Convert.ToString(GetLateBoundValue(sheet.Cells[row - 1, column], EmbeddedStringLoader.GetString(942389009)));
							}
							if (isEven)
							{
								SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
							}
							// A matched name that differs from the row's name is shown in dark
							// blue.
							if (CultureInfo.CurrentCulture.CompareInfo.Compare(matchText ?? string.Empty, name ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
							{
								sheet.Range[sheet.Cells[row, column], sheet.Cells[row, column]].Font.Color = ColorTranslator.ToOle(Color.DarkBlue);
							}
							column++;
						}
						// Each cell is cleared before it is filled, so a cell that gets no value
						// this run ends up empty.
						sheet.Cells[row, column] = string.Empty;
						if (isEven)
						{
							SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
						}
						// A value of -1 or below means none was loaded, and the cell stays blank.
						if (value > -1.0)
						{
							if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 | CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
							{
								sheet.Cells[row, column] = sheet.Cells[row - 1, column];
							}
							else if (flagged)
							{
								// Flagged values become text with a fixed prefix. Text would
								// otherwise align left, so the cell is right-aligned to line up
								// with numeric values.
								sheet.Cells[row, column] = EmbeddedStringLoader.GetString(942363166) + value.ToString();
								sheet.Cells[row, column].HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
							}
							else
							{
								sheet.Cells[row, column] = value;
							}
							// The period 0 value and flag become the baseline. A later value turns
							// red when it or its flag differs from the baseline.
							if (period == 0)
							{
								baseValue = value;
								baseFlag = flagged;
							}
							else
							{
								periodValue = value;
								if (baseValue > -1.0 & (!(baseValue == periodValue) | !(baseFlag == flagged)))
								{
									sheet.Range[sheet.Cells[row, column], sheet.Cells[row, column]].Font.Color = ColorTranslator.ToOle(Color.Red);
								}
							}
						}
						column++;
						sheet.Cells[row, column] = string.Empty;
						if (isEven)
						{
							SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
						}
						// The two-row formula title gets a formula over the two rows directly
						// above it (row-2 and row-1) and a top border. At period 0, the name in
						// column 1 is copied from the row above.
						if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
						{
							sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Formula = string.Format(EmbeddedStringLoader.GetString(942277483), ModellerUtilities.ToColumnLetters(column), row - 2, row - 1);
							sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
							if (period == 0)
							{
								sheet.Cells[row, 1] = sheet.Cells[row - 1, 1];
							}
						}
						else if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
						{
							// For the spanning title, the same formula template covers every row
							// from firstRow to the row above. It therefore depends on all rows for
							// this name having been written first.
							if (matchText != null)
							{
								sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Formula = string.Format(EmbeddedStringLoader.GetString(942277483), ModellerUtilities.ToColumnLetters(column), firstRow, row - 1);
								if (period == 0)
								{
									sheet.Cells[row, 1] = sheet.Cells[row - 1, 1];
								}
							}
							sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
						}
						else if (firstCount != -1)
						{
							// Other titles write the first count, which becomes the baseline at
							// period 0 and this period's count later.
							sheet.Cells[row, column] = firstCount;
							if (period == 0)
							{
								baseFirstCount = firstCount;
							}
							else
							{
								periodFirstCount = firstCount;
							}
						}
						column++;
						// Change columns exist only for later periods; period 0 skips them, which
						// is why its block is five columns wide.
						if (period > 0)
						{
							sheet.Cells[row, column] = string.Empty;
							if (isEven)
							{
								SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
							}
							if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
							{
								if (matchText != null)
								{
									// Status formatting gets the same row span as that title's
									// formula: the two rows above, or firstRow downward.
									this.ApplyStatusFormat(sheet, row - 2, row, column, true);
								}
							}
							else if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
							{
								if (matchText != null)
								{
									this.ApplyStatusFormat(sheet, firstRow, row, column, true);
								}
								sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
							}
							else if (periodFirstCount != -1 && baseFirstCount > -1)
							{
								// Change in first count against the baseline. For example, base 12
								// and period 15 give 3 in red, and a drop shows green; the change
								// is written only when both counts were loaded.
								sheet.Cells[row, column] = periodFirstCount - baseFirstCount;
								if (periodFirstCount > baseFirstCount)
								{
									sheet.Range[sheet.Cells[row, column], sheet.Cells[row, column]].Font.Color = ColorTranslator.ToOle(Color.Red);
								}
								if (periodFirstCount < baseFirstCount)
								{
									sheet.Range[sheet.Cells[row, column], sheet.Cells[row, column]].Font.Color = ColorTranslator.ToOle(Color.Green);
								}
							}
							column++;
						}
						sheet.Cells[row, column] = string.Empty;
						if (isEven)
						{
							SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
						}
						// The two-row formula title leaves the second count cell empty.
						if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
						{
							if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
							{
								if (matchText != null)
								{
									sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Formula = string.Format(EmbeddedStringLoader.GetString(942277483), ModellerUtilities.ToColumnLetters(column), firstRow, row - 1);
								}
								sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
							}
							else if (secondCount != -1)
							{
								sheet.Cells[row, column] = secondCount;
								if (period == 0)
								{
									baseSecondCount = secondCount;
								}
								else
								{
									periodSecondCount = secondCount;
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
							if (isEven)
							{
								SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
							}
							if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
							{
								if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
								{
									if (matchText != null)
									{
										this.ApplyStatusFormat(sheet, firstRow, row, column, false);
									}
									sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
								}
								else if (periodSecondCount != -1 && baseSecondCount > -1)
								{
									// The second count change uses the opposite colours from the
									// first count: a rise is green and a fall is red.
									sheet.Cells[row, column] = periodSecondCount - baseSecondCount;
									if (periodSecondCount > baseSecondCount)
									{
										sheet.Range[sheet.Cells[row, column], sheet.Cells[row, column]].Font.Color = ColorTranslator.ToOle(Color.Green);
									}
									if (periodSecondCount < baseSecondCount)
									{
										sheet.Range[sheet.Cells[row, column], sheet.Cells[row, column]].Font.Color = ColorTranslator.ToOle(Color.Red);
									}
								}
							}
							column++;
						}
						sheet.Cells[row, column] = string.Empty;
						if (isEven)
						{
							SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
						}
						// Every ratio cell, in period 0 and in later periods, gets this extra
						// property set.
						SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942277389), EmbeddedStringLoader.GetString(942379285));
						if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
						{
							// For the spanning title, the ratio is a formula built from the second
							// and first count cells of the same block. These are columns 6 and 5
							// at period 0, and column-2 and column-4 later. When the first count
							// cell reads 0, the value 0 is written instead of the formula.
							if (period == 0)
							{
								if (GetLateBoundValue(sheet.Cells[row, column - 2], EmbeddedStringLoader.GetString(942389009)) == 0)
								{
									sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).set_Value(Type.Missing, 0);
								}
								else
								{
									sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Formula = string.Format(EmbeddedStringLoader.GetString(942277400), ModellerUtilities.ToColumnLetters(column - 1), row, ModellerUtilities.ToColumnLetters(column - 2));
								}
								sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
							}
							else
							{
								if (matchText != null)
								{
									if (sheet.get_Range(ModellerUtilities.ToColumnLetters(column - 4) + row.ToString(), Type.Missing).get_Value(Type.Missing) == 0)
									{
										sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).set_Value(Type.Missing, 0);
									}
									else
									{
										sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Formula = string.Format(EmbeddedStringLoader.GetString(942277400), ModellerUtilities.ToColumnLetters(column - 2), row, ModellerUtilities.ToColumnLetters(column - 4));
									}
								}
								sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
							}
						}
						else if (period == 0)
						{
							// The ratio is second count over first count; for example, first 4 and
							// second 10 give 2.5. When both are zero the ratio is 0.0 instead of
							// NaN, and it is formatted with the embedded format string.
							if (!(baseFirstCount == -1) & !(baseSecondCount == -1))
							{
								if (baseFirstCount == 0 & baseSecondCount == 0)
								{
									baseRatio = 0.0;
								}
								else
								{
									baseRatio = (double)baseSecondCount / (double)baseFirstCount;
								}
								sheet.Cells[row, column] = string.Format(EmbeddedStringLoader.GetString(942277429), baseRatio);
							}
						}
						else if (!(periodFirstCount == -1) & !(periodSecondCount == -1))
						{
							if (periodFirstCount == 0 & periodSecondCount == 0)
							{
								periodRatio = 0.0;
							}
							else
							{
								periodRatio = (double)periodSecondCount / (double)periodFirstCount;
							}
							sheet.Cells[row, column] = string.Format(EmbeddedStringLoader.GetString(942277429), periodRatio);
						}
						column++;
						if (period > 0)
						{
							sheet.Cells[row, column] = string.Empty;
							if (isEven)
							{
								SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
							}
							SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942277389), EmbeddedStringLoader.GetString(942379285));
							if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
							{
								if (matchText != null)
								{
									// For the spanning title, the ratio change is a formula
									// comparing this block's ratio cell with column 7, the period
									// 0 ratio column. Its computed value is read back to choose
									// green for a rise and red for a fall.
									sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Formula = string.Format(EmbeddedStringLoader.GetString(942277830), ModellerUtilities.ToColumnLetters(column - 1), row, ModellerUtilities.ToColumnLetters(7));
									double difference = Convert.ToDouble(sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).get_Value(Type.Missing));
									if (difference > 0.0)
									{
										sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Font.Color = ColorTranslator.ToOle(Color.Green);
									}
									if (difference < 0.0)
									{
										sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Font.Color = ColorTranslator.ToOle(Color.Red);
									}
								}
								sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
							}
							else if (periodRatio > -1.0 & baseRatio > -1.0)
							{
								// Other titles compute the ratio change here from the two doubles;
								// for example, 2.5 against a baseline of 2.0 gives 0.5 in green.
								sheet.Cells[row, column] = string.Format(EmbeddedStringLoader.GetString(942277429), periodRatio - baseRatio);
								if (periodRatio > baseRatio)
								{
									sheet.Range[sheet.Cells[row, column], sheet.Cells[row, column]].Font.Color = ColorTranslator.ToOle(Color.Green);
								}
								if (periodRatio < baseRatio)
								{
									sheet.Range[sheet.Cells[row, column], sheet.Cells[row, column]].Font.Color = ColorTranslator.ToOle(Color.Red);
								}
							}
							column++;
						}
						sheet.Cells[row, column] = string.Empty;
						if (isEven)
						{
							SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
						}
						if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
						{
							// For the spanning title, sourceColumn is the first count column and
							// compareColumn the duration column of the same block. These are 5 and
							// 8 at period 0; in later blocks the duration sits at offset 7 and the
							// first count at offset 1, hence column-6 and column.
							int sourceColumn = 0;
							int compareColumn = 0;
							if (period == 0)
							{
								sourceColumn = 5;
								compareColumn = 8;
							}
							else
							{
								sourceColumn = column - 6;
								compareColumn = column;
							}
							sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
							if (matchText != null)
							{
								// The formula is written only when the first count cell's
								// late-bound property is above zero; otherwise the duration cell
								// stays empty.
								if (GetLateBoundValue(sheet.Cells[row, sourceColumn], EmbeddedStringLoader.GetString(942343714)) > 0)
								{
									StringBuilder formulaBuilder = new StringBuilder(EmbeddedStringLoader.GetString(942277843));
									StringBuilder weightBuilder = new StringBuilder(EmbeddedStringLoader.GetString(942277860));
									// Builds one term per row, from firstRow to the row above,
									// joined by '+'. There are two parts, each opened by a fixed
									// prefix and closed with ')', and the two are joined into one
									// formula. Rows 5 to 7, for example, give three terms in each
									// part.
									for (int formulaRow = firstRow; formulaRow <= row - 1; formulaRow++)
									{
										if (formulaRow > firstRow)
										{
											formulaBuilder.Append('+');
											weightBuilder.Append('+');
										}
										formulaBuilder.AppendFormat(EmbeddedStringLoader.GetString(942277869), ModellerUtilities.ToColumnLetters(sourceColumn), formulaRow, ModellerUtilities.ToColumnLetters(compareColumn));
										weightBuilder.AppendFormat(EmbeddedStringLoader.GetString(942277883), ModellerUtilities.ToColumnLetters(sourceColumn), formulaRow);
									}
									formulaBuilder.Append(')');
									weightBuilder.Append(')');
									sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Formula = formulaBuilder.ToString() + weightBuilder.ToString();
									sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
									// Reads back the value Excel computes, so the duration
									// comparisons, and the baseline at period 0, use the formula's
									// result.
									duration = Convert.ToDouble(sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).get_Value(Type.Missing));
									if (period == 0)
									{
										baseDuration = duration;
									}
									// 0.041666... equals 1/24. Durations at or above it get one
									// value of this property, and shorter ones get the other.
									if (duration >= 0.041666666666666664)
									{
										SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942379357), EmbeddedStringLoader.GetString(942379388));
									}
									else
									{
										SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942379357), EmbeddedStringLoader.GetString(942379368));
									}
									if (period > 0)
									{
										if (baseDuration > duration)
										{
											sheet.Range[sheet.Cells[row, column], sheet.Cells[row, column]].Font.Color = ColorTranslator.ToOle(Color.Green);
										}
										if (baseDuration < duration)
										{
											sheet.Range[sheet.Cells[row, column], sheet.Cells[row, column]].Font.Color = ColorTranslator.ToOle(Color.Red);
										}
									}
								}
							}
						}
						else if (period == 0)
						{
							// Other titles store the loaded duration as the baseline at period 0.
							// A value of -999 means none was loaded, so nothing is written.
							baseDuration = duration;
							if (baseDuration != -999.0)
							{
								this.WriteDuration(sheet, row, column, baseDuration);
							}
						}
						else if (duration != -999.0)
						{
							// A later duration is written and coloured against the baseline:
							// shorter is green and longer is red.
							this.WriteDuration(sheet, row, column, duration);
							if (baseDuration != -999.0)
							{
								if (baseDuration > duration)
								{
									sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Font.Color = ColorTranslator.ToOle(Color.Green);
								}
								if (baseDuration < duration)
								{
									sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Font.Color = ColorTranslator.ToOle(Color.Red);
								}
							}
						}
						column++;
						if (period > 0)
						{
							sheet.Cells[row, column] = string.Empty;
							if (isEven)
							{
								SetLateBoundValue(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
							}
							if (CultureInfo.CurrentCulture.CompareInfo.Compare(label.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
							{
								if (matchText != null)
								{
									// The spanning title's duration change reads this block's
									// duration cell and column 8, the period 0 duration column.
									// Each is rounded to the nearest 1/86400 before subtracting;
									// for example, 0.5000070 gives 43200.6, which rounds to 43201
									// and is divided by 86400. The absolute difference is written,
									// and the colour shows the direction.
									double currentValue = Convert.ToDouble(sheet.get_Range(ModellerUtilities.ToColumnLetters(column - 1) + row.ToString(), Type.Missing).get_Value(Type.Missing));
									double targetValue = Convert.ToDouble(sheet.get_Range(ModellerUtilities.ToColumnLetters(8) + row.ToString(), Type.Missing).get_Value(Type.Missing));
									this.WriteDuration(sheet, row, column, Math.Abs(Math.Round(currentValue * 86400.0) / 86400.0 - Math.Round(targetValue * 86400.0) / 86400.0));
									if (targetValue > currentValue)
									{
										sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Font.Color = ColorTranslator.ToOle(Color.Green);
									}
									if (targetValue < currentValue)
									{
										sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Font.Color = ColorTranslator.ToOle(Color.Red);
									}
								}
								sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
							}
							else if (!(baseDuration == -999.0) & !(duration == -999.0))
							{
								// The same rounding and absolute difference apply to other titles,
								// using the stored duration and baseline, both of which must be
								// loaded.
								this.WriteDuration(sheet, row, column, Math.Abs(Math.Round(duration * 86400.0) / 86400.0 - Math.Round(baseDuration * 86400.0) / 86400.0));
								if (baseDuration > duration)
								{
									sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Font.Color = ColorTranslator.ToOle(Color.Green);
								}
								if (baseDuration < duration)
								{
									sheet.get_Range(ModellerUtilities.ToColumnLetters(column) + row.ToString(), Type.Missing).Font.Color = ColorTranslator.ToOle(Color.Red);
								}
							}
							column++;
						}
					}
					// Only labels that produced a row advance row, so skipped labels leave no gap.
					row++;
				}
			}
			// A blank cell in column 1 and an extra increment leave one separator row after the
			// block, even when no row was written.
			sheet.Cells[row, 1] = string.Empty;
			row++;
			// Each collected entry is written with a statement formatted from its rank, code and
			// name. Each runs in its own try, and an exception from one is discarded so the rest
			// still run.
			foreach (ReportEntry pendingEntry in entries)
			{
				try
				{
					command.CommandText = string.Format(EmbeddedStringLoader.GetString(942277751), pendingEntry.GetRank(), pendingEntry.GetCode(), pendingEntry.GetName());
					command.ExecuteNonQuery();
				}
				catch (Exception)
				{
				}
			}
		}
	}
}
