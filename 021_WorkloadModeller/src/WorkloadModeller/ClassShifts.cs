/*
 * Keeps an in-memory cache of shift definitions, each a header plus timed slots, and answers
 * whether an OLE Automation date-time falls inside a slot of a shift, returning that slot's
 * reaction minutes and, in one overload, its availability and end time. Headers and slots come
 * from the database through loadShifts or loadNamedShift, which must run before timeInShift can
 * find anything. Editing goes through a grid: loadNamedShiftIntoGrid fills it, loadShiftFromGrid
 * validates it back into the cache and marks a brand-new shift with id -1, and then
 * writeNewShiftToDatabase or updateExistingShiftInDatabase persists it. A shift matches its slots
 * either by weekday name or by position in a repeating cycle of numbered days counted from a start
 * date.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data;
using System.Globalization;
using Talbenor.WorkloadModeller.Utilities;
using Talbenor.WorkloadModeller.Database; 

namespace WorkloadModeller
{
    /// <summary>
    /// Holds two caches that are linked by ShiftId. Most lookups scan them in order and take the
    /// first match, so load order decides which slot wins when slots overlap.
    /// </summary>
    public class ClassShifts
    {
        /// <summary>
        /// Stored as the numeric mode of a shift: 1 matches slots by weekday name, and 2 matches
        /// them by day number within a repeating cycle. Any other value makes timeInShift and
        /// loadNamedShiftIntoGrid throw.
        /// </summary>
        private enum ShiftTypes
        {
            dayname = 1,
            numdays = 2
        }

        private class ShiftHeader
        {
            /// <summary>
            /// Database key, or -1 for a shift that was built from the grid and not yet written.
            /// </summary>
            public int ShiftId;
            public string ShiftName;
            public string ShiftComment;
            public int ShiftType;
            /// <summary>
            /// Length of the numbered-day cycle; it is set only for numdays shifts.
            /// </summary>
            public int NumDays;
            /// <summary>
            /// Date that counts as day 1 of the cycle; Day1OADate caches it as an OLE Automation
            /// number for the day-number arithmetic in timeInShift.
            /// </summary>
            public DateTime Day1;
            public double Day1OADate;
        }
        private class ShiftElement
        {
            public int ShiftId; 

            /// <summary>
            /// Weekday name, matched case-insensitively against DayOfWeek names. It is empty for
            /// numbered-day slots loaded from the database with a null day name.
            /// </summary>
            public string DayName;
            /// <summary>
            /// Slot start and end as OLE Automation values, the form timeInShift compares with the
            /// fractional part of the queried time.
            /// </summary>
            public double StartTime;
            public double EndTime; 
            public double ReactionTimeMinutes;
            /// <summary>
            /// Clamped to 0..100 on database load, and defaults to 100 when the column is null.
            /// </summary>
            public int AvailabilityPercent;

            /// <summary>
            /// 1-based position in the shift's cycle, or 0 when the column is null.
            /// </summary>
            public int DayNumber; //JIRA323
        }

        /// <summary>
        /// Shift headers. loadShiftFromGrid removes earlier -1 entries before adding its own, so it
        /// leaves at most one pending header.
        /// </summary>
        List<ShiftHeader> defns;
        /// <summary>
        /// Slots of all loaded shifts, tied to their header through ShiftId.
        /// </summary>
        List<ShiftElement> bits;

        public ClassShifts()
        {
            defns = new List<ShiftHeader>();
            bits = new List<ShiftElement>();
        }

       

        #region public functions used to evaluate if it's during a shift of not
        /// <summary>
        /// Reloads every shift. Both caches are emptied first because the empty-name path of the
        /// private loadShifts appends without clearing, so calling it twice would otherwise
        /// duplicate every header and slot.
        /// </summary>
        public bool loadShifts()
        {
            defns.Clear();
            bits.Clear();

            return loadShifts(string.Empty);
        }

        /// <summary>
        /// Returns true for the first cached slot of shiftId that covers dblTime and writes that
        /// slot's reaction minutes; reactionTimeMinutes is left untouched when it returns false. An
        /// id that is not cached throws IndexOutOfRangeException, because getShiftDefinition then
        /// returns -1.
        /// </summary>
        public bool timeInShift(int shiftId, double dblTime, ref double reactionTimeMinutes)
        {
            double timeActual;
            long longTime;
            double dblD1;

            int MaxKeyCount = 0;


            bool retVal;

            int shiftType;

            string dayName;

            int dayNumber;

            DateTime d1;
            d1 = new DateTime();

            dblD1 = 0.0;

            // Splits the time into whole day and time of day; for example, 45010.75 gives day
            // 45010 and timeActual 0.75, the part matched against slot bounds.
            longTime = (long)Math.Floor(dblTime);
            timeActual = dblTime - longTime;

            // Also fills the cycle length and day-1 value, but only for numdays shifts; for
            // dayname shifts they stay 0.
            shiftType = getShiftDefinition(shiftId, ref MaxKeyCount, ref d1, ref dblD1);

            switch (shiftType)
            {
                //DAY NAME ONLY
                case (int)ShiftTypes.dayname:

                    // The weekday comes from the full date, and DayOfWeek.ToString yields English
                    // names such as Monday whatever the culture.
                    DateTime dt = DateTime.FromOADate(dblTime); //get current date and day name
                    DayOfWeek d = dt.DayOfWeek;
                    dayName = d.ToString();

                    foreach (ShiftElement b in bits)
                    {
                        // Both slot bounds are widened by a tiny tolerance, so a time landing
                        // exactly on an edge still counts as inside. The first slot that matches
                        // returns at once.
                        if (b.ShiftId == shiftId)
                        {
                            //if day name is found then check that requested time is between start/end times for shift slot
                            if ((CultureInfo.CurrentCulture.CompareInfo.Compare(b.DayName ?? string.Empty, dayName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) && (timeActual >= b.StartTime - 0.0000001157407 & timeActual <= b.EndTime + 0.0000001157407))
                            {
                                reactionTimeMinutes = b.ReactionTimeMinutes;
                                retVal = true;
                                return retVal;
                            }
                        }
                    }
                    break;

                //PERIOD PROVIDED
                case (int)ShiftTypes.numdays:
                    // Times before the cycle's day 1 never match and fall through to false.
                    if ((longTime >= dblD1)) //We must be dealing with an actual date rather then modelled time
                    {

                        // Worked example: with day 1 at 45000, a 7-day cycle and longTime 45010,
                        // (10 % 7) + 1 gives day 4.
                        dayNumber = (int)Math.Round(((longTime - dblD1) % MaxKeyCount) + 1); //Returns day in pattern e.g. Day  1, 2, 3 4, - will never exceed key count - modulus,calculates remainder of divisor
                        foreach (ShiftElement b in bits)
                        {
                            if (((b.ShiftId == shiftId) & (b.DayNumber == dayNumber) && (timeActual >= b.StartTime - 0.0000001157407 & timeActual <= b.EndTime + 0.0000001157407)))
                            {

                                reactionTimeMinutes = b.ReactionTimeMinutes;
                                retVal = true;
                                return retVal;
                            }
                        }



                    }
                    break;
                default:
                    throw new System.IndexOutOfRangeException("Unexpected Argument Exception for shift type in function time in shift with shiftid");
            }
            return false;
        }

        /// <summary>
        /// Uses the same matching as the three-argument overload. On a match it also returns the
        /// slot's availability percent and its end time as an OLE Automation value, and all ref
        /// outputs stay unchanged when it returns false.
        /// </summary>
        public bool timeInShift(int shiftId, double dblTime, ref double reactionTimeMinutes, ref int availabilityPercent, ref double elementEndTime)
        {
            double timeActual;
            long longTime;
            double dblD1;

            int MaxKeyCount = 0;


            bool retVal;



            int shiftType;

            string dayName;

            int dayNumber;

            DateTime d1;
            d1 = new DateTime();

            dblD1 = 0.0;

            longTime = (long)Math.Floor(dblTime);
            timeActual = dblTime - longTime;

            shiftType = getShiftDefinition(shiftId, ref MaxKeyCount, ref d1, ref dblD1);

            switch (shiftType)
            {
                //DAY NAME ONLY
                case (int)ShiftTypes.dayname:

                    DateTime dt = DateTime.FromOADate(dblTime); //get current date and day name
                    DayOfWeek d = dt.DayOfWeek;
                    dayName = d.ToString();

                    foreach (ShiftElement b in bits)
                    {
                        if (b.ShiftId == shiftId)
                        {
                            //if day name is found then check that requested time is between start/end times for shift slot
                            if ((CultureInfo.CurrentCulture.CompareInfo.Compare(b.DayName ?? string.Empty, dayName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) && (timeActual >= b.StartTime - 0.0000001157407 & timeActual <= b.EndTime + 0.0000001157407))
                            {
                                reactionTimeMinutes = b.ReactionTimeMinutes;
                                availabilityPercent = b.AvailabilityPercent;
                                elementEndTime = b.EndTime;
                                retVal = true;
                                return retVal;
                            }
                        }
                    }
                    break;

                //JIRA 323
                //PERIOD PROVIDED
                case (int)ShiftTypes.numdays:
                    if (longTime >= dblD1) //We must be dealing with an actual date rather then modelled time
                    {

                        // Same day-in-cycle arithmetic as the shorter overload; a slot's DayNumber
                        // must equal this 1-based result.
                        dayNumber = (int)Math.Round(((longTime - dblD1) % MaxKeyCount) + 1); //Returns day in pattern e.g. Day  1, 2, 3 4, - will never exceed key count - modulus,calculates remainder of divisor
                        foreach (ShiftElement b in bits)
                        {
                            if (((b.ShiftId == shiftId) & (b.DayNumber == dayNumber) && (timeActual >= b.StartTime - 0.0000001157407 & timeActual <= b.EndTime + 0.0000001157407)))
                            {

                                reactionTimeMinutes = b.ReactionTimeMinutes;
                                availabilityPercent = b.AvailabilityPercent;
                                elementEndTime = b.EndTime;
                                retVal = true;
                                return retVal;
                            }
                        }



                    }
                    break;
                default:
                    throw new System.IndexOutOfRangeException("Unexpected Argument Exception for shift type in function time in shift with shiftid");
            }
            return false;
        }
        #endregion public functions used to evaluate if it's during a shift of not

        /// <summary>
        /// Empties both caches without touching the database, so pending unsaved shifts with id -1
        /// are lost as well.
        /// </summary>
        public void clear()
        {
            defns.Clear();
            bits.Clear();
        }

        #region private functions used to load data

        /// <summary>
        /// With an empty name it loads every shift header and then every slot, appending to the
        /// caches. With a name it returns true at once if that name is already cached; otherwise it
        /// loads that header, resolves its id and loads only its slots. It returns false when the
        /// database has no header with that name.
        /// </summary>
        private bool loadShifts(string shiftname)
        {
            DataTable c;

            if (string.IsNullOrEmpty(shiftname))
            {
                c = ModellerUtilities.Database.GetData(Select.LOAD_AVL_REACTION_SHIFT_NAMES);
            }
            else
            {
                // Stops the same shift from being loaded twice, which would duplicate its slots in
                // bits.
                if (getShiftId(shiftname) != -1)
                {
                    return true; //shift already loaded
                }

                c = ModellerUtilities.Database.GetData(Select.LOAD_AVL_REACTION_SHIFT_NAMES, shiftname);
            }

            for (int i = 0; i < c.Rows.Count; i++)
            {
                int shiftpk = 0;
                string shiftn = string.Empty;
                string shiftc = string.Empty;

                // Rows that lack an id or a name are skipped, and a missing comment becomes empty.
                if ((c.Rows[i][SHIFT_NAMES.ID] != DBNull.Value) & (c.Rows[i][SHIFT_NAMES.SHIFT_NAME] != DBNull.Value))
                {
                    shiftpk = Convert.ToInt32(c.Rows[i][SHIFT_NAMES.ID]);
                    shiftn = Convert.ToString(c.Rows[i][SHIFT_NAMES.SHIFT_NAME]);

                    if (c.Rows[i][SHIFT_NAMES.SHIFT_COMMENT] != DBNull.Value)
                    {
                        shiftc = Convert.ToString(c.Rows[i][SHIFT_NAMES.SHIFT_COMMENT]);
                    }

                  

                    ShiftHeader sd = new ShiftHeader();
                    sd.ShiftId = shiftpk;
                    sd.ShiftName = shiftn;
                    sd.ShiftComment = shiftc;

                    // A null mode is treated as a day-name shift.
                    if (c.Rows[i][SHIFT_NAMES.MODE] == DBNull.Value)
                    {
                        sd.ShiftType = (int)ShiftTypes.dayname;
                    }
                    else
                    {
                        sd.ShiftType = Convert.ToInt32(c.Rows[i][SHIFT_NAMES.MODE]);

                       
                    }
                    //JIRA 323
                    if (sd.ShiftType == (int)ShiftTypes.numdays)
                    {
                       
                            // Numbered-day shifts need KEYCOUNT and STARTDAYDATE; a null in either
                            // makes Convert throw out of this method.
                            sd.NumDays = Convert.ToInt32(c.Rows[i][SHIFT_NAMES.KEYCOUNT]);
                            sd.Day1 = Convert.ToDateTime(c.Rows[i][SHIFT_NAMES.STARTDAYDATE]);
                        
                        // Cached so that timeInShift can subtract it from the whole-day part of
                        // each query.
                        sd.Day1OADate = sd.Day1.ToOADate();
                    }

                    defns.Add(sd);
                }
            }

            string sname;
            sname = string.Empty;

            if (!string.IsNullOrEmpty(shiftname))
            {
                bool fnd;

                fnd = false;
                // sname receives the matched header's id as text and is then passed as the
                // parameter of the slot query.
                foreach (ShiftHeader d in defns)
                {

                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(d.ShiftName ?? string.Empty, shiftname ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                    {
                        fnd = true;
                        sname = d.ShiftId.ToString();
                    }
                }

                if (!fnd)
                {
                    return false;
                }
            }

            c.Clear();


            if (string.IsNullOrEmpty(shiftname))
            {
                c = ModellerUtilities.Database.GetData(Select.LOAD_AVL_REACTION_SHIFTS);
            }
            else
            {
                c = ModellerUtilities.Database.GetData(Select.LOAD_AVL_REACTION_SHIFTS, sname);
            }

            for (int i = 0; i < c.Rows.Count; i++)
            {


                // Any conversion failure in a row, such as a null start, end or reaction value,
                // silently drops just that row.
                try
                {
                    int shiftpk;
                    string day_name;
                    int day_no;
                    DateTime start_time;
                    DateTime finish_time;
                    double reactT;
                    int availC;


                    // The slot row's shift key is read through the SHIFT_NAMES.ID column name.
                    shiftpk = Convert.ToInt32(c.Rows[i][SHIFT_NAMES.ID]);

                    day_name = string.Empty;
                    if (c.Rows[i][SHIFTS.DAYNAME] != DBNull.Value)
                    {
                        day_name = Convert.ToString(c.Rows[i][SHIFTS.DAYNAME]); 
                    }

                    day_no = 0;
                    if (c.Rows[i][SHIFTS.DAYNUMBER] != DBNull.Value)
                    {
                        day_no = Convert.ToInt32(c.Rows[i][SHIFTS.DAYNUMBER]);
                    }

                    start_time = Convert.ToDateTime( c.Rows[i][SHIFTS.STARTTIME]);
                    finish_time = Convert.ToDateTime(c.Rows[i][SHIFTS.ENDTIME]);

                    reactT = Convert.ToDouble(c.Rows[i][SHIFTS.REACTIONMINUTES]);

                    // Examples: a stored 150 becomes 100, -5 becomes 0, and null gives 100.
                    availC = 100;
                    if (c.Rows[i][SHIFTS.AVAILABILITYPERCENT] != DBNull.Value)
                    {
                        availC = Convert.ToInt32(c.Rows[i][SHIFTS.AVAILABILITYPERCENT]);
                    }

                   

                    if (availC < 0)
                    {
                        availC = 0;
                    }
                    if (availC > 100)
                    {
                        availC = 100;
                    }

                    ShiftElement s;
                    s = new ShiftElement();
                    s.ShiftId = shiftpk;

                    s.DayName = day_name;
                    s.DayNumber = day_no;
                    s.ReactionTimeMinutes = reactT;
                    // Kept as OLE Automation numbers, the form that timeInShift compares against.
                    s.StartTime = start_time.ToOADate();
                    s.EndTime = finish_time.ToOADate();
                    s.AvailabilityPercent = availC;

                    bits.Add(s);
                }
                catch (Exception)
                {
                    //ignore
                }
            }



            c.Clear();
            c.Dispose();

            return true;
        }

        /// <summary>
        /// Public entry for the named path of loadShifts. An empty name throws here instead of
        /// silently loading every shift.
        /// </summary>
        public bool loadNamedShift(string shiftName)
        {
            if (string.IsNullOrEmpty(shiftName))
            {
                throw new ApplicationException("Cannot load a shift with no name");
            }

            return loadShifts(shiftName);
        }

        /// <summary>
        /// Looks only in the cache, so the shift must be loaded first. It returns -1 when the name
        /// is absent and throws on an empty name.
        /// </summary>
        public int getShiftId(string shiftName)
        {
            if (string.IsNullOrEmpty(shiftName))
            {
                throw new ApplicationException("Cannot get shift Id from empty shift name.");
            }

            return getShiftId_from_shiftName(shiftName);
        }

        private int getShiftId_from_shiftName(string s)
        {
            foreach (ShiftHeader sd in defns)
            {
                // Names match case-insensitively, and the first header with that name wins.
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(sd.ShiftName.ToUpper() ?? string.Empty, s.ToUpper() ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    return sd.ShiftId;
                }
            }

            return -1;
        }

        /// <summary>
        /// Returns the mode of the named cached shift, or -1 when the name is not cached.
        /// </summary>
        private int getShiftType(string s)
        {
            foreach (ShiftHeader sd in defns)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(sd.ShiftName.ToUpper() ?? string.Empty, s.ToUpper() ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    return sd.ShiftType;
                }
            }

            return -1;
        }

        /// <summary>
        /// Looks a shift up by id. The ref outputs are written only for numdays shifts and
        /// otherwise keep the caller's values. It returns the type, or -1 when the id is not
        /// cached.
        /// </summary>
        private int getShiftDefinition(int shiftId, ref int Ndays, ref DateTime d1, ref double dblD1)
        {
            foreach (ShiftHeader sd in defns)
            {
                if(sd.ShiftId==shiftId)
                {
                    if (sd.ShiftType == (int)ShiftTypes.numdays)
                    {
                        Ndays = sd.NumDays;
                        d1 = sd.Day1;
                        dblD1 = sd.Day1OADate;
                    }
                    return sd.ShiftType;
                }
            }
            return -1;
        }

        /// <summary>
        /// Gives zero and a default DateTime when the name is not cached. Day-name shifts also
        /// yield zero and a default DateTime, since their NumDays and Day1 are never set.
        /// </summary>
        internal void getShiftDetailsFromShiftName(string s, out int Ndays, out DateTime d1)
        {
            Ndays = 0;
            d1 = new DateTime();

            foreach (ShiftHeader sd in defns)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(sd.ShiftName.ToUpper() ?? string.Empty, s.ToUpper() ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    d1 = sd.Day1;
                    Ndays = sd.NumDays;
                    return;
                }
            }


        }

        /// <summary>
        /// Finds the pending header with ShiftId -1 that loadShiftFromGrid leaves; both outputs are
        /// empty when there is none.
        /// </summary>
        private void getShiftNameTypeComment(out string shiftname, out string comment)
        {
            shiftname = string.Empty;
            comment = string.Empty;

            foreach (ShiftHeader sd in defns)
            {
                if (sd.ShiftId == -1)
                {
                    shiftname = sd.ShiftName;
                    comment = sd.ShiftComment;
                    return;
                }
            }
        }

        /// <summary>
        /// Returns empty when the name is not cached, the same result as for a shift with no
        /// comment.
        /// </summary>
        public string getShiftComment(string shiftName)
        {
            foreach (ShiftHeader sd in defns)
            {
                if (CultureInfo.CurrentCulture.CompareInfo.Compare(sd.ShiftName.ToUpper() ?? string.Empty, shiftName.ToUpper() ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                {
                    return sd.ShiftComment;
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// Changes only the cached comment; updateExistingShiftInDatabase is what writes it to the
        /// database.
        /// </summary>
        private void setShiftCommentByPk(int pk, string s)
        {
            foreach (ShiftHeader sd in defns)
            {
                if (sd.ShiftId == pk)
                {
                    sd.ShiftComment = s;
                    return;
                }
            }
        }

        #endregion private functions used to load data
        #region public functions to change or load shift data

        /// <summary>
        /// Deletes by id through the shift-names delete statement. The shift must be cached to
        /// resolve its id, otherwise nothing happens, and the caches keep their entries either way.
        /// </summary>
        public void deleteShift(string shiftName)
        {
            int shiftpk;

            shiftpk = getShiftId_from_shiftName(shiftName);
            if (shiftpk == -1)
            {
                return;
            }

            ModellerUtilities.Database.Delete(Delete.AVL_REACT_SHIFTNAMES_BY_ID, shiftpk);
        }

        /// <summary>
        /// Appends rows for the named shift to dgvControl, loading the shift first if needed, and
        /// does nothing when the database has no such shift. Day-name shifts come from the cached
        /// slots, so unsaved edits from loadShiftFromGrid appear; numbered-day shifts are reread
        /// from the database.
        /// </summary>
        public void loadNamedShiftIntoGrid(string shiftName, DataGridView dgvControl)
        {
            int shiftId, shiftType;
            
            if (string.IsNullOrEmpty(shiftName))
            {
                throw new ApplicationException("Cannot load shift into grid with no name");
            }

            if (loadShifts(shiftName))
            {
                shiftId = getShiftId(shiftName);
                shiftType = getShiftType(shiftName);

                if (shiftType == (int)ShiftTypes.dayname)
                {
                    // Called in Sunday-to-Saturday order, so the grid lists slots grouped by
                    // weekday.
                    addRowsToGrid(shiftId, DateTimeInfo.AVL_DAY_SUNDAY, dgvControl);
                    addRowsToGrid(shiftId, DateTimeInfo.AVL_DAY_MONDAY, dgvControl);
                    addRowsToGrid(shiftId, DateTimeInfo.AVL_DAY_TUESDAY, dgvControl);
                    addRowsToGrid(shiftId, DateTimeInfo.AVL_DAY_WEDNESDAY, dgvControl);
                    addRowsToGrid(shiftId, DateTimeInfo.AVL_DAY_THURSDAY, dgvControl);
                    addRowsToGrid(shiftId, DateTimeInfo.AVL_DAY_FRIDAY, dgvControl);
                    addRowsToGrid(shiftId, DateTimeInfo.AVL_DAY_SATURDAY, dgvControl);
                    return;
                }

                //JIRA 323 switched to numdays
                if (shiftType == (int)ShiftTypes.numdays)
                {
                   
                    DataTable data;
                    // Cells receive the raw column values, except availability, which gets the
                    // same null default and clamping as on load.
                    data = ModellerUtilities.Database.GetData(Select.LOAD_AVL_REACTION_SHIFT_BY_SHIFT_BY_ID, shiftId.ToString());
                    if (data != null)
                    {
                        for (int i = 0; i < data.Rows.Count; i++)
                        {
                            DataGridViewRow row = new DataGridViewRow();
                            dgvControl.Rows.Add(row);

                            // With the grid's trailing new-row entry present, the row just added
                            // sits at Count - 2.
                            int j = dgvControl.Rows.Count - 2;

                            dgvControl.Rows[j].Cells["dayPeriod"].Value = data.Rows[i][SHIFTS.DAYNUMBER];
                            dgvControl.Rows[j].Cells["StartTime"].Value = data.Rows[i][SHIFTS.STARTTIME];
                            dgvControl.Rows[j].Cells["EndTime"].Value = data.Rows[i][SHIFTS.ENDTIME];
                            dgvControl.Rows[j].Cells["reactionMinutes"].Value = data.Rows[i][SHIFTS.REACTIONMINUTES];
                            
                            if (data.Rows[i][SHIFTS.AVAILABILITYPERCENT] == DBNull.Value)
                            {
                                dgvControl.Rows[j].Cells["PercentAvailable"].Value = 100;
                            }
                            else
                            {
                                int thisAvPc;


                                thisAvPc = Convert.ToInt32(data.Rows[i][SHIFTS.AVAILABILITYPERCENT]);
                                if (thisAvPc < 0)
                                {
                                    thisAvPc = 0;
                                }
                                if (thisAvPc > 100)
                                {
                                    thisAvPc = 100;
                                }
                                dgvControl.Rows[j].Cells["PercentAvailable"].Value = thisAvPc;
                            }
                        }
                    }
                    return;
                }

                // Reached only for a mode other than 1 or 2.
                throw new System.IndexOutOfRangeException("Unexpected shift type index in loadNamedShiftIntoGrid");
            }
        }

        /// <summary>
        /// Adds one grid row for each cached slot of shiftId whose day name matches, converting the
        /// stored OLE Automation bounds back to DateTime.
        /// </summary>
        private void addRowsToGrid(int shiftId, string dayName, DataGridView grid)
        {
            foreach (ShiftElement e in bits)
            {
                if ((e.ShiftId == shiftId) & (CultureInfo.CurrentCulture.CompareInfo.Compare(e.DayName ?? string.Empty, dayName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0))
                {
                    DataGridViewRow row = new DataGridViewRow();
                    grid.Rows.Add(row);

                    int i = grid.Rows.Count - 2;

                    grid.Rows[i].Cells["dayPeriod"].Value = e.DayName;
                    grid.Rows[i].Cells["StartTime"].Value = DateTime.FromOADate(e.StartTime);
                    grid.Rows[i].Cells["EndTime"].Value = DateTime.FromOADate(e.EndTime);
                    grid.Rows[i].Cells["reactionMinutes"].Value = e.ReactionTimeMinutes.ToString();
                    grid.Rows[i].Cells["PercentAvailable"].Value = e.AvailabilityPercent.ToString();
                }
            }
        }

        /// <summary>
        /// Creates a new header that copies the source's mode and, for numbered-day shifts, its
        /// cycle length and day 1, then inserts copies of the source's cached slots under the new
        /// id. Slots are copied only when both ids are valid, and the caches do not receive the
        /// copy. An empty fromName throws through getShiftId.
        /// </summary>
        public void makeCopyOfShiftInDatabase(string fromName, string newName, string newComment)
        {
            int oldShiftId;
            int newShiftId;
            int type;

            int Ndays;
            DateTime day1;

            oldShiftId = getShiftId(fromName);
            type = getShiftType(fromName);

            //JIRA323
            Ndays = 0;
            day1 = new DateTime();

            if (type == (int)ShiftTypes.numdays)
            {
                getShiftDetailsFromShiftName(fromName, out Ndays, out day1);
            }

            newShiftId = createNewShiftInDatabase(newName, newComment, type, Ndays, day1);

            if ((oldShiftId != -1) &(newShiftId !=-1))
            {
                foreach (ShiftElement b in bits)
                {
                    if (b.ShiftId == oldShiftId)
                    {
                        ModellerUtilities.Database.InsertShiftElement(newShiftId, b.DayName, b.DayNumber, DateTime.FromOADate(b.StartTime), DateTime.FromOADate(b.EndTime), b.ReactionTimeMinutes, b.AvailabilityPercent);
                    }
                }
            }
        }

        /// <summary>
        /// Persists the pending shift built by loadShiftFromGrid. It inserts the header first to
        /// get a new id, then stamps that id on the pending header and inserts every pending slot,
        /// updating each slot's id in place so it is no longer pending. Mode, cycle length and day
        /// 1 come from the arguments, not the cached header. It does nothing when no pending header
        /// exists.
        /// </summary>
        public void writeNewShiftToDatabase(int shiftType, int numDays, DateTime day1)
        {
            string shiftName;
            int newShiftId;
            string comment;

            getShiftNameTypeComment(out shiftName, out comment);
            if (string.IsNullOrEmpty(shiftName))
            {
                return;
            }

            newShiftId = createNewShiftInDatabase(shiftName, comment, shiftType, numDays, day1);

            foreach (ShiftHeader sd in defns)
            {
                if (sd.ShiftId == -1)
                {
                    sd.ShiftId = newShiftId;
                }
            }

            foreach (ShiftElement b in bits)
            {
                if (b.ShiftId == -1)
                {
                    ModellerUtilities.Database.InsertShiftElement(newShiftId, b.DayName, b.DayNumber, DateTime.FromOADate(b.StartTime), DateTime.FromOADate(b.EndTime), b.ReactionTimeMinutes,b.AvailabilityPercent);
                    b.ShiftId = newShiftId;
                }
            }
        }

        /// <summary>
        /// Saves an existing shift by rewriting its comment, deleting all its stored slots and
        /// reinserting the cached ones. The delete must come before the inserts or every slot would
        /// be stored twice. It does nothing if the name is not cached, and an empty name throws.
        /// </summary>
        public void updateExistingShiftInDatabase(string shiftName, string newComment)
        {
            int shiftpk;

            shiftpk = getShiftId(shiftName);

            if (shiftpk != -1)
            {
                ModellerUtilities.Database.UpdateData(Update.AVL_REACT_SHIFT_COMMENT, newComment.Replace("'", "''"), shiftpk); //handle the single apostrophies by replacing it with double apostrophe to include query string
                ModellerUtilities.Database.Delete(Delete.AVL_REACT_SHIFTS_BY_ID, shiftpk);

                foreach (ShiftElement b in bits)
                {
                    if (b.ShiftId == shiftpk)
                    {
                        ModellerUtilities.Database.InsertShiftElement(shiftpk, b.DayName, b.DayNumber, DateTime.FromOADate(b.StartTime), DateTime.FromOADate(b.EndTime), b.ReactionTimeMinutes, b.AvailabilityPercent);
                    }
                }
            }
        }

        /// <summary>
        /// Validates the grid and replaces the cached slots of shiftName with its rows, in memory
        /// only. A new name becomes a pending header with slots at id -1, ready for
        /// writeNewShiftToDatabase. An existing name keeps its id, takes the new comment and has
        /// its slots replaced, ready for updateExistingShiftInDatabase. It returns false after
        /// showing a message for the first invalid row.
        /// </summary>
        public bool loadShiftFromGrid(int ShiftType, string shiftName, string shiftComment, DataGridView dgvCon, int NumDays, DateTime Day1)
        {
            if (string.IsNullOrEmpty(shiftName))
            {
                ModellerUtilities.ShowMessage("Must provide a name with which to store Reaction Time profile", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            // A single row is taken to be only the grid's new-row entry, so the grid counts as
            // empty.
            if (dgvCon.Rows.Count == 1)
            {
                ModellerUtilities.ShowMessage("Cannot load empty shift into Reaction Time lookup", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }

            ShiftElement s;
            ShiftHeader sd;

            int existPk;

          

            // Earlier pending entries are dropped before validation, so they are gone even if this
            // call then returns false.
            for (int i = defns.Count - 1; i >= 0; i--)
            {
                if (defns[i].ShiftId == -1)
                {
                    defns.RemoveAt(i);
                }
            }
            for (int i = bits.Count - 1; i >= 0; i--)
            {
                if (bits[i].ShiftId == -1)
                {
                    bits.RemoveAt(i);
                }
            }

            double start;
            int dom;
            foreach (DataGridViewRow row in dgvCon.Rows)
            {
                if (ShiftType == (int)ShiftTypes.numdays)
                {
                    if (row.Cells["dayPeriod"].Value != null && !string.IsNullOrEmpty(row.Cells["dayPeriod"].Value.ToString()))
                    {
                       
                        if (!Int32.TryParse(Convert.ToString(row.Cells["dayPeriod"].Value), out dom))
                         {
                            ModellerUtilities.ShowMessage("Day number must be an Integer value", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                             return false;
                         }
                         // Day numbers must lie in 1..NumDays; for example, with a 7-day cycle
                         // both 0 and 8 are rejected.
                         if(dom<1 | dom> NumDays)
                         {
                           
                            ModellerUtilities.ShowMessage("Day number must be between 1 and "+NumDays+" inclusive", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                            return false;
                        }


                    }
                }

                // The start, end and reaction checks run for every row, including rows with an
                // empty day cell that the second loop skips.
                start = ModellerUtilities.ParseTimeFraction(Convert.ToString(row.Cells["StartTime"].Value));

                // Equal start and end pass; only an end earlier than the start fails.
                if (ModellerUtilities.ParseTimeFraction(Convert.ToString(row.Cells["EndTime"].Value)) < start)
                {
                    ModellerUtilities.ShowMessage("Cannot have a shift period with and End Time before the Start Time", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return false;
                }

                try
                {
                    // Converted here only as a test; the value is read again when the slot is
                    // built.
                    Convert.ToDouble(row.Cells["reactionMinutes"].Value);
                    
                }
                catch (Exception)
                {
                    ModellerUtilities.ShowMessage("Reaction time needs a number value in minutes", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return false;
                }
            }

            existPk = getShiftId(shiftName);

            if (existPk == -1)
            {
                sd = new ShiftHeader();
                // -1 marks the header as not yet in the database; getShiftNameTypeComment and
                // writeNewShiftToDatabase look for this value.
                sd.ShiftId = -1;
                sd.ShiftName = shiftName;
                sd.ShiftComment = shiftComment;

                sd.ShiftType = ShiftType;

                if (ShiftType == (int)ShiftTypes.numdays)
                {
                    sd.NumDays = NumDays;
                    sd.Day1 = Day1;
                }
                
                defns.Add(sd);
            }
            else
            {
                setShiftCommentByPk(existPk, shiftComment);

                // The existing shift's old slots are removed before the grid rows are added, so
                // the shift ends up with exactly the grid's slots.
                for (int i = bits.Count - 1; i >= 0; i--)
                {
                    if (bits[i].ShiftId == existPk)
                    {
                        bits.RemoveAt(i);
                    }
                }
            }

            foreach (DataGridViewRow row in dgvCon.Rows)
            {
                // Rows with an empty day cell, such as the trailing new row, produce no slot.
                if (row.Cells["dayPeriod"].Value != null && !string.IsNullOrEmpty(row.Cells["dayPeriod"].Value.ToString()))
                {
                    s = new ShiftElement();
                    // existPk is -1 for a new shift, which marks each of its slots as pending.
                    s.ShiftId = existPk;

                    if (ShiftType == (int)ShiftTypes.dayname)
                    {
                        s.DayName = Convert.ToString(row.Cells["dayPeriod"].Value);
                    }
                    else if (ShiftType == (int)ShiftTypes.numdays)
                    {
                        s.DayNumber = Convert.ToInt32(row.Cells["dayPeriod"].Value);
                    }
                    else
                    {
                        throw new System.IndexOutOfRangeException("Unexpected shift type index in loadNamedShiftIntoGrid");
                    }
                    s.StartTime = ModellerUtilities.ParseTimeFraction(Convert.ToString(row.Cells["StartTime"].Value));
                    s.EndTime = ModellerUtilities.ParseTimeFraction(Convert.ToString(row.Cells["EndTime"].Value));

                    s.ReactionTimeMinutes = Convert.ToDouble(row.Cells["reactionMinutes"].Value);

                    // Availability is taken as typed, without the 0..100 clamp that is applied
                    // when loading from the database.
                    s.AvailabilityPercent = Convert.ToInt32(row.Cells["PercentAvailable"].Value);

                    bits.Add(s);
                }
            }

            return true;
        }

        /// <summary>
        /// Appends the bounds of every cached slot of shiftId with a matching day name to the
        /// caller's lists, in cache order, without clearing them first. starts[k] and ends[k]
        /// always belong to the same slot.
        /// </summary>
        public void getShiftDaySlots(int shiftId, string dayName, List<double> starts, List<double> ends)
        {
            foreach (ShiftElement s in bits)
            {
                if (s.ShiftId == shiftId)
                {
                    if (CultureInfo.CurrentCulture.CompareInfo.Compare(s.DayName ?? string.Empty, dayName ?? string.Empty, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
                    {
                        starts.Add(s.StartTime);
                        ends.Add(s.EndTime);
                    }
                }
            }
        }

        #endregion public functions to change or load shift data
        #region private functions that modify database

        /// <summary>
        /// Returns the new shift id from the insert, or -1 after showing a message with the
        /// database's exception text; callers carry on either way.
        /// </summary>
        private int createNewShiftInDatabase(string shiftName, string shiftComment, int shiftType, int NumDays, DateTime Day1)
        {
            int result;
            result = ModellerUtilities.Database.InsertShiftName(shiftName, shiftComment, shiftType, NumDays, Day1);
            if (result == -1)
            {
                ModellerUtilities.ShowMessage(string.Format("Could not create new shift set ({0}), but other updates have been made.", ModellerUtilities.Database.ExceptionMessage), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }

            return result;
        }
        #endregion private functions that modify database
    }
}
