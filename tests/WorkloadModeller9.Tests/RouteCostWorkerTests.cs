using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using Newtonsoft.Json;
using TalbenorSISEngine;
using Talbenor.WorkloadModeller.Database;
using Xunit;

/// <summary>
/// The route-cost worker as 020 starts it. Its hidden strings are placeholders that hand
/// back the id as text, so the RcDb argument, the parameter, property and list names below are
/// those ids. One class: the tests share the worker's static folders and its message boxes.
/// </summary>
public class RouteCostWorkerTests : IDisposable
{
	const string RcDbArgument = "---281253561:calc.swd";
	const string Title = "-281252814|";
	const string MaxCost = "-281252395", NearestMode = "-281252379", NearestOn = "-281252357", ErodeWidth = "-281252480";

	readonly string folder = Path.Combine(Path.GetTempPath(), "wm9-" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
	readonly string rcd;
	readonly RcDb db;

	public RouteCostWorkerTests()
	{
		Directory.CreateDirectory(folder);
		rcd = folder + "calc.rcd";
		var file = new DbSQLite();
		Assert.True(file.CreateDatabase(DbSQLite.DbType.RouteCostDatabase, rcd), file.ExceptionMessage);
		db = new RcDb(file);
	}

	public void Dispose() => Directory.Delete(folder, true);

	static readonly BindingFlags Private = BindingFlags.Instance | BindingFlags.NonPublic;

	void Sql(string sql)
	{
		using (var c = new SQLiteConnection("Data Source=" + rcd))
		using (var command = new SQLiteCommand(sql, c))
		{
			c.Open();
			command.ExecuteNonQuery();
		}
	}

	DataRowCollection Rows(string sql)
	{
		var table = new DataTable();
		using (var adapter = new SQLiteDataAdapter(sql, "Data Source=" + rcd))
			adapter.Fill(table);
		return table.Rows;
	}

	/// <summary>
	/// One task from "Hub A" to the locations of overlay 2 by expression 1, the parameters, and the
	/// swd whose document property holds the RcDb's connection. The hub is on overlays 0 and 1.
	/// </summary>
	void Schedule(string parameters, params int[] locations)
	{
		Assert.True(db.InsertRoutingExpression("Car", "speed"));
		Assert.True(db.InserCalcProgressRecord(1, "Hub A", 0, 0, 2));
		Sql("INSERT INTO RcParameter (Name, Value) VALUES " + parameters);
		object hub = new { type = "point", points = new[] { new[] { 0.0, 0.0 } } };
		var swd = new
		{
			props = new Dictionary<string, string> { ["-281253615"] = new DbGeneric.JsConnection { DatabaseType = "-281252860", Database = rcd }.Serialize() },
			overlays = new object[]
			{
				new { name = "Hubs", items = new[] { hub } },
				new { name = "Bases", items = new[] { hub } },
				new { name = "Locations", items = locations.Select(id => new { type = "point", points = new[] { new[] { 100.0 * id, 0.0 } }, props = new Dictionary<string, int> { ["-281253797"] = id } }) }
			}
		};
		File.WriteAllText(folder + "-281253519calc.swd", JsonConvert.SerializeObject(swd));
	}

	/// <summary>The worker behind its licence check, on an engine of the test's, with the folder IsEngine would set.</summary>
	void RunBehindTheCheck(SISClass engine)
	{
		using (var form = new RouteCostCalculatorForm(new[] { RcDbArgument }))
		{
			typeof(RouteCostCalculatorForm).GetField("gis", Private).SetValue(form, engine);
			DbGeneric.AppDataLocalFolder = folder;
			try
			{
				typeof(RouteCostCalculatorForm).GetMethod("CalculateRouteCosts", Private).Invoke(form, null);
			}
			catch (TargetInvocationException e)
			{
				ExceptionDispatchInfo.Capture(e.InnerException).Throw();
			}
		}
	}

	[Fact] // Started without its RcDb it stops at once; with it, the engine refuses the licence and it stops
	public void StartStopsWithoutArgumentAndOnTheRefusedLicence()
	{
		using (var boxes = new MessageBoxes())
		using (var bare = new RouteCostCalculatorForm(new string[0]))
		using (var form = new RouteCostCalculatorForm(new[] { RcDbArgument, "--NumThreads:4" }))
		{
			bare.Show();
			Assert.Null(typeof(RouteCostCalculatorForm).GetField("gis", Private).GetValue(bare));
			form.Show();
			var engine = (SISClass)typeof(RouteCostCalculatorForm).GetField("gis", Private).GetValue(form);
			Assert.Empty(engine.Host.Calls); // nothing asked of the engine past its licence check
			Assert.Equal(new[] { Title + "-281253543", Title + "-281252582" }, boxes.Texts);
		}
	}

	[Fact] // Behind the check: one task routed by the engine's route matrix
	public void TaskRoutedByMatrixIsSavedAndMarkedComplete()
	{
		Schedule($"('{MaxCost}', '30'), ('{ErodeWidth}', '50')", 1);
		Sql("INSERT INTO RcCoincidentLocation VALUES ('1', '7', 2), ('1', '8', 3)");
		var engine = new SISClass();
		object[] asked = null;
		engine.Host.Answers["GisRouteMatrix$"] = a =>
		{
			asked = a;
			return "{\"Routes\":[{\"StartReference\":\"Hub A\",\"EndReference\":\"1\",\"Cost\":\"12.5\",\"Distance\":3000}]}";
		};
		RunBehindTheCheck(engine);

		Assert.Equal("speed", asked[2]);
		Assert.Equal(12.5, db.GetRouteCost("Hub A", "1", 1, 0, out double distance));
		Assert.Equal(3000, distance);
		Assert.Equal(12.5, db.GetRouteCost("Hub A", "7", 1, 0, out distance)); // the incident coincident on overlay 2
		Assert.Equal(2, Rows("SELECT * FROM RcRouteCost").Count);
		Assert.Empty(Rows("SELECT * FROM RcUnroutedPoint"));
		Assert.Equal("2|1|1", string.Join("|", Rows("SELECT Status, Locations, Routed FROM RcCalcProgress")[0].ItemArray));
		Assert.Contains("-281253097", File.ReadAllText(folder + "-281253519calc.-281253511")); // the log beside the swd
	}

	[Fact] // Behind the check, nearest-location mode: each location the engine cannot route is kept as unrouted
	public void UnroutedLocationsAreSavedWithTheTask()
	{
		Schedule($"('{MaxCost}', '30'), ('{NearestMode}', '{NearestOn}')", 1, 2);
		var engine = new SISClass();
		RunBehindTheCheck(engine);

		Assert.Equal(2, engine.Host.Calls.Count(c => c.StartsWith("Request GisMeasureRoute#(0, 0, 0, ") && c.Contains("\"speed\"")));
		Assert.Equal(3, engine.Host.Document.Overlays.Count); // each internal route overlay removed again
		Assert.Equal(new[] { "Hub A|1|1", "Hub A|2|1" }, Rows("SELECT * FROM RcUnroutedPoint ORDER BY PointReference").Cast<DataRow>().Select(r => string.Join("|", r.ItemArray)));
		Assert.Empty(Rows("SELECT * FROM RcRouteCost"));
		Assert.Equal("2|2|0", string.Join("|", Rows("SELECT Status, Locations, Routed FROM RcCalcProgress")[0].ItemArray));
	}

	[Fact] // Without a maximum cost and a routing mode the worker stops and leaves the task queued
	public void IncompleteRoutingOptionsLeaveTheTaskQueued()
	{
		Schedule($"('{MaxCost}', '30')", 1);
		using (var boxes = new MessageBoxes())
		{
			RunBehindTheCheck(new SISClass());
			Assert.Equal(new[] { Title + "-281252524" }, boxes.Texts);
		}
		db.GetProgress(out int notDone, out int current, out int done, out double seconds);
		Assert.Equal(1, notDone);
	}
}
