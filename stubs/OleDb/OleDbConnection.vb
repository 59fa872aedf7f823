' OleDbStandIn: a stand-in for the OLE DB data provider (System.Data.OleDb). Mono's own OleDb
' classes throw NotImplementedException, so this assembly defines the OleDb types and members the
' project calls and hands the work to MariaDB through MySqlConnector: OLE DB connection strings are
' mapped to MySqlConnector's, sessions run in sql_mode MSSQL, the few T-SQL forms the project sends
' are rewritten (SqlRewriter), and reader schemas report the OleDbType and DBTYPE_ names that SQL
' Server's OLE DB provider gives (TypeMap).

Namespace System.Data.OleDb

    Public NotInheritable Class OleDbConnection
        Inherits DbConnection

        Private _connectionString As String = String.Empty
        Private _mysqlConnectionString As String = String.Empty
        Private _database As String = String.Empty
        Private _dataSource As String = String.Empty
        ' The first is the connection itself; the others are opened, like SQLOLEDB's implicit
        ' connections, when a command runs while a reader still holds the ones before.
        Private ReadOnly _sessions As New List(Of Session)

        Friend NotInheritable Class Session
            Public Connection As MySqlConnection
            Public Reader As OleDbDataReader
        End Class

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString() As String
            Get
                Return _connectionString
            End Get
            Set(ByVal value As String)
                If State <> ConnectionState.Closed Then
                    Throw New InvalidOperationException("Not allowed to change the 'ConnectionString' property. The connection's current state is open.")
                End If
                _connectionString = If(value, String.Empty)
                _mysqlConnectionString = MapConnectionString(_connectionString, _database, _dataSource)
            End Set
        End Property

        ''' <summary>
        ''' OLE DB keywords to MySqlConnector's: Provider is dropped, Data Source becomes Server (a
        ''' SQL Server instance name or ",port" is split off), Initial Catalog becomes Database; User
        ''' ID and Password stay; other keywords stay if MySqlConnector knows them.
        ''' </summary>
        Private Shared Function MapConnectionString(ByVal oleDb As String, ByRef database As String, ByRef dataSource As String) As String
            Dim source As New DbConnectionStringBuilder()
            source.ConnectionString = oleDb
            Dim target As New MySqlConnectionStringBuilder()
            database = String.Empty
            dataSource = String.Empty
            For Each key As String In source.Keys
                Dim value As String = Convert.ToString(source(key), CultureInfo.InvariantCulture)
                Select Case key.ToLowerInvariant()
                    Case "provider", "integrated security", "trusted_connection", "ole db services",
                         "auto translate", "packet size", "workstation id", "use procedure for prepare",
                         "use encryption for data", "tag with column collation when possible",
                         "current language", "network library", "network", "persist security info"
                        ' nothing for MariaDB to do with these
                    Case "data source", "server", "address", "addr", "network address", "host"
                        dataSource = value
                        Dim host As String = value
                        Dim comma As Integer = host.IndexOf(","c)
                        If comma >= 0 Then
                            target.Port = CUInt(host.Substring(comma + 1).Trim())
                            host = host.Substring(0, comma)
                        End If
                        Dim slash As Integer = host.IndexOf("\"c)
                        If slash >= 0 Then host = host.Substring(0, slash)
                        host = host.Trim()
                        If host = "" OrElse host = "." OrElse host.ToLowerInvariant() = "(local)" Then host = "localhost"
                        target.Server = host
                    Case "initial catalog", "database"
                        database = value
                        target.Database = value
                    Case "user id", "uid", "user", "username"
                        target.UserID = value
                    Case "password", "pwd"
                        target.Password = value
                    Case Else
                        Try
                            target(key) = value
                        Catch ex As ArgumentException
                            ' a keyword MySqlConnector does not know
                        End Try
                End Select
            Next
            ' The samples' SQL has no user variables, but @ in it must not fail as a missing
            ' parameter; zero dates read as DateTime.MinValue rather than throwing. The session runs
            ' with NO_BACKSLASH_ESCAPES (a backslash in a T-SQL literal is an ordinary character), so
            ' MySqlConnector must escape parameter values the same way.
            target.AllowUserVariables = True
            target.ConvertZeroDateTime = True
            target.NoBackslashEscapes = True
            Return target.ConnectionString
        End Function

        Public Overrides ReadOnly Property Database() As String
            Get
                Return _database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource() As String
            Get
                Return _dataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion() As String
            Get
                If State <> ConnectionState.Open Then Throw New InvalidOperationException("Invalid operation. The connection is closed.")
                Return _sessions(0).Connection.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State() As ConnectionState
            Get
                If _sessions.Count > 0 AndAlso _sessions(0).Connection.State = ConnectionState.Open Then Return ConnectionState.Open
                Return ConnectionState.Closed
            End Get
        End Property

        Public Overrides Sub Open()
            If State = ConnectionState.Open Then
                Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            End If
            If _connectionString.Length = 0 Then
                Throw New InvalidOperationException("The ConnectionString property has not been initialized.")
            End If
            CloseSessions()
            _sessions.Add(OpenSession())
            OnStateChange(New StateChangeEventArgs(ConnectionState.Closed, ConnectionState.Open))
        End Sub

        ''' <summary>
        ''' Opens one MariaDB session in sql_mode MSSQL ([names] in brackets, || joins strings), with
        ''' NO_BACKSLASH_ESCAPES so that string literals read as they do in T-SQL, and strict, so
        ''' that a value the column can't hold is refused as SQL Server refuses it.
        ''' </summary>
        Private Function OpenSession() As Session
            Dim s As New Session()
            s.Connection = New MySqlConnection(_mysqlConnectionString)
            s.Connection.Open()
            Try
                Using cmd As New MySqlCommand("SET SESSION sql_mode='MSSQL,NO_BACKSLASH_ESCAPES,STRICT_ALL_TABLES'", s.Connection)
                    cmd.ExecuteNonQuery()
                End Using
            Catch
                s.Connection.Dispose()
                Throw
            End Try
            Return s
        End Function

        ''' <summary>
        ''' A session of this connection that no open reader holds: the connection's own, or else
        ''' another one opened for the purpose (SQL Server's OLE DB provider does the same).
        ''' </summary>
        Friend Function AcquireSession() As Session
            For Each s As Session In _sessions
                If s.Reader Is Nothing OrElse s.Reader.IsClosed Then
                    s.Reader = Nothing
                    Return s
                End If
            Next
            Dim extra As Session = OpenSession()
            _sessions.Add(extra)
            Return extra
        End Function

        Public Overrides Sub Close()
            Dim wasOpen As Boolean = (State = ConnectionState.Open)
            CloseSessions()
            If wasOpen Then OnStateChange(New StateChangeEventArgs(ConnectionState.Open, ConnectionState.Closed))
        End Sub

        Private Sub CloseSessions()
            For Each s As Session In _sessions
                s.Connection.Dispose()
            Next
            _sessions.Clear()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException("OleDbStandIn: ChangeDatabase is not supported.")
        End Sub

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            Throw New NotSupportedException("OleDbStandIn: transactions are not supported.")
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Dim cmd As New OleDbCommand()
            cmd.Connection = Me
            Return cmd
        End Function

    End Class

End Namespace
