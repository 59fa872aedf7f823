Namespace System.Data.OleDb

    ''' <summary>Fills DataSets and DataTables through an OleDbCommand (Fill and FillSchema come from DbDataAdapter).</summary>
    Public NotInheritable Class OleDbDataAdapter
        Inherits DbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnectionString As String)
            Me.SelectCommand = New OleDbCommand(selectCommandText, New OleDbConnection(selectConnectionString))
        End Sub

        Public Shadows Property SelectCommand() As OleDbCommand
            Get
                Return DirectCast(MyBase.SelectCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.SelectCommand = value
            End Set
        End Property

    End Class

End Namespace
