Imports System.Collections

Namespace WebControls

    ''' <summary>
    ''' Column name and value pairs are kept as strings in the order they were added, and can be
    ''' read back by index or by column name ignoring case.
    ''' </summary>
    Public Class DbUpdateFieldsCollection

        Inherits CollectionBase

        ''' <summary>
        ''' This public field has no default, so it stays Nothing until a caller sets it; nothing in
        ''' this class reads it.
        ''' </summary>
        Public CollectionName As String

        Default Public ReadOnly Property Item(ByVal Index As Integer) As DbUpdateFieldItem
            Get
                Return (CType(List(Index), DbUpdateFieldItem))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal ColumnName As String) As DbUpdateFieldItem
            Get
                Return Find(ColumnName)
            End Get
        End Property

        ''' <summary>
        ''' The first item whose name matches wins, so a later item with the same name in another
        ''' case is never returned by this lookup. An unknown name gives Nothing.
        ''' </summary>
        Private Function Find(ByVal ColumnName As String) As DbUpdateFieldItem
            Dim DbUpdateField As DbUpdateFieldItem
            For Each DbUpdateField In List
                'mmhh not sure how will behave if there is another Item with different case
                If UCase(DbUpdateField.ColumnName) = UCase(ColumnName) Then Return DbUpdateField
            Next
            Return Nothing
        End Function

        Public Sub Add(ByVal DbUpdateField As DbUpdateFieldItem)
            List.Add(DbUpdateField)
        End Sub

        ''' <summary>
        ''' There is no check for an existing name, so adding the same column twice keeps both
        ''' entries, and the string indexer returns the earlier one.
        ''' </summary>
        Public Sub Add(ByVal ColumnName As String, ByVal ColumnValue As String)
            List.Add(New DbUpdateFieldItem(ColumnName, ColumnValue))
        End Sub

    End Class ' DbUpdateFieldsCollection

    Public Class DbUpdateFieldItem

        Private _columnName As String = String.Empty
        Private _columnValue As String = String.Empty

        ''' <summary>
        ''' With this constructor, both name and value stay as empty strings until set.
        ''' </summary>
        Public Sub New()

        End Sub
        Public Sub New(ByVal ColumnName As String, ByVal ColumnValue As String)
            _columnName = ColumnName
            _columnValue = ColumnValue
        End Sub

        Public Property ColumnName() As String
            Get
                Return _columnName
            End Get
            Set(ByVal Value As String)
                _columnName = Value
            End Set
        End Property

        Public Property ColumnValue() As String
            Get
                Return _columnValue
            End Get
            Set(ByVal Value As String)
                _columnValue = Value
            End Set
        End Property

    End Class

End Namespace
