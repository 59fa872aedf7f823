Namespace WebControls.Design
	''' <summary>
	''' Design-time preview for ElrenexDataGrid. Initialize copies the grid's display properties
	''' into the private fields, OnComponentChanged keeps those copies current, and
	''' GetDesignTimeHtml draws a placeholder table from the copies alone.
	''' </summary>
	Public Class ElrenexDataGridDesigner
		Inherits System.Web.UI.Design.ControlDesigner

		Private grid As ElrenexDataGrid
		Private componentChangeService As System.ComponentModel.Design.IComponentChangeService
		'it will store grid properties
		Private imageDir As String
		Private gridDisplayIndex As Boolean
		Private displayNavBar As String
		Private recordsPerPage As Integer
		Private displayRecordPerPageSelect As Boolean
		Private recordsPerPageSelectPlacement As String
		Private isEnabled As Boolean
		Private isVisible As Boolean

		''' <summary>
		''' Takes a one-time snapshot of the grid. It needs grid to be assigned first, so Initialize
		''' calls it right after the cast; after that, values come only from change notifications.
		''' </summary>
		Private Sub GetAllPropertiesFromGrid()
			imageDir = grid.ImageDir
			gridDisplayIndex = grid.GridDisplayIndex
			displayNavBar = grid.DisplayNavBar
			recordsPerPage = grid.RecordsPerPage
			displayRecordPerPageSelect = grid.DisplayRecordsPerPageSelect
			recordsPerPageSelectPlacement = grid.RecordsPerPageSelectPlacement
			isEnabled = grid.Enabled
			isVisible = grid.Visible
		End Sub

		Public Overrides Sub OnComponentChanged(ByVal sender As Object, ByVal cce As System.ComponentModel.Design.ComponentChangedEventArgs)
			MyBase.OnComponentChanged(sender, cce)
			' Other components on the same design surface raise this event too. The Is test
			' compares references, so only changes to this designer's own grid pass.
			If Not (cce.Component Is Component) Then Return
			Dim md As System.ComponentModel.MemberDescriptor = cce.Member
			' Member is Nothing when the change isn't tied to one property, so there is no cached
			' field to update.
			If md Is Nothing Then Return
			If md.Name.Equals("ImageDir") Then
				imageDir = CStr(cce.NewValue)
			ElseIf md.Name.Equals("GridDisplayIndex") Then
				gridDisplayIndex = CBool(cce.NewValue)
			ElseIf md.Name.Equals("Enabled") Then
				isEnabled = CBool(cce.NewValue)
			ElseIf md.Name.Equals("Visible") Then
				isVisible = CBool(cce.NewValue)
			ElseIf md.Name.Equals("DisplayNavBar") Then
				displayNavBar = CStr(cce.NewValue)
			ElseIf md.Name.Equals("DisplayRecordsPerPageSelect") Then
				displayRecordPerPageSelect = CBool(cce.NewValue)
			ElseIf md.Name.Equals("RecordsPerPageSelectPlacement") Then
				recordsPerPageSelectPlacement = CStr(cce.NewValue)
			ElseIf md.Name.Equals("RecordsPerPage") Then
				' Only 1 through 49 are accepted. For example, 50 or 0 leaves the previous count
				' in place, so the preview keeps its old number of rows.
				If cce.NewValue > 0 And cce.NewValue < 50 Then recordsPerPage = CInt(cce.NewValue)
			End If
			' Any member change on the grid reaches this point, including members not cached
			' above, so the preview is redrawn every time.
			IsDirty = True
			Me.UpdateDesignTimeHtml()
		End Sub

		''' <summary>
		''' Builds the preview as one string, top to bottom: an optional page-size select, the nav
		''' bar, the header row, recordsPerPage filler rows, the nav bar again, and an optional
		''' select at the bottom.
		''' </summary>
		Public Overrides Function GetDesignTimeHtml() As String
			If Not isVisible Then
				Return Me.GetEmptyDesignTimeHtml()
			End If
			Dim strWriter As New System.IO.StringWriter
			Dim htmlWriter As New System.Web.UI.HtmlTextWriter(strWriter)

			Dim placeHolder As New System.Web.UI.WebControls.HyperLink

			Dim j As Integer
			Dim i As Integer
			Dim sb As System.Text.StringBuilder
			Dim MaxColumnCount As Integer

			MaxColumnCount = 5
			Dim ColumnsIncTArea As Integer
			' Rows that span the whole table need one extra column when the index column is shown.
			' For example, 5 data columns give colspan 6.
			If gridDisplayIndex Then
				ColumnsIncTArea = MaxColumnCount + 1
			Else
				ColumnsIncTArea = MaxColumnCount
			End If


			sb = New System.Text.StringBuilder("", 1000)

			' The disabled span wraps the whole table and is closed after </table>.
			If Not isEnabled Then sb.Append("<span disabled=""disabled"">")
			sb.Append("<table cellpadding=2 cellspacing=1 border=0 bgcolor=#d4d0c8>")

			' An empty placement counts as top. A placement other than empty, top or bottom shows
			' no select at all.
			If displayRecordPerPageSelect = True And _
			  (recordsPerPageSelectPlacement = "" Or LCase(recordsPerPageSelectPlacement) = "top") Then
				sb.Append("<tr><td bgcolor=#d4d0c8 style=""border-bottom: #808080 1px solid;"" colspan=" & ColumnsIncTArea & ">Records per page: <select>")
				' The loop runs for j = 0 to 5, giving six blank options that only widen the
				' dropdown.
				For j = 0 To 5
					sb.Append("<option>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
				Next
				sb.Append("</select></td>")
			End If


			If LCase(displayNavBar) = "both" Or LCase(displayNavBar) = "top" Then
				' imageDir is joined straight onto each file name, so it needs a trailing path
				' separator for the images to resolve.
				sb.Append("<tr><td bgcolor=#d4d0c8 colspan=" & ColumnsIncTArea & "><img border=0 src=" & imageDir & "firstpgd.gif><img border=0 src=" & imageDir & "prevpgd.gif><img border=0 src=" & imageDir & "nextpgd.gif><img border=0 src=" & imageDir & "lastpgd.gif></td></tr>")
			End If


			sb.Append("<tr>")
			If gridDisplayIndex Then
				sb.Append("<td style=""border-bottom: #808080 1px solid; border-left: #ffffff 1px solid; border-top: #ffffff 1px solid;"" bgcolor=#d4d0c8>&nbsp;&nbsp;&nbsp;</td>")
			End If
			For i = 1 To MaxColumnCount
				sb.Append("<td style=""border-bottom: #808080 1px solid; border-left: #ffffff 1px solid; border-top: #ffffff 1px solid;"" bgcolor=#d4d0c8>Column" & i & "</td>")
			Next
			sb.Append("</tr>")

			' One filler row is drawn per cached record count. For example, 10 gives 10 rows of
			' "abc" cells.
			For j = 1 To recordsPerPage
				sb.Append("<tr>")
				If gridDisplayIndex Then
					sb.Append("<td bgcolor=#ffffff style=""color=darkblue"">#</td>")
				End If
				For i = 1 To MaxColumnCount
					sb.Append("<td bgcolor=#ffffff>abc</td>")
				Next
				sb.Append("</tr>")
			Next

			' Empty means bottom, as the grid renders it at run time.
			If LCase(displayNavBar) = "both" Or LCase(displayNavBar) = "bottom" Or displayNavBar = "" Then
				' With "both", the same bar appears here and above the header.
				sb.Append("<tr><td bgcolor=#d4d0c8 colspan=" & ColumnsIncTArea & "><img border=0 src=" & imageDir & "firstpgd.gif><img border=0 src=" & imageDir & "prevpgd.gif><img border=0 src=" & imageDir & "nextpgd.gif><img border=0 src=" & imageDir & "lastpgd.gif></td></tr>")
			End If

			If displayRecordPerPageSelect = True And _
			 LCase(recordsPerPageSelectPlacement) = "bottom" Then
				sb.Append("<tr><td bgcolor=#d4d0c8 colspan=" & ColumnsIncTArea & ">Records per page: <select>")
				For j = 0 To 5
					sb.Append("<option>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
				Next
				sb.Append("</select></td>")
			End If

			sb.Append("</table>")
			If Not isEnabled Then sb.Append("</span>")

			' The table markup becomes the HyperLink's text, and the writer renders that control
			' into the string.
			placeHolder.Text = sb.ToString
			placeHolder.RenderControl(htmlWriter)

			Return strWriter.ToString

		End Function


		''' <summary>
		''' The base call must come first so Me.Component is set. The cast throws if the component
		''' isn't an ElrenexDataGrid.
		''' </summary>
		Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)

			MyBase.Initialize(component)
			grid = CType(Me.Component, ElrenexDataGrid)
			GetAllPropertiesFromGrid()

		End Sub

		''' <summary>
		''' False lets the designer ask for the preview before loading is complete.
		''' </summary>
		Public Overrides ReadOnly Property DesignTimeHtmlRequiresLoadComplete() As Boolean
			Get
				Return False
			End Get
		End Property

		''' <summary>
		''' Used by GetDesignTimeHtml whenever the cached Visible value is False.
		''' </summary>
		Protected Overloads Overrides Function GetEmptyDesignTimeHtml() As String
			Return CreatePlaceHolderDesignTimeHtml("ElrenexDataGrid is not visible")
		End Function

	End Class

End Namespace
