using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Globalization;

namespace Talbenor.WorkloadModeller.Database
{
    /// <summary>
    /// The route-cost database: the routing expressions and the vehicle classes they serve, the
    /// calculation schedule the route-cost worker takes its tasks from, the route costs it writes,
    /// the points it could not route or snap, and the calculation parameters. It works through
    /// plain parameterised SQL on a SQLite file (DbSQLite) or a SQL Server schema (DbSqlServer).
    /// </summary>
    public class RcDb
    {
        public const string RouteCostTable = "RcRouteCost";
        private const string ExpressionTable = "RcRoutingExpression";
        private const string VehicleMappingTable = "RcRoutingVehicleMapping";
        private const string ProgressTable = "RcCalcProgress";
        private const string UnroutedTable = "RcUnroutedPoint";
        private const string UnsnappedTable = "RcUnsnappedPoint";
        private const string CoincidentTable = "RcCoincidentLocation";
        private const string ParameterTable = "RcParameter";

        /// <summary>
        /// Status of a calculation task.
        /// </summary>
        private const int TaskNotDone = 0;
        private const int TaskCurrent = 1;
        private const int TaskDone = 2;

        private readonly DbGeneric database;
        private DbConnection transactionConnection;
        private DbTransaction transaction;
        private string lastError;

        public RcDb(DbGeneric database)
        {
            this.database = database;
        }

        public string ExceptionMessage
        {
            get { return lastError; }
        }

        /// <summary>
        /// The name the calculation is known by: the Project parameter, else the database's name
        /// (a SQLite file's name without its folder and extension).
        /// </summary>
        public string Project
        {
            get { return GetParameter("Project", database is DbSQLite file ? file.Project : database.DatabaseName); }
        }

        /// <summary>
        /// The JSON that reopens the database, kept in a saved calculation and the SIS profile.
        /// </summary>
        public string JsonConnection
        {
            get { return database.JsonConnection; }
        }

        /// <summary>
        /// The kind of routing the costs were calculated for and the version of the calculation,
        /// as LoadTypeAndVersion read them.
        /// </summary>
        public string RoutingType { get; private set; } = string.Empty;
        public string Version { get; private set; } = string.Empty;

        /// <summary>
        /// Reads the RoutingType and Version parameters.
        /// </summary>
        public void LoadTypeAndVersion()
        {
            RoutingType = GetParameter("RoutingType", string.Empty);
            Version = GetParameter("Version", string.Empty);
        }

        #region Statements
        private string T(string table)
        {
            return database.QualifiedName(table);
        }

        /// <summary>
        /// Runs a statement with its parameters, named @p0, @p1 ... in order, inside the open
        /// transaction when there is one.
        /// </summary>
        private T Run<T>(string sql, Func<DbCommand, T> action, params object[] values)
        {
            DbConnection connection = transactionConnection ?? database.NewConnection();
            try
            {
                if (connection.State != ConnectionState.Open)
                {
                    connection.Open();
                }
                using (DbCommand command = connection.CreateCommand())
                {
                    command.CommandText = sql;
                    command.Transaction = transaction;
                    for (int i = 0; i < values.Length; i++)
                    {
                        DbParameter parameter = command.CreateParameter();
                        parameter.ParameterName = "@p" + i;
                        parameter.Value = values[i] ?? DBNull.Value;
                        command.Parameters.Add(parameter);
                    }
                    return action(command);
                }
            }
            finally
            {
                if (transactionConnection == null)
                {
                    connection.Dispose();
                }
            }
        }

        private int NonQuery(string sql, params object[] values)
        {
            return Run(sql, c => c.ExecuteNonQuery(), values);
        }

        private object Scalar(string sql, params object[] values)
        {
            object result = Run(sql, c => c.ExecuteScalar(), values);
            return result == DBNull.Value ? null : result;
        }

        private DataTable Query(string sql, params object[] values)
        {
            return Run(sql, c =>
            {
                DataTable table = new DataTable();
                using (DbDataReader reader = c.ExecuteReader())
                {
                    table.Load(reader);
                }
                return table;
            }, values);
        }

        private bool TryNonQuery(string sql, params object[] values)
        {
            lastError = null;
            try
            {
                NonQuery(sql, values);
                return true;
            }
            catch (DbException ex)
            {
                lastError = ex.Message;
                return false;
            }
        }
        #endregion

        #region Tables
        /// <summary>
        /// Creates the route-cost tables; false, with the reason in ExceptionMessage, when one
        /// fails.
        /// </summary>
        public bool CreateTables()
        {
            bool sqlite = database is DbSQLite;
            string id = sqlite ? "INTEGER PRIMARY KEY AUTOINCREMENT" : "INT IDENTITY(1,1) PRIMARY KEY";
            string text = sqlite ? "TEXT" : "NVARCHAR(255)";
            string[] tables =
            {
                $"CREATE TABLE {T(ExpressionTable)} (ExpressionId {id}, Name {text} NOT NULL, Expression {text} NOT NULL)",
                $"CREATE TABLE {T(VehicleMappingTable)} (VehicleClassId INT NOT NULL, ExpressionId INT NOT NULL)",
                $"CREATE TABLE {T(ProgressTable)} (TaskId {id}, ExpressionId INT NOT NULL, HubLayer {text} NOT NULL, FirstItem INT NOT NULL, LastItem INT NOT NULL, " +
                    "OverlaySlot INT NOT NULL, Status INT NOT NULL, CalculationSeconds FLOAT, SaveSeconds FLOAT, TaskSeconds FLOAT, Locations INT, Routed INT)",
                $"CREATE TABLE {T(RouteCostTable)} (StartReference {text} NOT NULL, EndReference {text} NOT NULL, Expression {text} NOT NULL, Cost FLOAT, Distance FLOAT, " +
                    "PRIMARY KEY (StartReference, EndReference, Expression))",
                $"CREATE TABLE {T(UnroutedTable)} (OriginReference {text}, PointReference {text}, Reason INT)",
                $"CREATE TABLE {T(UnsnappedTable)} (Name {text}, X FLOAT, Y FLOAT, OverlayId INT)",
                $"CREATE TABLE {T(CoincidentTable)} (LocationReference {text} NOT NULL, IncidentReference {text} NOT NULL, Overlay INT NOT NULL)",
                $"CREATE TABLE {T(ParameterTable)} (Name {text} NOT NULL PRIMARY KEY, Value {text})"
            };
            foreach (string sql in tables)
            {
                if (!TryNonQuery(sql))
                {
                    return false;
                }
            }
            return true;
        }

        public void CloseDatabase()
        {
            if (transaction != null)
            {
                TransactionRollBack();
            }
            database.CloseConnection();
        }
        #endregion

        #region Transactions
        /// <summary>
        /// The statements up to TransactionCommit run in one transaction on one connection.
        /// </summary>
        public void TransactionStart()
        {
            transactionConnection = database.NewConnection();
            transactionConnection.Open();
            transaction = transactionConnection.BeginTransaction();
        }

        public void TransactionCommit()
        {
            transaction.Commit();
            EndTransaction();
        }

        public void TransactionRollBack()
        {
            transaction.Rollback();
            EndTransaction();
        }

        private void EndTransaction()
        {
            transaction.Dispose();
            transaction = null;
            transactionConnection.Dispose();
            transactionConnection = null;
        }
        #endregion

        #region Parameters and expressions
        /// <summary>
        /// A calculation parameter, or the default when it is not set.
        /// </summary>
        public string GetParameter(string name, string defaultValue)
        {
            object value = Scalar($"SELECT Value FROM {T(ParameterTable)} WHERE Name = @p0", name);
            return value == null ? defaultValue : value.ToString();
        }

        /// <summary>
        /// Sets a calculation parameter, replacing an earlier value.
        /// </summary>
        public bool SetParameter(string name, string value)
        {
            return TryNonQuery($"DELETE FROM {T(ParameterTable)} WHERE Name = @p0", name)
                && TryNonQuery($"INSERT INTO {T(ParameterTable)} (Name, Value) VALUES (@p0, @p1)", name, value);
        }

        /// <summary>
        /// The routing expressions, columns Name, Expression and ExpressionId in that order: every
        /// expression, or only those that serve a vehicle class.
        /// </summary>
        public DataTable GetRoutingExpressions(bool allExpressions)
        {
            string sql = allExpressions
                ? $"SELECT Name, Expression, ExpressionId FROM {T(ExpressionTable)} ORDER BY ExpressionId"
                : $"SELECT Name, Expression, ExpressionId FROM {T(ExpressionTable)} WHERE ExpressionId IN (SELECT ExpressionId FROM {T(VehicleMappingTable)}) ORDER BY ExpressionId";
            return Query(sql);
        }

        /// <summary>
        /// The expression of an id; empty when there is none.
        /// </summary>
        public string GetRoutingExpression(int expressionId)
        {
            object value = Scalar($"SELECT Expression FROM {T(ExpressionTable)} WHERE ExpressionId = @p0", expressionId);
            return value == null ? string.Empty : value.ToString();
        }

        public bool InsertRoutingExpression(string name, string expression)
        {
            return TryNonQuery($"INSERT INTO {T(ExpressionTable)} (Name, Expression) VALUES (@p0, @p1)", name, expression);
        }

        /// <summary>
        /// Routes a vehicle class (-1 for every class) by an expression.
        /// </summary>
        public bool InsertRoutingVehicleMapping(int vehicleClassId, int expressionId)
        {
            return TryNonQuery($"INSERT INTO {T(VehicleMappingTable)} (VehicleClassId, ExpressionId) VALUES (@p0, @p1)", vehicleClassId, expressionId);
        }

        /// <summary>
        /// The expression a vehicle class is routed by: its own mapping before the one for every
        /// class; 0 when there is neither.
        /// </summary>
        public int GetRoutingExpressionId(int vehicleClassId)
        {
            object value = Scalar($"SELECT ExpressionId FROM {T(VehicleMappingTable)} WHERE VehicleClassId = @p0 OR VehicleClassId = -1 ORDER BY VehicleClassId DESC", vehicleClassId);
            return value == null || value == DBNull.Value ? 0 : Convert.ToInt32(value);
        }
        #endregion

        #region Calculation schedule
        /// <summary>
        /// Schedules the routes from a hub layer to the items first to last of an overlay by an
        /// expression.
        /// </summary>
        public bool InserCalcProgressRecord(int expressionId, string hubLayer, int firstItem, int lastItem, int overlaySlot)
        {
            return TryNonQuery($"INSERT INTO {T(ProgressTable)} (ExpressionId, HubLayer, FirstItem, LastItem, OverlaySlot, Status) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                expressionId, hubLayer, firstItem, lastItem, overlaySlot, TaskNotDone);
        }

        /// <summary>
        /// Takes the next task not yet done and marks it current: the hub layer the routes start
        /// from, the expression, the overlay of the locations and the range of its items. False
        /// when none is left; isLastTask tells whether this was the last one.
        /// </summary>
        public bool GetCalculationTask(out string startReference, out int expressionId, out int locationsOverlay, out int firstItem, out int lastItem, out bool isLastTask)
        {
            startReference = null;
            expressionId = locationsOverlay = firstItem = lastItem = -1;
            isLastTask = false;
            DataTable tasks = Query($"SELECT TaskId, HubLayer, ExpressionId, OverlaySlot, FirstItem, LastItem FROM {T(ProgressTable)} WHERE Status = @p0 ORDER BY TaskId", TaskNotDone);
            if (tasks.Rows.Count == 0)
            {
                return false;
            }
            DataRow task = tasks.Rows[0];
            NonQuery($"UPDATE {T(ProgressTable)} SET Status = @p0 WHERE TaskId = @p1", TaskCurrent, task["TaskId"]);
            startReference = task["HubLayer"].ToString();
            expressionId = Convert.ToInt32(task["ExpressionId"]);
            locationsOverlay = Convert.ToInt32(task["OverlaySlot"]);
            firstItem = Convert.ToInt32(task["FirstItem"]);
            lastItem = Convert.ToInt32(task["LastItem"]);
            isLastTask = tasks.Rows.Count == 1;
            return true;
        }

        /// <summary>
        /// Marks a task done with its timings (seconds) and counts.
        /// </summary>
        public void MarkCalculationTaskCompete(string startReference, int expressionId, int locationsOverlay, int firstItem, double calculationSeconds, double saveSeconds, double taskSeconds, int locations, int routed)
        {
            NonQuery($"UPDATE {T(ProgressTable)} SET Status = @p0, CalculationSeconds = @p1, SaveSeconds = @p2, TaskSeconds = @p3, Locations = @p4, Routed = @p5 " +
                "WHERE HubLayer = @p6 AND ExpressionId = @p7 AND OverlaySlot = @p8 AND FirstItem = @p9",
                TaskDone, calculationSeconds, saveSeconds, taskSeconds, locations, routed, startReference, expressionId, locationsOverlay, firstItem);
        }

        /// <summary>
        /// How many tasks are not done, current and done, and the mean seconds a done task took.
        /// </summary>
        public void GetProgress(out int notDone, out int current, out int done, out double averageSeconds)
        {
            notDone = current = done = 0;
            foreach (DataRow row in Query($"SELECT Status, COUNT(*) FROM {T(ProgressTable)} GROUP BY Status").Rows)
            {
                int count = Convert.ToInt32(row[1]);
                switch (Convert.ToInt32(row[0]))
                {
                    case TaskNotDone: notDone = count; break;
                    case TaskCurrent: current = count; break;
                    case TaskDone: done = count; break;
                }
            }
            object mean = Scalar($"SELECT AVG(TaskSeconds) FROM {T(ProgressTable)} WHERE Status = @p0", TaskDone);
            averageSeconds = mean == null ? 0.0 : Convert.ToDouble(mean);
        }

        /// <summary>
        /// The hub layers (bases) the schedule holds.
        /// </summary>
        public List<string> GetBasesInCalcSchedule()
        {
            List<string> bases = new List<string>();
            foreach (DataRow row in Query($"SELECT DISTINCT HubLayer FROM {T(ProgressTable)} ORDER BY HubLayer").Rows)
            {
                bases.Add(row[0].ToString());
            }
            return bases;
        }
        #endregion

        #region Route costs
        /// <summary>
        /// Keeps the cost and distance of a route, replacing an earlier one.
        /// </summary>
        public void InsertUpdateRouteCost(string startReference, string endReference, string expression, string cost, double distance)
        {
            double value = double.Parse(cost, CultureInfo.CurrentCulture);
            if (NonQuery($"UPDATE {T(RouteCostTable)} SET Cost = @p0, Distance = @p1 WHERE StartReference = @p2 AND EndReference = @p3 AND Expression = @p4",
                value, distance, startReference, endReference, expression) == 0)
            {
                NonQuery($"INSERT INTO {T(RouteCostTable)} (StartReference, EndReference, Expression, Cost, Distance) VALUES (@p0, @p1, @p2, @p3, @p4)",
                    startReference, endReference, expression, value, distance);
            }
        }

        /// <summary>
        /// The cost of a route by an expression and its distance; -1 for both when it was not
        /// calculated. The time of the journey does not change the cost kept.
        /// </summary>
        public double GetRouteCost(string startReference, string endReference, int expressionId, double time, out double distance)
        {
            DataTable costs = Query($"SELECT Cost, Distance FROM {T(RouteCostTable)} WHERE StartReference = @p0 AND EndReference = @p1 AND Expression = @p2",
                startReference, endReference, expressionId.ToString(CultureInfo.InvariantCulture));
            if (costs.Rows.Count == 0)
            {
                distance = -1.0;
                return -1.0;
            }
            distance = Convert.ToDouble(costs.Rows[0][1]);
            return Convert.ToDouble(costs.Rows[0][0]);
        }

        public void InsertUnroutedPoint(string originReference, string pointReference, int reason)
        {
            NonQuery($"INSERT INTO {T(UnroutedTable)} (OriginReference, PointReference, Reason) VALUES (@p0, @p1, @p2)", originReference, pointReference, reason);
        }

        public void InsertUnSnappedPoint(string name, double x, double y, int overlayId)
        {
            NonQuery($"INSERT INTO {T(UnsnappedTable)} (Name, X, Y, OverlayId) VALUES (@p0, @p1, @p2, @p3)", name, x, y, overlayId);
        }

        /// <summary>
        /// The locations other incidents share, whose costs are copied to those incidents.
        /// </summary>
        public HashSet<string> CoincidentLocations()
        {
            HashSet<string> locations = new HashSet<string>();
            foreach (DataRow row in Query($"SELECT DISTINCT LocationReference FROM {T(CoincidentTable)}").Rows)
            {
                locations.Add(row[0].ToString());
            }
            return locations;
        }

        /// <summary>
        /// The incidents of an overlay that share a location.
        /// </summary>
        public List<string> IncidentsCoincidentWith(string locationReference, int overlay)
        {
            List<string> incidents = new List<string>();
            foreach (DataRow row in Query($"SELECT IncidentReference FROM {T(CoincidentTable)} WHERE LocationReference = @p0 AND Overlay = @p1", locationReference, overlay).Rows)
            {
                incidents.Add(row[0].ToString());
            }
            return incidents;
        }
        #endregion
    }
}
