/*
 * Reads records of callsign, position, speed, bearing, time and status from a delimited or
 * tag-formatted text file, choosing how to parse it from format definitions in an XML config file.
 * The constructor runs GetFileFormat, which tries each configured format whose file extension
 * matches, samples the first lines of the file against that format's column or tag rules, and
 * copies a matching format's settings into the instance fields. GetRecord then uses those fields
 * to return one accepted record per call, keeping its StreamReader open between calls and skipping
 * lines that fail to parse, fall outside the speed limits or carry an unticked status. Speeds come
 * back in miles per hour, converted from kilometres per hour when the format says so. The status
 * lists, speed limits and reject reasons gathered during format checking are shared between the
 * two phases through instance fields.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows;
using System.Xml;

namespace MeldaRen
{
    /// <summary>
    /// Each instance detects the format of one file when it is built; after that, GetRecord can be
    /// called again and again with that file name, with speed limits and ticked statuses adjustable
    /// between calls.
    /// </summary>
    public class AvlsDataFile
    {
        /// <summary>
        /// Path of the XML format definitions, taken from LoadWindow.ConfigFile when the instance
        /// is built.
        /// </summary>
        private string _configFile;
        /// <summary>
        /// Name of the file the open reader belongs to; GetRecord closes and reopens the reader
        /// when it is called with a different name.
        /// </summary>
        private string _fileName;
        /// <summary>
        /// Reader kept open across GetRecord calls so that each call resumes after the last line
        /// read; it is null before the first call and again after end of file.
        /// </summary>
        private System.IO.StreamReader _sr = null;
        /// <summary>
        /// Name of the format that matched, or null when none matched, which is what
        /// FormatRecognised reports.
        /// </summary>
        private string _formatName;
        /// <summary>
        /// True for delimited column formats and false for tag formats read with regular
        /// expressions; it picks the branch GetRecord takes.
        /// </summary>
        private bool _dataIsInColumns = true;
        /// <summary>
        /// Set when more than one configured format matched the file; the last match in config
        /// order was applied last.
        /// </summary>
        public bool MatchesMultipleFormats = false;
        /// <summary>
        /// Column separator of the matched format; it stays '\0' until a format sets one.
        /// </summary>
        private char _separator = '\0';
        /// <summary>
        /// Column numbers are 1-based as written in the config, so GetRecord indexes with column -
        /// 1; -1 means the column is not used, and the same convention holds for every column field
        /// below.
        /// </summary>
        private int _columnCallsign = -1;
        private int _columnEasting = -1;
        private int _columnNorthing = -1;
        private int _columnStatus = -1;
        private int _columnSpeed = -1;
        private int _columnBearing = -1;
        private int _columnDateTime = -1;
        /// <summary>
        /// Exact pattern for the datetime, timefrom and timeto columns, parsed with the invariant
        /// culture; a format's own fields/datetimeformat replaces it as soon as one of that
        /// format's sampled lines passes.
        /// </summary>
        private string _standardDateTimeFormat = "dd/MM/yyyy HH:mm:ss";
        private int _columnTimeFrom = -1;
        private int _columnTimeTo = -1;
        private int _columnDistance = -1;
        private int _columnLatitude = -1;
        private int _columnLongitude = -1;
        /// <summary>
        /// Either MPH or KPH for the matched format, and null if none matched; it describes the
        /// file's values, while GetRecord always returns miles per hour.
        /// </summary>
        private string _speedUnits;
        /// <summary>
        /// GIS handle passed to SisUtils.LatLonToOsgb when a column format gives latitude and
        /// longitude instead of easting and northing.
        /// </summary>
        private Talbenor.SIS.GisLink.Library.Desktop _sis;
        /// <summary>
        /// Regular expressions built from the tag format's field names; each holds a named group
        /// such as easting or speed that GetRecord reads, and null means the tag is not configured.
        /// </summary>
        private string _tagCallsignPattern;
        private string _tagEastingPattern;
        private string _tagNorthingPattern;
        private string _tagStatusPattern;
        private string _tagSpeedPattern;
        private string _tagBearingPattern;
        private string _tagDateTimePattern;
        /// <summary>
        /// .NET format string from the config, used to parse whatever text the date pattern
        /// matched.
        /// </summary>
        private string _tagDateTimeFormat;

        /// <summary>
        /// Speed filters set through LimitLowerSpeed and LimitUpperSpeed; a level matters only
        /// while its flag is on, and it is compared with speeds already converted to miles per
        /// hour.
        /// </summary>
        private bool _limitSpeedLowerLevel;
        private bool _limitSpeedUpperLevel;
        private double _speedLowerLevel;
        private double _speedUpperLevel;

        /// <summary>
        /// Running count of characters read by GetRecord, exposed as DataRead and reset only by
        /// format detection.
        /// </summary>
        private long _dataRead = 0;

        /// <summary>
        /// Every status code listed for the matched format; a match replaces it with that format's
        /// own list.
        /// </summary>
        public List<String> statuses = new List<string>();
        /// <summary>
        /// Status codes whose records GetRecord returns; GetRecord checks this list on every line,
        /// so changes made between calls apply to later lines.
        /// </summary>
        public List<String> tickedStatuses = new List<string>();
        /// <summary>
        /// Status codes met in the data that appear in neither list above; each is added once, and
        /// records carrying them are skipped.
        /// </summary>
        public List<String> unknownStatuses = new List<string>();

        /// <summary>
        /// Log of per-format decisions made during detection, with one entry per rejected line or
        /// format and one per match, joined by FormatCheckDecisions.
        /// </summary>
        List<string> _formatRejectResons = new List<string>();

        /// <summary>
        /// Format detection runs here, so FormatRecognised and the other format properties are
        /// settled as soon as the object exists; detection does not use the GIS handle, which is
        /// stored afterwards.
        /// </summary>
        public AvlsDataFile(string filename, Talbenor.SIS.GisLink.Library.Desktop sis)
        {
            _configFile = LoadWindow.ConfigFile.FilePath;
            GetFileFormat(filename);
            _sis = sis;
        }
        /// <summary>
        /// Closes a reader that was left open because the caller stopped calling GetRecord before
        /// the end of the file.
        /// </summary>
        ~AvlsDataFile()
        {
            if (_sr != null)
            {
                _sr.Close();
            }
        }
        /// <summary>
        /// Returns true with the out values of the next accepted line, or false at end of file or
        /// when the file cannot be opened. Each call resumes from the open reader, so repeated
        /// calls with the same name walk through the file once, while a different name closes the
        /// current reader and starts the new file from its first line. When false is returned, the
        /// out values can still hold pieces of a skipped line and carry no meaning.
        /// </summary>
        public bool GetRecord(string filename, out string callsign, out double x, out double y, out double speed, out double bearing, out DateTime dateTime)
        {
            // Defaults returned for anything the format does not supply: -1 for numbers, a null
            // callsign and DateTime.MinValue for the time.
            callsign = null;
            x = -1;
            y = -1;
            speed = -1;
            bearing = -1;
            dateTime = DateTime.MinValue;

            // Status of the current line; it is used only for filtering and is never returned.
            string status = null;

            // Switching file names drops the old reader so the new file is read from its start.
            if ((filename != _fileName) && (_sr != null))
            {
                _sr.Close();
                _sr = null;
            }
            if (_sr == null)
            {
                try
                {
                    // If the file cannot be opened, the call returns false with the defaults and
                    // leaves _sr null, so a later call tries again.
                    _sr = new System.IO.StreamReader(filename);
                    _fileName = filename;
                }
                catch
                {
                    return false;
                }
            }
            // Peek returns -1 at end of stream, which ends the loop; each pass either returns an
            // accepted record or moves on to the next line.
            while (_sr.Peek() >= 0)
            {
                string fileLine = _sr.ReadLine();
                // Adds the line's length plus one for its line break, so a 40-character line adds
                // 41; skipped lines count too, so the total tracks how far through the file
                // reading has got, not how many records were accepted.
                _dataRead += fileLine.Length + 1;

                // Blank lines are counted above but otherwise ignored.
                if (!string.IsNullOrEmpty(fileLine))
                {
                    // Column branch. The line is split on the separator, and a line too short for
                    // any configured column is skipped before parsing. Unused columns hold -1 and
                    // give -2 in the check, so they never fail it. With 5 fields the upper bound
                    // is 4, so a column number of 6 gives 5 > 4 and the line is skipped. Latitude
                    // and longitude are not in that check; an index past the end throws inside the
                    // try, and the catch skips the line.
                    if (_dataIsInColumns)
                    {
                        // read data arranged in columns
                        string[] fields = fileLine.Split(_separator);
                        // check things are going to be in range
                        if ((_columnEasting - 1 > fields.GetUpperBound(0)) ||
                            (_columnNorthing - 1 > fields.GetUpperBound(0)) ||
                            (_columnSpeed - 1 > fields.GetUpperBound(0)) ||
                            (_columnCallsign - 1 > fields.GetUpperBound(0)) ||
                            (_columnStatus - 1 > fields.GetUpperBound(0)) ||
                            (_columnBearing - 1 > fields.GetUpperBound(0)) ||
                            (_columnDateTime - 1 > fields.GetUpperBound(0)) ||
                            (_columnTimeFrom - 1 > fields.GetUpperBound(0)) ||
                            (_columnTimeTo - 1 > fields.GetUpperBound(0)) ||
                            (_columnDistance - 1 > fields.GetUpperBound(0)))
                        {
                            continue;
                        }
                        // Any parse error from here on, including an index past the fields or
                        // equal from and to times, lands in the catch, and the line is skipped
                        // without a message.
                        try
                        {
                            // Format detection keeps either the easting and northing pair or the
                            // latitude and longitude pair, never both, so -1 here means the line
                            // carries latitude and longitude.
                            if (_columnEasting != -1)
                            {
                                // double.Parse uses the current culture, so the decimal separator
                                // follows the machine's settings.
                                x = double.Parse(fields[_columnEasting - 1]);
                                y = double.Parse(fields[_columnNorthing - 1]);
                            }
                            else
                            {
                                // there must be lat & long, so convert from lat long
                                double latitude = double.Parse(fields[_columnLatitude - 1]);
                                double longitude = double.Parse(fields[_columnLongitude - 1]);
                                // Latitude and longitude are turned into easting and northing
                                // through the GIS handle given to the constructor.
                                SisUtils.LatLonToOsgb(_sis, latitude, longitude, out x, out y);
                            }

                            if (_columnSpeed != -1)
                            {
                                speed = double.Parse(fields[_columnSpeed - 1]);
                                // Any unit other than MPH is taken as kilometres per hour and
                                // divided by 1.60934 km per mile, so 100 becomes about 62.14 and
                                // the returned speed is in miles per hour.
                                if (_speedUnits != "MPH")
                                {
                                    speed = speed / 1.60934; // 1.60934
                                }
                            }
                            else
                            {
                                // we need to calculate speed from distance travelled over time
                                double distance = double.Parse(fields[_columnDistance - 1]);
                                // Both times are parsed with the format's exact datetime pattern
                                // after a double space becomes a single one, so a doubled gap
                                // between date and time still matches.
                                DateTime dateTimeF = DateTime.ParseExact(fields[_columnTimeFrom - 1].Replace("  ", " "), _standardDateTimeFormat, CultureInfo.InvariantCulture, DateTimeStyles.None);
                                DateTime dateTimeT = DateTime.ParseExact(fields[_columnTimeTo - 1].Replace("  ", " "), _standardDateTimeFormat, CultureInfo.InvariantCulture, DateTimeStyles.None);
                                // Equal times would give zero seconds, so this throws and the
                                // catch skips the line.
                                if (dateTimeF == dateTimeT)
                                {
                                    // this will end up with a divide by zero
                                    throw new Exception("timeFrom and timeTo are the same");
                                }
                                // OLE Automation dates count days, so the difference times 86,400
                                // gives seconds; a 90-second gap is 90/86400 of a day and comes
                                // back as 90. Math.Abs lets the from and to columns come in either
                                // order.
                                double seconds = Math.Abs(dateTimeT.ToOADate() - dateTimeF.ToOADate()) * 24.0 * 60.0 * 60.0;
                                // Distance over seconds is treated as metres per second, so 1000
                                // over 60 gives about 16.67.
                                double speedMps = distance / seconds;
                                // Both branches give miles per hour. Metres per second times 3.6
                                // gives km/h, and dividing by 1.60934 gives mph, so 16.67 m/s
                                // becomes 60 km/h and about 37.28 mph. The MPH branch multiplies
                                // by 2.2369362920544, which also gives about 37.28. The distance
                                // column is read the same way whichever unit is set.
                                if (_speedUnits != "MPH")
                                {
                                    speed = speedMps * 3.6 / 1.60934;
                                }
                                else
                                {
                                    // MPH
                                    speed = speedMps * 2.2369362920544;
                                }
                            }

                            // do we limit speed?
                            if (_limitSpeedLowerLevel)
                            {
                                // Comparisons are strict, so a speed equal to a limit passes: with
                                // a lower level of 20, a speed of 20 is kept and 19.9 is skipped.
                                // In this branch the limits are tested before the status, so a
                                // line dropped here never adds its status to unknownStatuses.
                                if (speed < _speedLowerLevel)
                                {
                                    continue;
                                }
                            }
                            if (_limitSpeedUpperLevel)
                            {
                                if (speed > _speedUpperLevel)
                                {
                                    continue;
                                }
                            }

                            if (_columnCallsign != -1)
                            {
                                // Callsign and status go through Trimmed, which removes
                                // surrounding whitespace and quotes.
                                callsign = Trimmed(fields[_columnCallsign - 1]);
                            }
                            if (_columnBearing != -1)
                            {
                                // Bearing is returned as read, with no unit conversion.
                                bearing = double.Parse(fields[_columnBearing - 1]);
                            }
                            if (_columnDateTime != -1)
                            {
                                // A datetime that fails to parse throws, so the whole line is
                                // skipped rather than returned without a time.
                                dateTime = DateTime.ParseExact(fields[_columnDateTime - 1].Replace("  ", " "), _standardDateTimeFormat, CultureInfo.InvariantCulture, DateTimeStyles.None);
                            }

                            // handle the status by seeing if the status in the file is in our standards
                            // when we get to the find data file - anything not in our standards gets added
                            // then when dialog is displayed they can decide whether it's worth displaying that data
                            if (_columnStatus != -1)
                            {
                                // Only ticked statuses are returned. An unticked code that is
                                // already in statuses is skipped silently, and a code never seen
                                // before is recorded once in unknownStatuses and then skipped. A
                                // blank status field becomes the empty string, which passes only
                                // if the config ticked an empty status element.
                                status = Trimmed(fields[_columnStatus - 1]);
                                if (!tickedStatuses.Contains(status))
                                {
                                    // is it an unknown or one we are not showing
                                    if (!statuses.Contains(status) && !unknownStatuses.Contains(status))
                                    {
                                        // then it's an unknown status to us - add it to the list
                                        unknownStatuses.Add(status);
                                    }
                                    continue;
                                }
                            }

                            // if we have made it this far then we are happy to display 
                            return true;
                        }
                        catch
                        {
                            // swallow up the exception and see if there are any more records in the file
                            continue;
                        }
                    }
                    else
                    {
                        // tag formatted file; the optional tags start unset on each line, so a
                        // skipped line leaves no status, callsign, bearing or time behind
                        callsign = null;
                        status = null;
                        bearing = -1;
                        dateTime = DateTime.MinValue;
                        // Easting, northing and speed must each match and parse, in that order, or
                        // the line is skipped without the later tags being tried. TryParse writes
                        // x, y and speed even when it fails, so after a skip they hold no
                        // meaningful value.
                        Match m = Regex.Match(fileLine, _tagEastingPattern);
                        if (m.Success && double.TryParse(m.Groups["easting"].Value, out x))
                        {
                            m = Regex.Match(fileLine, _tagNorthingPattern);
                            if (m.Success && double.TryParse(m.Groups["northing"].Value, out y))
                            {
                                m = Regex.Match(fileLine, _tagSpeedPattern);
                                if (m.Success && double.TryParse(m.Groups["speed"].Value, out speed))
                                {
                                    // Same conversion as the column branch: values that are not
                                    // MPH are divided by 1.60934, so speed is returned in miles
                                    // per hour.
                                    if (_speedUnits != "MPH")
                                    {
                                        speed = speed / 1.60934; // 1.60934
                                    }

                                    // now see about the remaining tags
                                    if (_tagCallsignPattern != null)
                                    {
                                        // A missing callsign tag leaves callsign null, whereas the
                                        // column branch gives an empty string for a blank field.
                                        m = Regex.Match(fileLine, _tagCallsignPattern);
                                        if (m.Success)
                                        {
                                            callsign = Trimmed(m.Groups["callsign"].Value);
                                        }
                                    }
                                    if (_tagBearingPattern != null)
                                    {
                                        m = Regex.Match(fileLine, _tagBearingPattern);
                                        if (m.Success)
                                        {
                                            // A bearing tag that is present but not a number skips
                                            // the whole line, while a missing bearing tag just
                                            // leaves -1.
                                            if (!double.TryParse(m.Groups["bearing"].Value, out bearing))
                                            {
                                                continue;
                                            }
                                        }
                                    }
                                    if (_tagDateTimePattern != null)
                                    {
                                        m = Regex.Match(fileLine, _tagDateTimePattern);
                                        if (m.Success)
                                        {
                                            // The whole match is parsed, because the date pattern
                                            // has no named group. If parsing fails, TryParseExact
                                            // leaves DateTime.MinValue and the record is still
                                            // returned. The pattern's \s* accepts a gap of any
                                            // width, but only double spaces are collapsed here, so
                                            // other spacing ends in MinValue.
                                            DateTime.TryParseExact(m.Value.Replace("  ", " "), _tagDateTimeFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out dateTime);
                                        }
                                    }
                                    if (_tagStatusPattern != null)
                                    {
                                        m = Regex.Match(fileLine, _tagStatusPattern);
                                        if (m.Success)
                                        {
                                            status = Trimmed(m.Groups["status"].Value);
                                        }
                                        // When the status pattern is configured but does not
                                        // match, status stays null, is treated like any other
                                        // unknown value and the line is skipped. Unlike the column
                                        // branch, the status is tested before the speed limits, so
                                        // unknown codes are recorded even from lines the limits
                                        // would drop.
                                        if (!tickedStatuses.Contains(status))
                                        {
                                            // also check it's not in the unknown list and add it to the unknown list otherwise
                                            if (!statuses.Contains(status) && !unknownStatuses.Contains(status))
                                            {
                                                unknownStatuses.Add(status);
                                            }
                                            continue;
                                        }
                                    }

                                    // do we limit speed?
                                    if (_limitSpeedLowerLevel)
                                    {
                                        if (speed < _speedLowerLevel)
                                        {
                                            continue;
                                        }
                                    }
                                    if (_limitSpeedUpperLevel)
                                    {
                                        if (speed > _speedUpperLevel)
                                        {
                                            continue;
                                        }
                                    }

                                    // if we have made it this far then we are happy to display 
                                    return true;
                                }
                            }
                        }
                    }
                }
            }
            // At end of file the reader is closed and cleared, so a further call with the same
            // name opens the file again from the start.
            _sr.Close();
            _sr = null;
            return false;
        }
        public string FormatName
        {
            get
            {
                return _formatName;
            }
        }
        /// <summary>
        /// True once a format matched; otherwise GetRecord reads with the reset values, in which
        /// every column is -1.
        /// </summary>
        public bool FormatRecognised
        {
            get
            {
                return _formatName != null;
            }
        }
        /// <summary>
        /// True when the matched format supplies a bearing column or tag; otherwise bearings come
        /// back as -1.
        /// </summary>
        public bool ReadingBearings
        {
            get
            {
                return (_tagBearingPattern != null) || (_columnBearing != -1);
            }
        }
        /// <summary>
        /// MPH or KPH from the format's units attribute; this is the file's unit, not the unit
        /// GetRecord returns.
        /// </summary>
        public string SpeedUnits
        {
            get
            {
                return _speedUnits;
            }
        }
        /// <summary>
        /// Includes skipped and blank lines, plus one character for each line break.
        /// </summary>
        public long DataRead
        {
            get
            {
                return _dataRead;
            }
        }
        /// <summary>
        /// Turning a limit off keeps the old level but stops it being applied, while turning it on
        /// stores the new level; either way the pair is checked for consistency.
        /// </summary>
        public void LimitLowerSpeed(bool useLimit, double lowerSpeedLimit)
        {
            _limitSpeedLowerLevel = useLimit;
            if (_limitSpeedLowerLevel)
            {
                _speedLowerLevel = lowerSpeedLimit;
            }
            CheckSpeedLimits();
        }
        /// <summary>
        /// Mirrors LimitLowerSpeed for the upper level.
        /// </summary>
        public void LimitUpperSpeed(bool useLimit, double upperSpeedLimit)
        {
            _limitSpeedUpperLevel = useLimit;
            if (_limitSpeedUpperLevel)
            {
                _speedUpperLevel = upperSpeedLimit;
            }
            CheckSpeedLimits();
        }
        /// <summary>
        /// Only warns and keeps the limits as given. With a lower level of 40 and an upper level of
        /// 30, every speed fails one test or the other, so GetRecord returns nothing; with both at
        /// 30, only a speed of exactly 30 passes.
        /// </summary>
        private void CheckSpeedLimits()
        {
            if ((_limitSpeedLowerLevel) && (_limitSpeedUpperLevel))
            {
                if (_speedUpperLevel <= _speedLowerLevel)
                {
                    MessageBox.Show("Higher speed limit is less than or equal to lower speed limit", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                }
            }
        }
        /// <summary>
        /// Tries every format in the config in document order. For each one with a matching
        /// extension, it reads the column numbers or builds tag patterns into locals, checks the
        /// speed and position rules, reads the speed unit and status lists, and then samples the
        /// file's first lines. Only a match copies the locals into the fields, so a rejected format
        /// leaves earlier settings alone and the last match wins. Problems are shown in message
        /// boxes and logged in _formatRejectResons.
        /// </summary>
        private void GetFileFormat(string filename)
        {
            // Names of all matching formats; more than one sets MatchesMultipleFormats.
            List<string> _matchingFormatsCount = new List<string>();
            _fileName = filename;
            // Clears every parsed setting first, so a file that matches no format leaves
            // FormatRecognised false and every column at -1.
            InitialiseParameters();

            XmlDocument doc = new XmlDocument();
            try
            {
                // An unreadable config shows an error and returns with no format chosen.
                doc.Load(_configFile);
            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("Config file not valid:\n\n{0}", ex.Message), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }

            // The comparison below is case-insensitive, so CSV and csv count as the same
            // extension.
            string extension = Utils.GetFileExtensionFromFullPath(filename);
            string matchingFormat = null;
            // Declared once for the whole loop, so a format with an empty separator element keeps
            // whatever separator an earlier format set, or '\0' if none did.
            char sep = '\0';
            foreach (XmlNode format in doc.SelectNodes("dataFormats/format"))
            {
                // These local lists are filled for this format only and replace the public ones
                // just when it matches.
                List<string> statuses = new List<string>();
                List<string> tickedStatuses = new List<string>();

                // Starts from the field's current value, which an earlier matching format may
                // already have replaced with its own datetimeformat.
                string standardDateTimeFormat = _standardDateTimeFormat;

                if (format.SelectSingleNode("fileExtension").InnerText.ToLower() == extension.ToLower())
                {
                    // file extension matches

                    if (extension.ToLower().StartsWith("xls"))
                    {
                        // An extension starting with xls rejects this format with an error, and
                        // the loop moves on to the next format.
                        MessageBox.Show("XLS files not supported", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Error);
                        continue;
                    }
                    else
                    {
                        // file extension matches and is not in Excel format
                        int columnCallsign = -1;
                        // Column numbers for this format; each stays -1 when its element is
                        // missing or is not a whole number.
                        int columnEasting = -1;
                        int columnNorthing = -1;
                        int columnStatus = -1;
                        int columnSpeed = -1;
                        int columnBearing = -1;
                        int columnDateTime = -1;
                        int columnTimeFrom = -1;
                        int columnTimeTo = -1;
                        int columnDistance = -1;
                        int columnLatitude = -1;
                        int columnLongitude = -1;

                        string tagCallsign = null;
                        string tagEasting = null;
                        string tagNorthing = null;
                        string tagStatus = null;
                        string tagSpeed = null;
                        string tagBearing = null;
                        string tagDateTime = null;
                        string tagDateTimeFormat = null;

                        List<string> tags = new List<string>();
                        bool dataInColumns = true;
                        // A structure value starting with tag, in any case, selects the regex
                        // branch; anything else is treated as column data.
                        if (format.SelectSingleNode("structure").InnerText.ToLower().StartsWith("tag"))
                        {
                            dataInColumns = false;
                        }

                        // tab and comma are spelled out in the config; any other value uses only
                        // its first character, so '||' gives '|'.
                        if (!string.IsNullOrEmpty(format.SelectSingleNode("separator").InnerText))
                        {
                            string sepString = format.SelectSingleNode("separator").InnerText;
                            if (sepString.ToLower() == "tab")
                            {
                                sep = '\t';
                            }
                            else if (sepString.ToLower() == "comma")
                            {
                                sep = ',';
                            }
                            else
                            {
                                sep = sepString[0];
                            }
                        }

                        // get which column the Easting, Northing and speed is in
                        // also get which column the Callsign, Status and Bearing are in if available
                        if (dataInColumns)
                        {
                            try
                            {
                                // A missing element makes SelectSingleNode return null and the
                                // InnerText call throw, which the empty catch turns into an unused
                                // column; non-numeric text ends the same way.
                                columnCallsign = System.Convert.ToInt32(format.SelectSingleNode("fields/callsign").InnerText);
                            }
                            catch { }
                            try
                            {
                                columnEasting = System.Convert.ToInt32(format.SelectSingleNode("fields/easting").InnerText);
                            }
                            catch { }
                            try
                            {
                                columnNorthing = System.Convert.ToInt32(format.SelectSingleNode("fields/northing").InnerText);
                            }
                            catch { }
                            try
                            {
                                columnStatus = System.Convert.ToInt32(format.SelectSingleNode("fields/status").InnerText);
                            }
                            catch { }
                            try
                            {
                                columnSpeed = System.Convert.ToInt32(format.SelectSingleNode("fields/speed").InnerText);
                            }
                            catch { }
                            try
                            {
                                columnBearing = System.Convert.ToInt32(format.SelectSingleNode("fields/bearing").InnerText);
                            }
                            catch { }
                            try
                            {
                                columnDateTime = System.Convert.ToInt32(format.SelectSingleNode("fields/datetime").InnerText);
                            }
                            catch { }
                            try
                            {
                                columnTimeFrom = System.Convert.ToInt32(format.SelectSingleNode("fields/timefrom").InnerText);
                            }
                            catch { }
                            try
                            {
                                columnTimeTo = System.Convert.ToInt32(format.SelectSingleNode("fields/timeto").InnerText);
                            }
                            catch { }
                            try
                            {
                                columnDistance = System.Convert.ToInt32(format.SelectSingleNode("fields/distance").InnerText);
                            }
                            catch { }
                            try
                            {
                                columnLatitude = System.Convert.ToInt32(format.SelectSingleNode("fields/latitude").InnerText);
                            }
                            catch { }
                            try
                            {
                                columnLongitude = System.Convert.ToInt32(format.SelectSingleNode("fields/longitude").InnerText);
                            }
                            catch { }

                            // Speed must come either from a speed column or from timefrom, timeto
                            // and distance together; a format with neither is warned about and
                            // skipped.
                            if (columnSpeed == -1)
                            {
                                if ((columnTimeFrom == -1) || (columnTimeTo == -1) || (columnDistance == -1))
                                {
                                    // not enough information to work out speed
                                    MessageBox.Show(string.Format("Format {0} has neither speed nor timefrom + timeto + distance", format.SelectSingleNode("name").InnerText), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                                    continue;
                                }
                            }
                            // Exactly one coordinate pair survives. If both pairs are given,
                            // easting and northing win, because the first test clears latitude and
                            // longitude and the second test then fails. If easting comes without
                            // northing but latitude and longitude are both present, the second
                            // test keeps the latitude pair and clears easting.
                            bool readXY = false;
                            if ((columnEasting != -1) && (columnNorthing != -1))
                            {
                                readXY = true;
                                columnLatitude = -1;
                                columnLongitude = -1;
                            }
                            if ((columnLatitude != -1) && (columnLongitude != -1))
                            {
                                readXY = true;
                                columnEasting = -1;
                                columnNorthing = -1;
                            }
                            if (!readXY)
                            {
                                MessageBox.Show(string.Format("Format {0} does not have easting and northing or latitude and longitude", format.SelectSingleNode("name").InnerText), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
                                continue;
                            }

                            // When present, fields/datetimeformat replaces the default exact
                            // pattern for this format's datetime, timefrom and timeto columns.
                            if (format.SelectSingleNode("fields/datetimeformat") != null)
                            {
                                standardDateTimeFormat = format.SelectSingleNode("fields/datetimeformat").InnerText;
                            }
                        }
                        else
                        {
                            // Tag formats need callsign, easting, northing and speed elements; a
                            // missing one skips the format without a reject reason, while an
                            // element that exists but is empty just leaves its pattern null.
                            if (format.SelectSingleNode("fields/callsign") != null)
                            {
                                if (!string.IsNullOrEmpty(format.SelectSingleNode("fields/callsign").InnerText))
                                {
                                    string callsigntag = format.SelectSingleNode("fields/callsign").InnerText;
                                    // A pattern is a non-word character, the tag text, the
                                    // separator and then the captured value; with tag ID and
                                    // separator '=', the callsign pattern is
                                    // \WID=(?<callsign>\w+)\W. The tag text is inserted unescaped,
                                    // so regex characters in it act as regex syntax. The leading
                                    // \W means the tag cannot open the line, and the trailing \W
                                    // needs a character after the callsign.
                                    tagCallsign = "\\W" + callsigntag + sep + @"(?<callsign>\w+)\W";
                                    tags.Add(tagCallsign);
                                }
                            }
                            else
                            {
                                // no tag for callsign
                                continue;
                            }

                            if (format.SelectSingleNode("fields/easting") != null)
                            {
                                if (!string.IsNullOrEmpty(format.SelectSingleNode("fields/easting").InnerText))
                                {
                                    string eastingtag = format.SelectSingleNode("fields/easting").InnerText;
                                    // Numeric tag values match only unsigned digits with an
                                    // optional decimal part, such as 123, 123. or 123.45; a minus
                                    // sign stops the match.
                                    tagEasting = "\\W" + eastingtag + sep + @"(?<easting>\d+\.?\d*)";
                                    tags.Add(tagEasting);
                                }
                            }
                            else
                            {
                                // no tag for easting
                                continue;
                            }

                            if (format.SelectSingleNode("fields/northing") != null)
                            {
                                if (!string.IsNullOrEmpty(format.SelectSingleNode("fields/northing").InnerText))
                                {
                                    string northingtag = format.SelectSingleNode("fields/northing").InnerText;
                                    tagNorthing = "\\W" + northingtag + sep + @"(?<northing>\d+\.?\d*)";
                                    tags.Add(tagNorthing);
                                }
                            }
                            else
                            {
                                // no tag for northing
                                continue;
                            }

                            // Status, bearing and datetime are optional for tag formats; when one
                            // is given, its pattern also joins the list that a sampled line must
                            // match in full.
                            if (format.SelectSingleNode("fields/status") != null)
                            {
                                if (!string.IsNullOrEmpty(format.SelectSingleNode("fields/status").InnerText))
                                {
                                    string statustag = format.SelectSingleNode("fields/status").InnerText;
                                    tagStatus = "\\W" + statustag + sep + @"(?<status>\w+)\W";
                                    tags.Add(tagStatus);
                                }
                            }

                            if (format.SelectSingleNode("fields/speed") != null)
                            {
                                if (!string.IsNullOrEmpty(format.SelectSingleNode("fields/speed").InnerText))
                                {
                                    string speedtag = format.SelectSingleNode("fields/speed").InnerText;
                                    tagSpeed = "\\W" + speedtag + sep + @"(?<speed>\d+\.?\d*)";
                                    tags.Add(tagSpeed);
                                }
                            }
                            else
                            {
                                // no tag for speed
                                continue;
                            }

                            if (format.SelectSingleNode("fields/bearing") != null)
                            {
                                if (!string.IsNullOrEmpty(format.SelectSingleNode("fields/bearing").InnerText))
                                {
                                    string bearingtag = format.SelectSingleNode("fields/bearing").InnerText;
                                    tagBearing = "\\W" + bearingtag + sep + @"(?<bearing>\d+\.?\d*)";
                                    tags.Add(tagBearing);
                                }
                            }

                            if (format.SelectSingleNode("fields/datetime") != null)
                            {
                                if (!string.IsNullOrEmpty(format.SelectSingleNode("fields/datetime").InnerText))
                                {
                                    // The datetime element holds a .NET format string, which is
                                    // kept for parsing and also turned into a pattern: each d, y,
                                    // M, H, m and s becomes \d and each space becomes \s*. So
                                    // dd/MM/yyyy HH:mm:ss becomes
                                    // \d\d/\d\d/\d\d\d\d\s*\d\d:\d\d:\d\d, and other characters
                                    // stay literal.
                                    string datetimetag = format.SelectSingleNode("fields/datetime").InnerText;
                                    tagDateTimeFormat = datetimetag;
                                    tagDateTime = Regex.Replace(datetimetag, "[dyMHms]", @"\d");
                                    tagDateTime = Regex.Replace(tagDateTime, " ", @"\s*");
                                    tags.Add(tagDateTime);
                                }
                            }
                        }

                        string speedUnits = null;
                        try
                        {
                            // The units attribute on fields/speed decides the unit: a value
                            // starting with M, such as mph, means MPH, and anything else, such as
                            // kph, means KPH. A missing attribute throws on .Value and falls back
                            // to MPH.
                            speedUnits = format.SelectSingleNode("fields/speed/@units").Value.ToUpper();
                            if (speedUnits.StartsWith("M"))
                            {
                                speedUnits = "MPH";
                            }
                            else
                            {
                                speedUnits = "KPH";
                            }
                        }
                        catch
                        {
                            speedUnits = "MPH";
                        }

                        // check the statuses
                        foreach (XmlNode status in format.SelectNodes("statuses/status"))
                        {
                            // Each listed status joins statuses, and also tickedStatuses when its
                            // tick attribute starts with y or Y; a missing tick attribute counts
                            // as not ticked. Repeated codes are added only once.
                            if (!string.IsNullOrEmpty(status.InnerText))
                            {
                                // Text that is whitespace or a pair of quotes trims to nothing and
                                // is dropped, while a truly empty element, handled in the else
                                // branch, registers the empty string, which matches a blank status
                                // field in the data.
                                string statusCodeVal = Trimmed(status.InnerText);
                                if (!string.IsNullOrEmpty(statusCodeVal))
                                {
                                    string tick = "NO";
                                    if (status.Attributes["tick"] != null)
                                    {
                                        tick = status.Attributes["tick"].Value;
                                    }
                                    bool ticked = tick.ToUpper().StartsWith("Y");

                                    if (!statuses.Contains(statusCodeVal))
                                    {
                                        statuses.Add(statusCodeVal);
                                    }
                                    if (ticked)
                                    {
                                        if (!tickedStatuses.Contains(statusCodeVal))
                                        {
                                            tickedStatuses.Add(statusCodeVal);
                                        }
                                    }
                                }
                            }
                            else
                            {
                                string statusCodeVal = "";
                                string tick = "NO";
                                if (status.Attributes["tick"] != null)
                                {
                                    tick = status.Attributes["tick"].Value;
                                }
                                bool ticked = tick.ToUpper().StartsWith("Y");

                                if (!statuses.Contains(statusCodeVal))
                                {
                                    statuses.Add(statusCodeVal);
                                }
                                if (ticked)
                                {
                                    if (!tickedStatuses.Contains(statusCodeVal))
                                    {
                                        tickedStatuses.Add(statusCodeVal);
                                    }
                                }
                            }
                        }

                        // check and sample first x lines starting to see if the data file is this format
                        System.IO.StreamReader sr = null;
                        try
                        {
                            // The file is opened separately for sampling; GetRecord opens its own
                            // reader later.
                            sr = new System.IO.StreamReader(filename);
                            // Two lines are sampled for column formats and ten for tag formats.
                            // The format matches as soon as one sampled line passes every check,
                            // so a header row on the first line does not reject it. A shorter file
                            // is sampled only as far as it goes.
                            int numlines = 2;
                            if (!dataInColumns)
                            {
                                numlines = 10;
                            }
                            for (int i = 0; i < numlines; i++)
                            {
                                if (sr.Peek() >= 0)
                                {
                                    // rowMatch starts true for each line; the first failed check
                                    // records a reason through RowMatchFalse, and the remaining
                                    // checks then do nothing.
                                    bool rowMatch = true;
                                    string line = sr.ReadLine();

                                    if (dataInColumns)
                                    {
                                        // check the column configuration against the line
                                        string[] columns = line.Split(sep);

                                        // check columns are in range else column reference out of range
                                        if (rowMatch)
                                        {
                                            // The range checks come first, so the numeric checks
                                            // below never index past the split line; unused
                                            // columns give -2 and always pass.
                                            if (columnCallsign - 1 > columns.GetUpperBound(0))
                                            {
                                                this.RowMatchFalse(format, string.Format("Line {0} callsign column out of range", i + 1), out rowMatch);
                                            }
                                        }
                                        if (rowMatch)
                                        {
                                            if (columnEasting - 1 > columns.GetUpperBound(0))
                                            {
                                                this.RowMatchFalse(format, string.Format("Line {0} easting column out of range", i + 1), out rowMatch);
                                            }
                                        }
                                        if (rowMatch)
                                        {
                                            if (columnNorthing - 1 > columns.GetUpperBound(0))
                                            {
                                                this.RowMatchFalse(format, string.Format("Line {0} northing column out of range", i + 1), out rowMatch);
                                            }
                                        }
                                        if (rowMatch)
                                        {
                                            if (columnStatus - 1 > columns.GetUpperBound(0))
                                            {
                                                this.RowMatchFalse(format, string.Format("Line {0} status column out of range", i + 1), out rowMatch);
                                            }
                                        }
                                        if (rowMatch)
                                        {
                                            if (columnSpeed - 1 > columns.GetUpperBound(0))
                                            {
                                                this.RowMatchFalse(format, string.Format("Line {0} speed column out of range", i + 1), out rowMatch);
                                            }
                                        }
                                        if (rowMatch)
                                        {
                                            if (columnBearing - 1 > columns.GetUpperBound(0))
                                            {
                                                this.RowMatchFalse(format, string.Format("Line {0} bearing column out of range", i + 1), out rowMatch);
                                            }
                                        }
                                        if (rowMatch)
                                        {
                                            if (columnDateTime - 1 > columns.GetUpperBound(0))
                                            {
                                                this.RowMatchFalse(format, string.Format("Line {0} datetime column out of range", i + 1), out rowMatch);
                                            }
                                        }
                                        if (rowMatch)
                                        {
                                            if (columnTimeFrom - 1 > columns.GetUpperBound(0))
                                            {
                                                this.RowMatchFalse(format, string.Format("Line {0} timefrom column out of range", i + 1), out rowMatch);
                                            }
                                        }
                                        if (rowMatch)
                                        {
                                            if (columnTimeTo - 1 > columns.GetUpperBound(0))
                                            {
                                                this.RowMatchFalse(format, string.Format("Line {0} timeto column out of range", i + 1), out rowMatch);
                                            }
                                        }
                                        if (rowMatch)
                                        {
                                            if (columnDistance - 1 > columns.GetUpperBound(0))
                                            {
                                                this.RowMatchFalse(format, string.Format("Line {0} distance column out of range", i + 1), out rowMatch);
                                            }
                                        }
                                        if (rowMatch)
                                        {
                                            if (columnLatitude - 1 > columns.GetUpperBound(0))
                                            {
                                                this.RowMatchFalse(format, string.Format("Line {0} latitude column out of range", i + 1), out rowMatch);
                                            }
                                        }
                                        if (rowMatch)
                                        {
                                            if (columnLongitude - 1 > columns.GetUpperBound(0))
                                            {
                                                this.RowMatchFalse(format, string.Format("Line {0} longitude column out of range", i + 1), out rowMatch);
                                            }
                                        }

                                        // check columns are numeric - except the statuses
                                        if (rowMatch)
                                        {
                                            // callsign can contain any characters
                                            if (rowMatch)
                                            {
                                                // Easting, northing, speed, bearing, distance,
                                                // latitude and longitude must parse as numbers in
                                                // the current culture; callsign and status are not
                                                // checked.
                                                if ((columnEasting != -1) && !StringIsNumber(columns[columnEasting - 1]))
                                                {
                                                    this.RowMatchFalse(format, string.Format("Line {0} easting is not a number", i + 1), out rowMatch);
                                                }
                                            }
                                            if (rowMatch)
                                            {
                                                if ((columnNorthing != -1) && !StringIsNumber(columns[columnNorthing - 1]))
                                                {
                                                    this.RowMatchFalse(format, string.Format("Line {0} northing is not a number", i + 1), out rowMatch);
                                                }
                                            }
                                            if (rowMatch)
                                            {
                                                if ((columnSpeed != -1) && !StringIsNumber(columns[columnSpeed - 1]))
                                                {
                                                    this.RowMatchFalse(format, string.Format("Line {0} speed is not a number", i + 1), out rowMatch);
                                                }
                                            }
                                            if (rowMatch)
                                            {
                                                if ((columnBearing != -1) && !StringIsNumber(columns[columnBearing - 1]))
                                                {
                                                    this.RowMatchFalse(format, string.Format("Line {0} bearing is not a number", i + 1), out rowMatch);
                                                }
                                            }
                                            if (rowMatch)
                                            {
                                                if (columnDateTime != -1)
                                                {
                                                    DateTime dt;
                                                    if (rowMatch)
                                                    {
                                                        // Time columns must parse exactly with this format's
                                                        // datetime pattern, after double spaces collapse to
                                                        // one.
                                                        if (!DateTime.TryParseExact(columns[columnDateTime - 1].Replace("  ", " "), standardDateTimeFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out dt))
                                                        {
                                                            this.RowMatchFalse(format, string.Format("Line {0} datetime format is not correct", i + 1), out rowMatch);
                                                        }
                                                    }
                                                }
                                            }
                                            if (rowMatch)
                                            {
                                                if (columnTimeFrom != -1)
                                                {
                                                    DateTime dt;
                                                    if (rowMatch)
                                                    {
                                                        if (!DateTime.TryParseExact(columns[columnTimeFrom - 1].Replace("  ", " "), standardDateTimeFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out dt))
                                                        {
                                                            this.RowMatchFalse(format, string.Format("Line {0} timefrom format is not correct", i + 1), out rowMatch);
                                                        }
                                                    }
                                                }
                                            }
                                            if (rowMatch)
                                            {
                                                if (columnTimeTo != -1)
                                                {
                                                    DateTime dt;
                                                    if (rowMatch)
                                                    {
                                                        if (!DateTime.TryParseExact(columns[columnTimeTo - 1].Replace("  ", " "), standardDateTimeFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out dt))
                                                        {
                                                            this.RowMatchFalse(format, string.Format("Line {0} timeto format is not correct", i + 1), out rowMatch);
                                                        }
                                                    }
                                                }
                                            }
                                            if (rowMatch)
                                            {
                                                if ((columnDistance != -1) && !StringIsNumber(columns[columnDistance - 1]))
                                                {
                                                    this.RowMatchFalse(format, string.Format("Line {0} distance is not a number", i + 1), out rowMatch);
                                                }
                                            }
                                            if (rowMatch)
                                            {
                                                if ((columnLatitude != -1) && !StringIsNumber(columns[columnLatitude - 1]))
                                                {
                                                    this.RowMatchFalse(format, string.Format("Line {0} latitude is not a number", i + 1), out rowMatch);
                                                }
                                            }
                                            if (rowMatch)
                                            {
                                                if ((columnLongitude != -1) && !StringIsNumber(columns[columnLongitude - 1]))
                                                {
                                                    this.RowMatchFalse(format, string.Format("Line {0} longitude is not a number", i + 1), out rowMatch);
                                                }
                                            }
                                            if (rowMatch)
                                            {
                                                // The format's datetime pattern goes into the field
                                                // as soon as a sampled line passes, ahead of the
                                                // match being recorded below.
                                                _standardDateTimeFormat = standardDateTimeFormat;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // A tag format needs at least one pattern, and every
                                        // configured pattern, optional ones included, must match
                                        // the same line; once one fails, the rest are not tried.
                                        if (tags.Count == 0)
                                        {
                                            rowMatch = false;
                                        }
                                        foreach (string tag in tags)
                                        {
                                            if (rowMatch)
                                            {
                                                if (!Regex.IsMatch(line, tag))
                                                {
                                                    this.RowMatchFalse(format, string.Format("Line {0} No match for '{1}'", i + 1, tag), out rowMatch);
                                                }
                                            }
                                        }
                                    }

                                    // The first passing line ends sampling for this format.
                                    if (rowMatch)
                                    {
                                        matchingFormat = format.SelectSingleNode("name").InnerText;
                                        _formatRejectResons.Add(string.Format("{0} - MATCH!", matchingFormat));
                                        _matchingFormatsCount.Add(matchingFormat);
                                        break;
                                    }
                                }
                            }
                            // A matching format then overwrites the fields, so across the loop the
                            // last match in config order is the one GetRecord uses.
                            sr.Close();
                            if (!string.IsNullOrEmpty(matchingFormat))
                            {
                                _formatName = matchingFormat;

                                _dataIsInColumns = dataInColumns;

                                _separator = sep;
                                _speedUnits = speedUnits;

                                // Only this branch's own settings are copied; the other branch's
                                // fields keep their values from the reset or from an earlier
                                // match.
                                if (dataInColumns)
                                {
                                    _columnCallsign = columnCallsign;
                                    _columnEasting = columnEasting;
                                    _columnNorthing = columnNorthing;
                                    _columnStatus = columnStatus;
                                    _columnSpeed = columnSpeed;
                                    _columnBearing = columnBearing;
                                    _columnDateTime = columnDateTime;
                                    // for speed:
                                    _columnTimeFrom = columnTimeFrom;
                                    _columnTimeTo = columnTimeTo;
                                    _columnDistance = columnDistance;
                                    // for lat & long
                                    _columnLatitude = columnLatitude;
                                    _columnLongitude = columnLongitude;
                                }
                                else
                                {
                                    _tagCallsignPattern = tagCallsign;
                                    _tagEastingPattern = tagEasting;
                                    _tagNorthingPattern = tagNorthing;
                                    _tagStatusPattern = tagStatus;
                                    _tagSpeedPattern = tagSpeed;
                                    _tagBearingPattern = tagBearing;
                                    _tagDateTimePattern = tagDateTime;
                                    _tagDateTimeFormat = tagDateTimeFormat;
                                }
                                // The format's status lists replace the public ones, and any
                                // unknown statuses are cleared.
                                this.statuses = statuses;
                                this.tickedStatuses = tickedStatuses;
                                this.unknownStatuses.Clear();
                                // Reset so the next format in the loop is judged on its own
                                // sample.
                                matchingFormat = null;
                            }
                        }
                        catch (Exception ex)
                        {
                            // A read error shows the message and closes the sampling reader, and
                            // the loop goes on to the next format.
                            MessageBox.Show(string.Format("Error reading data file :\n\n{0}", ex.Message), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Error);
                            if (sr != null) { sr.Close(); }
                        }
                    }
                }
                else
                {
                    // extension does not match
                    _formatRejectResons.Add(string.Format("{0} - file extension does not match", format.SelectSingleNode("name").InnerText));
                }
            }
            // check if more than one format was matched
            if (_matchingFormatsCount.Count > 1)
            {
                // Several matches only produce a warning; the last one has already been applied,
                // so its settings are in force.
                MatchesMultipleFormats = true;
                StringBuilder sb = new StringBuilder("Data file matches more than one format definition\n");
                foreach (string name in _matchingFormatsCount)
                {
                    sb.AppendFormat("{0}\n", name);
                }
                sb.Append("Please remove unwanted definitions from the config file");
                MessageBox.Show(sb.ToString(), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
            }
        }
        /// <summary>
        /// Sets the flag through the out parameter and logs "format name - reason" for
        /// FormatCheckDecisions.
        /// </summary>
        private void RowMatchFalse(XmlNode formatNode, string rejectReason, out bool rowMatch)
        {
            rowMatch = false;
            _formatRejectResons.Add(string.Format("{0} - {1}", formatNode.SelectSingleNode("name").InnerText, rejectReason));
        }
        /// <summary>
        /// Null or empty text is not a number; otherwise double.TryParse in the current culture
        /// decides, so "12.5" passes and "abc" fails.
        /// </summary>
        private bool StringIsNumber(string someText)
        {
            if (string.IsNullOrEmpty(someText))
            {
                return false;
            }
            double someNumber;
            if (double.TryParse(someText, out someNumber))
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// Called at the start of detection so that every setting begins unused: columns at -1,
        /// patterns null, status lists empty, speed limits off and the character count at zero. The
        /// limit levels themselves are kept but are ignored while their flags are off.
        /// </summary>
        private void InitialiseParameters()
        {
            _formatName = null;
            _dataIsInColumns = true;
            MatchesMultipleFormats = false;
            _separator = '\0';
            _columnCallsign = -1;
            _columnEasting = -1;
            _columnNorthing = -1;
            _columnStatus = -1;
            _columnSpeed = -1;
            _columnBearing = -1;
            _columnDateTime = -1;
            _columnTimeFrom = -1;
            _columnTimeTo = -1;
            _columnDistance = -1;
            _columnLatitude = -1;
            _columnLongitude = -1;
            _tagCallsignPattern = null;
            _tagEastingPattern = null;
            _tagNorthingPattern = null;
            _tagStatusPattern = null;
            _tagSpeedPattern = null;
            _tagBearingPattern = null;
            _tagDateTimePattern = null;
            statuses.Clear();
            tickedStatuses.Clear();
            unknownStatuses.Clear();

            _limitSpeedLowerLevel = false;
            _limitSpeedUpperLevel = false;

            _dataRead = 0;
        }
        /// <summary>
        /// Trims whitespace, then removes at most one leading and one trailing double quote, so
        /// "AB12" with quotes and surrounding spaces becomes AB12 while inner quotes stay. Null,
        /// empty and blank input give the empty string, and a lone quote also ends up empty.
        /// </summary>
        private string Trimmed(string fieldVal)
        {
            if (string.IsNullOrEmpty(fieldVal))
            {
                return "";
            }
            string returnValue = fieldVal.Trim();
            if (string.IsNullOrEmpty(returnValue))
            {
                return "";
            }
            if (returnValue.StartsWith("\""))
            {
                returnValue = returnValue.Substring(1, returnValue.Length - 1);
            }
            if (returnValue.EndsWith("\""))
            {
                returnValue = returnValue.Substring(0, returnValue.Length - 1);
            }
            return returnValue;
        }
        /// <summary>
        /// Joins all recorded decisions, one per line, in the order formats and lines were checked,
        /// or returns a fixed note when nothing was recorded.
        /// </summary>
        public string FormatCheckDecisions
        {
            get
            {
                if (_formatRejectResons.Count() == 0)
                {
                    return "no reasons recorded";
                }
                else
                {
                    StringBuilder sb = new StringBuilder();
                    foreach (string reason in _formatRejectResons)
                    {
                        if (sb.Length > 0)
                        {
                            sb.Append("\n");
                        }
                        sb.Append(reason);
                    }
                    return sb.ToString();
                }
            }
        }
    }
}
