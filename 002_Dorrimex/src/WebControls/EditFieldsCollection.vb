Imports System.Collections


Namespace WebControls

	Public Class EditFieldsCollection

		Inherits CollectionBase

		Public CollectionName As String

		''' <summary>
		''' An index outside the list throws from the underlying list.
		''' </summary>
		Default Public ReadOnly Property Item(ByVal Index As Integer) As EditFieldItem
			Get
				Return (CType(List(Index), EditFieldItem))
			End Get
		End Property

		Default Public ReadOnly Property Item(ByVal ColumnName As String) As EditFieldItem
			Get
				Return Find(ColumnName)
			End Get
		End Property

		''' <summary>
		''' Scans the list in insertion order and compares names without regard to case. The first
		''' match is returned, or Nothing if none is found.
		''' </summary>
		Private Function Find(ByVal ColumnName As String) As EditFieldItem
			Dim efi As EditFieldItem
			For Each efi In List
				'mmhh not sure how will behave if there is another Item with different case
				If UCase(efi.ColumnName) = UCase(ColumnName) Then Return efi
			Next
			Return Nothing
		End Function


		''' <summary>
		''' Duplicates are not checked, so a name lookup only reaches the earliest of them.
		''' </summary>
		Public Sub Add(ByVal EditField As EditFieldItem)

			List.Add(EditField)

		End Sub

	End Class ' EditFieldsCollection

End Namespace
