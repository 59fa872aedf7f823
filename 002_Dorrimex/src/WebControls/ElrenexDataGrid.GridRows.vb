' Renders the grid's data rows and optional header as HTML table markup through RenderOutput. The
' header row makes sortable columns into links that call a client-side script, and each body row
' gets even or odd styling, per-row attribute templates and a click handler. The active click
' handler is either the form-open script or the row-click postback script. Under vertical
' scrolling, the header and body go into separate tables, and the body table sits inside a
' scrolling div. Every value passed to script goes through EncodeScriptArg. The number of rows
' rendered is returned through the ByRef count.
Option Strict On
Imports System.ComponentModel

Namespace WebControls

	Partial Public Class ElrenexDataGrid
		Inherits System.Web.UI.WebControls.WebControl
		Implements System.Web.UI.IPostBackDataHandler, System.Web.UI.IPostBackEventHandler



		''' <summary>
		''' Makes a string usable as a single-quoted script argument inside a double-quoted HTML
		''' attribute, and returns an empty string for Nothing.
		''' </summary>
		Private Shared Function EncodeScriptArg(ByVal value As String) As String
			If value Is Nothing Then
				Return String.Empty
			End If
			' Backslashes are escaped first so that the backslashes added for quotes and line
			' breaks are not doubled; for example a\b becomes a\\b and it's becomes it\'s.
			Dim s As String = value.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n")
			Return System.Web.HttpUtility.HtmlEncode(s)
		End Function

		''' <summary>
		''' The row's EditPrimaryKeys values as they are, joined by commas; without
		''' EditPrimaryKeys, the value of the first data column. SelectRowClick passes this on.
		''' </summary>
		Private Function GetRowPKValues(ByVal row As DataRow) As String
			If mstrEditPrimaryKeys = "" Then
				Return row.Item(0).ToString()
			End If
			Dim arrPK() As String = Split(mstrEditPrimaryKeys, ",")
			Dim i As Integer
			For i = 0 To UBound(arrPK)
				' Each key name is trimmed, so "ID, Code" works and yields something like "5,AB";
				' a name that is not a column of the row makes Item throw.
				arrPK(i) = row.Item(Trim(arrPK(i))).ToString()
			Next
			Return Join(arrPK, ",")
		End Function

		''' <summary>
		''' rCount is set to the number of rows written to the page, counting from 1.
		''' </summary>
		Private Sub RenderDataGridRows(ByRef rCount As Integer)
			Dim str_TRTags As String
			Dim bFound As Boolean
			' Any runtime error is appended to mstrError, and execution resumes at the next
			' statement, so rendering goes on past a failing step.
			On Error GoTo err_

			Dim RowI As Integer, ColI As Integer
			Dim sTagIDs, CellWidth, sWidth, COrderByFunc, sAlign As String
			Dim rowStart As String
			Dim vCaption, vField, vSpan, vSpanEnd, vTHTags, sCellText, sOrderByClass, sHeadAttributes, sHighlightClass As String
			Dim VDirAlign, HAlign As String
			Dim i As Integer
			Dim newTableTag As String
			Dim vClassLink As String

			vSpan = String.Empty
			vSpanEnd = String.Empty
			CellWidth = String.Empty
			vClassLink = " class=""AXDBTable"""
			sOrderByClass = " class=""AXDBTableTH"""
			If mvarTHTags <> "" Then
				vTHTags = " " & mvarTHTags
			Else
				vTHTags = ""
			End If

			If IsFormDirRtl() Then
				VDirAlign = " align=""left"""
				HAlign = " align=""right"""
			Else
				VDirAlign = " align=""right"""
				HAlign = " align=""left"""
			End If

			newTableTag = mvarTableTags & " " & mvarGridTableTag
			If Trim(newTableTag) <> "" Then
				newTableTag = " " & newTableTag & " "
			Else
				newTableTag = ""
			End If

			' NumberOfVisibleColumns includes column 0, the index column, so one is subtracted
			' when the index is hidden. Vertical scrolling adds the scroll-bar header cell: for
			' example, 4 visible minus the index gives 3, and with scrolling the header table gets
			' 4.
			Dim maxColCount As Integer = GridColumns.NumberOfVisibleColumns
			If Not mvarGridDisplayIndex Then
				maxColCount = maxColCount - 1
			End If
			If mvarScroll = ScrollType.Vertical Then
				maxColCount = maxColCount + 1
			End If

			If mvarScroll = ScrollType.Vertical Then
				RenderOutput("<table width=""100%"" class=""AXDBTableScroll""" & newTableTag & "cols=""" & maxColCount & """>" & vbCrLf)
			Else
				RenderOutput("<table width=""100%"" class=""AXDBTable""" & newTableTag & "cols=""" & maxColCount & """>" & vbCrLf)
			End If

			'Render grid header only if it is required.
			If mvarDisplayHeader Then
				RenderOutput("<tr class=""AXDBTableTR"">" & vbCrLf)
				If mvarGridDisplayIndex Then
					sHeadAttributes = GetGridColHeadAttributes(0)
					If sHeadAttributes <> "" Then
						sHeadAttributes = " " & sHeadAttributes
					End If

					CellWidth = mvarGridLinkIndexWidth
					If CellWidth <> String.Empty Then
						sWidth = CellWidth
						CellWidth = " width=""" & CellWidth & """"
						If mvarScroll = ScrollType.Vertical Then
							vSpan = "<span style=""width:" & sWidth & ";overflow:hidden"">"
							vSpanEnd = "</span>"
						End If
					End If
					' The index column header shows "#", wrapped in a fixed-width span only under
					' vertical scrolling.
					RenderOutput("<th" + sHeadAttributes + " class=""AXDBTableTH""" + CellWidth + vTHTags + ">" + vSpan + "#" + vSpanEnd + "</th>" + vbCrLf)
				End If

				' GridColumns(0) is the index column, so data columns start at 1.
				For ColI = 1 To GridColumns.Count - 1
					If GridColumns(ColI).Visible Then
						vSpan = ""
						vSpanEnd = ""
						CellWidth = GridColumns(ColI).Width
						sWidth = CellWidth
						If CellWidth <> String.Empty Then
							CellWidth = " width=""" & CellWidth & """"
						End If

						If mvarScroll = ScrollType.Vertical Then
							vSpan = "<span style=""width:" & sWidth & ";overflow:hidden"">"
							vSpanEnd = "</span>"
						End If

						' A column gets no sort link when the SQL already has ORDER BY, when it is
						' binary, blob or long text, or when GridColNoSort is set for it.
						If InStr(UCase(mvarSQL), "ORDER BY") > 0 Then
							vField = GridDisplayFieldName(ColI)
						ElseIf GridColumns(ColI).DataType.ToString() = "System.Byte[]" Or GridColumns(ColI).IsBlob Or GridColumns(ColI).IsLongText Then
							vField = GridDisplayFieldName(ColI)
						ElseIf GridColNoSort(ColI) Then
							vField = GridDisplayFieldName(ColI)
						Else
							COrderByFunc = "__axporderby(this, '" & mvarTag & "','" & ColI & "',"
							' A column with a SortExpression posts the expression instead of its number.
							If GridColumns(ColI).SortExpression <> "" Then
								COrderByFunc = "__axporderby(this, '" & mvarTag & "','" & EncodeScriptArg(GridColumns(ColI).SortExpression) & "',"
							End If
							' The active sort column matches by number, by column name or by sort
							' expression, case-insensitively. Its link passes true while it is
							' sorted ascending and false while it is sorted descending; every
							' other column passes false.
							If mvarOrderByFields = CStr(ColI) Or (UCase(mvarOrderByFields) = UCase(GridColumns(ColI).ColumnName)) Or (GridColumns(ColI).SortExpression <> "" And UCase(mvarOrderByFields) = UCase(GridColumns(ColI).SortExpression)) Then
								If mvarOrderByDesc Then
									COrderByFunc = COrderByFunc & "false)"
								Else
									COrderByFunc = COrderByFunc & "true)"
								End If
							Else
								COrderByFunc = COrderByFunc & "false)"
							End If
							vField = "<a" & sOrderByClass & " href=""#"" onclick=""return " & COrderByFunc & """>"
							' The arrow image follows the current direction and appears only on
							' the active column, as the next test decides.
							If mvarOrderByDesc Then
								vCaption = "&nbsp;<img border=""0"" src=""" & mvarImageDir & "orderdesc.gif"">"
							Else
								vCaption = "&nbsp;<img border=""0"" src=""" & mvarImageDir & "orderasc.gif"">"
							End If
							If (mvarOrderByFields = CStr(ColI)) Or (UCase(mvarOrderByFields) = UCase(GridColumns(ColI).ColumnName)) Or (GridColumns(ColI).SortExpression <> "" And UCase(mvarOrderByFields) = UCase(GridColumns(ColI).SortExpression)) Then
								vField = vField & "<nobr>" & GridDisplayFieldName(ColI) & vCaption & "</nobr></a>"
							Else
								vField = vField & "<nobr>" & GridDisplayFieldName(ColI) & "</nobr></a>"
							End If
						End If
						'Render each column header in grid header.
						sHeadAttributes = GetGridColHeadAttributes(ColI)
						If sHeadAttributes <> "" Then
							sHeadAttributes = " " & sHeadAttributes
						End If
						' Numeric columns take VDirAlign, which is right in left-to-right forms
						' and left in right-to-left forms; other columns take the opposite
						' alignment.
						If IsNumericDataType(GridColumns(ColI).DataType) Then
							RenderOutput("<th" + sHeadAttributes + VDirAlign + " class=""AXDBTableTH""" + vTHTags + CellWidth + ">" + vSpan + vField + vSpanEnd + "</th>" + vbCrLf)
						Else
							RenderOutput("<th" + sHeadAttributes + HAlign + " class=""AXDBTableTH""" + vTHTags + CellWidth + ">" + vSpan + vField + vSpanEnd + "</th>" + vbCrLf)
						End If
					End If
				Next

				'Add an extra header cell for the vertical scroll bar width.
				If mvarScroll = ScrollType.Vertical Then
					' This cell is the extra column counted into maxColCount for vertical
					' scrolling; the body table drops it again below.
					RenderOutput("<th id=""elrenex" & mvarTag & "thscrollwidth"" class=""AXDBTableTH"" width=""" & mvarScrollBarWidth & """ style=""width:" & mvarScrollBarWidth & """><span id=""elrenex" & mvarTag & "thspanscrollwidth"" style=""width:" & mvarScrollBarWidth & """>&nbsp;</span></th>" & vbCrLf)
				End If
				RenderOutput("</tr>" & vbCrLf)
			End If

			' Under vertical scrolling, the header table is closed and the rows go into a separate
			' table inside a div that scrolls to ScrollHeight.
			If mvarScroll = ScrollType.Vertical Then
				maxColCount = maxColCount - 1
				RenderOutput("</table>" & vbCrLf)
				RenderOutput("<div id=""elrenex" & mvarTag & "rows"" class=""AXDBScrollGrid"" style=""overflow:auto;overflow-y: scroll;height:" & ScrollHeight & ";width:100%"">" & vbCrLf)
				RenderOutput("<table width=""100%"" class=""AXDBTable""" & newTableTag & "cols=""" & maxColCount & """>" & vbCrLf)
			End If

			rCount = 0
			' With an external data source, the view is read from the page's first record,
			' CurrRecord - 1; otherwise reading starts at view row 0.
			If mDataSourceExternal Then
				RowI = CurrRecord - 1
			Else
				RowI = 0
			End If
			If mvarRowClickAction <> "" Then
				sHighlightClass = "AXDBHighlightRowClick"
			Else
				sHighlightClass = "AXDBHighlightRow"
			End If

			Dim sTRClass As String

			' Rendering stops at the end of the view, after RecordsPerPage rows, or at
			' RecordsMaxLimit. For example, CurrRecord 21 with a limit of 25 gives five rows,
			' because the test fails when rCount reaches 5 and 21 + 5 exceeds 25.
			While (RowI < mCurrentDataView.Count) And (rCount < mvarRecordsPerPage) And ((CurrRecord + rCount) <= mvarRecordsMaxLimit)
				rCount = rCount + 1
				' rCount is 1 for the first row, so the first row is odd.
				If rCount Mod 2 = 0 Then
					sTRClass = "even"
					' The tag parts are joined with spaces, double spaces are collapsed, and the
					' result is trimmed before being passed with the row to
					' ReplaceFieldValuesFromTag.
					sTagIDs = Trim(ReplaceFieldValuesFromTag(Replace(mvarTDTags & " " & mvarGridTDTag & " " & mvarTDEvenTags & " " & mvarGridTDEvenTag, "  ", " "), mCurrentDataView.Item(RowI).Row))
					str_TRTags = Trim(ReplaceFieldValuesFromTag(Replace(mvarGridTRTag & " " & mvarGridTREvenTag, "  ", " "), mCurrentDataView.Item(RowI).Row))

					If mvarRowRollOverEffect Then
						If str_TRTags <> "" Then
							str_TRTags = str_TRTags & " "
						End If
						' On mouse-out the row gets back the class given to it when its tr is
						' written.
						str_TRTags = str_TRTags & "onMouseOver=""this.className='" & sHighlightClass & "'"" onMouseOut=""this.className ='AXDBTableTReven'"""
					End If
				Else
					sTRClass = "odd"
					sTagIDs = Trim(ReplaceFieldValuesFromTag(Replace(mvarTDTags & " " & mvarGridTDTag & " " & mvarTDOddTags & " " & mvarGridTDOddTag, "  ", " "), mCurrentDataView.Item(RowI).Row))
					str_TRTags = Trim(ReplaceFieldValuesFromTag(Replace(mvarGridTRTag & " " & mvarGridTROddTag, "  ", " "), mCurrentDataView.Item(RowI).Row))
					If mvarRowRollOverEffect Then
						If str_TRTags <> "" Then
							str_TRTags = str_TRTags & " "
						End If
						str_TRTags = str_TRTags & "onMouseOver=""this.className='" & sHighlightClass & "'"" onMouseOut=""this.className ='AXDBTableTRodd'"""
					End If
				End If

				' With the "openform" action, the whole row calls __axpformopen with the sort
				' field, the row's key URL string, its absolute record number and the direction.
				' Otherwise the row posts its key values, but only if SelectRowClick has a
				' handler.
				If mvarRowClickAction = "openform" Then
					If str_TRTags <> "" Then
						str_TRTags = str_TRTags & " "
					End If
					COrderByFunc = "__axpformopen(this, '" & mvarTag & "','" & EncodeScriptArg(mvarOrderByFields) & "','" & EncodeScriptArg(GetPKUrlString(mCurrentDataView.Item(RowI).Row)) & "','" & CurrRecord + rCount - 1 & "',"
					If mvarOrderByDesc Then
						COrderByFunc = COrderByFunc & "true)"
					Else
						COrderByFunc = COrderByFunc & "false)"
					End If
					str_TRTags = str_TRTags & "onclick=""" & COrderByFunc & """"
				ElseIf SelectRowClickEvent IsNot Nothing Then
					If str_TRTags <> "" Then
						str_TRTags = str_TRTags & " "
					End If
					' A page that handles SelectRowClick gets rows that post the row's key values.
					str_TRTags = str_TRTags & "onclick=""return __axprowclick(this, '" & mvarTag & "','" & EncodeScriptArg(GetRowPKValues(mCurrentDataView.Item(RowI).Row)) & "')"""
				End If

				If sTagIDs <> "" Then
					sTagIDs = " " & sTagIDs
				End If

				If str_TRTags <> "" Then
					str_TRTags = " " & str_TRTags
				End If
				' The ids use the page-relative row number and the column number; for example,
				' with tag g1 the second row's third column is elrenexg1cell_2_3.
				rowStart = "<tr" & " id=""elrenex" & mvarTag & "row_" & rCount & """"
				RenderOutput(rowStart + " class=""AXDBTableTR" & sTRClass & """" & str_TRTags & ">" + vbCrLf)
				ColI = 0
				Dim starttd As String
				starttd = "<td" & " id=""elrenex" & mvarTag & "cell_" & rCount & "_" & ColI & """"
				If mvarGridDisplayIndex Then
					sAlign = GetGridColAttributes(0)
					If sAlign <> "" Then
						sAlign = " " & sAlign
					End If

					vSpan = ""
					vSpanEnd = ""
					CellWidth = mvarGridLinkIndexWidth

					If CellWidth <> String.Empty Then
						sWidth = CellWidth
						CellWidth = " width=""" & CellWidth & """"
					End If

					If mvarScroll = ScrollType.Vertical Then
						vSpan = "<span style=""width:" & sWidth & ";overflow:hidden"">"
						vSpanEnd = "</span>"
					End If

					' A GridLinkIndex of 0 makes the index number itself the form-open link.
					If mvarGridLinkIndex = 0 Then
						COrderByFunc = "__axpformopen(this, '" & mvarTag & "','" & EncodeScriptArg(mvarOrderByFields) & "','" & EncodeScriptArg(GetPKUrlString(mCurrentDataView.Item(RowI).Row)) & "','" & CurrRecord + rCount - 1 & "',"
						If mvarOrderByDesc Then
							COrderByFunc = COrderByFunc & "true)"
						Else
							COrderByFunc = COrderByFunc & "false)"
						End If
						RenderOutput(starttd & " class=""AXDBTableTD" & sTRClass & """" & sAlign & sTagIDs & CellWidth & ">" & vSpan & "<a class=""AXDBTable"" href=""#"" onclick=""return " & COrderByFunc & """>" & CurrRecord + rCount - 1 & "</a>" & vSpanEnd & "</td>" & vbCrLf)

					Else
						RenderOutput(starttd & " class=""AXDBTableTD" & sTRClass & """" & sAlign & sTagIDs & CellWidth & ">" & vSpan & (CurrRecord + rCount - 1) & vSpanEnd & "</td>" & vbCrLf)
					End If
				End If

				For ColI = 1 To GridColumns.Count - 1
					starttd = "<td" & " id=""elrenex" & mvarTag & "cell_" & rCount & "_" & ColI.ToString() & """"
					If GridColumns(ColI).Visible Then
						sAlign = GetGridColAttributes(ColI)
						If sAlign <> "" Then
							sAlign = " " & sAlign
						End If

						' Data column ColI - 1 belongs to grid column ColI, because grid column 0
						' is the index.
						If IsDBNull(mCurrentDataView(RowI)(ColI - 1)) Then
							sCellText = ""
						Else
							sCellText = mCurrentDataView(RowI)(ColI - 1).ToString()
						End If

						bFound = False
						' A positive result is a 1-based slot in marrPrevSupValue. The cell is
						' blanked when its value equals the previous row's value in that slot,
						' ignoring case. The slot is updated on every row, so in a run of equal
						' values only the first one is shown.
						i = GridSupressDupField(GridColumns(ColI).ColumnName, ColI)
						If i > 0 Then
							If UCase(marrPrevSupValue(i - 1)) = UCase(sCellText) Then
								bFound = True
							End If
							marrPrevSupValue(i - 1) = sCellText
						End If

						CellWidth = GridColumns(ColI).Width
						sWidth = CellWidth
						If CellWidth <> String.Empty Then
							CellWidth = " width=""" & CellWidth & """"
						End If

						If mvarScroll = ScrollType.Vertical Then
							vSpan = "<span style=""width:" & sWidth & ";overflow:hidden"">"
							vSpanEnd = "</span>"
							If Not GridColumns(ColI).Wrap Then
								vSpan = vSpan & "<nobr>"
								vSpanEnd = "</nobr>" & vSpanEnd
							End If
						Else
							vSpan = ""
							vSpanEnd = ""
						End If

						' The raw value is needed only for the duplicate check; the text shown
						' comes from the cell functions below.
						sCellText = ""
						If bFound Then
							RenderOutput(starttd & " class=""AXDBTableTD" & sTRClass & """" & sAlign & sTagIDs & CellWidth & ">" & vSpan & "&nbsp;" & vSpanEnd & "</td>" & vbCrLf)
						Else
							Dim wrap As String
							If Not GridColumns(ColI).Wrap Then
								wrap = " nowrap"
							Else
								wrap = ""
							End If
							If IsNumericDataType(GridColumns(ColI).DataType) Then
								RenderOutput(starttd & " class=""AXDBTableTD" & sTRClass & """" & sAlign & sTagIDs & wrap & VDirAlign & CellWidth & ">")
							Else
								RenderOutput(starttd & " class=""AXDBTableTD" & sTRClass & """" & sAlign & sTagIDs & wrap & HAlign & CellWidth & ">")
							End If
							' A free cell wins over a format cell, and both win over the standard
							' field text, which can still become the link for GridLinkIndex.
							If GridFreeCellExists(ColI) Then
								sCellText = GetFreeCellString(mCurrentDataView(RowI).Row, ColI)
							ElseIf GridFormatCellExists(ColI) Then
								sCellText = GetFormatCellString(GetStdDbFieldStringRaw(mCurrentDataView(RowI).Row, ColI - 1, GridColumns(ColI)), GridColumns(ColI).FormatCellFunction)
							Else
								sCellText = GetStdDbFieldString(mCurrentDataView(RowI).Row, ColI - 1, GridColumns(ColI))
								If mvarGridLinkIndex = ColI Then
									COrderByFunc = "__axpformopen(this, '" & mvarTag & "','" & EncodeScriptArg(mvarOrderByFields) & "','" & EncodeScriptArg(GetPKUrlString(mCurrentDataView.Item(RowI).Row)) & "','" & CurrRecord + rCount - 1 & "',"
									If mvarOrderByDesc Then
										COrderByFunc = COrderByFunc & "true)"
									Else
										COrderByFunc = COrderByFunc & "false)"
									End If
									sCellText = "<a" & vClassLink & " href=""#"" onclick=""return " & COrderByFunc & """>" & sCellText & "</a>"
								End If
							End If
							RenderOutput(vSpan & sCellText & vSpanEnd & "</td>" & vbCrLf)
						End If
					End If
				Next


				RenderOutput("</tr>" & vbCrLf)
				RowI = RowI + 1
			End While
			' The table closed here is the single grid table, or the body table when scrolling is
			' vertical.
			RenderOutput("</table>" & vbCrLf)
			If mvarScroll = ScrollType.Vertical Then
				RenderOutput("</div>" & vbCrLf)
			End If
			Exit Sub
' The "<br>" separates messages when several errors build up during one render.
err_:
			mstrError.Append(Err.Description & " in RenderDataGridRows" & "<br>")
			Resume Next


		End Sub

	End Class


End Namespace
