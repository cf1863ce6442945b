Imports System.IO

Imports System.Data.OleDb
Imports Microsoft.SqlServer.Types
Imports Oracle.ManagedDataAccess.Client

Imports Npgsql
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Globalization

Partial Public Class FormAero
  Inherits System.Windows.Forms.Form

#Region "Private functions"


#Region "Helper functions"

  ''' <summary>
  ''' Builds one SQL statement for a single import record, choosing INSERT, UPDATE or DELETE from
  ''' the change-type field. Column names and values come from the first table definition in
  ''' _addressBaseTables, so the fields must be in that table's column order. An empty string is
  ''' returned whenever no statement can be made: no usable fields, bad coordinates, a bad key or an
  ''' unknown change type. Callers should treat "" as a record to skip.
  ''' </summary>
  Private Function makeHandlePointSql(ByVal fields() As String, ByVal tableName As String,
                                    ByVal fcColumnIndex As Integer, ByVal fcColumnName As String) As String

    Dim sb As New Text.StringBuilder
    ' The comparison is exact and case-sensitive: only "I", "U" and "D" are handled, and anything
    ' else falls to Case Else.
    Select Case fields(_colIndexChangeType)

      Case "I" 'Insert
        Dim fieldNames As String = ""
        Dim fieldValues As String = ""
        Dim fieldSetList As String = ""
        ' Only the names and values strings are used for an insert; the SET list built at the same
        ' time is ignored. This call may rewrite date entries of fields in place.
        buildFieldAndValueStrings(_addressBaseTables(0).columns, fields, fcColumnIndex, fcColumnName, fieldNames, fieldValues, fieldSetList)

        ' An empty names list means that every column was blank or OMIT, or that a field name
        ' could not be formatted. Either way no INSERT is produced.
        If fieldNames = "" Then Return ""

        Dim xCoord As String = ""
        Dim yCoord As String = ""
        ' Coordinates are optional: a blank X means the record is stored without geometry. A
        ' non-blank X requires both X and Y to parse as numbers. Because of AndAlso, Y is only
        ' parsed when X succeeds, so a valid X with a blank Y also fails here.
        If Not String.IsNullOrWhiteSpace(fields(_colIndexXcoord)) AndAlso
           Not (formatSqlNumber(fields(_colIndexXcoord), xCoord) AndAlso formatSqlNumber(fields(_colIndexYcoord), yCoord)) Then
          _log.Write("Invalid coordinates: " & fields(_colIndexXcoord) & ", " & fields(_colIndexYcoord))
          Return ""
        End If

        ' An empty result leaves the address column, and on PostGIS its text-search vector, out of
        ' both the column list and the VALUES list.
        Dim longAddress As String = makeUpAddress(fields)

        ' The column list and the VALUES list are built by the same sequence of conditions (tile,
        ' address, geometry), so each optional column name lines up with its value. Any new
        ' optional column must be added to both in the same position.
        sb.Append("INSERT INTO ")
        sb.Append(tableName)
        sb.Append("( ")
        sb.Append(fieldNames)
        If _geoChunked Then
          sb.AppendFormat(", {0}", _tileColumnName)
        End If
        If longAddress <> "" Then
          sb.Append(", address ")
          ' PostGIS tables also get a full-text search column, filled from the same address
          ' through to_tsvector.
          If _databaseType = Enums.databaseType.Postgis Then
            sb.Append(", address_vector ")
          End If
        End If
        If Not String.IsNullOrWhiteSpace(fields(_colIndexXcoord)) Then
          ' Access and SqlServer2005 targets get no geometry column, so their coordinates are
          ' checked but not written.
          Select Case _databaseType
            Case Enums.databaseType.Access, Enums.databaseType.SqlServer2005
            Case Enums.databaseType.Postgis, Enums.databaseType.SqlServer
              sb.Append(", geometry ")
            Case Enums.databaseType.Oracle
              sb.Append(", GEOMETRY ")
            Case Else
              MyMsgBox("Database support not implemented in makeHandlePointSql()", MsgBoxStyle.Critical, _appName)
          End Select
        Else
          ' Counts records loaded without coordinates. It is incremented once per record here and
          ' not again in the values branch.
          _noOsgbCoordsCounter += 1
        End If
        sb.Append(" ) VALUES (")
        sb.Append(fieldValues)
        If _geoChunked Then
          sb.AppendFormat(", '{0}'", _tileName)
        End If
        If longAddress <> "" Then
          sb.Append(", '")
          ' Single quotes are doubled so that an address such as it's becomes the literal 'it''s'.
          sb.Append(longAddress.Replace("'", "''"))
          sb.Append("' ")
          If _databaseType = Enums.databaseType.Postgis Then
            sb.Append(", to_tsvector('")
            sb.Append(longAddress.Replace("'", "''"))
            sb.Append("') ")
          End If

        End If
        If Not String.IsNullOrWhiteSpace(fields(_colIndexXcoord)) Then
          Select Case _databaseType
            Case Enums.databaseType.Access, Enums.databaseType.SqlServer2005
            Case Enums.databaseType.Postgis
              ' The point is built from the invariant-formatted X and Y with the fixed SRID
              ' written in the code. The UPDATE branch repeats the same SRID, and the two must be
              ' kept in step.
              sb.Append(", ST_SetSRID(ST_MakePoint( ")
              sb.Append(xCoord)
              sb.Append(", ")
              sb.Append(yCoord)
              sb.Append("), 27700)")
            Case Enums.databaseType.SqlServer
              sb.Append(", geometry::Point(")
              sb.Append(xCoord)
              sb.Append(", ")
              sb.Append(yCoord)
              sb.Append(", 0 )")
            Case Enums.databaseType.Oracle
              ' The Oracle constants here are repeated in the UPDATE branch and must match it. The
              ' ordinate array carries the single X,Y pair.
              sb.Append(", SDO_GEOMETRY ( 2001, 81989, NULL, SDO_ELEM_INFO_ARRAY ( 1, 1, 1 ), SDO_ORDINATE_ARRAY ( ")
              sb.Append(xCoord)
              sb.Append(", ")
              sb.Append(yCoord)
              sb.Append("))")
            Case Else
              MyMsgBox("Database support not implemented in makeHandlePointSql()", MsgBoxStyle.Critical, _appName)
          End Select
        End If
        sb.Append(")")

      Case "U" 'Update
        Dim s As String = ""
        Dim fieldSetList As String = ""
        ' The same variable s receives both the names output and the values output, since an
        ' update needs only the SET list ("col=value, ...").
        buildFieldAndValueStrings(_addressBaseTables(0).columns, fields, fcColumnIndex, fcColumnName, s, s, fieldSetList)

        ' With no non-blank columns there is nothing to set, so the update is skipped without a
        ' log entry.
        If fieldSetList = "" Then Return ""

        Dim xCoord As String = ""
        Dim yCoord As String = ""
        If Not String.IsNullOrWhiteSpace(fields(_colIndexXcoord)) AndAlso
           Not (formatSqlNumber(fields(_colIndexXcoord), xCoord) AndAlso formatSqlNumber(fields(_colIndexYcoord), yCoord)) Then
          _log.Write("Invalid coordinates: " & fields(_colIndexXcoord) & ", " & fields(_colIndexYcoord))
          Return ""
        End If

        Dim longAddress As String = makeUpAddress(fields)

        sb.Append("UPDATE ")
        sb.Append(tableName)
        sb.Append(" SET ")
        sb.Append(fieldSetList)
        ' In an UPDATE the tile column is set to the current _tileName along with the other
        ' columns.
        If _geoChunked Then
          sb.AppendFormat(", {0}='{1}'", _tileColumnName, _tileName)
        End If
        If longAddress <> "" Then
          sb.Append(", address='")
          sb.Append(longAddress.Replace("'", "''"))
          sb.Append("' ")
          If _databaseType = Enums.databaseType.Postgis Then
            sb.Append(", address_vector=to_tsvector('")
            sb.Append(longAddress.Replace("'", "''"))
            sb.Append("') ")
          End If
        End If
        ' Unlike INSERT, a blank X adds nothing to the SET list, so the row's existing geometry is
        ' left unchanged.
        If Not String.IsNullOrWhiteSpace(fields(_colIndexXcoord)) Then
          Select Case _databaseType
            Case Enums.databaseType.Access, Enums.databaseType.SqlServer2005
            Case Enums.databaseType.Postgis
              sb.Append(", geometry=ST_SetSRID(ST_MakePoint( ")
              sb.Append(xCoord)
              sb.Append(", ")
              sb.Append(yCoord)
              sb.Append("), 27700)")
            Case Enums.databaseType.SqlServer
              sb.Append(", GEOMETRY=geometry::Point(")
              sb.Append(xCoord)
              sb.Append(", ")
              sb.Append(yCoord)
              sb.Append(", 0 )")
            Case Enums.databaseType.Oracle
              sb.Append(", GEOMETRY=SDO_GEOMETRY ( 2001, 81989, NULL, SDO_ELEM_INFO_ARRAY ( 1, 1, 1 ), SDO_ORDINATE_ARRAY ( ")
              sb.Append(xCoord)
              sb.Append(", ")
              sb.Append(yCoord)
              sb.Append("))")
            Case Else
              MyMsgBox("Database support not implemented in makeHandlePointSql()", MsgBoxStyle.Critical, _appName)
          End Select
        Else
          _noOsgbCoordsCounter += 1
        End If
        sb.Append(" WHERE ")
        ' The row is matched on the first column of the first table definition, using fields(0) as
        ' its value. This assumes the key is the first field of every record.
        sb.Append(_addressBaseTables(0).columns.Item(0).Name)
        sb.Append("=")
        Dim keyValue As String = ""
        ' Text keys are quoted; other keys must parse as numbers. A non-numeric value for a
        ' numeric key aborts the statement.
        If Not formatSqlKeyValue(_addressBaseTables(0).columns.Item(0), fields(0), keyValue) Then
          _log.Write("Invalid key value: " & fields(0))
          Return ""
        End If
        sb.Append(keyValue)

      ' A delete needs only the key, so no other field is read or validated and no date rewriting
      ' happens.
      Case "D" 'Delete
        sb.Append("DELETE FROM ")
        sb.Append(tableName)
        sb.Append(" WHERE ")
        sb.Append(_addressBaseTables(0).columns.Item(0).Name)
        sb.Append("=")
        Dim keyValue As String = ""
        If Not formatSqlKeyValue(_addressBaseTables(0).columns.Item(0), fields(0), keyValue) Then
          _log.Write("Invalid key value: " & fields(0))
          Return ""
        End If
        sb.Append(keyValue)

      Case Else ' Invalid CHANGE_TYPE_CODE
        _log.Write("Unrecognised CHANGE_TYPE_CODE: " & fields(_colIndexChangeType))
        Return ""
    End Select

    ' For a handled change type, sb holds the complete statement with no trailing semicolon.
    Return sb.ToString
  End Function

  ''' <summary>
  ''' Parses value as a Decimal with the invariant culture, so the text written into SQL uses "." as
  ''' the decimal separator whatever the machine's locale. NumberStyles.Float allows surrounding
  ''' spaces, a sign, a decimal point and an exponent, but not thousands separators. For example, "
  ''' 437123.45 " gives "437123.45", while "437,123" fails. On failure formatted is set to "".
  ''' </summary>
  Private Function formatSqlNumber(ByVal value As String, ByRef formatted As String) As Boolean
    Dim d As Decimal
    If Decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then
      formatted = d.ToString(CultureInfo.InvariantCulture)
      Return True
    End If
    formatted = ""
    Return False
  End Function

  ''' <summary>
  ''' Columns flagged valueMustBeQuoted accept any text, wrapped in quotes with embedded quotes
  ''' doubled, so it's becomes 'it''s'. All other columns must parse as a number through
  ''' formatSqlNumber.
  ''' </summary>
  Private Function formatSqlKeyValue(ByVal column As columnInfo, ByVal value As String, ByRef formatted As String) As Boolean
    If column.valueMustBeQuoted Then
      formatted = "'" & value.Replace("'", "''") & "'"
      Return True
    End If
    Return formatSqlNumber(value, formatted)
  End Function

  ''' <summary>
  ''' Results come back through the ByRef strings; fieldSetList pairs each name with its value for
  ''' UPDATE statements. Date entries in fields are rewritten in place, so the caller's array holds
  ''' the converted text afterwards.
  ''' </summary>
  Private Sub buildFieldAndValueStrings(ByVal columns As List(Of columnInfo), ByVal fields() As String, ByVal fcColumnIndex As Integer,
                                        ByVal fcColumnName As String,
                                        ByRef fieldNames As String, ByRef fieldValues As String, ByRef fieldSetList As String)
    '
    'Given a list of the fields read from the import file, create a string of field names,
    'and a string of field values suitable for using in an sql string to insert a record into
    'the database. Take account of the database type (Access/SqlServer) being used.
    'Make sure date fields are correctly encoded.
    '
    Dim i As Integer

    'get number of fields in line to be imported - could be different to number of columns defined in table. 
    'assume that database columns are read in sequentially from the file and won't be missing any out
    Dim nFields As Integer = fields.GetUpperBound(0)

    Dim sbFieldNames As New StringBuilder
    Dim sbFieldValues As New StringBuilder
    Dim sbFieldSetList As New StringBuilder

    ' nFields is the upper bound, so the loop visits every field. The i < columns.Count test
    ' ignores any fields beyond the defined columns.
    For i = 0 To nFields
      If i < columns.Count AndAlso columns(i).dataType.ToUpper() <> "OMIT" Then 'If we're looking at an OMIT column, do nothing
        ' Blank fields are left out of all three lists, so the column gets its database default on
        ' insert and keeps its current value on update.
        If fields(i) <> "" Then       'If there is no value for this column, do nothing - otherwise we will end up with a separating comma with no value
          If sbFieldSetList.Length > 0 Then sbFieldSetList.Append(", ")
          Try
            sbFieldSetList.Append(dbFormatFieldName(columns.Item(i).Name))
          Catch ex As Exception
            ' If a name cannot be formatted, all three outputs are cleared and the exception text
            ' is kept in _exceptionMessage. makeHandlePointSql then sees empty strings and returns
            ' "".
            _exceptionMessage = ex.Message
            fieldNames = ""
            fieldValues = ""
            fieldSetList = ""
            Exit Sub
          End Try
          sbFieldSetList.Append("=")

          ' Each list gets a separator only when it is not empty, so the three lists stay aligned
          ' column by column.
          If sbFieldNames.Length > 0 Then sbFieldNames.Append(", ")
          sbFieldNames.Append(dbFormatFieldName(columns.Item(i).Name))

          If sbFieldValues.Length > 0 Then sbFieldValues.Append(", ")

          'Get the value, properly formatted for db type
          Dim sbFieldValue As New StringBuilder
          ' The opening quote is added before any date conversion and the closing quote after the
          ' value, so quoting depends only on the column definition.
          If columns(i).valueMustBeQuoted Then sbFieldValue.Append("'")

          If columns(i).isDate Then  'Need to handle date conversion

            ' The pattern is not anchored, so any value containing four digits, a separator, two
            ' digits, a separator and two digits is treated as year-first. It is rearranged by
            ' position: "2019-03-07" becomes "07/03/2019", the common DD/MM/YYYY layout used by
            ' every branch below.
            If Regex.IsMatch(fields(i), "\d{4}\D\d{2}\D\d{2}") Then ' ADBASE V2 date format YYYY-MM-DD
              Dim s As String = fields(i)
              fields(i) = Mid(s, 9, 2) + "/" + Mid(s, 6, 2) + "/" + Mid(s, 1, 4) ' now DD/MM/YYYY
            End If

            ' Each target rearranges the DD/MM/YYYY text by character position. Input in any other
            ' layout yields whatever characters sit at those positions rather than an error.
            Select Case _databaseType

              ' Access takes the DD/MM/YYYY text unchanged.
              Case Enums.databaseType.Access

              Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005

                Dim s As String = fields(i)
                ' For SQL Server the example "07/03/2019" becomes "2019-03-07".
                fields(i) = Mid(s, 7, 4) + "-" + Mid(s, 4, 2) + "-" + Mid(s, 1, 2) ' now YYYY-MM-DD

                ' For SqlServer2005, a year below 1753, or one that cannot be read as a number,
                ' causes the whole date to be replaced by 1753-01-01.
                If _databaseType = Enums.databaseType.SqlServer2005 Then
                  Try
                    Dim y As Integer = fields(i).Substring(0, 4)
                    If y < 1753 Then fields(i) = "1753-01-01"
                  Catch ex As Exception
                    fields(i) = "1753-01-01"
                  End Try
                End If
              Case Enums.databaseType.Postgis, Enums.databaseType.Oracle
                Dim s As String = fields(i)
                Dim strMonth As String = ""
                ' The month number maps to a three-letter English abbreviation. An unrecognised
                ' month leaves strMonth empty.
                Select Case Mid(s, 4, 2)
                  Case "01" : strMonth = "JAN"
                  Case "02" : strMonth = "FEB"
                  Case "03" : strMonth = "MAR"
                  Case "04" : strMonth = "APR"
                  Case "05" : strMonth = "MAY"
                  Case "06" : strMonth = "JUN"
                  Case "07" : strMonth = "JUL"
                  Case "08" : strMonth = "AUG"
                  Case "09" : strMonth = "SEP"
                  Case "10" : strMonth = "OCT"
                  Case "11" : strMonth = "NOV"
                  Case "12" : strMonth = "DEC"

                End Select
                ' For PostGIS and Oracle the example "07/03/2019" becomes "07-MAR-2019".
                fields(i) = Mid(s, 1, 2) + "-" + strMonth + "-" + Mid(s, 7, 4) ' now DD-MMM-YYYY

              Case Else
                MyMsgBox("No support for database in buildFieldAndValueStrings()", MsgBoxStyle.Critical, _appName)
            End Select
          End If

          'get value for the field, double up any quotes which appear in the data, and wrap in quotes if necessary
          Dim s2 As String = fields(i).Replace("  ", " ")
          ' The line above makes one pass that turns each pair of spaces into one, so four spaces
          ' become two. Quotes are then doubled so the value can sit inside a SQL literal.
          s2 = s2.Replace("'", "''")
          sbFieldValue.Append(s2)

          If columns(i).valueMustBeQuoted Then sbFieldValue.Append("'")

          ' The same formatted value goes into both the VALUES list and the SET list.
          sbFieldValues.Append(sbFieldValue.ToString)
          sbFieldSetList.Append(sbFieldValue.ToString)

        End If
      End If
    Next

    ' An fcColumnIndex of -1 means there is no feature code column. Otherwise the code is appended
    ' after all other columns, in both the names/values lists and the SET list.
    If fcColumnIndex <> -1 Then     'Deal with the feature code column
      Try
        If fields(fcColumnIndex) <> "" Then
          ' The result of getFeatureCode is written unquoted as an integer. Any exception in this
          ' block, including an index out of range, is logged and the feature code is left out,
          ' while the other lists stand.
          Dim code As Integer = getFeatureCode(fields(fcColumnIndex))
          sbFieldSetList.Append(", ")
          sbFieldSetList.Append(dbFormatFieldName(fcColumnName))
          sbFieldSetList.Append("=")
          sbFieldSetList.Append(code)
          sbFieldNames.Append(", ")
          sbFieldNames.Append(dbFormatFieldName(fcColumnName))
          sbFieldValues.Append(", ")
          sbFieldValues.Append(code)
        End If
      Catch ex As Exception
        _log.Write("Feature code not set: " & ex.Message)
      End Try
    End If

    fieldNames = sbFieldNames.ToString
    fieldValues = sbFieldValues.ToString
    fieldSetList = sbFieldSetList.ToString 'needed for Completed Record Update SQL

  End Sub


  ''' <summary>
  ''' Loads column definitions into adbaseTableDefs, and into recordMappings when that is not
  ''' Nothing, from a CSV file beside the executable chosen by dataset type. Both lists are cleared
  ''' first, so afterwards they hold only this file's contents. Returns False if the type is
  ''' unknown, the file cannot be opened, or reading fails; errors are shown in a message box.
  ''' </summary>
  Private Function readColumnsInfoFile(ByVal adbaseDataType As Enums.addressBase, ByVal adbaseTableDefs As List(Of tableInfo),
                                       ByVal recordMappings As List(Of recordMapping)) As Boolean
    '
    'Read the column definitions for the selected type of Addressbase Dataset.
    'Fill the supplied list of table definitions (plus associated column lists) or the list of column mappings
    '
    Dim bPrefixTableNames As Boolean = False
    Dim tableNamePrefix As String = ""

    adbaseTableDefs.Clear()
    If Not IsNothing(recordMappings) Then recordMappings.Clear()

    Dim strCSVpath As String = Application.StartupPath

    'Work out what data model and file is called
    'If Premium then check for prefix request
    Select Case adbaseDataType

      Case Enums.addressBase.standard
        strCSVpath = strCSVpath + "\AddressBaseColumns.csv"

      Case Enums.addressBase.plus
        strCSVpath = strCSVpath + "\AddressBasePlusColumns.csv"

      Case Enums.addressBase.premium
        strCSVpath = strCSVpath + "\AddressBasePremiumColumns.csv"

        ' Premium v1 reads the prefix switch from saved settings, while v2 uses the form's
        ' checkbox. In both cases an empty prefix box turns prefixing off.
        If My.Settings.PrefixPremiumTableNames Then
          bPrefixTableNames = True
          tableNamePrefix = Me.TextBoxTablePrefix.Text
          If tableNamePrefix = "" Then bPrefixTableNames = False
        End If

      Case Enums.addressBase.standard_v2
        strCSVpath = strCSVpath + "\AddressBaseColumnsV2.csv"

      Case Enums.addressBase.plus_v2
        strCSVpath = strCSVpath + "\AddressBasePlusColumnsV2.csv"

      Case Enums.addressBase.premium_v2
        strCSVpath = strCSVpath + "\AddressBasePremiumColumnsV2.csv"

        If CheckBoxTablePrefix.Checked Then
          bPrefixTableNames = True
          tableNamePrefix = Me.TextBoxTablePrefix.Text
          If tableNamePrefix = "" Then bPrefixTableNames = False
        End If

      Case Else
        MyMsgBox("Request to read unrecognised format in readColumnsInfoFile()", MsgBoxStyle.Critical, _appName)
        Return False
    End Select

    '
    '  Read all the table definitions and related columns from the config file
    '
    ' Expect to find table definitions first followed by the column definitions.
    ' After saving each column def, check if a table follows.
    '
    Dim curTable As tableInfo = Nothing
    Dim line As String
    Dim sr As StreamReader
    Dim line_counter As Long
    curTable = Nothing
    line = ""
    sr = Nothing

    'Open the csv file
    Try
      sr = File.OpenText(strCSVpath)
    Catch ex As Exception
      MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, _appName)
      Return False
    End Try

    line_counter = 0
    Try
      Do
        line_counter += 1
        line = sr.ReadLine()
        ' Blank lines and lines starting with an apostrophe are skipped as comments. The final
        ' ReadLine returns Nothing, which VB compares as equal to "", so it is skipped here too
        ' before the loop ends.
        If line <> "" AndAlso Not line.StartsWith("'") Then
          Dim fields() As String = ParseFields(line, ",")

          ' The first field selects the row kind, matched case-insensitively; unrecognised kinds
          ' are ignored. Rows apply to the most recently declared table, so a table row must come
          ' before its column, spatial, update and xref rows.
          Select Case fields(0).ToLower

            Case "column"
              'Store a column and a datatype in the currently empty table

              'We have to create the table before the first column of that table
              If IsNothing(curTable) Then
                'must be dealing with a simple list of column mappings
                curTable = New tableInfo("default")
                ' A column or fc row seen before any table row creates a single "default" table,
                ' which suits files that list only column mappings.
                adbaseTableDefs.Add(curTable)
              End If

              ' After first 3 fields, columns include optional additional fields
              Dim lastFieldIndex As Integer = fields.GetUpperBound(0)

              ' number of responses in First Direct files
              Dim noResponses As String = ""
              ' Optional fields 3 to 7 are read only when present, so shorter rows get empty
              ' strings or False. For example, the row "column,uprn,integer" has an upper bound of
              ' 2 and passes three empty strings to the constructor.
              If lastFieldIndex >= 3 Then noResponses = fields(3)

              ' mandatory / conditional status (often blank) in First Direct files
              Dim mandator As String = ""
              If lastFieldIndex >= 4 Then mandator = fields(4)

              ' mandatory / important info from AddressBase product format files
              Dim product_info As String = ""
              If lastFieldIndex >= 5 Then product_info = fields(5)

              Dim colInfo As New columnInfo(fields(1), fields(2), noResponses, mandator, product_info)

              'Deal with the special field(s)
              If lastFieldIndex >= 6 AndAlso fields(6).ToUpper = "YES" Then colInfo.includeInPremiumInterfaceTable = True
              If lastFieldIndex >= 7 AndAlso fields(7).ToUpper = "YES" Then colInfo.indexInPremiumInterfaceTable = True

              'Check if the value for this column will have to be quoted
              Dim mustBeQuoted As Boolean = False
              ' dbFormatFieldType is called here only for its ByRef quoting flag; its return value
              ' is ignored.
              dbFormatFieldType(fields(2), mustBeQuoted)
              If mustBeQuoted Then colInfo.valueMustBeQuoted = True

              curTable.columns.Add(colInfo)

            Case "table"
              Dim tableName As String = fields(1).ToLower
              ' A prefixed name is the prefix followed by the lowercased table name, and the
              ' prefix keeps its own case. For example, prefix "abp_" and table "Street" give
              ' "abp_street".
              If bPrefixTableNames Then
                tableName = tableNamePrefix & fields(1).ToLower
              End If
              curTable = New tableInfo(tableName)
              If bPrefixTableNames Then
                curTable.nameHasPrefix = True
                curTable.prefix = tableNamePrefix
              End If
              'Capture primary key names if supplied
              For i As Integer = 2 To fields.GetUpperBound(0)
                ' Every non-blank field from index 2 onward is taken as a primary key column name.
                If fields(i) <> "" Then curTable.pkColumnNames.Add(fields(i))
              Next
              adbaseTableDefs.Add(curTable)

            Case "spatial"
              Try
                Select Case fields(1).ToLower  'Point/Line
                  Case "point"
                    ' Point tables record one X/Y column pair and line tables record two, with
                    ' names lowercased. A missing field, or a spatial row with no table before it,
                    ' is reported in a message box and reading continues.
                    curTable.x1Column = fields(2).ToLower
                    curTable.y1Column = fields(3).ToLower
                  Case "line"
                    curTable.x1Column = fields(2).ToLower
                    curTable.y1Column = fields(3).ToLower
                    curTable.x2Column = fields(4).ToLower
                    curTable.y2Column = fields(5).ToLower
                End Select
              Catch ex As Exception
                MyMsgBox("Error in config file for 'spatial'" & vbNewLine & ex.Message, MsgBoxStyle.Critical, _appName)
              End Try

            Case "record"
              Try
                ' Record rows are kept only when a mapping list is supplied. The target table name
                ' gets the same prefix as table rows, so it matches the prefixed table.
                If Not IsNothing(recordMappings) Then
                  'cld_rownum,trigger and update records are mapped to an existing table defined earlier
                  Dim tableName As String = fields(2).ToLower
                  If bPrefixTableNames Then tableName = tableNamePrefix & fields(2).ToLower
                  Dim mapping As New recordMapping(fields(1), tableName)
                  recordMappings.Add(mapping)
                End If
              Catch ex As Exception
                MyMsgBox("Error in config file for 'record'" & vbNewLine & ex.Message, MsgBoxStyle.Critical, _appName)
              End Try

            Case "fc" 'AddressBase Feature Code column
              Try
                ' Both the source column name and the database column name must be non-blank. Any
                ' error in this row, such as a missing second value, is ignored without a message.
                If fields(1) <> "" And fields(2) <> "" Then
                  If IsNothing(curTable) Then
                    'must be dealing with a simple list of column mappings
                    curTable = New tableInfo("default")
                    adbaseTableDefs.Add(curTable)
                  End If
                  curTable.addressBaseFeatureClassColumn = fields(1)
                  curTable.databaseFeatureCodeColumn = fields(2)
                End If
              Catch ex As Exception
              End Try

            Case "update"
              Dim lastFieldIndex As Integer = fields.GetUpperBound(0)
              Dim columnName As String = Nothing
              Dim action As String = Nothing
              Dim oldColumnName As String = Nothing
              If lastFieldIndex >= 1 Then columnName = fields(1)    'The column the update changes
              If lastFieldIndex >= 2 Then action = fields(2)        'NEW, DELETE or RENAME
              If lastFieldIndex >= 3 Then oldColumnName = fields(3) 'The column's old name, for RENAME

              'If the columnName and action are set, add the update to the current table
              If Not String.IsNullOrWhiteSpace(columnName) And Not String.IsNullOrWhiteSpace(action) Then

                ' Update rows need both a column name and an action; the old name is optional and
                ' stays Nothing when absent. Update and xref rows use curTable directly, so one
                ' that appears before any table row raises an error. The outer handler catches it
                ' and ends the read with False.
                Dim colUpdateInfo As New ColUpdate(columnName, action, oldColumnName)
                curTable.updates.Add(colUpdateInfo)
              End If

            Case "xref"
              For i As Integer = 1 To fields.GetUpperBound(0)
                ' Every non-blank field after the row kind is added to the current table's xref
                ' list.
                If fields(i) <> "" Then curTable.xrefValues.Add(fields(i))
              Next

          End Select
        End If
      Loop Until line Is Nothing

      ' After a normal read the file is closed and True is returned, even if spatial or record
      ' rows reported errors.
      sr.Close()

      Return True
    Catch ex As Exception
      MyMsgBox("Error reading:" & vbNewLine & strCSVpath & vbNewLine & ex.Message, MsgBoxStyle.Critical, _appName)
      sr.Close()
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Adds a line to the on-screen log list and scrolls so the newest line stays visible. PageSize
  ''' is the number of whole items that fit. For example, a height of 130 with an item height of 13
  ''' gives 10, so with 25 items TopIndex becomes 15 and items 15 to 24 are shown.
  ''' </summary>
  Private Sub AddToLog(ByVal Message As String)
    Dim PageSize As Integer = ListBoxLog.Height \ ListBoxLog.ItemHeight

    ListBoxLog.Items.Add(Message)

    If ListBoxLog.Items.Count > PageSize Then
      ListBoxLog.TopIndex = ListBoxLog.Items.Count - PageSize
    End If

    ' DoEvents lets the form repaint and respond, so each new line appears at once during a long
    ' load.
    Application.DoEvents()
  End Sub

  ''' <summary>
  ''' The greedy ".*" runs up to the last backslash, so "C:\data\tq1234.csv" gives "tq1234.csv". A
  ''' name with no backslash, or with no dotted extension, does not match, and the result is an
  ''' empty string.
  ''' </summary>
  Public Function GetFileNameFromFullPath(ByVal Filename As String) As String
    'Extract the filename from a string containing the path and filename
    Dim strPattern As String = "^.*\\(?<Name>.*\.\w+)$"
    Return Regex.Match(Filename, strPattern, RegexOptions.IgnoreCase).Groups("Name").ToString
  End Function

  Public Function GetTileNameFromFileName(ByVal filename As String) As String
    'Pull out the tilename from the filename
    Dim tilename As String = ""
    ' The pattern is anchored at the start, so it needs a bare file name such as the one
    ' GetFileNameFromFullPath returns, not a full path. It expects H, N, O, S or T, then any
    ' letter, four digits, and ".csv" or ".zip"; nothing is required after the extension. For
    ' example, "tq1234.zip" gives "TQ1234", and a non-matching name gives "".
    Dim pattern As String = "^(?<Tile>[HNOST][A-Z]\d{4})\.(csv|zip)"
    Dim m As Match = Regex.Match(filename, pattern, RegexOptions.IgnoreCase) 'N.B. Use the IgnoreCase option
    If m.Success Then tilename = m.Groups("Tile").Value.ToUpper()

    Return tilename
  End Function

  ''' <summary>
  ''' Writes the dataset format, table names, target database and connection string to the log. The
  ''' password is masked first: the regex matches PASSWORD or PWD in any case, then "=", then either
  ''' a double-quoted value (doubled quotes allowed) or text up to the next semicolon. So
  ''' "Server=db;Pwd=x1;" is logged as "Server=db;Password=encrypted;".
  ''' </summary>
  Private Sub logLoadDetails()
    'Log the details of the connection to the database

    _log.Write(String.Format("Loading {0} data", _addressBaseColumnNo.formatName))

    ' Several tables are logged as one comma-separated line and a single table on its own line.
    ' With no tables, no table line is written.
    If _addressBaseTables.Count > 1 Then
      Dim sb As New StringBuilder
      For Each at As tableInfo In _addressBaseTables
        If sb.Length > 0 Then sb.Append(", ")
        sb.Append(at.name)
      Next
      _log.Write(String.Format("Tables: {0}", sb.ToString))

    ElseIf _addressBaseTables.Count = 1 Then
      _log.Write(String.Format("Table: {0}", _addressBaseTables(0).name))
    End If

    Select Case _databaseType
      Case Enums.databaseType.Access
        _log.Write("Loading data into Access")
      Case Enums.databaseType.Oracle
        _log.Write("Loading data into ORACLE")
      Case Enums.databaseType.Postgis
        _log.Write("Loading data into PostGis")
      Case Enums.databaseType.SqlServer
        _log.Write("Loading data into SqlServer Spatial")
      Case Enums.databaseType.SqlServer2005
        _log.Write("Loading data into SqlServer")
      Case Else
        _log.Write("Database not selected")
    End Select

    'Remove any password from connection string before logging it
    _log.Write("Connection details: " & vbTab & Regex.Replace(_connectionString, "(?i)\b(PASSWORD|PWD)\s*=(""([^""]|"""")*""|[^;]*)", "Password=encrypted"))

  End Sub


#End Region

#End Region

End Class
