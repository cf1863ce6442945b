/*
 * Runs as a hidden form that works out route costs for one named calculation and saves them to a
 * database. The constructor reads the calculation name and an optional debugger switch from the
 * command line. The Load handler then checks the name, creates the SIS engine and checks its
 * licence, and only after that calls CalculateRouteCosts. That method loads the swd file and opens
 * an RcDb from a connection string stored in it. It reads the routing options and works through
 * the queued tasks, solving each one either point by point with MeasureRoute or with one
 * RouteMatrix call whose JSON result it parses. A routing exception ends the process through
 * ProcessError.
 */
using TalbenorSISEngine;
using Talbenor.Applications.Utilities;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using System.Text.RegularExpressions;

public sealed class RouteCostCalculatorForm : Form
{
	/// <summary>
	/// Created in IsEngine, so any method that uses it depends on Load running in the order it
	/// does.
	/// </summary>
	private SIS gis;

	private string calculationName;

	/// <summary>
	/// Last engine status read by AreSets, which also uses it in the error text.
	/// </summary>
	private short rstat;

	/// <summary>
	/// Set only by IsValid after a connection test passes; CalculateRouteCosts reads tasks from it
	/// after that check.
	/// </summary>
	private RcDb db;

	/// <summary>
	/// Built from the swd path in CalculateRouteCosts; ProcessError and the task loop append to it.
	/// </summary>
	private string logFilePath;

	private IContainer components;

	/// <summary>
	/// Tray icon whose balloon shows engine creation errors, the error notice and the completion
	/// message.
	/// </summary>
	private NotifyIcon trayBar;

	public RouteCostCalculatorForm(string[] args)
	{
		// Runs first so the tray icon exists before any balloon tip can be shown.
		this.InitializeComponent();
		DbSQLite.LoadInterop();
		// Zero size, minimised state, no taskbar entry and zero opacity keep the form out of
		// sight, which leaves the tray icon as the only visible sign of it.
		this.Visible = false;
		this.Width = 0;
		this.Height = 0;
		this.WindowState = FormWindowState.Minimized;
		this.ShowInTaskbar = false;
		this.Opacity = 0.0;
		CommandLineArguments arguments = new CommandLineArguments(args);
		this.calculationName = arguments.ParameterValue(ResourceStrings.ce(-281253561));
		// Only whether this switch is present matters, not its value; it lets a debugger attach
		// before any work starts.
		if (arguments.ParameterSupplied(ResourceStrings.ce(-281253555)))
		{
			Debugger.Launch();
		}
	}

	private void RouteCostCalculatorForm_Load(object sender, EventArgs e)
	{
		// Checked before the engine is created, so a missing name never loads SIS.
		if (string.IsNullOrWhiteSpace(this.calculationName))
		{
			EventNotifier.ShowNotification(ResourceStrings.ce(-281253543), EventLogEntryType.Error);
			return;
		}
		if (!this.IsEngine())
		{
			EventNotifier.ShowNotification(ResourceStrings.ce(-281252582), EventLogEntryType.Error);
			return;
		}
		// The whole calculation runs inside the Load handler, on the UI thread.
		this.CalculateRouteCosts();
	}

	/// <summary>
	/// Behind the licence check: loads the swd, opens its RcDb and works through the queued tasks.
	/// </summary>
	private void CalculateRouteCosts()
	{
		// AppDataLocalFolder is set by IsEngine only after the licence check passes, which is why
		// this method runs only after that check.
		string swdPath = DbGeneric.AppDataLocalFolder + ResourceStrings.ce(-281253519) + this.calculationName;
		// Drops the last three characters and adds a log suffix; for a name such as "proj.swd",
		// "swd" is cut and "proj." is kept.
		this.logFilePath = swdPath.Substring(0, swdPath.Length - 3) + ResourceStrings.ce(-281253511);
		this.gis.LoadSwd(swdPath);
		// Stops if LoadSwd left a nonzero status, or if the connection string read from the engine
		// gives no reachable database; IsValid is what sets db.
		if (!this.AreSets(this.gis, ResourceStrings.ce(-281253625), 0) || !this.IsValid(this.gis.GetStr(4, 0, ResourceStrings.ce(-281253615))))
		{
			return;
		}
		double routingMaxCost;
		double areaErodeCellWidth;
		bool locateCloseToNearest;
		// Needs a positive maximum cost and also either the locate-close-to-nearest setting or a
		// positive erode width.
		if (!this.IsRoutingOptions(out routingMaxCost, out areaErodeCellWidth, out locateCloseToNearest))
		{
			EventNotifier.ShowNotification(ResourceStrings.ce(-281252524), EventLogEntryType.Error);
			return;
		}
		// Read once and reused for every task to decide which end points need copies for
		// coincident incidents.
		HashSet<string> coincidentLocations = this.db.CoincidentLocations();
		this.gis.CreateClassTreeFilter(ResourceStrings.ce(-281253603), ResourceStrings.ce(-281253584));
		string startReference;
		int expressionId;
		int locationsOverlay;
		int locationsBaseType;
		int locationsBaseUid;
		bool isLastTask;
		// GetCalculationTask fills the out values for the next queued task, and the loop ends when
		// it returns false.
		while (this.db.GetCalculationTask(out startReference, out expressionId, out locationsOverlay, out locationsBaseType, out locationsBaseUid, out isLastTask))
		{
			Stopwatch taskTimer = Stopwatch.StartNew();
			Common.LogFileWrite(this.logFilePath, string.Format(ResourceStrings.ce(-281253432), startReference, expressionId, locationsOverlay, locationsBaseType, locationsBaseUid), true);
			// This branch measures one route per location; the other branch asks the engine for a
			// whole matrix in one call.
			if (locateCloseToNearest)
			{
				// Takes the second column of the first row returned, whatever the task's
				// expressionId is.
				string routingExpression = (string)this.db.GetRoutingExpressions(true).Rows[0][1];
				int startDatasetType;
				int startDatasetUid;
				// The start must match exactly one item on overlay 0; CheckForDataset returns
				// false for no match or for several.
				if (!this.CheckForDataset(0, startReference, ResourceStrings.ce(-281253486), out startDatasetType, out startDatasetUid))
				{
					EventNotifier.ShowNotification(string.Format(ResourceStrings.ce(-281252992), startReference), EventLogEntryType.Error);
					return;
				}
				// Fills the locations list with items of the task's base type and uid on the
				// task's overlay.
				if (!this.AreRows((short)locationsOverlay, ResourceStrings.ce(-281253470), locationsBaseType, locationsBaseUid))
				{
					EventNotifier.ShowNotification(ResourceStrings.ce(-281252889), EventLogEntryType.Error);
					return;
				}
				int locationCount = this.gis.GetListSize(ResourceStrings.ce(-281253470));
				int internalOverlay = this.gis.GetInt(4, 0, ResourceStrings.ce(-281253454));
				// The start list holds the single matched item, so its coordinates are read at
				// index 0.
				this.gis.OpenList(ResourceStrings.ce(-281253486), 0);
				double startX = this.gis.GetFlt(0, 0, ResourceStrings.ce(-281253823));
				double startY = this.gis.GetFlt(0, 0, ResourceStrings.ce(-281253810));
				Stopwatch calculationTimer = Stopwatch.StartNew();
				int routedCount = 0;
				int unroutedCount = 0;
				List<RouteCost> routeCosts = new List<RouteCost>();
				List<UnroutedPoint> unroutedPoints = new List<UnroutedPoint>();
				for (int index = 0; index < locationCount; index++)
				{
					this.gis.OpenList(ResourceStrings.ce(-281253470), index);
					double endX = this.gis.GetFlt(0, 0, ResourceStrings.ce(-281253823));
					double endY = this.gis.GetFlt(0, 0, ResourceStrings.ce(-281253810));
					int endId = this.gis.GetInt(0, 0, ResourceStrings.ce(-281253797));
					string endReference = endId.ToString();
					// A fresh internal overlay for each end point, removed again at the end of
					// each pass, so the scan sees only the route just measured.
					this.gis.CreateInternalOverlay(ResourceStrings.ce(-281253783), (short)internalOverlay);
					this.gis.SetInt(4, 0, ResourceStrings.ce(-281253771), internalOverlay);
					try
					{
						// A positive return counts as a route; zero or a negative value records
						// the end as unrouted with reason 1.
						if (this.gis.MeasureRoute(startX, startY, 0.0, endX, endY, 0.0, routingExpression, string.Empty, string.Empty, -1) > 0.0)
						{
							// Only a count of exactly one is read as a route; any other count
							// records neither a cost nor an unrouted point.
							if (this.gis.ScanOverlay(ResourceStrings.ce(-281253875), (short)internalOverlay, string.Empty, string.Empty) == 1)
							{
								this.gis.OpenList(ResourceStrings.ce(-281253875), 0);
								this.gis.GetFlt(0, 0, ResourceStrings.ce(-281253862));
								Match match = Regex.Match(this.gis.GetStr(0, 0, ResourceStrings.ce(-281253845)), ResourceStrings.ce(-281253690), RegexOptions.IgnoreCase);
								string distance = match.Groups[ResourceStrings.ce(-281253748)].Value;
								// The cost group is divided by 60, so 300 becomes 5; double.Parse
								// throws on an empty group, which leads into the catch below.
								double cost = double.Parse(match.Groups[ResourceStrings.ce(-281253731)].Value) / 60.0;
								routedCount++;
								routeCosts.Add(new RouteCost(startReference, endReference, ResourceStrings.ce(-281253714), cost.ToString(), distance));
								this.gis.Delete(ResourceStrings.ce(-281253875));
							}
						}
						else
						{
							unroutedCount++;
							unroutedPoints.Add(new UnroutedPoint(startReference, endReference, 1));
						}
					}
					catch (Exception ex)
					{
						// The log write is wrapped on its own so a failed write still reaches
						// ProcessError.
						try
						{
							Common.LogFileWrite(this.logFilePath, string.Format(ResourceStrings.ce(-281253706), startReference, endReference, startX, startY, endX, endY), true);
						}
						catch
						{
						}
						this.ProcessError(ex.Message);
					}
					// Reached after a success or an unrouted end; after an exception ProcessError
					// has already ended the process.
					this.gis.RemoveOverlay((short)internalOverlay);
				}
				calculationTimer.Stop();
				Stopwatch saveTimer = Stopwatch.StartNew();
				// Costs, unrouted points and the completion mark are all written between
				// TransactionStart and TransactionCommit.
				this.db.TransactionStart();
				foreach (RouteCost item in routeCosts)
				{
					this.db.InsertUpdateRouteCost(item.StartReference(), item.EndReference(), item.Expression(), item.Cost(), item.Distance());
					// An end point shared with other incidents gets the same cost and distance
					// copied to each of them, under the same start.
					if (coincidentLocations.Contains(item.EndReference()))
					{
						foreach (string coincident in this.db.IncidentsCoincidentWith(item.EndReference(), locationsOverlay))
						{
							this.db.InsertUpdateRouteCost(item.StartReference(), coincident, item.Expression(), item.Cost(), item.Distance());
						}
					}
				}
				foreach (UnroutedPoint point in unroutedPoints)
				{
					this.db.InsertUnroutedPoint(point.OriginReference(), point.PointReference(), point.Reason());
				}
				saveTimer.Stop();
				taskTimer.Stop();
				// Timings are turned from milliseconds into seconds, so 2500 ms gives 2.5.
				this.db.MarkCalculationTaskCompete(startReference, expressionId, locationsOverlay, locationsBaseType, calculationTimer.ElapsedMilliseconds / 1000.0, saveTimer.ElapsedMilliseconds / 1000.0, taskTimer.ElapsedMilliseconds / 1000.0, locationCount, routedCount);
				this.db.TransactionCommit();
				Common.LogFileWrite(this.logFilePath, string.Format(ResourceStrings.ce(-281253024), this.gis.GetListSize(ResourceStrings.ce(-281253470)), routedCount, unroutedCount), true);
				// Emptying both lists means the next task starts with no items left over from this
				// one.
				this.gis.EmptyList(ResourceStrings.ce(-281253470));
				this.gis.EmptyList(ResourceStrings.ce(-281253486));
				// Only the final task writes the completion log line and shows the tray balloon.
				if (isLastTask)
				{
					Common.LogFileWrite(this.logFilePath, ResourceStrings.ce(-281253097), true);
					this.ShowToolTip(string.Format(ResourceStrings.ce(-281253063), this.db.Project));
				}
			}
			else
			{
				string routingExpression = this.db.GetRoutingExpression(expressionId);
				// An empty expression ends the whole run, not just this task.
				if (routingExpression == string.Empty)
				{
					EventNotifier.ShowNotification(ResourceStrings.ce(-281253193), EventLogEntryType.Error);
					return;
				}
				string expressionText = expressionId.ToString();
				int startDatasetType;
				int startDatasetUid;
				// Here the start is looked up on overlay 1 and put into a different list from the
				// one the point-by-point branch uses.
				if (!this.CheckForDataset(1, startReference, ResourceStrings.ce(-281252951), out startDatasetType, out startDatasetUid))
				{
					EventNotifier.ShowNotification(ResourceStrings.ce(-281253231), EventLogEntryType.Error);
					return;
				}
				if (!this.AreRows((short)locationsOverlay, ResourceStrings.ce(-281253470), locationsBaseType, locationsBaseUid))
				{
					EventNotifier.ShowNotification(ResourceStrings.ce(-281252889), EventLogEntryType.Error);
					return;
				}
				int locationCount = this.gis.GetListSize(ResourceStrings.ce(-281253470));
				// Stays null if RouteMatrix throws, but ProcessError ends the process before it is
				// read.
				string json = null;
				Stopwatch matrixTimer = Stopwatch.StartNew();
				try
				{
					// In this branch areaErodeCellWidth is the positive value that
					// IsRoutingOptions required, since locate-close-to-nearest is off.
					json = this.gis.RouteMatrix(ResourceStrings.ce(-281252951), ResourceStrings.ce(-281253470), routingExpression, string.Format(ResourceStrings.ce(-281252936), areaErodeCellWidth, routingMaxCost));
				}
				catch (Exception ex)
				{
					this.ProcessError(ex.Message);
				}
				matrixTimer.Stop();
				Common.LogFileWrite(this.logFilePath, string.Format(ResourceStrings.ce(-281253164), startReference, matrixTimer.ElapsedMilliseconds / 1000.0), true);
				this.gis.OpenListCursor(ResourceStrings.ce(-281253470), ResourceStrings.ce(-281253470), ResourceStrings.ce(-281253797));
				string cursorValues = this.gis.GetCursorValues(ResourceStrings.ce(-281253470), 0, 0, ResourceStrings.ce(-281253124), ResourceStrings.ce(-281253244));
				this.gis.CloseCursor(ResourceStrings.ce(-281253470));
				// Every location value starts out as unrouted and is removed when the JSON names
				// it as a route end.
				List<string> unrouted = new List<string>(cursorValues.Split(new char[] { '\t' }));
				// List.Remove drops only the first entry equal to this value, which is the same
				// value passed to GetCursorValues.
				unrouted.Remove(ResourceStrings.ce(-281253244));
				this.gis.EmptyList(ResourceStrings.ce(-281252951));
				this.gis.EmptyList(ResourceStrings.ce(-281253470));
				RouteResponse response = JsonConvert.DeserializeObject<RouteResponse>(json);
				// A null result skips saving and skips marking this task.
				if (response != null)
				{
					Stopwatch saveTimer = Stopwatch.StartNew();
					this.db.TransactionStart();
					foreach (RouteEntry route in response.Routes)
					{
						this.db.InsertUpdateRouteCost(route.StartReference, route.EndReference, expressionText, route.Cost, route.Distance);
						unrouted.Remove(route.EndReference);
						if (coincidentLocations.Contains(route.EndReference))
						{
							foreach (string coincident in this.db.IncidentsCoincidentWith(route.EndReference, locationsOverlay))
							{
								// The coincident copies use the task's startReference rather than
								// route.StartReference.
								this.db.InsertUpdateRouteCost(startReference, coincident, expressionText, route.Cost, route.Distance);
							}
						}
					}
					if (unrouted.Count > 0)
					{
						foreach (string reference in unrouted)
						{
							// The expression id is passed as the reason here, where the
							// point-by-point branch passes 1.
							this.db.InsertUnroutedPoint(startReference, reference, expressionId);
						}
					}
					saveTimer.Stop();
					taskTimer.Stop();
					// The routed count is the number of routes in the JSON.
					this.db.MarkCalculationTaskCompete(startReference, expressionId, locationsOverlay, locationsBaseType, matrixTimer.ElapsedMilliseconds / 1000.0, saveTimer.ElapsedMilliseconds / 1000.0, taskTimer.ElapsedMilliseconds / 1000.0, locationCount, response.Routes.Count);
					this.db.TransactionCommit();
					if (isLastTask)
					{
						Common.LogFileWrite(this.logFilePath, ResourceStrings.ce(-281253097), true);
						this.ShowToolTip(string.Format(ResourceStrings.ce(-281253063), this.db.Project));
					}
				}
			}
		}
	}

	/// <summary>
	/// Reads three parameters with empty defaults; the outputs start at -1 or false. When
	/// locate-close-to-nearest is set, the erode width is never read and stays -1. Example: a max
	/// cost of "30", the flag off and an erode width of "0" gives false, since the width must be
	/// positive.
	/// </summary>
	private bool IsRoutingOptions(out double routingMaxCost, out double areaErodeCellWidth, out bool locateCloseToNearest)
	{
		routingMaxCost = -1.0;
		areaErodeCellWidth = -1.0;
		locateCloseToNearest = false;
		bool hasMaxCost = false;
		bool hasLocateOrErode = false;
		double maxCost;
		if (double.TryParse(this.db.GetParameter(ResourceStrings.ce(-281252395), string.Empty), out maxCost) && maxCost > 0.0)
		{
			routingMaxCost = maxCost;
			hasMaxCost = true;
		}
		if (this.db.GetParameter(ResourceStrings.ce(-281252379), string.Empty) == ResourceStrings.ce(-281252357))
		{
			locateCloseToNearest = true;
			hasLocateOrErode = true;
		}
		else
		{
			double erodeWidth;
			if (double.TryParse(this.db.GetParameter(ResourceStrings.ce(-281252480), string.Empty), out erodeWidth) && erodeWidth > 0.0)
			{
				areaErodeCellWidth = erodeWidth;
				hasLocateOrErode = true;
			}
		}
		return hasMaxCost & hasLocateOrErode;
	}

	private int FindListIndex(string listName, int datasetType, int datasetUid)
	{
		int result = -1;
		int size = this.gis.GetListSize(listName);
		if (size > 0)
		{
			this.gis.OpenList(listName, size - 1);
			if (this.gis.GetInt(0, 0, ResourceStrings.ce(-281252457)) == datasetType && this.gis.GetDataset() == datasetUid)
			{
				result = size - 1;
			}
			else
			{
				for (int index = 0; index < size; index++)
				{
					this.gis.OpenList(listName, index);
					if (this.gis.GetInt(0, 0, ResourceStrings.ce(-281252457)) == datasetType && this.gis.GetDataset() == datasetUid)
					{
						result = index;
						break;
					}
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Filters on the base type and uid, scans the overlay into listName and returns true when at
	/// least one item matched; the matches stay in the list for the caller.
	/// </summary>
	private bool AreRows(short overlay, string listName, int locationsBaseType, int locationsBaseUid)
	{
		bool result = false;
		this.gis.CreatePropertyFilter(ResourceStrings.ce(-281252452), string.Format(ResourceStrings.ce(-281252431), locationsBaseType, locationsBaseUid));
		if (this.gis.ScanOverlay(listName, overlay, ResourceStrings.ce(-281252452), string.Empty) > 0)
		{
			result = true;
		}
		return result;
	}

	/// <summary>
	/// Scans the overlay for items matching reference. Exactly one match returns true with its type
	/// and dataset. Several matches empty the list and return false. No match returns false with
	/// both outputs left at 0.
	/// </summary>
	private bool CheckForDataset(short overlay, string reference, string listName, out int datasetType, out int datasetUid)
	{
		bool result = false;
		datasetType = 0;
		datasetUid = 0;
		this.gis.CreatePropertyFilter(ResourceStrings.ce(-281252781), string.Format(ResourceStrings.ce(-281252768), reference));
		int matchCount = this.gis.ScanOverlay(listName, overlay, ResourceStrings.ce(-281252781), string.Empty);
		if (matchCount == 1)
		{
			this.gis.OpenList(listName, 0);
			datasetType = this.gis.GetInt(0, 0, ResourceStrings.ce(-281252457));
			datasetUid = this.gis.GetDataset();
			result = true;
		}
		else if (matchCount > 1)
		{
			this.gis.EmptyList(listName);
		}
		return result;
	}

	/// <summary>
	/// Deserializes the JSON connection, tests a connection for one of two database types and only
	/// then sets db. An unknown type shows a message and requests Application.Exit, and an
	/// exception shows its message; both cases return false.
	/// </summary>
	private bool IsValid(string connection)
	{
		bool result = false;
		if (!string.IsNullOrWhiteSpace(connection))
		{
			try
			{
				DbGeneric.JsConnection jsConnection = DbGeneric.JsConnection.Deserialize(connection);
				string databaseType = jsConnection.DatabaseType;
				if (databaseType == ResourceStrings.ce(-281252748))
				{
					DbSqlServer sqlServer = new DbSqlServer(jsConnection.Server, jsConnection.WindowsAuthentication, jsConnection.User, jsConnection.UnencryptedPassword(), jsConnection.Database);
					if (sqlServer.CanConnectToDatabase())
					{
						// Schema is set only after the connection test succeeds.
						sqlServer.Schema = jsConnection.Schema;
						this.db = new RcDb(sqlServer);
						result = true;
					}
				}
				else if (databaseType == ResourceStrings.ce(-281252860))
				{
					DbSQLite sqlite = new DbSQLite();
					if (sqlite.CanConnectToDatabase(jsConnection.Database))
					{
						this.db = new RcDb(sqlite);
						result = true;
					}
				}
				else
				{
					MessageBox.Show(string.Format(ResourceStrings.ce(-281252841), jsConnection.DatabaseType), ResourceStrings.ce(-281252814), MessageBoxButtons.OK, MessageBoxIcon.Hand);
					Application.Exit();
				}
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, ResourceStrings.ce(-281252814), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
		}
		return result;
	}

	private bool IsEngine()
	{
		try
		{
			this.gis = new SISClass();
		}
		catch (Exception ex)
		{
			this.ShowToolTip(string.Format(ResourceStrings.ce(-281252654), ex.Message));
			Application.Exit();
		}
		// The licence result is also the return value; the app data folders are set only when it
		// passes.
		bool flag = Licence.CheckFor(this.gis, ResourceStrings.ce(-281252639));
		if (flag)
		{
			this.gis.SetInt(7, 0, ResourceStrings.ce(-281252623), Convert.ToInt32(true));
			int releaseMajor = this.gis.GetInt(2, 0, ResourceStrings.ce(-281252728));
			int releaseMinor = this.gis.GetInt(2, 0, ResourceStrings.ce(-281252701));
			// Both folders use the same format with the engine's major and minor release, so each
			// release gets its own folder.
			DbGeneric.AppDataRoamingFolder = string.Format(ResourceStrings.ce(-281252682), Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), releaseMajor, releaseMinor);
			DbGeneric.AppDataLocalFolder = string.Format(ResourceStrings.ce(-281252682), Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), releaseMajor, releaseMinor);
		}
		return flag;
	}

	/// <summary>
	/// Reads the engine status into rstat. Zero returns true. Any other value returns false and is
	/// reported unless it equals allowedStatus; with the 0 passed here, every nonzero status is
	/// reported.
	/// </summary>
	private bool AreSets(SIS sisEngine, string description, int allowedStatus)
	{
		bool result = false;
		this.rstat = (short)sisEngine.GetInt(2, 0, ResourceStrings.ce(-281251982));
		if (this.rstat == 0)
		{
			result = true;
		}
		else if (this.rstat != allowedStatus)
		{
			EventNotifier.ShowNotification(string.Format(ResourceStrings.ce(-281252096), description, this.rstat, sisEngine.GetErrorString(this.rstat)), EventLogEntryType.Error);
		}
		return result;
	}

	/// <summary>
	/// Each step is wrapped on its own so a failure in logging or in the tooltip still reaches
	/// Environment.Exit(8), which ends the process without returning to the caller.
	/// </summary>
	private void ProcessError(string message)
	{
		try
		{
			Common.LogFileWrite(this.logFilePath, string.Format(ResourceStrings.ce(-281252049), message), true);
		}
		catch
		{
		}
		try
		{
			Common.LogFileWrite(this.logFilePath, ResourceStrings.ce(-281252033), true);
		}
		catch
		{
		}
		try
		{
			this.ShowToolTip(ResourceStrings.ce(-281251882));
		}
		catch
		{
		}
		Environment.Exit(8);
	}

	/// <summary>
	/// Shows the balloon with a 1000 ms timeout; each call replaces the text on the one tray icon.
	/// </summary>
	private void ShowToolTip(string text)
	{
		this.trayBar.BalloonTipText = text;
		this.trayBar.ShowBalloonTip(1000);
	}

	protected override void Dispose(bool disposing)
	{
		if (disposing && this.components != null)
		{
			this.components.Dispose();
		}
		base.Dispose(disposing);
	}

	/// <summary>
	/// Creates the tray icon, visible at once, and hooks up the Load handler that starts all the
	/// work.
	/// </summary>
	private void InitializeComponent()
	{
		this.trayBar = new NotifyIcon();
		this.SuspendLayout();
		this.trayBar.Text = ResourceStrings.ce(-281252814);
		this.trayBar.Visible = true;
		this.AutoScaleDimensions = new SizeF(6f, 13f);
		this.AutoScaleMode = AutoScaleMode.Font;
		this.ClientSize = new Size(281, 133);
		this.Name = ResourceStrings.ce(-281251952);
		this.ShowInTaskbar = false;
		this.Text = ResourceStrings.ce(-281251952);
		this.Load += new EventHandler(this.RouteCostCalculatorForm_Load);
		this.ResumeLayout(false);
	}
}
