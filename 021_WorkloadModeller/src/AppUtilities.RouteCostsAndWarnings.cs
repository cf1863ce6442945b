/*
 * Ranks candidate locations by cost, assigns shift codes where counts pass a threshold, writes a
 * settings summary into an Excel worksheet, and gathers yes/no confirmations before a run.
 * BuildRouteResults reads incident rows and asks FillAllocations for candidates. When the cost
 * mode matches, it prices them through primaryDatabase.GetRouteCost, drops failed ones and records
 * the first candidate after sorting in a one-table DataSet. PassesLimits, ConfirmCostWarnings and
 * ConfirmDataWarnings gate results or runs using profile settings and the UseFirstLimit,
 * UseSecondLimit and LimitEnabled flags. SelectMatchingEntry sets the shared pendingCount and,
 * through GetResourceStatus, fills pendingItems with line segments of the kind AnyPointWithin
 * tests. Scans into named desktop lists are paired with ClearList calls so a later scan does not
 * see leftover entries.
 */
using System;
using System.Text;
using System.Data;
using System.Data.Common;
using System.Windows.Forms;
using Talbenor.WorkloadModeller.Database;
using System.Globalization;
using System.Collections;
using Microsoft.Office.Interop.Excel;
using System.Collections.Generic;

internal static partial class AppUtilities
{
    /// <summary>
    /// Builds a two-column table of name and cost from the ranking that BuildCandidateRanking
    /// produces at (x, y) for VehicleClass + 1. Each cost is scaled by speed, and the excluded name
    /// and any negative result are left out.
    /// </summary>
    private static System.Data.DataTable BuildCostTable(string tableName, string classId, double speed, double radius, double x, double y, string excludedName)
    {
      System.Data.DataTable table = new System.Data.DataTable(EmbeddedStringLoader.GetString(942304173));
      // MinimumCapacity only presizes row storage; the table still grows past 200 rows.
      table.MinimumCapacity = 200;
      
      DataColumn column;

      column = new DataColumn(EmbeddedStringLoader.GetString(942363514), typeof(string));
      table.Columns.Add(column);
      column = new DataColumn(EmbeddedStringLoader.GetString(942297529), typeof(double));
      table.Columns.Add(column);

      Convert.ToInt32(classId);
      List<Candidate> candidates = new List<Candidate>();
      BuildCandidateRanking(Entries, Records, x, y, VehicleClass + 1, 0, 0.0, candidates);

      Candidate candidate;
      for (int i = 0; i < candidates.Count; i++)
      {
        candidate = candidates[i];
        if (CultureInfo.CurrentCulture.CompareInfo.Compare(candidate.TitleText ?? string.Empty, excludedName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
        {
          // Dividing by speed / 0.0372833 is the same as multiplying by 0.0372833 / speed, so a
          // value of 10 with speed 0.0745666 becomes 5. With speed 0 the divisor is 0: positive
          // values become infinity and a value of 0 becomes NaN, which the >= 0 test below then
          // drops.
          candidate.MinimumValue = candidate.MinimumValue / (speed / 0.0372833);
          // The changed copy is written back so the list holds the new value even when Candidate
          // is a value type.
          candidates[i] = candidate;
        }
      }
      foreach (Candidate item in candidates)
      {
        // The excluded name is tested again because it was left unscaled in the list and must not
        // reach the table either.
        if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.TitleText ?? string.Empty, excludedName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
        {
          // Negative values are left out; NaN also fails this comparison.
          if (item.MinimumValue >= 0.0)
          {
            DataRow row = table.NewRow();
            row[EmbeddedStringLoader.GetString(942363514)] = item.TitleText;
            row[EmbeddedStringLoader.GetString(942297529)] = item.MinimumValue;
            table.Rows.Add(row);
          }
        }
      }
      return table;
    }

    /// <summary>
    /// Only the text output of the record's settings is returned. The numeric and flag outputs are
    /// discarded, and one local receives both double outputs.
    /// </summary>
    private static string ExtractText(string key)
    {
      double value = 0.0;
      bool flag = false;
      string text = string.Empty;
      ModellerUtilities.LoadSingleRecordSettings(key, ref text, ref value, ref flag, ref value);
      return text;
    }

    /// <summary>
    /// Writes a fixed layout into the worksheet. It holds the title in row 1, two timestamps, the
    /// mode with its detail rows, the database description, the three caller values and five yes/no
    /// options, then autofits the columns.
    /// </summary>
    private static void WriteReportSheet(Worksheet sheet, string title, string firstValue, string secondValue, string thirdValue)
    {
      // The second argument is the value returned when the profile holds no entry for the key.
      string mode = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362339), EmbeddedStringLoader.GetString(942362272));
      int row = 1;
      sheet.Cells[row, 1] = title;
      row += 1;
      sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942380215);
      sheet.Cells[row, 2] = System.DateTime.Now.ToString(EmbeddedStringLoader.GetString(942354283));
      sheet.Cells[row, 2].HorizontalAlignment = XlHAlign.xlHAlignLeft;
      row += 1;
      sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942380106);
      sheet.Cells[row, 2] = System.DateTime.Now.ToString(EmbeddedStringLoader.GetString(942346171));
      sheet.Cells[row, 2].HorizontalAlignment = XlHAlign.xlHAlignLeft;
      // Advancing by 2 leaves a blank row between groups.
      row += 2;
      sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942304112);
      // When the mode equals this value, a fixed label replaces the raw profile text in column B.
      if (CultureInfo.CurrentCulture.CompareInfo.Compare(mode, EmbeddedStringLoader.GetString(942362173), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
        sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942304009);
      else
        sheet.Cells[row, 2] = mode;
      string modeText = mode ?? string.Empty;
      // These comparisons decide how many detail rows follow the mode: two for one value, one for
      // another, none otherwise.
      if (CultureInfo.CurrentCulture.CompareInfo.Compare(modeText, EmbeddedStringLoader.GetString(942362294), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
      {
        row += 1;
        sheet.Cells[row, 2] = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362178), string.Empty);
        row += 1;
        sheet.Cells[row, 2] = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362235), string.Empty);
      }
      else
      {
        if (CultureInfo.CurrentCulture.CompareInfo.Compare(modeText, EmbeddedStringLoader.GetString(942362173), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
        {
          row += 1;
          sheet.Cells[row, 2] = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942362563), string.Empty);
        }
      }
      row += 2;
      sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942357928);
      sheet.Cells[row, 2] = ModellerUtilities.Database.Description;
      
      row += 2;
      sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942366260);
      sheet.Cells[row, 2] = firstValue;
      row += 1;
      sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942366235);
      sheet.Cells[row, 2] = secondValue;
      row += 1;
      sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942366267);
      sheet.Cells[row, 2] = thirdValue;
      row += 2;
      sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942304035);
      // Each option row puts one of two labels in column B. Column C gets a prefix plus the
      // configured value only when the option is on.
      if (CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358630), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
      {
        sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942304057);
        sheet.Cells[row, 3] = EmbeddedStringLoader.GetString(942304450) + DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358552), EmbeddedStringLoader.GetString(942361541));
      }
      else
      {
        sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942304476);
      }
      row += 1;
      sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942304486);
      // Uses the same profile key and default that PassesLimits reads for its ratio check.
      if (LimitEnabled)
      {
        sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942304057);
        sheet.Cells[row, 3] = EmbeddedStringLoader.GetString(942304510) + DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942359035), EmbeddedStringLoader.GetString(942358967));
      }
      else
      {
        sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942304476);
      }
      row += 1;
      sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942304400);
      if (UseFirstLimit)
      {
        sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942304057);
      }
      else
      {
        sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942304476);
      }
      row += 1;
      sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942304438);
      if (UseSecondLimit)
      {
        sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942304057);
      }
      else
      {
        sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942304476);
      }
      row += 1;
      sheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942304335);
      if (CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358273), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
      {
        sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942304057);
        sheet.Cells[row, 3] = EmbeddedStringLoader.GetString(942304347) + DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358320), EmbeddedStringLoader.GetString(942346020));
      }
      else
      {
        sheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942304476);
      }
      // The autofit range ends at the last written row. With no mode detail rows that is row 17;
      // with the two-detail mode it is row 19.
      sheet.Range[EmbeddedStringLoader.GetString(942388914), EmbeddedStringLoader.GetString(942384077) + row.ToString()].EntireColumn.AutoFit();
    }


    /// <summary>
    /// Returns the position of the first case-insensitive match. When nothing matches it returns
    /// names.Count rather than -1, so ["A", "B"] searched for "c" gives 2 and callers must compare
    /// with Count. Null items compare as empty strings, and a non-string item makes the foreach
    /// cast throw.
    /// </summary>
    private static int IndexOfName(System.Collections.ArrayList names, string name)
    {
      int index = 0;
      foreach (string item in names)
      {
        if (CultureInfo.CurrentCulture.CompareInfo.Compare(item ?? string.Empty, name ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
        {
          break;
        }
        index++;
      }
      return index;
    }

    /// <summary>
    /// For each Allocation, counts overlay features whose field matches the entry's caption. When
    /// that count exceeds threshold and IsSlotAvailable agrees, FindResourceForShiftTime picks a
    /// resource and SetShiftCode gives it the caption.
    /// </summary>
    private static void RecalculateLinks(int overlay, string classId, double time, int threshold)
    {
      int classIdValue = Convert.ToInt32(classId);
      // The schema is fetched and loaded before the field name lookup and the property filters
      // below use it.
      DesktopBridge.GetOverlaySchema(desktop, (short)overlay, EmbeddedStringLoader.GetString(942297862));
      DesktopBridge.LoadSchema(desktop, EmbeddedStringLoader.GetString(942297862));
      string caption, code;
      string fieldName = DesktopBridge.SafeGetString(desktop, 12, ReportId, EmbeddedStringLoader.GetString(942351416));
      string filter;
      foreach (Allocation entry in Entries)
      {
        caption = entry.Caption;

        filter = fieldName + EmbeddedStringLoader.GetString(942303364) + caption + EmbeddedStringLoader.GetString(942353123);
        DesktopBridge.TryCreatePropertyFilter(desktop, EmbeddedStringLoader.GetString(942304381), filter);
        int count = DesktopBridge.ScanOverlay(desktop, EmbeddedStringLoader.GetString(942303622), (short)overlay, EmbeddedStringLoader.GetString(942304381), string.Empty);
        // The list is cleared right after counting because only the count is kept, and the next
        // entry's scan must start empty.
        DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942303622));
        // The test is strictly greater, so a count equal to threshold assigns nothing.
        if (count > threshold)
        {
          if (IsSlotAvailable(entry, classIdValue))
          {
            double shiftTime = 0.0;
            // shiftTime is filled but only the returned code is used. A null or empty code means
            // no resource was found and nothing changes.
            code = FindResourceForShiftTime(Records, classIdValue, time, ref shiftTime);
            if (!string.IsNullOrEmpty(code))
            {
              // Records is passed by ref so SetShiftCode can replace the shared list itself.
              SetShiftCode(ref Records, code, caption, false);
            }
          }
        }
      }
    }
    /// <summary>
    /// Applies the same assignment rule as RecalculateLinks, but takes each name from column 0 and
    /// its count from column 1 of the view. The view's sort therefore decides which names are
    /// served first while resources last.
    /// </summary>
    private static void RecalculateFromView(DataView view, string classId, double time, int threshold)
    {
      int classIdValue = Convert.ToInt32(classId);
      int count = view.Count;
      string name, code;
      for (int i = 0; i <= count - 1; i++)
      {
        name = Convert.ToString(view[i].Row[0]);
        if (Convert.ToInt32(view[i].Row[1]) > threshold)
        {
          if (IsSlotAvailable(FindZone(name), classIdValue))
          {
            double shiftTime = 0.0;
            code = FindResourceForShiftTime(Records, classIdValue, time, ref shiftTime);
            if (!string.IsNullOrEmpty(code))
            {
              SetShiftCode(ref Records, code, name, false);
            }
          }
        }
      }
    }

    /// <summary>
    /// Cuts the prefixed table name at the first occurrence of the marker text. A marker at
    /// position 0, or none at all, leaves the whole name.
    /// </summary>
    public static string GetTableBaseName(string name, TableType type)
    {
      string result = ModellerUtilities.Database.PrefixedTableName(type, name);

      int index = result.IndexOf(EmbeddedStringLoader.GetString(942304278));
      if (index > 0)
      {
        result = result.Substring(0, index);
      }
      return result;
    }

    /// <summary>
    /// Fills the combo with unprefixed table names and selects the one equal to selectedName.
    /// </summary>
    public static void FillTableCombo(System.Windows.Forms.ComboBox combo, Select select, string selectedName)
    {
      combo.Items.Clear();
      System.Data.DataTable data = ModellerUtilities.Database.GetData(select);
      int i, selectedIndex = -1;
      string name;
      for (i = 0; i <= data.Rows.Count - 1; i++)
      {
        name = ModellerUtilities.Database.TableNameWithNoPrefix(Convert.ToString(data.Rows[i][0]));
        // Both sides of & are evaluated, and the coalescing keeps the comparison valid when either
        // name is null. If several rows match, the last one wins.
        if (!string.IsNullOrEmpty(selectedName) & CultureInfo.CurrentCulture.CompareInfo.Compare(selectedName ?? string.Empty, name ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
        {
          selectedIndex = i;
        }
        // Rows with a value in column 1 are shown through the format string; rows with DBNull show
        // the bare name.
        if (data.Rows[i][1] != System.DBNull.Value)
        {
          combo.Items.Add(string.Format(EmbeddedStringLoader.GetString(942388401), name, data.Rows[i][1]));
        }
        else
        {
          combo.Items.Add(name);
        }
      }
      // Left at -1 when nothing matched, which clears the selection.
      combo.SelectedIndex = selectedIndex;
    }
    /// <summary>
    /// Counts every feature in the overlay by scanning into a named list with no filter. Clearing
    /// before and after keeps earlier contents out of the count and leaves no entries behind.
    /// </summary>
    private static long GetRecordCount(int overlay)
    {
      DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942385455));
      long count = DesktopBridge.ScanOverlay(desktop, EmbeddedStringLoader.GetString(942385455), (short)overlay, string.Empty, string.Empty);
      DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942385455));
      return count;
    }

    /// <summary>
    /// Turns each incident row into at most one result row holding the first candidate after
    /// pricing, removal and sorting. Each input row either adds a row or raises failedCount, so the
    /// table holds totalCount - failedCount rows.
    /// </summary>
    private static DataSet BuildRouteResults(string query, string costMode, int classId, double radius, ref long totalCount, ref long failedCount)
    {
      // failedCount is reset at the start, while totalCount is only set once every row has been
      // read.
      failedCount = 0;

      System.Data.DataTable table = new System.Data.DataTable(EmbeddedStringLoader.GetString(942303373));
      table.MinimumCapacity = 200;

      DataColumn column;

      column = new DataColumn(EmbeddedStringLoader.GetString(942299716), typeof(long));
      table.Columns.Add(column);
      column = new DataColumn(EmbeddedStringLoader.GetString(942372116), typeof(double));
      table.Columns.Add(column);
      column = new DataColumn(EmbeddedStringLoader.GetString(942393474), typeof(double));
      table.Columns.Add(column);
      column = new DataColumn(EmbeddedStringLoader.GetString(942372217), typeof(double));
      table.Columns.Add(column);
      column = new DataColumn(EmbeddedStringLoader.GetString(942393490), typeof(double));
      table.Columns.Add(column);
      column = new DataColumn(EmbeddedStringLoader.GetString(942393505), typeof(string));
      table.Columns.Add(column);
      column = new DataColumn(EmbeddedStringLoader.GetString(942299700), typeof(double));
      table.Columns.Add(column);
      column = new DataColumn(EmbeddedStringLoader.GetString(942361698), typeof(double));
      table.Columns.Add(column);
      column = new DataColumn(EmbeddedStringLoader.GetString(942298822), typeof(double));
      table.Columns.Add(column);
      column = new DataColumn(EmbeddedStringLoader.GetString(942363009), typeof(long));
      table.Columns.Add(column);
      column = new DataColumn(EmbeddedStringLoader.GetString(942374433), typeof(string));
      table.Columns.Add(column);
      column = new DataColumn(EmbeddedStringLoader.GetString(942372569), typeof(string));
      table.Columns.Add(column);

      System.Data.DataTable data = ModellerUtilities.Database.GetData(Select.RouteIncidents, query);
      long count = 0;
      for (int rowIndex = 0; rowIndex <= data.Rows.Count - 1; rowIndex++)
      {
        count++;
        DateTime date = Convert.ToDateTime(data.Rows[rowIndex][EmbeddedStringLoader.GetString(942372116)]);
        // ToOADate gives days since 30 December 1899 as a double, with the time of day as the
        // fraction, so noon adds 0.5.
        double startTime = date.ToOADate();
        date = Convert.ToDateTime(data.Rows[rowIndex][EmbeddedStringLoader.GetString(942393474)]);
        double arrivalTime = date.ToOADate();
        date = Convert.ToDateTime(data.Rows[rowIndex][EmbeddedStringLoader.GetString(942372217)]);
        double initialTime = date.ToOADate();
        date = Convert.ToDateTime(data.Rows[rowIndex][EmbeddedStringLoader.GetString(942393490)]);
        double leavingTime = date.ToOADate();
        double x = Convert.ToDouble(data.Rows[rowIndex][EmbeddedStringLoader.GetString(942342951)]);
        double y = Convert.ToDouble(data.Rows[rowIndex][EmbeddedStringLoader.GetString(942343383)]);
        // The id is converted with ToInt32, so a stored value beyond the int range throws here
        // even though it is kept as a long.
        long incidentId = Convert.ToInt32(data.Rows[rowIndex][EmbeddedStringLoader.GetString(942363009)]);
        string code = Convert.ToString(data.Rows[rowIndex][EmbeddedStringLoader.GetString(942374433)]);
        string label = string.Empty;
        if (data.Rows[rowIndex][EmbeddedStringLoader.GetString(942372569)] != System.DBNull.Value)
        {
          label = Convert.ToString(data.Rows[rowIndex][EmbeddedStringLoader.GetString(942372569)]);
        }
        List<Candidate> candidates = new List<Candidate>();
        // A fresh list per incident. When FillAllocations finds nothing, the row counts as failed
        // without a log entry.
        FillAllocations(Entries, Records, x, y, VehicleClass, classId, candidates);

        if (candidates.Count > 0)
        {
          List<string> failedNames = new List<string>();
          Candidate candidate;
          for (int i = 0; i < candidates.Count; i++)
          {
            candidate = candidates[i];
            string modeText = costMode ?? string.Empty;
            // One mode value keeps the values FillAllocations set and skips sorting. Another
            // prices each candidate through GetRouteCost. Any other value shows an error message
            // once per candidate and leaves it unchanged.
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(modeText, EmbeddedStringLoader.GetString(942377532), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
            {
              if (CultureInfo.CurrentCulture.CompareInfo.Compare(modeText, EmbeddedStringLoader.GetString(942362173), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
              {
                // StepValue is filled through the out argument; a negative cost marks the
                // candidate for removal.
                candidate.MinimumValue = primaryDatabase.GetRouteCost(candidate.TitleText, incidentId.ToString(), GetIncidentCount(classId), startTime, out candidate.StepValue);
                if (candidate.MinimumValue < 0.0)
                {
                  failedNames.Add(candidate.TitleText);
                }
              }
              else
              {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942304287) + costMode, MessageBoxButtons.OK, MessageBoxIcon.Error);
              }
            }
            // The priced copy is written back into the list.
            candidates[i] = candidate;
          }

          // remove locations with cost < 0.0
          foreach (string failedName in failedNames)
          {
            foreach (Candidate item in candidates)
            {
              if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.TitleText ?? string.Empty, failedName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
              {
                // Removing during a foreach invalidates the enumerator, so the break is needed
                // before the next MoveNext. It also limits removal to one candidate per failed
                // name.
                candidates.Remove(item);
                break;
              }
            }
          }

          if (candidates.Count > 0)
          {
            // sort
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(costMode, EmbeddedStringLoader.GetString(942377532), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
            {
              // CompareCandidates fixes the order, and candidates[0] below is taken as the chosen
              // location.
              candidates.Sort(CompareCandidates);
            }

            DataRow row = table.NewRow();
            row[EmbeddedStringLoader.GetString(942299716)] = data.Rows[rowIndex][EmbeddedStringLoader.GetString(942299716)];
            row[EmbeddedStringLoader.GetString(942372116)] = startTime;
            row[EmbeddedStringLoader.GetString(942393474)] = arrivalTime;
            row[EmbeddedStringLoader.GetString(942372217)] = initialTime;
            row[EmbeddedStringLoader.GetString(942393490)] = leavingTime;
            row[EmbeddedStringLoader.GetString(942299700)] = x;
            row[EmbeddedStringLoader.GetString(942361698)] = y;
            row[EmbeddedStringLoader.GetString(942363009)] = incidentId;
            row[EmbeddedStringLoader.GetString(942374433)] = code;
            row[EmbeddedStringLoader.GetString(942372569)] = label;
            row[EmbeddedStringLoader.GetString(942393505)] = candidates[0].TitleText;
            row[EmbeddedStringLoader.GetString(942298822)] = candidates[0].MinimumValue;
            table.Rows.Add(row);
          }
          else
          {
            // All candidates failed pricing. The failure is logged with the incident id, start
            // time and coordinates.
            failedCount += 1;
            StringBuilder message = new StringBuilder(EmbeddedStringLoader.GetString(942297728));
            message.Append(incidentId.ToString());
            message.Append(EmbeddedStringLoader.GetString(942297780));
            // FromOADate reverses the ToOADate conversion above, turning the stored double back
            // into a date for the message.
            date = System.DateTime.FromOADate(startTime);
            message.Append(date.ToString(EmbeddedStringLoader.GetString(942346171)));
            message.Append('.');
            message.Append(EmbeddedStringLoader.GetString(942297791));
            message.Append(string.Format(EmbeddedStringLoader.GetString(942388105), x));
            message.Append(EmbeddedStringLoader.GetString(942297687));
            message.Append(string.Format(EmbeddedStringLoader.GetString(942388105), y));
            message.Append(EmbeddedStringLoader.GetString(942297688));
            ModellerUtilities.WriteLogLine(message.ToString(), false);
          }
        }
        else 
        {
          failedCount += 1;
        }
      }
      totalCount = count;

      // create a data set containing this data table
      DataSet dataSet = new DataSet();
      // The result is returned inside a new DataSet holding just this table.
      dataSet.Tables.Add(table);

      return dataSet;
    }

    /// <summary>
    /// Lists every slot whose unit count exceeds its limit and asks the user whether to go on. It
    /// returns false only on an explicit No.
    /// </summary>
    private static bool ConfirmCostWarnings()
    {
      StringBuilder message;
      int slot, vehicleId;
      bool found = false;
      message = new StringBuilder(EmbeddedStringLoader.GetString(942304722));
      message.Append(EmbeddedStringLoader.GetString(942304677));
      int lastSlot;
      int limit;
      int count;
      foreach (Allocation entry in Entries)
      {
        // LastSlot is read again for each entry. Slots 0 through LastSlot inclusive are visited,
        // so RowIndexes and ColumnIndexes need at least LastSlot + 1 elements.
        for (slot = 0, lastSlot = LastSlot; slot <= lastSlot; slot++)
        {
          vehicleId = entry.RowIndexes[slot];
          // A zero or negative id marks an empty slot, which is skipped.
          if (vehicleId > 0)
          {
            limit = entry.ColumnIndexes[slot];
            count = CountUnitsInState(Records, entry.Caption, vehicleId, false);
            // A count equal to the limit is accepted; only counts above it are reported.
            if (count > limit)
            {
              found = true;
              message.Append(entry.Caption);
              message.Append(EmbeddedStringLoader.GetString(942304686));
              message.Append(limit.ToString());
              message.Append(' ');
              message.Append(GetLayerName(vehicleId));
              message.Append(EmbeddedStringLoader.GetString(942304583));
              message.Append(count.ToString());
              message.Append(EmbeddedStringLoader.GetString(942304587));
              message.Append('\n');
            }
          }
        }
      }
      // With nothing over its limit, the method returns true without showing a prompt.
      if (found)
      {
        message.Append('\n');
        message.Append(EmbeddedStringLoader.GetString(942300575));
        if (ModellerUtilities.ShowMessage(message.ToString(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.No)
        {
          return false;
        }
      }
      return true;
    }

    /// <summary>
    /// Returns the Code of the first record with this id, or the default text when no record
    /// matches.
    /// </summary>
    private static string GetLayerName(int id)
    {
      string name = EmbeddedStringLoader.GetString(942304611);
      foreach (Incident item in Records)
      {
        if (item.Id == id)
        {
          name = item.Code;
          break;
        }
      }
      return name;
    }

    /// <summary>
    /// The first name match decides the result; no match returns false.
    /// </summary>
    private static bool IsLayerEnabled(List<Incident> items, string name)
    {
      foreach (Incident item in items)
      {
        if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.Name ?? string.Empty, name ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
        {
          return item.IsVisible;
        }
      }
      return false;
    }

    /// <summary>
    /// Returns the index of the first case-insensitive name match, or -1 when there is none.
    /// </summary>
    private static int FindLayerIndex(List<Incident> items, string name)
    {
      int index, last;
      for (index = 0, last = items.Count - 1; index <= last; index++)
      {
        if (CultureInfo.CurrentCulture.CompareInfo.Compare(items[index].Name ?? string.Empty, name ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
        {
          return index;
        }
      }
      return -1;
    }

    /// <summary>
    /// Returns the first caption match, or default(Allocation) when there is none, so callers must
    /// check for that value.
    /// </summary>
    private static Allocation FindLinkByName(List<Allocation> items, string name)
    {
      foreach (Allocation item in items)
      {
        if (CultureInfo.CurrentCulture.CompareInfo.Compare(item.Caption ?? string.Empty, name ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
        {
          return item;
        }
      }
      return default(Allocation);
    }

    /// <summary>
    /// Returns the stored count plus one, or 1 for a new key, so a stored 4 gives 5. Hashtable
    /// compares boxed keys, so a long 5 and an int 5 are different keys.
    /// </summary>
    private static int GetCountOrDefault(long key, Hashtable counts)
    {
      if (counts[key] == null)
      {
        return 1;
      }
      return Convert.ToInt32(counts[key]) + 1;
    }

    /// <summary>
    /// Hashtable.Add throws on an existing key, so an existing key is overwritten through the
    /// indexer instead.
    /// </summary>
    private static void SetCount(long key, Hashtable counts, int value)
    {
      if (counts[key] == null)
      {
        counts.Add(key, value);
      }
      else
      {
        counts[key] = value;
      }
    }

    /// <summary>
    /// Rejects the candidate list when its best value breaks an enabled limit, and empties the list
    /// on rejection. An empty list is always rejected.
    /// </summary>
    private static bool PassesLimits(List<Candidate> candidates, double firstLimit, double secondLimit, double factor)
    {
      if (candidates.Count == 0)
      {
        return false;
      }
      if (candidates.Count > 0)
      {
        double bestValue, ratio;
        string bestName = string.Empty;
        string otherName = string.Empty;
        bestValue = 0.0;
        double otherValue = 0.0;
        // Only bestValue takes part in the checks below.
        TryGetBestCandidate(candidates, ref bestName, ref bestValue, ref otherName, ref otherValue);
        if (UseFirstLimit)
        {
          if (bestValue > firstLimit)
          {
            candidates.Clear();
            return false;
          }
        }
        if (UseSecondLimit)
        {
          if (bestValue > secondLimit)
          {
            candidates.Clear();
            return false;
          }
        }
        if (LimitEnabled)
        {
          ratio = Convert.ToDouble(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942359035), EmbeddedStringLoader.GetString(942358967)));
          // A ratio of zero or below turns this check off.
          if (ratio > 0.0)
          {
            // With factor 10 and ratio 1.5 the cap is 15, so a best value of 16 fails and 15
            // passes.
            if (bestValue > factor * ratio)
            {
              candidates.Clear();
              return false;
            }
          }
        }
      }
      return true;
    }

    /// <summary>
    /// Unless the profile option equals the enabling value, returns true without checking.
    /// Otherwise it warns about missing cost records, then missing route records; the second check
    /// runs only if the first was accepted or empty.
    /// </summary>
    private static bool ConfirmDataWarnings()
    {
      if (CultureInfo.CurrentCulture.CompareInfo.Compare(DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358975), EmbeddedStringLoader.GetString(942360668)), EmbeddedStringLoader.GetString(942360601), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
      {
        return true;
      }
      System.Data.DataTable table = ModellerUtilities.Database.GetData(Select.MissingCostRecords);
      if (table.Rows.Count > 0)
      {
        List<string> names = new List<string>();
        int i;
        for (i = 0; i <= table.Rows.Count - 1; i++)
        {
          names.Add(Convert.ToString(table.Rows[i][EmbeddedStringLoader.GetString(942363026)]));
        }
        // A limit of 40 lets the prompt list at most 37 names before the remainder line.
        if (ModellerUtilities.ShowMessage(BuildWarningText(names, EmbeddedStringLoader.GetString(942304637), 40), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.No)
        {
          return false;
        }
      }
      table = ModellerUtilities.Database.GetData(Select.MissingRouteRecords);
      if (table.Rows.Count > 0)
      {
        List<string> names = new List<string>();
        int i;
        for (i = 0; i <= table.Rows.Count - 1; i++)
        {
          names.Add(Convert.ToString(table.Rows[i][EmbeddedStringLoader.GetString(942363190)]));
        }
        if (ModellerUtilities.ShowMessage(BuildWarningText(names, EmbeddedStringLoader.GetString(942304962), 40), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.No)
        {
          return false;
        }
      }
      return true;
    }
    /// <summary>
    /// Builds prompt text of header, names and a closing question. With maxLines 40 and 50 names,
    /// it shows 37 and then a line reporting 13 more.
    /// </summary>
    private static string BuildWarningText(List<string> lines, string header, int maxLines)
    {
      StringBuilder text = new StringBuilder(header);
      int shown = lines.Count;
      if (maxLines > 0)
      {
        // A maxLines of zero or below shows every line.
        if (lines.Count > maxLines - 3)
        {
          shown = maxLines - 3;
        }
      }
      for (int i = 0; i <= shown - 1; i++)
      {
        text.Append('\n');
        text.Append(lines[i]);
      }
      if (shown < lines.Count)
      {
        text.Append('\n');
        // Because shown is maxLines - 3 here, this number equals the count of names not shown.
        text.AppendFormat(EmbeddedStringLoader.GetString(942304907), lines.Count - maxLines + 3);
      }
      text.Append('\n');
      text.Append(EmbeddedStringLoader.GetString(942300575));
      return text.ToString();
    }

    /// <summary>
    /// The outer loop opens each index the scan returned, from 0 to itemCount - 1.
    /// </summary>
    private static void GetResourceStatus(List<BoundingBox> segments, int overlay)
    {
      // Clearing first means the list holds only this overlay's segments afterwards.
      segments.Clear();
      DesktopBridge.CreateClassTreeFilter(desktop, EmbeddedStringLoader.GetString(942294371), EmbeddedStringLoader.GetString(942294394));
      int itemCount = DesktopBridge.ScanOverlay(desktop, EmbeddedStringLoader.GetString(942351856), (short)overlay, EmbeddedStringLoader.GetString(942294371), string.Empty);
      int item;
      double previousX, previousY, x, y;
      for (item = 0; item <= itemCount - 1; item++)
      {
        DesktopBridge.OpenList(desktop, EmbeddedStringLoader.GetString(942351856), item);
        int geometryCount = DesktopBridge.GetGeometryCount(desktop);
        for (int geometry = 0; geometry <= geometryCount - 1; geometry++)
        {
          int pointCount = DesktopBridge.GetGeometryPointCount(desktop, geometry);
          // The previous point is reset for each geometry so no segment joins the end of one
          // geometry to the start of the next.
          previousX = 0.0;
          previousY = 0.0;
          for (int point = 0; point <= pointCount - 1; point++)
          {
            string position = DesktopBridge.GetGeometryPoint(desktop, geometry, point);
            x = 0.0;
            y = 0.0;
            double z = 0.0;
            // The z coordinate is read but not kept.
            DesktopBridge.SplitPosition(desktop, ref x, ref y, ref z, position);
            // The first point only seeds the previous position, so n points yield n - 1 segments.
            if (point > 0)
            {
              BoundingBox segment = default(BoundingBox);
              // MinX and MaxX hold the previous point's x and y, while MinY and MaxY hold the
              // current point's x and y. AnyPointWithin passes them in that order.
              segment.MinX = previousX;
              segment.MaxX = previousY;
              segment.MinY = x;
              segment.MaxY = y;
              segments.Add(segment);
            }
            previousX = x;
            previousY = y;
          }
        }
      }
      // The named list is cleared only after every item has been read.
      DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942351856));
    }

    /// <summary>
    /// Returns true without change unless RouteMode equals the checked value and a name is saved in
    /// the profile. Otherwise it looks for that name among the entries.
    /// </summary>
    public static bool SelectMatchingEntry()
    {
      // Reset first so pendingCount is -1 on every return except a match.
      pendingCount = -1;
      if (CultureInfo.CurrentCulture.CompareInfo.Compare(RouteMode, EmbeddedStringLoader.GetString(942377532), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
      {
        return true;
      }
      string selectedName = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942358772), string.Empty);
      if (string.IsNullOrEmpty(selectedName))
      {
        return true;
      }
      int count = DesktopBridge.SafeGetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942372033));
      for (int i = 0; i <= count - 1; i++)
      {
        string name = DesktopBridge.SafeGetString(desktop, 5, i, EmbeddedStringLoader.GetString(942351397));
        if (CultureInfo.CurrentCulture.CompareInfo.Compare(name ?? string.Empty, selectedName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
        {
          // The matching index doubles as the overlay number handed to GetResourceStatus, which
          // refills pendingItems.
          pendingCount = i;
          GetResourceStatus(pendingItems, pendingCount);
          return true;
        }
      }
      // The saved name was not found: an alert is shown, pendingCount stays -1 and the caller gets
      // false.
      ShowAlert(EmbeddedStringLoader.GetString(942304940), MessageBoxIcon.Exclamation);
      return false;
    }

    /// <summary>
    /// Returns true at the first segment for which SegmentsIntersect reports true for the line from
    /// (x1, y1) to (x2, y2). An empty list gives false.
    /// </summary>
    private static bool AnyPointWithin(double x1, double y1, double x2, double y2, List<BoundingBox> segments)
    {
      foreach (BoundingBox segment in segments)
      {
        if (ModellerUtilities.SegmentsIntersect(x1, y1, x2, y2, segment.MinX, segment.MaxX, segment.MinY, segment.MaxY))
        {
          return true;
        }
      }
      return false;
    }
}
