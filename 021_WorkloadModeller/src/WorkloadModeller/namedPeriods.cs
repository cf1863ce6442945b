/*
 * Decides whether an incident date and time falls inside a named period, using the period names
 * the database returns. The constructor fills the period list once. dateTimeInPeriod then walks
 * that list in order and, for each period whose name matches (or for every period when the name is
 * "+"), tests each of its elements in turn. An element matches only when the time of day, the
 * weekday and both the from and to date bounds all pass. A stored -1 in an element's date fields
 * acts as a wildcard, so a bound can be a full date or can recur every month or every year. The
 * first matching period wins, and its name is handed back through the ref parameter.
 */
namespace WorkloadModeller
{
    #region Using Directives
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Globalization;
    #endregion

    /// <summary>
    /// The named periods.
    /// </summary>
    public class namedPeriods
    {
        /// <summary>
        /// The list keeps the database row order, and that order decides which period is reported
        /// when several could match.
        /// </summary>
        private List<namedPeriod> Fperiods = new List<namedPeriod>();

        /// <summary>
        /// Initializes a new instance of the <see cref="namedPeriods"/> class.
        /// </summary>
        public namedPeriods()
        {
            DataTable rstNamedPeriods = ModellerUtilities.Database.GetData(Talbenor.WorkloadModeller.Database.Select.spLoadNamedPeriodNames);
            for (int intIndex = 0, loopTo = rstNamedPeriods.Rows.Count - 1; intIndex <= loopTo; intIndex++)
            {
                // Only column 1 of each row is read, as the period name.
                namedPeriod item = new namedPeriod(Convert.ToString(rstNamedPeriods.Rows[intIndex][1]), null);
                Fperiods.Add(item);
            }
        }

        /// <summary>
        /// Gets the periods.
        /// </summary>
        /// <value>
        /// The periods.
        /// </value>
        public List<namedPeriod> Periods
        {
            // Returns the list itself rather than a copy, so adding or removing entries through it
            // changes what later matching searches.
            get
            {
                return Fperiods;
            }
        }

        /// <summary>
        /// Gets the match time period.
        /// </summary>
        /// <param name="periodName">Name of the period.</param>
        /// <param name="incidentDateTime">The incident date time.</param>
        /// <param name="matchedPeriodName">Name of the matched period.</param>
        /// <returns>The value.</returns>
        private bool getMatchTimePeriod(string periodName, DateTime incidentDateTime, ref string matchedPeriodName)
        {
            // The name is cleared first, so a caller sees an empty name whenever false is
            // returned.
            matchedPeriodName = string.Empty;
            foreach (namedPeriod period in Fperiods)
            {
                // Names compare without regard to case, kana type or width. The non-short-circuit
                // | evaluates both sides. A periodName of "+" matches every period, so the result
                // is the first period in list order that has a matching element.
                // periodName.ToUpper() throws NullReferenceException when periodName is null.
                if ((CultureInfo.CurrentCulture.CompareInfo.Compare(periodName.ToUpper(), period.Name.ToUpper(), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) | (CultureInfo.CurrentCulture.CompareInfo.Compare(periodName, "+", CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0))
                {
                    foreach (namedPeriodElement element in period.elements)
                    {
                        // The first element that matches ends the whole search, so later elements
                        // and periods are not tested.
                        if (getMatchTimePeriod(element, incidentDateTime))
                        {
                            matchedPeriodName = period.Name;
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Gets the match time period.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <param name="incidentDateTime">The incident date time.</param>
        /// <returns>A bool.</returns>
        private bool getMatchTimePeriod(namedPeriodElement element, DateTime incidentDateTime)
        {
            // An OLE Automation date holds the day count in its integer part and the time of day
            // in its fraction, so subtracting the floor leaves the clock time as a fraction of a
            // day. Example: 14:30 gives 0.6042, which lies inside an element running from 0.5
            // (12:00) to 0.75 (18:00).
            double testTimePeriod = incidentDateTime.ToOADate();
            long testDay = Convert.ToInt64(Math.Round(Math.Floor(testTimePeriod)));
            double testTime = testTimePeriod - testDay;
            // The start is inclusive and the end exclusive. An element whose end is at or before
            // its start therefore matches no time, and loadFromGridRow rejects such rows entered
            // in the grid.
            if ((testTime < element.startTime) | (testTime >= element.endTime))
            {
                return false;
            }

            //// TestAllDays
            if (!element.allDays)
            {
                //// Not allDays: Test days
                {
                    // This check is reached only when some day letter is missing from the element.
                    // An element with an empty day string matches no weekday here, unlike its Days
                    // property, which reports all seven days when the string is empty.
                    string testDayOfWeek = incidentDateTime.DayOfWeek.ToString().ToUpper();
                    CompareInfo compareInfo = CultureInfo.CurrentCulture.CompareInfo;
                    CompareOptions textCompare = CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth;

                    if (compareInfo.Compare(testDayOfWeek, "MONDAY", textCompare) == 0)
                    {
                        if (!element.monday)
                        {
                            return false;
                        }
                    }
                    else if (compareInfo.Compare(testDayOfWeek, "TUESDAY", textCompare) == 0)
                    {
                        if (!element.tuesday)
                        {
                            return false;
                        }
                    }
                    else if (compareInfo.Compare(testDayOfWeek, "WEDNESDAY", textCompare) == 0)
                    {
                        if (!element.wednesday)
                        {
                            return false;
                        }
                    }
                    else if (compareInfo.Compare(testDayOfWeek, "THURSDAY", textCompare) == 0)
                    {
                        if (!element.thursday)
                        {
                            return false;
                        }
                    }
                    else if (compareInfo.Compare(testDayOfWeek, "FRIDAY", textCompare) == 0)
                    {
                        if (!element.friday)
                        {
                            return false;
                        }
                    }
                    else if (compareInfo.Compare(testDayOfWeek, "SATURDAY", textCompare) == 0)
                    {
                        if (!element.saturday)
                        {
                            return false;
                        }
                    }
                    else if (compareInfo.Compare(testDayOfWeek, "SUNDAY", textCompare) == 0)
                    {
                        if (!element.sunday)
                        {
                            return false;
                        }
                    }
                    else
                    {
                        throw new ApplicationException("Unexpected DayOfWeek Value");
                    }
                }
            }

            // The from test runs before the to test and both must pass; the from bound is
            // inclusive and the to bound is exclusive.
            if (!TestFromDate(element, incidentDateTime))
            {
                return false;
            }

            if (TestToDate(element, incidentDateTime))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Tests from date.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <param name="incidentDateTime">The incident date time.</param>
        /// <returns>A bool.</returns>
        private bool TestFromDate(namedPeriodElement element, DateTime incidentDateTime)
        {
            // A bound whose three parts are all -1 does not restrict the date.
            if (element.fromDay == -1 & element.fromMonth == -1 & element.fromYear == -1)
            {
                return true;
            }

            //// Find out if the From Element has complete date time or if it contains wildcards
            if (element.fromDay != -1 & element.fromMonth != -1 & element.fromYear != -1)
            {
                // new DateTime throws ArgumentOutOfRangeException for an impossible stored date
                // such as 31 February, and nothing in this method catches it.
                var testDateTime = new DateTime(element.fromYear, element.fromMonth, element.fromDay);
                // & binds tighter than |, so this reads (same or later year and a later day of
                // year) or a later year. The comparison is inclusive, so the from date itself
                // passes.
                if (incidentDateTime.DayOfYear >= testDateTime.DayOfYear & incidentDateTime.Year >= element.fromYear | incidentDateTime.Year > element.fromYear)
                {
                    // Example: with a from date of 15 March 2020 (day of year 75), 1 April 2020
                    // (day 92) and 1 January 2021 (a later year) pass, while 1 March 2020 (day 61)
                    // fails.
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (element.fromDay == -1 & element.fromMonth != -1 & element.fromYear != -1)
            {
                // The month must be reached within the from year, and any later year passes
                // whatever the month. Example: from June 2020, May 2021 passes and May 2020 fails.
                if (incidentDateTime.Month >= element.fromMonth & incidentDateTime.Year >= element.fromYear | incidentDateTime.Year > element.fromYear)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (element.fromDay != -1 & element.fromMonth != -1 & element.fromYear == -1)
            {
                // With no year the bound recurs every year: in the from month both day and month
                // are checked, and any later month passes. Example: from 10 March, 5 April and 12
                // March pass, while 5 March and 12 February fail.
                if (incidentDateTime.Day >= element.fromDay & incidentDateTime.Month >= element.fromMonth | incidentDateTime.Month > element.fromMonth)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (element.fromDay != -1 & element.fromMonth == -1 & element.fromYear != -1)
            {
                // With a day and a year but no month, the day is compared in any month of the from
                // year. Example: day 15 in 2020 passes 20 May 2020 but fails 10 May 2020, and
                // every date in a later year passes.
                if (incidentDateTime.Day >= element.fromDay & incidentDateTime.Year >= element.fromYear | incidentDateTime.Year > element.fromYear)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (element.fromDay != -1 & element.fromMonth == -1 & element.fromYear == -1)
            {
                // A day alone recurs monthly, passing from that day to the end of each month.
                if (incidentDateTime.Day >= element.fromDay)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (element.fromDay == -1 & element.fromMonth != -1 & element.fromYear == -1)
            {
                // A month alone recurs yearly, passing from that month through December.
                if (incidentDateTime.Month >= element.fromMonth)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (element.fromDay == -1 & element.fromMonth == -1 & element.fromYear != -1)
            {
                // Any date in the from year or later passes.
                if (incidentDateTime.Year >= element.fromYear)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }

            return false;
        }

        /// <summary>
        /// Tests to date.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <param name="incidentDateTime">The incident date time.</param>
        /// <returns>A bool.</returns>
        private bool TestToDate(namedPeriodElement element, DateTime incidentDateTime)
        {
            // This mirrors TestFromDate, but every comparison is strict, so the to day, month or
            // year itself is excluded.
            if (element.toDay == -1 & element.toMonth == -1 & element.toYear == -1)
            {
                return true;
            }

            //// Find out if the To Element has complete date time or if it contains wildcards
            if (element.toDay != -1 & element.toMonth != -1 & element.toYear != -1)
            {
                var testDateTime = new DateTime(element.toYear, element.toMonth, element.toDay);
                // The precedence matches the from test: an earlier day of year in the same or an
                // earlier year, or any earlier year. Example: to 15 March 2020, 14 March 2020
                // passes, while 15 March 2020 and 1 January 2021 fail.
                if (incidentDateTime.DayOfYear < testDateTime.DayOfYear & incidentDateTime.Year <= element.toYear | incidentDateTime.Year < element.toYear)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (element.toDay == -1 & element.toMonth != -1 & element.toYear != -1)
            {
                // Example: to June 2020, May 2020 and any month of 2019 pass, while June 2020
                // fails.
                if (incidentDateTime.Month < element.toMonth & incidentDateTime.Year <= element.toYear | incidentDateTime.Year < element.toYear)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (element.toDay != -1 & element.toMonth != -1 & element.toYear == -1)
            {
                // This bound recurs yearly. Example: to 20 March passes 19 March and any date in
                // January or February, but not 20 March or any date in April.
                if (incidentDateTime.Day < element.toDay & incidentDateTime.Month <= element.toMonth | incidentDateTime.Month < element.toMonth)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (element.toDay != -1 & element.toMonth == -1 & element.toYear != -1)
            {
                // The day is compared in any month of the to year. Example: day 10 in 2020 passes
                // 5 May 2020 but not 12 May 2020, and all earlier years pass.
                if (incidentDateTime.Day < element.toDay & incidentDateTime.Year <= element.toYear | incidentDateTime.Year < element.toYear)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (element.toDay != -1 & element.toMonth == -1 & element.toYear == -1)
            {
                // A day alone recurs monthly: only days before toDay in each month pass.
                if (incidentDateTime.Day < element.toDay)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (element.toDay == -1 & element.toMonth != -1 & element.toYear == -1)
            {
                if (incidentDateTime.Month < element.toMonth)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else if (element.toDay == -1 & element.toMonth == -1 & element.toYear != -1)
            {
                // The to year itself is excluded, so a bound of 2020 passes only dates in 2019 or
                // earlier.
                if (incidentDateTime.Year < element.toYear)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }

            return false;
        }

        /// <summary>
        /// Datetimes the in period.
        /// </summary>
        /// <param name="periodName">Name of the period.</param>
        /// <param name="incidentDateTime">The incident date time.</param>
        /// <param name="matchedPeriodName">Name of the matched period.</param>
        /// <returns>A bool.</returns>
        public bool dateTimeInPeriod(string periodName, DateTime incidentDateTime, ref string matchedPeriodName)
        {
            // This is the public entry point. The matched name is set only on success and is empty
            // otherwise.
            return getMatchTimePeriod(periodName, incidentDateTime, ref matchedPeriodName);
        }
    }
}
