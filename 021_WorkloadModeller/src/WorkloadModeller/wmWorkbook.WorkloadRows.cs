/*
 * Builds a comparison block in an Excel worksheet: one row per workload label, with column groups
 * for a baseline period and for each compared period, filled from SQLite queries.
 * WriteWorkloadRows runs one query per label and period through the shared command, then writes
 * the values, counts, ratios and durations, and colours each later period against the baseline
 * held in local base variables. Two loaded titles mark special rows that run no query; they get
 * worksheet formulas spanning earlier rows instead. SetCellProperty sets cell properties by name
 * at run time. The caller's row counter is advanced past every written row plus one blank spacer
 * row.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Drawing;
using System.Globalization;
using System.Reflection;
using System.Text;
using Microsoft.Office.Interop.Excel;

namespace WorkloadModeller
{
    public partial class wmWorkbook
    {
		/// <summary>
		/// Sets a named property on a COM cell object through late-bound reflection, so property
		/// names and values can be supplied as loaded strings rather than typed members.
		/// </summary>
		private static void SetCellProperty(object cell, string propertyName, object value)
		{
			cell.GetType().InvokeMember(propertyName, BindingFlags.SetProperty, null, cell, new object[] { value });
		}

		/// <summary>
		/// Writes one row per label starting at the row passed by reference, and leaves row
		/// pointing past a trailing blank row. Period 0 fills columns 4–8 (value, count, second
		/// count, ratio, time); each period p from 1 to comparisonCount fills nine columns from 9 +
		/// (p-1)*9, adding a delta column after count, second count, ratio and time. For example,
		/// period 1 uses columns 9–17 and period 2 uses columns 18–26. The command is reused for
		/// every query and must not have another reader still open.
		/// </summary>
		private void WriteWorkloadRows(SQLiteCommand command, Worksheet sheet, ref int row, string category, List<CellLabel> items, List<CellLabel> extraItems, int comparisonCount, string label)
		{
			int column; int period;
			double currentTime;
			SQLiteDataReader reader;
			double baseTime;
			// The working list copies items and extraItems, so the removals and additions below
			// leave the caller's lists unchanged.
			List<CellLabel> labels = new List<CellLabel>();
			labels.AddRange(items);
			if (extraItems.Count > 0)
			{
				labels.AddRange(extraItems);
			}
			bool shade;
			int baseCount; int baseSecondCount; int currentCount; int currentSecondCount;
			double baseRatio; double currentRatio;
			string rowTitle;
			int startRow; int index; int sumRow; double value; int count; int secondCount; int weightColumn;
			bool isPrefixed;
			StringBuilder numerator; StringBuilder denominator;
			double baseValue;
			StringBuilder query;
			double difference;
			int valueColumn;
			double currentValue; double referenceValue;
			bool skip; bool basePrefixed;
			double periodValue;
			int lastPeriod; int lastRow;
			// Walks backwards, so removing an entry does not shift the indices still to be
			// visited; labels matching either loaded title are dropped.
			for (index = labels.Count - 1; index >= 0; index--)
			{
				if ((CultureInfo.CurrentCulture.CompareInfo.Compare(labels[index].GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0) | (CultureInfo.CurrentCulture.CompareInfo.Compare(labels[index].GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277522), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0))
				{
					labels.Remove(labels[index]);
				}
			}
			// Three fixed labels with count -1 are appended after the caller's labels. A count of
			// -1 means column 3 and the count filter in the query are both left out.
			labels.Add(new CellLabel(EmbeddedStringLoader.GetString(942277538), -1));
			labels.Add(new CellLabel(EmbeddedStringLoader.GetString(942308995), -1));
			labels.Add(new CellLabel(EmbeddedStringLoader.GetString(942298548), -1));
			// First row of this group. The rows that span the whole group build their formulas
			// from here down to the row just above themselves.
			startRow = row;
			foreach (CellLabel item in labels)
			{
				skip = false;
				// A label with this one title is written only when the category matches a second
				// loaded value; otherwise no row is used for it.
				if ((CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277564), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0) & (CultureInfo.CurrentCulture.CompareInfo.Compare(category.ToUpper(), EmbeddedStringLoader.GetString(942306330), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) != 0))
				{
					skip = true;
				}
				if (!skip)
				{
					if (!string.IsNullOrWhiteSpace(label))
					{
						sheet.Cells[row, 1] = label;
					}
					sheet.Cells[row, 2] = item.GetTitle();
					if (item.GetCount() > 0)
					{
						sheet.Cells[row, 3] = item.GetCount();
					}
					// The baseline figures from period 0 are kept across the period loop so later
					// periods can be compared with them. -1 marks a missing value or count, and
					// -999 marks a missing time.
					baseValue = -1;
					baseCount = -1;
					baseSecondCount = -1;
					baseRatio = -1;
					basePrefixed = false;
					baseTime = -999;
					// The loop bound is inclusive, so comparisonCount = 2 gives three blocks: the
					// baseline and two compared periods.
					for (period = 0, lastPeriod = comparisonCount; period <= lastPeriod; period++)
					{
						// Even periods (0, 2, 4, …) are shaded, which alternates the look of
						// neighbouring column blocks.
						shade = ((period & 1) == 0);
						// The values for each period are reset here, so a period whose query
						// returns no row shows blanks rather than the previous period's figures.
						periodValue = -1;
						currentCount = -1;
						currentSecondCount = -1;
						currentRatio = -1;
						rowTitle = (string.Empty);
						value = -1;
						count = -1;
						secondCount = -1;
						isPrefixed = false;
						currentTime = -999;

						// The two special titles never query the database; their cells are filled
						// from formulas over the rows above them.
						if ((CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) != 0) & (CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) != 0))
						{
							// Single quotes are doubled because category, title and label are
							// placed inside the query text. The count filter and label filter are
							// added only when those values are present.
							query = new StringBuilder(string.Format(EmbeddedStringLoader.GetString(942279710), period, category.Replace("'", "''"), item.GetTitle().Replace("'", "''")));
							if (item.GetCount() > 0)
							{
								query.Append(string.Format(EmbeddedStringLoader.GetString(942280117), item.GetCount()));
							}
							if (!string.IsNullOrWhiteSpace(label))
							{
								query.Append(string.Format(EmbeddedStringLoader.GetString(942277468), label.Replace("'", "''")));
							}
							command.CommandText = (query.ToString());
							reader = command.ExecuteReader();
							if (reader.HasRows)
							{
								// Only the first result row is read. Its columns are, in order:
								// row title, value, count, second count, a flag text, and time. A
								// NULL column keeps its sentinel.
								reader.Read();
								if (!reader.IsDBNull(0))
								{
									rowTitle = reader.GetString(0);
								}
								if (!reader.IsDBNull(1))
								{
									value = reader.GetDouble(1);
								}
								if (!reader.IsDBNull(2))
								{
									count = reader.GetInt32(2);
								}
								if (!reader.IsDBNull(3))
								{
									secondCount = reader.GetInt32(3);
								}
								if (!reader.IsDBNull(4))
								{
									// The flag is true only when column 4 equals one loaded
									// string, compared case-insensitively.
									isPrefixed = (CultureInfo.CurrentCulture.CompareInfo.Compare(reader.GetString(4), EmbeddedStringLoader.GetString(942305470), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0);
								}
								if (!reader.IsDBNull(5))
								{
									currentTime = reader.GetDouble(5);
								}
							}
							reader.Close();
						}
						// A title returned by the query overrides the group label written in
						// column 1.
						if (!string.IsNullOrEmpty(rowTitle))
						{
							sheet.Cells[row, 1] = rowTitle;
						}
						column = 4;

						if (period > 0)
						{
							column = 9 + (period - 1) * 9;
						}
						// Each cell is cleared before it is written, so a missing value leaves an
						// empty cell.
						sheet.Cells[row, column] = string.Empty;
						if (shade)
						{
							SetCellProperty(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
						}
						// Only values above -1 are shown. A prefixed value becomes right-aligned
						// text, so it lines up like the numbers around it.
						if (value > -1)
						{
							if (isPrefixed)
							{
								sheet.Cells[row, column] = EmbeddedStringLoader.GetString(942363166) + value.ToString();
								sheet.Cells[row, column].HorizontalAlignment = XlHAlign.xlHAlignRight;
							}
							else
							{
								sheet.Cells[row, column] = value;
							}
							if (period == 0)
							{
								baseValue = value;
								basePrefixed = isPrefixed;
							}
							else
							{
								periodValue = value;
								// A later period is marked red when its value or its prefix flag
								// differs from the baseline. No mark is made when the baseline had
								// no value.
								if (baseValue > -1 & (baseValue != periodValue | (basePrefixed != isPrefixed)))
								{
									sheet.Cells[row, column].Interior.Color = ColorTranslator.ToOle(Color.Red);
								}
							}
						}
						column++;
						sheet.Cells[row, column] = string.Empty;
						if (shade)
						{
							SetCellProperty(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
						}
						// For the first special title, the formula spans the two rows directly
						// above, and the first-column cell of the row above is copied into this
						// row.
						if ((CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0))
						{
							sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Formula = String.Format(EmbeddedStringLoader.GetString(942277483), ModellerUtilities.ToColumnLetters(column), row - 2, row - 1);
							sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
							if (period == 0)
							{
								sheet.Cells[row, 1] = sheet.Cells[row - 1, 1];
							}
						}
						else if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0)
						{
							// For the second special title, the formula spans every row from
							// startRow to the row above, which makes it the closing row of the
							// group.
							sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Formula = String.Format(EmbeddedStringLoader.GetString(942277483), ModellerUtilities.ToColumnLetters(column), startRow, row - 1);
							sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
							if (period == 0)
							{
								sheet.Cells[row, 1] = sheet.Cells[row - 1, 1];
							}
						}
						else
						{
							if (count != -1)
							{
								sheet.Cells[row, column] = count;
								if (period == 0)
								{
									baseCount = count;
								}
								else
								{
									currentCount = count;
								}
							}
						}
						column++;
						if (period > 0)
						{
							sheet.Cells[row, column] = string.Empty;
							if (shade)
							{
								SetCellProperty(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
							}
							if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0)
							{
								ApplyStatusFormat(sheet, row - 2, row, column, true);
							}
							else if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0)
							{
								ApplyStatusFormat(sheet, startRow, row, column, true);
							}
							else
							{
								// A rise in the first count from the baseline is shaded red and a
								// fall green. Example: base 10 and current 12 writes 2 on red.
								if (currentCount != -1 & baseCount > -1)
								{
									sheet.Cells[row, column] = currentCount - baseCount;
									if (currentCount > baseCount)
									{
										sheet.Cells[row, column].Interior.Color = ColorTranslator.ToOle(Color.Red);
									}
									if (currentCount < baseCount)
									{
										sheet.Cells[row, column].Interior.Color = ColorTranslator.ToOle(Color.Green);
									}
								}
							}
							column++;
						}
						// Second-count column. For the closing row it gets a group-spanning
						// formula, just like the count column.
						sheet.Cells[row, column] = string.Empty;
						if (shade)
						{
							SetCellProperty(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
						}
						if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) != 0)
						{
							if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0)
							{
								sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Formula = String.Format(EmbeddedStringLoader.GetString(942277483), ModellerUtilities.ToColumnLetters(column), startRow, row - 1);
								sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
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
									currentSecondCount = secondCount;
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
							if (shade)
							{
								SetCellProperty(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
							}
							if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277518), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) != 0)
							{
								if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0)
								{
									ApplyStatusFormat(sheet, startRow, row, column, false);
								}
								else if (currentSecondCount != -1 & baseSecondCount > -1)
								{
									// The second-count delta uses the opposite colours from the
									// first count: a rise is green and a fall is red.
									sheet.Cells[row, column] = currentSecondCount - baseSecondCount;
									if (currentSecondCount > baseSecondCount)
									{
										sheet.Cells[row, column].Interior.Color = ColorTranslator.ToOle(Color.Green);
									}
									if (currentSecondCount < baseSecondCount)
									{
										sheet.Cells[row, column].Interior.Color = ColorTranslator.ToOle(Color.Red);
									}
								}
							}
							column++;
						}
						sheet.Cells[row, column] = string.Empty;
						if (shade)
						{
							SetCellProperty(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
						}

						SetCellProperty(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942277389), EmbeddedStringLoader.GetString(942379285));
						// Ratio column for the closing row. It is 0 when the count cell is 0;
						// otherwise a template formula is built from this row's second-count and
						// count cells. In period 0 these sit at column-1 and column-2; in later
						// periods they sit at column-2 and column-4 because of the delta columns
						// between them.
						if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0)
						{
							if (period == 0)
							{
								if (sheet.Range[ModellerUtilities.ToColumnLetters(column - 2) + row.ToString()].Value == 0)
								{
									sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Value = 0;
								}
								else
								{
									sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Formula = String.Format(EmbeddedStringLoader.GetString(942277400), ModellerUtilities.ToColumnLetters(column - 1), row, ModellerUtilities.ToColumnLetters(column - 2));
								}
								sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
							}
							else
							{
								if (rowTitle != null)
								{
									if (sheet.Range[ModellerUtilities.ToColumnLetters(column - 4) + row.ToString()].Value == 0)
									{
										sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Value = 0;
									}
									else
									{
										sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Formula = String.Format(EmbeddedStringLoader.GetString(942277400), ModellerUtilities.ToColumnLetters(column - 2), row, ModellerUtilities.ToColumnLetters(column - 4));
									}
								}
								sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
							}
						}
						else
						{
							if (period == 0)
							{
								// A ratio needs both counts. 0 over 0 is set to 0. A zero count
								// with a non-zero second count divides in floating point and gives
								// infinity instead of throwing. Example: count 4 and second 3
								// gives 0.75.
								if (!(baseCount == -1 | baseSecondCount == -1))
								{
									if (baseCount == 0 & baseSecondCount == 0)
									{
										baseRatio = 0;
									}
									else
									{
										baseRatio = (double)baseSecondCount / (double)baseCount;
									}
									sheet.Cells[row, column] = string.Format(EmbeddedStringLoader.GetString(942277429), baseRatio);
								}
							}
							else
							{
								if (!(currentCount == -1 | currentSecondCount == -1))
								{
									if (currentCount == 0 & currentSecondCount == 0)
									{
										currentRatio = 0;
									}
									else
									{
										currentRatio = (double)currentSecondCount / (double)currentCount;
									}
									sheet.Cells[row, column] = string.Format(EmbeddedStringLoader.GetString(942277429), currentRatio);
								}
							}
						}
						column++;
						if (period > 0)
						{
							sheet.Cells[row, column] = string.Empty;
							if (shade)
							{
								SetCellProperty(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
							}

							SetCellProperty(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942277389), EmbeddedStringLoader.GetString(942379285));
							if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0)
							{
								if (rowTitle != null)
								{
									// The closing row's ratio delta compares this period's ratio
									// cell with the baseline ratio in column 7. The value Excel
									// computes is read back so the font can be coloured green for
									// positive and red for negative.
									sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Formula = String.Format(EmbeddedStringLoader.GetString(942277830), ModellerUtilities.ToColumnLetters(column - 1), row, ModellerUtilities.ToColumnLetters(7));
									difference = Convert.ToDouble(sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Value);
									if (difference > 0)
									{
										sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Font.Color = (ColorTranslator.ToOle(Color.Green));
									}
									if (difference < 0)
									{
										sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Font.Color = (ColorTranslator.ToOle(Color.Red));
									}
								}
								sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
							}
							else
							{
								// In an ordinary row the ratio delta is written only when both
								// ratios exist. A higher ratio than the baseline is green.
								if (currentRatio > -1 & baseRatio > -1)
								{
									sheet.Cells[row, column] = string.Format(EmbeddedStringLoader.GetString(942277429), currentRatio - baseRatio);
									if (currentRatio > baseRatio)
									{
										sheet.Cells[row, column].Interior.Color = ColorTranslator.ToOle(Color.Green);
									}
									if (currentRatio < baseRatio)
									{
										sheet.Cells[row, column].Interior.Color = ColorTranslator.ToOle(Color.Red);
									}
								}
							}
							column++;
						}
						sheet.Cells[row, column] = string.Empty;
						if (shade)
						{
							SetCellProperty(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
						}
						// Time column for the closing row. For each group row, the formula pairs
						// the count cell (column 5 in period 0, column-6 later) with the time cell
						// of that row in the numerator, and puts the count cell alone in the
						// denominator. Terms are joined by '+' and each part is closed with ')'.
						if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0)
						{
							weightColumn = 0;
							valueColumn = 0;
							if (period == 0)
							{
								weightColumn = 5;
								valueColumn = 8;
							}
							else
							{
								weightColumn = column - 6;
								valueColumn = column;
							}
							if (rowTitle != null)
							{
								// The formula is built only when this row's count cell is
								// positive, which keeps the denominator from being zero. Otherwise
								// the cell keeps only its border.
								if (sheet.Range[ModellerUtilities.ToColumnLetters(weightColumn) + row.ToString()].Value > 0)
								{
									numerator = new StringBuilder(EmbeddedStringLoader.GetString(942277843));
									denominator = new StringBuilder(EmbeddedStringLoader.GetString(942277860));
									for (sumRow = startRow, lastRow = row - 1; sumRow <= lastRow; sumRow++)
									{
										if (sumRow > startRow)
										{
											numerator.Append('+');
											denominator.Append('+');
										}
										numerator.AppendFormat(EmbeddedStringLoader.GetString(942277869), ModellerUtilities.ToColumnLetters(weightColumn), sumRow, ModellerUtilities.ToColumnLetters(valueColumn));
										denominator.AppendFormat(EmbeddedStringLoader.GetString(942277883), ModellerUtilities.ToColumnLetters(weightColumn), sumRow);
									}
									numerator.Append(')');
									denominator.Append(')');
									sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Formula = numerator.ToString() + denominator.ToString();
									sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
									// The computed result is read back from Excel. It becomes the
									// baseline time in period 0 and is compared with the baseline
									// in later periods, where a shorter time is green.
									currentTime = Convert.ToDouble(sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Value);
									if (period == 0)
									{
										baseTime = currentTime;
									}
									// Excel times are fractions of a day, so 1/24 is one hour.
									// Values of at least one hour get a different format value
									// from shorter ones.
									if (currentTime >= (1.0 / 24.0))
									{
										SetCellProperty(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942379357), EmbeddedStringLoader.GetString(942379388));
									}
									else
									{
										SetCellProperty(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942379357), EmbeddedStringLoader.GetString(942379368));
									}
									if (period > 0)
									{
										if (baseTime > currentTime)
										{
											sheet.Cells[row, column].Interior.Color = ColorTranslator.ToOle(Color.Green);
										}
										if (baseTime < currentTime)
										{
											sheet.Cells[row, column].Interior.Color = ColorTranslator.ToOle(Color.Red);
										}
									}
								}
							}
							sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
						}
						else
						{
							// In an ordinary row, the time comes straight from the query and is
							// written only when the query supplied one.
							if (period == 0)
							{
								baseTime = currentTime;
								if (baseTime != -999)
								{
									WriteDuration(sheet, row, column, baseTime);
								}
							}
							else
							{
								if (currentTime != -999)
								{
									WriteDuration(sheet, row, column, currentTime);
									if (baseTime != -999)
									{
										if (baseTime > currentTime)
										{
											sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Font.Color = (ColorTranslator.ToOle(Color.Green));
										}
										if (baseTime < currentTime)
										{
											sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Font.Color = (ColorTranslator.ToOle(Color.Red));
										}
									}
								}
							}
						}
						column++;
						if (period > 0)
						{
							sheet.Cells[row, column] = string.Empty;
							if (shade)
							{
								SetCellProperty(sheet.Cells[row, column], EmbeddedStringLoader.GetString(942278949), EmbeddedStringLoader.GetString(942306636));
							}
							if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.GetTitle().ToUpper(), EmbeddedStringLoader.GetString(942277442), CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth | CompareOptions.IgnoreCase) == 0)
							{
								if (rowTitle != null)
								{
									currentValue = Convert.ToDouble(sheet.Range[ModellerUtilities.ToColumnLetters(column - 1) + row.ToString()].Value);
									referenceValue = Convert.ToDouble(sheet.Range[ModellerUtilities.ToColumnLetters(8) + row.ToString()].Value);
									// Each time is rounded to whole seconds before subtracting: x
									// * 86400 is rounded, then divided back by 86400. Only the
									// size of the gap is written, and the font colour shows the
									// direction. Example: times of 0.5 and 0.25 days give a gap of
									// 0.25 days (six hours).
									WriteDuration(sheet, row, column, System.Math.Abs(System.Math.Round(currentValue * 24.0 * 60.0 * 60.0) / (24.0 * 60.0 * 60.0) - System.Math.Round(referenceValue * 24.0 * 60.0 * 60.0) / (24.0 * 60.0 * 60.0)));
									if (referenceValue > currentValue)
									{
										sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Font.Color = (ColorTranslator.ToOle(Color.Green));
									}
									if (referenceValue < currentValue)
									{
										sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Font.Color = (ColorTranslator.ToOle(Color.Red));
									}
								}
								sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
							}
							else
							{
								// The time delta for an ordinary row is written only when both the
								// baseline and the current time exist. Less time than the baseline
								// is green.
								if (!(baseTime == -999 | currentTime == -999))
								{
									if (baseTime == -999)
									{
										baseTime = 0;
									}
									if (currentTime == -999)
									{
										currentTime = 0;
									}
									WriteDuration(sheet, row, column, System.Math.Abs(System.Math.Round(currentTime * 24.0 * 60.0 * 60.0) / (24.0 * 60.0 * 60.0) - System.Math.Round(baseTime * 24.0 * 60.0 * 60.0) / (24.0 * 60.0 * 60.0)));
									if (baseTime > currentTime)
									{
										sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Font.Color = (ColorTranslator.ToOle(Color.Green));
									}
									if (baseTime < currentTime)
									{
										sheet.Range[ModellerUtilities.ToColumnLetters(column) + row.ToString()].Font.Color = (ColorTranslator.ToOle(Color.Red));
									}
								}
							}
							column++;
						}
					}
					// The row advances only for labels that were written, so skipped labels leave
					// no gap.
					row = row + 1;
				}
			}
			// One blank row is left after the group, so the next group the caller writes starts
			// after a gap.
			sheet.Cells[row, 1] = string.Empty;
			row = row + 1;
		}
    }
}
