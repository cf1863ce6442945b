using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;

/// <summary>
/// The main database answering with the rows a test gives, for the jobs whose writers run here
/// while their database (SQL Server or Access) cannot be had. Each query answers from Tables by
/// its Select value (no rows when none are given); every table counts one row; the other members
/// a job calls answer from the fields below; anything else throws NotSupportedException, as
/// DbGeneric does.
/// </summary>
sealed class GivenDatabase : DbGeneric
{
    public readonly Dictionary<Select, DataTable> Tables = new Dictionary<Select, DataTable>();
    public readonly List<string> TableNames = new List<string>();
    public DataTable DayChart;
    public readonly List<string> Calls = new List<string>();

    public GivenDatabase()
    {
        databaseName = "given";
    }

    public override string Description => "given rows";
    public override bool CanConnectToDatabase() => true;
    public override string JsonConnection => "{}";
    public override string DatabaseType => DatabaseTypeSqlServer;
    public override DbConnection NewConnection() => throw NotSupported();
    public override string QualifiedName(string tableName) => tableName;

    public override DataTable GetData(Select select, string parameter1 = "", string parameter2 = "")
    {
        Calls.Add("GetData " + select + " " + parameter1);
        return Tables.TryGetValue(select, out DataTable table) ? table.Copy() : new DataTable();
    }

    public override int Count(Count count, string parameter1 = "", string parameter2 = "") => 1;
    public override bool IsPrescribed(string table) => false;

    public override bool CreateTable(Desktop sis, TableType tableType, string tableName, string tableFrom = "")
    {
        Calls.Add("CreateTable " + tableType);
        createdTableOrView = tableType + "1";
        return true;
    }

    public override List<string> IaaTableList() => new List<string>(TableNames);
    public override string CreateFilteredView(Desktop sis, string tableName, bool viewOfCallSigns, string nameOfView) => string.Empty;
    public override void DropView(string viewName) => Calls.Add("DropView " + viewName);
    public override void DropTable(string tableName) => Calls.Add("DropTable " + tableName);
    public override int Delete(Delete delete, object parameter1 = null, object parameter2 = null)
    {
        Calls.Add("Delete " + delete + " " + parameter1);
        return 1;
    }
    public override bool CreateTable(string newTable, string existingViewOrTable)
    {
        Calls.Add("CreateTable " + newTable);
        return true;
    }

    public override DataTable UuDayChartQuery(string callouts, string resourceInfoTable, DateTime dayOfInterest, bool includeNotMobilised)
    {
        Calls.Add("UuDayChartQuery " + callouts + " " + resourceInfoTable);
        return DayChart.Copy();
    }

    /// <summary>A table with the given columns (all text unless a value says otherwise) and rows.</summary>
    public static DataTable Table(string[] columns, params object[][] rows)
    {
        DataTable table = new DataTable();
        for (int i = 0; i < columns.Length; i++)
            table.Columns.Add(columns[i], rows.Length > 0 && rows[0][i] != null && rows[0][i] != DBNull.Value ? rows[0][i].GetType() : typeof(string));
        foreach (object[] row in rows)
            table.Rows.Add(row);
        return table;
    }
}
