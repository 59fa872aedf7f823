' Carries the primary-key values of an updated record as one string, which starts empty rather
' than Nothing.
Imports System
Namespace WebControls
Public Class UpdateRecordEventArgs
    Inherits EventArgs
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
