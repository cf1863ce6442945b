/*
 * Imports hourly counts from Excel worksheets into SQLite through a command the caller supplies,
 * and sorts entry strings into categories using four lookup lists loaded from the database.
 * ImportSheet reads a row of column names followed by 24 hourly rows. It runs one statement per
 * cell and adds the names it finds to lists the caller owns. LoadLookupTables must run before
 * ClassifyEntry or TryParseEntry, because both read BaseNames, DistrictNames, VehicleNames and
 * VehicleIds directly. ClearLookupTables empties those lists and sets them to null.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Globalization;
using System.Text.RegularExpressions;
using Talbenor.WorkloadModeller.Database;
using Excel = Microsoft.Office.Interop.Excel;

namespace WorkloadModeller
{
	public partial class wmWorkbook
	{
		/// <summary>
		/// Only sheet indices 2 to 9 are accepted; any other index throws. The period label comes
		/// from sheetIndex minus 2, so sheet 2 maps to period 0 and sheet 9 to period 7. Any
		/// conversion or write failure returns false and sets LastError, but statements that
		/// already ran are not undone here.
		/// </summary>
		private bool ImportSheet(Excel.Workbook workBook, SQLiteCommand sqlCmd, int importKind, int sheetIndex, List<string> names, List<string> otherNames)
		{
			if (sheetIndex < 2 || sheetIndex > 9)
			{
				throw new ApplicationException(EmbeddedStringLoader.GetString(942306103));
			}
			bool success = true;
			string periodLabel = GetPeriodLabel(sheetIndex - 2);
			Excel.Worksheet worksheet = (Excel.Worksheet)workBook.Worksheets[sheetIndex];
			Excel.Range usedRange = worksheet.UsedRange;
			// The column loop runs from 2 to lastColumn + 1, which equals the used column count.
			// With 5 used columns, it reads columns 2 to 5.
			int lastColumn = usedRange.Columns.Count - 1;
			int firstDataRow = 2;
			double headerValue = 0;
			// If cell A2 holds a number, names are read from row 1 and data starts at row 2.
			// Otherwise an extra header row is assumed, so names come from row 2 and data from row
			// 3.
			if (!double.TryParse(worksheet.Cells[2, 1].Text, out headerValue))
			{
				firstDataRow = 3;
			}
			// The check needs the rows up to the header plus hours 0 to 23, so a
			// partial day is rejected before anything is written.
			if (usedRange.Rows.Count < firstDataRow + 23)
			{
				LastError = EmbeddedStringLoader.GetString(942306539);
				return false;
			}
			try
			{
				for (int column = 2; column <= lastColumn + 1; column++)
				{
					string name = Convert.ToString(worksheet.Cells[firstDataRow - 1, column].Text);
					// When importKind is 0, each new name goes into names. For any other kind, a
					// name goes into otherNames only if neither list already holds it, so a
					// repeated column name is recorded once.
					if (importKind == 0)
					{
						if (!names.Contains(name))
						{
							names.Add(name);
						}
					}
					else if (!names.Contains(name) && !otherNames.Contains(name))
					{
						otherNames.Add(name);
					}
					for (int hour = 0; hour <= 23; hour++)
					{
						// Blank or non-integer cell text makes Convert.ToInt32 throw. That lands
						// in the catch block and ends the import at that cell.
						int value = Convert.ToInt32(worksheet.Cells[firstDataRow + hour, column].Text);
						// Single quotes in the name are doubled before it goes into the statement,
						// so A'B becomes A''B.
						sqlCmd.CommandText = string.Format(EmbeddedStringLoader.GetString(942306443), importKind, periodLabel, (name ?? string.Empty).Replace("'", "''"), hour, value);
						sqlCmd.ExecuteNonQuery();
					}
				}
			}
			catch (Exception ex)
			{
				success = false;
				LastError = ex.Message;
			}
			return success;
		}

		private void LoadLookupTables()
		{
			BaseNames = ModellerUtilities.GetColumnValues(Select.BaseNameList, null, null, false, 0);
			DistrictNames = ModellerUtilities.GetColumnValues(Select.DistrictNameList, null, null, false, 0);
			VehicleNames = ModellerUtilities.GetColumnValues(Select.VehicleNameList, null, null, false, 0);
			VehicleIds = ModellerUtilities.GetColumnValues(Select.VehicleIdList, null, null, false, 0);
		}

		/// <summary>
		/// After this runs, ClassifyEntry dereferences null lists, so LoadLookupTables has to run
		/// again before any further classification.
		/// </summary>
		private void ClearLookupTables()
		{
			if (BaseNames != null)
			{
				BaseNames.Clear();
			}
			BaseNames = null;
			if (DistrictNames != null)
			{
				DistrictNames.Clear();
			}
			DistrictNames = null;
			if (VehicleNames != null)
			{
				VehicleNames.Clear();
			}
			VehicleNames = null;
			if (VehicleIds != null)
			{
				VehicleIds.Clear();
			}
			VehicleIds = null;
		}

		/// <summary>
		/// All ref parts are reset to empty, and the first matching category in this order is
		/// returned: a fixed literal, a base name, a district name, a fixed prefix, a vehicle id, a
		/// parsable entry, then a fallback. Base, district and vehicle-id checks use exact Contains
		/// on the upper-cased input, so a lower-case list entry never matches.
		/// </summary>
		private string ClassifyEntry(string str, ref string prefix, ref string baseName, ref string category, ref string vehicleName, ref string detail)
		{
			prefix = string.Empty;
			baseName = string.Empty;
			category = string.Empty;
			vehicleName = string.Empty;
			detail = string.Empty;
			if (string.Compare(str.ToUpper(), EmbeddedStringLoader.GetString(942305998), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
			{
				return EmbeddedStringLoader.GetString(942305998);
			}
			if (BaseNames.Contains(str.ToUpper()))
			{
				return EmbeddedStringLoader.GetString(942387329);
			}
			if (DistrictNames.Contains(str.ToUpper()))
			{
				return EmbeddedStringLoader.GetString(942306318);
			}
			if (str.StartsWith(EmbeddedStringLoader.GetString(942385238), StringComparison.InvariantCultureIgnoreCase))
			{
				return EmbeddedStringLoader.GetString(942309116);
			}
			if (VehicleIds.Contains(str.ToUpper()))
			{
				detail = EmbeddedStringLoader.GetString(942388899);
				LookupVehicleInfo(str, ref baseName, ref category);
				return EmbeddedStringLoader.GetString(942306330);
			}
			if (TryParseEntry(str, ref prefix, ref baseName, ref category, ref vehicleName))
			{
				detail = EmbeddedStringLoader.GetString(942306346);
				return EmbeddedStringLoader.GetString(942306330);
			}
			return EmbeddedStringLoader.GetString(942305587);
		}

		/// <summary>
		/// The class stays empty when the stored class equals a fixed value, compared ignoring
		/// case, kana type and width.
		/// </summary>
		private void LookupVehicleInfo(string str, ref string baseName, ref string vehicleClass)
		{
			baseName = string.Empty;
			vehicleClass = string.Empty;
			baseName = ModellerUtilities.Database.GetBaseInfo(Select.VehicleBase, str);
			string vehicleClassForVehicleId = ModellerUtilities.Database.GetVehicleClassForVehicleId(string.Empty, str);
			if (string.Compare(vehicleClassForVehicleId.ToUpper(), EmbeddedStringLoader.GetString(942306366), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0)
			{
				vehicleClass = vehicleClassForVehicleId;
			}
		}

		/// <summary>
		/// The first base name in list order that prefixes the body wins. With bases AB and ABC
		/// listed in that order, a body starting ABC takes AB.
		/// </summary>
		private bool TryParseEntry(string str, ref string prefix, ref string baseName, ref string district, ref string vehicleName)
		{
			bool result = false;
			prefix = string.Empty;
			baseName = string.Empty;
			district = string.Empty;
			vehicleName = string.Empty;
			Regex regex = new Regex(EmbeddedStringLoader.GetString(942306764), RegexOptions.IgnoreCase);
			if (regex.IsMatch(str))
			{
				Match match = regex.Match(str);
				prefix = match.Groups[EmbeddedStringLoader.GetString(942306802)].Value.ToUpper();
				string body = match.Groups[EmbeddedStringLoader.GetString(942306694)].Value.ToUpper();
				string matchedBase = null;
				foreach (string name in BaseNames)
				{
					if (body.StartsWith(name))
					{
						matchedBase = name;
						break;
					}
				}
				if (!string.IsNullOrWhiteSpace(matchedBase) && body.Length >= matchedBase.Length + 3)
				{
					// Body is taken to hold the base name, a three-character separator, then the
					// rest; a body shorter than the base plus three is not parsed.
					string rest = body.Substring(matchedBase.Length + 3, body.Length - matchedBase.Length - 3);
					string matchedDistrict = null;
					foreach (string name in DistrictNames)
					{
						if (rest.StartsWith(name))
						{
							matchedDistrict = name;
							break;
						}
					}
					// matchedDistrict is null when no district prefixes the rest, and the entry
					// is then not parsed.
					if (matchedDistrict == null)
					{
						result = false;
					}
					else if (rest.Length > matchedDistrict.Length + 3)
					{
						string remainder = rest.Substring(matchedDistrict.Length + 3, rest.Length - matchedDistrict.Length - 3);
						string matchedVehicle = null;
						foreach (string name in VehicleNames)
						{
							if (string.Compare(name ?? string.Empty, remainder ?? string.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
							{
								matchedVehicle = name;
								break;
							}
						}
						// A remainder that matches no vehicle name leaves result false and every
						// ref part empty, even though the base and district matched.
						if (matchedVehicle != null)
						{
							baseName = matchedBase;
							district = matchedDistrict;
							vehicleName = matchedVehicle;
							result = true;
						}
					}
					else
					{
						// A rest no longer than the district plus three succeeds with an empty
						// vehicle. For example, body AB---CD gives rest CD; with district CD, the
						// length 2 is not greater than 5, so only the base and district are
						// returned.
						baseName = matchedBase;
						district = matchedDistrict;
						result = true;
					}
				}
			}
			return result;
		}
	}
}
