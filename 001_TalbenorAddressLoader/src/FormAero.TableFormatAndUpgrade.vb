' Works out which AddressBase format an existing database table holds, and brings tables or the
' in-memory column model up to a target format. dbCheckTableFormat lists the database's tables and
' fetches each candidate table's columns through getListOfTableColumns. It then asks
' columnsInFormat to test them against each format's definition from readColumnsInfoFile.
' upgradeDatabaseTable turns each definition's NEW, DELETE and RENAME updates into SQL for the
' current _databaseType, while upgradeSqlColumns applies the same updates only to the columns held
' in _addressBaseTables. The remaining members read values from _cla, check the licence and load
' the feature code CSV into _fcHash using the quote-aware ParseFields.
Imports AeroWizard
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class FormAero
  Inherits Form


  Partial Private Class addressBaseColumnNo
    'these are for Blpu, Lpi, and Street rows only, used to look up

    'these are for fields in lpi and street tables

  End Class

  ''' <summary>
  ''' Returns None when no candidate table is found or the database lists no tables,
  ''' unrecognisedTable when a candidate exists but matches no format, otherwise the matched format.
  ''' When _dropPremiumTables is set it returns premium_v2 without touching the database.
  ''' </summary>
  Private Function dbCheckTableFormat(ByVal tableName As String, ByVal expectedFormat As Enums.addressBase) As Enums.addressBase
    Dim result As Enums.addressBase = Enums.addressBase.None
    If _dropPremiumTables Then
      result = Enums.addressBase.premium_v2
    Else
      Dim addressBaseTableNames As New List(Of String)
      ' Premium formats span several tables, so every table named in the format definition is a
      ' candidate, except names ending in "interface"; any other format has just the one table
      ' passed in.
      If expectedFormat = Enums.addressBase.premium Or expectedFormat = Enums.addressBase.premium_v2 Then
        Dim addressBasePremiumTables As New List(Of tableInfo)
        If readColumnsInfoFile(expectedFormat, addressBasePremiumTables, Nothing) Then
          For Each addressBaseTable As tableInfo In addressBasePremiumTables
            'Deliberately omit tableInfo.name ending in "interface"
            If ( Not addressBaseTable.name.ToLower.EndsWith("interface")) Then
              addressBaseTableNames.Add(addressBaseTable.name)
            End If
          Next
        End If
      Else
        addressBaseTableNames.Add(tableName)
      End If

      Dim databaseTableNames As New List(Of String)
      ' Database types not listed here leave the list empty, so the result stays None; an Access
      ' file that does not exist is treated the same way.
      Select Case _databaseType
        Case Enums.databaseType.Access
          If File.Exists(_fileDatabaseName) Then Call GetListOfAccessTables(databaseTableNames)
        Case Enums.databaseType.Oracle
          Call GetListOfOracleTables(databaseTableNames, False)
        Case Enums.databaseType.Postgis
          Call GetListOfPostgisTables(databaseTableNames, False)
        Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
          Call GetListOfSqlServerTables(databaseTableNames, False)
      End Select

      If databaseTableNames.Count > 0 Then
        For Each addressBaseTableName As String In addressBaseTableNames
          Dim tableExists As Boolean = False
          Dim upperTableName As String = addressBaseTableName.ToUpper
          For Each databaseTable As String In databaseTableNames
            ' Names are compared in upper case, so "Blpu" in the definition matches "BLPU" in the
            ' database.
            If databaseTable.ToUpper = upperTableName Then
              tableExists = True
              Exit For
            End If
          Next
          If tableExists Then
            result = Enums.addressBase.unrecognisedTable
            Dim tableColumns As List(Of String) = getListOfTableColumns(upperTableName)
            ' Formats are tried in a fixed order and the first whose required columns are all
            ' present wins, so a table holding the columns of two formats is reported as the
            ' earlier one.
            If columnsInFormat(upperTableName, tableColumns, Enums.addressBase.standard) Then
              result = Enums.addressBase.standard
            ElseIf columnsInFormat(upperTableName, tableColumns, Enums.addressBase.standard_v2) Then
              result = Enums.addressBase.standard_v2
            ElseIf columnsInFormat(upperTableName, tableColumns, Enums.addressBase.plus) Then
              result = Enums.addressBase.plus
            ElseIf columnsInFormat(upperTableName, tableColumns, Enums.addressBase.plus_v2) Then
              result = Enums.addressBase.plus_v2
            Else
              Dim premiumColumnsInFormat As Boolean = columnsInFormat(upperTableName, tableColumns, Enums.addressBase.premium)
              Dim premiumV2ColumnsInFormat As Boolean = columnsInFormat(upperTableName, tableColumns, Enums.addressBase.premium_v2)
              'premium_v2 superset of premium, therefore cannot check for two premium versions in single table
              'and v2 overrules premium in establishing the identitiy of a file to import
              If premiumColumnsInFormat And premiumV2ColumnsInFormat Then
                'they cannot both be in one table
                'do nothing and leave the result as unrecognisedTable
              Else
                If premiumColumnsInFormat Then
                  result = Enums.addressBase.premium
                End If
                If premiumV2ColumnsInFormat Then
                  result = Enums.addressBase.premium_v2
                End If
                Exit For
              End If
            End If
          End If
        Next
      End If
    End If

    Return result
  End Function

  ''' <summary>
  ''' True when every non-OMIT column of the definition appears in tableColumns, compared after
  ''' dbFormatObjectName. For example, a definition of A, B (OMIT) and C matches a table with A and
  ''' C, but not one with only A. A Nothing column list skips the check and leaves the result True.
  ''' An unreadable definition throws.
  ''' </summary>
  Private Function columnsInFormat(ByVal tablename As String, ByVal tableColumns As List(Of String), ByVal dataFormat As Enums.addressBase) As Boolean
    Dim result As Boolean = True
    Dim columnInputFiles As New List(Of tableInfo)
    If readColumnsInfoFile(dataFormat, columnInputFiles, Nothing) Then
      If Not IsNothing(tableColumns) Then
        'both lists should already be in upper case
        For Each columnInputFile As tableInfo In columnInputFiles
          Dim testThisTable As Boolean = True
          ' A single-table definition is checked whatever the table is called; with several
          ' entries only the entry named like tablename is checked.
          If columnInputFiles.Count > 1 Then testThisTable = tablename.ToUpper = columnInputFile.name.ToUpper
          If testThisTable Then
            For Each column As columnInfo In columnInputFile.columns
              If column.dataType.ToUpper <> "OMIT" Then
                If Not listContains(tableColumns, dbFormatObjectName(column.Name)) Then
                  result = False
                  Exit For
                End If
              End If
            Next
          End If
          'if file is in expected format the columns should be different to all other formats
          If result = False Then Exit For
        Next
      End If
    Else
      Throw New Exception(String.Format("Error reading ColumnsInfoFile for format {0}", dataFormat))
    End If

    Return result
  End Function


  ''' <summary>
  ''' Dispatches on _databaseType; an unsupported type shows a warning and returns Nothing.
  ''' </summary>
  Private Function getListOfTableColumns(ByVal tableName As String) As List(Of String)
    Dim result As List(Of String) = Nothing
    Select Case _databaseType
      Case Enums.databaseType.Access
        result = GetListOfAccessTableColumns(tableName)
      Case Enums.databaseType.Oracle
        result = GetListOfOracleTableColumns(tableName)
      Case Enums.databaseType.Postgis
        result = GetListOfPostgisTableColumns(tableName)
      Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
        result = GetListOfSqlServerTableColumns(tableName)
      Case Else
        MessageBox.Show("Get table columns not supported in getListOfTableColumns", _appName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Select
    Return result
  End Function

  ''' <summary>
  ''' Reads the definition for _upgradeTableToFormat and, for each table and each update in order,
  ''' builds a list of SQL statements and runs them. The first failing statement stops every loop,
  ''' so later updates and tables are not attempted. The outcome goes to both logs, and
  ''' PanelFinishPageInfo is hidden only on success.
  ''' </summary>
  Private Function upgradeDatabaseTable() As Boolean
    Dim result As Boolean = True
    Dim columnInputFiles As New List(Of tableInfo)
    If readColumnsInfoFile(_upgradeTableToFormat, columnInputFiles, Nothing) Then
      Dim targetFormat As New addressBaseColumnNo(_upgradeTableToFormat)
      addToBothLogs(String.Format("Upgrading table(s) to {0}", targetFormat.formatName), False)
      For Each columnInputFile As tableInfo In columnInputFiles
        Dim tablename As String = columnInputFile.name
        'if there is just on table being created
        'use the one provided by the user (the view is not created in sql file)
        If columnInputFiles.Count = 1 Then tablename = dbFormatObjectName(ComboBoxSpatialTables.Text)
        For Each update As ColUpdate In columnInputFile.updates
          Dim sql As New List(Of String)
          Select Case update.action
            Case "NEW"
              addToBothLogs(String.Format("Adding column {0}.{1}", tablename, dbFormatFieldName(update.columnName)), False)
              ' Type and nullability come from the matching column definition; an OMIT column, or
              ' a name with no definition, yields no statement.
              For Each column As columnInfo In columnInputFile.columns
                If column.Name.ToUpper = update.columnName.ToUpper Then
                  If column.dataType.ToUpper <> "OMIT" Then
                    Dim sqlIn As New StringBuilder
                    Dim firstAddition As Boolean = False
                    Select Case _databaseType
                      ' Postgis and Access take "ADD COLUMN", while Oracle and SQL Server take
                      ' plain "ADD"; NOT NULL is appended for columns that cannot be null.
                      Case Enums.databaseType.Postgis, Enums.databaseType.Access
                        'if only first new column has a leading comma just use add column statement always
                        sqlIn.AppendFormat("ALTER TABLE {0} ADD COLUMN {1} {2}", tablename,
                                                             dbFormatFieldName(update.columnName), dbFormatFieldType(column.dataType, firstAddition))
                        If Not column.canBeNull Then sqlIn.Append(" NOT NULL")
                      Case Enums.databaseType.Oracle,
                           Enums.databaseType.SqlServer,
                           Enums.databaseType.SqlServer2005
                        sqlIn.AppendFormat("ALTER TABLE {0} ADD {1} {2}", tablename,
                                                             dbFormatFieldName(update.columnName), dbFormatFieldType(column.dataType, firstAddition))
                        If Not column.canBeNull Then sqlIn.Append(" NOT NULL")
                      Case Else
                        Throw New NotImplementedException("Database not supported in 'upgradeDatabaseTable'")
                    End Select
                    sql.Add(sqlIn.ToString)
                  End If
                  'column found no need to look further
                  Exit For
                End If
              Next 'column As columnInfo

            Case "DELETE"
              addToBothLogs(String.Format("Dropping column {0}.{1}", tablename, dbFormatFieldName(update.columnName)), False)
              ' Any index statement from makeDropIndexSql is queued ahead of the column drop, so
              ' it runs first; an empty string means there is nothing to add.
              Dim drindSql As String = makeDropIndexSql(tablename, update.columnName)
              If drindSql <> "" Then sql.Add(drindSql)
              sql.Add(String.Format("ALTER TABLE {0} DROP COLUMN {1}", tablename, dbFormatFieldName(update.columnName)))
            ' oldColumnName holds the current column name and columnName the name after the
            ' upgrade.
            Case "RENAME"
              addToBothLogs(String.Format("Renaming column {0}.{1}", tablename, dbFormatFieldName(update.oldColumnName)), False)
              Select Case _databaseType
                ' The Access rename is done in four steps: add the new column, copy the values
                ' across, drop any index on the old column, then drop the old column. If the new
                ' column is OMIT, nothing is queued, so the old column stays as it is.
                Case Enums.databaseType.Access
                  'Access does not support renaming of columns, need to add new and copy data ...
                  Dim newcolumnAdded As Boolean = False
                  For Each column As columnInfo In columnInputFile.columns
                    If column.Name.ToUpper = update.columnName.ToUpper Then
                      If column.dataType.ToUpper <> "OMIT" Then
                        Dim sqlIn As New StringBuilder
                        Dim firstAddition As Boolean = False
                        sqlIn.AppendFormat("ALTER TABLE {0} ADD COLUMN {1} {2}", tablename,
                                                             dbFormatFieldName(update.columnName), dbFormatFieldType(column.dataType, firstAddition))
                        If Not column.canBeNull Then sqlIn.Append(" NOT NULL")
                        sql.Add(sqlIn.ToString)
                      Else
                        newcolumnAdded = True
                      End If
                      Exit For
                    End If
                  Next
                  If newcolumnAdded = False Then
                    sql.Add(String.Format("UPDATE {0} SET {1} = {2}", tablename, dbFormatFieldName(update.columnName), dbFormatFieldName(update.oldColumnName)))
                    Dim drindSql As String = makeDropIndexSql(tablename, update.oldColumnName)
                    If drindSql <> "" Then sql.Add(drindSql)
                    sql.Add(String.Format("ALTER TABLE {0} DROP COLUMN {1}", tablename, dbFormatFieldName(update.oldColumnName)))
                  End If
                Case Enums.databaseType.SqlServer, Enums.databaseType.SqlServer2005
                  ' sp_rename takes the old name qualified as 'table.column' and the new name
                  ' bare.
                  sql.Add(String.Format("EXEC sp_rename '{0}.{1}', '{2}', 'COLUMN';", tablename, dbFormatFieldName(update.oldColumnName), dbFormatFieldName(update.columnName)))
                Case Enums.databaseType.Postgis, Enums.databaseType.Oracle
                  sql.Add(String.Format("ALTER TABLE {0} RENAME COLUMN {1} TO {2}", tablename, dbFormatFieldName(update.oldColumnName), dbFormatFieldName(update.columnName)))
              End Select
          End Select

          ' Each statement is written to _log before it runs; on failure _exceptionMessage is
          ' logged and the remaining statements are skipped.
          For Each currentSql As String In sql
            _log.Write(currentSql)
            Dim rowsAffected As Integer = Nothing
            If Not ExecuteSql(currentSql, False, rowsAffected) Then
              result = False
              _log.Write(_exceptionMessage)
              Exit For
            End If
          Next
          ' Passes the failure out to the update loop, and the line below passes it out to the
          ' table loop.
          If Not result Then Exit For
        Next
        If Not result Then Exit For
      Next

    Else
      'reading ColumInfoFile raises an exception if there is an error
      result = False
    End If

    If result Then
      addToBothLogs("Upgrade successful", False)
      PanelFinishPageInfo.Visible = False
    Else
      addToBothLogs("** Upgrade failed **", False)
    End If
    Return result
  End Function

  ''' <summary>
  ''' Changes no database table; it brings the column model in _addressBaseTables into line with
  ''' _upgradeSqlToFormat. An unrecognisedTable target fails at once. A None target, or imported
  ''' data already in _targetTableFormat, succeeds with nothing changed. Unlike
  ''' upgradeDatabaseTable, a missing column marks failure but the remaining updates are still
  ''' applied.
  ''' </summary>
  Private Function upgradeSqlColumns() As Boolean
    Dim result As Boolean = True
    If _upgradeSqlToFormat = Enums.addressBase.unrecognisedTable Then
      result = False
    ElseIf _upgradeSqlToFormat = Enums.addressBase.None OrElse _addressdata = _targetTableFormat Then
      'populate addressBaseColumnNo for the final import
      'just use the populated setting from the model of the imported target table
    Else
      'alter the imported table columns to match the final import format

      Dim columnInputFiles As New List(Of tableInfo)
      If readColumnsInfoFile(_upgradeSqlToFormat, columnInputFiles, Nothing) Then
        Dim targetFormat As New addressBaseColumnNo(_upgradeSqlToFormat)
        addToBothLogs(String.Format("Changing SQL to match {0}", targetFormat.formatName), False)
        ' Definition entries are paired with _addressBaseTables by position, so both lists must be
        ' in the same order, and the definition must have at least as many entries.
        For fileNo As Integer = 0 To _addressBaseTables.Count - 1
          For Each update As ColUpdate In columnInputFiles(fileNo).updates
            Select Case update.action
              ' New columns need no change to the imported model.
              Case "NEW"

              Case "DELETE"
                Dim columnFound As Boolean = False
                For Each currentColumn As columnInfo In _addressBaseTables(fileNo).columns
                  If currentColumn.Name.ToUpper = update.columnName.ToUpper Then
                    columnFound = True
                    ' The message is logged only the first time, so repeating a delete of the same
                    ' column just leaves it omitted.
                    If Not currentColumn.omitted Then
                      addToBothLogs(String.Format("Omitting {0}", update.columnName), False)
                    End If
                    currentColumn.omitted = True
                    Exit For
                  End If
                Next
                If Not columnFound Then
                  addToBothLogs(String.Format("'{0}' not found in {1} definition", update.columnName, definitiveFormatName(_addressdata)), False)
                  result = False
                End If
              Case "RENAME"
                Dim columnFound As Boolean = False
                For Each currentColumn As columnInfo In _addressBaseTables(fileNo).columns
                  If currentColumn.Name.ToUpper = update.oldColumnName.ToUpper Then
                    columnFound = True
                    addToBothLogs(String.Format("Renaming {0} as {1}", update.oldColumnName, update.columnName), False)
                    ' The rename changes the name in place, so a later update in the same list
                    ' must use the new name.
                    currentColumn.Name = update.columnName

                    Exit For
                  End If
                Next
                If Not columnFound Then
                  addToBothLogs(String.Format("'{0}' not found in {1} definition", update.oldColumnName, definitiveFormatName(_addressdata)), False)
                  result = False
                End If
            End Select
          Next 'Each update As columnUpdate
        Next 'fileNo
      Else
        result = False
      End If
    End If

    If result Then
      addToBothLogs("Mapping successful", False)
      PanelFinishPageInfo.Visible = False
    Else
      addToBothLogs("** Mapping failed **", False)
    End If
    Return result
  End Function

  ''' <summary>
  ''' Sends the message to the on-screen log through AddToLog and to _log; the time prefix applies
  ''' to _log only.
  ''' </summary>
  Private Sub addToBothLogs(ByVal message As String, prefixWithTime As Boolean)
    AddToLog(message)
    If prefixWithTime Then
      _log.WriteWithTime(message)
    Else
      _log.Write(message)
    End If
  End Sub

  ''' <summary>
  ''' Maps a format to its display name; any value not listed gives "NOT RECOGNISED".
  ''' </summary>
  Private Shared Function definitiveFormatName(ByVal formatNo As Enums.addressBase) As String
    Dim result As String = "NOT RECOGNISED"
    Select Case formatNo
      Case Enums.addressBase.None
        result = "NOT RECOGNISED"
      Case Enums.addressBase.standard
        result = "AddressBase"
      Case Enums.addressBase.standard_v2
        result = "AddressBase Version 2"
      Case Enums.addressBase.plus
        result = "AddressBase Plus"
      Case Enums.addressBase.plus_v2
        result = "AddressBase Plus Version 2"
      Case Enums.addressBase.premium
        result = "AddressBase Premium"
      Case Enums.addressBase.premium_v2
        result = "AddressBase Premium Version 2"
      Case Enums.addressBase.unrecognisedTable
        result = "Unrecognised table"
    End Select

    Return result
  End Function

  ''' <summary>
  ''' Checks the x-coordinate field of a split record: for a record whose first field is "11" it
  ''' reads street_start_x_coordinate, for "21" it reads x_coordinate, and any other record gives
  ''' False. Both indexes come from _addressBaseColumnNo.
  ''' </summary>
  Private Function PremiumStreetBlupHasOsCoord(ByVal fields As String()) As Boolean
    Dim result As Boolean = False
    If fields(0) = "11" Then result = Not String.IsNullOrWhiteSpace(fields(_addressBaseColumnNo.street_start_x_coordinate))
    If fields(0) = "21" Then result = Not String.IsNullOrWhiteSpace(fields(_addressBaseColumnNo.x_coordinate))
    Return result
  End Function

  ''' <summary>
  ''' Sets txtCon to the value supplied for cla in _cla, falling back to defaultValue. If there is
  ''' no value and no default, it shows a message and ends the process with _exitCode.
  ''' </summary>
  Private Sub populateFromCla(ByVal cla As String, ByRef txtCon As String, Optional ByVal defaultValue As String = "")
    txtCon = Nothing
    Dim clanumber As Integer = _cla.FindMatchSupplied(cla)
    If (clanumber > -1) Then
      txtCon = _cla.Arguments(clanumber).SuppliedValue
    ElseIf String.IsNullOrWhiteSpace(defaultValue) Then
      MyMsgBox(String.Format("-{0} not supplied", cla), vbExclamation, "")
      Environment.Exit(_exitCode)
    Else
      txtCon = defaultValue
    End If
    ' In Visual Basic an empty string compares equal to Nothing, so a value supplied as "" also
    ' ends the process.
    If txtCon = Nothing Then
      MyMsgBox(String.Format("-{0} not supplied", cla), vbExclamation, "")
      Environment.Exit(_exitCode)
    End If
  End Sub

  ''' <summary>
  ''' Sets the display text and _transactionSize from the value supplied for cla. An integer is used
  ''' as given, so "500" gives 500. A value starting with N (case-insensitive) gives 0 with "No
  ''' transactions", and one starting with W or F gives -1 with "Whole File". Any other value ends
  ''' the process. If nothing is supplied, it defaults to 0.
  ''' </summary>
  Private Sub populateTSizeFromCla(ByVal cla As String, ByRef txtCon As String)
    Dim clanumber As Integer = _cla.FindMatchSupplied(cla)
    If (clanumber > -1) Then
      Dim sTransactionSize As String = _cla.Arguments(clanumber).SuppliedValue
      Dim iTransactionSize As Integer = 0
      If Integer.TryParse(sTransactionSize, iTransactionSize) Then
        txtCon = sTransactionSize
        _transactionSize = iTransactionSize
      ElseIf sTransactionSize.ToUpper.StartsWith("N") Then
        txtCon = "No transactions"
        _transactionSize = 0
      ElseIf sTransactionSize.ToUpper.StartsWith("W") Or sTransactionSize.ToUpper.StartsWith("F") Then
        txtCon = "Whole File"
        _transactionSize = -1
      Else
        MyMsgBox(String.Format("-{0} value not recognised", cla), vbExclamation, "")
        Environment.Exit(_exitCode)
      End If
    Else
      txtCon = "No transactions"
      _transactionSize = 0
    End If
  End Sub

  ''' <summary>
  ''' Returns True only for LicCheckOK; every other result, and any exception, shows a message and
  ''' returns False.
  ''' </summary>
  Private Function LicenceCheck() As Boolean

    Dim feat As New Talbenor.Licencing.FeatureLicence("SIS|OCX|Mdl|ADBASE", "9.0")
    Dim response As Talbenor.Licencing.LicCheckResultEnum
    Try
      response = Talbenor.Licencing.TalbenorLicChecker.IsLicensed(feat, True)
      Select Case response
        Case Talbenor.Licencing.LicCheckResultEnum.LicCheckOK
          Return True
        Case Talbenor.Licencing.LicCheckResultEnum.LicCheckFeatureNotFound
          MyMsgBox("Licence not found", vbExclamation, _appName)
          Return False
        Case Talbenor.Licencing.LicCheckResultEnum.LicCheckLicenceExpired
          MyMsgBox("Licence has expired", vbExclamation, _appName)
          Return False
        Case Talbenor.Licencing.LicCheckResultEnum.LicCheckLicenceTrialExpired
          MyMsgBox("Trial licence has expired", vbExclamation, _appName)
          Return False
        Case Talbenor.Licencing.LicCheckResultEnum.LicCheckFailed
          MyMsgBox("Licence check returns" & vbNewLine & feat.ErrorString, vbExclamation, _appName)
          Return False
        Case Else
          MyMsgBox("Response not recognised: " & response, vbCritical, _appName)
          Return False
      End Select
    Catch ex As Exception
      MyMsgBox("Licence check exception:" & vbNewLine & ex.Message, vbCritical, _appName)
    End Try
    Return False
  End Function

  ''' <summary>
  ''' Rebuilds _fcHash from AddressBaseFeatureCodes.csv in the application folder. Each line needs a
  ''' word-character name and a digits-only number in its first two fields; blank lines and lines
  ''' starting with ' are skipped. Only the first entry for a name is kept, and later repeats are
  ''' listed in one message. If the file cannot be opened, _fcHash is left empty; a read error
  ''' clears it.
  ''' </summary>
  Private Sub readFeatureCodeDefinitions()
    _fcHash.Clear()
    Dim duplicates As New List(Of String)

    Dim fcodeDefns As String = Application.StartupPath & "\AddressBaseFeatureCodes.csv"

    Dim sr As StreamReader = Nothing
    Try
      sr = File.OpenText(fcodeDefns)
    Catch ex As Exception
      'exclamation, as this is a known error condition
      MyMsgBox(ex.Message, vbExclamation, _appName)
      Exit Sub
    End Try

    Dim currentLine As Long = 0
    Dim line As String = ""
    Try
      ' At end of file ReadLine returns Nothing. Nothing compares equal to "" in Visual Basic, so
      ' the last pass falls into the blank-line branch, which skips StartsWith, and then leaves
      ' the loop.
      While True
        currentLine += 1
        line = sr.ReadLine
        If line = "" Then
          'skip blank line
        ElseIf line.StartsWith("'") Then
          'skip comment
        Else
          ' Gather each field.
          Dim fields() As String = ParseFields(line, ",")

          'check there is more that one field and 
          'that first two fields match the pattern for feature code definition
          If fields.GetUpperBound(0) >= 1 Then
            If Regex.IsMatch(fields(0), "^\w+$") And _
               Regex.IsMatch(fields(1), "^\d+$") Then

              Try
                Dim fcName As String = fields(0)
                ' Lines whose number overflows Integer make CInt throw; the empty Catch then drops
                ' the line silently.
                Dim fcnumber As Integer = CInt(fields(1))
                ' This relies on the _fcHash indexer returning Nothing for a name not yet added.
                If IsNothing(_fcHash(fcName)) Then
                  _fcHash.Add(fcName, fcnumber)
                Else
                  duplicates.Add(fcName)
                End If
              Catch ex As Exception
              End Try
            End If
          End If
        End If
        If line Is Nothing Then Exit While
      End While
    Catch ex As Exception
      MyMsgBox("Error reading:" & vbNewLine & _
               fcodeDefns & vbNewLine & _
                ex.Message, vbCritical, _appName)
      _fcHash.Clear()
    End Try
    sr.Close()

    If duplicates.Count > 0 Then
      Dim msg As New StringBuilder
      msg.Append("The following classifications have duplicates in the feature code definition file:")
      For Each duplicate As String In duplicates
        msg.Append(vbNewLine)
        msg.Append(duplicate)
      Next
      MyMsgBox(msg.ToString, vbExclamation, _appName)
    End If

  End Sub


  ''' <summary>
  ''' Splits a line on a single-character Separator, which also goes into a regex character class.
  ''' Double-quoted fields keep their separators and lose their quotes, and every field is trimmed.
  ''' An opening quote is expected straight after a separator or at the line start, and a quoted
  ''' field must be closed. For example, A,"B,C",D gives A, B,C and D.
  ''' </summary>
  Private Function ParseFields(ByVal strRecord As String, ByVal Separator As String) As String()
    Dim oFields As New List(Of String)
    Dim strTrim As String = Trim(strRecord)
    ' A line without the separator comes back as one trimmed field.
    If Not Regex.IsMatch(strTrim, Separator) Then
      'no separators so just return the whole line as Field(0)
      Return {strTrim}
    End If
    Dim intLast As Integer = Len(strTrim)

    ' Check each character for a "
    Dim matches As MatchCollection = Regex.Matches(strTrim, "[" & Separator & """]")
    Dim iPos As Integer = 0
    Dim iMatch As Integer = 0
    While iPos <= intLast And iMatch < matches.Count
      ' Take a character.
      If matches(iMatch).Value = Separator Then
        ' if the current char is a separator (comma) take prev as field
        Dim strField As String = Mid(strTrim, iPos + 1, matches(iMatch).Index - iPos)
        oFields.Add(Trim(strField))
        iPos = matches(iMatch).Index + 1
        iMatch += 1
      Else
        ' Move to the next match which represents the closing quote
        iMatch += 1
        ' Skips any separators inside the quotes to reach the closing quote; in A,"B,C",D the
        ' comma at index 4 is passed over, stopping at the quote at index 6.
        While matches(iMatch).Value <> """" : iMatch += 1 : End While
        ' Take the string up to the closing quote as a field.
        Dim strField As String = Mid(strTrim, iPos + 2, matches(iMatch).Index - iPos - 1)
        oFields.Add(Trim(strField))
        ' If the closing quote is the last char then we're done.
        If iMatch = matches.Count Then
          iPos = intLast + 1
          Exit While
        End If
        'skip past seperator
        iMatch += 1
        'if end of line then stop
        If iMatch = matches.Count Then
          iPos = intLast + 1
          Exit While
        End If
        ' After a quoted field, matching resumes after the separator that follows the closing
        ' quote.
        iPos = matches(iMatch).Index + 1
        iMatch += 1
      End If
    End While

    ' Text after the last separator is the final field; a line ending in a separator, such as A,B,
    ' gives an empty third field.
    If iPos <= intLast Then
      ' Take the rest of the string as the last field.
      Dim strField As String = Mid(strTrim, iPos + 1, intLast - iPos)
      oFields.Add(Trim(strField))
    End If

    Dim result(oFields.Count - 1) As String
    For loopField As Integer = 0 To oFields.Count - 1
      result(loopField) = oFields(loopField)
    Next
    oFields.Clear()
    Return result
  End Function

End Class
