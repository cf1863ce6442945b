Imports Oracle.ManagedDataAccess
Imports Oracle.ManagedDataAccess.Client
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Public Class Oracle

#Region "Privileges"

    ''' <summary>
    ''' One row of USER_SYS_PRIVS, as filled in by GetUserPrivileges.
    ''' </summary>
    Public Structure UserPrivilege
        Public UserName As String
        Public Privilege As String
        Public AdminOption As Boolean
    End Structure
#End Region

#Region "Roles"

    ''' <summary>
    ''' One row of USER_ROLE_PRIVS; the YES/NO columns become Booleans in GetUserRoles.
    ''' </summary>
    Public Structure UserRole
        Public UserName As String
        Public GrantedRole As String
        Public AdminOption As Boolean
        Public DefaultRole As Boolean
        Public OSGranted As Boolean
    End Structure

#End Region

    ''' <summary>
    ''' The placeholders are filled in the order server, user, password, both by Connection and by
    ''' the two credential checks at the end of the class.
    ''' </summary>
    Private Const CONNECTION_STRING As String = "Data Source={0};User Id={1};Password={2};"

    Private _status As String = String.Empty

    Property Server As String

    Property User As String

    Property Password As String

    ''' <summary>
    ''' The connection is built lazily. If it is found open, reading the property closes it and
    ''' refreshes its string from the current Server, User and Password. So callers open it once and
    ''' then work through an object already bound to it (a command or adapter), never through a
    ''' second read while it is open.
    ''' </summary>
    Property Connection As OracleConnection
        Get
            If _connection Is Nothing Then
                _connection = New OracleConnection(String.Format(CONNECTION_STRING, Server, User, Password))
            End If
            If _connection.State = ConnectionState.Open Then
                _connection.Close()
                ' A connection passed to the constructor leaves Server empty, so its own
                ' connection string is kept.
                If Not String.IsNullOrEmpty(Server) Then
                    _connection.ConnectionString = String.Format(CONNECTION_STRING, Server, User, Password)
                End If
            End If
            Return _connection
        End Get
        Set(value As OracleConnection)
            _connection = value
        End Set
    End Property

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a '...' SQL literal, e.g. O'Brien becomes
    ''' O''Brien; Nothing passes through unchanged.
    ''' </summary>
    Private Shared Function EscapeLiteral(value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Accepts an unquoted name that starts with a letter and continues with letters, digits, _, $
    ''' or #, or a double-quoted name with no quote or NUL inside. SCOTT and "My Table" pass; 1ABC
    ''' fails.
    ''' </summary>
    Private Shared ReadOnly NamePattern As New Regex("^(?:[A-Za-z][A-Za-z0-9_$#]*|""[^""\x00]+"")$")
    ''' <summary>
    ''' Commas and spaces are allowed so that lists such as "CREATE SESSION, CREATE TABLE" pass,
    ''' while quotes, semicolons and parentheses do not.
    ''' </summary>
    Private Shared ReadOnly PrivilegePattern As New Regex("^[A-Za-z0-9_$#., ]+$")
    Private Shared ReadOnly SizePattern As New Regex("^[0-9]+$")

    ''' <summary>
    ''' Returns the value unchanged, so it can be used inline inside String.Format; any failure
    ''' throws before a statement is run.
    ''' </summary>
    Private Shared Function CheckName(value As String) As String
        If value Is Nothing OrElse Not NamePattern.IsMatch(value) Then
            Throw New ArgumentException(String.Format("Invalid Oracle name: {0}", value))
        End If
        Return value
    End Function

    ''' <summary>
    ''' The password is emitted as a double-quoted identifier, so empty values and values holding a
    ''' double quote or NUL, which cannot appear inside one, are rejected.
    ''' </summary>
    Private Shared Function QuotePassword(value As String) As String
        If String.IsNullOrEmpty(value) OrElse value.Contains("""") OrElse value.Contains(ChrW(0)) Then
            Throw New ArgumentException("Invalid password")
        End If
        Return """" & value & """"
    End Function

    ''' <summary>
    ''' Digits only; the value is written straight into the statement as a count of megabytes.
    ''' </summary>
    Private Shared Function CheckSize(value As String) As String
        If value Is Nothing OrElse Not SizePattern.IsMatch(value) Then
            Throw New ArgumentException(String.Format("Invalid size: {0}", value))
        End If
        Return value
    End Function

    ''' <summary>
    ''' Every part is checked while the SQL is built, so one invalid argument throws before anything
    ''' runs. DefaultTableSpace serves as both the default tablespace and the one with the unlimited
    ''' quota.
    ''' </summary>
    Public Sub CreateUser(UserName As String, Password As String, DefaultTableSpace As String, TempTableSpace As String)
        ' Define the CREATE USER SQL Statement
        Dim CreateUserSQL As New StringBuilder
        With CreateUserSQL
            .Append(String.Format("CREATE USER {0} ", CheckName(UserName)))
            .Append("PROFILE DEFAULT ")
            .Append(String.Format("IDENTIFIED BY {0} ", QuotePassword(Password)))
            .Append(String.Format("DEFAULT TABLESPACE {0} ", CheckName(DefaultTableSpace)))
            .Append(String.Format("TEMPORARY TABLESPACE {0} ", CheckName(TempTableSpace)))
            .Append(String.Format("QUOTA UNLIMITED ON {0} ", CheckName(DefaultTableSpace)))
            .Append("ACCOUNT UNLOCK")
        End With

        ' Create the user
        ExecuteNonQueryCommand(CreateUserSQL.ToString)
    End Sub

    ''' <summary>
    ''' With InitialSize "100" and AutoExtendSize "10" the statement reads SIZE 100M REUSE
    ''' AUTOEXTEND ON NEXT 10M. The data file name is written as an escaped string literal, not as
    ''' an identifier.
    ''' </summary>
    Public Sub CreateTableSpace(TableSpaceName As String, DataFileName As String, InitialSize As String, AutoExtendSize As String)
        ' Build the create tablespace SQL
        Dim CreateTableSpaceSQL As New StringBuilder
        With CreateTableSpaceSQL
            .Append(String.Format("CREATE SMALLFILE TABLESPACE {0} ", CheckName(TableSpaceName)))
            .Append(String.Format("DATAFILE '{0}' ", EscapeLiteral(DataFileName)))
            .Append(String.Format("SIZE {0}M REUSE ", CheckSize(InitialSize)))
            .Append(String.Format("AUTOEXTEND ON NEXT {0}M ", CheckSize(AutoExtendSize)))
            .Append("MAXSIZE UNLIMITED LOGGING EXTENT MANAGEMENT LOCAL SEGMENT SPACE MANAGEMENT AUTO")
        End With

        ' Execute the sql
        ExecuteNonQueryCommand(CreateTableSpaceSQL.ToString)
    End Sub

    ''' <summary>
    ''' The privilege is checked against PrivilegePattern rather than CheckName because it may hold
    ''' several words or a comma-separated list.
    ''' </summary>
    Public Sub GrantPrivileges(User As String, Privilege As String)
        If Privilege Is Nothing OrElse Not PrivilegePattern.IsMatch(Privilege) Then
            Throw New ArgumentException(String.Format("Invalid privilege: {0}", Privilege))
        End If
        Dim GrantSQL As String = String.Format("GRANT {0} TO {1}", Privilege, CheckName(User))
        ExecuteNonQueryCommand(GrantSQL)
    End Sub

    ''' <summary>
    ''' Both sides are lowercased, so the match ignores case; USER_TABLES covers only the connected
    ''' user's own tables.
    ''' </summary>
    Public Function TableExists(TableName As String) As Boolean
        Return ExecuteScalarCommand(String.Format("SELECT COUNT(*) FROM USER_TABLES WHERE LOWER(TABLE_NAME) = '{0}'", EscapeLiteral(TableName.ToLower))) > 0
    End Function

    ''' <summary>
    ''' ALL_TABLES covers the tables the connected user can see in any schema.
    ''' </summary>
    Public Function TableExists(Owner As String, TableName As String) As Boolean
        Return ExecuteScalarCommand(String.Format("SELECT COUNT(*) FROM ALL_TABLES WHERE LOWER(OWNER) = '{0}' AND LOWER(TABLE_NAME) = '{1}'", EscapeLiteral(Owner.ToLower), EscapeLiteral(TableName.ToLower))) > 0
    End Function

    Public Function TableSpaceExists(TablespaceName As String) As Boolean
        Return ExecuteScalarCommand(String.Format("SELECT COUNT(*) FROM DBA_TABLESPACES WHERE LOWER(TABLESPACE_NAME) = '{0}'", EscapeLiteral(TablespaceName.ToLower))) > 0
    End Function

    ''' <summary>
    ''' Unlike the other existence checks, this one needs exactly one match rather than more than
    ''' zero.
    ''' </summary>
    Public Function UserExists(UserName As String) As Boolean
        Return ExecuteScalarCommand(String.Format("SELECT count(*) FROM ALL_USERS WHERE LOWER(USERNAME) = '{0}'", EscapeLiteral(UserName.ToLower))) = 1
    End Function

    ''' <summary>
    ''' Reads the connected account's rows by column position: 0 is the user, 1 the privilege and 2
    ''' the admin option. Only "YES" maps to True.
    ''' </summary>
    Public Function GetUserPrivileges(UserName As String) As List(Of UserPrivilege)
        Dim UserPrivileges As New List(Of UserPrivilege)

        Dim dtPrivs As DataTable = ExecuteQueryCommand("SELECT * FROM USER_SYS_PRIVS")

        For Each r As DataRow In dtPrivs.Rows
            Dim Privilege As New UserPrivilege
            With Privilege
                .UserName = r(0)
                .Privilege = r(1)
                .AdminOption = (r(2).ToString = "YES")
            End With
            UserPrivileges.Add(Privilege)
        Next

        Return UserPrivileges
    End Function

    Public Function GetUserRoles(UserName As String, Connection As OracleConnection) As List(Of UserRole)
        Dim UserRoles As New List(Of UserRole)

        ' The explicit select list fixes the column positions read below.
        Dim dtRoles As DataTable = ExecuteQueryCommand("SELECT USERNAME, GRANTED_ROLE, ADMIN_OPTION, DEFAULT_ROLE, OS_GRANTED FROM USER_ROLE_PRIVS")

        For Each r As DataRow In dtRoles.Rows
            Dim userrole As New UserRole
            With userrole
                .UserName = r(0)
                .GrantedRole = r(1)
                .AdminOption = (r(2).ToString = "YES")
                .DefaultRole = (r(3).ToString = "YES")
                .OSGranted = (r(4).ToString = "YES")
            End With
            UserRoles.Add(userrole)
        Next

        Return UserRoles
    End Function

    ''' <summary>
    ''' Runs three independent steps (drop, re-add, fill), each in its own Try, so a failure is
    ''' logged through Log and the next step still runs.
    ''' </summary>
    Public Sub AlterBaseTableColumns(Schema As String, TableName As String, SpatialTableOwnerUsername As String, ManagementUsername As String)

        ' There are five columns to drop and re-create

        ' Drop the columns
        Dim DropSql As New StringBuilder
        DropSql.Append(String.Format("ALTER TABLE {0}.{1} ", CheckName(Schema), CheckName(TableName)))
        DropSql.Append("DROP(CREATED_BY, DATE_CREATED, PREVIOUSLY_ARCHIVED, VALID_TO, ARCHIVE_REASON)")
        Try
            ExecuteNonQueryCommand(DropSql.ToString)
        Catch ex As OracleException
            ' Oracle error 904 (invalid identifier) from the drop is ignored without logging; any
            ' other error is logged.
            If ex.Number = 904 Then
                ' Don't care, column doesn't exist
            Else
                ' Report the error and continue
                RaiseEvent Log(String.Format("Failed to drop columns on table {0}", TableName))
                RaiseEvent Log(ex.Message)
            End If

        End Try

        ' Create the columns
        Dim AddSql As New StringBuilder
        ' Re-adds the five columns empty, so the UPDATE below has to fill them.
        AddSql.Append(String.Format("ALTER TABLE {0}.{1} ", CheckName(Schema), CheckName(TableName)))
        AddSql.Append("ADD (")
        AddSql.Append("     CREATED_BY VARCHAR2(200), ")
        AddSql.Append("     DATE_CREATED DATE, ")
        AddSql.Append("     PREVIOUSLY_ARCHIVED VARCHAR2(1), ")
        AddSql.Append("     VALID_TO DATE, ")
        AddSql.Append("     ARCHIVE_REASON VARCHAR2(1))")

        Try
            ExecuteNonQueryCommand(AddSql.ToString)
            RaiseEvent Log(String.Format("Successfully created archive columns on table {0}", TableName))
        Catch ex As Exception
            ' column creation failed, report the error and continue
            RaiseEvent Log(String.Format("Failed to create columns on table {0}", TableName))
            RaiseEvent Log(ex.Message)
        End Try

        ' Update the archiving columns
        Dim UpdateQueryString As New StringBuilder
        ' The UPDATE targets SpatialTableOwnerUsername's schema rather than Schema. It has no
        ' WHERE clause, so every row is stamped with SYSDATE, the management user and 'N'.
        UpdateQueryString.Append(String.Format("UPDATE {0}.{1} ", CheckName(SpatialTableOwnerUsername), CheckName(TableName)))
        UpdateQueryString.Append("SET DATE_CREATED = SYSDATE, ")
        UpdateQueryString.Append(String.Format("CREATED_BY = '{0}', ", EscapeLiteral(ManagementUsername)))
        UpdateQueryString.Append("PREVIOUSLY_ARCHIVED = 'N'")

        Try
            ExecuteNonQueryCommand(UpdateQueryString.ToString)
            RaiseEvent Log(String.Format("Updated archiving values on table {0}", TableName))
        Catch ex As Exception
            ' Log the error, but do not attempt to modify this table further
            RaiseEvent Log("Failed to update base table archive values")
            RaiseEvent Log(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Fetches all column names of the table, matching OWNER and TABLE_NAME exactly as given, then
    ''' compares ColumnName case-insensitively and stops at the first match. A table with no rows
    ''' found yields False.
    ''' </summary>
    Private Function ColumnExists(Schema As String, TableName As String, ColumnName As String) As Boolean
        Dim SQL As New StringBuilder
        SQL.Append("SELECT COLUMN_NAME ")
        SQL.Append("FROM(DBA_TAB_COLUMNS) ")
        SQL.Append(String.Format("WHERE OWNER = '{0}' ", EscapeLiteral(Schema)))
        SQL.Append(String.Format("AND   TABLE_NAME = '{0}'", EscapeLiteral(TableName)))

        Dim dt As DataTable = ExecuteQueryCommand(SQL.ToString)
        Dim exists As Boolean = False

        For Each row As DataRow In dt.Rows
            If row.Item(0).ToString.ToLower = ColumnName.ToLower Then
                exists = True
                Exit For
            End If
        Next

        Return exists

    End Function

#Region "Constructors"

    ''' <summary>
    ''' Only the credentials are stored; the connection itself is built on the first read of
    ''' Connection.
    ''' </summary>
    Public Sub New(server As String, user As String, password As String)
        Me.Server = server
        Me.User = user
        Me.Password = password
    End Sub

    Public Sub New(connection As OracleConnection)
        Me._connection = connection
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Status As String
        Get
            Return _status
        End Get
    End Property

#End Region

    Public Sub New()
    End Sub

#Region "Private members"

    Private _connection As OracleConnection

#End Region


#Region " Commands "

    ''' <summary>
    ''' The connection is closed in Finally. An OracleException is rethrown as a plain Exception
    ''' carrying only its message, so callers cannot read an Oracle error number from this method.
    ''' </summary>
    Public Function ExecuteQueryCommand(sql As String) As DataTable
        ' Create and fill the datatable
        Dim dt As New DataTable
        Dim adapter As New OracleDataAdapter(sql, Connection)

        Try
            Connection.Open()
            adapter.Fill(dt)
        Catch ex As OracleException
            Throw New Exception(ex.Message)
        Finally
            Connection.Close()
        End Try

        ' Return the results
        Return dt
    End Function

    ''' <summary>
    ''' Errors propagate unchanged as OracleException, which AlterBaseTableColumns relies on to read
    ''' ex.Number.
    ''' </summary>
    Public Sub ExecuteNonQueryCommand(sql As String)
        Dim command As OracleCommand = Connection.CreateCommand
        command.CommandText = sql

        Try
            Connection.Open()
            command.ExecuteNonQuery()
        Finally
            Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The Finally block closes the connection before the scalar value reaches the caller.
    ''' </summary>
    Public Function ExecuteScalarCommand(sql As String) As Object

        Dim command As OracleCommand = Connection.CreateCommand
        command.CommandText = sql

        Try
            Connection.Open()
            Return command.ExecuteScalar
        Catch ex As OracleException
            Throw ex
        Finally
            Connection.Close()
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Returns the table's column names, each with Prefix, joined by ", ". Exclude goes verbatim
    ''' into NOT IN (...), so it must already be a list of quoted literals, e.g.
    ''' 'created_by','valid_to'. It is lowercased before use.
    ''' </summary>
    Friend Function GetTableColumns(Schema As String, Table As String, Prefix As String, Exclude As String) As String

        Dim sb As New StringBuilder
        Dim sql As New StringBuilder
        sql.Append("SELECT COLUMN_NAME ")
        sql.Append("FROM ALL_TAB_COLUMNS ")
        sql.Append(String.Format("WHERE LOWER(OWNER) = '{0}' ", EscapeLiteral(Schema.ToLower)))
        sql.Append(String.Format("AND   LOWER(TABLE_NAME) = '{0}' ", EscapeLiteral(Table.ToLower)))

        If Exclude.Length > 0 Then
            sql.Append(String.Format("AND LOWER(COLUMN_NAME) NOT IN ({0})", Exclude.ToLower))
        End If

        Dim dt As DataTable = ExecuteQueryCommand(sql.ToString)

        For Each row As DataRow In dt.Rows
            sb.Append(String.Format("{0}{1}, ", Prefix, row.Item(0)))
        Next

        ' Remove last comma
        Return Mid(sb.ToString, 1, Math.Max(0, sb.ToString.Length - 2))

    End Function

    ''' <summary>
    ''' Reports the outcome through message as well as the return value. On failure the exception
    ''' text becomes the message.
    ''' </summary>
    Friend Function TestConnection(ByRef message As String) As Boolean
        Dim result As Boolean = True

        Try
            'Open the connection
            Connection.Open()

            'Close the connection
            Connection.Close()
            message = "Connection successful"

        Catch ex As Exception
            message = ex.Message
            result = False
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Raised by AlterBaseTableColumns for progress and failure messages.
    ''' </summary>
    Friend Event Log(Message As String)

    ''' <summary>
    ''' Tests the credentials by opening a separate connection; any exception gives False, so a bad
    ''' password, a missing user and an unreachable server all look the same.
    ''' </summary>
    Public Shared Function UserExists(Server As String, UserName As String, Password As String) As Boolean

        Dim result As Boolean = False

        Try
            ' Create the connection
            Using OraConn As New OracleConnection(String.Format(CONNECTION_STRING, Server, UserName, Password))
                OraConn.Open()
                OraConn.Close()
            End Using
            result = True
        Catch ex As Exception
            result = False
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Returns 1 when ALL_USERS does not hold exactly one user of that name, -1 when a login with
    ''' the given credentials succeeds, and 0 when the user exists but the login fails.
    ''' </summary>
    Public Function CheckUserOk(Server As String, UserName As String, Password As String) As Integer

        Dim result As Integer = 1

        ' The name is uppercased before an exact comparison, e.g. "scott" is matched as 'SCOTT'.
        ' The count runs on this instance's connection, while the login test uses the Server
        ' argument.
        Dim UserCount As Integer = CInt(ExecuteScalarCommand(String.Format("SELECT COUNT(*) FROM ALL_USERS WHERE USERNAME='{0}'", EscapeLiteral(UserName.ToUpper))))
        If UserCount = 1 Then
            Try
                Using OraConn As New OracleConnection(String.Format(CONNECTION_STRING, Server, UserName, Password))
                    OraConn.Open()
                    OraConn.Close()
                End Using
                result = -1
            Catch ex As Exception
                result = 0
            End Try
        End If

        Return result

    End Function

End Class
