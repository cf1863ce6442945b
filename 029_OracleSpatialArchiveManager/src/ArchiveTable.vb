' Sets up and tears down archiving for an Oracle spatial table, where an ARC_ copy of the source
' table receives the old version of each updated or deleted row. The archive table, spatial index
' and three trigger names are all derived from the first 21 characters of the source table name,
' so every method refers to the same objects. CreateArchiveTable builds the empty copy and its
' spatial metadata, which CreateArchiveIndex then indexes. The trigger methods install the row
' capture, and UpdateMetaData records all derived names in ARCHIVE_METADATA. DeactivateArchiving
' drops the triggers and that record but leaves the archive table in place.
Imports Oracle.ManagedDataAccess.Client
Imports System.Text
Public Class ArchiveTable
    Private _sourceTableSchema As String
    Private _archiveTableSchema As String
    Private _oracle As Oracle
    Friend Event log(ByVal Message As String)

    ''' <summary>
    ''' All three names are uppercased here, so the derived names and the comparisons in
    ''' UpdateMetaData work on uppercase text regardless of how the caller spelled them.
    ''' </summary>
    Sub New(ByVal SourceTableName As String, ByVal SourceTableSchema As String, ByVal ArchiveTableSchema As String, ByVal Oracle As Oracle)
        Me.SourceTableName = SourceTableName.ToUpper
        Me.SourceTableSchema = SourceTableSchema.ToUpper
        Me.ArchiveTableSchema = ArchiveTableSchema.ToUpper
        _oracle = Oracle
    End Sub

    Private _sourceTableName As String
    Public Property SourceTableName() As String
        Get
            Return _sourceTableName
        End Get
        Set(ByVal value As String)
            _sourceTableName = value.ToUpper
        End Set
    End Property

    ''' <summary>
    ''' Unlike SourceTableName, this setter keeps the case it is given; only the constructor
    ''' uppercases the schema, and UpdateMetaData compares this value against uppercased stored
    ''' schemas.
    ''' </summary>
    Public Property SourceTableSchema() As String
        Get
            Return _sourceTableSchema
        End Get
        Set(ByVal value As String)
            _sourceTableSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Derived attribute
    ''' </summary>
    Public ReadOnly Property ArchiveTableName() As String
        Get
            ' Example: source "ROADS" gives "ARC_ROADS"; a 25-character source name is cut to its
            ' first 21 characters, giving a 25-character archive name.
            Return String.Format("ARC_{0}", Mid(SourceTableName, 1, 21).Trim(" "c).ToUpper)
        End Get
    End Property

    Public Property ArchiveTableSchema() As String
        Get
            Return _archiveTableSchema
        End Get
        Set(ByVal value As String)
            _archiveTableSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Derived attribute
    ''' </summary>
    Public ReadOnly Property ArchiveIndexName() As String
        Get
            ' With the 21-character cut, the longest result is 4 + 21 + 5 = 30 characters, the
            ' longest of all the derived names.
            Return String.Format("ARC_{0}_SIDX", Mid(SourceTableName, 1, 21).Trim(" "c).ToUpper)
        End Get
    End Property

    ''' <summary>
    ''' Derived attribute
    ''' </summary>
    Public ReadOnly Property InsertTriggerName() As String
        Get
            Return String.Format("TRG_{0}_INS", Mid(SourceTableName, 1, 21).Trim(" "c).ToUpper)
        End Get
    End Property

    ''' <summary>
    ''' Derived attribute
    ''' </summary>
    Public ReadOnly Property UpdateTriggerName() As String
        Get
            Return String.Format("TRG_{0}_UPD", Mid(SourceTableName, 1, 21).Trim(" "c).ToUpper)
        End Get
    End Property

    ''' <summary>
    ''' Derived attribute
    ''' </summary>
    Public ReadOnly Property DeleteTriggerName() As String
        Get
            Return String.Format("TRG_{0}_DEL", Mid(SourceTableName, 1, 21).Trim(" "c).ToUpper)
        End Get
    End Property

    Public Function CreateArchiveTable() As Boolean
        ' The whole body is skipped when the archive table already exists, so a repeat call also
        ' leaves its spatial metadata untouched.
        If _oracle.TableExists(_archiveTableSchema, ArchiveTableName) = False Then
            ' create archive table based on source table
            Dim sb As New StringBuilder
            ' The WHERE 1=2 condition matches no rows, so this copies the source table's column
            ' structure into the archive schema without copying any data.
            sb.Append(String.Format("CREATE TABLE {0}.{1} ", _archiveTableSchema, ArchiveTableName))
            sb.Append(String.Format("AS SELECT * FROM {0}.{1} ", SourceTableSchema, SourceTableName))
            sb.Append("WHERE 1=2")
            _oracle.ExecuteNonQueryCommand(sb.ToString)

            'delete the metadata from sdo_geom_metadata_table for the new archive table (it should not exist anyway)
            sb = New StringBuilder
            ' Clearing any existing entry first keeps the insert below from adding a second
            ' metadata row for the same archive table; owner and name are compared in lowercase,
            ' so stored case does not matter.
            sb.Append("DELETE FROM MDSYS.SDO_GEOM_METADATA_TABLE ")
            sb.Append(String.Format("WHERE LOWER(SDO_OWNER) = '{0}' ", ArchiveTableSchema.ToLower))
            sb.Append(String.Format("AND   LOWER(SDO_TABLE_NAME) = '{0}'", ArchiveTableName.ToLower))
            _oracle.ExecuteNonQueryCommand(sb.ToString)

            'insert the metadata info for the archive table based on the metadata of the source table
            sb = New StringBuilder
            ' Each spatial column registered for the source table is copied under the archive
            ' owner and name, keeping its dimension info and SRID.
            sb.Append("INSERT INTO MDSYS.SDO_GEOM_METADATA_TABLE ")
            sb.Append("SELECT ")
            sb.Append(String.Format("'{0}', '{1}', ", _archiveTableSchema, ArchiveTableName))
            sb.Append("SDO_COLUMN_NAME, SDO_DIMINFO, SDO_SRID ")
            sb.Append("FROM MDSYS.SDO_GEOM_METADATA_TABLE ")
            sb.Append(String.Format("WHERE LOWER(SDO_OWNER) = '{0}' ", SourceTableSchema.ToLower))
            sb.Append(String.Format("AND   LOWER(SDO_TABLE_NAME) = '{0}'", SourceTableName.ToLower))
            _oracle.ExecuteNonQueryCommand(sb.ToString)
        End If
    End Function

    Public Function CreateArchiveIndex() As Boolean


        Dim sb As New StringBuilder
        ' The spatial index is built on the GEOMETRY column of the archive table, so
        ' CreateArchiveTable must have created that table and its metadata first.
        sb.Append(String.Format("CREATE INDEX {0}.{1} ", _archiveTableSchema, ArchiveIndexName))
        sb.Append(String.Format("ON {0}.{1} (GEOMETRY)", _archiveTableSchema, ArchiveTableName))
        sb.Append("INDEXTYPE IS MDSYS.SPATIAL_INDEX ")
        sb.Append("PARAMETERS ('  LAYER_GTYPE=COLLECTION SDO_RTR_PCTFREE=10 TABLESPACE=SPATIAL_ARCHIVE INITIAL=64K ')")

        Try
            _oracle.ExecuteNonQueryCommand(sb.ToString)
        Catch ex As Exception
            ' Only an error whose message contains 00955 is swallowed; any other failure is
            ' rethrown to the caller.
            If ex.Message.ToLower.Contains("00955") = False Then
                Throw
            End If
        End Try
    End Function

    Public Sub UpdateMetaData()
        Dim dt As New DataTable
        Dim cmd As OracleCommand = _oracle.Connection.CreateCommand

        'Note: schema should be put before table name, but here the table is always ARCHIVE_METADATA!
        cmd.CommandText = "SELECT * FROM ARCHIVE_METADATA"
        ' The command builder derives the insert, update and delete statements from this SELECT,
        ' which adapter.Update later uses to write the changed row back.
        Dim adapter As New OracleDataAdapter(cmd)
        Dim builder As New OracleCommandBuilder(adapter)
        adapter.InsertCommand = builder.GetInsertCommand()
        adapter.UpdateCommand = builder.GetUpdateCommand()
        adapter.DeleteCommand = builder.GetDeleteCommand()

        ' The whole ARCHIVE_METADATA table is loaded into memory, and the connection is closed
        ' again before the rows are searched.
        _oracle.Connection.Open()
        adapter.Fill(dt)
        _oracle.Connection.Close()

        Dim updated As Boolean = False

        For i As Integer = 0 To dt.Rows.Count - 1
            ' The table name must match exactly, while the stored schema is uppercased before
            ' comparison. The first matching row is overwritten, and otherwise a new row is
            ' appended.
            If dt.Rows(i).Item("BASE_TABLE_NAME").ToString = _sourceTableName And _
               dt.Rows(i).Item("BASE_SCHEMA").ToString.ToUpper = _sourceTableSchema Then
                SetTableRowValues(dt, i)
                updated = True
                Exit For
            End If
        Next

        If Not updated Then
            Dim newRowNo As Integer = dt.Rows.Count
            ' The new row's index equals the old row count, which is why newRowNo is read before
            ' the add.
            dt.Rows.Add()
            SetTableRowValues(dt, newRowNo)
        End If

        ' Only the single modified or added row has a pending change, so Update sends one UPDATE
        ' or one INSERT.
        adapter.Update(dt)
        _oracle.Connection.Close()
    End Sub

    ''' <summary>
    ''' ARCHIVE_STARTED_DATE is reset to today even when an existing row is being refreshed.
    ''' </summary>
    Private Sub SetTableRowValues(ByRef dt As DataTable, ByVal rowNo As Integer)
        dt.Rows(rowNo).Item("BASE_TABLE_NAME") = _sourceTableName
        dt.Rows(rowNo).Item("BASE_SCHEMA") = _sourceTableSchema
        dt.Rows(rowNo).Item("ARCHIVE_INDEX_NAME") = ArchiveIndexName
        dt.Rows(rowNo).Item("ARCHIVE_SCHEMA") = _archiveTableSchema
        dt.Rows(rowNo).Item("ARCHIVE_STARTED_DATE") = Today
        dt.Rows(rowNo).Item("ARCHIVE_TABLE_NAME") = ArchiveTableName
        dt.Rows(rowNo).Item("DELETE_TRIGGER_NAME") = DeleteTriggerName
        dt.Rows(rowNo).Item("UPDATE_TRIGGER_NAME") = UpdateTriggerName
        dt.Rows(rowNo).Item("INSERT_TRIGGER_NAME") = InsertTriggerName
    End Sub

    Public Sub CreateInsertTrigger()
        ' The grant lets the source schema insert into the archive table, which the update and
        ' delete triggers, owned by that schema, do when they fire.
        _oracle.GrantPrivileges(_sourceTableSchema, String.Format("INSERT ON {0}.{1}", _archiveTableSchema, ArchiveTableName))

        Dim sb As New StringBuilder
        sb.Append("CREATE OR REPLACE ")
        sb.Append(String.Format("TRIGGER {0}.{1} BEFORE INSERT ON {0}.{2} ", _sourceTableSchema, InsertTriggerName, _sourceTableName))
        ' automaticaly when a new row is created, we need to set the status to new. We also need to set the date_created and created_by.
        sb.Append("FOR EACH ROW ")
        sb.Append("DECLARE v_current_user varchar2(4000); ")
        sb.Append("BEGIN ")
        ' Builds a text such as "SESSION_USER: X. OS_USER: Y" identifying who made the change,
        ' stored later in CREATED_BY.
        sb.Append("SELECT 'SESSION_USER: '||sys_context('USERENV','SESSION_USER')||'. OS_USER: '||sys_context('USERENV','OS_USER') INTO v_current_user FROM DUAL; ")
        sb.Append(":NEW.CREATED_BY := v_current_user; ")
        sb.Append(":NEW.DATE_CREATED := SYSDATE; ")
        ' New rows are marked as never archived; the update trigger flips this to 'Y' once an old
        ' version has been copied out.
        sb.Append(":NEW.PREVIOUSLY_ARCHIVED := 'N'; ")
        sb.Append("END; ")
        _oracle.ExecuteNonQueryCommand(sb.ToString)

    End Sub

    Public Sub CreateUpdateTrigger()
        'get columns but make sure to exclude some columns
        Dim columnsToExclude As String = "'VALID_TO', 'ARCHIVE_REASON'"

        ' Both calls use the same exclusion list, so the plain column list and the
        ' ":OLD."-prefixed value list are built from the same columns for the INSERT below.
        Dim strColumns As String = _oracle.GetTableColumns(_sourceTableSchema, _sourceTableName, "", columnsToExclude)
        Dim strValues As String = _oracle.GetTableColumns(_sourceTableSchema, _sourceTableName, ":OLD.", columnsToExclude)

        Dim sb As New StringBuilder
        sb.Append("CREATE OR REPLACE ")
        ' Restricting the trigger to the listed columns means updates touching only VALID_TO or
        ' ARCHIVE_REASON do not archive a row.
        sb.Append(String.Format("TRIGGER {1}.{2} BEFORE UPDATE OF {0} ON {1}.{3} ", strColumns, _sourceTableSchema, UpdateTriggerName, _sourceTableName))
        sb.Append("FOR EACH ROW ")
        sb.Append("DECLARE v_current_user varchar2(4000); ")
        sb.Append("BEGIN ")
        sb.Append("SELECT 'SESSION_USER: '||sys_context('USERENV','SESSION_USER')||'. OS_USER: '||sys_context('USERENV','OS_USER') INTO v_current_user FROM DUAL; ")
        ' The old row values go into the archive with VALID_TO set to the change time and reason
        ' 'U'.
        sb.Append(String.Format("INSERT INTO {0}.{1} ({2}, VALID_TO, ARCHIVE_REASON)", _archiveTableSchema, ArchiveTableName, strColumns))
        sb.Append("VALUES ")
        sb.Append(String.Format("({0}, SYSDATE, 'U'); ", strValues))
        ' The updated row is restamped as a new version, so its creation details describe the
        ' update rather than the original insert.
        sb.Append(":NEW.date_created := SYSDATE; ")
        sb.Append(":NEW.created_by := v_current_user; ")
        sb.Append(":NEW.previously_archived := 'Y'; ")
        sb.Append("END; ")
        _oracle.ExecuteNonQueryCommand(sb.ToString)


    End Sub

    Public Sub CreateDeleteTrigger()
        'get columns but make sure to exclude some columns
        Dim columnsToExclude As String = "'CREATED_BY', 'VALID_TO', 'ARCHIVE_REASON'"

        ' CREATED_BY is excluded here because the archive row gets the deleting user in that
        ' column instead of the original creator.
        Dim strColumns As String = _oracle.GetTableColumns(_sourceTableSchema, _sourceTableName, "", columnsToExclude)
        Dim strValues As String = _oracle.GetTableColumns(_sourceTableSchema, _sourceTableName, ":OLD.", columnsToExclude)

        Dim sb As New StringBuilder
        sb.Append("CREATE OR REPLACE ")
        sb.Append(String.Format("TRIGGER {0}.{1} BEFORE DELETE ON {0}.{2} ", _sourceTableSchema, DeleteTriggerName, _sourceTableName))
        sb.Append("FOR EACH ROW ")
        sb.Append("DECLARE v_current_user varchar2(4000); ")
        sb.Append("BEGIN ")
        sb.Append("SELECT 'SESSION_USER: '||sys_context('USERENV','SESSION_USER')||'. OS_USER: '||sys_context('USERENV','OS_USER') INTO v_current_user FROM DUAL; ")

        ' The copied row is marked with reason 'D', and its VALID_TO is set to the deletion time.
        sb.Append(String.Format("INSERT INTO {0}.{1} ({2}, CREATED_BY, VALID_TO, ARCHIVE_REASON) ", _archiveTableSchema, ArchiveTableName, strColumns))

        sb.Append(String.Format("VALUES ({0}, v_current_user, SYSDATE, 'D'); ", strValues))
        sb.Append("END; ")
        _oracle.ExecuteNonQueryCommand(sb.ToString)
    End Sub

    Public Sub DeactivateArchiving()
        ' Each of the three drops tolerates only an error whose message contains 04080, so
        ' deactivating works even when some triggers were never created.
        Dim sql As String = String.Format("DROP TRIGGER {0}.{1}", _sourceTableSchema, InsertTriggerName)
        Try
            _oracle.ExecuteNonQueryCommand(sql)
        Catch ex As Exception
            If ex.Message.ToLower.Contains("04080") = False Then
                Throw
            End If
        End Try

        'next
        sql = String.Format("DROP TRIGGER {0}.{1}", _sourceTableSchema, UpdateTriggerName)
        Try
            _oracle.ExecuteNonQueryCommand(sql)
        Catch ex As Exception
            If ex.Message.ToLower.Contains("04080") = False Then
                Throw
            End If
        End Try

        'next
        sql = String.Format("DROP TRIGGER {0}.{1}", _sourceTableSchema, DeleteTriggerName)
        Try
            _oracle.ExecuteNonQueryCommand(sql)
        Catch ex As Exception
            If ex.Message.ToLower.Contains("04080") = False Then
                Throw
            End If
        End Try

        'next remove from metacatalog table
        sql = String.Format("DELETE FROM ARCHIVE_METADATA WHERE LOWER(BASE_SCHEMA) = '{0}' AND LOWER(BASE_TABLE_NAME) = '{1}'", _sourceTableSchema.ToLower, _sourceTableName.ToLower)
        ' The metadata record is removed by case-insensitive match, while the archive table, its
        ' index and its rows are kept.
        _oracle.ExecuteNonQueryCommand(sql)
    End Sub
End Class
