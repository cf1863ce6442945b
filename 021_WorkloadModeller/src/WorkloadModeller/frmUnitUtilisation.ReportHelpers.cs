/*
 * Builds worksheet headers, statistics and lookup data for the unit utilisation reports produced
 * by this form. WriteUtilisationSheet and WriteReportHeader lay out header rows on a worksheet and
 * then hand the next free row to ModellerUtilities.WriteFilterSummary. CountIncidentsByWeekday,
 * CalculateStatistics and BuildFormula produce the figures and formulas for the report body.
 * GetMaxUsedRows, IndexOfIgnoreCase, LoadLookupData and GetVehicleClass support lookups across
 * sheets and vehicle lists; GetVehicleClass reuses caller-owned lists as a cache between calls.
 */
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.UserInterface;
using Talbenor.WorkloadModeller.Utilities;
using Microsoft.Office.Interop.Excel;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Windows.Forms;
using DbSelect = Talbenor.WorkloadModeller.Database.Select;

namespace WorkloadModeller
{
	public partial class frmUnitUtilisation : Form
	{
		/// <summary>
		/// Holds the dynamic call sites used by GetMaxUsedRows. Each site is created on first use
		/// and then kept in a static field, so later calls reuse the same binding.
		/// </summary>
		private static class UsedRowsCallSites
		{
			/// <summary>
			/// Converts the final dynamic result to an int.
			/// </summary>
			public static System.Runtime.CompilerServices.CallSite<Func<System.Runtime.CompilerServices.CallSite, object, int>> ConvertToInt;
			/// <summary>
			/// Invokes a static member of System.Convert, named by an embedded string, on a dynamic
			/// value.
			/// </summary>
			public static System.Runtime.CompilerServices.CallSite<Func<System.Runtime.CompilerServices.CallSite, Type, object, object>> InvokeConvert;
			/// <summary>
			/// Reads a member, named by an embedded string, from the object returned for a sheet.
			/// </summary>
			public static System.Runtime.CompilerServices.CallSite<Func<System.Runtime.CompilerServices.CallSite, object, object>> GetCellMember;
			/// <summary>
			/// Invokes a member, named by an embedded string, on a worksheet object, passing the
			/// row and the column.
			/// </summary>
			public static System.Runtime.CompilerServices.CallSite<Func<System.Runtime.CompilerServices.CallSite, object, long, int, object>> InvokeOnSheet;
		}

		/// <summary>
		/// Writes the utilisation report header starting at row 1: a title, the interval, the scope
		/// of rows shown, the threshold, and the current date and time. An optional database block
		/// follows, then the filter summary. With a database name the filter summary starts at row
		/// 10; without one it starts at row 8.
		/// </summary>
		private void WriteUtilisationSheet(Worksheet sheet, int intervalMinutes, bool showAll, double threshold, string databaseName)
		{
			int row;

			row = 1;

			sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942388315);
			row = row + 1;
			sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942388347);

			string intervalText;

			intervalText = string.Empty;

			// Intervals of 60 and 1 minutes get their own fixed text. Any other value is shown as
			// the number followed by a suffix, so 15 becomes "15" plus that suffix.
			if (intervalMinutes == 60)
			{
				intervalText = EmbeddedStringLoader.GetString(942388246);
			}
			else if (intervalMinutes == 1)
			{
				intervalText = EmbeddedStringLoader.GetString(942388251);
			}
			else
			{
				intervalText = intervalMinutes.ToString() + EmbeddedStringLoader.GetString(942388266);
			}

			sheet.Cells[row, 2] = intervalText;
			row = row + 1;
			sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942388281);

			if (showAll)
			{
				sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942388692);
			}
			else
			{
				// When only some rows are shown, the interval text built above is placed inside
				// the description, so this step depends on intervalText being set first.
				sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942388658) + intervalText + EmbeddedStringLoader.GetString(942388483);
			}

			row = row + 1;
			sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942388516);

			// The threshold is formatted into the text only when it is above zero; zero or a
			// negative value gets the fixed alternative text.
			if (threshold > 0)
			{
				sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942388529) + string.Format(EmbeddedStringLoader.GetString(942388105), threshold) + EmbeddedStringLoader.GetString(942388939);
			}
			else
			{
				sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942388987);
			}

			row = row + 1;
			sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942380215);
			sheet.Cells[row, 2] = System.DateTime.Now.ToString(EmbeddedStringLoader.GetString(942354283));
			// The cell is left-aligned so the date text lines up with the labels above it.
			sheet.Cells[row, 2].HorizontalAlignment = XlHAlign.xlHAlignLeft;
			row = row + 1;
			sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942380106);
			sheet.Cells[row, 2] = System.DateTime.Now.ToString(EmbeddedStringLoader.GetString(942346171));
			sheet.Cells[row, 2].HorizontalAlignment = XlHAlign.xlHAlignLeft;
			if (String.IsNullOrEmpty(databaseName) == false)
			{
				row = row + 2;
				sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942344537);

				// The comparison is made on the upper-cased name, so the prefix match ignores
				// case. Names that match get a fixed label, and all other names are written out
				// after a label.
				if (databaseName.ToUpper().StartsWith(EmbeddedStringLoader.GetString(942388899)))
				{
					sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942380038);
				}
				else
				{
					sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942362020) + databaseName;
				}

				sheet.Cells[row, 4] = EmbeddedStringLoader.GetString(942405919);
				sheet.Cells[row, 5] = ModellerUtilities.Database.Description;
			}

			row = row + 2;

			string filterText;

			filterText = null;
			// The filter date is passed as default(DateTime) here, while WriteReportHeader passes
			// its caller's date. The returned row is the row after the summary and sets the range
			// that is auto-fitted.
			row = ModellerUtilities.WriteFilterSummary(gisDesktop, sheet, row, ref filterText, default(DateTime));
			sheet.Range[EmbeddedStringLoader.GetString(942388914), EmbeddedStringLoader.GetString(942384077) + row.ToString()].EntireColumn.AutoFit();
		}

		/// <summary>
		/// Fills dayCounts: index 0 holds the number of days in the date range, and indexes 1 to 7
		/// hold how many of those days fall on each weekday, with Sunday at 1. The array needs at
		/// least eight elements, because the clearing loop writes indexes 0 through 7.
		/// </summary>
		private void CountIncidentsByWeekday(ref int[] dayCounts)
		{
			int index;

			index = 0;

			do
			{
				dayCounts[index] = 0;
				index = index + 1;
			} while (index <= 7);

			DateTime? firstDate;
			DateTime? lastDate;

			ModellerUtilities.Database.GetHistoricIncidentDateRange(out firstDate, out lastDate);

			// If either end of the historic range is missing, the method returns here and all
			// counts stay at zero.
			if ((firstDate.HasValue == false) || (lastDate.HasValue == false))
			{
				return;
			}

			DateTime startDate;
			DateTime endDate;

			startDate = firstDate.Value;
			endDate = lastDate.Value;

			// A profile setting can replace the database start date. This happens only when its
			// flag equals the expected value and the stored date is not empty. The stored text
			// goes through FormatAccessDate before it is parsed.
			if (DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942388923), EmbeddedStringLoader.GetString(942360668)) == EmbeddedStringLoader.GetString(942360601)
				&& DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942388860), string.Empty) != string.Empty)
			{
				startDate = System.Convert.ToDateTime(ModellerUtilities.FormatAccessDate(DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942388860), string.Empty)));
			}

			if (DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942388776), EmbeddedStringLoader.GetString(942360668)) == EmbeddedStringLoader.GetString(942360601)
				&& DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942389216), string.Empty) != string.Empty)
			{
				endDate = System.Convert.ToDateTime(ModellerUtilities.FormatAccessDate(DesktopBridge.GetProfileString(gisDesktop, EmbeddedStringLoader.GetString(942389216), string.Empty)));
			}

			// The whole days between start and end are kept, with any fraction dropped. A 10.5-day
			// span gives 10, and the loop then visits offsets 0 to 9. A negative span leaves the
			// weekday counts at zero.
			dayCounts[0] = (int)(endDate - startDate).TotalDays;
			index = 0;

			int lastDay;

			lastDay = dayCounts[0] - 1;

			if (lastDay >= index)
			{
				do
				{
					DateTime day;
					int weekday;

					day = startDate.AddDays((double)index);
					// DayOfWeek runs from 0 (Sunday) to 6, so adding 1 maps the days to slots 1 to
					// 7 and keeps slot 0 for the total.
					weekday = (int)day.DayOfWeek + 1;
					dayCounts[weekday] = dayCounts[weekday] + 1;
					index = index + 1;
				} while (index <= lastDay);
			}
		}

		/// <summary>
		/// Returns a formula string of the form "=name(...)". Inside it, seven references to the
		/// same cell, each built from the column letters and row number, are joined by embedded
		/// separator strings.
		/// </summary>
		private string BuildFormula(string functionName, long row, int column)
		{
			string columnLetters = ModellerUtilities.ToColumnLetters(column);
			string rowText = row.ToString();

			System.Text.StringBuilder formula = new System.Text.StringBuilder();

			formula.Append('=');
			formula.Append(functionName);
			formula.Append('(');
			formula.Append(EmbeddedStringLoader.GetString(942389139));
			formula.Append(columnLetters);
			formula.Append(rowText);
			formula.Append(EmbeddedStringLoader.GetString(942389153));
			formula.Append(columnLetters);
			formula.Append(rowText);
			formula.Append(EmbeddedStringLoader.GetString(942389168));
			formula.Append(columnLetters);
			formula.Append(rowText);
			formula.Append(EmbeddedStringLoader.GetString(942389056));
			formula.Append(columnLetters);
			formula.Append(rowText);
			formula.Append(EmbeddedStringLoader.GetString(942389074));
			formula.Append(columnLetters);
			formula.Append(rowText);
			formula.Append(EmbeddedStringLoader.GetString(942389091));
			formula.Append(columnLetters);
			formula.Append(rowText);
			formula.Append(EmbeddedStringLoader.GetString(942389106));
			formula.Append(columnLetters);
			formula.Append(rowText);
			formula.Append(')');

			return formula.ToString();
		}

		/// <summary>
		/// Computes the mean, minimum, maximum and sample standard deviation of the first count
		/// values. The deviation divides by count minus 1. For 2, 4 and 6 the mean is 4, the
		/// squared differences add up to 8, 8 divided by 2 is 4, and the square root gives 2.
		/// </summary>
		private void CalculateStatistics(int[] values, int count, ref double mean, ref double standardDeviation, ref int minimum, ref int maximum)
		{
			mean = 0;

			// When count is zero, only mean is reset to 0; standardDeviation, minimum and maximum
			// keep the values the caller passed in.
			if (count == 0)
			{
				return;
			}

			minimum = values[0];
			maximum = values[0];

			int index;

			index = 0;

			int lastIndex;

			lastIndex = count - 1;

			if (lastIndex >= index)
			{
				do
				{
					mean = mean + (double)values[index];
					if (values[index] > maximum)
					{
						maximum = values[index];
					}

					if (values[index] < minimum)
					{
						minimum = values[index];
					}

					index = index + 1;
				} while (index <= lastIndex);
			}

			// The first loop sets minimum, maximum and the sum together. The mean has to be final
			// before the second loop measures each value against it.
			mean = mean / (double)count;

			double squaredDifferences;

			squaredDifferences = 0;
			index = 0;

			if (lastIndex >= index)
			{
				do
				{
					squaredDifferences = squaredDifferences + System.Math.Pow((double)values[index] - mean, 2);
					index = index + 1;
				} while (index <= lastIndex);
			}

			standardDeviation = System.Math.Pow(squaredDifferences / (double)(count - 1), 0.5);
		}

		/// <summary>
		/// Looks at worksheets 2 through 8, seven sheets, using Excel's 1-based index. For each
		/// sheet it reads a value tied to the given row and column through dynamic calls, converts
		/// it to an int and keeps the largest. If no sheet gives a value above 0, it returns 0.
		/// </summary>
		private int GetMaxUsedRows(Workbook workbook, long row, int column)
		{
			int maxRows;

			maxRows = 0;

			int sheetIndex;

			sheetIndex = 2;

			do
			{
				int rows;

				if (UsedRowsCallSites.ConvertToInt == null)
				{
					UsedRowsCallSites.ConvertToInt = System.Runtime.CompilerServices.CallSite<Func<System.Runtime.CompilerServices.CallSite, object, int>>.Create(Microsoft.CSharp.RuntimeBinder.Binder.Convert(Microsoft.CSharp.RuntimeBinder.CSharpBinderFlags.None, typeof(int), typeof(frmUnitUtilisation)));
				}

				if (UsedRowsCallSites.InvokeConvert == null)
				{
					UsedRowsCallSites.InvokeConvert = System.Runtime.CompilerServices.CallSite<Func<System.Runtime.CompilerServices.CallSite, Type, object, object>>.Create(Microsoft.CSharp.RuntimeBinder.Binder.InvokeMember(Microsoft.CSharp.RuntimeBinder.CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942388995), null, typeof(frmUnitUtilisation), new Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfo[] { Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfo.Create(Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfoFlags.UseCompileTimeType | Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfoFlags.IsStaticType, null), Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfo.Create(Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfoFlags.None, null) }));
				}

				if (UsedRowsCallSites.GetCellMember == null)
				{
					UsedRowsCallSites.GetCellMember = System.Runtime.CompilerServices.CallSite<Func<System.Runtime.CompilerServices.CallSite, object, object>>.Create(Microsoft.CSharp.RuntimeBinder.Binder.GetMember(Microsoft.CSharp.RuntimeBinder.CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942389009), typeof(frmUnitUtilisation), new Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfo[] { Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfo.Create(Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfoFlags.None, null) }));
				}

				if (UsedRowsCallSites.InvokeOnSheet == null)
				{
					UsedRowsCallSites.InvokeOnSheet = System.Runtime.CompilerServices.CallSite<Func<System.Runtime.CompilerServices.CallSite, object, long, int, object>>.Create(Microsoft.CSharp.RuntimeBinder.Binder.InvokeMember(Microsoft.CSharp.RuntimeBinder.CSharpBinderFlags.None, EmbeddedStringLoader.GetString(942389029), null, typeof(frmUnitUtilisation), new Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfo[] { Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfo.Create(Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfoFlags.None, null), Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfo.Create(Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfoFlags.UseCompileTimeType, null), Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfo.Create(Microsoft.CSharp.RuntimeBinder.CSharpArgumentInfoFlags.UseCompileTimeType, null) }));
				}

				object sheetObject = workbook.Worksheets[sheetIndex];

				// The calls run from the inside out: invoke on the sheet with row and column, read
				// a member of the result, pass that through System.Convert, then convert to int.
				rows = UsedRowsCallSites.ConvertToInt.Target(UsedRowsCallSites.ConvertToInt, UsedRowsCallSites.InvokeConvert.Target(UsedRowsCallSites.InvokeConvert, typeof(System.Convert), UsedRowsCallSites.GetCellMember.Target(UsedRowsCallSites.GetCellMember, UsedRowsCallSites.InvokeOnSheet.Target(UsedRowsCallSites.InvokeOnSheet, sheetObject, row, column))));
				if (rows > maxRows)
				{
					maxRows = rows;
				}

				sheetIndex = sheetIndex + 1;
			} while (sheetIndex <= 8);

			return maxRows;
		}

		/// <summary>
		/// Returns the zero-based position of the first item equal to text under the current
		/// culture, ignoring case, kana type and width, or -1 if there is none. Null on either side
		/// is treated as an empty string. Every item is cast to string as the loop runs.
		/// </summary>
		private int IndexOfIgnoreCase(ArrayList items, string text)
		{
			int position;

			position = 0;

			foreach (string item in items)
			{
				if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Compare(item ?? string.Empty, text ?? string.Empty, System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
				{
					return position;
				}

				position = position + 1;
			}

			return -1;
		}

		/// <summary>
		/// Clears and refills two parallel lists from one query, so position i in ids always
		/// matches position i in descriptions. If the query returns null, both lists stay empty.
		/// </summary>
		private void LoadLookupData(string primaryFilter, string secondaryFilter, ArrayList ids, ArrayList descriptions)
		{
			ids.Clear();
			descriptions.Clear();

			System.Data.DataTable table;
			int index;
			int lastIndex;

			table = ModellerUtilities.Database.GetData(DbSelect.TLSystemVehicleIDsList, primaryFilter, secondaryFilter);

			if (table == null)
			{
				return;
			}

			index = 0;
			lastIndex = table.Rows.Count - 1;

			if (lastIndex >= index)
			{
				do
				{
					ids.Add(table.Rows[index][0]);
					// A null description is stored as an empty string, so the two lists keep the
					// same length.
					if (table.Rows[index][1] != DBNull.Value)
					{
						descriptions.Add(table.Rows[index][1]);
					}
					else
					{
						descriptions.Add(string.Empty);
					}

					index = index + 1;
				} while (index <= lastIndex);
			}
		}

		/// <summary>
		/// Uses the same layout as the lower part of WriteUtilisationSheet but writes a
		/// caller-supplied title in row 1 and passes filterDate on to the filter summary. The
		/// database block, when present, sits at row 5, and the filter summary starts at row 7, or
		/// at row 5 without it.
		/// </summary>
		private void WriteReportHeader(Desktop desktop, Worksheet sheet, string title, string databaseName, DateTime filterDate)
		{
			int row;

			row = 1;
			sheet.Cells[row, 1] = title;
			row = row + 1;
			sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942380215);
			sheet.Cells[row, 2] = System.DateTime.Now.ToString(EmbeddedStringLoader.GetString(942354283));
			sheet.Cells[row, 2].HorizontalAlignment = XlHAlign.xlHAlignLeft;
			row = row + 1;
			sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942380106);
			sheet.Cells[row, 2] = System.DateTime.Now.ToString(EmbeddedStringLoader.GetString(942346171));
			sheet.Cells[row, 2].HorizontalAlignment = XlHAlign.xlHAlignLeft;
			if (String.IsNullOrEmpty(databaseName) == false)
			{
				row = row + 2;
				sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942344537);

				if (databaseName.ToUpper().StartsWith(EmbeddedStringLoader.GetString(942388899)))
				{
					sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942380038);
				}
				else
				{
					sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942362020) + databaseName;
				}

				sheet.Cells[row, 4] = EmbeddedStringLoader.GetString(942405919);
				sheet.Cells[row, 5] = ModellerUtilities.Database.Description;
			}

			row = row + 2;

			string filterText;

			filterText = null;
			row = ModellerUtilities.WriteFilterSummary(desktop, sheet, row, ref filterText, filterDate);
			sheet.Range[EmbeddedStringLoader.GetString(942388914), EmbeddedStringLoader.GetString(942384077) + row.ToString()].EntireColumn.AutoFit();
		}

		private void OpenCompareWorkbooks(object sender, EventArgs e)
		{
			FormCompareWorkbooks formCompareWorkbooks;

			// Opens the compare dialog modally, centred on this form, with the form's desktop and
			// null as its second argument.
			formCompareWorkbooks = new FormCompareWorkbooks(gisDesktop, null);
			formCompareWorkbooks.StartPosition = FormStartPosition.CenterParent;
			formCompareWorkbooks.ShowDialog();
		}

		/// <summary>
		/// Returns the class for a vehicle id. It looks first in the parallel lists knownIds and
		/// knownClasses, which the caller owns and which this method adds to. On a miss it queries
		/// the database, using a fixed source name when source is empty.
		/// </summary>
		private string GetVehicleClass(string vehicleId, string source, List<string> knownIds, List<string> knownClasses)
		{
			string vehicleClass;

			vehicleClass = EmbeddedStringLoader.GetString(942389033);

			if (knownIds.Contains(vehicleId))
			{
				vehicleClass = knownClasses[knownIds.IndexOf(vehicleId)];
			}
			else
			{
				string lookupSource;

				lookupSource = source;
				if (string.IsNullOrEmpty(lookupSource))
				{
					lookupSource = EmbeddedStringLoader.GetString(942399957);
				}

				vehicleClass = ModellerUtilities.Database.GetVehicleClassForVehicleId(lookupSource, vehicleId);
				// Only results that differ from the default class, compared without regard to
				// case, are cached. An id that resolves to the default is looked up again on every
				// call.
				if (string.Compare(vehicleClass, EmbeddedStringLoader.GetString(942389033), System.Globalization.CultureInfo.CurrentCulture, System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth | System.Globalization.CompareOptions.IgnoreCase) != 0)
				{
					knownIds.Add(vehicleId);
					knownClasses.Add(vehicleClass);
				}
			}

			return vehicleClass;
		}
	}
}
