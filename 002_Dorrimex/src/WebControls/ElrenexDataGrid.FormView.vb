' Renders the grid control's form layout as nested HTML tables, where each record of the current
' data view becomes a block of caption and value rows. RenderFormEditContainer builds the outer
' frame for editing: header, records-per-page selectors, top and bottom navigation bars, hidden
' fields and footer around RenderEditForm, reading from mReader and closing it afterwards.
' GetFormNavbarTop works out the visible row range and the next record index for the navigation
' bar. It sets mvarToRow, which RenderFormEditContainer later overwrites with the number of
' records actually rendered. All markup goes out through RenderOutput, and errors in
' RenderFormView are collected in mstrError instead of being thrown.
Option Strict Off


Imports System
Imports System.ComponentModel
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security
Imports System.Xml
Imports System.Xml.XPath

Imports System.Web.UI.Design
Imports System.ComponentModel.Design


Imports System.Data
Imports System.Data.OleDb

Namespace WebControls


    Partial Class ElrenexDataGrid
        Inherits WebControl
        Implements IPostBackDataHandler
        Implements IPostBackEventHandler

        ''' <summary>
        ''' rCount returns how many records were rendered; it is reset to zero here whatever the
        ''' caller passed.
        ''' </summary>
        Private Sub RenderFormView(ByRef rCount As Integer)

            Dim aPriKeys() As String

            Dim i, j, x As Integer

            Dim ColText As String
            Dim ColCaption As String

            Dim strPrimaryKeyVals As String

            Dim strColWidth As String
            Dim strTHAttributes As String
            Dim ColCellAttributes As String

            'inititalise variables
            strPrimaryKeyVals = ""

            ' Together with the Resume Next below, any failing statement is logged and skipped, so
            ' rendering carries on and may leave partial markup.
            On Error GoTo RenderFormViewError

            Dim EditDBTableTag As String
            Dim EditDBTRTag As String
            Dim EditDBTDTag As String


            'get all the primary keys
            If mstrEditPrimaryKeys <> "" Then
                ' Key names are trimmed so a list such as "Id, Code" matches the columns "Id" and
                ' "Code".
                aPriKeys = Split(mstrEditPrimaryKeys, ",")
                For i = LBound(aPriKeys) To UBound(aPriKeys)
                    aPriKeys(i) = Trim(aPriKeys(i))
                Next
            End If

            rCount = 0

            ' With an external data source the view holds all rows and CurrRecord is 1-based, so
            ' the row index is CurrRecord - 1; otherwise rendering starts at the view's first row.
            If mDataSourceExternal Then
                i = CurrRecord - 1
            Else
                i = 0
            End If
            ' Three limits apply: end of view, page size and the overall maximum. Example:
            ' CurrRecord=5, RecordsPerPage=3, MaxLimit=6 gives 5+0<=6 and 5+1<=6, then 5+2>6, so
            ' two records render. And is not short-circuiting, so every condition is evaluated.
            While (i < mCurrentDataView.Count And rCount < mvarRecordsPerPage And CurrRecord + rCount <= mvarRecordsMaxLimit)

                rCount = rCount + 1

                ' Gap rows only separate records, so none comes before the first one.
                If (mvarRecordsPerPage > 1 And rCount > 1) Then
                    RenderOutput("<tr class=""AXDBTableTRFormGap""><td class=""AXDBTableTDFormGap"">&nbsp;</td></tr>" & vbCrLf)
                End If

                ' The key string is built only from the first rendered record, and it feeds the
                ' Edit button.
                If rCount = 1 Then
                    'inititalise variables
                    strPrimaryKeyVals = ""
                    'get primary key values
                    If mstrEditPrimaryKeys <> "" Then
                        For j = LBound(aPriKeys) To UBound(aPriKeys)
                            strPrimaryKeyVals = strPrimaryKeyVals & mCurrentDataView(i)(aPriKeys(j)).ToString() & mstrEditPKValDelimiter
                        Next
                        ' The trailing delimiter is cut using mstrEditPKValDelimiterLen, so that
                        ' length must match mstrEditPKValDelimiter. For example, values 7 and X
                        ' become "7<d>X<d>" and then "7<d>X".
                        strPrimaryKeyVals = Left(strPrimaryKeyVals, Len(strPrimaryKeyVals) - mstrEditPKValDelimiterLen)
                    End If
                End If

                ' The button bar appears only in single-record display mode. The edit options are
                ' matched with case-sensitive substring checks.
                If mbFormOneDisplay Then

                    ' Add the update button to the form
                    If InStr(1, mstrEditOptions, "UPDATE") > 0 Then
                        RenderOutput("<tr><td><table width=""100%"" class=""ElrenexDbEditBtnBar"" cellspacing=""0"" cellpadding=""0"">" & vbCrLf)
                        RenderOutput("<tr><td class=""ElrenexDbEditBtnBar"">" & vbCrLf)
                        ' The primary key string is escaped by JsStringAttribute, so quotes or
                        ' line breaks in key values cannot end the quoted script argument or the
                        ' onclick attribute.
                        RenderOutput( _
                        "<input class=""ElrenexDbInputBtn"" type=""submit"" name=""Dorrimex" & mvarTag & "FormEdit"" " & _
                        "onclick=""return(__axpsetformElValue(this,'" & mvarTag & "','PK', '" & JsStringAttribute(strPrimaryKeyVals) & "'))"" value=""" & _
                        mvarLangBtnStrings(LB_EDIT) & """>" & vbCrLf)
                        If InStr(1, mstrEditOptions, "ADD") > 0 Then
                            RenderOutput( _
                            "&nbsp;<input class=""ElrenexDbInputBtn"" type=""submit"" name=""Dorrimex" & mvarTag & _
                            "FormAdd"" value=""" & mvarLangBtnStrings(LB_ADD) & """>" & vbCrLf)
                        End If
                        ' Copy needs both the ADD option and a non-empty copy-field list.
                        If InStr(1, mstrEditOptions, "ADD") > 0 Then
                            If mstrCopyFields <> "" Then
                                RenderOutput( _
                                "&nbsp;<input class=""ElrenexDbInputBtn"" type=""submit"" name=""Dorrimex" & mvarTag & _
                                    "FormCopy"" value=""" & mvarLangBtnStrings(LB_COPY) & """>" & vbCrLf)
                            End If
                        End If

                        ' The update message is written as-is, without encoding.
                        RenderOutput(mstrUpdateMessage)
                        RenderOutput("</td></tr>" & vbCrLf)
                        RenderOutput("</table></td></tr>" & vbCrLf)
                    End If
                End If

                ' A leading space is added only when extra tags exist, keeping the attribute list
                ' well formed.
                EditDBTableTag = Trim(mvarTableTags & " " & mvarFormTableTag)
                If EditDBTableTag <> "" Then
                    EditDBTableTag = " " & EditDBTableTag
                End If
                RenderOutput("<tr><td><table width=""100%"" class=""AXDBTableFormDataView""" & EditDBTableTag & ">" & vbCrLf)
                EditDBTRTag = "AXDBTableFormDataView"

                ' Column 0 is skipped, and field lookups below use x - 1, so form column x maps to
                ' row field x - 1.
                For x = 1 To FormViewColumns.Count - 1
                    If FormViewColumns(x).Visible Then

                        RenderOutput("<tr class=""" & EditDBTRTag & """>" & vbCrLf)

                        'display the caption
                        If mvarDisplayHeader Then
                            ' Item 1 of mvarFormCellWidths sizes the caption cell and item 2 sizes
                            ' the value cell; an empty item emits no width attribute.
                            strColWidth = axUtil.GetStringListItem(mvarFormCellWidths, 1, "")
                            If strColWidth <> "" Then
                                strColWidth = " width=""" & strColWidth & """"
                            End If
                            ' Left alignment is the default only when no TH tags are configured;
                            ' configured tags replace it.
                            If mvarTHTags = "" Then
                                strTHAttributes = " align=left" & strColWidth
                            Else
                                strTHAttributes = " " & mvarTHTags & strColWidth
                            End If
                            If (FormViewColumns(x).GridHeadHtmlAttributes <> String.Empty) Then
                                strTHAttributes = strTHAttributes & " " & FormViewColumns(x).GridHeadHtmlAttributes
                            End If

                            ColCaption = FormViewColumns(x).Caption
                            RenderOutput("<th class=""AXDBTableFormDataView""" & strTHAttributes & ">" & ColCaption & "</th>")
                        End If

                        strColWidth = axUtil.GetStringListItem(mvarFormCellWidths, 2, "")
                        If strColWidth <> "" Then
                            strColWidth = " width=""" & strColWidth & """"
                        End If

                        ' Apply the formating from grid or coll
                        ColCellAttributes = ""
                        ' The column's own cell attributes win; grid column attributes are used
                        ' only when none are set and mbApplyColFormattingToForm is on.
                        If (FormViewColumns(x).CellHtmlAttributes <> String.Empty) Then
                            ColCellAttributes = FormViewColumns(x).CellHtmlAttributes
                        ElseIf (mbApplyColFormattingToForm) Then
                            ColCellAttributes = GetGridColAttributes(x)
                        End If
                        If ColCellAttributes <> "" Then
                            ColCellAttributes = " " & ColCellAttributes
                        End If

                        EditDBTDTag = Trim(mvarTDTags & " " & mvarFormTDTag)
                        If EditDBTDTag <> "" Then
                            EditDBTDTag = " " & EditDBTDTag
                        End If
                        RenderOutput("<td" & ColCellAttributes & EditDBTDTag & strColWidth & " class=""" & EditDBTRTag & """>")

                        ' Content is chosen in this order: the form free-format cell, the form
                        ' format function, then the grid's free or format cell or plain grid field
                        ' when mbApplyCellFormattingToForm is set, and otherwise the plain form
                        ' field. The grid branches index GridColumns with the same x, so both
                        ' column lists must line up.
                        If FormViewColumns(x).FreeFormatCell <> String.Empty Then
                            ColText = GetFormViewFreeCellString(mCurrentDataView(i).Row, x)
                        ElseIf FormViewColumns(x).FormatCellFunction <> String.Empty Then
                            ColText = GetFormatCellString(GetStdDbFieldStringRaw(mCurrentDataView(i).Row, x - 1, FormViewColumns(x)), FormViewColumns(x).FormatCellFunction)
                        ElseIf mbApplyCellFormattingToForm Then
                            If GridFreeCellExists(x) Then
                                ColText = GetFreeCellString(mCurrentDataView(i).Row, x)
                            ElseIf GridFormatCellExists(x) Then
                                ColText = GetFormatCellString(GetStdDbFieldStringRaw(mCurrentDataView(i).Row, x - 1, GridColumns(x)), GridColumns(x).FormatCellFunction)
                            Else
                                ColText = GetStdDbFieldString(mCurrentDataView(i).Row, x - 1, GridColumns(x))
                            End If
                        Else
                            ColText = GetStdDbFieldString(mCurrentDataView(i).Row, x - 1, FormViewColumns(x))

                        End If


                        RenderOutput(ColText)
                        RenderOutput("</td>" & vbCrLf)
                        RenderOutput("</tr>" & vbCrLf)
                    End If
                Next

                ' Both branches close the record's table, but single-display mode exits after the
                ' first record even when more fit on the page.
                If mbFormOneDisplay Then
                    RenderOutput("</table></td></tr>" & vbCrLf)
                    Exit Sub
                Else
                    RenderOutput("</table></td></tr>" & vbCrLf)
                End If
                i = i + 1
            End While


            Exit Sub

RenderFormViewError:
            ' The message carries an HTML line break because mstrError is later shown as markup;
            ' Resume Next continues with the statement after the failing one.
            mstrError.Append(Err.Description & " in RenderFormView<br>")

            Resume Next

        End Sub

        ' formats a value as the body of a single-quoted JavaScript string inside an HTML attribute
        Private Function JsStringAttribute(ByVal value As String) As String
            ' Nothing becomes an empty string, so the caller always gets a valid, empty script
            ' string.
            If value Is Nothing Then
                Return ""
            End If
            ' Backslashes are escaped first so the backslashes added for quotes are not doubled
            ' again.
            value = value.Replace("\", "\\").Replace("'", "\'").Replace("""", "\""")
            value = value.Replace(vbCr, "\r").Replace(vbLf, "\n")
            ' U+2028 and U+2029 act as line terminators in JavaScript source, so they are escaped
            ' like CR and LF.
            value = value.Replace(ChrW(&H2028), "\u2028").Replace(ChrW(&H2029), "\u2029")
            ' HTML-encoding turns the escaped double quote into &quot;. The browser decodes it
            ' back before the script runs.
            Return HttpUtility.HtmlEncode(value)
        End Function

        ''' <summary>
        ''' NextRecord stays 0 when there is no following page. Example: CurrRecord=1,
        ''' RecordsPerPage=3, RecordCount=10 in form mode gives ToRow=3 and NextRecord=4;
        ''' CurrRecord=9 gives 12&gt;10, so ToRow=10 and NextRecord stays 0.
        ''' </summary>
        Private Function GetFormNavbarTop(ByRef NextRecord As Integer) As String

            NextRecord = 0
            If CurrRecord + mvarRecordsPerPage <= mvarRecordCount Then
                If InStr(UCase(mvarDisplayType), "FORM") <> 0 And mvarRecordsPerPage > 1 Then
                    mvarToRow = CurrRecord + mvarRecordsPerPage - 1
                Else
                    mvarToRow = mvarFromRow
                End If
                NextRecord = mvarToRow + 1
            ElseIf InStr(UCase(mvarDisplayType), "FORM") <> 0 And mvarRecordsPerPage > 1 Then
                mvarToRow = mvarRecordCount
            Else
                mvarToRow = mvarFromRow
                NextRecord = mvarToRow + 1
            End If

            ' Clamping keeps the next link within the record count when single-record paging
            ' reaches the last record.
            If NextRecord > mvarRecordCount Then
                NextRecord = mvarRecordCount
            End If
            Return GetStdNavBar(1, NextRecord, "Top")

        End Function
        Private Sub RenderFormEditContainer()
            Dim strNavBar As String
            Dim tmpNewNext As Integer
            Dim intRecCount As Integer


            RenderOutput("<table class=""ElrenexDataGrid"" border=""0"" cellspacing=""0"" cellpadding=""0"">" & vbCrLf)

            ' This hidden field is named after the control's UniqueID, so the browser posts a
            ' value back under the control's own key.
            RenderOutput("<input type=""hidden"" name=""" & Me.UniqueID & """ id=""" & Me.ClientID & """ value="""">" & vbCrLf)

            RenderDebugTop(mRecordSetSQL)

            RenderHeaderText()

            RenderFormRecordsPerPageSelectTop()

            'render navbar
            strNavBar = GetFormNavbarTop(tmpNewNext)

            If (IsTopNavigationVisible() And mvarCountRecords) Then
                RenderOutput(strNavBar)
            End If

            RenderOutput("<tr><td valign=top align=left>" & vbCrLf)
            RenderOutput("<table width=""100%"" cellspacing=""0"" cellpadding=""0"" class=""AXDBTableFormOuter"">" & vbCrLf)

            ' mbRead selects an edit form for the current record; otherwise, when ADD is allowed,
            ' add mode is switched on before the same form renderer runs.
            If mbRead Then
                RenderEditForm(mReader, intRecCount)
            ElseIf InStr(1, mstrEditOptions, "ADD") > 0 Then
                mbFormAdd = True
                RenderEditForm(mReader, intRecCount)
            Else
                RenderOutput("<tr><td><table width=""100%"" cellspacing=""0"" cellpadding=""0"">" & vbCrLf)
                RenderOutput("<tr><td>No more records</td></tr>" & vbCrLf)
                RenderOutput("</table></td></tr>" & vbCrLf)
            End If

            ' An extra Read tests whether another record follows the rendered ones; the reader is
            ' closed straight after, so it must not be used later.
            If mReader.Read = True Then
                tmpNewNext = CurrRecord + intRecCount
            End If

            ' close the data reader object
            mReader.Close()

            RenderOutput("</table></td></tr>" & vbCrLf)

            If tmpNewNext > mvarRecordsMaxLimit Then
                tmpNewNext = 0
            End If
            ' mvarToRow is recalculated from the records actually rendered, replacing the value
            ' set by GetFormNavbarTop.
            mvarToRow = CurrRecord + intRecCount - 1

            RenderOutput(GetStdHiddenFields())

            If IsBottomNavigationVisible() Then
                ' The bottom bar reuses the top bar's markup with only the class swapped; this
                ' depends on the exact attribute text emitted by GetStdNavBar.
                RenderOutput(Replace(strNavBar, "class=""AXDBTableNavBarTop""", "class=""AXDBTableNavBar"""))
            End If

            RenderFormRecordsPerPageSelectBottom()


            If mvarFooterText <> "" Then
                RenderOutput("<tr><td class=""AXDBTableInfoFooter"">" & mvarFooterText & "</td></tr>")
            End If
            RenderOutput("</table>")

        End Sub


    End Class
End Namespace
