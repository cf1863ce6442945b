/*
 * Static helpers for the workload modeller. They connect through DbSqlServer or DbAccess using the
 * connection saved in the desktop profile, keep a timestamped session log, and read a
 * tag-and-value settings file into static fields. They also parse date texts by fixed character
 * offsets or by delimited numbers, fill WinForms lists and combos from query results, build
 * response rules, and export an overlay's records to CSV or an Excel workbook. Nearly all shared
 * state lives in public static fields: Database holds the current connection and LogWriter the
 * open log. ReadConfigFile sets the date offsets and ExcelOptions, which the parsers and exporters
 * then read. OpenLogFile must run before logging has any effect, and ConnectFromProfile or
 * EnsureConnected must set Database before any method that queries it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Data;
using System.Data.SQLite;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using System.Globalization;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

using Talbenor.SIS.GisLink.Library;

using WorkloadModeller;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.UserInterface;
using Talbenor.WorkloadModeller.Utilities;

using Newtonsoft.Json;

using Excel = Microsoft.Office.Interop.Excel;

/// <summary>
/// Shared helpers for database access, settings, logging, parsing and export.
/// </summary>
static partial class ModellerUtilities
{
	/// <summary>
	/// Roaming application data folder.
	/// </summary>
	public static string RoamingFolder;

	/// <summary>
	/// Local application data folder.
	/// </summary>
	public static string LocalFolder;

	/// <summary>
	/// Release number parts written into the log header by OpenLogFile, next to the assembly's own
	/// major, minor and build numbers.
	/// </summary>
	public static int ReleaseMajor;

	public static int ReleaseMinor;

	public static int ReleaseBuild;

	/// <summary>
	/// How an export file is being chosen.
	/// </summary>
	public enum ExportKind
	{
		/// <summary>
		/// ReadOnly, Overwrite, Save and SaveAs are the values that ChooseSaveFile,
		/// PopulateTableCombo and ExportToExcel test through ExportMode. They control the dialog
		/// title and prompt, which starting folder is used, whether a cancel blanks the label, and
		/// whether an existing file is deleted before saving.
		/// </summary>
		ReadOnly = 0,
		Overwrite = 1,
		Save = 2,
		SaveAs = 3,

		/// <summary>
		/// The same values as the operation mode a form opens in: by itself from the ribbon (0),
		/// run by a batch operation (1), or from the batch list while a row is added (2) or
		/// edited (3). Each form names the modes its own way.
		/// </summary>
		None = 0,
		/// <summary>
		/// Members with the same number are the same value, so a test such as ExportMode ==
		/// ExportKind.ReadOnly is also true when ExportMode was set to None, Normal, Data or any
		/// other zero member.
		/// </summary>
		Normal = 0,
		Standard = 0,
		Data = 0,
		lmStandAlone = 0,
		Running_Operation = 1,
		ExportAndClose = 1,
		WAE = 1,
		Paused_WhileAddingRow = 2,
		Stations = 2,
		Export = 2,
		Campaign = 2,
		Job = 2,
		FormOnly = 2,
		lmComparer = 2,
		Paused_WhileEditingRow = 3,
		Incidents = 3,
		Intersections = 3,
		FTT = 3,
		FlightPath = 3,
		Vehicle = 3,
		Both = 3,
		lmComparerT2 = 3
	}

	/// <summary>
	/// Read by ChooseSaveFile, PopulateTableCombo and ExportToExcel to choose titles, prompts,
	/// saved-table merging and overwrite handling. It starts at the zero value.
	/// </summary>
	public static ExportKind ExportMode = ExportKind.ReadOnly;

	/// <summary>
	/// Filled by ReadConfigFile from the station-name, rotation, colour and chart size tags. A
	/// value that does not parse as a number leaves the earlier setting in place.
	/// </summary>
	public static ExcelFormatOptions ExcelOptions = new ExcelFormatOptions();

	public static string PendingText = String.Empty;

	/// <summary>
	/// Caption of the standard MessageBox that ShowMessage falls back to when the desktop dialog
	/// cannot be used.
	/// </summary>
	public static string AppTitle = EmbeddedStringLoader.GetString(942347776);

	/// <summary>
	/// Shown or logged by ConnectFromProfile, depending on showDialogs, when the desktop profile
	/// holds no connection text.
	/// </summary>
	public static string NoProfileMessage = EmbeddedStringLoader.GetString(942347808);

	/// <summary>
	/// Writer of the session log.
	/// </summary>
	public static StreamWriter LogWriter = null;

	/// <summary>
	/// Set by OpenLogFile to the roaming folder plus a name built from the current time. It keeps
	/// that value even when creating the file fails.
	/// </summary>
	public static string LogFilePath = String.Empty;

	public static string ScratchText = String.Empty;

	public static int SpareCounter = 0;

	public static bool SpareFlag = false;

	public static ArrayList SelectedItems = new ArrayList();

	public static bool IsLoggingEnabled = false;

	/// <summary>
	/// ReadConfigFile sets this flag, and the time flag below, to true only when the tag's value
	/// matches one of two accepted texts. Any other value turns the flag off.
	/// </summary>
	public static bool UseDateLabels = false;

	public static bool UseTimeLabels = false;

	/// <summary>
	/// One generator shared by every CreateUniqueId call rather than a new one per call.
	/// </summary>
	private static Random RandomSource = new Random();

	public static bool ShowProgress = true;

	/// <summary>
	/// Zero-based start offsets and lengths of each date part, used by the fixed-position parsers.
	/// The defaults fit two-digit fields with one separator between parts. For example, in
	/// 31/12/2020 23:59:58 the day is at 0, the month at 3, the four-digit year at 6, and the hour,
	/// minute and second at 11, 14 and 17.
	/// </summary>
	public static int YearStart = 6;

	public static int MonthStart = 3;

	public static int DayStart = 0;

	public static int HourStart = 11;

	public static int MinuteStart = 14;

	public static int SecondStart = 17;

	public static int YearLength = 4;

	public static int MonthLength = 2;

	public static int DayLength = 2;

	public static int HourLength = 2;

	public static int MinuteLength = 2;

	public static int SecondLength = 2;

	/// <summary>
	/// When true, the parsers ignore the offsets and read the numbers found in the text in order as
	/// day, month, year, hour, minute and second.
	/// </summary>
	public static bool UseDelimitedDates = false;

	/// <summary>
	/// ReadConfigFile replaces this only with one of four accepted layout texts. Any other value
	/// leaves it unchanged and shows a warning.
	/// </summary>
	public static string ChartLayout = EmbeddedStringLoader.GetString(942348255);

	public static string ChartCaption = EmbeddedStringLoader.GetString(942348256);

	/// <summary>
	/// Loaded settings file
	/// </summary>
	public static string ConfigFilePath = String.Empty;

	/// <summary>
	/// Taken from the settings file as written, keeping its case, after any enclosing characters
	/// are stripped.
	/// </summary>
	public static string DefaultSheetName = String.Empty;

	public static double ChartScale = 1;

	/// <summary>
	/// Matches the -1 that ComboBox.SelectedIndex uses for no selection.
	/// </summary>
	public static int NoSelection = -1;

	/// <summary>
	/// Text of the placeholder entry that SelectComboItem skips when it falls back to the first
	/// real item.
	/// </summary>
	public static string EmptyComboText = EmbeddedStringLoader.GetString(942348286);

	public static string DefaultCaption = EmbeddedStringLoader.GetString(942348182);

	public static bool HasChanges = false;

	/// <summary>
	/// Folder of the running assembly. GetOutputFolder falls back to it, and BuildHotSpotGrid looks
	/// for its theme file under it.
	/// </summary>
	public static string ExecutableFolder = Common.GetFolderFromFileName(Assembly.GetExecutingAssembly().Location);

	/// <summary>
	/// Stays 0 unless the settings file names one of two accepted texts, which set 32 or 64.
	/// ConnectFromProfile passes it to DbAccess.Force32Or64Bit, and ResetParseOffsets returns it to
	/// 0.
	/// </summary>
	public static int BitnessMode = 0;

	/// <summary>
	/// Database access class
	/// </summary>
	public static DbGeneric Database = null;

	/// <summary>
	/// Restores the default date parsing offsets.
	/// </summary>
	public static void ResetParseOffsets()
	{
		// ReadConfigFile calls this before parsing, so a settings file without a date pattern does
		// not inherit offsets from a file loaded earlier.
		YearStart = 6;
		MonthStart = 3;
		DayStart = 0;
		HourStart = 11;
		MinuteStart = 14;
		SecondStart = 17;
		YearLength = 4;
		MonthLength = 2;
		DayLength = 2;
		HourLength = 2;
		MinuteLength = 2;
		SecondLength = 2;
		UseDelimitedDates = false;

		// BitnessMode is reset together with the offsets, so it too returns to 0 on each settings
		// reload until a line sets it again.
		BitnessMode = 0;
	}

	/// <summary>
	/// Connect database.
	/// </summary>
	/// <param name="desktop">Instance of Desktop</param>
	/// <param name="showDialogs">Show error messages in a dialog or write them to the log</param>
	/// <returns>True when connected</returns>
	public static bool ConnectFromProfile(Desktop desktop, bool showDialogs)
	{
		// Database is cleared first, so a failed attempt never leaves an earlier connection in
		// place. The profile text is handed to JsConnection.Deserialize.
		bool connected = false;
		Database = null;
		string profile = desktop.GetProfileStr(EmbeddedStringLoader.GetString(942348197), String.Empty);
		if (!String.IsNullOrWhiteSpace(profile)) {
			DbGeneric.JsConnection connection = DbGeneric.JsConnection.Deserialize(profile);
			// A missing database type becomes empty. It then matches neither known type and
			// reaches the final branch, which throws.
			string databaseType = connection.DatabaseType ?? String.Empty;
			// Type names are compared under the current culture, ignoring case, kana type and
			// width.
			if (String.Compare(databaseType, EmbeddedStringLoader.GetString(942348109), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				DbSqlServer sqlServer = new DbSqlServer(connection.Server, connection.WindowsAuthentication, connection.User, connection.UnencryptedPassword(), connection.Database);
				if (sqlServer.CanConnectToDatabase() == true) {
					// The connection is accepted only when its schema is one of those returned by
					// SchemaWithWMTables, compared ignoring case.
					IEnumerable<string> schemas = sqlServer.SchemaWithWMTables();
					if (schemas.Contains<string>(connection.Schema, StringComparer.OrdinalIgnoreCase)) {
						sqlServer.Schema = connection.Schema;
						// Database is assigned before PerformWmUpdates runs, so the failure branch
						// can read its ExceptionMessage and close it.
						Database = sqlServer;
						if (sqlServer.PerformWmUpdates() == true) {
							connected = true;
						} else {
							// On update failure the connection is closed and cleared, and false is
							// returned at once, which skips the logging below. This message is
							// shown as a dialog whatever showDialogs says.
							ShowMessage(String.Format(EmbeddedStringLoader.GetString(942348125), Database.ExceptionMessage), MessageBoxButtons.OK, MessageBoxIcon.Hand);
							connected = false;
							Database.CloseConnection();
							Database = null;
							return false;
						}
					} else {
						// A schema without the expected tables leaves connected false, so the
						// common step below sets Database to null.
						ShowMessage(String.Format(EmbeddedStringLoader.GetString(942348154), connection.Schema, connection.Database, connection.Server), MessageBoxButtons.OK, MessageBoxIcon.Warning);
					}
				} else {
					// showDialogs chooses between a warning box and a timed log line for the
					// connection error.
					if (showDialogs) {
						ShowMessage(sqlServer.ExceptionMessage, MessageBoxButtons.OK, MessageBoxIcon.Warning);
					} else {
						WriteLogLine(sqlServer.ExceptionMessage, true);
					}
				}
			} else if (String.Compare(databaseType, EmbeddedStringLoader.GetString(942352577), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
				DbAccess access = new DbAccess(connection.Database);
				// The bitness read from the settings file is applied before the first connection
				// test.
				access.Force32Or64Bit = BitnessMode;
				if (access.CanConnectToDatabase() == true) {
					Database = access;
					connected = true;
					try {
						// A database file over 1,600,000,000 bytes only triggers an information
						// message; the connection still counts as made. Any error while reading
						// the file size is ignored.
						FileInfo databaseFile = new FileInfo(Database.DatabaseName);
						if (databaseFile.Length > 1600000000) {
							ShowMessage(EmbeddedStringLoader.GetString(942352598), MessageBoxButtons.OK, MessageBoxIcon.Information);
						}
					} catch {}
				} else {
					if (showDialogs) {
						ShowMessage(access.ExceptionMessage, MessageBoxButtons.OK, MessageBoxIcon.Warning);
					} else {
						WriteLogLine(access.ExceptionMessage, true);
					}
				}
			} else {
				// An unknown type throws rather than returning false, so callers receive an
				// exception whose message names the type.
				throw new Exception(String.Format(EmbeddedStringLoader.GetString(942352546), connection.DatabaseType));
			}

			if (connected) {
				// After success the description is logged, the application data folders are passed
				// to DbGeneric's static fields, and the connection is closed. Later queries still
				// go through Database.
				WriteLogLine(EmbeddedStringLoader.GetString(942352458) + Database.Description, true);
				DbGeneric.AppDataLocalFolder = LocalFolder;
				DbGeneric.AppDataRoamingFolder = RoamingFolder;
				Database.CloseConnection();
			} else {
				Database = null;
			}
		} else {
			// With no saved profile, Database stays null and false is returned, with the message
			// shown or logged according to showDialogs.
			if (showDialogs) {
				ShowMessage(NoProfileMessage, MessageBoxButtons.OK, MessageBoxIcon.Warning);
			} else {
				WriteLogLine(NoProfileMessage, true);
			}
		}

		return connected;
	}

	/// <summary>
	/// Connects unless a connection already exists.
	/// </summary>
	public static bool EnsureConnected(Desktop desktop, bool showDialogs)
	{
		// Any non-null Database counts as connected without testing the link. The profile is
		// reread only when Database is null.
		if (Database != null) {
			return true;
		}

		return ConnectFromProfile(desktop, showDialogs);
	}

	/// <summary>
	/// Creates the session log file.
	/// </summary>
	public static void OpenLogFile()
	{
		// Create directory
		try {
			// CreateDirectory does nothing when the folder already exists. A failure shows the
			// reason and returns with LogWriter unchanged.
			Directory.CreateDirectory(RoamingFolder);
		} catch (Exception ex) {
			ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning);
			return;
		}

		// Create File
		try {
			// Open日時を挿入
			LogFilePath = RoamingFolder + EmbeddedStringLoader.GetString(942359051) + String.Format(EmbeddedStringLoader.GetString(942352492), DateTime.Now.ToString(EmbeddedStringLoader.GetString(942352511)));

			// StreamWriterオブジェクトの作成
			LogWriter = File.CreateText(LogFilePath);
		} catch {
			// A failed first attempt is retried once after a 1.5 second pause, with the path
			// rebuilt from the time at that moment. A second failure is shown in a warning and
			// LogWriter is left as it was.
			try {
				Thread.Sleep(1500);

				// Open日時を挿入
				LogFilePath = RoamingFolder + EmbeddedStringLoader.GetString(942359051) + String.Format(EmbeddedStringLoader.GetString(942352492), DateTime.Now.ToString(EmbeddedStringLoader.GetString(942352511)));

				// StreamWriterオブジェクトの作成
				LogWriter = File.CreateText(LogFilePath);
			} catch (Exception ex) {
				ShowMessage(String.Format(EmbeddedStringLoader.GetString(942352405), ex.Message), MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		// Header lines are written only when a writer now exists: the release numbers from the
		// static fields together with the assembly version, then the opening time.
		if (LogWriter != null) {
			string version = String.Format(EmbeddedStringLoader.GetString(942352845), Assembly.GetExecutingAssembly().GetName().Version.Major, Assembly.GetExecutingAssembly().GetName().Version.Minor, Assembly.GetExecutingAssembly().GetName().Version.Build);
			WriteLogLine(String.Format(EmbeddedStringLoader.GetString(942352863), ReleaseMajor, ReleaseMinor, ReleaseBuild, version), true);

			WriteLogLine(EmbeddedStringLoader.GetString(942352798) + DateTime.Now.ToString(EmbeddedStringLoader.GetString(942363174)), true);
		}
	}

	/// <summary>
	/// Closes the session log file.
	/// </summary>
	public static void CloseLogFile()
	{
		// The closing time is written before Close. Errors from Close are ignored, and LogWriter
		// is set to null so that later WriteLogLine calls do nothing and OpenLogFile can start a
		// new file.
		if (LogWriter != null) {
			WriteLogLine(EmbeddedStringLoader.GetString(942352706) + DateTime.Now.ToString(EmbeddedStringLoader.GetString(942363174)), true);

			try {
				LogWriter.Close();
			} catch {}

			LogWriter = null;
		}
	}

	/// <summary>
	/// Writes a log line, optionally prefixed with the time.
	/// </summary>
	/// <param name="text">Text to write</param>
	/// <param name="withTime">Prefix the current time</param>
	public static void WriteLogLine(string text, bool withTime)
	{
		// Exit immediately if writer instance is nothing
		if (LogWriter != null) {
			// Both forms write the same separator before the text; withTime only places the
			// formatted current time ahead of it.
			if (withTime) {
				string prefix = DateTime.Now.ToString(EmbeddedStringLoader.GetString(942346171)) + EmbeddedStringLoader.GetString(942362956);
				LogWriter.WriteLine(prefix + text);
			} else {
				LogWriter.WriteLine(EmbeddedStringLoader.GetString(942362956) + text);
			}

			// Errors while flushing are ignored.
			try {
				// Flushing after every line keeps the file up to date even if the process ends
				// without CloseLogFile.
				LogWriter.Flush();
			} catch {}
		}
	}

	/// <summary>
	/// Writes a log line as it is.
	/// </summary>
	public static void WriteLogRaw(string text)
	{
		// There is no null check. With no writer, the NullReferenceException is caught and the
		// line is dropped without notice.
		try {
			LogWriter.WriteLine(text);
			LogWriter.Flush();
		} catch {}
	}

	/// <summary>
	/// Reads the positions of the date parts from a date pattern.
	/// </summary>
	/// <param name="pattern">Date pattern</param>
	public static void ParseDateFormat(string pattern)
	{
		// One special pattern, compared after upper-casing, switches to delimited parsing and
		// leaves every offset as it was.
		if (pattern.ToUpper() == EmbeddedStringLoader.GetString(942352740)) {
			UseDelimitedDates = true;
			return;
		}

		UseDelimitedDates = false;

		// Each of the six blocks below finds the first occurrence of its marker in the pattern,
		// case-sensitively, and counts how many identical markers follow in a row. It then stores
		// that start and run length. A part whose marker is absent keeps its current offsets,
		// which ReadConfigFile has just reset to the defaults.
		int position = 0;
		int patternLength = pattern.Length;

		position = pattern.IndexOf(EmbeddedStringLoader.GetString(942352752), 0);
		if (position != -1) {
			int yearLength;
			// The length starts at 1 for the marker found and grows while the next character
			// repeats it; the end of the pattern also stops it. A run of four markers starting at
			// index 6 gives start 6 and length 4.
			for (yearLength = 1; position + yearLength < patternLength; yearLength++) {
				if (pattern.Substring(position + yearLength, 1) != EmbeddedStringLoader.GetString(942352752)) {
					break;
				}
			}

			YearStart = position;
			YearLength = yearLength;
		}

		position = pattern.IndexOf(EmbeddedStringLoader.GetString(942352760), 0);
		if (position != -1) {
			int monthLength;
			// Same run-length scan as for the year, applied to the month marker. The day, hour,
			// minute and second blocks below repeat it with their own markers.
			for (monthLength = 1; position + monthLength < patternLength; monthLength++) {
				if (pattern.Substring(position + monthLength, 1) != EmbeddedStringLoader.GetString(942352760)) {
					break;
				}
			}

			MonthStart = position;
			MonthLength = monthLength;
		}

		position = pattern.IndexOf(EmbeddedStringLoader.GetString(942352640), 0);
		if (position != -1) {
			int dayLength;
			for (dayLength = 1; position + dayLength < patternLength; dayLength++) {
				if (pattern.Substring(position + dayLength, 1) != EmbeddedStringLoader.GetString(942352640)) {
					break;
				}
			}

			DayStart = position;
			DayLength = dayLength;
		}

		position = pattern.IndexOf(EmbeddedStringLoader.GetString(942352648), 0);
		if (position != -1) {
			int hourLength;
			for (hourLength = 1; position + hourLength < patternLength; hourLength++) {
				if (pattern.Substring(position + hourLength, 1) != EmbeddedStringLoader.GetString(942352648)) {
					break;
				}
			}

			HourStart = position;
			HourLength = hourLength;
		}

		position = pattern.IndexOf(EmbeddedStringLoader.GetString(942346163), 0);
		if (position != -1) {
			int minuteLength;
			for (minuteLength = 1; position + minuteLength < patternLength; minuteLength++) {
				if (pattern.Substring(position + minuteLength, 1) != EmbeddedStringLoader.GetString(942346163)) {
					break;
				}
			}

			MinuteStart = position;
			MinuteLength = minuteLength;
		}

		position = pattern.IndexOf(EmbeddedStringLoader.GetString(942346067), 0);
		if (position != -1) {
			int secondLength;
			for (secondLength = 1; position + secondLength < patternLength; secondLength++) {
				if (pattern.Substring(position + secondLength, 1) != EmbeddedStringLoader.GetString(942346067)) {
					break;
				}
			}

			SecondStart = position;
			SecondLength = secondLength;
		}
	}

	/// <summary>
	/// Return output directory
	/// </summary>
	public static string GetOutputFolder(Desktop desktop)
	{
		// A blank or whitespace profile value falls back to ExecutableFolder.
		string folder = desktop.GetProfileStr(EmbeddedStringLoader.GetString(942368822), String.Empty);
		if (String.IsNullOrWhiteSpace(folder)) {
			folder = ExecutableFolder;
		}
		return folder;
	}

	/// <summary>
	/// Reads the settings file.
	/// </summary>
	/// <param name="path">Settings file</param>
	/// <returns>False if the file does not exist</returns>
	public static bool ReadConfigFile(string path)
	{
		// Exit if file not found
		if (!File.Exists(path)) {
			return false;
		}

		// Offsets are reset before reading, so only the tags in this file shape later date
		// parsing.
		ResetParseOffsets();

		string value;
		string upperValue;
		string layout;
		// Each line is matched by two expressions, one capturing the tag and one the value, read
		// through named groups.
		StreamReader reader = File.OpenText(path);
		string line = String.Empty;
		string tag;
		Regex tagPattern = new Regex(EmbeddedStringLoader.GetString(942352656));
		Regex valuePattern = new Regex(EmbeddedStringLoader.GetString(942352694));
		// The do-while reads until ReadLine returns null. A null or empty line is skipped with
		// continue, which in a do-while jumps to the condition, so the final null line ends the
		// loop.
		do {
			line = reader.ReadLine();
			if (String.IsNullOrEmpty(line)) {
				continue; // next line
			}
			// Lines that begin with one fixed prefix are skipped without being parsed.
			if (line.StartsWith(EmbeddedStringLoader.GetString(942360100))) {
				continue; // continue to next line
			}

			// A line that does not match gives an unsuccessful group whose text is empty, so tag
			// and value become empty strings rather than null.
			tag = tagPattern.Match(line).Groups[EmbeddedStringLoader.GetString(942353117)].ToString().Trim().ToUpper();
			value = valuePattern.Match(line).Groups[EmbeddedStringLoader.GetString(942343714)].ToString().Trim();
			// If parameter is enclosed,
			if (value.StartsWith(EmbeddedStringLoader.GetString(942353123))) {
				value = value.Substring(1, value.Length - 2);
			}
			// The upper-cased copy is used for the flag and layout comparisons. DefaultSheetName,
			// ChartScale, the numeric tags and the date pattern use the value in its original
			// case.
			upperValue = value.ToUpper();

			string key = tag ?? String.Empty;
			// Tags are compared ignoring case, kana type and width. A line whose tag matches none
			// of the branches is ignored.
			if (String.Compare(key, EmbeddedStringLoader.GetString(942353131), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				// The two comparisons are joined with the non-short-circuit |, so both always run;
				// either match turns the flag on.
				if (String.Compare(upperValue, EmbeddedStringLoader.GetString(942353151), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0 | String.Compare(upperValue, EmbeddedStringLoader.GetString(942362485), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
					UseDateLabels = true;
				} else {
					UseDateLabels = false;
				}
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942353024), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				if (String.Compare(upperValue, EmbeddedStringLoader.GetString(942353151), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0 | String.Compare(upperValue, EmbeddedStringLoader.GetString(942362485), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
					UseTimeLabels = true;
				} else {
					UseTimeLabels = false;
				}
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942353045), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				DefaultSheetName = value;
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942353062), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				try {
					ChartScale = Convert.ToDouble(value);
				} catch {}
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942352964), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				//- Date pattern
				ParseDateFormat(value);
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942352977), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				// A matching layout is stored as the loader's canonical text, not as spelled in
				// the file. An unknown layout keeps the current one and shows a warning for each
				// such line.
				layout = upperValue ?? String.Empty;
				if (String.Compare(layout, EmbeddedStringLoader.GetString(942353008), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
					ChartLayout = EmbeddedStringLoader.GetString(942353008);
				} else if (String.Compare(layout, EmbeddedStringLoader.GetString(942348255), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
					ChartLayout = EmbeddedStringLoader.GetString(942348255);
				} else if (String.Compare(layout, EmbeddedStringLoader.GetString(942353019), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
					ChartLayout = EmbeddedStringLoader.GetString(942353019);
				} else if (String.Compare(layout, EmbeddedStringLoader.GetString(942352910), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
					ChartLayout = EmbeddedStringLoader.GetString(942352910);
				} else {
					ShowMessage(EmbeddedStringLoader.GetString(942352915), MessageBoxButtons.OK, MessageBoxIcon.Warning);
				}
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942353355), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				// These two Excel flags accept a different pair of texts from the label flags
				// above; only one of the texts is shared between the pairs.
				if (String.Compare(upperValue, EmbeddedStringLoader.GetString(942358550), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0 | String.Compare(upperValue, EmbeddedStringLoader.GetString(942362485), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
					ExcelOptions.OutputStationNames = true;
				} else {
					ExcelOptions.OutputStationNames = false;
				}
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942353379), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				if (String.Compare(upperValue, EmbeddedStringLoader.GetString(942358550), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0 | String.Compare(upperValue, EmbeddedStringLoader.GetString(942362485), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
					ExcelOptions.RotateStationIds = true;
				} else {
					ExcelOptions.RotateStationIds = false;
				}
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942353287), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				int colour1;
				// TryParse leaves the colour unchanged when the value is not an integer. The same
				// holds for the other colour indexes below.
				if (Int32.TryParse(value, out colour1)) {
					ExcelOptions.ChartColourIndex1 = colour1;
				}
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942353311), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				int colour2;
				if (Int32.TryParse(value, out colour2)) {
					ExcelOptions.ChartColourIndex2 = colour2;
				}
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942353335), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				int colour3;
				if (Int32.TryParse(value, out colour3)) {
					ExcelOptions.ChartColourIndex3 = colour3;
				}
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942353231), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				int colourHigher;
				if (Int32.TryParse(value, out colourHigher)) {
					ExcelOptions.ChartColourIndexHigher = colourHigher;
				}
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942353260), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				int colourHeading;
				if (Int32.TryParse(value, out colourHeading)) {
					ExcelOptions.ChartColourIndexHeading = colourHeading;
				}
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942353154), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				double chartWidth;
				// Chart width and height are parsed under the current culture and keep their
				// previous values on failure.
				if (Double.TryParse(value, out chartWidth)) {
					ExcelOptions.ChartWidth = chartWidth;
				}
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942353176), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				double chartHeight;
				if (Double.TryParse(value, out chartHeight)) {
					ExcelOptions.ChartHeight = chartHeight;
				}
			} else if (String.Compare(key, EmbeddedStringLoader.GetString(942353207), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				//- Use 32/64 bit office
				if (String.Compare(value, EmbeddedStringLoader.GetString(942353610), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
					// Any other value leaves BitnessMode at the value set by ResetParseOffsets or
					// by an earlier line of this file.
					BitnessMode = 32;
				} else if (String.Compare(value, EmbeddedStringLoader.GetString(942353619), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
					BitnessMode = 64;
				}
			}
		} while (line != null);

		// After the read, ConfigFilePath is remembered so that TryGetConfigValue and
		// HasConfigValue can reread the same file on demand, and the folder is logged.
		reader.Close();

		// Remember the settings file
		ConfigFilePath = path;

		// Event logging
		WriteLogLine(EmbeddedStringLoader.GetString(942353636) + Common.GetFolderFromFileName(path), true);

		return true;
	}

	/// <summary>
	/// Returns the value of a tag in the settings file.
	/// </summary>
	/// <param name="tag">Tag</param>
	/// <param name="value">Value of the tag</param>
	/// <returns>True if the tag was found</returns>
	public static bool TryGetConfigValue(string tag, out string value)
	{
		// value is empty on every path that returns false, including when no settings file has
		// been loaded.
		value = String.Empty;

		// Exit if no settings file is loaded
		if (String.IsNullOrEmpty(ConfigFilePath)) {
			return false;
		}

		// Open settings file, then retrieve matched tag
		StreamReader reader = File.OpenText(ConfigFilePath);
		string line = String.Empty;
		string lineValue;
		bool found = false;
		Regex tagPattern = new Regex(EmbeddedStringLoader.GetString(942352656));
		Regex valuePattern = new Regex(EmbeddedStringLoader.GetString(942352694));
		// Lines are matched as in ReadConfigFile, but here the value is upper-cased before the
		// enclosing characters are stripped, so callers always receive upper-case text.
		do {
			line = reader.ReadLine();
			if (String.IsNullOrEmpty(line)) {
				continue; // next loop
			}
			if (line.StartsWith(EmbeddedStringLoader.GetString(942360100))) {
				continue; // continue to next loop
			}

			string lineTag = tagPattern.Match(line).Groups[EmbeddedStringLoader.GetString(942353117)].ToString().Trim().ToUpper();
			lineValue = valuePattern.Match(line).Groups[EmbeddedStringLoader.GetString(942343714)].ToString().Trim().ToUpper();
			// If parameter is enclosed,
			if (lineValue.StartsWith(EmbeddedStringLoader.GetString(942353123))) {
				lineValue = lineValue.Substring(1, lineValue.Length - 2);
			}
			// Tags are compared by plain upper-case equality, without the culture options
			// ReadConfigFile uses. The first matching line wins.
			if (lineTag == tag.ToUpper()) {
				value = lineValue;
				found = true;
				// break leaves the loop before the final null line, and the reader is closed after
				// the loop.
				break;
			}
		} while (line != null);
		reader.Close();

		return found;
	}

	/// <summary>
	/// Returns whether the settings file holds a tag, with the given value if one is given
	/// </summary>
	/// <param name="tag">Tag</param>
	/// <param name="value">Value the tag must have, or empty</param>
	public static bool HasConfigValue(string tag, string value)
	{
		// With an empty value, any line carrying the tag is enough. Otherwise the line's value
		// must also match, ignoring case.
		bool found = false;

		// Exit if no settings file is loaded
		if (String.IsNullOrEmpty(ConfigFilePath)) {
			return false;
		}

		// Open settings file, then retrieve matched tag
		StreamReader reader = File.OpenText(ConfigFilePath);
		string line = String.Empty;
		Regex tagPattern = new Regex(EmbeddedStringLoader.GetString(942352656));
		// The value is captured with a different expression from the other two readers, and no
		// enclosing characters are stripped before comparing.
		Regex valuePattern = new Regex(EmbeddedStringLoader.GetString(942353410));
		do {
			line = reader.ReadLine();
			if (String.IsNullOrEmpty(line)) {
				continue; // next loop
			}
			if (line.StartsWith(EmbeddedStringLoader.GetString(942360100))) {
				continue; // continue to next loop
			}

			string lineTag = tagPattern.Match(line).Groups[EmbeddedStringLoader.GetString(942353117)].ToString().Trim().ToUpper();
			string lineValue = valuePattern.Match(line).Groups[EmbeddedStringLoader.GetString(942343714)].ToString().Trim().ToUpper();
			if (lineTag == tag.ToUpper()) {
				if (String.IsNullOrEmpty(value)) {
					return true;
				} else if (value.ToUpper() == lineValue.ToUpper()) {
					return true;
				}
			}
		} while (line != null);
		reader.Close();

		// Reaching the end of the file without a match returns false.
		return found;
	}

	/// <summary>
	/// Converts a delimited date into display form.
	/// </summary>
	public static string FormatAccessDate(string text)
	{
		// The text must begin and end with the same delimiter. Its inside is split on '/' into
		// month, day and year.
		if (text.StartsWith(EmbeddedStringLoader.GetString(942363307)) & text.EndsWith(EmbeddedStringLoader.GetString(942363307))) {
			int length = text.Length;
			string[] parts = text.Substring(1, length - 2).Split(new char[]{'/'});
			// A month outside 1 to 12 keeps this default name and also shows an error, but the
			// result is still built with it.
			string monthName = EmbeddedStringLoader.GetString(942353442);
			// For an inside text of 3/7/2021, month 3 selects the third name and the result joins
			// 7, that name and 2021. Convert.ToInt32 throws on a non-numeric month or day, and
			// fewer than three parts throw on the missing index.
			int number = Convert.ToInt32(parts[0]);
			switch (number) {
			case 1:
				monthName = EmbeddedStringLoader.GetString(942353451);
				break;
			case 2:
				monthName = EmbeddedStringLoader.GetString(942353467);
				break;
			case 3:
				monthName = EmbeddedStringLoader.GetString(942353876);
				break;
			case 4:
				monthName = EmbeddedStringLoader.GetString(942353882);
				break;
			case 5:
				monthName = EmbeddedStringLoader.GetString(942353896);
				break;
			case 6:
				monthName = EmbeddedStringLoader.GetString(942353916);
				break;
			case 7:
				monthName = EmbeddedStringLoader.GetString(942353793);
				break;
			case 8:
				monthName = EmbeddedStringLoader.GetString(942353814);
				break;
			case 9:
				monthName = EmbeddedStringLoader.GetString(942353829);
				break;
			case 10:
				monthName = EmbeddedStringLoader.GetString(942353847);
				break;
			case 11:
				monthName = EmbeddedStringLoader.GetString(942353735);
				break;
			case 12:
				monthName = EmbeddedStringLoader.GetString(942353744);
				break;
			default:
				ShowMessage(EmbeddedStringLoader.GetString(942353761), MessageBoxButtons.OK, MessageBoxIcon.Hand);
				break;
			}

			number = Convert.ToInt32(parts[1]);

			return number.ToString() + monthName + parts[2];
		}

		// Abort if parameter is not delimited
		ShowMessage(String.Format(EmbeddedStringLoader.GetString(942353683), text), MessageBoxButtons.OK, MessageBoxIcon.Hand);
		// Input without the delimiters shows an error naming the text and yields an empty string.
		return String.Empty;
	}

	/// <summary>
	/// Builds an identifier from the current time and a random number.
	/// </summary>
	public static string CreateUniqueId()
	{
		// The id is two formatted readings of the current time followed by a non-negative random
		// int. Two calls give the same id only if both time texts and the random number coincide.
		long randomValue = RandomSource.Next();

		return DateTime.Now.ToString(EmbeddedStringLoader.GetString(942353712)) + DateTime.Now.ToString(EmbeddedStringLoader.GetString(942354119)) + randomValue.ToString();
	}

	/// <summary>
	/// Quotes the non-blank items of a delimited list and joins them again.
	/// </summary>
	public static string QuoteAndJoinNonBlank(string text)
	{
		// StringSplitOptions.None keeps empty pieces, which the loop below then skips along with
		// whitespace-only ones.
		string[] items = text.Split(new string[]{EmbeddedStringLoader.GetString(942363500)}, StringSplitOptions.None);
		int upperBound = items.GetUpperBound(0);
		StringBuilder builder = new StringBuilder();

		// added counts the items written so far, so the delimiter goes only between items. For
		// pieces a, blank and b, the result is the wrapped a, the delimiter, then the wrapped b.
		int added = 0; // add count
		for (int index = 0, last = upperBound; index <= last; index++) {
			if (!String.IsNullOrWhiteSpace(items[index])) {
				added++;
				if (added > 1) {
					builder.Append(EmbeddedStringLoader.GetString(942363500));
				}
				builder.Append(EmbeddedStringLoader.GetString(942360100) + items[index] + EmbeddedStringLoader.GetString(942360100));
			}
		}
		// When every piece is blank, String.Empty is returned.
		if (added > 0) {
			return builder.ToString();
		}

		return String.Empty;
	}

	/// <summary>
	/// Quotes the items of a delimited list except the excluded one and joins them again.
	/// </summary>
	public static string JoinExcludingValue(string text, string excluded)
	{
		string[] items = text.Split(new string[]{EmbeddedStringLoader.GetString(942363500)}, StringSplitOptions.None);
		int upperBound = items.GetUpperBound(0);
		StringBuilder builder = new StringBuilder();

		int added = 0; // add count
		for (int index = 0, last = upperBound; index <= last; index++) {
			// Unlike QuoteAndJoinNonBlank, only fully empty pieces are dropped; whitespace-only
			// pieces stay. Any piece equal to excluded, ignoring case, is left out.
			if (!String.IsNullOrEmpty(items[index]) && items[index].ToUpper() != excluded.ToUpper()) {
				added++;
				if (added > 1) {
					builder.Append(EmbeddedStringLoader.GetString(942363500));
				}
				builder.Append(EmbeddedStringLoader.GetString(942360100) + items[index] + EmbeddedStringLoader.GetString(942360100));
			}
		}
		if (added > 0) {
			return builder.ToString();
		}

		return String.Empty;
	}

	/// <summary>
	/// Copies the texts of the checked items into a list.
	/// </summary>
	public static void LoadCheckedItems(ArrayList items, ListView listView)
	{
		// The list is cleared first, so it ends up holding exactly the checked item texts, in the
		// ListView's checked order.
		items.Clear();
		foreach (ListViewItem item in listView.CheckedItems) {
			items.Add(item.Text);
		}
	}

	/// <summary>
	/// Joins the non-empty items of a list.
	/// </summary>
	public static string JoinArrayList(ArrayList items)
	{
		string result = null;
		result = String.Empty;

		StringBuilder builder = new StringBuilder();
		int added = 0;
		// foreach casts each element to string, so a non-string element throws
		// InvalidCastException. Null and empty items are skipped, and the rest are joined with the
		// delimiter without quoting.
		foreach (string item in items) {
			if (!String.IsNullOrEmpty(item)) {
				added++;
				if (added > 1) {
					builder.Append(EmbeddedStringLoader.GetString(942363500));
				}
				builder.Append(item);
			}
		}
		if (added > 0) {
			result = builder.ToString();
		}

		return result;
	}

	/// <summary>
	/// Fills a list view from a table
	/// </summary>
	/// <param name="listView">Target list view</param>
	/// <param name="table">Original data</param>
	/// <param name="firstColumn">First column index</param>
	/// <param name="lastColumn">Last column index, or negative for the last column of the table</param>
	public static void FillListView(ListView listView, DataTable table, int firstColumn, int lastColumn)
	{
		// Clear contents ...
		listView.Items.Clear();

		// Only table columns whose index is below the view's column count get their name stored in
		// a header Tag. BuildTableFromList later reads the first of these tags as its column name.
		int viewColumnCount = listView.Columns.Count;

		int column;
		int subColumn;
		int endColumn;
		int viewColumn;

		// upper limit of index with listview
		endColumn = lastColumn;
		// A negative lastColumn means up to the table's last column. With a null table the view is
		// only cleared.
		if (endColumn < 0 && table != null) {
			endColumn = table.Columns.Count - 1;
		}

		if (table != null) {
			// store the column names
			viewColumn = 0;
			for (column = firstColumn; column <= endColumn; column++) {
				if (column < viewColumnCount) {
					listView.Columns[viewColumn].Tag = table.Columns[column].ColumnName;
					viewColumn++;
				}
			}

			// Add listview row
			ListViewItem item;
			string cellText;
			foreach (DataRow row in table.Rows) {
				item = new ListViewItem();
				// The first chosen column becomes the item text. Each later column becomes a
				// subitem, with DBNull turned into an empty string.
				item.Text = row[firstColumn].ToString();
				for (subColumn = firstColumn + 1; subColumn <= endColumn; subColumn++) {
					cellText = String.Empty;
					if (row[subColumn] != DBNull.Value) {
						cellText = row[subColumn].ToString();
					}
					item.SubItems.Add(cellText);
				}
				listView.Items.Add(item);
			}
		}
	}

	/// <summary>
	/// Fills a combo box with the first column of a table
	/// </summary>
	/// <param name="comboBox">Target combo box</param>
	/// <param name="table">Original data</param>
	public static void FillComboBox(ComboBox comboBox, DataTable table)
	{
		comboBox.Items.Clear();

		if (table != null) {
			foreach (DataRow row in table.Rows) {
				// Only the first column is used, and blank or whitespace values are skipped.
				// DBNull gives an empty text and so is skipped too.
				string text = row[0].ToString();
				if (!String.IsNullOrWhiteSpace(text)) {
					comboBox.Items.Add(text);
				}
			}
		}
	}

	/// <summary>
	/// Splits a delimited text into a list
	/// </summary>
	/// <param name="text">Original data</param>
	/// <param name="items">Destination list</param>
	public static void SplitIntoList(string text, ArrayList items)
	{
		// create list of strings separated by the specified delimiter
		string[] parts = text.Split(new string[]{EmbeddedStringLoader.GetString(942363500)}, StringSplitOptions.None);
		int upperBound = parts.GetUpperBound(0);

		// Every piece is kept, empty ones included, so a text with n delimiters always yields n +
		// 1 items. A text without the delimiter yields one item, the text itself.
		items.Clear();

		for (int index = 0, last = upperBound; index <= last; index++) {
			items.Add(parts[index]);
		}
	}

	/// <summary>
	/// Checks the list items named in a delimited text
	/// </summary>
	/// <param name="listView">List which is checked</param>
	/// <param name="text">Original data</param>
	public static void CheckItemsMatching(ListView listView, string text)
	{
		ArrayList names = new ArrayList();

		SplitIntoList(text, names);

		// Items are only ever checked, never unchecked. Every list item whose text matches a name
		// ignoring case is checked, duplicates included.
		foreach (string name in names) {
			string upperName = name.ToUpper();
			foreach (ListViewItem item in listView.Items) {
				if (upperName == item.Text.ToUpper()) {
					item.Checked = true;
				}
			}
		}
	}

	/// <summary>
	/// Gets the values of one column from the database
	/// </summary>
	public static List<string> GetColumnValues(Select query, string firstParameter, string secondParameter, bool toUpper, int column)
	{
		List<string> values = new List<string>();
		DataTable table;
		// The pattern of null parameters picks the GetData overload. Both null runs the query
		// bare, only the second null passes one parameter, and otherwise both are passed, even
		// when only the first is null.
		if (firstParameter == null && secondParameter == null) {
			table = Database.GetData(query);
		} else if (secondParameter == null) {
			table = Database.GetData(query, firstParameter);
		} else {
			table = Database.GetData(query, firstParameter, secondParameter);
		}
		if (table != null) {
			foreach (DataRow row in table.Rows) {
				string value = row[column].ToString();
				// Blank values are skipped. With toUpper set, the kept values are upper-cased
				// under the current culture.
				if (!String.IsNullOrWhiteSpace(value)) {
					if (toUpper) {
						value = value.ToUpper();
					}
					values.Add(value);
				}
			}
		}
		return values;
	}

	/// <summary>
	/// Runs the query with the id as its single text parameter and returns the chosen column as
	/// ints, skipping DBNull. A non-numeric value throws from Convert.ToInt32.
	/// </summary>
	public static List<int> GetIntColumnForId(Select query, int id, int column)
	{
		List<int> values = new List<int>();
		DataTable table = Database.GetData(query, id.ToString());
		if (table != null) {
			for (int row = 0, lastRow = table.Rows.Count - 1; row <= lastRow; row++) {
				if (table.Rows[row][column] != DBNull.Value) {
					values.Add(Convert.ToInt32(table.Rows[row][column]));
				}
			}
		}
		return values;
	}

	/// <summary>
	/// Same as GetIntColumnForId but runs the query without parameters and always reads the first
	/// column.
	/// </summary>
	public static List<int> GetFirstIntColumn(Select query)
	{
		List<int> values = new List<int>();
		DataTable table = Database.GetData(query);
		if (table != null) {
			for (int row = 0, lastRow = table.Rows.Count - 1; row <= lastRow; row++) {
				if (table.Rows[row][0] != DBNull.Value) {
					values.Add(Convert.ToInt32(table.Rows[row][0]));
				}
			}
		}
		return values;
	}

	public static CutCollection LoadCutCollection()
	{
		CutCollection collection = new CutCollection();
		DataTable table = Database.GetData(Select.ClippedTileExtents);
		for (int row = 0, lastRow = table.Rows.Count - 1; row <= lastRow; row++) {
			int id = -1;
			string text = String.Empty;
			if (table.Rows[row][0] != DBNull.Value) {
				id = Convert.ToInt32(table.Rows[row][0]);
			}
			if (table.Rows[row][1] != DBNull.Value) {
				text = Convert.ToString(table.Rows[row][1]);
			}
			// A row is added only with both a non-null id and a non-empty text. Since -1 marks a
			// missing id, a stored id of -1 is dropped as well.
			if (id != -1 & !String.IsNullOrEmpty(text)) {
				collection.Add(id, text);
			}
		}

		return collection;
	}

	public static bool ComboContainsText(ComboBox comboBox, string text)
	{
		bool found = false;

		// Exit if parameter is empty
		found = false;
		// Empty text returns false at once. Otherwise each item is cast to string and compared
		// ignoring case, kana type and width, stopping at the first match.
		if (String.IsNullOrEmpty(text)) {
			return found;
		}

		foreach (string item in comboBox.Items) {
			if (String.Compare(item ?? String.Empty, text ?? String.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				found = true;
				return found;
			}
		}

		return found;
	}

	public static bool ListContainsIgnoreCase(ArrayList items, string text)
	{
		bool found = false;

		found = false;
		// An empty list returns false before text is touched, so a null text throws only when the
		// list has items. Both sides are upper-cased before the case-insensitive comparison.
		if (items.Count == 0) {
			return found;
		}

		string upperText = text.ToUpper();
		foreach (string item in items) {
			if (String.Compare(upperText ?? String.Empty, item.ToUpper() ?? String.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				return true;
			}
		}

		return found;
	}

	public static bool ListContainsLong(List<long> values, long value)
	{
		if (values.Count == 0) {
			return false;
		}

		// Each item is converted to double and compared with the value, which is also widened to
		// double. For magnitudes above 2^53, two different longs that round to the same double
		// count as equal.
		foreach (long item in values) {
			if (value == Convert.ToDouble(item)) {
				return true;
			}
		}
		return false;
	}

	/// <summary>
	/// Matches a text against a wildcard pattern.
	/// </summary>
	public static bool MatchesPattern(string text, string pattern)
	{
		// Twelve replacements in a fixed order turn the pattern into a regular expression. Each
		// one works on the output of those before it, so reordering them can change the
		// expression.
		string expression = pattern;
		expression = expression.Replace(EmbeddedStringLoader.GetString(942359051), EmbeddedStringLoader.GetString(942359059));
		expression = expression.Replace(EmbeddedStringLoader.GetString(942359076), EmbeddedStringLoader.GetString(942359084));
		expression = expression.Replace(EmbeddedStringLoader.GetString(942359093), EmbeddedStringLoader.GetString(942359101));
		expression = expression.Replace(EmbeddedStringLoader.GetString(942359494), EmbeddedStringLoader.GetString(942359502));
		expression = expression.Replace(EmbeddedStringLoader.GetString(942359537), EmbeddedStringLoader.GetString(942359545));
		expression = expression.Replace(EmbeddedStringLoader.GetString(942359443), EmbeddedStringLoader.GetString(942359451));
		expression = expression.Replace(EmbeddedStringLoader.GetString(942359426), EmbeddedStringLoader.GetString(942359434));
		expression = expression.Replace(EmbeddedStringLoader.GetString(942359374), EmbeddedStringLoader.GetString(942354132));
		expression = expression.Replace(EmbeddedStringLoader.GetString(942359468), EmbeddedStringLoader.GetString(942359476));
		expression = expression.Replace(EmbeddedStringLoader.GetString(942359485), EmbeddedStringLoader.GetString(942354141));
		expression = expression.Replace(EmbeddedStringLoader.GetString(942359511), EmbeddedStringLoader.GetString(942359519));
		expression = expression.Replace(EmbeddedStringLoader.GetString(942359520), EmbeddedStringLoader.GetString(942359528));

		// The expression is wrapped at both ends with the same text and matched ignoring case.
		// Regex throws ArgumentException if the converted text is not a valid expression.
		Regex regex = new Regex(EmbeddedStringLoader.GetString(942359434) + expression + EmbeddedStringLoader.GetString(942359434), RegexOptions.IgnoreCase);
		return regex.IsMatch(text);
	}

	public static bool IsNumericText(string text)
	{
		// Returns whether the text matches one fixed expression. A null text throws
		// ArgumentNullException from Regex.IsMatch.
		return Regex.IsMatch(text, EmbeddedStringLoader.GetString(942354150));
	}

	/// <summary>
	/// Converts a date and time text into an OLE automation date.
	/// </summary>
	/// <param name="text">Date and time text</param>
	public static double ParseDateTimeText(string text)
	{
		MatchCollection matches;
		int year = 0;
		int month = 0;
		int day = 0;
		int hour = 0;
		int minute = 0;
		int second = 0;

		// In delimited mode, successive matches are read as day, month, year, hour, minute and
		// second, and missing trailing parts stay 0. Matches 31, 12 and 2020 give midnight of 31
		// December 2020.
		if (UseDelimitedDates) {
			// Retrieve the parts as numbers in order
			matches = Regex.Matches(text, EmbeddedStringLoader.GetString(942354154));
			// No match at all throws with a fixed message. With only one or two matches, the month
			// or year stays 0 and the DateTime constructor throws instead.
			if (matches.Count == 0) {
				// Abort if unable to convert correctly
				throw new Exception(EmbeddedStringLoader.GetString(942354172));
			}
			if (matches.Count >= 1) {
				day = Convert.ToInt32(matches[0].Value);
			}
			if (matches.Count >= 2) {
				month = Convert.ToInt32(matches[1].Value);
			}
			if (matches.Count >= 3) {
				year = Convert.ToInt32(matches[2].Value);
			}
			if (matches.Count >= 4) {
				hour = Convert.ToInt32(matches[3].Value);
			}
			if (matches.Count >= 5) {
				minute = Convert.ToInt32(matches[4].Value);
			}
			if (matches.Count >= 6) {
				second = Convert.ToInt32(matches[5].Value);
			}
		} else {
			// string conversion by char count
			int length = text.Length;
			// In fixed mode, year, month and day must be present. Hour, minute and second are read
			// only when the text length reaches their start offsets. With the defaults, a
			// 10-character date gives midnight, and 31/12/2020 23:59:58 becomes the OLE date 44196
			// plus 86398/86400, about 44196.99998.
			year = Convert.ToInt32(text.Substring(YearStart, YearLength));
			month = Convert.ToInt32(text.Substring(MonthStart, MonthLength));
			day = Convert.ToInt32(text.Substring(DayStart, DayLength));
			if (length >= HourStart) {
				hour = Convert.ToInt32(text.Substring(HourStart, HourLength));
			}
			if (length >= MinuteStart) {
				minute = Convert.ToInt32(text.Substring(MinuteStart, MinuteLength));
			}
			if (length >= SecondStart) {
				second = Convert.ToInt32(text.Substring(SecondStart, SecondLength));
			}
		}

		// Return real number
		return new DateTime(year, month, day, hour, minute, second).ToOADate();
	}

	/// <summary>
	/// Converts a date and time text with fixed positions into an OLE automation date.
	/// </summary>
	public static double ParseCompactDateTime(string text)
	{
		int year = 0;
		int month = 0;
		int day = 0;
		int hour = 0;
		int minute = 0;
		int second = 0;
		// The offsets here are fixed and ignore the configurable ones: day at 1, month at 4,
		// four-digit year at 7, then hour at 12, minute at 15 and second at 18. So x31/12/2020
		// 23:59:58, with one leading character, gives 31 December 2020 23:59:58.
		int length = text.Length;

		// Retrieve time by digit
		year = Convert.ToInt32(text.Substring(7, 4));
		month = Convert.ToInt32(text.Substring(4, 2));
		day = Convert.ToInt32(text.Substring(1, 2));

		if (length >= 13) {
			hour = Convert.ToInt32(text.Substring(12, 2));
		}
		if (length >= 16) {
			minute = Convert.ToInt32(text.Substring(15, 2));
		}
		if (length >= 19) {
			second = Convert.ToInt32(text.Substring(18, 2));
		}

		return new DateTime(year, month, day, hour, minute, second).ToOADate();
	}

	/// <summary>
	/// Return real number of the date part
	/// </summary>
	public static double ParseDateOnly(string text)
	{
		int year = 0;
		int month = 0;
		int day = 0;

		// Only date parts are read. In delimited mode, fewer than three matches leave zeros that
		// make the DateTime constructor throw.
		if (UseDelimitedDates) {
			MatchCollection matches = Regex.Matches(text, EmbeddedStringLoader.GetString(942354154));
			if (matches.Count >= 1) {
				day = Convert.ToInt32(matches[0].Value);
			}
			if (matches.Count >= 2) {
				month = Convert.ToInt32(matches[1].Value);
			}
			if (matches.Count >= 3) {
				year = Convert.ToInt32(matches[2].Value);
			}
		} else {
			// string conversion by char count
			year = Convert.ToInt32(text.Substring(YearStart, YearLength));
			month = Convert.ToInt32(text.Substring(MonthStart, MonthLength));
			day = Convert.ToInt32(text.Substring(DayStart, DayLength));
		}

		// real number
		return new DateTime(year, month, day).ToOADate();
	}

	/// <summary>
	/// Return real number of the time part as a fraction of a day
	/// </summary>
	public static double ParseTimeOnly(string text)
	{
		// The result is a fraction of one day: hours over 24, plus minutes over 1,440, plus
		// seconds over 86,400. For 12:30:00 that is 0.5 + 0.0208333 = 0.5208333.
		int hour = 0;
		int minute = 0;
		int second = 0;

		if (UseDelimitedDates) {
			MatchCollection matches = Regex.Matches(text, EmbeddedStringLoader.GetString(942354154));
			// In delimited mode the time comes from the fourth to sixth matches, after day, month
			// and year. A text with fewer than four numbers therefore yields 0.
			if (matches.Count >= 4) {
				hour = Convert.ToInt32(matches[3].Value);
			}
			if (matches.Count >= 5) {
				minute = Convert.ToInt32(matches[4].Value);
			}
			if (matches.Count >= 6) {
				second = Convert.ToInt32(matches[5].Value);
			}
		} else {
			// string conversion by char count
			hour = Convert.ToInt32(text.Substring(HourStart, HourLength));
			minute = Convert.ToInt32(text.Substring(MinuteStart, MinuteLength));
			// Seconds are read only when the text is longer than SecondStart; otherwise they stay
			// 0.
			if (text.Length > SecondStart) {
				second = Convert.ToInt32(text.Substring(SecondStart, SecondLength));
			}
		}

		// Return real number
		return hour / 24d + minute / 1440d + second / 86400d;
	}

	/// <summary>
	/// Converts a date and time text into the standard display format
	/// </summary>
	public static string FormatDateTimeParts(string text)
	{
		MatchCollection matches;
		int year = 0;
		int month = 0;
		int day = 0;
		int hour = 0;
		int minute = 0;
		int second = 0;

		if (UseDelimitedDates) {
			// Retrieve the parts as numbers in order
			matches = Regex.Matches(text, EmbeddedStringLoader.GetString(942354154));
			if (matches.Count >= 1) {
				day = Convert.ToInt32(matches[0].Value);
			}
			if (matches.Count >= 2) {
				month = Convert.ToInt32(matches[1].Value);
			}
			if (matches.Count >= 3) {
				year = Convert.ToInt32(matches[2].Value);
			}
			if (matches.Count >= 4) {
				hour = Convert.ToInt32(matches[3].Value);
			}
			if (matches.Count >= 5) {
				minute = Convert.ToInt32(matches[4].Value);
			}
			if (matches.Count >= 6) {
				second = Convert.ToInt32(matches[5].Value);
			}
		} else {
			// string conversion by character count
			year = Convert.ToInt32(text.Substring(YearStart, YearLength));
			month = Convert.ToInt32(text.Substring(MonthStart, MonthLength));
			day = Convert.ToInt32(text.Substring(DayStart, DayLength));
			hour = Convert.ToInt32(text.Substring(HourStart, HourLength));
			minute = Convert.ToInt32(text.Substring(MinuteStart, MinuteLength));
			// Unlike ParseDateTimeText, seconds here depend on a fixed length above 16 rather than
			// on SecondStart, and hour and minute are always read.
			if (text.Length > 16) {
				second = Convert.ToInt32(text.Substring(SecondStart, SecondLength));
			}
		}

		// The parts go into one composite format in the order day, month, year, hour, minute,
		// second, so its placeholders 0 to 5 refer to them in that order.
		StringBuilder builder = new StringBuilder();
		builder.AppendFormat(EmbeddedStringLoader.GetString(942354069), day, month, year, hour, minute, second);

		return builder.ToString();
	}

	public static string ConcatenateFirstColumn(Select query)
	{
		string result = String.Empty;
		// The builder starts with a fixed prefix, and each first-column value is appended followed
		// by '|', so the result ends with '|'. DBNull adds nothing before its separator. With no
		// rows the prefix is discarded and an empty string is returned.
		StringBuilder builder = new StringBuilder(EmbeddedStringLoader.GetString(942359426));
		DataTable table = Database.GetData(query);
		for (int row = 0, lastRow = table.Rows.Count - 1; row <= lastRow; row++) {
			builder.Append(table.Rows[row][0]);
			builder.Append('|');
		}
		if (table.Rows.Count > 0) {
			result = builder.ToString();
		}
		return result;
	}

	public static void PopulateTableCombo(Desktop desktop, ComboBox comboBox, string initialTable)
	{
		comboBox.Items.Clear();
		// Sorted is set before items are added, so the list stays in alphabetical order and the
		// indexes found later refer to the sorted list.
		comboBox.Sorted = true;
		foreach (string tableName in Database.IaaTableList()) {
			comboBox.Items.Add(tableName);
		}
		// The text is set to a fixed prompt. It is replaced only when initialTable matches an item
		// below.
		comboBox.Text = EmbeddedStringLoader.GetString(942353991);

		if (ExportMode == ExportKind.Save | ExportMode == ExportKind.SaveAs) // for Save, for SaveAs
		 {
			// In Save and SaveAs modes, table names saved in the profile as a tab-separated list
			// are added if absent. Items.Contains compares case-sensitively here, unlike the
			// initial match below.
			string savedTables = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942370275), String.Empty);

			if (!String.IsNullOrEmpty(savedTables)) {
				foreach (string tableName in savedTables.Split(new char[]{'\t'})) {
					if (!comboBox.Items.Contains(tableName)) {
						comboBox.Items.Add(tableName);
					}
				}
			}
		}

		// Fix Initial value
		if (!String.IsNullOrWhiteSpace(initialTable)) {
			int selectedIndex = -1;
			int lastIndex;
			int index;
			// The loop picks the first item equal to initialTable ignoring case. No match leaves
			// the prompt text and the selection as they were.
			for (index = 0, lastIndex = comboBox.Items.Count - 1; index <= lastIndex; index++) {
				if (String.Compare(comboBox.Items[index].ToString().ToUpper() ?? String.Empty, initialTable.ToUpper() ?? String.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
					selectedIndex = index;
					break;
				}
			}
			if (selectedIndex != -1) {
				comboBox.SelectedIndex = selectedIndex;
			}
		}
	}

	public static void HideHelperSheets(Excel.Workbook workbook)
	{
		// Delete unnecessary sheets
		try {
			// Deletes three sheets by name. The first missing sheet raises an exception that ends
			// the attempt, so later names are not tried.
			workbook.Worksheets[EmbeddedStringLoader.GetString(942354016)].Delete();
			workbook.Worksheets[EmbeddedStringLoader.GetString(942354037)].Delete();
			workbook.Worksheets[EmbeddedStringLoader.GetString(942354042)].Delete();
		} catch (Exception) {}
	}

	/// <summary>
	/// Writes the filter conditions to a worksheet and to a text.
	/// </summary>
	/// <returns>Last row written</returns>
	public static int WriteFilterSummary(Desktop desktop, Excel.Worksheet worksheet, int startRow, ref string summary, DateTime selectedDate)
	{
		// Reads the current filter settings through WmFilter and writes each one twice in step.
		// Label and value go into columns 1 and 2 of successive worksheet rows, and the same
		// content is appended to one running text. A null worksheet produces only the text.
		WmFilter filter = new WmFilter(desktop);
		StringBuilder builder = new StringBuilder();

		// row starts at startRow for the heading and rises by one for each of the ten condition
		// lines, so the returned last row is always startRow + 10.
		int row = startRow;

		//--- Filter conditions
		if (worksheet != null) {
			worksheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942353935);
		}
		builder.Append(EmbeddedStringLoader.GetString(942353949));

		row++;
		//--- Date filter
		if (worksheet != null) {
			worksheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942353965);
		}
		builder.Append(EmbeddedStringLoader.GetString(942353983));

		// selectedDate is compared as text against a fixed value. On a match the filter's own date
		// range is reported; otherwise the single selected date is written, with a note in column
		// 3.
		if (String.Compare(selectedDate.ToString(), EmbeddedStringLoader.GetString(942354378), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			// With neither bound set, a fixed text is used. The on-or-after bound is followed by
			// the before bound when that is also set, and a lone before bound is written alone.
			// Bounds go through FormatAccessDate, which shows an error for a bound that is not
			// delimited.
			if (!filter.ApplyDateOnAFter & !filter.ApplyDateBefore) {
				if (worksheet != null) {
					worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942354412);
				}
				builder.Append(EmbeddedStringLoader.GetString(942354312));
			} else if (filter.ApplyDateOnAFter) {
				if (filter.ApplyDateBefore) {
					if (worksheet != null) {
						worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942354357) + FormatAccessDate(filter.DateOnAfter) + EmbeddedStringLoader.GetString(942354243) + FormatAccessDate(filter.DateBefore);
					}
					builder.Append(EmbeddedStringLoader.GetString(942354357) + FormatAccessDate(filter.DateOnAfter) + EmbeddedStringLoader.GetString(942354243) + FormatAccessDate(filter.DateBefore) + EmbeddedStringLoader.GetString(942359076));
				} else {
					if (worksheet != null) {
						worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942354357) + FormatAccessDate(filter.DateOnAfter);
					}
					builder.Append(EmbeddedStringLoader.GetString(942354357) + FormatAccessDate(filter.DateOnAfter) + EmbeddedStringLoader.GetString(942359076));
				}
			} else if (filter.ApplyDateBefore) {
				if (worksheet != null) {
					worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942354270) + FormatAccessDate(filter.DateBefore);
				}
				builder.Append(EmbeddedStringLoader.GetString(942354270) + FormatAccessDate(filter.DateBefore) + EmbeddedStringLoader.GetString(942359076));
			}
		} else {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = selectedDate.ToString(EmbeddedStringLoader.GetString(942354283));
				worksheet.Cells[row, 3] = EmbeddedStringLoader.GetString(942354291);
			}
			builder.Append(EmbeddedStringLoader.GetString(942354192) + selectedDate.ToString(EmbeddedStringLoader.GetString(942354283)) + EmbeddedStringLoader.GetString(942354291));
		}

		//--- Spatial filter
		row++;
		if (worksheet != null) {
			worksheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942354213);
		}
		builder.Append(EmbeddedStringLoader.GetString(942354227));

		// This and each condition below follow one shape: the filter's own text when that filter
		// is applied, and a fixed text when it is not.
		if (filter.ApplySpatialFilter) {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942350539);
			}
			builder.Append(EmbeddedStringLoader.GetString(942350562));
		} else {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942350586);
			}
			builder.Append(EmbeddedStringLoader.GetString(942350509));
		}

		//--- Actual incident type
		row++;
		if (worksheet != null) {
			worksheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942350417);
		}
		builder.Append(EmbeddedStringLoader.GetString(942350453));

		if (filter.ApplyIncidentActual) {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = filter.IncidentActualFilter;
			}
			builder.Append(filter.IncidentActualFilter + EmbeddedStringLoader.GetString(942359076));
		} else {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942350347);
			}
			builder.Append(EmbeddedStringLoader.GetString(942350391));
		}

		//--- Original incident type
		row++;
		if (worksheet != null) {
			worksheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942350812);
		}
		builder.Append(EmbeddedStringLoader.GetString(942350834));

		if (filter.ApplyIncidentOriginal) {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = filter.IncidentOriginalFilter;
			}
			builder.Append(filter.IncidentOriginalFilter + EmbeddedStringLoader.GetString(942359076));
		} else {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942350347);
			}
			builder.Append(EmbeddedStringLoader.GetString(942350391));
		}

		//--- Vehicle type
		row++;
		if (worksheet != null) {
			worksheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942350738);
		}
		builder.Append(EmbeddedStringLoader.GetString(942350760));

		if (filter.ApplyVehicleType) {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = filter.VehicleTypeFilter;
			}
			builder.Append(filter.VehicleTypeFilter + EmbeddedStringLoader.GetString(942359076));
		} else {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942350347);
			}
			builder.Append(EmbeddedStringLoader.GetString(942350391));
		}

		//--- Owning station
		row++;
		if (worksheet != null) {
			worksheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942350656);
		}
		builder.Append(EmbeddedStringLoader.GetString(942350672));

		if (filter.ApplyStationOwning) {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = filter.StationOwningFilter;
			}
			builder.Append(filter.StationOwningFilter + EmbeddedStringLoader.GetString(942359076));
		} else {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942350690);
			}
			builder.Append(EmbeddedStringLoader.GetString(942350601));
		}

		//--- Life risk
		row++;
		if (worksheet != null) {
			worksheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942350641);
		}
		builder.Append(EmbeddedStringLoader.GetString(942351042));

		if (filter.ApplyLifeRiskFilter) {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = filter.LifeRiskFilter;
			}
			builder.Append(filter.LifeRiskFilter + EmbeddedStringLoader.GetString(942359076));
		} else {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942351069);
			}
			builder.Append(EmbeddedStringLoader.GetString(942350982));
		}

		//--- Months
		row++;
		if (worksheet != null) {
			worksheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942351016);
		}
		builder.Append(EmbeddedStringLoader.GetString(942351037));

		if (filter.ApplyMonth) {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = filter.MonthsAsText;
			}
			builder.Append(filter.MonthsAsText + EmbeddedStringLoader.GetString(942359076));
		} else {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942350924);
			}
			builder.Append(EmbeddedStringLoader.GetString(942350953));
		}

		//--- Days of week
		row++;
		if (worksheet != null) {
			worksheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942350871);
		}
		builder.Append(EmbeddedStringLoader.GetString(942350874));

		if (filter.ApplyDayOfWeek) {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = filter.DaysOfWeekAsText;
			}
			builder.Append(filter.DaysOfWeekAsText + EmbeddedStringLoader.GetString(942359076));
		} else {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942350895);
			}
			builder.Append(EmbeddedStringLoader.GetString(942351306));
		}

		//--- Hours of day
		row++;
		if (worksheet != null) {
			worksheet.Cells[row, 1] = EmbeddedStringLoader.GetString(942351350);
		}
		builder.Append(EmbeddedStringLoader.GetString(942351354));

		if (filter.ApplyHourOfDay) {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = filter.HourInDayText(false);
			}
			builder.Append(filter.HourInDayText(false) + EmbeddedStringLoader.GetString(942359076));
		} else {
			if (worksheet != null) {
				worksheet.Cells[row, 2] = EmbeddedStringLoader.GetString(942351240);
			}
			builder.Append(EmbeddedStringLoader.GetString(942351284));
		}

		// summary is overwritten only when the caller passed a non-null string, so passing null
		// asks for the cells alone.
		if (summary != null) {
			summary = builder.ToString();
		}

		return row;
	}


	/// <summary>
	/// Loads the response rules of a table
	/// </summary>
	/// <param name="rules">List to fill</param>
	/// <param name="tableName">Table name</param>
	/// <returns>False if the rules are not valid</returns>
	public static bool LoadResponseRules(List<ResponseRule> rules, string tableName)
	{
		DataTable table;
		bool succeeded = true;
		// The list is cleared first, so after an early return it is empty or holds only the rules
		// read so far.
		rules.Clear();
		table = null;

		string tableKey = tableName ?? String.Empty;
		// Only two table names are known, each matched ignoring case and read with its own query.
		// Any other name shows an error and returns false.
		if (String.Compare(tableKey, EmbeddedStringLoader.GetString(942372177), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			// Appliance position
			table = Database.GetData(Select.DrtTrad);
		} else if (String.Compare(tableKey, EmbeddedStringLoader.GetString(942372162), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			// Control centre
			table = Database.GetData(Select.ControlCentreTrad);
		} else {
			// Abort since the table is not known
			ShowMessage(EmbeddedStringLoader.GetString(942351185) + tableName, MessageBoxButtons.OK, MessageBoxIcon.Hand);
			return false;
		}

		// Errors while reading rows are caught and shown, but succeeded stays true, so the caller
		// receives true together with the rules read up to the failing row.
		try {
			for (int row = 0, lastRow = table.Rows.Count - 1; row <= lastRow; row++) {
				string category = null;

				// The category column depends on the table. For the second table the response
				// category comes from another column, while for the first it equals the category.
				if (String.Compare(tableName, EmbeddedStringLoader.GetString(942372177), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
					category = Convert.ToString(table.Rows[row][EmbeddedStringLoader.GetString(942351219)]);
				} else if (String.Compare(tableName, EmbeddedStringLoader.GetString(942372162), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
					category = Convert.ToString(table.Rows[row][EmbeddedStringLoader.GetString(942363026)]);
				}

				// Position and weight must be numeric and not null; a DBNull in either throws into
				// the catch below.
				int position = Convert.ToInt32(table.Rows[row][EmbeddedStringLoader.GetString(942351106)]);
				double weight = Convert.ToDouble(table.Rows[row][EmbeddedStringLoader.GetString(942351143)]);

				string relative = null;
				if (table.Rows[row][EmbeddedStringLoader.GetString(942351154)] != DBNull.Value) {
					relative = Convert.ToString(table.Rows[row][EmbeddedStringLoader.GetString(942351154)]);
				}

				string responseCategory = category;
				if (String.Compare(tableName, EmbeddedStringLoader.GetString(942372162), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
					responseCategory = Convert.ToString(table.Rows[row][EmbeddedStringLoader.GetString(942363190)]);
				}

				ResponseRule rule = new ResponseRule(category, position, weight, relative, responseCategory);

				// Abort if the first position is relative
				if (rule.IsRelative & rule.Position == 1) {
					succeeded = false;
					ShowMessage(String.Format(EmbeddedStringLoader.GetString(942351555), rule.ResponseCategory), MessageBoxButtons.OK, MessageBoxIcon.Warning);
					break;
				}

				// A relative rule refers to the preceding absolute position of the same category
				if (rule.IsRelative) {
					// Earlier rules are scanned in list order, and each absolute rule of the same
					// category with a lower position overwrites PrecedingPosition, so the last
					// qualifying one wins. Absolute rules at 1 and 2 followed by a relative rule
					// at 3 give 2. With no such rule it keeps its default of 1.
					foreach (ResponseRule previous in rules) {
						if (String.Compare(previous.Category ?? String.Empty, rule.Category ?? String.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0 & previous.Position < rule.Position & !previous.IsRelative) {
							rule.PrecedingPosition = previous.Position;
						}
					}
				}
				// Append
				rules.Add(rule);
			}
		} catch (Exception ex) {
			ShowMessage(String.Format(EmbeddedStringLoader.GetString(942351608), ex.Message), MessageBoxButtons.OK, MessageBoxIcon.Hand);
		}
		return succeeded;
	}

	/// <summary>
	/// Return the response rule for a category and position
	/// </summary>
	public static bool FindResponseRule(List<ResponseRule> rules, string category, int position, ref ResponseRule rule)
	{
		bool found = false;

		rule = null;
		if (!String.IsNullOrWhiteSpace(category)) {
			foreach (ResponseRule candidate in rules) {
				// Takes the first rule in list order whose category matches after upper-casing and
				// whose position is at or above the requested one. With rules at 1, 2 and 4, a
				// request for 3 returns the rule at 4.
				if (candidate.Category.ToUpper() == category.ToUpper() && candidate.Position >= position) {
					// If that first candidate is relative and position 1 was requested, the search
					// stops with no result.
					if (candidate.IsRelative & position == 1) {
						break;
					} else {
						rule = candidate;
						found = true;
						break;
					}
				}
			}
		}

		// rule is never left null. When nothing matched, a default ResponseRule with position 0
		// and an empty category comes back with false.
		if (rule == null) {
			rule = new ResponseRule();
		}

		return found;
	}

	/// <summary>
	/// Return the response target for a category and position
	/// </summary>
	public static bool FindResponseTarget(List<ResponseRule> rules, string category, int position, ref DbGeneric.ResponseTarget target)
	{
		bool found = false;

		target = null;
		if (!String.IsNullOrWhiteSpace(category)) {
			foreach (ResponseRule candidate in rules) {
				if (candidate.Category.ToUpper() == category.ToUpper() && candidate.Position >= position) {
					if (candidate.IsRelative & position == 1) {
						break;
					} else {
						// Selection is the same as in FindResponseRule, but the rule is copied
						// into a new ResponseTarget, with Weight becoming Target and
						// PrecedingPosition becoming PrecedingAbsolutePosition.
						DbGeneric.ResponseTarget match = new DbGeneric.ResponseTarget();
						match.Category = candidate.Category;
						match.Position = candidate.Position;
						match.Target = candidate.Weight;
						match.IsRelative = candidate.IsRelative;
						match.PrecedingAbsolutePosition = candidate.PrecedingPosition;
						match.ResponseCategory = candidate.ResponseCategory;

						target = match;
						found = true;
						break;
					}
				}
			}
		}

		// Initialize
		if (target == null) {
			// A new empty target is returned when nothing matched, so callers can read it without
			// a null check and rely on the false result.
			target = new DbGeneric.ResponseTarget();
		}

		return found;
	}

	/// <summary>
	/// Convert a column number into column letters
	/// </summary>
	public static string ToColumnLetters(int column)
	{
		// only two letters are supported
		if (column < 1 | column > 702) {
			// Outside 1 to 702 an error is shown and an empty string returned; 702 is the last
			// column that two letters can name.
			ShowMessage(EmbeddedStringLoader.GetString(942351520) + column.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Hand);
			return string.Empty;
		}

		// first counts completed blocks of 26 and second is the remainder in 1 to 26, each added
		// to 64 to reach 'A' to 'Z'. 28 gives first 1 and second 2, so AB. 26 gives first 0 and
		// second 26, so Z. 702 gives ZZ.
		int first = (int)Math.Floor((column - 1) / 26d);
		int second = column - first * 26;
		string firstLetter = string.Empty;
		if (first > 0) {
			firstLetter = Convert.ToString((char)(first + 64));
		}

		string secondLetter = Convert.ToString((char)(second + 64));

		return firstLetter + secondLetter;
	}

	/// <summary>
	/// Writes the filter conditions to the log.
	/// </summary>
	public static void WriteFilterToLog(Desktop desktop)
	{
		// Writes the same filter conditions as WriteFilterSummary, one line each for label and
		// value, straight to LogWriter without a time prefix. It always reports the filter's own
		// date bounds, and it needs an open log because LogWriter is used without a null check.
		WmFilter filter = new WmFilter(desktop);

		LogWriter.WriteLine(EmbeddedStringLoader.GetString(942353935));
		LogWriter.WriteLine(EmbeddedStringLoader.GetString(942353965));
		if (!filter.ApplyDateOnAFter & !filter.ApplyDateBefore) {
			LogWriter.WriteLine(EmbeddedStringLoader.GetString(942354412));
		}

		if (filter.ApplyDateOnAFter) {
			if (filter.ApplyDateBefore) {
				LogWriter.WriteLine(EmbeddedStringLoader.GetString(942354357) + FormatAccessDate(filter.DateOnAfter) + EmbeddedStringLoader.GetString(942354243) + FormatAccessDate(filter.DateBefore));
			} else {
				LogWriter.WriteLine(EmbeddedStringLoader.GetString(942354357) + FormatAccessDate(filter.DateOnAfter));
			}
		} else if (filter.ApplyDateBefore) {
			LogWriter.WriteLine(EmbeddedStringLoader.GetString(942354270) + FormatAccessDate(filter.DateBefore));
		}

		LogWriter.WriteLine(EmbeddedStringLoader.GetString(942354213));
		if (filter.ApplySpatialFilter) {
			LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350539));
		} else {
			LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350586));
		}

		LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350417));
		if (filter.ApplyIncidentActual) {
			LogWriter.WriteLine(filter.IncidentActualFilter);
		} else {
			LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350347));
		}

		LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350812));
		if (filter.ApplyIncidentOriginal) {
			LogWriter.WriteLine(filter.IncidentOriginalFilter);
		} else {
			LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350347));
		}

		LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350738));
		if (filter.ApplyVehicleType) {
			LogWriter.WriteLine(filter.VehicleTypeFilter);
		} else {
			LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350347));
		}

		LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350656));
		if (filter.ApplyStationOwning) {
			LogWriter.WriteLine(filter.StationOwningFilter);
		} else {
			LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350690));
		}

		LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350641));
		if (filter.ApplyLifeRiskFilter) {
			LogWriter.WriteLine(filter.LifeRiskFilter);
		} else {
			LogWriter.WriteLine(EmbeddedStringLoader.GetString(942351069));
		}

		LogWriter.WriteLine(EmbeddedStringLoader.GetString(942351016));
		if (filter.ApplyMonth) {
			LogWriter.WriteLine(filter.MonthsAsText);
		} else {
			LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350924));
		}

		LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350871));
		if (filter.ApplyDayOfWeek) {
			LogWriter.WriteLine(filter.DaysOfWeekAsText);
		} else {
			LogWriter.WriteLine(EmbeddedStringLoader.GetString(942350895));
		}

		LogWriter.WriteLine(EmbeddedStringLoader.GetString(942351350));
		if (filter.ApplyHourOfDay) {
			LogWriter.WriteLine(filter.HourInDayText(false));
		} else {
			LogWriter.WriteLine(EmbeddedStringLoader.GetString(942351240));
		}

		// A single flush at the end writes out all the lines together.
		LogWriter.Flush();
	}

	/// <summary>
	/// Euclidean distance
	/// </summary>
	/// <param name="startX">X start point</param>
	/// <param name="startY">Y start point</param>
	/// <param name="endX">X end point</param>
	/// <param name="endY">Y end point</param>
	public static double Distance2D(double startX, double startY, double endX, double endY)
	{
		// Plain Euclidean distance; from (0, 0) to (3, 4) it gives 5.
		double deltaX = startX - endX;
		double deltaY = startY - endY;
		return Math.Sqrt(deltaX * deltaX + deltaY * deltaY);
	}

	/// <summary>
	/// Distance divided by a speed factor
	/// </summary>
	/// <param name="startX">X start point</param>
	/// <param name="startY">Y start point</param>
	/// <param name="endX">X end point</param>
	/// <param name="endY">Y end point</param>
	/// <param name="factor">Speed factor</param>
	public static double DistanceScaled(double startX, double startY, double endX, double endY, double factor)
	{
		// Dividing by factor over the constant is the same as multiplying by the constant and
		// dividing by factor. A factor equal to the constant returns the plain distance, and a
		// zero factor divides by zero, giving infinity for a non-zero distance.
		return Distance2D(startX, startY, endX, endY) / (factor / 0.0372833);
	}

	public static string WrapInDelimiters(string text)
	{
		// Surrounds the text with two fixed strings, one before it and one after it.
		return EmbeddedStringLoader.GetString(942351448) + text + EmbeddedStringLoader.GetString(942351467);
	}

	public static void SetupOverlayFormula(Desktop desktop, int overlay, string overlayName)
	{
		// Runs in a fixed order. The internal overlay is created at overlay + 1 and a list is
		// built from the source overlay. The integer at slot 4 is then set to overlay + 1 before
		// the list items are copied. The list is cleared, and only then is the source overlay
		// removed.
		DesktopBridge.CreateInternalOverlay(desktop, overlayName, (short)(overlay + 1));
		DesktopBridge.CreateListFromOverlay(desktop, overlay, EmbeddedStringLoader.GetString(942351475));
		DesktopBridge.SafeSetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942351373), overlay + 1);
		DesktopBridge.CopyListItems(desktop, EmbeddedStringLoader.GetString(942351475));
		DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942351475));
		DesktopBridge.RemoveOverlayIfValid(desktop, overlay);
	}

	public static int CreateTempOverlay(Desktop desktop, int overlay)
	{
		// The new index is read from the desktop before creation. The new overlay takes the source
		// overlay's name plus a fixed suffix and receives a copy of its items. The source overlay
		// is kept, and the new index is returned.
		int newOverlay = DesktopBridge.SafeGetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942372033));

		string overlayName = DesktopBridge.SafeGetString(desktop, 5, overlay, EmbeddedStringLoader.GetString(942351397));
		DesktopBridge.CreateInternalOverlay(desktop, overlayName + EmbeddedStringLoader.GetString(942351402), newOverlay);

		DesktopBridge.CreateListFromOverlay(desktop, overlay, EmbeddedStringLoader.GetString(942351475));
		DesktopBridge.SafeSetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942351373), newOverlay);
		DesktopBridge.CopyListItems(desktop, EmbeddedStringLoader.GetString(942351475));
		DesktopBridge.ClearList(desktop, EmbeddedStringLoader.GetString(942351475));
		return newOverlay;
	}

	public static void ClearListFormulas(Desktop desktop, int overlay, DbGeneric database)
	{
		// Runs only for one database type. The overlay schema is checked for two named columns. If
		// either is present and scanning the overlay into a list finds items, a list formula is
		// set on each present column and the list is then emptied.
		if (database.DatabaseType == EmbeddedStringLoader.GetString(942352577)) {
			bool hasFirstColumn = false;
			bool hasSecondColumn = false;

			DesktopBridge.GetOverlaySchema(desktop, overlay, EmbeddedStringLoader.GetString(942372503));
			DesktopBridge.LoadSchema(desktop, EmbeddedStringLoader.GetString(942372503));
			DesktopBridge.SafeGetInt(desktop, 11, 0, EmbeddedStringLoader.GetString(942372512));
			// The column count is read again from the desktop at every loop test.
			for (int column = 0; column < desktop.GetInt(11, 0, EmbeddedStringLoader.GetString(942372512)); column++) {
				if (desktop.GetStr(12, column, EmbeddedStringLoader.GetString(942351416)) == EmbeddedStringLoader.GetString(942351816)) {
					hasFirstColumn = true;
				}
				if (desktop.GetStr(12, column, EmbeddedStringLoader.GetString(942351416)) == EmbeddedStringLoader.GetString(942351844)) {
					hasSecondColumn = true;
				}
			}
			if (hasFirstColumn | hasSecondColumn) {
				if (desktop.ScanOverlay(EmbeddedStringLoader.GetString(942351856), overlay, String.Empty, String.Empty) > 0) {
					if (hasFirstColumn) {
						desktop.SetListFormula(EmbeddedStringLoader.GetString(942351856), EmbeddedStringLoader.GetString(942351816), EmbeddedStringLoader.GetString(942351748));
					}
					if (hasSecondColumn) {
						desktop.SetListFormula(EmbeddedStringLoader.GetString(942351856), EmbeddedStringLoader.GetString(942351844), EmbeddedStringLoader.GetString(942351703));
					}
					desktop.EmptyList(EmbeddedStringLoader.GetString(942351856));
				}
			}
		}
	}

	public static bool LoadSingleRecordSettings(string key, ref string text, ref double value, ref bool flag, ref double limit)
	{
		bool found = false;

		DataTable table = Database.GetData(Select.Control, key);
		// Exactly one row must come back. Zero or several rows return false and leave all the ref
		// values as the caller passed them.
		if (table != null && table.Rows.Count == 1) {
			if (table.Rows[0][EmbeddedStringLoader.GetString(942364149)] == DBNull.Value) {
				text = String.Empty;
			} else {
				text = Convert.ToString(table.Rows[0][EmbeddedStringLoader.GetString(942364149)]);
			}

			if (table.Rows[0][EmbeddedStringLoader.GetString(942351650)] == DBNull.Value) {
				value = 0;
			} else {
				value = Convert.ToDouble(table.Rows[0][EmbeddedStringLoader.GetString(942351650)]);
			}

			// A null flag column means true. Otherwise only a stored -1 counts as true, and every
			// other number is false.
			if (table.Rows[0][EmbeddedStringLoader.GetString(942351675)] == DBNull.Value) {
				flag = true;
			} else {
				flag = Convert.ToBoolean((Convert.ToInt32(table.Rows[0][EmbeddedStringLoader.GetString(942351675)])) == -1);
			}

			// A null limit defaults to 30, a null number to 0 and a null text to an empty string.
			if (table.Rows[0][EmbeddedStringLoader.GetString(942352080)] == DBNull.Value) {
				limit = 30;
			} else {
				limit = Convert.ToDouble(table.Rows[0][EmbeddedStringLoader.GetString(942352080)]);
			}

			found = true;
		} else {
			found = false;
		}

		return found;
	}

	public static bool LoadRecordDetails(string key, ref string text, ref bool flag, ref double sectorLength, ref double azimuth, ref double value)
	{
		bool found = false;

		DataTable table = Database.GetData(Select.IasIdentify, key);
		// Works like LoadSingleRecordSettings, but a null flag means false here. Any row count
		// other than one shows an error naming the key and the database's last exception message.
		if (table != null && table.Rows.Count == 1) {
			if (table.Rows[0][EmbeddedStringLoader.GetString(942345407)] == DBNull.Value) {
				text = String.Empty;
			} else {
				text = Convert.ToString(table.Rows[0][EmbeddedStringLoader.GetString(942345407)]);
			}

			if (table.Rows[0][EmbeddedStringLoader.GetString(942345294)] == DBNull.Value) {
				flag = false;
			} else {
				flag = Convert.ToInt32(table.Rows[0][EmbeddedStringLoader.GetString(942345294)]) == -1;
			}

			if (table.Rows[0][EmbeddedStringLoader.GetString(942342951)] == DBNull.Value) {
				sectorLength = 0;
			} else {
				sectorLength = Convert.ToDouble(table.Rows[0][EmbeddedStringLoader.GetString(942342951)]);
			}

			if (table.Rows[0][EmbeddedStringLoader.GetString(942343383)] == DBNull.Value) {
				azimuth = 0;
			} else {
				azimuth = Convert.ToDouble(table.Rows[0][EmbeddedStringLoader.GetString(942343383)]);
			}

			if (table.Rows[0][EmbeddedStringLoader.GetString(942352097)] == DBNull.Value) {
				value = 0;
			} else {
				value = Convert.ToDouble(table.Rows[0][EmbeddedStringLoader.GetString(942352097)]);
			}

			found = true;
		} else {
			ShowMessage(string.Format(EmbeddedStringLoader.GetString(942352004), key, Database.ExceptionMessage), MessageBoxButtons.OK, MessageBoxIcon.Hand);
			found = false;
		}

		return found;
	}

	public static bool GetDefaultDates(int id, ref string text, ref DateTime startDate, ref DateTime endDate)
	{
		// Always returns false after setting text to a fixed value and both dates to the same
		// fixed instant, parsed with the invariant culture.
		text = EmbeddedStringLoader.GetString(942352043);
		startDate = DateTime.ParseExact(EmbeddedStringLoader.GetString(942351940), EmbeddedStringLoader.GetString(942351966), CultureInfo.InvariantCulture);
		endDate = DateTime.ParseExact(EmbeddedStringLoader.GetString(942351940), EmbeddedStringLoader.GetString(942351966), CultureInfo.InvariantCulture);

		return false;
	}

	/// <summary>
	/// Counts the days and the days of each weekday of a workload period.
	/// </summary>
	public static void CountDaysOfWeek(ref int[] dayCounts, string workloadName)
	{
		// Initialize for array
		for (int index = 0; index <= 7; index++) {
			dayCounts[index] = 0;
		}

		DateTime startDate = default(DateTime);
		DateTime endDate = default(DateTime);
		// Slot 0 receives the total number of days and slots 1 to 7 the count of each weekday, so
		// dayCounts needs at least eight elements.
		LoadDateRange(ref startDate, ref endDate, workloadName);

		// Retrieve days
		dayCounts[0] = (int)(endDate - startDate).TotalDays;

		// The total is (end - start).TotalDays truncated, so the end day itself is not counted. A
		// range from one Monday to the next gives 7, with one of each weekday.
		int day;
		int lastDay;
		for (day = 0, lastDay = dayCounts[0] - 1; day <= lastDay; day++) {
			// Sunday~Saturday is 1~7
			int dayOfWeek = (int)startDate.AddDays(day).DayOfWeek + 1;
			// DayOfWeek numbers Sunday as 0, so adding 1 maps Sunday to slot 1 and Saturday to
			// slot 7.
			dayCounts[dayOfWeek]++;
		}
	}

	public static void LoadDateRange(ref DateTime startDate, ref DateTime endDate, string workloadName)
	{
		// Takes the first two columns of the first row as start and end. An empty result throws at
		// the row index.
		DataTable table = Database.GetData(Select.WorkloadDef, workloadName);
		startDate = Convert.ToDateTime(table.Rows[0][0]);
		endDate = Convert.ToDateTime(table.Rows[0][1]);
	}

	/// <summary>
	/// Returns whether two line segments intersect.
	/// </summary>
	public static bool SegmentsIntersect(double x1, double y1, double x2, double y2, double x3, double y3, double x4, double y4)
	{
		double deltaX1 = 0;
		double deltaY1 = 0;
		double deltaX2 = 0;
		double deltaY2 = 0;
		double second = 0;
		double first = 0;

		// With d1 = P2 - P1 and d2 = P4 - P3, the denominator is the cross product of the two
		// directions. When its size is at most 1e-8, the segments are treated as parallel and
		// reported as not intersecting, even if they overlap.
		deltaX1 = x2 - x1;
		deltaY1 = y2 - y1;
		deltaX2 = x4 - x3;
		deltaY2 = y4 - y3;
		if (Math.Abs(deltaX2 * deltaY1 - deltaY2 * deltaX1) <= 0.00000001) {
			return false;
		}

		// first and second locate the crossing point of the two lines along each segment. Both
		// must lie in 0 to 1 inclusive, so touching at an endpoint counts. (0,0)-(2,2) against
		// (0,2)-(2,0) gives a denominator of 8 and both values 0.5.
		first = (deltaX1 * (y3 - y1) + deltaY1 * (x1 - x3)) / (deltaX2 * deltaY1 - deltaY2 * deltaX1);
		second = (deltaX2 * (y1 - y3) + deltaY2 * (x3 - x1)) / (deltaY2 * deltaX1 - deltaX2 * deltaY1);

		return first >= 0 & first <= 1 & second >= 0 & second <= 1;
	}

	/// <summary>
	/// Shows a message in the desktop, falling back to a MessageBox
	/// </summary>
	public static DialogResult ShowMessage(string text, MessageBoxButtons buttons, MessageBoxIcon icon)
	{
		DialogResult result = DialogResult.OK;
		// The dialog type is changed from its default only for OK buttons, chosen by the icon.
		// YesNo and YesNoCancel keep the default type and change only the button set.
		string dialogType = EmbeddedStringLoader.GetString(942351984);
		string button;
		string buttonSet = EmbeddedStringLoader.GetString(942351875);
		if (buttons == MessageBoxButtons.OK) {
			if (icon == MessageBoxIcon.Information) {
				dialogType = EmbeddedStringLoader.GetString(942351896);
			} else if (icon == MessageBoxIcon.Warning) {
				dialogType = EmbeddedStringLoader.GetString(942351926);
			} else if (icon == MessageBoxIcon.Hand) {
				dialogType = EmbeddedStringLoader.GetString(942352320);
			}
		} else if (buttons == MessageBoxButtons.YesNo) {
			buttonSet = EmbeddedStringLoader.GetString(942352336);
		} else if (buttons == MessageBoxButtons.YesNoCancel) {
			buttonSet = EmbeddedStringLoader.GetString(942352373);
		}

		// The text is escaped by two replacements before it is placed, together with the button
		// set, into a fixed format and sent to the desktop's ShowUI.
		string escaped = text.Replace(EmbeddedStringLoader.GetString(942359051), EmbeddedStringLoader.GetString(942359059));
		escaped = escaped.Replace(EmbeddedStringLoader.GetString(942362984), EmbeddedStringLoader.GetString(942352275));

		try {
			// The reply is deserialized as ButtonHost and its Button text upper-cased. Four known
			// texts map to Cancel, No, OK and Yes, and anything else counts as OK.
			button = JsonConvert.DeserializeObject<ButtonHost>(ClassWorkloadModeller.SisDesktop.ShowUI(dialogType, string.Format(EmbeddedStringLoader.GetString(942352292), escaped, buttonSet))).Button.ToUpper();
			if (button == EmbeddedStringLoader.GetString(942352314)) {
				result = DialogResult.Cancel;
			} else if (button == EmbeddedStringLoader.GetString(942352207)) {
				result = DialogResult.No;
			} else if (button == EmbeddedStringLoader.GetString(942364415)) {
				result = DialogResult.OK;
			} else if (button == EmbeddedStringLoader.GetString(942358550)) {
				result = DialogResult.Yes;
			} else {
				result = DialogResult.OK;
			}
		} catch (Exception)
		{
			// Any exception in that exchange falls back to a standard MessageBox. It shows the
			// unescaped text with AppTitle and is owned by a new topmost form.
			return MessageBox.Show(new Form() { TopMost = true }, text, AppTitle, buttons, icon);
		}

		return result;
	}

	public static void SetChartAxisTitles(Excel.Chart chart, string categoryTitle, string valueTitle)
	{
		Excel.Axes categoryAxes;
		// the X-axis represents the categories
		categoryAxes = (Excel.Axes)chart.Axes(Type.Missing, Excel.XlAxisGroup.xlPrimary);
		categoryAxes.Item(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).HasTitle = true;
		categoryAxes.Item(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).AxisTitle.Text = categoryTitle;
		categoryAxes.Item(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).TickLabels.Orientation = Excel.XlTickLabelOrientation.xlTickLabelOrientationUpward;
		categoryAxes.Item(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary).TickLabelSpacing = 1;

		// the Y-axis represents values
		Excel.Axes valueAxes;
		valueAxes = (Excel.Axes)chart.Axes(Type.Missing, Excel.XlAxisGroup.xlPrimary);
		valueAxes.Item(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary).HasTitle = true;
		valueAxes.Item(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary).AxisTitle.Text = valueTitle;
	}

	public static int LookupIdByName(string name)
	{
		// Returns -1 unless the query, run with name as its parameter, yields exactly one row; the
		// id is then that row's first column.
		int id = -1;

		DataTable table = Database.GetData(Select.ClippedTileExtents, name);
		if (table != null && table.Rows.Count == 1) {
			id = Convert.ToInt32(table.Rows[0][0]);
		}

		return id;
	}

	/// <summary>
	/// Counts how often the given characters occur in a text.
	/// </summary>
	public static int CountCharOccurrences(string text, string characters)
	{
		int count = 0;

		// Each character in characters is counted separately over the whole text, so a repeated
		// character counts twice. The text banana with an gives 3 + 2 = 5.
		foreach (char character in characters.ToCharArray()) {
			string source = text;
			int index;
			for (index = 0; index < source.Length; index++) {
				if (source[index] == character) {
					count++;
				}
			}
		}

		return count;
	}

	/// <summary>
	/// Returns the time of a date and time text as a fraction of a day.
	/// </summary>
	public static double ParseTimeFraction(string text)
	{
		// Exit if empty
		if (String.IsNullOrWhiteSpace(text)) {
			return 0;
		}

		// Convert.ToDateTime uses the current culture. Subtracting the floor of the OLE date
		// leaves the time of day, so 18:00 gives 0.75.
		double dateTime = Convert.ToDateTime(text).ToOADate();
		long datePart = (long)Math.Floor(dateTime);

		// Retrieve decimal part
		return dateTime - datePart;
	}

	public static int ParseMonthNumber(string text)
	{
		// Compares the upper-cased text with twelve fixed names in turn and returns the first
		// matching month number, or -1 when none matches. A null text throws at ToUpper.
		string upperText = text.ToUpper() ?? String.Empty;
		if (String.Compare(upperText, EmbeddedStringLoader.GetString(942352208), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
			return 1;
		}
		if (String.Compare(upperText, EmbeddedStringLoader.GetString(942352230), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			return 2;
		}
		if (String.Compare(upperText, EmbeddedStringLoader.GetString(942352245), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			return 3;
		}
		if (String.Compare(upperText, EmbeddedStringLoader.GetString(942352249), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			return 4;
		}
		if (String.Compare(upperText, EmbeddedStringLoader.GetString(942352141), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			return 5;
		}
		if (String.Compare(upperText, EmbeddedStringLoader.GetString(942352151), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			return 6;
		}
		if (String.Compare(upperText, EmbeddedStringLoader.GetString(942352154), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			return 7;
		}
		if (String.Compare(upperText, EmbeddedStringLoader.GetString(942352173), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			return 8;
		}
		if (String.Compare(upperText, EmbeddedStringLoader.GetString(942352178), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			return 9;
		}
		if (String.Compare(upperText, EmbeddedStringLoader.GetString(942356674), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			return 10;
		}
		if (String.Compare(upperText, EmbeddedStringLoader.GetString(942356688), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			return 11;
		}
		if (String.Compare(upperText, EmbeddedStringLoader.GetString(942356711), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
			return 12;
		}

		return -1;
	}

	public static string GetMonthName(int number)
	{
		// Maps 1 to 12 to fixed names; any other number, 0 included, gives an empty string.
		switch (number) {
		case 1:
			return EmbeddedStringLoader.GetString(942342598);
		case 2:
			return EmbeddedStringLoader.GetString(942342612);
		case 3:
			return EmbeddedStringLoader.GetString(942342619);
		case 4:
			return EmbeddedStringLoader.GetString(942342639);
		case 5:
			return EmbeddedStringLoader.GetString(942342643);
		case 6:
			return EmbeddedStringLoader.GetString(942342533);
		case 7:
			return EmbeddedStringLoader.GetString(942342536);
		case 8:
			return EmbeddedStringLoader.GetString(942342547);
		case 9:
			return EmbeddedStringLoader.GetString(942342560);
		case 10:
			return EmbeddedStringLoader.GetString(942342576);
		case 11:
			return EmbeddedStringLoader.GetString(942342470);
		case 12:
			return EmbeddedStringLoader.GetString(942342485);
		default:
			return String.Empty;
		}
	}

	public static bool IsValidPattern(string text)
	{
		// Null, empty and whitespace-only texts are rejected before the fixed expression is tried.
		if (text == null) {
			return false;
		}

		if (String.IsNullOrWhiteSpace(text)) {
			return false;
		}

		return Regex.IsMatch(text, EmbeddedStringLoader.GetString(942345698));
	}

	/// <summary>
	/// Fills a combo box with the incident tables and selects the stored one
	/// </summary>
	public static void FillIncidentTypes(Desktop desktop, ComboBox comboBox)
	{
		string storedName = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942356726), String.Empty);
		DataTable table = Database.GetData(Select.IasTable);
		int selectedIndex = -1;
		// Names come from the second column. The last row matching the profile's stored name,
		// ignoring case, is selected. The combo is not cleared first, so the chosen index matches
		// the row only when the combo started empty and unsorted.
		for (int row = 0, lastRow = table.Rows.Count - 1; row <= lastRow; row++) {
			string name = Convert.ToString(table.Rows[row][1]);

			if (String.Compare(storedName ?? String.Empty, name ?? String.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase| CompareOptions.IgnoreKanaType| CompareOptions.IgnoreWidth) == 0) {
				selectedIndex = row;
			}

			comboBox.Items.Add(name);
		}

		if (selectedIndex != -1) {
			comboBox.SelectedIndex = selectedIndex;
		}
	}

	/// <summary>
	/// Builds a hot spot grid overlay from the items of an overlay.
	/// </summary>
	public static void BuildHotSpotGrid(Desktop desktop, int overlay)
	{
		double cellSize = 0;
		// The grid overlay is named after the source overlay plus a fixed suffix.
		string gridOverlayName = desktop.GetStr(5, overlay, EmbeddedStringLoader.GetString(942351397)) + EmbeddedStringLoader.GetString(942356652);

		// Get overall extent ...
		desktop.CreateClassTreeFilter(EmbeddedStringLoader.GetString(942356670), EmbeddedStringLoader.GetString(942356552));
		// Nothing happens unless the filtered scan finds items. A second, unfiltered scan of the
		// same overlay then supplies the extent, and that list is emptied.
		if (DesktopBridge.ScanOverlay(desktop, EmbeddedStringLoader.GetString(942356571), overlay, EmbeddedStringLoader.GetString(942356670), String.Empty) > 0) {
			desktop.ScanOverlay(EmbeddedStringLoader.GetString(942356587), overlay, String.Empty, String.Empty);
			string extent = desktop.GetListExtent(EmbeddedStringLoader.GetString(942356587));
			desktop.EmptyList(EmbeddedStringLoader.GetString(942356587));

			double minX;
			double minY;
			double minZ;
			double maxX;
			double maxY;
			double maxZ;
			desktop.SplitExtent(out minX, out minY, out minZ, out maxX, out maxY, out maxZ, extent);

			double radius = 0;
			// The larger side is split by 50
			if (maxY - minY > maxX - minX) {
				cellSize = (maxY - minY) / 5000.0;
				radius = (maxY - minY) / 50.0;
			} else {
				cellSize = (maxX - minX) / 5000.0;
				radius = (maxX - minX) / 50.0;
			}

			if (cellSize < 10) {
				cellSize = 10;
			}

			// The new overlay's index is read before it is created, and the overlay is made
			// current so that the grid is built into it.
			int gridOverlay = desktop.GetInt(4, 0, EmbeddedStringLoader.GetString(942372033));

			// Make an internal overlay and make it current
			desktop.CreateInternalOverlay(gridOverlayName, gridOverlay);
			DesktopBridge.SafeSetInt(desktop, 4, 0, EmbeddedStringLoader.GetString(942351373), gridOverlay);

			try {
				// A failure to build the grid only shows a warning; the list is still emptied and
				// theming continues.
				desktop.CreateHotSpotGrid(EmbeddedStringLoader.GetString(942356571), String.Empty, 6, 2, 0, 0, radius, minX, minY, minZ, cellSize, cellSize, 1);
			} catch (Exception ex) {
				ShowMessage(EmbeddedStringLoader.GetString(942356486) + ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}

			desktop.EmptyList(EmbeddedStringLoader.GetString(942356571));

			// Theming runs only when a property of the current item has one fixed value. The band
			// boundaries are then spread evenly from that item's minimum value to its maximum.
			if (String.Compare(desktop.GetStr(0, 0, EmbeddedStringLoader.GetString(942356518)), EmbeddedStringLoader.GetString(942356532), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
				double minValue = desktop.GetFlt(0, 0, EmbeddedStringLoader.GetString(942356543));
				double maxValue = desktop.GetFlt(0, 0, EmbeddedStringLoader.GetString(942356938));
				string themeFile = ExecutableFolder + EmbeddedStringLoader.GetString(942356965);
				if (File.Exists(themeFile)) {
					StreamReader reader = File.OpenText(themeFile);
					string theme = reader.ReadToEnd();
					reader.Close();

					MatchCollection matches = Regex.Matches(theme, EmbeddedStringLoader.GetString(942356986));
					if (matches.Count == 0) {
						ShowMessage(EmbeddedStringLoader.GetString(942356893) + themeFile, MessageBoxButtons.OK, MessageBoxIcon.Warning);
						return;
					}

					// Each match of the expression is one band, except a match that contains one
					// marker text, which is left as it is. The band count drops by one if the
					// theme contains that marker anywhere. Minimum 0, maximum 100 and five
					// matches, one holding the marker, give four bands of width 25 starting at 0,
					// 25, 50 and 75.
					int bandCount = matches.Count;
					if (theme.Contains(EmbeddedStringLoader.GetString(942356923))) {
						bandCount--;
					}

					double bandWidth = (maxValue - minValue) / bandCount;

					int band = 0;
					int index;
					int lastIndex;
					for (index = 0, lastIndex = matches.Count - 1; index <= lastIndex; index++) {
						if (!matches[index].Value.Contains(EmbeddedStringLoader.GetString(942356923))) {
							double bandStart = minValue + band * bandWidth;
							string replacement = EmbeddedStringLoader.GetString(942356808) + bandStart.ToString() + EmbeddedStringLoader.GetString(942356831);
							// Replace changes every occurrence of the matched text, so identical
							// band entries in the theme all receive the same start value.
							theme = theme.Replace(matches[index].Value, replacement);

							band++;
						}
					}

					// The rewritten theme is stored on the current item and applied. Two overlay
					// properties are then set, and every schema column has one flag cleared before
					// the schema is stored back on the grid overlay.
					desktop.SetStr(0, 0, EmbeddedStringLoader.GetString(942356847), theme);
					desktop.UpdateItem();

					desktop.SetStr(5, gridOverlay, EmbeddedStringLoader.GetString(942356857), EmbeddedStringLoader.GetString(942356749));
					desktop.SetInt(5, gridOverlay, EmbeddedStringLoader.GetString(942356753), 100);

					DesktopBridge.GetOverlaySchema(desktop, gridOverlay, EmbeddedStringLoader.GetString(942372503));
					DesktopBridge.LoadSchema(desktop, EmbeddedStringLoader.GetString(942372503));
					int columnCount = DesktopBridge.SafeGetInt(desktop, 11, 0, EmbeddedStringLoader.GetString(942372512));
					int column;
					int lastColumn;
					for (column = 0, lastColumn = columnCount - 1; column <= lastColumn; column++) {
						DesktopBridge.SafeSetInt(desktop, 12, column, EmbeddedStringLoader.GetString(942356785), Convert.ToInt32(false));
					}
					DesktopBridge.StoreSchema(desktop, EmbeddedStringLoader.GetString(942372503));
					DesktopBridge.SetOverlaySchema(desktop, gridOverlay, EmbeddedStringLoader.GetString(942372503));
				} else {
					// A missing theme file shows a warning with its path. The grid overlay stays
					// as built, without the theme.
					ShowMessage(EmbeddedStringLoader.GetString(942357185) + themeFile, MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return;
				}
			}
		} else {
			// Nothing found in the overlay
			return;
		}
	}

	public static void ExecuteSqlNonQuery(SQLiteCommand command)
	{
		try {
			// Replaces any text the command held with one fixed statement and runs it. Errors are
			// shown in a dialog, not thrown.
			command.CommandText = EmbeddedStringLoader.GetString(942357217);
			command.ExecuteNonQuery();
		} catch (Exception ex) {
			ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand);
		}
	}

	/// <summary>
	/// Lets the user choose an export file and shows it in a label.
	/// </summary>
	/// <returns>False if cancelled</returns>
	public static bool ChooseSaveFile(Desktop desktop, string title, Label fileLabel)
	{
		SaveFileDialog dialog;
		bool chosen = true;
		int filterIndex = 2;
		int separator;
		string folder;

		// The last format stored in the profile chooses the initial filter entry: the default
		// format text gives entry 1 and anything else entry 2. FilterIndex counts from 1.
		string lastFormat = DesktopBridge.GetProfileString(desktop, EmbeddedStringLoader.GetString(942357127), EmbeddedStringLoader.GetString(942357161));
		if (String.Compare(lastFormat.ToLower(), EmbeddedStringLoader.GetString(942357161), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
			filterIndex = 1;
		}

		// Create instance of SaveFileDialog
		dialog = new SaveFileDialog();

		// Title of dialog
		if (ExportMode == ExportKind.ReadOnly) {
			// In the zero mode the plain title is used and the dialog asks before overwriting.
			// Every other mode builds the title from a fixed template and turns the prompt off.
			dialog.Title = title;

			// with Overwrite prompt
			dialog.OverwritePrompt = true;
		} else {
			dialog.Title = String.Format(EmbeddedStringLoader.GetString(942357180), title);

			// without Overwrite prompt
			dialog.OverwritePrompt = false;
		}

		// Extension filter
		dialog.Filter = EmbeddedStringLoader.GetString(942357078);
		dialog.FilterIndex = filterIndex;

		// Start in the folder of the current file (only SaveAs)
		if (ExportMode == ExportKind.SaveAs) {
			// For SaveAs, the label's current path is split at the last occurrence of a separator.
			// A folder that exists becomes the starting directory and the remaining part the
			// suggested name. Errors from a malformed path are ignored.
			separator = fileLabel.Text.LastIndexOf(EmbeddedStringLoader.GetString(942359051));
			if (separator > 0) {
				folder = fileLabel.Text.Substring(0, separator);

				try {
					if (Directory.Exists(folder)) {
						dialog.InitialDirectory = folder;
					}

					dialog.FileName = Common.GetFileNameFromFullPath(fileLabel.Text);
				} catch {}
			}
		}

		// Display SaveFileDialog and set label text with file path if chosen
		if (dialog.ShowDialog() == DialogResult.OK) {
			// Only an OK result changes the label. A cancel returns false and, in Save mode, also
			// blanks the label.
			fileLabel.Text = dialog.FileName;
		} else {
			chosen = false;

			// If cancel is pressed for a new file, label will blank.
			if (ExportMode == ExportKind.Save) {
				fileLabel.Text = String.Empty;
			}
		}

		return chosen;
	}

	public static string FormatDateRangeText(string workloadName)
	{
		string result = null;

		string first = null;
		string second = null;
		string third = null;
		string fourth = null;
		string fifth = null;
		if (LoadIncidentFields(workloadName, ref first, ref second, ref third, ref fourth, ref fifth)) {
			// Returns null when the lookup does not find exactly one row. The first three fields
			// each lose their first seven characters before going into a fixed format. A null
			// field, or one shorter than seven characters, makes Substring throw.
			result = string.Format(EmbeddedStringLoader.GetString(942357007), first.Substring(7, first.Length - 7), second.Substring(7, second.Length - 7), third.Substring(7, third.Length - 7));
		}

		return result;
	}

	public static bool LoadIncidentFields(string workloadName, ref string first, ref string second, ref string third, ref string fourth, ref string fifth)
	{
		bool found = false;

		// All five outputs are reset to null first, so a DBNull column, or a row count other than
		// one, leaves them null.
		first = null;
		second = null;
		third = null;
		fourth = null;
		fifth = null;

		DataTable table = Database.GetData(Select.IncidentExtents, workloadName);
		if (table.Rows.Count == 1) {
			if (table.Rows[0][0] != DBNull.Value) {
				first = Convert.ToString(table.Rows[0][0]);
			}
			if (table.Rows[0][1] != DBNull.Value) {
				second = Convert.ToString(table.Rows[0][1]);
			}
			if (table.Rows[0][2] != DBNull.Value) {
				third = Convert.ToString(table.Rows[0][2]);
			}
			if (table.Rows[0][3] != DBNull.Value) {
				fourth = Convert.ToString(table.Rows[0][3]);
			}
			if (table.Rows[0][4] != DBNull.Value) {
				fifth = Convert.ToString(table.Rows[0][4]);
			}

			found = true;
		}

		return found;
	}

	/// <summary>
	/// Exports the records of an overlay to a CSV file or a workbook.
	/// </summary>
	public static bool ExportToExcel(Desktop desktop, int overlay, string fileName, bool addSectorColumns, string sheetName)
	{
		int columnCount;
		StringBuilder line = new StringBuilder();
		bool exported = false;
		// The overlay index must be below the desktop integer that CreateTempOverlay and
		// BuildHotSpotGrid use as the next overlay index. Otherwise nothing is written and false
		// is returned.
		if (overlay < desktop.GetInt(4, 0, EmbeddedStringLoader.GetString(942372033))) {
			// Add the sector columns to the schema
			if (addSectorColumns) {
				desktop.GetOverlaySchema(overlay, EmbeddedStringLoader.GetString(942372503));
				desktop.LoadSchema(EmbeddedStringLoader.GetString(942372503));
				columnCount = desktop.GetInt(11, 0, EmbeddedStringLoader.GetString(942372512));

				// Insert column if not inserted yet
				bool hasColumn = false;
				int column;
				int lastColumn;
				// The schema is searched for the first sector column by name. Only when it is
				// missing are both sector columns appended at the end with their headings and the
				// schema stored back, so repeated exports do not add them twice.
				for (column = 0, lastColumn = columnCount - 1; column <= lastColumn; column++) {
					if (String.Compare(desktop.GetStr(12, column, EmbeddedStringLoader.GetString(942351416)), EmbeddedStringLoader.GetString(942357054), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
						hasColumn = true;
						break;
					}
				}
				if (!hasColumn) {
					desktop.InsertSchemaColumn(EmbeddedStringLoader.GetString(942357054), columnCount);
					desktop.SetStr(12, columnCount, EmbeddedStringLoader.GetString(942372529), EmbeddedStringLoader.GetString(942342951));
					desktop.InsertSchemaColumn(EmbeddedStringLoader.GetString(942357441), columnCount + 1);
					desktop.SetStr(12, columnCount + 1, EmbeddedStringLoader.GetString(942372529), EmbeddedStringLoader.GetString(942343383));

					desktop.StoreSchema(EmbeddedStringLoader.GetString(942372503));
					desktop.SetOverlaySchema(overlay, EmbeddedStringLoader.GetString(942372503));
				}
			}

			// Show progress for datasets that report their item count
			bool showProgress = false;
			int progressInterval = 0;
			int progressStep = 0;
			// Progress is shown only for datasets of two given classes that report a positive item
			// count. The bar advances one step every itemCount / 100 rows, so fewer than 100 items
			// give an interval of 0 and no updates at all.
			int dataset = desktop.GetInt(5, overlay, EmbeddedStringLoader.GetString(942357460));
			string datasetClass = desktop.GetStr(6, dataset, EmbeddedStringLoader.GetString(942356518));
			if (String.Compare(datasetClass, EmbeddedStringLoader.GetString(942344377), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0 | String.Compare(datasetClass, EmbeddedStringLoader.GetString(942344276), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
				int itemCount = desktop.GetInt(6, dataset, EmbeddedStringLoader.GetString(942357477));
				showProgress = itemCount > 0;
				progressInterval = itemCount / 100;
				progressStep = 1;
			}

			frmProcessing progress = null;
			if (showProgress) {
				progress = new frmProcessing();
				progress.StartPosition = FormStartPosition.CenterScreen;
				progress.Text = EmbeddedStringLoader.GetString(942357492);
				progress.Show();
				progress.Progress.Minimum = 0;
				progress.Progress.Maximum = 100;
				progress.Progress.Value = 0;
				progress.TopMost = true;
				Application.DoEvents();
			}

			bool cancelled = false;
			Stopwatch stopwatch = new Stopwatch();
			stopwatch.Start();
			// The upper-cased file name's ending chooses between writing CSV and building a
			// workbook.
			if (fileName.ToUpper().EndsWith(EmbeddedStringLoader.GetString(942357383))) {
				// CSV chosen.
				StreamWriter writer = null;

				try {
					// If the CSV file cannot be created, a warning is shown and false is returned
					// at once.
					writer = File.CreateText(fileName);
				} catch (Exception ex) {
					ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning);
					exported = false;
					return exported;
				}

				desktop.GetOverlaySchema(overlay, EmbeddedStringLoader.GetString(942372503));
				desktop.LoadSchema(EmbeddedStringLoader.GetString(942372503));
				columnCount = desktop.GetInt(11, 0, EmbeddedStringLoader.GetString(942372512));
				bool[] quoteColumn = new bool[columnCount + 1];
				StringBuilder header = new StringBuilder();
				line = new StringBuilder();
				// One pass over the schema builds three things. The comma-separated header comes
				// from the column headings, and the tab-separated field list for the cursor from
				// the column names. It also marks which columns to wrap, using
				// InputValidator.MatchesPatternTwo on the field name.
				for (int column = 0; column < columnCount; column++) {
					if (column > 0) {
						line.Append('\t');
						header.Append(',');
					}

					string fieldName = desktop.GetStr(12, column, EmbeddedStringLoader.GetString(942351416));
					line.Append(fieldName);
					header.Append(desktop.GetStr(12, column, EmbeddedStringLoader.GetString(942372529)));
					quoteColumn[column] = InputValidator.MatchesPatternTwo(fieldName);
				}

				// Write column headings
				writer.WriteLine(header.ToString());

				// The do-while writes the current record before moving, so the first record is
				// written without a MoveCursor call. The loop ends when MoveCursor no longer
				// returns 1.
				desktop.OpenOverlayCursor(EmbeddedStringLoader.GetString(942357386), overlay, line.ToString(), Convert.ToInt32(true));

				int rowCount = 0;

				do {
					line.Clear();
					// Each record arrives as one tab-separated string. Fields equal to one fixed
					// text, ignoring case, are written empty, and values in marked columns are
					// wrapped through a fixed format.
					string[] values = desktop.GetCursorFieldValues(EmbeddedStringLoader.GetString(942357386), EmbeddedStringLoader.GetString(942362956), EmbeddedStringLoader.GetString(942345695)).Split(new char[]{'\t'});

					for (int field = 0; field <= values.GetUpperBound(0); field++) {
						if (field > 0) {
							line.Append(',');
						}

						if (String.Compare(values[field], EmbeddedStringLoader.GetString(942345695), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0) {
							if (quoteColumn[field]) {
								line.AppendFormat(EmbeddedStringLoader.GetString(942357413), values[field]);
							} else {
								line.Append(values[field]);
							}
						}
					}

					writer.WriteLine(line.ToString());

					rowCount++;

					// Display progress
					if (progressInterval > 0 && rowCount % progressInterval == 0) {
						if (showProgress) {
							// The bar grows only while a whole step still fits under 100.
							// Cancelling stops the export but keeps the rows already written; the
							// file is still closed and exported is still true.
							if (progress.Progress.Value <= 100 - progressStep) {
								progress.Progress.Value += progressStep;
							}
							Application.DoEvents();

							// Breaks out of loop when cancel is pressed
							if (progress.CancelClicked) {
								cancelled = true;
								break;
							}
						}
					}
				}
				while (desktop.MoveCursor(EmbeddedStringLoader.GetString(942357386), 1) == 1);
				desktop.CloseCursor(EmbeddedStringLoader.GetString(942357386));
				writer.Close();
				writer.Dispose();
				exported = true;
			} else {
				// Excel chosen

				if (showProgress) {
					progress.StatusLabel.Text = EmbeddedStringLoader.GetString(942357417);
				}

				// Start Excel
				Excel.Application excel = new Excel.Application();
				Excel.Workbook workbook = excel.Workbooks.Add(Missing.Value);
				// A new sheet is added to a fresh workbook. It is named from sheetName with the
				// characters matching a fixed expression removed, cut to its first 30 characters.
				Excel.Worksheet worksheet = (Excel.Worksheet)workbook.Worksheets.Add(Missing.Value, Missing.Value, Missing.Value, Missing.Value);
				string cleanSheetName = Regex.Replace(sheetName, EmbeddedStringLoader.GetString(942357251), String.Empty);
				if (cleanSheetName.Length > 30) {
					worksheet.Name = cleanSheetName.Substring(0, 30);
				} else {
					worksheet.Name = cleanSheetName;
				}

				desktop.GetOverlaySchema(overlay, EmbeddedStringLoader.GetString(942372503));
				desktop.LoadSchema(EmbeddedStringLoader.GetString(942372503));
				columnCount = desktop.GetInt(11, 0, EmbeddedStringLoader.GetString(942372512));
				// Row 1 holds the column headings and records start at row 2. Each value goes into
				// its own cell by column, and fields equal to the fixed text are skipped.
				int excelRow = 1;

				// Write column headings
				StringBuilder fieldNames = new StringBuilder();
				for (int excelColumn = 1; excelColumn <= columnCount; excelColumn++) {
					worksheet.Cells[excelRow, excelColumn] = desktop.GetStr(12, excelColumn - 1, EmbeddedStringLoader.GetString(942372529));
					if (excelColumn > 1) {
						fieldNames.Append('\t');
					}

					fieldNames.Append(desktop.GetStr(12, excelColumn - 1, EmbeddedStringLoader.GetString(942351416)));
				}

				desktop.OpenOverlayCursor(EmbeddedStringLoader.GetString(942357386), overlay, fieldNames.ToString(), Convert.ToInt32(true));

				int rowCount = 0;

				do {
					string[] values = desktop.GetCursorFieldValues(EmbeddedStringLoader.GetString(942357386), EmbeddedStringLoader.GetString(942362956), EmbeddedStringLoader.GetString(942345695)).Split(new char[]{'\t'});

					excelRow++;
					for (int cell = 1; cell <= values.GetUpperBound(0) + 1; cell++) {
						if (String.Compare(values[cell - 1], EmbeddedStringLoader.GetString(942345695), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0) {
							worksheet.Cells[excelRow, cell] = values[cell - 1];
						}
					}

					rowCount++;

					// Display progress
					if (progressInterval > 0 && rowCount % progressInterval == 0) {
						if (showProgress) {
							if (progress.Progress.Value <= 100 - progressStep) {
								progress.Progress.Value += progressStep;
							}
							Application.DoEvents();

							// Breaks out of loop when cancel is pressed
							if (progress.CancelClicked) {
								cancelled = true;
								break;
							}
						}
					}
				}
				while (desktop.MoveCursor(EmbeddedStringLoader.GetString(942357386), 1) == 1);
				desktop.CloseCursor(EmbeddedStringLoader.GetString(942357386));
				// Runs after the last record and before saving, so the three named sheets are
				// deleted from the saved workbook when present.
				HideHelperSheets(workbook);

				bool canSave = true;
				// In Overwrite mode an existing file is deleted first. If that fails, an alert is
				// shown and the workbook is closed unsaved, though the method still reports
				// success.
				if (ExportMode == ExportKind.Overwrite) {

					// Delete the existing file
					if (File.Exists(fileName)) {
						try {
							File.Delete(fileName);
						} catch (Exception ex) {
							AppUtilities.ShowAlert(ex.Message, MessageBoxIcon.Warning);
							canSave = false;
						}
					}
				}

				if (canSave) {
					// A name with one fixed ending is saved as an Open XML workbook and anything
					// else in the Excel 5 format. The chosen format is remembered in the profile,
					// where ChooseSaveFile reads it to pick its next filter entry.
					if (fileName.EndsWith(EmbeddedStringLoader.GetString(942357279))) {
						((Excel._Workbook)workbook).SaveAs(fileName, Excel.XlFileFormat.xlOpenXMLWorkbook, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Excel.XlSaveAsAccessMode.xlNoChange, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value);
						DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942357127), EmbeddedStringLoader.GetString(942357161));
					} else {
						// Older format
						((Excel._Workbook)workbook).SaveAs(fileName, Excel.XlFileFormat.xlExcel5, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Excel.XlSaveAsAccessMode.xlNoChange, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value);
						DesktopBridge.SetProfileString(desktop, EmbeddedStringLoader.GetString(942357127), EmbeddedStringLoader.GetString(942357283));
					}
				}

				((Excel._Workbook)workbook).Close(Missing.Value, Missing.Value, Missing.Value);
				workbook = null;
				exported = true;
			}

			// Close progress screen
			if (showProgress) {
				progress.Close();
				progress = null;
			}

			stopwatch.Stop();

			// The mouse cursor is reset to the default while the final message shows and then
			// restored. A cancelled export reports a warning and a finished one an information
			// message.
			Cursor previousCursor = Cursor.Current;
			Cursor.Current = Cursors.Default;

			if (cancelled) {
				ShowMessage(EmbeddedStringLoader.GetString(942357301), MessageBoxButtons.OK, MessageBoxIcon.Warning);
			} else {
				ShowMessage(EmbeddedStringLoader.GetString(942357724), MessageBoxButtons.OK, MessageBoxIcon.Information);
			}

			Cursor.Current = previousCursor;
		}

		return exported;
	}

	public static void LoadResponseCategories(ArrayList entries)
	{
		entries.Clear();
		DataTable table = Database.GetData(Select.DrtTradCode);
		try {
			for (int row = 0, lastRow = table.Rows.Count - 1; row <= lastRow; row++) {
				// Rows with a null response-category column are skipped. Each entry takes that
				// column as its value and the category column as its key, so LookupResponseValue
				// maps a category to its response category.
				if (table.Rows[row][EmbeddedStringLoader.GetString(942363190)] != DBNull.Value) {
					LookupEntry entry = new LookupEntry(Convert.ToString(table.Rows[row][EmbeddedStringLoader.GetString(942363190)]), Convert.ToString(table.Rows[row][EmbeddedStringLoader.GetString(942363026)]));
					entries.Add(entry);
				}
			}
		} catch (Exception ex) {
			// A read error is shown, and the list keeps the entries added so far.
			ShowMessage(EmbeddedStringLoader.GetString(942357738) + ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand);
		}
	}

	/// <summary>
	/// Returns the value stored for a key
	/// </summary>
	public static string LookupResponseValue(ArrayList entries, string key)
	{
		string value = String.Empty;

		// Blank keys give an empty string. Otherwise the first entry whose key matches, ignoring
		// case, kana type and width, supplies the value; no match also gives an empty string.
		if (String.IsNullOrWhiteSpace(key)) {
			return value;
		}

		foreach (LookupEntry entry in entries) {
			if (String.Compare(entry.Key ?? String.Empty, key ?? String.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0) {
				value = entry.Value;
				break;
			}
		}

		return value;
	}

	public static bool SaveAttendanceResponse(string workloadName, long incidentNo, int appliancePosition, DbGeneric.ResponseTarget target, double actualResponse, string vehicleId, DateTime assigned, DateTime assignedDate, DateTime assignedTime, string assignedDayOfWeek, DateTime inAttendance)
	{
		DbGeneric.AttendanceResponse_Parameters parameters = new DbGeneric.AttendanceResponse_Parameters();
		// The incident number is narrowed to int by a cast, so unless checked arithmetic is
		// enabled a value beyond the int range wraps around.
		parameters.IncidentNo = (int)incidentNo;
		parameters.AppliancePosition = appliancePosition;
		parameters.Target = target;
		parameters.ActualResponse = actualResponse;
		parameters.VehicleId = vehicleId;

		parameters.Assigned = assigned;
		parameters.AssignedDate = assignedDate;
		parameters.AssignedTime = assignedTime;
		parameters.AssignedDayOfWeek = assignedDayOfWeek;

		parameters.InAttendance = inAttendance;

		// All fields travel in one parameter object to a transactional insert for the named
		// workload, and its result is returned unchanged.
		return Database.TransactionUpdate(Update.InsertIncidentAttendanceResponse, workloadName, parameters);
	}

	public static void FillGridComboColumn(Select query, DataGridView grid, string columnName, bool addEmpty)
	{
		// The named column must be a combo box column, or the cast throws. Items are appended
		// without clearing, optionally after an empty entry, so repeated calls add duplicates.
		DataGridViewComboBoxColumn column = (DataGridViewComboBoxColumn)grid.Columns[columnName];
		if (addEmpty) {
			column.Items.Add(String.Empty);
		}
		
		DataTable table = Database.GetData(query);
		if (table != null) {
			for (int row = 0, lastRow = table.Rows.Count - 1; row <= lastRow; row++) {
				column.Items.Add(table.Rows[row][0]);
			}
		}
	}

	public static void SelectComboItem(ComboBox comboBox, string text)
	{
		int selectedIndex = -1;
		if (!String.IsNullOrWhiteSpace(text)) {
			// An exact match wins. Failing that, the first item whose text differs from
			// EmptyComboText is chosen. Blank text, or a combo without such an item, gives -1 and
			// clears the selection.
			selectedIndex = comboBox.FindStringExact(text);
			// if not found, select the first item that is not the empty entry
			if (selectedIndex == -1) {
				int index;
				int lastIndex;
				for (index = 0, lastIndex = comboBox.Items.Count - 1; index <= lastIndex; index++) {
					if (String.Compare(comboBox.Items[index].ToString() ?? String.Empty, EmptyComboText ?? String.Empty, CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) != 0) {
						selectedIndex = index;
						break;
					}
				}
			}
		}

		comboBox.SelectedIndex = selectedIndex;
	}

	public static DataTable BuildTableFromList(ListView listView)
	{
		DataTable table = new DataTable();
		// Add Schema
		DataColumn column = new DataColumn(Convert.ToString(listView.Columns[0].Tag), typeof(String));
		table.Columns.Add(column);

		DataRow row;
		// Add Row
		foreach (ListViewItem item in listView.CheckedItems) {
			row = table.NewRow();
			row[0] = item.Text;
			table.Rows.Add(row);
		}

		return table;
	}

	public static bool GridComboHasItem(DataGridView grid, int rowIndex, string columnName, string text)
	{
		bool found = false;

		// Matching uses exact, case-sensitive ToString equality. A bad row index, an unknown
		// column or a cell that is not a combo cell is caught and reported as false.
		try {
			DataGridViewComboBoxCell cell = (DataGridViewComboBoxCell)grid.Rows[rowIndex].Cells[columnName];
			for (int index = 0, lastIndex = cell.Items.Count - 1; index <= lastIndex; index++) {
				if (cell.Items[index].ToString() == text) {
					found = true;
					break;
				}
			}
		} catch (Exception) {}
		return found;
	}

	/// <summary>
	/// Formats an elapsed time given in milliseconds
	/// </summary>
	/// <param name="milliseconds">Elapsed milliseconds</param>
	public static string FormatElapsed(long milliseconds)
	{
		// Hours and minutes are added only when non-zero, while seconds with milliseconds always
		// appear. Days are not shown, so 90,061,500 ms, which is 1 day 1 h 1 min 1.5 s,
		// contributes only 1 hour, 1 minute and 1.5 seconds.
		TimeSpan elapsed = TimeSpan.FromMilliseconds((double)milliseconds);
		StringBuilder builder = new StringBuilder();

		if (elapsed.Hours > 0) {
			builder.AppendFormat(EmbeddedStringLoader.GetString(942357663), elapsed.Hours);
		}
		if (elapsed.Minutes > 0) {
			builder.AppendFormat(EmbeddedStringLoader.GetString(942357676), elapsed.Minutes);
		}
		// Seconds with fraction
		double seconds = elapsed.Seconds + elapsed.Milliseconds / 1000.0;

		builder.AppendFormat(EmbeddedStringLoader.GetString(942357680), seconds);

		return builder.ToString();
	}

	/// <summary>
	/// Adds a line to a list box and scrolls to it
	/// </summary>
	public static void AppendLogLine(ListBox listBox, string text)
	{
		// visibleRows is the number of whole rows that fit the box's height. Once the item count
		// exceeds it, TopIndex is moved so the newest line sits at the bottom.
		int visibleRows = listBox.Height / listBox.ItemHeight;

		listBox.Items.Add(text);

		if (listBox.Items.Count > visibleRows) {
			listBox.TopIndex = listBox.Items.Count - visibleRows;
		}

		// DoEvents lets the form repaint during long loops, and it also runs any other queued UI
		// events at this point.
		Application.DoEvents();
	}


	/// <summary>
	/// Response target of one appliance position
	/// </summary>
	public sealed class ResponseRule
	{
		public int Position;

		public double Weight;

		/// <summary>
		/// Set only from the relative column's text matching one fixed value; a blank column leaves
		/// it false.
		/// </summary>
		public bool IsRelative;

		public string Category = String.Empty;

		/// <summary>
		/// Defaults to 1. LoadResponseRules overwrites it for a relative rule that follows an
		/// absolute rule of the same category with a lower position.
		/// </summary>
		public int PrecedingPosition = 1;

		public string ResponseCategory = String.Empty;

		/// <summary>
		/// Gives position 0, weight 0 and empty texts. FindResponseRule returns such a rule when
		/// nothing matches.
		/// </summary>
		public ResponseRule()
		{
		}

		public ResponseRule(string category, int position, double weight, string relative, string responseCategory)
		{
			// Category and response category are stored as given, null included, so Category can
			// become null even though the field starts empty.
			Category = category;
			Position = position;
			Weight = weight;
			if (!String.IsNullOrWhiteSpace(relative)) {
				IsRelative = String.Compare(relative.ToUpper(), EmbeddedStringLoader.GetString(942347889), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0;
			}

			ResponseCategory = responseCategory;
		}
	}

	public struct LookupEntry {

		public string Value;

		public string Key;

		/// <summary>
		/// The constructor takes the value before the key, the opposite of the order in which
		/// LookupResponseValue reads them.
		/// </summary>
		public LookupEntry(string value, string key)
		{
			Value = value;
			Key = key;
		}
	}

	public sealed partial class CutCollection {
		/// <summary>
		/// Holds the CutItem entries of this collection; the constructor starts it empty.
		/// </summary>
		private List<CutItem> items;

		public CutCollection()
		{
			items = new List<CutItem>();
		}


		internal sealed partial class CutItem {
			/// <summary>
			/// Both fields are set once, by the constructor.
			/// </summary>
			private int id;
			private string text = String.Empty;

			public CutItem(int id, string text)
			{
				this.id = id;
				this.text = text;
			}
		}
	}
}
