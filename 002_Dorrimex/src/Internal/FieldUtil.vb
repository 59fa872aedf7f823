Imports System.Web
Imports System.Reflection

Namespace Internal
Public Class FieldUtil

	Public Shared Function GetFieldValue(ByVal obj As Object, ByVal FieldName As String) As String

		'at moment we take it should return the value of object so fast
		If TypeOf obj Is DataRowView Then
			Return CType(obj, DataRowView).Item(FieldName).ToString()
		Else
			If TypeOf obj Is ValueType AndAlso obj.GetType.IsPrimitive Then Return obj.ToString()
			'this is the string case
			If TypeOf obj Is String Then Return CStr(obj)
		End If

		Dim t As Type
		Dim pi As PropertyInfo
		Dim fi As FieldInfo

		Try
			If obj Is Nothing Then Return ""
			t = obj.GetType
			pi = t.GetProperty(FieldName)

			If pi Is Nothing OrElse Not pi.CanRead Then
				'if can't find the property try to find field
				fi = t.GetField(FieldName)
				If fi Is Nothing Then
					Return "No such value " & FieldName
				End If

				Return Convert.ToString(fi.GetValue(obj))
			End If

			'what about the case when there are optional parameters (or our styled optional only ) ?
			Return Convert.ToString(pi.GetValue(obj, Nothing)) 'index is not providable

		Catch ex As Exception
			Return ex.Message
		End Try

	End Function


	Public Shared Function GetFieldValue(ByVal obj As Object, ByVal Index As Integer) As String

		'at moment we take it should return the value of object so fast
		If TypeOf obj Is DataRowView Then
			Return CType(obj, DataRowView).Item(Index).ToString()
		Else
			If TypeOf obj Is ValueType AndAlso obj.GetType.IsPrimitive Then Return obj.ToString()
			'this is the string case
			If TypeOf obj Is String Then Return CStr(obj)
		End If

		Dim t As Type
		Dim pi As PropertyInfo
		Dim fi As FieldInfo

		Try
			If obj Is Nothing Then Return ""
			t = obj.GetType
			'the index counts the public properties first, then the public fields
			Dim pis As PropertyInfo() = t.GetProperties()
			Dim fis As FieldInfo() = t.GetFields()
			If Index < pis.Length Then pi = pis(Index)

			If pi Is Nothing OrElse Not pi.CanRead Then
				'find the field
				If Index >= pis.Length AndAlso Index - pis.Length < fis.Length Then fi = fis(Index - pis.Length)
				If fi Is Nothing Then
					Return "No such value " & Index
				End If

				Return Convert.ToString(fi.GetValue(obj))
			End If

			'what about the case when there are optional parameters (or our styled optional only ) ?
			Return Convert.ToString(pi.GetValue(obj, Nothing))

		Catch ex As Exception
			Return ex.Message
		End Try

	End Function


		End Class
End Namespace
