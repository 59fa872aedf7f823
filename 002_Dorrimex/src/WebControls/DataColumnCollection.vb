Namespace WebControls

	''' <summary>
	''' This is a typed list of DataColumn built on CollectionBase. Items are reached by position or
	''' by name, and duplicate names are accepted.
	''' </summary>
	Public Class DataColumnCollection

		Inherits CollectionBase

		Default Public ReadOnly Property Item(ByVal Index As Integer) As DataColumn
			Get
				Return (CType(List(Index), DataColumn))
			End Get
		End Property

		Default Public ReadOnly Property Item(ByVal ColumnName As String) As DataColumn
			Get
				Return Find(ColumnName)
			End Get
		End Property

		''' <summary>
		''' The scan returns the first column whose name matches ignoring case, or Nothing when none
		''' matches, so the string indexer does not throw for an unknown name.
		''' </summary>
		Private Function Find(ByVal ColumnName As String) As DataColumn
			Dim col As DataColumn
			For Each col In List
				If UCase(col.ColumnName) = UCase(ColumnName) Then Return col
			Next
			Return Nothing
		End Function

		''' <summary>
		''' The number of visible columns, the "#" column (column 0) included.
		''' </summary>
		Public ReadOnly Property NumberOfVisibleColumns() As Integer
			Get
				Dim col As DataColumn
				Dim n As Integer = 0
				For Each col In List
					If col.Visible Then n = n + 1
				Next
				Return n
			End Get
		End Property

		Public Sub Add(ByVal Column As DataColumn)

			List.Add(Column)

		End Sub

		''' <summary>
		''' The caption starts equal to the name: Add("Price") gives a column captioned "Price".
		''' </summary>
		Public Sub Add(ByVal ColumnName As String)
			Dim col As New DataColumn
			col.ColumnName = ColumnName
			col.Caption = ColumnName
			List.Add(col)
		End Sub

	End Class ' DataColumnCollection

End Namespace
