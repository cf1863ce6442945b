Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Talbenor.RoutingTools.Common

Public Class RouteCostDatabase

#Region "  Declarations "
    ''' <summary>  The SQLite database connection object. </summary>
    Private _Cn As SQLiteConnection

    ''' <summary>  The fully qualified file name of the SQLite database file. </summary>
    Private _DbFileName As String


    ''' <summary>  the name of the database </summary>
    Private _DbName As String

    ''' <summary> If a transaction has been started on the current connection
    ''' then the calling class deals with committing the changes so we do not want to 
    ''' close the connection after an individual commit and we do not want the connection 
    ''' to be re-opened for individual commands </summary>
    Private _InTransaction As Boolean = False

    ''' <summary> If transaction has been started then _Transaction is the transaction object </summary>
    Private _Transaction As SQLiteTransaction

    ''' <summary> The command object to use when inSide a transaction routine to insert records </summary>
    Private _TransactionCmd As SQLiteCommand

    ''' <summary> The connection object used by the ReaderOpen/close methods</summary>
    Private _RdrCn As SQLiteConnection = Nothing

    ''' <summary>the data reader </summary>
    Private _Rdr As SQLiteDataReader = Nothing

    Private _rdrCmd As SQLiteCommand = Nothing

    Private _LastException As String = Nothing

    Private _ConnectionSharedForThread As Boolean = True
    ' then the caller will close the  connection therefore, do not close connection within this class after a SQL Execute 

    Private _MatchPointsFromFields As String = String.Empty
    Private _MatchPointsToFields As String = String.Empty
#End Region

#Region " IL Interop code to force interop code to load "

    <Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="LoadLibrary")>
    Public Shared Function LoadLibrary(libName As String) As IntPtr
    End Function

#End Region

#Region " Constructor"

    ''' <summary>
    ''' Creates a new SQLite database file and the tables for the given type of database.
    ''' </summary>
    ''' <param name="DbName">The type of database.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal DbName As String)

        Dim RecordsAffected As Integer

        Dim FileName As String = Path.Combine(Loader.AppDataLocalFolder, "Temp", DbName & ".sqlite")
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))

        ' Delete the existing database file if it exists.
        Try
            If File.Exists(FileName) Then File.Delete(FileName)
        Catch
            ' This probably means that the file is open elsewhere, so it cannot be recreated.
            Throw
        End Try

        Dim oCn As New SQLiteConnection
        With oCn
            .ConnectionString = CreateDbString(FileName)
            .Open()
        End With

        ' Store the path to the database file.
        _Cn = oCn
        _DbFileName = FileName
        _DbName = DbName.ToUpper

        ' Create the tables for the type of database.
        Select Case _DbName
            Case "ROUTECOSTSDB"
                ' Create the coordsincline table
                If Not DoSqlCommand("CREATE TABLE coordsincline (pointid TEXT PRIMARY KEY, x DOUBLE, y DOUBLE);", False, RecordsAffected) Then GoTo IsClose
                DoSqlCommand("", False, RecordsAffected)
                DoSqlCommand("", False, RecordsAffected)
                DoSqlCommand("", False, RecordsAffected)
                DoSqlCommand("", False, RecordsAffected)
                DoSqlCommand("", False, RecordsAffected)
            Case ""
            Case "SQLITE_DB"
                If Not DoSqlCommand("SELECT InitSpatialMetadataFull('POINT');", False, RecordsAffected) Then GoTo IsClose
                DoSqlCommand("", False, RecordsAffected)
            Case Else
                Throw New Exception(String.Format("", DbName))
        End Select

IsClose:
        ' Disconect from the database file.
        _Cn.Close()
    End Sub

#End Region

#Region " Non Database"

    Public Property LastException As String
        Get
            Return _LastException
        End Get
        Set(value As String)
            _LastException = value
        End Set
    End Property
#End Region

#Region " Non Spatial Tables "
    Private Function CreateDbString(ByVal DbFileName As String) As String

        Return String.Format("Data Source={0}", DbFileName)

    End Function

    Public Sub CloseDb()
        If _Cn.State = ConnectionState.Open Then
            _Cn.Close()
        End If
        _Cn.Dispose()
        _Cn = Nothing
    End Sub
    Public Sub Delete()
        If _Cn.State = ConnectionState.Open Then
            _Cn.Close()
        End If
        _Cn.Dispose()
        _Cn = Nothing
        Try
            File.Delete(_DbFileName)
        Catch ex As Exception
            _LastException = ex.Message
        End Try
        _DbFileName = String.Empty

    End Sub

#Region "coordsincline specific methods"

    Public Function InsertCoincidentIncNo(PointId As String, CoincidentWith As String) As Boolean
        If Not _DbName = "ROUTECOSTSDB" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Dim RetVal As Boolean = True
        Try
            _LastException = Nothing
            Dim tsql As String = String.Format("{0}VALUES ('{1}','{2}');", "INSERT INTO coordsincline (pointid,coincidentwith) ", PointId.Replace("'", "''"), CoincidentWith.Replace("'", "''"))
            _TransactionCmd.CommandText = String.Format(tsql)
            _TransactionCmd.ExecuteNonQuery()
        Catch ex As Exception
            _LastException = ex.Message
            RetVal = False
        End Try

        Return RetVal

    End Function

    Public Function InsertCoincidentLocation(PointId As String, Easting As Double, Northing As Double) As Boolean
        If Not _DbName = "ROUTECOSTSDB" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Dim RetVal As Boolean = True
        Try
            _LastException = Nothing
            Dim tsql As String = String.Format(CultureInfo.InvariantCulture, "INSERT INTO coordsincline (pointid,x,y) VALUES ('{0}',{1},{2});", PointId.Replace("'", "''"), Easting, Northing)
            _TransactionCmd.CommandText = String.Format(tsql)
            _TransactionCmd.ExecuteNonQuery()
        Catch ex As Exception
            _LastException = ex.Message
            RetVal = False
        End Try

        Return RetVal

    End Function

    Public Function GetPointIdsCoincidentWith(PointId As String) As DataTable
        If Not _DbName = "ROUTECOSTSDB" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Return GetDataTable($"SELECT pointid FROM coordsincline WHERE coincidentwith='{PointId.Replace("'", "''")}'")
    End Function

    Public Function GetLocationsNotRoutedFrom(PointId As String) As DataTable
        If Not _DbName = "ROUTECOSTSDB" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Return GetDataTable($"SELECT x,y,comment FROM coordsincline WHERE pointid='{PointId.Replace("'", "''")}'")
    End Function
#End Region

#Region "Match by distance specific method"
    Public Function AddUnroutedDistanceToTopo(FromId As String, ToX As Double, ToY As Double, Comment As String, Optional Distance As Double = -1, Optional ErrorMargin As Double = 0.0) As Integer
        If Not _DbName = "ROUTECOSTSDB" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Dim Retval As Integer = 0
        Dim Tsql As New StringBuilder
        Tsql.AppendFormat("UPDATE coordsincline SET comment='{0}'", Comment.Replace("'", "''"))
        If Distance >= 0 Then
            Tsql.AppendFormat(CultureInfo.InvariantCulture, ",unroutedroutecost={0}", Distance)
        End If
        Tsql.AppendFormat(" WHERE pointid='{0}' AND  ", FromId.Replace("'", "''"))
        If ErrorMargin <= 0 Then
            Tsql.AppendFormat(CultureInfo.InvariantCulture, "x={0:f2} AND y={1:f2}", ToX, ToY)
        Else
            Tsql.AppendFormat(CultureInfo.InvariantCulture, "x BETWEEN {0} AND {1} AND y BETWEEN {2} AND {3}", ToX - ErrorMargin, ToX + ErrorMargin, ToY - ErrorMargin, ToY + ErrorMargin)
        End If
        DoSqlCommand(Tsql.ToString, True, Retval)
        Return Retval
    End Function

    Public Sub AddCommentForUnableToRouteFrom(FromId As String)
        If Not _DbName = "ROUTECOSTSDB" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Dim Retval As Integer = 0
        DoSqlCommand($"UPDATE coordsincline SET comment='Unable to route' WHERE pointid='{FromId.Replace("'", "''")}'", True, Retval)
    End Sub

    Private Function DoSqlCommand(ByVal SqlCommand As String, ByVal DisplayMessage As Boolean, ByRef RecordsAffected As Integer) As Boolean

        Dim RetVal As Boolean = False
        RecordsAffected = 0
        Dim Cm As SQLiteCommand = Nothing

        Try
            _LastException = Nothing

            ' Open the connection given the supplied connection string.
            If _Cn.State = ConnectionState.Closed Then _Cn.Open()

            ' Create a SQLComand object and assign to the connection.
            Cm = _Cn.CreateCommand

            ' Add the SQL statement to the command object.
            Cm.CommandText = SqlCommand

            ' Execute the SQL statement.
            RecordsAffected = Cm.ExecuteNonQuery()

            RetVal = True

        Catch ex As Exception
            _LastException = ex.Message
            ' Display an error messsage.
            If DisplayMessage = True Then
                MessageBox.Show(ex.Message, "Spatial Information System", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            ' Close the connection to the database.
            If Not IsNothing(Cm) Then Cm.Dispose()
            If _InTransaction = False Then
                _Cn.Close()
            End If
        End Try


        Return RetVal
    End Function

    ''' <summary>
    ''' Excute a SQL command to return a single value as an object or null if a value was not returned.
    ''' </summary>
    ''' <param name="SQLCommand">The sql command.</param>
    ''' <param name="DisplayMessage">True to displat any exceptions in a messagebox, false for silent operation.</param>
    ''' <returns>A value or null if no result.</returns>
    ''' <remarks></remarks>
    Private Function DoSqlCommand(ByVal SqlCommand As String, ByVal DisplayMessage As Boolean) As Object

        Dim RetVal As Object = Nothing
        Dim Cm As SQLiteCommand = Nothing
        _LastException = Nothing
        Try
            ' Open the connection given the supplied connection string.
            If _Cn.State = ConnectionState.Closed Then _Cn.Open()

            ' Create a SQLComand object and assign to the connection.
            Cm = _Cn.CreateCommand

            ' Add the SQL statement to the command object.
            Cm.CommandText = SqlCommand

            ' Execute the SQL statement.
            RetVal = Cm.ExecuteScalar()


            If IsDBNull(RetVal) Then RetVal = Nothing

        Catch ex As Exception
            _LastException = ex.Message
            ' Display an error messsage.
            If DisplayMessage = True Then
                MessageBox.Show(ex.Message, "Spatial Information System", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            If Not IsNothing(Cm) Then Cm.Dispose()
            ' Close the connection to the database.
            If Not _InTransaction Then
                _Cn.Close()
            End If
        End Try

        Return RetVal
    End Function

    Private Function GetDataTable(ByVal SqlStatement As String) As DataTable
        Dim RetVal As New DataTable
        Dim Cm As SQLiteCommand = Nothing

        Try
            _LastException = Nothing
            ' Open the connection given the supplied connection string.
            If _Cn.State = ConnectionState.Closed Then _Cn.Open()

            ' Create a SQLComand object and assign to the connection.
            Cm = _Cn.CreateCommand

            ' Add the SQL statement to the command object.
            Cm.CommandText = SqlStatement
            Cm.CommandType = CommandType.Text
            Cm.CommandTimeout = 0

            ' Execute the SQL statement.
            Dim Dr As SQLiteDataReader = Cm.ExecuteReader
            RetVal.Load(Dr)
            Dr.Close()

        Catch ex As Exception
            _LastException = ex.Message
            ' Display an error messsage.
            MessageBox.Show($"Executing {SqlStatement}: {ex.Message}")
        Finally
            If Not IsNothing(Cm) Then Cm.Dispose()
            ' Close the connection to the database.

            If _InTransaction = False Then
                _Cn.Close()
            End If
        End Try

        Return RetVal
    End Function
#End Region

#End Region

#Region " Slipgeo.sqlite specific methods "

#Region " Transaction Commands "

    ''' <summary>
    ''' Updates a record in the routecost table.
    ''' </summary>
    Public Function UpdateRouteCost(ByVal FromId As String, ByVal ToId As String, ByVal Cost As String, ByVal Distance As String) As Boolean

        If Not _DbName = "ROUTECOSTSDB" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Dim RetVal As Boolean = True
        Dim TSql As String

        Try
            _LastException = Nothing
            TSql = String.Format(
                "UPDATE routecost SET cost={2},distance={3} " &
                "WHERE fromid='{0}' AND toid='{1}';",
                FromId.Replace("'", "''"),
                ToId.Replace("'", "''"),
                Cost,
                Distance)

            _TransactionCmd.CommandText = String.Format(TSql)
            _TransactionCmd.ExecuteNonQuery()

        Catch ex As Exception
            _LastException = ex.Message
            RetVal = False
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Updates the snapped coordinates of a record in the routecost table.
    ''' </summary>
    Public Function UpdateSnappedValues(ByVal FromId As String, ByVal ToId As String, ByVal SnappedFromX As String, ByVal SnappedFromY As String, ByVal SnappedToX As String, ByVal SnappedToY As String) As Boolean

        If Not _DbName = "ROUTECOSTSDB" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Dim RetVal As Boolean = True
        Dim TSql As String

        Try
            _LastException = Nothing
            TSql = String.Format(
                "UPDATE routecost SET snappedfromx={2},snappedfromy={3},snappedtox={4},snappedtoy={5} " &
                "WHERE fromid='{0}' AND toid='{1}';",
                FromId.Replace("'", "''"),
                ToId.Replace("'", "''"),
                SnappedFromX,
                SnappedFromY,
                SnappedToX,
                SnappedToY)

            _TransactionCmd.CommandText = String.Format(TSql)
            _TransactionCmd.ExecuteNonQuery()

        Catch ex As Exception
            _LastException = ex.Message
            RetVal = False
        End Try

        Return RetVal

    End Function


    ''' <summary>
    ''' Inserts a record into the coordsunsnapped table.
    ''' </summary>
    Public Function InsertUnsnappedRouteCoords(ByVal FromId As String, ByVal ToId As String, ByVal FromX As Double, ByVal FromY As Double, ByVal ToX As Double, ByVal ToY As Double) As Boolean

        If Not _DbName = "ROUTECOSTSDB" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Dim RetVal As Boolean = True
        Dim TSql As String

        Try
            _LastException = Nothing
            TSql = String.Format(CultureInfo.InvariantCulture,
                "INSERT INTO coordsunsnapped (fromid, toid, fromx,fromy,tox,toy) " &
                "VALUES ('{0}', '{1}', {2}, {3}, {4}, {5});",
                FromId.Replace("'", "''"), ToId.Replace("'", "''"), FromX, FromY, ToX, ToY)

            _TransactionCmd.CommandText = String.Format(TSql)
            _TransactionCmd.ExecuteNonQuery()

        Catch ex As Exception
            _LastException = ex.Message
            RetVal = False
        End Try

        Return RetVal

    End Function



    ''' <summary>
    ''' Inserts a record into the routecost table.
    ''' </summary>
    Public Function InsertRouteCostRecord(ByVal FromId As String, ByVal ToId As String, ByVal Cost As Double, ByVal Distance As Double) As Boolean

        If Not _DbName = "SQLITE_DB" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Dim RetVal As Boolean = True
        Dim TSql As String

        Try
            _LastException = Nothing
            TSql = String.Format(CultureInfo.InvariantCulture, "INSERT INTO routecost (fromid, toid, cost, distance) " &
                                 "VALUES ('{0}', '{1}', {2}, {3});",
                                 FromId.Replace("'", "''"), ToId.Replace("'", "''"), Cost, Distance)

            _TransactionCmd.CommandText = String.Format(TSql)
            _TransactionCmd.ExecuteNonQuery()

        Catch ex As Exception
            _LastException = ex.Message
            RetVal = False
        End Try

        Return RetVal

    End Function


#End Region

#Region " Reader Commands "


    Public Sub TransactionStart()
        _Cn.Close()
        _Cn.Open()
        _Transaction = _Cn.BeginTransaction(IsolationLevel.ReadCommitted)
        _TransactionCmd = _Cn.CreateCommand
        _InTransaction = True
    End Sub

    Public Sub TransactionCommit()
        _Transaction.Commit()
        _TransactionCmd.Dispose()
        _Transaction = Nothing
        _TransactionCmd = Nothing
        _InTransaction = False
    End Sub

    Public Sub TransactionRollBack()
        _Transaction.Rollback()
        _TransactionCmd.Dispose()
        _Transaction = Nothing
        _TransactionCmd = Nothing
        _InTransaction = False
    End Sub


    Public ReadOnly Property Reader As SQLiteDataReader
        Get
            Return _Rdr
        End Get

    End Property


    Public Function ReaderOpen(ByVal SqlStatement As String) As Boolean
        Dim RetVal As Boolean = False

        ' Open the connection given the supplied connection string.
        _RdrCn = New SQLiteConnection(CreateDbString(_DbFileName))
        _RdrCn.Open()

        Try
            _LastException = Nothing
            ' Create a SQLComand object and assign to the connection.
            _rdrCmd = New SQLiteCommand(SqlStatement, _RdrCn)

            ' Execute the SQL statement.
            _Rdr = _rdrCmd.ExecuteReader()

            If _Rdr.HasRows Then
                RetVal = True
            Else
                ReaderClose()
            End If


        Catch ex As Exception
            _LastException = ex.Message
            ' Display an error messsage.
            MessageBox.Show(ex.Message, "Spatial Information System", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If IsNothing(_Rdr) Then
                If Not IsNothing(_rdrCmd) Then _rdrCmd.Dispose()
                _rdrCmd = Nothing
                _RdrCn.Dispose()
                _RdrCn = Nothing
            End If
        End Try

        Return RetVal
    End Function

    Public Sub ReaderClose()
        If Not IsNothing(_Rdr) Then
            If Not _Rdr.IsClosed Then _Rdr.Close()
            _Rdr = Nothing
            _rdrCmd.Dispose()
            _rdrCmd = Nothing
            _RdrCn.Close()
            _RdrCn.Dispose()
            _RdrCn = Nothing
        End If
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Build sql string to create a temp pairs table.
    ''' </summary>
    ''' <param name="TableName">The table name. </param>
    ''' <returns>True or false according to success..</returns>
    ''' <remarks></remarks>
    Private Function CreateMatchPointsTable(TableName As String, FieldList As String, ByRef TableFields As String) As Boolean
        Dim rc As Integer
        If Not _DbName = "" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")

        Dim TSql As New StringBuilder
        Dim RetVal As Boolean = False
        Dim Col As Integer
        Dim Fields As New StringBuilder("")

        TSql.AppendFormat("CREATE TABLE {0} (", TableName)

        Dim Cols() As String = Split(FieldList, ",")
        For Col = 2 To Cols.GetUpperBound(0)
            If Col = 2 Then
                TSql.Append("")
                Fields.Append("")
            Else
                TSql.Append(", ")
                Fields.Append(", ")
                TSql.Append(Left(Cols(Col), Len(Cols(Col)) - 1))
                Fields.Append(Left(Cols(Col), Len(Cols(Col)) - 1))
            End If

            Select Case Right(Cols(Col), 1)
                Case "C"
                    TSql.Append(" PRIMARY KEY ")
                Case "N"
                    TSql.Append("")
                Case "I"
                    TSql.Append(" NOT NULL")
            End Select

        Next Col

        TSql.Append(");")


        If DoSqlCommand(TSql.ToString, False, rc) Then
            DoSqlCommand(String.Format("CREATE INDEX ix{0}pointid ON {0} (pointid)", TableName), False, rc)
            TableFields = Fields.ToString
            RetVal = True
        Else
            RetVal = False
        End If
        Return RetVal
    End Function

    Public Function CreateMatchPointsFromTable(ByVal FieldList As String) As Boolean
        Return CreateMatchPointsTable("pntfrom", FieldList, _MatchPointsFromFields)
    End Function

    Public Function CreateMatchPointsToTable(ByVal FieldList As String) As Boolean
        Return CreateMatchPointsTable("pntto", FieldList, _MatchPointsToFields)
    End Function


    Public Function GetMatchPointsMatches() As DataTable
        Dim TSql As New StringBuilder("SELECT pntfrom.pointid AS pointid1,pntfrom.easting AS easting1,pntfrom.northing AS northing1,")

        Dim Cols() As String = _MatchPointsFromFields.Replace("'", String.Empty).Split(","c)
        Dim Col As Integer

        For Col = 3 To Cols.GetUpperBound(0)
            TSql.AppendFormat("pntfrom.{0} AS onsb{0},", Cols(Col))
        Next

        Dim ToCols() As String = _MatchPointsToFields.Replace("'", String.Empty).Split(","c)
        For ToCol = 3 To ToCols.GetUpperBound(0)
            TSql.AppendFormat("pntto.{0} AS ob{0},", ToCols(ToCol))
        Next
        TSql.Append("pntto.pointid AS pointid2,pntto.easting AS easting2,pntto.northing AS northing2 ")
        TSql.Append("FROM pntfrom,pntto ")
        TSql.Append("WHERE pntfrom.pointid=pntto.pointid ")
        Return GetDataTable(TSql.ToString)

    End Function

    Public Function Insert(TableName As String, FieldNames As String, Values As String) As Boolean
        Dim Rows As Integer
        Return DoSqlCommand(String.Format("INSERT INTO {0} ({1}) VALUES ({2})", TableName, FieldNames, Values), False, Rows)
    End Function

    Public Function InsertMatchPointsFromRecord(Values As String) As Boolean
        If Not _DbName = "" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Return Insert("pntfrom", _MatchPointsFromFields, Values)
    End Function

    Public Function InsertMatchPointsToRecord(Values As String) As Boolean
        If Not _DbName = "" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Return Insert("pntto", _MatchPointsToFields, Values)
    End Function

    Public Function CountMatchPointRoutes() As Integer
        If Not _DbName = "" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Dim Count As Integer
        Dim Value As Object = DoSqlCommand("select count(*) from pntfrom left outer join " &
                   "(select fromid,cost from routecost where toid in (SELECT pointid from pntto)) " &
                   "as fromcost on fromcost.fromid=pntfrom.pointid", False)

        If IsNothing(Value) Then
            Count = 0
        Else
            Count = Convert.ToInt32(Value)
        End If

        Return Count
    End Function

    Public Function GetFindNearestResults(ByVal Limit As Integer) As DataTable
        If Not _DbName = "SQLITE_DB" Then Throw New Exception("This method is only applicable to dbSqlite for the routing costs and not " & _DbName & " database")
        Return GetDataTable($"SELECT pntfrom.pointid,pntfrom.easting,pntfrom.northing,nearestto.cost,nearestto.distance FROM pntfrom LEFT OUTER JOIN " &
                            "(SELECT fromid,min(cost) AS cost,distance FROM routecost WHERE toid IN(SELECT pointid FROM pntto) " &
                            $"GROUP BY fromid ORDER BY cost LIMIT {Limit}) AS nearestto ON nearestto.fromid=pntfrom.pointid " &
                            "WHERE nearestto.cost IS NOT NULL ORDER BY CAST(nearestto.cost AS INTEGER);")
    End Function

#Region "Loadinterop"
    Public Shared Sub LoadInterop()
        ' System.Data.SQLite loads its own native library where it is not Windows.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return
        Try
            Dim LibraryPath As String = RoutingHelpers.GetAssemblyPathPart(System.Reflection.Assembly.GetExecutingAssembly().Location)

            If Environment.Is64BitProcess Then
                LibraryPath = LibraryPath & "\Bin\x64\"
            Else
                LibraryPath = LibraryPath & "\Bin\x86\"

            End If
            LibraryPath = LibraryPath & "Sqlite.Interop.dll"

            If File.Exists(LibraryPath) Then
                LoadLibrary(LibraryPath)
            End If

        Catch
            'Swallow exceptions such as library not found
        End Try

    End Sub
#End Region

End Class
