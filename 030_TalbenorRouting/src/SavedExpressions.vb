''' <summary>
''' Builds a DataTable of routing expressions keyed by mode, and holds user-saved expressions that
''' round-trip through JSON. GetExpressions fills the Mode, Description and Expression columns in a
''' fixed order: the SIS length expression first, then an OSRM entry when a database path is set in
''' the profile, then one row from each of the three speed classes, and last the user's own formula
''' when one is set. SavedExpressions owns a list of Expression objects, each with a name, a scheme
''' and a list of FlagAndSpeed pairs, and serialises itself whole with JavaScriptSerializer.
''' </summary>
Public Class Expressions
  Private _sis As Talbenor.SIS.GisLink.Library.Desktop = Nothing
  Public Sub New(Sis As Talbenor.SIS.GisLink.Library.Desktop)
    _sis = Sis
  End Sub
  Public Function GetExpressions() As DataTable
    Dim dt As New DataTable("RoutingExpressions")
    Dim mode As New DataColumn("Mode", Type.GetType("System.String"))
    Dim desc As New DataColumn("Description", Type.GetType("System.String"))
    Dim expr As New DataColumn("Expression", Type.GetType("System.String"))
    dt.Columns.Add(mode)
    dt.Columns.Add(desc)
    dt.Columns.Add(expr)
    AddExpressionToTable(dt, "SHORTEST_SIS", "Shortest Distance using SIS", "_length#")
    Dim osrm = _sis.GetProfileStr("RoutingTools::Osrm::Database$", "")
    If Not String.IsNullOrWhiteSpace(osrm) Then
      ' Backslashes in the path are doubled so it stays valid inside a JSON string, and the
      ' doubled braces in the format string become literal braces, so a path C:\a.osrm gives
      ' {"OSRM":{"File":"C:\\a.osrm"}}.
      AddExpressionToTable(dt, "SHORTEST_OSRM", "Shortest Distance using OSRM database", String.Format("{{""OSRM"":{{""File"":""{0}""}}}}", osrm.Replace("\", "\\")))
    End If
    Dim speedhighways As New SpeedHighways(_sis)
    ' Speeds are read from the options database before the same object is asked for its
    ' expression; each of the three speed classes follows this two-step order.
    speedhighways.ReadSpeedsFromOptionsDatabase()
    AddExpressionToTable(dt, "SPEED_HIGHWAYS", "Highways Speeds", speedhighways.GenerateRoutingExpression)
    Dim speedopenroads As New SpeedOpenRoads(_sis)
    speedopenroads.ReadSpeedsFromOptionsDatabase()
    AddExpressionToTable(dt, "SPEED_OPENROADS", "Open Roads Speeds", speedopenroads.GenerateRoutingExpression)
    Dim speeditn As New SpeedITN(_sis)
    speeditn.ReadSpeedsFromOptionsDatabase()
    AddExpressionToTable(dt, "SPEED_ITN", "ITN Speeds", speeditn.GenerateRoutingExpression)
    Dim own = _sis.GetProfileStr("RoutingTools::UserFormula$", "")
    If Not String.IsNullOrWhiteSpace(own) Then
      AddExpressionToTable(dt, "OWN_EXPRESSION", "Own expression", own)
    End If
    Return dt
  End Function
  ''' <summary>
  ''' A row is added only when all three values are non-blank, so a speed class that yields an empty
  ''' expression adds no row.
  ''' </summary>
  Private Sub AddExpressionToTable(Dt As DataTable, Mode As String, Description As String, Expression As String)
    If Not String.IsNullOrWhiteSpace(Mode) And Not String.IsNullOrWhiteSpace(Description) And Not String.IsNullOrWhiteSpace(Expression) Then
      Dim r As DataRow = Dt.NewRow
      r.Item("Mode") = Mode
      r.Item("Description") = Description
      r.Item("Expression") = Expression
      Dt.Rows.Add(r)
    End If
  End Sub
End Class
Public Class SavedExpressions
  Private _expressions As New List(Of Expression)
  Public Sub New()

  End Sub
  ''' <summary>
  ''' A blank or whitespace-only string leaves the list empty instead of being parsed.
  ''' </summary>
  Public Sub New(json As String)
    If Not String.IsNullOrWhiteSpace(json) Then
      Deserialise(json)
    End If
  End Sub
  Public Property Expressions As List(Of Expression)
    Get
      Return _expressions
    End Get
    Set(value As List(Of Expression))
      _expressions = value
    End Set
  End Property
  Public Function Serialise() As String
    Dim javaScriptSerializer As New System.Web.Script.Serialization.JavaScriptSerializer
    Try
      ' If serialising throws, the exception message is returned in place of the JSON text.
      Return javaScriptSerializer.Serialize(Me)
    Catch ex As Exception
      Return ex.Message
    End Try
  End Function
  Public Sub Deserialise(json As String)
    Dim javaScriptSerializer As New System.Web.Script.Serialization.JavaScriptSerializer
    ' The JSON is read into a whole SavedExpressions, and only its list is kept, replacing the
    ' current one.
    Dim saved = javaScriptSerializer.Deserialize(Of SavedExpressions)(json)
    _expressions = saved.Expressions
    Debug.Print("pause")
  End Sub
End Class
Public Class Expression
  Private _name As String = Nothing
  Private _scheme As String = Nothing
  Private _flags As List(Of FlagAndSpeed) = Nothing
  Public Sub New()
    ' Creating the list here means a new Expression starts with an empty Flags list rather than
    ' Nothing.
    _flags = New List(Of FlagAndSpeed)
  End Sub
  Public Property Name As String
    Get
      Return _name
    End Get
    Set(value As String)
      _name = value
    End Set
  End Property
  Public Property Scheme As String
    Get
      Return _scheme
    End Get
    Set(value As String)
      _scheme = value
    End Set
  End Property
  Public Property Flags As List(Of FlagAndSpeed)
    Get
      Return _flags
    End Get
    Set(value As List(Of FlagAndSpeed))
      _flags = value
    End Set
  End Property
End Class
Public Class FlagAndSpeed
  Private _flag As String = Nothing
  Private _speed As String = Nothing
  Public Sub New()

  End Sub
  Public Sub New(Flag As String, Speed As String)
    _flag = Flag
    _speed = Speed
  End Sub
  Public Property Speed As String
    Get
      Return _speed
    End Get
    Set(value As String)
      _speed = value
    End Set
  End Property
  ''' <summary>
  ''' The property is typed as Object but stored as a string: the setter converts any value with
  ''' CStr, so assigning 5 reads back as "5".
  ''' </summary>
  Public Property Flag As Object
    Get
      Return _flag
    End Get
    Set(value As Object)
      _flag = CStr(value)
    End Set
  End Property

End Class
