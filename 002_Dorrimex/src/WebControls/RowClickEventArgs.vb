Namespace WebControls
Public Class RowClickEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' The clicked row's primary key values, joined by commas. Starts as String.Empty.
    ''' </summary>
    Private _primaryKeyValues As String = String.Empty
    Public Property PrimaryKeyValues() As String
        Get
            Return _primaryKeyValues
        End Get
        Set(ByVal Value As String)
            _primaryKeyValues = Value
        End Set
    End Property
End Class
End Namespace
