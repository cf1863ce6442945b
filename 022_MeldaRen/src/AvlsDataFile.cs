/*
 * Reads position records from a delimited or pattern-based text file, choosing how to parse it
 * from the entries of an XML formats file. The constructor calls LoadFormats, which tests each
 * entry whose extension matches against the first lines of the data file and copies the settings
 * of a matching entry into the instance fields. GetRecord then uses those fields to return one
 * accepted record per call. It keeps its StreamReader open between calls, so repeated calls walk
 * through the file and false marks its end. Speed limits and the ticked status list filter
 * records, and statuses that are seen but not listed are collected for the caller.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.IO;
using System.Xml;
using System.Windows;
using Talbenor.SIS.GisLink.Library;
using Talbenor.RoutingTools.Common;
using System.Data;

namespace MeldaRen
{
	public class AvlsDataFile
	{
		#region Private Fields

		/// <summary>
		/// Path of the XML formats file, taken from LoadWindow.ConfigFile before LoadFormats runs.
		/// </summary>
		private string _formatsFilename = null;
		/// <summary>
		/// File currently open in _csvReader; GetRecord reopens when it is called with a different
		/// name.
		/// </summary>
		private string _filename = null;
		private StreamReader _csvReader = null;
    private string _formatName = null;
    /// <summary>
    /// True for column-split formats, false for pattern formats; selects the branch GetRecord
    /// takes.
    /// </summary>
    private bool _csvFormat = true;
		/// <summary>
		/// Used both to split columns and inside every built pattern; '\0' after a reset.
		/// </summary>
		private char _csvSeparator;
    /// <summary>
    /// Units of the selected format, normalised by LoadFormats to one of two catalog values; any
    /// value other than the default makes GetRecord divide parsed speeds by 1.60934, the number of
    /// kilometres in a mile.
    /// </summary>
    private string _speedUnits = null;
		private Desktop _sis = null;

		/// <summary>
		/// Pattern fields are used only by pattern formats, and GetRecord reads named groups from
		/// them (X, Y, Speed, Callsign, Status, Bearing); a null optional pattern means that field
		/// is not read.
		/// </summary>
		private string _callsignRegex = null;
		private string _xRegex = null;
		private string _yRegex = null;
		private string _statusRegex = null;
		private string _speedRegex = null;
		private string _bearingRegex = null;
		private string _dateRegex = null;
		/// <summary>
		/// Exact format passed to TryParseExact for dates found by _dateRegex.
		/// </summary>
		private string _dateFormatString = null;
		/// <summary>
		/// Set through LimitLowerSpeed and LimitUpperSpeed; a limit value is ignored while its flag
		/// is false.
		/// </summary>
		private bool _limitLowerSpeed;
		private bool _limitUpperSpeed;
		private double _lowerSpeedLimit;
    private double _upperSpeedLimit;
    /// <summary>
    /// Set by LoadFormats when more than one format entry matched the file; the settings kept are
    /// those of the last match.
    /// </summary>
    public bool MatchesMultipleFormats = false;
    /// <summary>
    /// Running count of characters read by GetRecord, plus one per line for the break, usable as
    /// progress against the file length.
    /// </summary>
    private long _dataRead;

		/// <summary>
		/// Column fields hold 1-based positions from the formats file, so GetRecord reads
		/// parts[column - 1]. -1 means absent, and -1 - 1 = -2 never exceeds an upper bound, so
		/// absent columns pass every range check.
		/// </summary>
		private int _csvCallsignColumn = -1;
		private int _csvXColumn = -1;
		private int _csvYColumn = -1;
		private int _csvStatusColumn = -1;
		private int _csvSpeedColumn = -1;
    private int _csvBearingColumn = -1;   // -1 if not present
    private int _csvDateColumn = -1;      // -1 if not present
    /// <summary>
    /// Default exact date-time format for column formats; LoadFormats may replace it with the value
    /// from the selected entry.
    /// </summary>
    private string _csvDateFormat = TextCatalog.GetString(-1079095017);
		private int _csvDateTimeStartColumn = -1;
		private int _csvDateTimeEndColumn = -1;
		private int _csvDistanceColumn = -1;
		private int _csvLatColumn = -1;
    private int _csvLonColumn = -1;

    #endregion

    #region Public Fields

    /// <summary>
    /// Every status listed by the selected entry, including the empty string when a status node has
    /// no text.
    /// </summary>
    public List<string> statuses = new List<string>();
    /// <summary>
    /// Statuses GetRecord accepts; a record with any other status is skipped. Starts as the entries
    /// marked ticked, and callers can change it between calls.
    /// </summary>
    public List<string> tickedStatuses = new List<string>();
    /// <summary>
    /// Statuses met in the data that the format does not list, each added once.
    /// </summary>
    public List<string> unknownStatuses = new List<string>();

    #endregion

    #region Private Fields

    /// <summary>
    /// One message per format entry examined, saying why it was skipped or matched;
    /// FormatCheckDecisions joins them.
    /// </summary>
    private List<string> _formatCheckDecisions = new List<string>();

    #endregion

    #region Constructor, Destructor

    /// <summary>
    /// LoadFormats reads _formatsFilename, so that must be set first; format selection and the
    /// state reset happen here, once per instance.
    /// </summary>
    public AvlsDataFile(string filename, Desktop sis)
		{
      _formatsFilename = LoadWindow.ConfigFile.FilePath;
			LoadFormats(filename);
			_sis = sis;
		}

		/// <summary>
		/// Closes a reader left open when the caller stops before GetRecord reaches the end of the
		/// file.
		/// </summary>
		~AvlsDataFile()
		{
			if (_csvReader != null)
				_csvReader.Close();
		}
    #endregion

    #region Public Methods


    /// <summary>
    /// Returns the next record that parses and passes the filters, continuing from where the
    /// previous call stopped. Fields the format does not supply come back as -1, null or
    /// DateTime.MinValue, and the out values are meaningful only when true is returned. False means
    /// the file could not be opened or the end was reached; the reader is then dropped, so the next
    /// call starts again at the first line.
    /// </summary>
    public bool GetRecord(string filename, out string callsign, out double x, out double y, out double speed, out double bearing, out DateTime dateTime)
    {
      callsign = null;
      x = -1.0;
      y = -1.0;
      speed = -1.0;
      bearing = -1.0;
      dateTime = DateTime.MinValue;
      string status = null;

      // A different file name discards the current position and opens the new file from its start.
      if (filename != _filename && _csvReader != null)
      {
        _csvReader.Close();
        _csvReader = null;
      }

      if (_csvReader == null)
      {
        try
        {
          _csvReader = new StreamReader(filename);
          _filename = filename;
        }
        catch
        {
          // A file that cannot be opened reads as an empty one.
          return false;
        }
      }

      while (_csvReader.Peek() >= 0)
      {
        string line = _csvReader.ReadLine();
        // Counted before any test, so empty and skipped lines add to the total too.
        _dataRead += line.Length + 1;

        if (!String.IsNullOrEmpty(line))
        {
          if (_csvFormat)
          {
            string[] parts = line.Split(_csvSeparator);

            // A line with too few fields for any configured column is skipped. For example, with X
            // in column 5 and a line of four fields, 5 - 1 = 4 exceeds the upper bound 3.
            if (_csvXColumn - 1 > parts.GetUpperBound(0)
              || _csvYColumn - 1 > parts.GetUpperBound(0)
              || _csvSpeedColumn - 1 > parts.GetUpperBound(0)
              || _csvCallsignColumn - 1 > parts.GetUpperBound(0)
              || _csvStatusColumn - 1 > parts.GetUpperBound(0)
              || _csvBearingColumn - 1 > parts.GetUpperBound(0)
              || _csvDateColumn - 1 > parts.GetUpperBound(0)
              || _csvDateTimeStartColumn - 1 > parts.GetUpperBound(0)
              || _csvDateTimeEndColumn - 1 > parts.GetUpperBound(0)
              || _csvDistanceColumn - 1 > parts.GetUpperBound(0))
              continue;

            // Any parse failure below throws into the catch and the line is skipped, so a
            // malformed record never stops the read.
            try
            {
              // LoadFormats keeps either the X and Y columns or the Lat and Lon columns, so an
              // unset X column means latitude and longitude are read and converted through
              // SisUtils.LatLonToOsgb.
              if (_csvXColumn != -1)
              {
                x = Double.Parse(parts[_csvXColumn - 1]);
                y = Double.Parse(parts[_csvYColumn - 1]);
              }
              else
              {
                double lat = Double.Parse(parts[_csvLatColumn - 1]);
                double lon = Double.Parse(parts[_csvLonColumn - 1]);
                SisUtils.LatLonToOsgb(_sis, lat, lon, out x, out y);
              }
              if (_csvSpeedColumn != -1)
              {
                speed = Double.Parse(parts[_csvSpeedColumn - 1]);
                // Speed from a column is divided by 1.60934 unless the units equal the default
                // catalog value; 100 becomes about 62.14.
                if (_speedUnits != TextCatalog.GetString(-1079091922))
                  speed = speed / 1.60934;
              }
              else
              {
                // Without a speed column, speed is derived from the distance and the time between
                // the start and end columns; LoadFormats refuses a column entry that lacks any of
                // the three.
                double distance = Double.Parse(parts[_csvDistanceColumn - 1]);
                // Commas become dots before parsing, so a comma in the field can match a dot in
                // the exact format.
                DateTime startTime = DateTime.ParseExact(parts[_csvDateTimeStartColumn - 1].Replace(",", "."), _csvDateFormat,
                  System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat, System.Globalization.DateTimeStyles.None);
                DateTime endTime = DateTime.ParseExact(parts[_csvDateTimeEndColumn - 1].Replace(",", "."), _csvDateFormat,
                  System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat, System.Globalization.DateTimeStyles.None);
                // Equal times would divide by zero, so the exception sends the line to the catch
                // and it is skipped.
                if (startTime == endTime)
                {
                  throw new Exception("Zero duration");
                }
                else
                {
                  // OLE Automation dates count days, so the difference times 86400 gives seconds,
                  // and Math.Abs makes the order of start and end irrelevant. For example, a
                  // distance of 500 over 60 seconds gives about 8.33 per second, and either
                  // conversion below turns that into about 18.64.
                  double duration = Math.Abs(endTime.ToOADate() - startTime.ToOADate()) * 86400;  // Days to Seconds
                  double metresPerSecond = distance / duration;
                  if (_speedUnits != TextCatalog.GetString(-1079091922))
                  {
                    speed = metresPerSecond * 3.6 / 1.60934;
                  }
                  else
                  {
                    // convert m/s to miles/hour
                    speed = metresPerSecond * 2.2369362920544;
                  }
                }
              }
              // The limits are checked before the callsign, bearing, date and status, so a record
              // dropped here does not add its status to unknownStatuses.
              if (_limitLowerSpeed && speed < _lowerSpeedLimit)
                continue;
              if (_limitUpperSpeed && speed > _upperSpeedLimit)
                continue;
              if (_csvCallsignColumn != -1)
                callsign = StripQuotes(parts[_csvCallsignColumn - 1]);
              if (_csvBearingColumn != -1)
                bearing = Double.Parse(parts[_csvBearingColumn - 1]);
              // The optional date column uses the same exact format as the start and end columns.
              if (_csvDateColumn != -1)
              {
                dateTime = DateTime.ParseExact(parts[_csvDateColumn - 1].Replace(",", "."), _csvDateFormat,
                  System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat, System.Globalization.DateTimeStyles.None);
              }
              // A status outside tickedStatuses skips the record; if the format does not list it
              // either, it is recorded once in unknownStatuses.
              if (_csvStatusColumn != -1)
              {
                status = StripQuotes(parts[_csvStatusColumn - 1]);
                if (!tickedStatuses.Contains(status))
                {
                  if (!statuses.Contains(status) && !unknownStatuses.Contains(status))
                    unknownStatuses.Add(status);
                  continue;
                }
              }
              return true;
            }
            catch
            {
              continue;
            }
          }
          else
          {
            // In a pattern format, X, Y and speed must all match in that order, and each uses a
            // named group. A line that fails any of them is skipped silently. The optional fields
            // start unset on each line, so a skipped line leaves nothing behind.
            callsign = null;
            status = null;
            bearing = -1.0;
            dateTime = DateTime.MinValue;
            // Each pattern is matched against the whole line on its own, so each field is found
            // wherever its pattern allows.
            Match m = Regex.Match(line, _xRegex);
            if (m.Success)
            {
              if (!Double.TryParse(m.Groups["X"].Value, out x))
                continue;
              m = Regex.Match(line, _yRegex);
              if (m.Success)
              {
                if (!Double.TryParse(m.Groups["Y"].Value, out y))
                  continue;
                m = Regex.Match(line, _speedRegex);
                if (m.Success)
                {
                  if (!Double.TryParse(m.Groups["Speed"].Value, out speed))
                    continue;
                  else
                  {
                    // Same scaling as the column path: the speed is divided by 1.60934 unless the
                    // units are the default.
                    if (_speedUnits != TextCatalog.GetString(-1079091922))
                      speed = speed / 1.60934;
                  }
                  // A callsign pattern that finds nothing leaves callsign null instead of skipping
                  // the line.
                  if (_callsignRegex != null)
                  {
                    m = Regex.Match(line, _callsignRegex);
                    if (m.Success)
                      callsign = StripQuotes(m.Groups["Callsign"].Value);
                  }
                  if (_bearingRegex != null)
                  {
                    m = Regex.Match(line, _bearingRegex);
                    // A bearing pattern that does not match leaves -1.0, but one that matches text
                    // Double.TryParse rejects skips the line.
                    if (m.Success && !Double.TryParse(m.Groups["Bearing"].Value, out bearing))
                      continue;
                  }
                  if (_dateRegex != null)
                  {
                    m = Regex.Match(line, _dateRegex);
                    if (m.Success)
                    {
                      // The whole match, not a named group, is parsed; a failed parse leaves
                      // dateTime at DateTime.MinValue and the record is still returned.
                      DateTime.TryParseExact(m.Value.Replace(",", "."), _dateFormatString, System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat, System.Globalization.DateTimeStyles.None, out dateTime);
                    }
                  }
                  if (_statusRegex != null)
                  {
                    // When the status pattern does not match, status stays null. The ticked list
                    // built by LoadFormats holds no null, so such a line is skipped and null is
                    // added once to unknownStatuses.
                    m = Regex.Match(line, _statusRegex);
                    if (m.Success)
                      status = StripQuotes(m.Groups["Status"].Value);
                    if (!tickedStatuses.Contains(status))
                    {
                      if (!statuses.Contains(status) && !unknownStatuses.Contains(status))
                        unknownStatuses.Add(status);
                      continue;
                    }
                  }
                  // Here the speed limits come after the status test, so an unlisted status is
                  // recorded even for a record outside the limits.
                  if ((_limitLowerSpeed && speed < _lowerSpeedLimit) ||
                    (_limitUpperSpeed && speed > _upperSpeedLimit))
                    continue;
                  return true;
                }
              }
            }
          }
        }
      }
      // The reader is closed at end of file and set to null.
      _csvReader.Close();
      // Nulling the reader makes the next call reopen the file from the start.
      _csvReader = null;
      return false;
		}


		#endregion

		#region Public Properties

    public string FormatName
    {
      get { return _formatName; }
    }

    /// <summary>
    /// True once LoadFormats has copied a matching entry into the fields; false also when the
    /// formats file could not be read.
    /// </summary>
    public bool FormatRecognised
    {
      get { return (_formatName != null); }
    }

    /// <summary>
    /// True when the selected format supplies bearings in either mode.
    /// </summary>
    public bool ReadingBearings
    {
      get { return (_bearingRegex != null || _csvBearingColumn != -1); }
    }

    public string SpeedUnits
    {
      get { return _speedUnits; }
    }

    public long DataRead
    {
      get { return _dataRead; }
    }

		/// <summary>
		/// Turning a limit off keeps the old value but stops GetRecord applying it.
		/// </summary>
		public void LimitLowerSpeed(bool useLimit, double lowerSpeedLimit)
		{
			_limitLowerSpeed = useLimit;
			if (_limitLowerSpeed)
				_lowerSpeedLimit = lowerSpeedLimit;
			CheckSpeedRange();
		}

		public void LimitUpperSpeed(bool useLimit, double upperSpeedLimit)
		{
			_limitUpperSpeed = useLimit;
			if (_limitUpperSpeed)
				_upperSpeedLimit = upperSpeedLimit;
			CheckSpeedRange();
		}

		/// <summary>
		/// Only warns and changes nothing. With the upper limit below the lower, every speed fails
		/// one of the two tests in GetRecord; with them equal, only that exact speed passes.
		/// </summary>
		private void CheckSpeedRange()
		{
			if (_limitLowerSpeed && _limitUpperSpeed)
				if (_upperSpeedLimit <= _lowerSpeedLimit)
					MessageBox.Show("The upper speed limit is the same or less than the lower speed limit", Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
		}

    /// <summary>
    /// Joins the recorded decisions with '\n', or returns a fixed message when no format entry was
    /// examined.
    /// </summary>
    public string FormatCheckDecisions
    {
      get
      {
        if (_formatCheckDecisions.Count() == 0)
          return " No formats in the formats file are considered";

        System.Text.StringBuilder sb = new System.Text.StringBuilder();
        foreach (string s in _formatCheckDecisions)
        {
          if (sb.Length > 0)
            sb.Append('\n');
          sb.Append(s);
        }
        return sb.ToString();
      }
    }
    #endregion

    #region Private Methods

    /// <summary>
    /// Picks the parsing settings for filename by walking every entry in the formats file. An entry
    /// is skipped when its extension differs, a required column or pattern is missing, or none of
    /// the lines it tests fits; otherwise its settings are copied into the fields. Because
    /// selectedFormat is cleared after each copy, a later matching entry overwrites an earlier one,
    /// so the last match in file order wins and MatchesMultipleFormats is set.
    /// </summary>
    private void LoadFormats(string filename)
		{
      List<string> matchedFormats = new List<string>();
      _filename = filename;

			// Clears the previous selection first, so an early return leaves FormatRecognised
			// false.
			ResetFormat();

      XmlDocument formatsDoc = new XmlDocument();
      try
      {
        // A missing or malformed formats file shows an error and returns with no format selected.
        formatsDoc.Load(_formatsFilename);
      }
      catch (Exception e)
      {
        MessageBox.Show(string.Format("Error reading the AVLS formats file {0}", e.Message), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Error);
        return;
      }

      // Each entry's extension node is compared with this value, ignoring case.
      string fileExt = WindowUtils.ExtractMatchedGroup(filename);
      string selectedFormat = null;
      char csvSeparator = '\0';

      // Go through each format checking if it matches
      foreach (XmlNode formatNode in formatsDoc.SelectNodes(TextCatalog.GetString(-1079095192)))
      {
        List<string> allStatuses = new List<string>();
        List<string> defaultTickedStatuses = new List<string>();
        // Starts from the current default, so an entry without its own date-time format node uses
        // it.
        string recordDateTimeFormat = _csvDateFormat;

        // Check the extension
        if (formatNode.SelectSingleNode(TextCatalog.GetString(-1079095181)).InnerText.ToLower() != fileExt.ToLower())
        {
          // Every skipped or accepted entry leaves one line in _formatCheckDecisions, named by its
          // name node.
          _formatCheckDecisions.Add(string.Format(TextCatalog.GetString(-1079096949), formatNode.SelectSingleNode(TextCatalog.GetString(-1079093709)).InnerText));
          continue;
        }
        // Values starting with this catalog prefix are refused for every entry with an error
        // message, not just recorded as a decision.
        if (fileExt.ToLower().StartsWith(TextCatalog.GetString(-1079095201)))
        {
          MessageBox.Show(TextCatalog.GetString(-1079095215), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Error);
          continue;
        }

        // At this point we know this line in the format file matches the extension

        //Declare the fields, and make them -1, so we can check if they've been set.
        int csvCallsignColumn;
        int csvXColumn;
        int csvYColumn;
        int csvSpeedColumn;
        int csvStatusColumn;
        int csvBearingColumn;
        int csvDateColumn;
        int csvStartDateColumn;
        int csvEndDateColumn;
        int csvDistanceColumn;
        int csvLatColumn;
        int csvLonColumn;

        // Columns not read from the entry stay at -1, which GetRecord treats as absent.
        csvCallsignColumn = -1;
        csvXColumn = -1;
        csvYColumn = -1;
        csvSpeedColumn = -1;
        csvStatusColumn = -1;
        csvBearingColumn = -1;
        csvDateColumn = -1;
        csvStartDateColumn = -1;
        csvEndDateColumn = -1;
        csvDistanceColumn = -1;
        csvLatColumn = -1;
        csvLonColumn = -1;

        string callsignRegex = null;
        string xRegex = null;
        string yRegex = null;
        string speedRegex = null;
        string statusRegex = null;
        string bearingRegex = null;
        string dateRegex = null;
        string dateFormatString = null;
        List<String> allRegExes = new List<string>();

        // The entry's type text decides the mode: text starting with the catalog prefix selects
        // patterns, anything else columns.
        bool csvFormat = true;
        if (formatNode.SelectSingleNode(TextCatalog.GetString(-1079095113)).InnerText.ToLower().StartsWith(TextCatalog.GetString(-1079095161)))
          csvFormat = false;

        // Find out the separator
        if (!String.IsNullOrEmpty(formatNode.SelectSingleNode(TextCatalog.GetString(-1079095143)).InnerText))
        {
          string strSeparator = formatNode.SelectSingleNode(TextCatalog.GetString(-1079095143)).InnerText;
          // Two named values map to tab and comma; any other text uses its first character.
          if (strSeparator.ToLower() == TextCatalog.GetString(-1079095063))
            csvSeparator = '\t';
          else if (strSeparator.ToLower() == TextCatalog.GetString(-1079095069))
            csvSeparator = ',';
          else
            csvSeparator = strSeparator[0];
        }

        // This works out the column indexes
        if (csvFormat)
        {
          // Each column sits in its own try, so a missing node or non-numeric text leaves just
          // that column at -1 without rejecting the entry.
          try
          {
            csvCallsignColumn = Convert.ToInt32(formatNode.SelectSingleNode(TextCatalog.GetString(-1079095049)).InnerText);
          }
          catch { }
          try
          {
            csvXColumn = Convert.ToInt32(formatNode.SelectSingleNode(TextCatalog.GetString(-1079095075)).InnerText);
          }
          catch { }
          try
          {
            csvYColumn = Convert.ToInt32(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093464)).InnerText);
          }
          catch { }
          try
          {
            csvStatusColumn = Convert.ToInt32(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093450)).InnerText);
          }
          catch { }
          try
          {
            csvSpeedColumn = Convert.ToInt32(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093502)).InnerText);
          }
          catch { }
          try
          {
            csvBearingColumn = Convert.ToInt32(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093393)).InnerText);
          }
          catch { }
          try
          {
            csvDateColumn = Convert.ToInt32(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093382)).InnerText);
          }
          catch { }
          try
          {
            csvStartDateColumn = Convert.ToInt32(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093440)).InnerText);
          }
          catch { }
          try
          {
            csvEndDateColumn = Convert.ToInt32(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093330)).InnerText);
          }
          catch { }
          try
          {
            csvDistanceColumn = Convert.ToInt32(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093318)).InnerText);
          }
          catch { }
          try
          {
            csvLatColumn = Convert.ToInt32(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093376)).InnerText);
          }
          catch { }
          try
          {
            csvLonColumn = Convert.ToInt32(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093266)).InnerText);
          }
          catch { }

          // A column entry needs either a speed column or all three of start, end and distance,
          // which GetRecord uses to derive speed.
          if (csvSpeedColumn == -1)
          {
            if (csvStartDateColumn == -1 || csvEndDateColumn == -1 || csvDistanceColumn == -1)
            {
              MessageBox.Show(String.Format(TextCatalog.GetString(-1079093257), formatNode.SelectSingleNode(TextCatalog.GetString(-1079093709)).InnerText), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
              continue; // on to the next format
            }
          }

          // Use either X and Y or Lat and Lon; Lat and Lon win when both are given
          bool foundXAndY = false;
          // When all four columns are set, this first test clears Lat and Lon, so the next test
          // fails and X and Y are the ones used.
          if (csvXColumn != -1 && csvYColumn != -1)
          {
            foundXAndY = true;
            csvLatColumn = -1;
            csvLonColumn = -1;
          }
          if (csvLatColumn != -1 && csvLonColumn != -1)
          {
            foundXAndY = true;
            csvXColumn = -1;
            csvYColumn = -1;
          }
          // found this format, but can't find the coords
          if (!foundXAndY)
          {
            MessageBox.Show(String.Format(TextCatalog.GetString(-1079093756),
              formatNode.SelectSingleNode(TextCatalog.GetString(-1079093709)).InnerText), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Warning);
            continue; // on to the next format
          }
          // An optional node replaces the date-time format used to test and later parse this
          // entry's date columns.
          if (formatNode.SelectSingleNode(TextCatalog.GetString(-1079093670)) != null)
            recordDateTimeFormat = formatNode.SelectSingleNode(TextCatalog.GetString(-1079093670)).InnerText;
	      }
        else
        {
          #region Regular Expression Format

          // The callsign, X, Y and speed nodes must exist for a pattern entry; a missing one skips
          // the entry silently, with no decision line. Status, bearing and date are optional.
          if (formatNode.SelectSingleNode(TextCatalog.GetString(-1079095049)) == null)
            continue;
          if (!String.IsNullOrEmpty(formatNode.SelectSingleNode(TextCatalog.GetString(-1079095049)).InnerText))
          {
            string callsignPart = formatNode.SelectSingleNode(TextCatalog.GetString(-1079095049)).InnerText;
            // Each pattern is a catalog prefix, the configured text, the separator and a catalog
            // suffix for that field, so the separator also ends every field pattern.
            callsignRegex = TextCatalog.GetString(-1079093570) + callsignPart + csvSeparator.ToString() + TextCatalog.GetString(-1079093583);
            allRegExes.Add(callsignRegex);
          }
          if (formatNode.SelectSingleNode(TextCatalog.GetString(-1079095075)) == null)
            continue;
          if (!String.IsNullOrEmpty(formatNode.SelectSingleNode(TextCatalog.GetString(-1079095075)).InnerText))
          {
            string xPart = formatNode.SelectSingleNode(TextCatalog.GetString(-1079095075)).InnerText;
            xRegex = TextCatalog.GetString(-1079093570) + xPart + csvSeparator.ToString() + TextCatalog.GetString(-1079093608);
            allRegExes.Add(xRegex);
          }
          if (formatNode.SelectSingleNode(TextCatalog.GetString(-1079093464)) == null)
            continue;
          if (!String.IsNullOrEmpty(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093464)).InnerText))
          {
            string yPart = formatNode.SelectSingleNode(TextCatalog.GetString(-1079093464)).InnerText;
            yRegex = TextCatalog.GetString(-1079093570) + yPart + csvSeparator.ToString() + TextCatalog.GetString(-1079093508);
            allRegExes.Add(yRegex);
          }
          if (formatNode.SelectSingleNode(TextCatalog.GetString(-1079093450)) != null
            && !String.IsNullOrEmpty(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093450)).InnerText))
          {
            string statusPart = formatNode.SelectSingleNode(TextCatalog.GetString(-1079093450)).InnerText;
            statusRegex = TextCatalog.GetString(-1079093570) + statusPart + csvSeparator.ToString() + TextCatalog.GetString(-1079093565);
            allRegExes.Add(statusRegex);
          }
          if (formatNode.SelectSingleNode(TextCatalog.GetString(-1079093502)) == null)
            continue;
          if (!String.IsNullOrEmpty(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093502)).InnerText))
          {
            string speedPart = formatNode.SelectSingleNode(TextCatalog.GetString(-1079093502)).InnerText;
            speedRegex = TextCatalog.GetString(-1079093570) + speedPart + csvSeparator.ToString() + TextCatalog.GetString(-1079093976);
            allRegExes.Add(speedRegex);
          }
          if (formatNode.SelectSingleNode(TextCatalog.GetString(-1079093393)) != null
            && !String.IsNullOrEmpty(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093393)).InnerText))
          {
            string bearingPart = formatNode.SelectSingleNode(TextCatalog.GetString(-1079093393)).InnerText;
            bearingRegex = TextCatalog.GetString(-1079093570) + bearingPart + csvSeparator.ToString() + TextCatalog.GetString(-1079093966);
            allRegExes.Add(bearingRegex);
          }
          if (formatNode.SelectSingleNode(TextCatalog.GetString(-1079093382)) != null
            && !String.IsNullOrEmpty(formatNode.SelectSingleNode(TextCatalog.GetString(-1079093382)).InnerText))
          {
            string DateFormatString = formatNode.SelectSingleNode(TextCatalog.GetString(-1079093382)).InnerText;
            // The date format string is kept for this format and written to the instance field
            // only when this format is selected.
            dateFormatString = DateFormatString;
            // The date format string is rewritten by two replacements into the pattern that finds
            // the date, while the unchanged string is kept for the exact parse.
            dateRegex = Regex.Replace(DateFormatString, TextCatalog.GetString(-1079093994), TextCatalog.GetString(-1079093913));
            dateRegex = Regex.Replace(dateRegex, TextCatalog.GetString(-1079094928), TextCatalog.GetString(-1079093890));
            allRegExes.Add(dateRegex);
          }
          #endregion
        }
        string unitsSpeed = null;
        try
        {
          // Any failure reading the units, such as a missing node or a null Value, falls back to
          // the default; otherwise the upper-cased text is reduced by its prefix to one of two
          // catalog values.
          unitsSpeed = formatNode.SelectSingleNode(TextCatalog.GetString(-1079093904)).Value.ToUpper();
          if (unitsSpeed.StartsWith(TextCatalog.GetString(-1079093926)))
          {
            unitsSpeed = TextCatalog.GetString(-1079091922);
          }
          else
          {
            unitsSpeed = TextCatalog.GetString(-1079094355);
          }
        }
        catch { unitsSpeed = TextCatalog.GetString(-1079091922); }   // default

        #region read statuses given in the format file

        // Status nodes build the full list and the default ticked list, ignoring duplicates.
        foreach (XmlNode statusNode in formatNode.SelectNodes(TextCatalog.GetString(-1079093934)))
        {
          if (!String.IsNullOrEmpty(statusNode.InnerText))
          {
            // Text that strips to nothing is dropped: a node holding just two quote marks loses
            // both and is ignored, unlike a node with no text, which adds the empty status below.
            string status = StripQuotes(statusNode.InnerText);
            if (!String.IsNullOrEmpty(status))
            {
              // Without a tick attribute the catalog default decides; ticked means the upper-cased
              // value starts with the catalog prefix.
              string tickStatus = TextCatalog.GetString(-1079091526);
              if (statusNode.Attributes[TextCatalog.GetString(-1079093832)] != null)
              {
                tickStatus = statusNode.Attributes[TextCatalog.GetString(-1079093832)].Value;
              }
              bool ticked = (tickStatus.ToUpper().StartsWith(TextCatalog.GetString(-1079093875)));
              if (!allStatuses.Contains(status))
                allStatuses.Add(status);
              if (ticked && !defaultTickedStatuses.Contains(status))
                defaultTickedStatuses.Add(status);
            }
          }
          else
          {
            // A status node with no text stands for records whose status field is empty, since
            // StripQuotes returns an empty string for those.
            string noStatus = string.Empty;
            string tickStatus = TextCatalog.GetString(-1079091526);
            if (statusNode.Attributes[TextCatalog.GetString(-1079093832)] != null)
            {
              tickStatus = statusNode.Attributes[TextCatalog.GetString(-1079093832)].Value;
            }
            bool ticked = (tickStatus.ToUpper().StartsWith(TextCatalog.GetString(-1079093875)));
            if (!allStatuses.Contains(noStatus))
              allStatuses.Add(noStatus);
            if (ticked && !defaultTickedStatuses.Contains(noStatus))
              defaultTickedStatuses.Add(noStatus);
          }
        }
        #endregion

        // Test the first line or two to see if this format works against the sort of data it's expected to
        // work with. This should mean that a Regex format doesn't match a CSV format
        bool thisFormatMatchesFile;
        // Opens the data file anew for each entry, so each test starts at the first line.
        StreamReader testReader = null;
        try
        {
          testReader = new StreamReader(filename);
          // Column entries get two lines and pattern entries ten; the entry is accepted as soon as
          // one tested line fits, and lines past the end of the file are not tested.
          int nTest = 2;
          if (!csvFormat)
            nTest = 10;       // for Regex format test more lines, but stop once we find a match
          for (int i = 0; i < nTest; i++)
          {
            if (testReader.Peek() >= 0)
            {
              // Reset for each line, so a failure on one line does not count against the next.
              thisFormatMatchesFile = true;
              string firstLine = testReader.ReadLine();

              if (csvFormat)
              {
                // find out if the first line of the file works for this format
                string[] parts = firstLine.Split(csvSeparator);

                // The checks are chained on thisFormatMatchesFile, so only the first failing test
                // for a line is recorded; i + 1 gives a 1-based line number for the message.
                if (thisFormatMatchesFile && csvCallsignColumn - 1 > parts.GetUpperBound(0))
                {
                  AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079093883), i + 1), out thisFormatMatchesFile);
                }
                if (thisFormatMatchesFile && csvXColumn - 1 > parts.GetUpperBound(0))
                {
                  AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079093767), i + 1), out thisFormatMatchesFile);
                }
                if (thisFormatMatchesFile && csvYColumn - 1 > parts.GetUpperBound(0))
                {
                  AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079093806), i + 1), out thisFormatMatchesFile);
                }
                if (thisFormatMatchesFile && csvStatusColumn - 1 > parts.GetUpperBound(0))
                {
                  AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079094266), i + 1), out thisFormatMatchesFile);
                }
                if (thisFormatMatchesFile && csvSpeedColumn - 1 > parts.GetUpperBound(0))
                {
                  AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079094152), i + 1), out thisFormatMatchesFile);
                }
                if (thisFormatMatchesFile && csvBearingColumn - 1 > parts.GetUpperBound(0))
                {
                  AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079094189), i + 1), out thisFormatMatchesFile);
                }
                if (thisFormatMatchesFile && csvDateColumn - 1 > parts.GetUpperBound(0))
                {
                  AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079094140), i + 1), out thisFormatMatchesFile);
                }
                if (thisFormatMatchesFile && csvStartDateColumn - 1 > parts.GetUpperBound(0))
                {
                  AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079094024), i + 1), out thisFormatMatchesFile);
                }
                if (thisFormatMatchesFile && csvEndDateColumn - 1 > parts.GetUpperBound(0))
                {
                  AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096532), i + 1), out thisFormatMatchesFile);
                }
                if (thisFormatMatchesFile && csvDistanceColumn - 1 > parts.GetUpperBound(0))
                {
                  AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096570), i + 1), out thisFormatMatchesFile);
                }
                if (thisFormatMatchesFile && csvLatColumn - 1 > parts.GetUpperBound(0))
                {
                  AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096454), i + 1), out thisFormatMatchesFile);
                }
                if (thisFormatMatchesFile && csvLonColumn - 1 > parts.GetUpperBound(0))
                {
                  AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096402), i + 1), out thisFormatMatchesFile);
                }
                // Numeric and date checks run only after every range check has passed, so the
                // indexes below lie within parts.
                if (thisFormatMatchesFile)
                {
                  if (thisFormatMatchesFile && csvXColumn != -1)
                  {
                    // DecimalOrBlank rejects empty text, so a blank numeric field on a tested line
                    // fails the entry for that line.
                    if (!DecimalOrBlank(parts[csvXColumn - 1]))
                    {
                      AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096419), i + 1), out thisFormatMatchesFile);
                    }
                  }
                  if (thisFormatMatchesFile && csvYColumn != -1)
                  {
                    if (!DecimalOrBlank(parts[csvYColumn - 1]))
                    {
                      AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096326), i + 1), out thisFormatMatchesFile);
                    }
                  }
                  if (thisFormatMatchesFile && csvSpeedColumn != -1)
                  {
                    if (!DecimalOrBlank(parts[csvSpeedColumn - 1]))
                    {
                      AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096366), i + 1), out thisFormatMatchesFile);
                    }
                  }
                  if (thisFormatMatchesFile && csvBearingColumn != -1)
                  {
                    if (!DecimalOrBlank(parts[csvBearingColumn - 1]))
                    {
                      AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096823), i + 1), out thisFormatMatchesFile);
                    }
                  }
                  if (thisFormatMatchesFile && csvDateColumn != -1)
                  {
                    DateTime time;
                    // Date fields must parse exactly with the entry's date-time format after
                    // commas become dots.
                    if (thisFormatMatchesFile && !DateTime.TryParseExact(parts[csvDateColumn - 1].Replace(",", "."), recordDateTimeFormat, System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat, System.Globalization.DateTimeStyles.None, out time))
                    {
                      AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096730), i + 1), out thisFormatMatchesFile);
                    }
                  }
                  if (thisFormatMatchesFile && csvStartDateColumn != -1)
                  {
                    DateTime time;
                    if (thisFormatMatchesFile && !DateTime.TryParseExact(parts[csvStartDateColumn - 1].Replace(",", "."), recordDateTimeFormat, System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat, System.Globalization.DateTimeStyles.None, out time))
                    {
                      AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096748), i + 1), out thisFormatMatchesFile);
                    }
                  }
                  if (thisFormatMatchesFile && csvEndDateColumn != -1)
                  {
                    DateTime time;
                    if (thisFormatMatchesFile && !DateTime.TryParseExact(parts[csvEndDateColumn - 1].Replace(",", "."), recordDateTimeFormat, System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat, System.Globalization.DateTimeStyles.None, out time))
                    {
                      AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096694), i + 1), out thisFormatMatchesFile);
                    }
                  }
                  if (thisFormatMatchesFile && csvDistanceColumn != -1)
                  {
                    if (!DecimalOrBlank(parts[csvDistanceColumn - 1]))
                    {
                      AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096578), i + 1), out thisFormatMatchesFile);
                    }
                  }
                  if (thisFormatMatchesFile && csvLatColumn != -1)
                  {
                    if (!DecimalOrBlank(parts[csvLatColumn - 1]))
                    {
                      AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096618), i + 1), out thisFormatMatchesFile);
                    }
                  }
                  if (thisFormatMatchesFile && csvLonColumn != -1)
                  {
                    if (!DecimalOrBlank(parts[csvLonColumn - 1]))
                    {
                      AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079097074), i + 1), out thisFormatMatchesFile);
                    }
                  }

                  if (thisFormatMatchesFile)
                  {
                    // The date format of a matching column entry is stored at once, and GetRecord
                    // parses the date columns with it.
                    _csvDateFormat = recordDateTimeFormat;
                  }
                }
              }
              else    // for a Regex format
              {
                // A pattern entry with no patterns cannot match; otherwise every pattern must
                // match the same line.
                if (allRegExes.Count == 0)
                  thisFormatMatchesFile = false;

                foreach (string re in allRegExes)
                {
                  if (thisFormatMatchesFile)
                  {
                    if (!Regex.IsMatch(firstLine, re))
                    {
                      AddFormatMismatchText(formatNode, string.Format(TextCatalog.GetString(-1079096991), i + 1, re), out thisFormatMatchesFile);
                    }
                  }
                }
              }

              if (thisFormatMatchesFile)
              {
                // Now we know this format is going to do something - assume it is right
                selectedFormat = formatNode.SelectSingleNode(TextCatalog.GetString(-1079093709)).InnerText;
                _formatCheckDecisions.Add(string.Format(TextCatalog.GetString(-1079097021), selectedFormat));
                matchedFormats.Add(selectedFormat);
                break;
              }
            }
          }
          testReader.Close();

          // Only the fields of the entry's own mode are written; the others keep the values from
          // ResetFormat or from an earlier match.
          if (!String.IsNullOrEmpty(selectedFormat))
          {
            _formatName = selectedFormat;
            _csvFormat = csvFormat;
            _csvSeparator = csvSeparator;
            _speedUnits = unitsSpeed;

            if (csvFormat)
            {
              _csvCallsignColumn = csvCallsignColumn;
              _csvXColumn = csvXColumn;
              _csvYColumn = csvYColumn;
              _csvStatusColumn = csvStatusColumn;
              _csvSpeedColumn = csvSpeedColumn;
              _csvBearingColumn = csvBearingColumn;
              _csvDateColumn = csvDateColumn;
              _csvDateTimeStartColumn = csvStartDateColumn;
              _csvDateTimeEndColumn = csvEndDateColumn;
              _csvDistanceColumn = csvDistanceColumn;
              _csvLatColumn = csvLatColumn;
              _csvLonColumn = csvLonColumn;
            }
            else
            {
              _callsignRegex = callsignRegex;
              _xRegex = xRegex;
              _yRegex = yRegex;
              _statusRegex = statusRegex;
              _speedRegex = speedRegex;
              _bearingRegex = bearingRegex;
              _dateRegex = dateRegex;
              _dateFormatString = dateFormatString;
            }

            // The status lists become this entry's new lists, and unknown statuses gathered
            // earlier are cleared.
            this.statuses = allStatuses;
            this.tickedStatuses = defaultTickedStatuses;
            this.unknownStatuses.Clear();

            // Clearing selectedFormat lets the next entry be judged on its own.
            selectedFormat = null;
          }
        }
        catch (Exception ex)
        {
          // Any error while testing, such as an unreadable data file, skips this entry after
          // closing the test reader.
          MessageBox.Show(string.Format(TextCatalog.GetString(-1079096916), ex.Message), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Error);
          if (testReader != null)
            testReader.Close();
        }
      }

      // More than one accepted entry shows a warning that lists them; the settings kept are those
      // of the last.
      if (matchedFormats.Count > 1)
      {
        this.MatchesMultipleFormats = true;
        System.Text.StringBuilder message = new System.Text.StringBuilder(TextCatalog.GetString(-1079096835));
        foreach (string matchedFormat in matchedFormats)
        {
          message.AppendFormat(TextCatalog.GetString(-1079097308), matchedFormat);
        }
        message.Append(TextCatalog.GetString(-1079097287));
        MessageBox.Show(message.ToString(), Loader.AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation);
      }
    }


    /// <summary>
    /// Marks the current line as failed through the out parameter and records the entry name with
    /// the reason.
    /// </summary>
    private void AddFormatMismatchText(XmlNode formatNode, string textToken, out bool thisFormatMatchesFile)
    {
      thisFormatMatchesFile = false;
      _formatCheckDecisions.Add(
        string.Format(TextCatalog.GetString(-1079097217), formatNode.SelectSingleNode(TextCatalog.GetString(-1079093709)).InnerText, textToken));
    }

    /// <summary>
    /// Returns true only when Double.TryParse, using the current culture, accepts the text; null or
    /// empty text returns false.
    /// </summary>
    private bool DecimalOrBlank(string number)
    {
      if (String.IsNullOrEmpty(number))
        return false;
      double d;
      if (!Double.TryParse(number, out d))
        return false;
      return true;
    }

    /// <summary>
    /// Restores all column indexes to -1 and all patterns to null, empties the status lists, turns
    /// both speed limits off and zeroes DataRead.
    /// </summary>
    private void ResetFormat()
    {
      _formatName = null;
      _csvFormat = true;
      this.MatchesMultipleFormats = false;
      _csvSeparator = '\0';
      _csvCallsignColumn = -1;
      _csvXColumn = -1;
      _csvYColumn = -1;
      _csvStatusColumn = -1;
      _csvSpeedColumn = -1;
      _csvBearingColumn = -1;
      _csvDateColumn = -1;
      _csvDateTimeStartColumn = -1;
      _csvDateTimeEndColumn = -1;
      _csvDistanceColumn = -1;
      _csvLatColumn = -1;
      _csvLonColumn = -1;
      _callsignRegex = null;
      _xRegex = null;
      _yRegex = null;
      _statusRegex = null;
      _speedRegex = null;
      _bearingRegex = null;
      _dateRegex = null;
      this.statuses.Clear();
      this.tickedStatuses.Clear();
      this.unknownStatuses.Clear();
      _limitLowerSpeed = false;
      _limitUpperSpeed = false;
      _dataRead = 0;
    }

    /// <summary>
    /// Trims the text, then removes at most one leading and one trailing double quote: '  "A12" '
    /// becomes A12, while '" A "' keeps its inner spaces. Null or blank text gives an empty string.
    /// </summary>
    private string StripQuotes(string theString)
    {
      if (String.IsNullOrEmpty(theString))
        return string.Empty;

      string newString = theString.Trim();

      if (String.IsNullOrEmpty(newString))
        return string.Empty;

      if (newString.StartsWith("\""))
        newString = newString.Substring(1, newString.Length - 1);
      if (newString.EndsWith("\""))
        newString = newString.Substring(0, newString.Length - 1);

      return newString;
    }

    #endregion
  }
}
