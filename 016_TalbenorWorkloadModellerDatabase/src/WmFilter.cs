/*
 * Holds the Workload Modeller's incident filter and keeps it in the SIS profile through
 * Desktop.GetProfileStr and SetProfileStr. SectionValues is the one list of each section's names
 * and values: Save writes that list, and Load reads the same keys back and parses them in its own
 * switch, so a new setting needs a case in both switches. Months and hours sit in bool arrays
 * behind one property per item. They are kept in the profile as comma lists, months counted from 1
 * and hours from 0, and are also offered as SQL lists and reader texts.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Talbenor.SIS.GisLink.Library;

namespace Talbenor.WorkloadModeller.Database
{
    /// <summary>
    /// The incident filter of the Workload Modeller, kept in the SIS profile. Each group of
    /// settings is a section: its values are kept under the keys section + "_" + name, so a form
    /// can load and save one section without touching the others. The filter form names its
    /// sections through hidden strings, which this class doesn't name: there each load and save
    /// takes the whole filter.
    /// </summary>
    public class WmFilter
    {
        #region Sections
        /// <summary>
        /// Each value is the prefix of its section's profile keys, so renaming one leaves settings
        /// kept under the old prefix unread.
        /// </summary>
        public const string SectionIncidentActual = "WmFilterIncidentActual";
        public const string SectionIncidentOriginal = "WmFilterIncidentOriginal";
        public const string SectionStationOwning = "WmFilterStationOwning";
        public const string SectionVehicleType = "WmFilterVehicleType";
        public const string SectionDateOnAfter = "WmFilterDateOnAfter";
        public const string SectionDateBefore = "WmFilterDateBefore";
        public const string SectionSpatial = "WmFilterSpatial";
        public const string SectionLifeRisk = "WmFilterLifeRisk";
        public const string SectionMonth = "WmFilterMonth";
        public const string SectionDayOfWeek = "WmFilterDayOfWeek";
        public const string SectionHour = "WmFilterHour";

        /// <summary>
        /// Whole-filter loads and saves walk this list in this order. A section constant missing
        /// from it is skipped by them, and SectionOrAll treats it as unknown, so it means the whole
        /// filter.
        /// </summary>
        private static readonly string[] Sections = { SectionIncidentActual, SectionIncidentOriginal, SectionStationOwning, SectionVehicleType, SectionDateOnAfter,
            SectionDateBefore, SectionSpatial, SectionLifeRisk, SectionMonth, SectionDayOfWeek, SectionHour };
        #endregion

        #region Settings
        public bool ApplyIncidentActual;
        public string IncidentActualFilter;
        public bool ApplyIncidentOriginal;
        public string IncidentOriginalFilter;
        public bool ApplyStationOwning;
        public string StationOwningFilter;
        public bool ApplyVehicleType;
        public string VehicleTypeFilter;
        /// <summary>
        /// Dates as the forms write them, "#dd/MM/yyyy#"; null when none is kept.
        /// </summary>
        public bool ApplyDateOnAFter;
        /// <summary>
        /// Kept as the text the form gives. It is neither parsed nor checked here.
        /// </summary>
        public string DateOnAfter;
        public bool ApplyDateBefore;
        public string DateBefore;
        public bool ApplySpatialFilter;
        public bool ApplyLifeRiskFilter;
        public string LifeRiskFilter;
        public bool IncludeNotALifeRisk;
        /// <summary>
        /// Neither saved nor loaded, so it holds this default unless a caller sets it.
        /// </summary>
        public string NotALifeRiskText = "Not a life risk";
        public bool ApplyMonth;
        public bool ApplyDayOfWeek;
        /// <summary>
        /// Separate fields rather than an array. DayFlags packs them Sunday first, the same order
        /// as DayNames.
        /// </summary>
        public bool DaySun, DayMon, DayTue, DayWed, DayThu, DayFri, DaySat;
        public bool ApplyHourOfDay;

        /// <summary>
        /// The chosen months, index 0 January, and hours of the day.
        /// </summary>
        private readonly bool[] months = new bool[12];
        /// <summary>
        /// The index is the hour itself, 0 to 23.
        /// </summary>
        private readonly bool[] hours = new bool[24];

        /// <summary>
        /// Index 0 is January. The profile text and MonthInText add 1 to each index.
        /// </summary>
        public bool MonthJan { get { return months[0]; } set { months[0] = value; } }
        public bool MonthFeb { get { return months[1]; } set { months[1] = value; } }
        public bool MonthMar { get { return months[2]; } set { months[2] = value; } }
        public bool MonthApr { get { return months[3]; } set { months[3] = value; } }
        public bool MonthMay { get { return months[4]; } set { months[4] = value; } }
        public bool MonthJun { get { return months[5]; } set { months[5] = value; } }
        public bool MonthJul { get { return months[6]; } set { months[6] = value; } }
        public bool MonthAug { get { return months[7]; } set { months[7] = value; } }
        public bool MonthSep { get { return months[8]; } set { months[8] = value; } }
        public bool MonthOct { get { return months[9]; } set { months[9] = value; } }
        public bool MonthNov { get { return months[10]; } set { months[10] = value; } }
        public bool MonthDec { get { return months[11]; } set { months[11] = value; } }

        public bool Hour0 { get { return hours[0]; } set { hours[0] = value; } }
        public bool Hour1 { get { return hours[1]; } set { hours[1] = value; } }
        public bool Hour2 { get { return hours[2]; } set { hours[2] = value; } }
        public bool Hour3 { get { return hours[3]; } set { hours[3] = value; } }
        public bool Hour4 { get { return hours[4]; } set { hours[4] = value; } }
        public bool Hour5 { get { return hours[5]; } set { hours[5] = value; } }
        public bool Hour6 { get { return hours[6]; } set { hours[6] = value; } }
        public bool Hour7 { get { return hours[7]; } set { hours[7] = value; } }
        public bool Hour8 { get { return hours[8]; } set { hours[8] = value; } }
        public bool Hour9 { get { return hours[9]; } set { hours[9] = value; } }
        public bool Hour10 { get { return hours[10]; } set { hours[10] = value; } }
        public bool Hour11 { get { return hours[11]; } set { hours[11] = value; } }
        public bool Hour12 { get { return hours[12]; } set { hours[12] = value; } }
        public bool Hour13 { get { return hours[13]; } set { hours[13] = value; } }
        public bool Hour14 { get { return hours[14]; } set { hours[14] = value; } }
        public bool Hour15 { get { return hours[15]; } set { hours[15] = value; } }
        public bool Hour16 { get { return hours[16]; } set { hours[16] = value; } }
        public bool Hour17 { get { return hours[17]; } set { hours[17] = value; } }
        public bool Hour18 { get { return hours[18]; } set { hours[18] = value; } }
        public bool Hour19 { get { return hours[19]; } set { hours[19] = value; } }
        public bool Hour20 { get { return hours[20]; } set { hours[20] = value; } }
        public bool Hour21 { get { return hours[21]; } set { hours[21] = value; } }
        public bool Hour22 { get { return hours[22]; } set { hours[22] = value; } }
        public bool Hour23 { get { return hours[23]; } set { hours[23] = value; } }
        #endregion

        /// <summary>
        /// A filter with every filter off.
        /// </summary>
        public WmFilter()
        {
        }

        /// <summary>
        /// The whole filter kept in the profile.
        /// </summary>
        public WmFilter(Desktop Sis)
        {
            // Each section loads on its own. A key missing from the profile reads as empty, which
            // leaves that switch off and that text null.
            foreach (string section in Sections)
            {
                Load(Sis, section);
            }
        }

        /// <summary>
        /// One section of the filter kept in the profile; the others stay off. A section this class
        /// doesn't name stands for the whole filter.
        /// </summary>
        public WmFilter(Desktop Sis, string Section)
        {
            // For example, SectionHour loads only the hours. A null or unknown name loads all
            // eleven sections.
            foreach (string section in SectionOrAll(Section))
            {
                Load(Sis, section);
            }
        }

        #region Profile
        /// <summary>
        /// Writes every key of every section, including the switched-off ones, so the profile ends
        /// up matching this object.
        /// </summary>
        public void Save(Desktop Sis)
        {
            foreach (string section in Sections)
            {
                Save(Sis, section);
            }
        }

        public void Save(Desktop Sis, string Section)
        {
            foreach (string section in SectionOrAll(Section))
            {
                foreach (KeyValuePair<string, string> value in SectionValues(section))
                {
                    // Null is written as an empty string, and Load reads empty back as null. A
                    // saved empty string therefore also comes back as null.
                    Sis.SetProfileStr(section + "_" + value.Key, value.Value ?? string.Empty);
                }
            }
        }

        private static string[] SectionOrAll(string Section)
        {
            // An exact, case-sensitive match. A null name matches nothing and so selects every
            // section.
            return Sections.Contains(Section) ? new[] { Section } : Sections;
        }

        private void Load(Desktop Sis, string Section)
        {
            // The section's keys come from SectionValues, so Load reads exactly the keys that Save
            // writes.
            Dictionary<string, string> values = new Dictionary<string, string>();
            foreach (KeyValuePair<string, string> value in SectionValues(Section))
            {
                string text = Sis.GetProfileStr(Section + "_" + value.Key, string.Empty);
                // Empty text is stored as null, so get returns null for both an empty key and a
                // missing one.
                values[value.Key] = text.Length == 0 ? null : text;
            }
            // Save writes "True" or "False". bool.TryParse accepts these in any case; any other
            // text, or a missing key, counts as false.
            Func<string, bool> flag = key => values.TryGetValue(key, out string text) && bool.TryParse(text, out bool on) && on;
            Func<string, string> get = key => values.TryGetValue(key, out string text) ? text : null;
            // A section with no case here also returns no keys from SectionValues, so nothing is
            // read and no field changes.
            switch (Section)
            {
                case SectionIncidentActual: ApplyIncidentActual = flag("Apply"); IncidentActualFilter = get("Filter"); break;
                case SectionIncidentOriginal: ApplyIncidentOriginal = flag("Apply"); IncidentOriginalFilter = get("Filter"); break;
                case SectionStationOwning: ApplyStationOwning = flag("Apply"); StationOwningFilter = get("Filter"); break;
                case SectionVehicleType: ApplyVehicleType = flag("Apply"); VehicleTypeFilter = get("Filter"); break;
                case SectionDateOnAfter: ApplyDateOnAFter = flag("Apply"); DateOnAfter = get("Date"); break;
                case SectionDateBefore: ApplyDateBefore = flag("Apply"); DateBefore = get("Date"); break;
                case SectionSpatial: ApplySpatialFilter = flag("Apply"); break;
                case SectionLifeRisk: ApplyLifeRiskFilter = flag("Apply"); LifeRiskFilter = get("Filter"); IncludeNotALifeRisk = flag("IncludeNotALifeRisk"); break;
                // The profile holds months counted from 1: "1,12" gives indexes 0 and 11. "0"
                // turns into -1 and "13" into 12, and SetFlags skips both.
                case SectionMonth: ApplyMonth = flag("Apply"); SetFlags(months, Numbers(get("Months")).Select(m => m - 1)); break;
                case SectionDayOfWeek:
                    ApplyDayOfWeek = flag("Apply");
                    DaySun = flag("Sun"); DayMon = flag("Mon"); DayTue = flag("Tue"); DayWed = flag("Wed"); DayThu = flag("Thu"); DayFri = flag("Fri"); DaySat = flag("Sat");
                    break;
                // Hours are stored as they are, so "24" is out of range and skipped.
                case SectionHour: ApplyHourOfDay = flag("Apply"); SetFlags(hours, Numbers(get("Hours"))); break;
            }
        }

        /// <summary>
        /// The names and values a section keeps; an unknown section keeps nothing.
        /// </summary>
        private IEnumerable<KeyValuePair<string, string>> SectionValues(string Section)
        {
            // Bools become "True" or "False". Any other value is cast to string, so every value
            // passed in must be a bool or a string, and a null string stays null.
            Func<string, object, KeyValuePair<string, string>> pair = (key, value) => new KeyValuePair<string, string>(key, value is bool b ? b.ToString() : (string)value);
            switch (Section)
            {
                case SectionIncidentActual: return new[] { pair("Apply", ApplyIncidentActual), pair("Filter", IncidentActualFilter) };
                case SectionIncidentOriginal: return new[] { pair("Apply", ApplyIncidentOriginal), pair("Filter", IncidentOriginalFilter) };
                case SectionStationOwning: return new[] { pair("Apply", ApplyStationOwning), pair("Filter", StationOwningFilter) };
                case SectionVehicleType: return new[] { pair("Apply", ApplyVehicleType), pair("Filter", VehicleTypeFilter) };
                case SectionDateOnAfter: return new[] { pair("Apply", ApplyDateOnAFter), pair("Date", DateOnAfter) };
                case SectionDateBefore: return new[] { pair("Apply", ApplyDateBefore), pair("Date", DateBefore) };
                case SectionSpatial: return new[] { pair("Apply", ApplySpatialFilter) };
                case SectionLifeRisk: return new[] { pair("Apply", ApplyLifeRiskFilter), pair("Filter", LifeRiskFilter), pair("IncludeNotALifeRisk", IncludeNotALifeRisk) };
                // For example, January and December (indexes 0 and 11) are saved as "1,12".
                case SectionMonth: return new[] { pair("Apply", ApplyMonth), pair("Months", string.Join(",", Chosen(months).Select(m => m + 1))) };
                case SectionDayOfWeek:
                    return new[] { pair("Apply", ApplyDayOfWeek), pair("Sun", DaySun), pair("Mon", DayMon), pair("Tue", DayTue), pair("Wed", DayWed), pair("Thu", DayThu),
                        pair("Fri", DayFri), pair("Sat", DaySat) };
                // For example, hours 0, 7 and 23 give "0,7,23". With no hour chosen this is "",
                // which Load reads back as no hours.
                case SectionHour: return new[] { pair("Apply", ApplyHourOfDay), pair("Hours", string.Join(",", Chosen(hours))) };
                // With no keys, Save writes nothing and Load reads nothing for this name.
                default: return new KeyValuePair<string, string>[0];
            }
        }

        private static List<int> Numbers(string text)
        {
            // Text that is not a number becomes -1 and is dropped along with other negatives: "3,
            // x, -2, 5" gives 3 and 5. Values that are too large are left for SetFlags to drop.
            return SplitValues(text).Select(v => int.TryParse(v, NumberStyles.Integer, CultureInfo.InvariantCulture, out int n) ? n : -1).Where(n => n >= 0).ToList();
        }

        /// <summary>
        /// The values of a filter text: separated by commas, trimmed, empty ones left out.
        /// </summary>
        public static List<string> SplitValues(string filter)
        {
            // For example, " a, ,b " gives "a" and "b". A null filter gives an empty list.
            return (filter ?? string.Empty).Split(',').Select(v => v.Trim()).Where(v => v.Length > 0).ToList();
        }
        #endregion

        /// <summary>
        /// Only the Apply switches are cleared. Filter texts, dates, IncludeNotALifeRisk and the
        /// chosen months, days and hours keep their values.
        /// </summary>
        public void SetAllFiltersOff()
        {
            ApplyIncidentActual = ApplyIncidentOriginal = ApplyStationOwning = ApplyVehicleType = false;
            ApplyDateOnAFter = ApplyDateBefore = ApplySpatialFilter = ApplyLifeRiskFilter = false;
            ApplyMonth = ApplyDayOfWeek = ApplyHourOfDay = false;
        }

        #region Texts
        private static IEnumerable<int> Chosen(bool[] flags)
        {
            // Returns the indexes of set flags in rising order, so every list built from it is in
            // calendar order whatever order the input had.
            return Enumerable.Range(0, flags.Length).Where(i => flags[i]);
        }

        /// <summary>
        /// Sets the flags of the indexes given (those in range) and clears the others.
        /// </summary>
        private static void SetFlags(bool[] flags, IEnumerable<int> chosen)
        {
            // Clearing first makes each call replace the whole choice instead of adding to it.
            Array.Clear(flags, 0, flags.Length);
            // Skips indexes outside the array, including the -1 that NamesIn and the number
            // parsers give for text they can't read.
            foreach (int i in chosen.Where(i => i >= 0 && i < flags.Length))
            {
                flags[i] = true;
            }
        }

        /// <summary>
        /// The indexes of the names a text lists, compared without regard to case.
        /// </summary>
        private static IEnumerable<int> NamesIn(string text, string[] names)
        {
            // FindIndex gives -1 for a name not in the list. For example, "jan, foo" against
            // MonthNames gives 0 and -1, so only January is set.
            return SplitValues(text).Select(v => Array.FindIndex(names, n => n.Equals(v, StringComparison.OrdinalIgnoreCase)));
        }

        /// <summary>
        /// AbbreviatedMonthNames has 13 entries, the last one empty. Take(12) drops it so that
        /// indexes match the months array. The invariant culture keeps the names the same on every
        /// machine.
        /// </summary>
        private static readonly string[] MonthNames = CultureInfo.InvariantCulture.DateTimeFormat.AbbreviatedMonthNames.Take(12).ToArray();
        /// <summary>
        /// Seven names with Sunday at index 0, the order DayFlags and the day setter use.
        /// </summary>
        private static readonly string[] DayNames = CultureInfo.InvariantCulture.DateTimeFormat.AbbreviatedDayNames;

        /// <summary>
        /// The months as a SQL list of month numbers, "1,2,12"; null when none is chosen.
        /// </summary>
        public string MonthInText
        {
            // For example, February and December give "2,12".
            get { return months.Any(m => m) ? string.Join(",", Chosen(months).Select(m => m + 1)) : null; }
        }

        /// <summary>
        /// The months for a reader, "Jan, Feb"; empty when none is chosen. Set from such a text.
        /// </summary>
        public string MonthsAsText
        {
            // For example, months[1] and months[2] set give "Feb, Mar".
            get { return string.Join(", ", Chosen(months).Select(m => MonthNames[m])); }
            // Replaces the whole choice: names not in the list are ignored, and a null or empty
            // text clears every month.
            set { SetFlags(months, NamesIn(value, MonthNames)); }
        }

        /// <summary>
        /// The days for a reader, "Mon, Wed"; empty when none is chosen. Set from such a text.
        /// </summary>
        public string DaysOfWeekAsText
        {
            // DayFlags is built afresh on each read, so this reflects the current day fields.
            get { return string.Join(", ", Chosen(DayFlags).Select(d => DayNames[d])); }
            set
            {
                // A temporary array lets SetFlags be used for the separate day fields. Every field
                // is then assigned, so days the text doesn't name become false.
                bool[] days = new bool[7];
                SetFlags(days, NamesIn(value, DayNames));
                DaySun = days[0]; DayMon = days[1]; DayTue = days[2]; DayWed = days[3]; DayThu = days[4]; DayFri = days[5]; DaySat = days[6];
            }
        }

        private bool[] DayFlags
        {
            get { return new[] { DaySun, DayMon, DayTue, DayWed, DayThu, DayFri, DaySat }; }
        }

        /// <summary>
        /// The hours as a SQL list, "0,7,23" (null when none is chosen), or for a reader as
        /// "00:00, 07:00" (empty when none is chosen).
        /// </summary>
        public string HourInDayText(bool ForSql)
        {
            if (ForSql)
            {
                // Hours are not padded here: 7 is written "7", not "07".
                return hours.Any(h => h) ? string.Join(",", Chosen(hours)) : null;
            }
            // For example, hours 0 and 7 give "00:00, 07:00".
            return string.Join(", ", Chosen(hours).Select(h => string.Format(CultureInfo.InvariantCulture, "{0:00}:00", h)));
        }

        /// <summary>
        /// Sets the hours from a reader's text, "00:00, 07:00".
        /// </summary>
        public void SetHoursFromText(string text)
        {
            // Only the part before the first colon is read, so "07:30" and "7" both give hour 7.
            // "x:00" gives -1 and "24:00" is out of range, and SetFlags skips both.
            SetFlags(hours, SplitValues(text).Select(v => int.TryParse(v.Split(':')[0], NumberStyles.Integer, CultureInfo.InvariantCulture, out int h) ? h : -1));
        }
        #endregion
    }
}
