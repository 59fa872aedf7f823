Namespace System.Data.OleDb

    ''' <summary>
    ''' Runs its text on the connection's MariaDB session: the statements SqlRewriter makes of it run
    ''' in order, the ? parameters dealt out to them by position, and the last one gives the result.
    ''' A stored procedure runs as CALL name(?, ...), its parameters bound by position as in OLE DB.
    ''' </summary>
    Public NotInheritable Class OleDbCommand
        Inherits DbCommand

        Private _commandText As String = String.Empty
        Private _commandType As CommandType = CommandType.Text
        Private _commandTimeout As Integer = 30
        Private _connection As OleDbConnection
        Private _transaction As DbTransaction
        Private ReadOnly _parameters As New OleDbParameterCollection()
        Private _designTimeVisible As Boolean = True
        Private _updatedRowSource As UpdateRowSource = UpdateRowSource.Both
        Private _running As MySqlCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            _connection = connection
        End Sub

        Public Overrides Property CommandText() As String
            Get
                Return _commandText
            End Get
            Set(ByVal value As String)
                _commandText = If(value, String.Empty)
            End Set
        End Property

        Public Overrides Property CommandType() As CommandType
            Get
                Return _commandType
            End Get
            Set(ByVal value As CommandType)
                _commandType = value
            End Set
        End Property

        Public Overrides Property CommandTimeout() As Integer
            Get
                Return _commandTimeout
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then Throw New ArgumentException("Invalid CommandTimeout value " & value & "; the value must be >= 0.")
                _commandTimeout = value
            End Set
        End Property

        Public Shadows Property Connection() As OleDbConnection
            Get
                Return _connection
            End Get
            Set(ByVal value As OleDbConnection)
                _connection = value
            End Set
        End Property

        Protected Overrides Property DbConnection() As DbConnection
            Get
                Return _connection
            End Get
            Set(ByVal value As DbConnection)
                _connection = DirectCast(value, OleDbConnection)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters() As OleDbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection() As DbParameterCollection
            Get
                Return _parameters
            End Get
        End Property

        Protected Overrides Property DbTransaction() As DbTransaction
            Get
                Return _transaction
            End Get
            Set(ByVal value As DbTransaction)
                ' The transaction is only stored, and no statement here runs in it. The real
                ' OleDbCommand runs its work under the assigned transaction and checks it against
                ' the connection's transaction.
                _transaction = value
            End Set
        End Property

        Public Overrides Property DesignTimeVisible() As Boolean
            Get
                Return _designTimeVisible
            End Get
            Set(ByVal value As Boolean)
                _designTimeVisible = value
            End Set
        End Property

        Public Overrides Property UpdatedRowSource() As UpdateRowSource
            Get
                Return _updatedRowSource
            End Get
            Set(ByVal value As UpdateRowSource)
                _updatedRowSource = value
            End Set
        End Property

        ''' <summary>
        ''' Empty in this stub, so nothing is prepared or checked. The real OleDbCommand prepares
        ''' the command with the provider and requires an open connection.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        Public Overrides Sub Cancel()
            Dim running As MySqlCommand = _running
            If running IsNot Nothing Then running.Cancel()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Return Execute("ExecuteReader", behavior)
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using reader As OleDbDataReader = Execute("ExecuteScalar", CommandBehavior.Default)
                If reader.FieldCount > 0 AndAlso reader.Read() Then Return reader.GetValue(0)
                Return Nothing
            End Using
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Dim total As Integer = -1
            Dim statements As List(Of SqlStatement) = Nothing
            Dim session As OleDbConnection.Session = Begin("ExecuteNonQuery", statements)
            Dim values As List(Of Object) = ParameterValues()
            Dim used As Integer = 0
            For Each stmt As SqlStatement In statements
                Using cmd As MySqlCommand = MakeCommand(session, stmt, values, used)
                    _running = cmd
                    Try
                        Dim n As Integer = cmd.ExecuteNonQuery()
                        If n >= 0 Then total = If(total < 0, n, total + n)
                    Finally
                        _running = Nothing
                    End Try
                End Using
            Next
            Return total
        End Function

        Private Function Execute(ByVal method As String, ByVal behavior As CommandBehavior) As OleDbDataReader
            Dim statements As List(Of SqlStatement) = Nothing
            Dim session As OleDbConnection.Session = Begin(method, statements)
            Dim values As List(Of Object) = ParameterValues()
            Dim used As Integer = 0
            ' With SchemaOnly nothing is run for its effect (SQL Server's FMTONLY runs nothing either).
            Dim schemaOnly As Boolean = (behavior And CommandBehavior.SchemaOnly) <> 0
            For i As Integer = 0 To statements.Count - 2
                Using cmd As MySqlCommand = MakeCommand(session, statements(i), values, used)
                    If Not schemaOnly Then cmd.ExecuteNonQuery()
                End Using
            Next
            Dim last As MySqlCommand = MakeCommand(session, statements(statements.Count - 1), values, used)
            Dim inner As MySqlDataReader
            Try
                inner = last.ExecuteReader(behavior And Not CommandBehavior.CloseConnection)
            Catch
                last.Dispose()
                Throw
            End Try
            Dim reader As New OleDbDataReader(inner, last, _connection, behavior)
            session.Reader = reader
            Return reader
        End Function

        ''' <summary>Checks the command can run and gives its statements and a free session.</summary>
        Private Function Begin(ByVal method As String, ByRef statements As List(Of SqlStatement)) As OleDbConnection.Session
            If _connection Is Nothing Then
                Throw New InvalidOperationException(method & ": Connection property has not been initialized.")
            End If
            If _connection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException(method & " requires an open and available Connection. The connection's current state is closed.")
            End If
            If _commandText.Trim().Length = 0 Then
                Throw New InvalidOperationException(method & ": CommandText property has not been initialized")
            End If
            statements = New List(Of SqlStatement)
            If _commandType = CommandType.StoredProcedure Then
                Dim stmt As New SqlStatement()
                Dim marks As New List(Of String)
                For Each p As OleDbParameter In _parameters
                    ' Return-value parameters get no marker here, and no parameter value is
                    ' written back after the CALL. The real OleDbCommand fills output and
                    ' return-value parameters once the command has run.
                    If p.Direction <> ParameterDirection.ReturnValue Then marks.Add("?")
                Next
                stmt.Text = "CALL " & _commandText.Trim() & "(" & String.Join(", ", marks.ToArray()) & ")"
                stmt.ParameterCount = marks.Count
                statements.Add(stmt)
            ElseIf _commandType = CommandType.TableDirect Then
                Dim stmt As New SqlStatement()
                stmt.Text = "SELECT * FROM " & _commandText.Trim()
                statements.Add(stmt)
            Else
                statements = SqlRewriter.Rewrite(_commandText)
                If statements.Count = 0 Then
                    Throw New InvalidOperationException(method & ": CommandText property has not been initialized")
                End If
            End If
            Return _connection.AcquireSession()
        End Function

        Private Function ParameterValues() As List(Of Object)
            Dim values As New List(Of Object)
            For Each p As OleDbParameter In _parameters
                If p.Direction = ParameterDirection.ReturnValue Then Continue For
                values.Add(p.BoundValue())
            Next
            Return values
        End Function

        Private Function MakeCommand(ByVal session As OleDbConnection.Session, ByVal stmt As SqlStatement, ByVal values As List(Of Object), ByRef used As Integer) As MySqlCommand
            Dim cmd As New MySqlCommand(stmt.Text, session.Connection)
            cmd.CommandTimeout = _commandTimeout
            For i As Integer = 1 To stmt.ParameterCount
                If used >= values.Count Then
                    cmd.Dispose()
                    Throw New InvalidOperationException("No value given for one or more required parameters.")
                End If
                Dim p As New MySqlParameter()
                p.Value = values(used)
                used += 1
                cmd.Parameters.Add(p)
            Next
            Return cmd
        End Function

    End Class

End Namespace
