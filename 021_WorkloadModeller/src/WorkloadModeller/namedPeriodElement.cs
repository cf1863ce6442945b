namespace WorkloadModeller
{
    #region Using Directives
    using System;
    using System.Data;
    using System.Data.OleDb;
    using System.Windows.Forms;
    #endregion

    /// <summary>
    /// The named period element.
    /// </summary>
    public class namedPeriodElement
    {
        /// <summary>
        /// -1 means "not set" for every date part, and the date tests treat it as a wildcard. Start
        /// and end times are fractions of a day, e.g. 0.25 is 06:00 and 0.75 is 18:00.
        /// </summary>
        private double fStartTime = -1;
        private double fEndTime = -1;
        /// <summary>
        /// Day letters: M, T, W, H (Thursday), F, S (Saturday), U (Sunday). An empty string ticks
        /// no weekday flag.
        /// </summary>
        private string fDays = string.Empty;
        private int fFromDay = -1;
        private int fFromMonth = -1;
        private int fFromYear = -1;
        private int fToDay = -1;
        private int fToMonth = -1;
        private int fToYear = -1;

        /// <summary>
        /// Initializes a new instance of the <see cref="namedPeriodElement"/> class.
        /// </summary>
        public namedPeriodElement()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="namedPeriodElement"/> class.
        /// </summary>
        /// <param name="Dr">The dr.</param>
        public namedPeriodElement(DataRow Dr)
        {
            // Columns are read by position: 0 start, 1 end, 2 day letters, 3-5 from
            // day/month/year, 6-8 to day/month/year. The query's column order must match. ToOADate
            // keeps any date part, so only a time on 1899-12-30 (OA day 0) gives the bare fraction
            // that matching compares against.
            DateTime dtTest;
            dtTest = Convert.ToDateTime(Dr[0]);
            fStartTime = dtTest.ToOADate();
            dtTest = Convert.ToDateTime(Dr[1]);
            fEndTime = dtTest.ToOADate();

            // A DBNull column keeps the field default: empty day letters or -1. Stored numbers are
            // taken as they are, without the range checks the properties apply.
            if (Dr[2] != DBNull.Value)
            {
                this.daysFlag = Dr[2].ToString();
            }

            if (Dr[3] != DBNull.Value)
            {
                fFromDay = Convert.ToInt32(Dr[3]);
            }

            if (Dr[4] != DBNull.Value)
            {
                fFromMonth = Convert.ToInt32(Dr[4]);
            }

            if (Dr[5] != DBNull.Value)
            {
                fFromYear = Convert.ToInt32(Dr[5]);
            }

            if (Dr[6] != DBNull.Value)
            {
                fToDay = Convert.ToInt32(Dr[6]);
            }

            if (Dr[7] != DBNull.Value)
            {
                fToMonth = Convert.ToInt32(Dr[7]);
            }

            if (Dr[8] != DBNull.Value)
            {
                fToYear = Convert.ToInt32(Dr[8]);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="namedPeriodElement"/> class.
        /// </summary>
        /// <param name="oledatareader">The oledatareader.</param>
        public namedPeriodElement(OleDbDataReader oledatareader)
        {
            // Same column layout as the DataRow constructor, so keep the two in step.
            DateTime dtTest;
            dtTest = Convert.ToDateTime(oledatareader[0]);
            fStartTime = dtTest.ToOADate();
            dtTest = Convert.ToDateTime(oledatareader[1]);
            fEndTime = dtTest.ToOADate();

            if (oledatareader[2] != DBNull.Value)
            {
                this.daysFlag = oledatareader[2].ToString();
            }

            if (oledatareader[3] != DBNull.Value)
            {
                fFromDay = Convert.ToInt32(oledatareader[3]);
            }

            if (oledatareader[4] != DBNull.Value)
            {
                fFromMonth = Convert.ToInt32(oledatareader[4]);
            }

            if (oledatareader[5] != DBNull.Value)
            {
                fFromYear = Convert.ToInt32(oledatareader[5]);
            }

            if (oledatareader[6] != DBNull.Value)
            {
                fToDay = Convert.ToInt32(oledatareader[6]);
            }

            if (oledatareader[7] != DBNull.Value)
            {
                fToMonth = Convert.ToInt32(oledatareader[7]);
            }

            if (oledatareader[8] != DBNull.Value)
            {
                fToYear = Convert.ToInt32(oledatareader[8]);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="namedPeriodElement"/> class.
        /// </summary>
        /// <param name="startTime">The start time.</param>
        /// <param name="endTime">The end time.</param>
        /// <param name="days">The days.</param>
        public namedPeriodElement(double startTime, double endTime, string days = "")
        {
            // Times are stored unchecked here; only loadFromGridRow rejects a start that is not
            // before the end.
            fStartTime = startTime;
            fEndTime = endTime;

            // Null or whitespace-only days keep the empty default.
            if (!string.IsNullOrWhiteSpace(days))
            {
                fDays = days;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is true on monday.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is true on monday; otherwise, <c>false</c>.
        /// </value>
        public bool monday
        {
            get
            {
                // Membership test only, so letter order in the string does not matter.
                return this.fDays.Contains("M");
            }

            set
            {
                // Adds the letter only if it is absent, so these setters never create duplicates.
                if (value)
                {
                    if (!this.fDays.Contains("M"))
                    {
                        this.fDays += "M";
                    }
                }
                else
                {
                    if (this.fDays.Contains("M"))
                    {
                        this.fDays = this.fDays.Replace("M", string.Empty);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is true on tuesday.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is true on tuesday; otherwise, <c>false</c>.
        /// </value>
        public bool tuesday
        {
            get
            {
                return this.fDays.Contains("T");
            }

            set
            {
                if (value)
                {
                    if (!this.fDays.Contains("T"))
                    {
                        this.fDays += "T";
                    }
                }
                else
                {
                    if (this.fDays.Contains("T"))
                    {
                        this.fDays = this.fDays.Replace("T", string.Empty);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is true on wednesday.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is true on wednesday; otherwise, <c>false</c>.
        /// </value>
        public bool wednesday
        {
            get
            {
                return this.fDays.Contains("W");
            }

            set
            {
                if (value)
                {
                    if (!this.fDays.Contains("W"))
                    {
                        this.fDays += "W";
                    }
                }
                else
                {
                    if (this.fDays.Contains("W"))
                    {
                        this.fDays = this.fDays.Replace("W", string.Empty);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is true on thursday.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is true on thursday; otherwise, <c>false</c>.
        /// </value>
        public bool thursday
        {
            // H is used because T is already Tuesday.
            get
            {
                return this.fDays.Contains("H");
            }

            set
            {
                if (value)
                {
                    if (!this.fDays.Contains("H"))
                    {
                        this.fDays += "H";
                    }
                }
                else
                {
                    if (this.fDays.Contains("H"))
                    {
                        this.fDays = this.fDays.Replace("H", string.Empty);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is true on friday.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is true on friday; otherwise, <c>false</c>.
        /// </value>
        public bool friday
        {
            get
            {
                return this.fDays.Contains("F");
            }

            set
            {
                if (value)
                {
                    if (!this.fDays.Contains("F"))
                    {
                        this.fDays += "F";
                    }
                }
                else
                {
                    if (this.fDays.Contains("F"))
                    {
                        this.fDays = this.fDays.Replace("F", string.Empty);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is true on saturday.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is true on saturday; otherwise, <c>false</c>.
        /// </value>
        public bool saturday
        {
            get
            {
                return this.fDays.Contains("S");
            }

            set
            {
                if (value)
                {
                    if (!this.fDays.Contains("S"))
                    {
                        this.fDays += "S";
                    }
                }
                else
                {
                    if (this.fDays.Contains("S"))
                    {
                        this.fDays = this.fDays.Replace("S", string.Empty);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is true on sunday.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is true on sunday; otherwise, <c>false</c>.
        /// </value>
        public bool sunday
        {
            // U is used because S is already Saturday.
            get
            {
                return this.fDays.Contains("U");
            }

            set
            {
                if (value)
                {
                    if (!this.fDays.Contains("U"))
                    {
                        this.fDays += "U";
                    }
                }
                else
                {
                    if (this.fDays.Contains("U"))
                    {
                        this.fDays = this.fDays.Replace("U", string.Empty);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the days flag.
        /// </summary>
        /// <value>
        /// The days flag.
        /// </value>
        public string daysFlag
        {
            get
            {
                // "+" is returned only when all seven letters are present. Otherwise the raw
                // letters are returned, which may be empty.
                if (allDays)
                {
                    return "+";
                }
                else
                {
                    return this.fDays;
                }
            }

            set
            {
                // Stored as given, except that "+" is expanded to all seven day letters.
                if (value == "+")
                {
                    this.fDays = "MTWHFSU";
                }
                else
                {
                    this.fDays = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is true on all days.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is true on all days; otherwise, <c>false</c>.
        /// </value>
        public bool allDays
        {
            get
            {
                // True only when every letter is present, so an empty string is not all days, even
                // though Days reports it as all seven.
                return this.monday & this.tuesday & this.wednesday & this.thursday & this.friday & this.saturday & this.sunday;
            }

            set
            {
                if (value)
                {
                    this.fDays = "MTWHFSU";
                }
                else
                {
                    this.fDays = string.Empty;
                }
            }
        }

        /// <summary>
        /// Gets or sets from day.
        /// </summary>
        /// <value>
        /// From day.
        /// </value>
        public int fromDay
        {
            get
            {
                return this.fFromDay;
            }

            set
            {
                // Values outside 1-31 are stored as -1, which makes them a wildcard rather than an
                // error. The day is not checked against the month.
                if (value > 0 & value < 32)
                {
                    this.fFromDay = value;
                }
                else
                {
                    this.fFromDay = -1;
                }
            }
        }

        /// <summary>
        /// Gets or sets from month.
        /// </summary>
        /// <value>
        /// From month.
        /// </value>
        public int fromMonth
        {
            get
            {
                return this.fFromMonth;
            }

            set
            {
                // Values outside 1-12 are stored as -1, the wildcard.
                if (value > 0 & value < 13)
                {
                    this.fFromMonth = value;
                }
                else
                {
                    this.fFromMonth = -1;
                }
            }
        }

        /// <summary>
        /// Gets or sets from year.
        /// </summary>
        /// <value>
        /// From year.
        /// </value>
        public int fromYear
        {
            get
            {
                return this.fFromYear;
            }

            set
            {
                // Any positive year is accepted; zero or negative becomes the wildcard -1.
                if (value > 0)
                {
                    this.fFromYear = value;
                }
                else
                {
                    this.fFromYear = -1;
                }
            }
        }

        /// <summary>
        /// Gets or sets to day.
        /// </summary>
        /// <value>
        /// To day.
        /// </value>
        public int toDay
        {
            get
            {
                return this.fToDay;
            }

            set
            {
                if (value > 0 & value < 32)
                {
                    this.fToDay = value;
                }
                else
                {
                    this.fToDay = -1;
                }
            }
        }

        /// <summary>
        /// Gets or sets to month.
        /// </summary>
        /// <value>
        /// To month.
        /// </value>
        public int toMonth
        {
            get
            {
                return this.fToMonth;
            }

            set
            {
                if (value > 0 & value < 13)
                {
                    this.fToMonth = value;
                }
                else
                {
                    this.fToMonth = -1;
                }
            }
        }

        /// <summary>
        /// Gets or sets to year.
        /// </summary>
        /// <value>
        /// To year.
        /// </value>
        public int toYear
        {
            get
            {
                return this.fToYear;
            }

            set
            {
                if (value > 0)
                {
                    this.fToYear = value;
                }
                else
                {
                    this.fToYear = -1;
                }
            }
        }

        /// <summary>
        /// Gets or sets the start time.
        /// </summary>
        /// <value>
        /// The start time.
        /// </value>
        public double startTime
        {
            get
            {
                return this.fStartTime;
            }

            set
            {
                this.fStartTime = value;
            }
        }

        /// <summary>
        /// Gets or sets the end time.
        /// </summary>
        /// <value>
        /// The end time.
        /// </value>
        public double endTime
        {
            get
            {
                return this.fEndTime;
            }

            set
            {
                this.fEndTime = value;
            }
        }

        /// <summary>
        /// Gets the days.
        /// </summary>
        /// <value>
        /// The days.
        /// </value>
        public string Days
        {
            get
            {
                // An empty letter string reads as all seven days here. The matcher uses allDays
                // and the day flags instead, so there it matches no weekday.
                if (string.IsNullOrWhiteSpace(this.fDays))
                {
                    return "MTWHFSU";
                }
                else
                {
                    return this.fDays;
                }
            }
        }

        /// <summary>
        /// Loads from grid row.
        /// </summary>
        /// <param name="dgvr">The DGVR.</param>
        /// <returns>The bool.</returns>
        public bool loadFromGridRow(DataGridViewRow dgvr)
        {
            // Returns false after showing a message. Fields assigned before the failing check stay
            // changed, e.g. both times are already stored when the order check fails.
            try
            {
                this.fStartTime = ModellerUtilities.ParseTimeFraction(Convert.ToString(dgvr.Cells["clmPeriodStartTime"].Value));
                this.fEndTime = ModellerUtilities.ParseTimeFraction(Convert.ToString(dgvr.Cells["clmPeriodEndTime"].Value));
                // Equal times are rejected, and so is a span across midnight. For example,
                // 22:00-06:00 (0.9167 >= 0.25) has to be entered as two rows, 22:00-24:00 and
                // 00:00-06:00.
                if (fStartTime >= fEndTime)
                {
                    ModellerUtilities.ShowMessage("Start Time must be less than the End Time", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return false;
                }

                // Each setter adds or removes its letter, so the seven checkboxes fully replace
                // the day letters. Convert.ToBoolean of a null cell gives false.
                this.monday = Convert.ToBoolean(dgvr.Cells["clmPeriodMon"].Value);
                this.tuesday = Convert.ToBoolean(dgvr.Cells["clmPeriodTue"].Value);
                this.wednesday = Convert.ToBoolean(dgvr.Cells["clmPeriodWed"].Value);
                this.thursday = Convert.ToBoolean(dgvr.Cells["clmPeriodThu"].Value);
                this.friday = Convert.ToBoolean(dgvr.Cells["clmPeriodFri"].Value);
                this.saturday = Convert.ToBoolean(dgvr.Cells["clmPeriodSat"].Value);
                this.sunday = Convert.ToBoolean(dgvr.Cells["clmPeriodSun"].Value);
                if (!(this.monday || this.tuesday || this.wednesday || this.thursday || this.friday || this.saturday || this.sunday))
                {
                    ModellerUtilities.ShowMessage("You must select at lease 1 day", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return false;
                }

                // An empty day cell keeps the current value (-1 for a new instance). Text that is
                // not a number throws and is reported by the catch. The value goes straight to the
                // field, bypassing the 1-31 range rule of the property.
                if (dgvr.Cells["clmFromDay"].Value != null && dgvr.Cells["clmFromDay"].Value.ToString() != string.Empty)
                {
                    fFromDay = Convert.ToInt32(dgvr.Cells["clmFromDay"].Value);
                }

                if (dgvr.Cells["clmFromMonth"].Value != null)
                {
                    fFromMonth = ModellerUtilities.ParseMonthNumber(Convert.ToString(dgvr.Cells["clmFromMonth"].Value));
                }

                // Only a null cell is skipped. An empty year cell clears the year back to the
                // wildcard -1.
                if(dgvr.Cells["clmFromYear"].Value != null)
                {
                    var testFromYear = -1;
                    if (string.IsNullOrWhiteSpace(Convert.ToString(dgvr.Cells["clmFromYear"].Value)))
                    {
                        fFromYear = -1;
                    }
                    else if (!int.TryParse(Convert.ToString(dgvr.Cells["clmFromYear"].Value), out testFromYear))
                    {
                        ModellerUtilities.ShowMessage("From Year not valid.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        return false;
                    }
                    else
                    {
                        if (testFromYear > 0)
                        {
                            fFromYear = testFromYear;
                        }
                        else
                        {
                            ModellerUtilities.ShowMessage("From Year not valid.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                            return false;
                        }
                    }
                }

                if (dgvr.Cells["clmToDay"].Value != null && dgvr.Cells["clmToDay"].Value.ToString() != string.Empty)
                {
                    fToDay = Convert.ToInt32(dgvr.Cells["clmToDay"].Value);
                }

                if(dgvr.Cells["clmToMonth"].Value != null)
                {
                    fToMonth = ModellerUtilities.ParseMonthNumber(Convert.ToString(dgvr.Cells["clmToMonth"].Value));
                }

                if(dgvr.Cells["clmToYear"].Value != null)
                {
                    int testToYear = -1;
                    if (string.IsNullOrWhiteSpace(Convert.ToString(dgvr.Cells["clmToYear"].Value)))
                    {
                        fToYear = -1;
                    }
                    else if (!int.TryParse(Convert.ToString(dgvr.Cells["clmToYear"].Value), out testToYear))
                    {
                        ModellerUtilities.ShowMessage("To Year not valid.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        return false;
                    }
                    else
                    {
                        if (testToYear > 0)
                        {
                            fToYear = testToYear;
                        }
                        else
                        {
                            ModellerUtilities.ShowMessage("To Year not valid.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                            return false;
                        }
                    }
                }
            }
            catch (Exception excep)
            {
                // Any conversion failure is shown to the user and reported as false, never
                // rethrown.
                ModellerUtilities.ShowMessage(excep.Message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }

            return true;
        }
    }
}
