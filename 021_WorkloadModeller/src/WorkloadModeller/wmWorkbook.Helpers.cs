using System;
using System.Drawing;
using System.Collections.Generic;
using Microsoft.Office.Interop.Excel;
using Talbenor.WorkloadModeller.Utilities;
using System.Data;
using System.Data.SQLite;
using System.Windows.Forms;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.UserInterface;
using WorkloadModeller.Properties;
using System.Globalization;
using System.Text;

namespace WorkloadModeller
{
    public partial class wmWorkbook
    {
        /// <summary>
        /// Writes the comparison formula into the cell and colours it by the sign of the result
        /// </summary>
        private void ApplyStatusFormat(Worksheet worksheet, int count, int row, int c, bool IsAMatrix)
        {
            // Column letters, the count and the previous row fill the localised formula template,
            // so the formula depends on the row above this one.
            worksheet.get_Range(ModellerUtilities.ToColumnLetters(c) + row.ToString()).Formula = string.Format(resWMResxLocalisations.wmWorkbook_RecordTimeStamp_matrix_, ModellerUtilities.ToColumnLetters(c), count, (row - 1));
            worksheet.get_Range(ModellerUtilities.ToColumnLetters(c) + row.ToString()).Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;

            try
            {
                // The cell is read back after the formula is written, so this tests the value
                // Excel calculated. A result of exactly zero leaves the fill colour unchanged.
                if (Convert.ToInt32(worksheet.Cells[row, c].Value) > 0)
                {
                    // For a matrix a positive result is shown red and a negative one green. For
                    // other sheets the colours are the other way round.
                    if (IsAMatrix)
                        worksheet.Range[worksheet.Cells[row, c], worksheet.Cells[row, c]].Interior.Color = ColorTranslator.ToOle(Color.Red);
                    else
                        worksheet.Range[worksheet.Cells[row, c], worksheet.Cells[row, c]].Interior.Color = ColorTranslator.ToOle(Color.Green);
                }
                // The cell is read a second time rather than reusing the first conversion, so the
                // two checks can see different values if Excel recalculates between them.
                if (Convert.ToInt32(worksheet.Cells[row, c].Value) < 0)
                {
                    if (IsAMatrix)
                        worksheet.Range[worksheet.Cells[row, c], worksheet.Cells[row, c]].Interior.Color = ColorTranslator.ToOle(Color.Green);
                    else
                        worksheet.Range[worksheet.Cells[row, c], worksheet.Cells[row, c]].Interior.Color = ColorTranslator.ToOle(Color.Red);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Confirm the attribute exists and contains valid values
        /// </summary>
        private int ClassifyGroupCount(SQLiteCommand conn, int scenarioID)
        {
            //return code
            // 0     Empty
            // 1     All Zero's
            // 2     Something else


            conn.CommandText = string.Format(resWMResxLocalisations.wmWorkbook_GetATCRStatus_Select_Distinct_ATCR_From_V_VWC_WHERE_ROOTUID__0_, scenarioID);
            List<string> distinctValues = new List<string>();

            var atcrReader = conn.ExecuteReader();
            if (atcrReader.HasRows == true)
            {
                while (atcrReader.Read())
                {
                    // Duplicates are dropped with an ordinal, case-sensitive check, so "zero" and
                    // "ZERO" are kept as two distinct values here.
                    if (!distinctValues.Contains(atcrReader.GetString(0)))
                    {
                        distinctValues.Add(atcrReader.GetString(0));
                    }
                }

            }
            atcrReader.Close();
            //case insensitve and culture (e.g. character width) insentive
            const CompareOptions compareOptions = CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth;
            CompareInfo compareInfo = CultureInfo.CurrentCulture.CompareInfo;

            // No rows, or a single distinct value equal to "0", gives 0, and a single value equal
            // to "ZERO" gives 1. Both comparisons ignore case, kana type and width.
            if (distinctValues.Count == 0 || (distinctValues.Count == 1 && compareInfo.Compare( distinctValues[0], "0", compareOptions) == 0))
            {
                return 0;
            }
            if (distinctValues.Count == 1 && compareInfo.Compare(distinctValues[0], "ZERO", compareOptions) == 0)
            {
                return 1;
            }
            // Any other single value, or two or more distinct values, give 2, even if every one
            // of them is a form of zero.
            return 2;
        }

        private sealed class ReportEntry
        {
            string name;
            string code;
            int rank = -1;

            public ReportEntry(int rank, string name, string code)
            {
                this.rank = rank;
                this.name = name;
                this.code = code;
            }

            public string GetName()
            {
                return name;
            }

            public string GetCode()
            {
                return code;
            }

            public int GetRank()
            {
                return rank;
            }

            public override bool Equals(object obj)
            {
                
                if (obj == null)
                {
                    return false;
                }
                if (GetType() != obj.GetType())
                {
                    return false;
                }

                var other = ((ReportEntry)obj);
                // Two entries are equal only when rank, name and code all match, and the hash
                // below combines the same three fields.
                return ((GetRank() == other.GetRank())
                    && (GetName() == other.GetName())
                    && (GetCode() == other.GetCode()));
                
            }

            public override int GetHashCode()
            {
                // A null name or code contributes 0 to the hash, matching Equals, where two null
                // names compare as equal.
                return rank ^ (name == null ? 0 : name.GetHashCode()) ^ (code == null ? 0 : code.GetHashCode());
            }
        }

        private sealed partial class CellLabel
        {
            string title;
            int count;

            public CellLabel(string title, int count)
            {
                this.title = title;
                this.count = count;
            }

            public string GetTitle()
            {
                return title;
            }

            public int GetCount()
            {
                return count;
            }
        }

        private void WriteDuration(Worksheet worksheet, int r_, int c_, double Value)
        {
            // Formatting for timespan as seconds 
            // seems to redefine to days etc
            TimeSpan timeSpan = TimeSpan.FromDays(Value);

            // The total hours of the TimeSpan are tested, so the format switches at one
            // hour. For example, 0.05 days is 1:12:00 and uses the hour format.
            if (timeSpan.TotalHours >= 1)
            {
                worksheet.Cells[r_, c_].NumberFormat = "[hh]:mm:ss";
                worksheet.Cells[r_, c_] = string.Format(resWMResxLocalisations.wmWorkbook_CopyTimeSpan___02_00__01_00__02, (int)timeSpan.TotalHours, timeSpan.Minutes, timeSpan.Seconds);
            }
            else
            {
                // Under one hour only minutes and seconds are written. For example, 0.01 days is
                // written as 14:24.
                worksheet.Cells[r_, c_].NumberFormat = "mm:ss";
                worksheet.Cells[r_, c_] = string.Format(resWMResxLocalisations.wmWorkbook_CopyTimeSpan__0__01__0__02__0__23__02_, timeSpan.Minutes, timeSpan.Seconds);
            }




        }
    }
}
