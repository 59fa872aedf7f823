Namespace WebControls

    ''' <summary>
    ''' The grid's database connection and the kind of database behind it.
    ''' </summary>
    Public Class DBConnection

        Private _connection As OleDbConnection
        Private _databaseEngine As String = String.Empty

        Public Sub New()
            _connection = New OleDbConnection()
        End Sub

        Public ReadOnly Property Connection() As OleDbConnection
            Get
                Return _connection
            End Get
        End Property

        ''' <summary>
        ''' "ACCESS", "MSSQL", "ORACLE", or empty for other providers.
        ''' </summary>
        Public Property DatabaseEngine() As String
            Get
                Return _databaseEngine
            End Get
            Set(ByVal Value As String)
                _databaseEngine = Value
            End Set
        End Property

    End Class

End Namespace
