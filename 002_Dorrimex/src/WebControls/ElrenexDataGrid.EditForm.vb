Option Strict Off
Option Explicit On

Imports System.Web
Imports System.Web.UI.WebControls

Namespace WebControls
    Partial Public Class ElrenexDataGrid
        Inherits WebControl

        ''' <summary>
        ''' Writes the edit form for the single current row as table rows: first a button bar, then
        ''' a form table with one row per visible column and a bare hidden input for each other
        ''' column. The output starts with &lt;tr&gt;, so it must be written inside a table the
        ''' caller has already opened. rCount is ByRef, so the caller sees 1 as the number of
        ''' records rendered.
        ''' </summary>
        Private Sub RenderEditForm(ByVal reader As OleDb.OleDbDataReader, ByRef rCount As Integer)

            Dim dtSchema As DataTable

            Dim i As Integer
            Dim sCSSClassName As String

            Dim sListCaption As String
            Dim sFieldName As String
            Dim sHeaderCellWidth As String
            Dim sCellWidth As String
            Dim sConfirmDelete As String

            Dim sTDTags As String

            Dim bFieldIsVisible As Boolean

            ' The schema is read before the error handler is armed. An exception from
            ' GetSchemaTable therefore reaches the caller instead of being logged in mstrError.
            dtSchema = reader.GetSchemaTable
            On Error GoTo errH
            ' Set before any output, so the caller gets 1 even when later steps fail and are
            ' skipped by the handler.
            rCount = 1
            sCSSClassName = "AXDBTableFormDataEdit"

            ' The debug schema dump gets its own row and cell so it sits inside the caller's table
            ' like the other rows.
            If DisplayDebug Then
                RenderOutput("<tr><td>")
                RenderDBSchema(dtSchema, reader)
                RenderOutput("</td></tr>")
            End If

            ' The button bar is a nested full-width table in its own outer row. The form table
            ' further down is nested in the same way.
            RenderOutput("<tr><td><table width=""100%"" class=""ElrenexDbEditBtnBar"" cellspacing=""0"" cellpadding=""0"">" + vbNewLine)

            RenderOutput("<tr><td class=""ElrenexDbEditBtnBar"">" + vbNewLine)

            ' Every postback from this form carries FormEdit=1. The Save, Add, Copy and Delete
            ' handlers each first pass FormEdit with an empty value to __axpsetformElValue.
            RenderOutput("<input type=""hidden"" name=""Dorrimex" & mvarTag & "FormEdit"" value=""1"">" + vbNewLine)

            'Fix for concurrent lck updates of a row; when validation fails again,
            'the edit screen should stay in an edit, not insert mode
            If Not (mbFormAdd Or mbFormCopy) Then
                ' The FormInsert value rendered here is what the first Close button passes empty
                ' through __axpsetformElValue before it posts.
                If mbShowPostedFieldValues And mbInsert Then
                    RenderOutput("<input type=""hidden"" name=""Dorrimex" & mvarTag & "FormInsert"" value=""1"">" + vbNewLine)
                Else
                    'Leave to blank only if it is in the first editform loading
                    RenderOutput("<input type=""hidden"" name=""Dorrimex" & mvarTag & "FormInsert"" value="""">" + vbNewLine)
                End If
            Else
                'it includes also when mbFormCopy
                RenderOutput("<input type=""hidden"" name=""Dorrimex" & mvarTag & "FormInsert"" value=""1"">" + vbNewLine)
            End If

            ' Submission goes ahead only when __axpsubmit returns a truthy value, because a false
            ' return from onclick cancels a submit button. The posted name FormUpdate identifies
            ' the Save action, and its caption comes from mvarLangBtnStrings.
            RenderOutput("<input class=""ElrenexDbInputBtn"" type=""submit"" " + _
                         "onclick=""__axpsetformElValue(this,'" & mvarTag & "','FormEdit', '');" + _
                         "return __axpsubmit(this);""" + _
                         " name=""Dorrimex" & mvarTag & "FormUpdate"" " + _
                                       "value=""" & mvarLangBtnStrings(LB_SAVE) & """>" + vbNewLine)

            ' InStr uses binary comparison here, so only the exact uppercase text "NOVIEW"
            ' anywhere in mstrEditOptions hides the named Close button. The ADD and DELETE tests
            ' below work the same way.
            If Not (InStr(1, mstrEditOptions, "NOVIEW") > 0) Then
                ' This Close button clears FormInsert and then returns the result of clearing
                ' FormEdit. The posted name FormView tells the server which button was used.
                RenderOutput("&nbsp;<input class=""ElrenexDbInputBtn"" type=""submit"" " + _
                             "onclick=""__axpsetformElValue(this,'" & mvarTag & "','FormInsert', '');" + _
                                        "return(__axpsetformElValue(this,'" & mvarTag & "','FormEdit', ''))""" + _
                                       " name=""Dorrimex" & mvarTag & "FormView"" " + _
                                       "value=""" & mvarLangBtnStrings(LB_CLOSE) & """>" + vbNewLine)
            Else
                'Close the EditForm after Inserting if default view is not Form
                If Not (InStr(UCase(mvarDisplayType), "FORM") > 0) Then
                    ' The grid page is derived from the current record so that closing returns to
                    ' the page holding it. The Else branch above is only reached when
                    ' mstrEditOptions contains NOVIEW, and this block is skipped when
                    ' mvarDisplayType contains FORM.
                    Dim iPageNum As Integer
                    Dim iStartItemNum As Integer
                    Dim strOnClick As String
                    ' Example: CurrRecord 23 with 10 records per page gives (22 \ 10) + 1 = 3, and
                    ' the next line gives (3 - 1) * 10 + 1 = 21. If mvarRecordsPerPage is 0, the
                    ' division fails and the handler resumes with iPageNum still 0, so the start
                    ' item becomes 1.
                    iPageNum = (CurrRecord - 1) \ mvarRecordsPerPage + 1
                    iStartItemNum = (iPageNum - 1) * mvarRecordsPerPage + 1

                    ' Builds the call with the tag, the current order-by fields and the start
                    ' item, each as a quoted script string. The descending flag is appended below
                    ' as a bare script boolean that closes the call.
                    strOnClick = "__axpgridview(this, '" & mvarTag & _
                           "','" & mvarOrderByFields & _
                           "','" & iStartItemNum.ToString & "',"


                    If mvarOrderByDesc Then
                        strOnClick = strOnClick + "true)"
                    Else
                        strOnClick = strOnClick + "false)"
                    End If
                    ' This Close button posts "FormView" too, as the named Close button above does, so the
                    ' server can raise CloseClick.
                    strOnClick = "__axpsetformElValue(this, '" & mvarTag & "', 'FormView', '1') && " & strOnClick

                    ' This button has only an id, so the browser posts no value under a name for
                    ' it. The && makes the grid-view call run only when __axpsetformElValue
                    ' returns a truthy value, and onclick returns the result of the whole
                    ' expression.
                    RenderOutput("&nbsp;<input class=""ElrenexDbInputBtn"" type=""submit"" " + _
                     "onclick=""return " & strOnClick & """" + _
                                   " id=""Dorrimex" & mvarTag & "FormView"" " + _
                                   "value=""" & mvarLangBtnStrings(LB_CLOSE) & """>" + vbNewLine)
                End If
            End If

            ' Add, Copy and Delete are offered only while an existing row is being edited, never
            ' while a new row is being added or copied.
            If Not (mbFormAdd Or mbFormCopy) Then
                ' A plain substring test, so any option text containing ADD turns the Add button
                ' on.
                If InStr(1, mstrEditOptions, "ADD") > 0 Then
                    RenderOutput("&nbsp;<input class=""ElrenexDbInputBtn"" type=""submit"" " + _
                                   "onclick=""return(__axpsetformElValue(this,'" & mvarTag & "','FormEdit', ''))""" + _
                                   " name=""Dorrimex" & mvarTag & "FormAdd"" " + _
                                   "value=""" & mvarLangBtnStrings(LB_ADD) & """>" + vbNewLine)
                End If

                'enable copy feature if ADD option defined and copy fields defined
                If InStr(1, mstrEditOptions, "ADD") > 0 Then
                    ' Copy needs both the ADD option and a non-empty mstrCopyFields list. Those
                    ' fields are the ones IsCopyField checks when GetFormEditField fills a copied
                    ' row.
                    If Not (mstrCopyFields = "") Then
                        RenderOutput("&nbsp;<input class=""ElrenexDbInputBtn"" type=""submit"" " + _
                                     "onclick=""return(__axpsetformElValue(this,'" & mvarTag & "','FormEdit', ''))""" + _
                                            " name=""Dorrimex" & mvarTag & "FormCopy"" " + _
                                            "value=""" & mvarLangBtnStrings(LB_COPY) & """>" + vbNewLine)
                    End If
                End If

                ' Delete needs both the DELETE option and a delete statement in mvarDeleteSQL.
                If InStr(1, mstrEditOptions, "DELETE") > 0 And Not (mvarDeleteSQL = "") Then
                    If Not (mstrEditConfirmDeleteString = "") Then
                        ' The confirm text is placed verbatim in a single-quoted script string
                        ' inside the double-quoted onclick attribute. The dialog appears only
                        ' after __axpsetformElValue returns truthy, and its answer decides whether
                        ' the form submits.
                        sConfirmDelete = "return confirm('" & mstrEditConfirmDeleteString & "');"
                        RenderOutput("&nbsp;<input class=""ElrenexDbInputBtn"" type=""submit"" " + _
                                     "onclick=""if (__axpsetformElValue(this,'" & mvarTag & "','FormEdit', '')) " & sConfirmDelete & """" + _
                                       " name=""Dorrimex" & mvarTag & "FormDelete"" " + _
                                       "value=""" & mvarLangBtnStrings(LB_DELETE) & """>" + vbNewLine)
                    Else
                        ' With no confirm text, the click submits whenever __axpsetformElValue
                        ' returns a truthy value.
                        sConfirmDelete = ""
                        RenderOutput("&nbsp;<input class=""ElrenexDbInputBtn"" type=""submit"" " + _
                                     "onclick=""return (__axpsetformElValue(this,'" & mvarTag & "','FormEdit', ''))""" + _
                                       " name=""Dorrimex" & mvarTag & "FormDelete"" " + _
                                       "value=""" & mvarLangBtnStrings(LB_DELETE) & """>" + vbNewLine)
                    End If
                End If
            End If

            ' The update message is written inside the button bar cell, after the buttons.
            RenderOutput(mstrUpdateMessage)
            RenderOutput("</td></tr>" + vbNewLine + vbNewLine)

            RenderOutput("</table></td></tr>" + vbNewLine)


            Dim sTableTags As String

            ' Joins the grid-wide and form-specific table attributes and trims them, so either
            ' part may be empty. Example: "" and "border=1" give "border=1", which becomes "
            ' border=1". Two empty parts add nothing.
            sTableTags = Trim(mvarTableTags + " " + mvarFormTableTag)
            If Not (sTableTags = "") Then sTableTags = " " & sTableTags

            '*** Form ***
            RenderOutput("<tr><td><table width=""100%"" class=""" & sCSSClassName & """" & sTableTags & ">" + vbNewLine)

            ' Entry 1 of mvarFormCellWidths is the header cell width and entry 2 the value cell
            ' width, with "" passed as the fallback. An empty result adds no width attribute.
            If mvarDisplayHeader Then
                sHeaderCellWidth = axUtil.GetStringListItem(mvarFormCellWidths, 1, "")
                If Not (sHeaderCellWidth = "") Then sHeaderCellWidth = " width=""" & sHeaderCellWidth & """"
            End If

            sCellWidth = axUtil.GetStringListItem(mvarFormCellWidths, 2, "")
            If Not sCellWidth = "" Then
                sCellWidth = " width=""" & sCellWidth & """"
            End If

            ' Used only for header cells, and only when mvarTHTags is empty, because custom header
            ' tags replace the alignment.
            Dim sAlign As String    'holds the horiz orientation
            If IsFormDirRtl() Then
                sAlign = " align=""right"""
            Else
                sAlign = " align=""left"""
            End If

            ' i is 1-based while reader ordinals are 0-based, hence i - 1. FormDisplayField,
            ' FormDisplayFieldName and GetFormEditField all receive the 1-based i.
            For i = 1 To reader.FieldCount
                sFieldName = reader.GetName(i - 1)
                'If True is returned by FormDisplayField, GetEditFieldIsVisible
                'determines if it is a visible field

                bFieldIsVisible = FormDisplayField(sFieldName, i)
                ' A column is visible only if both checks pass. GetEditFieldIsVisible is asked
                ' only after FormDisplayField returns True. GetFormEditField repeats the same test
                ' to decide whether to return a hidden input, so the two places must stay in step.
                If bFieldIsVisible Then bFieldIsVisible = GetEditFieldIsVisible(sFieldName)

                If bFieldIsVisible Then
                    RenderOutput("<tr class=""" & sCSSClassName & """>" + vbNewLine)

                    If mvarDisplayHeader Then
                        '*** Title ***
                        If (mvarTHTags = "") Then
                            ' Without custom header tags, the header cell gets the
                            ' reading-direction alignment plus the optional width.
                            sTDTags = sAlign & sHeaderCellWidth
                        Else
                            sTDTags = " " & mvarTHTags & sHeaderCellWidth
                        End If
                        ' An empty caption on the edit field falls back to FormDisplayFieldName
                        ' for the same column.
                        If GetEditFieldCaption(sFieldName) <> System.String.Empty Then
                            sListCaption = CStr(GetEditFieldCaption(sFieldName))
                        Else
                            sListCaption = FormDisplayFieldName(i, sFieldName)
                        End If

                        ' The label is marked required when the schema disallows nulls or the edit
                        ' field is flagged required. GetFormEditField uses the same test to add
                        ' the required indicator beside the input.
                        If (Not GetDbSchemaAllowDBNull(dtSchema, sFieldName) Or GetEditFieldRequired(sFieldName)) Then
                            sListCaption = "<span class=""ElrenexDBRequiredFieldLabel"">" & sListCaption & "</span>"
                        End If
                        RenderOutput("<th class=""" & sCSSClassName & """" & sTDTags & ">" & sListCaption & "</th>" + vbNewLine)
                    End If

                    ' Value cells combine the grid-wide and form-specific cell attributes, trimmed
                    ' and given a leading space only when something remains.
                    sTDTags = Trim(mvarTDTags + " " + mvarFormTDTag)

                    If Not (sTDTags = "") Then sTDTags = " " & sTDTags

                    ' The width from entry 2 of mvarFormCellWidths follows the custom attributes,
                    ' and the CSS class comes last.
                    RenderOutput("<td" & sTDTags & sCellWidth & " class=""" & sCSSClassName & """>")

                    '*** Field ***

                    RenderOutput(GetFormEditField(dtSchema, reader, i))
                    RenderOutput("</td>" + vbNewLine)
                    RenderOutput("</tr>" + vbNewLine)
                Else
                    'display hidden fields
                    RenderOutput(GetFormEditField(dtSchema, reader, i))
                End If
            Next
            ' Closes the form table and its outer row. The hidden inputs written in the Else
            ' branch above sit directly inside this table, between rows.
            RenderOutput("</table></td></tr>" + vbNewLine)
            Exit Sub
' Each failure is appended to mstrError, and Resume Next carries on with the following statement,
' so a partial form can still be written.
errH:
            mstrError.Append(Err.Description & " in RenderEditForm<br>")
            Resume Next

        End Sub

        ''' <summary>
        ''' Returns the HTML control for one column, where i is the 1-based column number. The value
        ''' comes from the posted request when mbShowPostedFieldValues is set, from the edit field
        ''' default when adding or when copying a non-copy field, and otherwise from the edit field
        ''' update value, then from the reader. The control type follows the OLE DB type name. A
        ''' hidden input, required marker, trailing HTML and, for key fields, a previous-value input
        ''' are then added.
        ''' </summary>
        Private Function GetFormEditField(ByVal dtSchema As DataTable, ByVal reader As OleDb.OleDbDataReader, ByVal i As Integer) As String

            Dim sFld As String
            Dim objdefault As Object
            Dim objUpdateValue As Object
            Dim sDisabled As String = ""

            On Error GoTo errH
            Dim iCol As Integer
            iCol = i - 1 'Get Field
            ' Concatenating with "" turns the column name into a String before it is used in the
            ' control names.
            sFld = "" & reader.GetName(iCol)

            Dim iSize As Integer
            Dim iBuff As Integer
            Dim sFieldValue As String
            Dim sFieldContent As String
            sFieldContent = ""

            '----

            Dim sFieldName As String
            Dim oRE As HtmlEditor
            Dim sCols As String = "60"
            Dim sRows As String = "5"
            Dim sPopup As String
            Dim sSize As String
            Dim bMultiLine As Boolean

            sFieldValue = ""

            ' Every control is named from the tag and the column. Read-only controls take the
            ' _Form_RO_ name, so the posted value under the main name comes only from the hidden
            ' input added further down. Key fields also get a _Form_Prev_ input.
            sFieldName = ("Dorrimex" & mvarTag & "_Form_" & sFld)
            Dim sFieldNamePrev As String = ("Dorrimex" & mvarTag & "_Form_Prev_" & sFld)
            Dim sFieldNameRO As String = ("Dorrimex" & mvarTag & "_Form_RO_" & sFld)
            Dim sNameAndId As String = (" id=""" & sFieldName & """ name=""" & sFieldName & """")
            Dim sNameAndId_RO As String = (" id=""" & sFieldNameRO & """ name=""" & sFieldNameRO & """")

            Dim bReadOnly As Boolean
            ' And binds tighter than Or, so each mode is paired with its own test. Editing a
            ' non-updateable field makes it read-only, as does adding or copying a field for which
            ' IsAPKFieldWithStatement is true. A key field is also read-only on an existing row
            ' when keys are not updateable. Any of the schema or edit-field read-only flags is
            ' enough on its own.
            bReadOnly = (EditFieldReadOnly(sFld, i) Or GetDbSchemaIsReadOnly(dtSchema, sFld) Or GetEditFieldIsReadOnly(sFld) _
                         Or (mbFormEdit And Not GetEditFieldIsUpdateable(sFld) _
                             Or mbFormAdd And (IsAPKFieldWithStatement(sFld)) _
                             Or mbFormCopy And (IsAPKFieldWithStatement(sFld)) _
                             Or (Not (mbFormAdd Or mbFormCopy) And IsPKField(sFld) And Not IsPrimaryKeysUpdateable)))

            ' A read-only control is also disabled unless GetEditFieldDisabled is exactly
            ' TriState.False, so both UseDefault and True disable it. Browsers do not submit
            ' disabled controls, which is another reason the hidden copy is needed.
            If bReadOnly And Not GetEditFieldDisabled(sFld) = TriState.False Then
                sDisabled = " disabled"
            End If


            ' Memo columns are detected by their OLE DB type name and always become textareas,
            ' either plain or with a rich text editor.
            If IsMemoFieldOleDBType(reader.GetDataTypeName(iCol)) Then

                '*** Memo Fields ***

                If mbShowPostedFieldValues Then
                    ' Redisplayed posted values are trimmed and HTML-encoded before being placed
                    ' in the textarea.
                    sFieldContent = HttpUtility.HtmlEncode(Trim(mSC.Request(sFieldName)))
                Else
                    ' A copied row keeps only its copy fields. Every other field starts from its
                    ' default, just as a new row does.
                    If mbFormAdd Or (mbFormCopy And Not IsCopyField(sFld)) Then
                        objdefault = GetEditFieldDefaultValue(sFld)
                        If objdefault Is Nothing Then
                            sFieldContent = ""
                        Else
                            sFieldContent = CStr(objdefault)
                        End If
                    Else
                        ' An update value set on the edit field takes precedence over the value
                        ' read from the database.
                        objUpdateValue = GetEditFieldUpdateValue(sFld)
                        If Not objUpdateValue Is Nothing Then
                            sFieldContent = HttpUtility.HtmlEncode(CStr(objUpdateValue))
                        Else
                            If reader.IsDBNull(iCol) Then
                                sFieldContent = ""
                            Else
                                sFieldContent = HttpUtility.HtmlEncode(reader.GetString(iCol))
                                If sFieldContent = "" Then
                                    sFieldContent = ""
                                ElseIf mvarMemoFieldLimit > -1 Then
                                    If mvarMemoFieldLimit = 0 Then
                                        sFieldContent = ""
                                    Else
                                        sFieldContent = sFieldContent & ""
                                    End If
                                End If
                            End If
                        End If
                        If mbFormCopy And Not IsCopyField(sFld) Then sFieldContent = ""
                    End If
                End If

                ' A rich text editor on the edit field is what makes the memo multi-line here.
                oRE = GetEditFieldRichTextEditor(sFld)

                bMultiLine = False
                If Not oRE Is Nothing Then
                    bMultiLine = True
                End If
                If bMultiLine Then

                    ' A read-only rich text field falls back to a plain 60 by 5 textarea, because
                    ' sCols and sRows still hold their initial values at this point.
                    If bReadOnly Then
                        sFieldValue = "<textarea cols=" & sCols & " rows=" & sRows & " readonly" & sDisabled & " class=""ElrenexDbTextArea""" & sNameAndId_RO & ">" & sFieldContent & "</textarea>" + vbNewLine
                    Else
                        ' The editor's id is built from the Tag property and the field name. The
                        ' hidden textarea beside it carries the content under the main field name.
                        sFieldValue = "<nobr>" & oRE.GetHtmlRenderString("elrenexEditor" & [Tag] & "_" & sFieldName) & "&nbsp;</nobr>" + vbNewLine + _
                           "<textarea wrap style=""display:none"" " & sNameAndId & ">" & sFieldContent & "</textarea>"
                    End If
                Else
                    ' A plain memo starts at 60 columns by 5 rows. Non-empty Columns or Rows
                    ' strings on the edit field replace these values as given.
                    sCols = "60"
                    sRows = "5"
                    sPopup = GetEditFieldColumns(sFld)
                    If Not sPopup = "" Then
                        sCols = sPopup
                    End If
                    sPopup = GetEditFieldRows(sFld)
                    If Not sPopup = "" Then
                        sRows = sPopup
                    End If
                    If bReadOnly Then
                        sFieldValue = "<textarea cols=" & sCols & " rows=" & sRows & " readonly" & sDisabled & " class=""ElrenexDbTextArea""" & sNameAndId_RO & ">" & sFieldContent & "</textarea>" + vbNewLine
                    Else
                        sFieldValue = "<textarea cols=" & sCols & " rows=" & sRows & " class=""ElrenexDbTextArea""" & sNameAndId & ">" & sFieldContent & "</textarea>" + vbNewLine
                    End If
                End If

            Else
                ' Non-memo columns are split by OLE DB type name. Only Bool, the three date types
                ' and the binary types are special-cased.
                Select Case reader.GetDataTypeName(iCol)

                    ' A checkbox holds its state in sFieldContent as " checked" or "". For a
                    ' posted form, browsers send "on" for a checked box that has no value
                    ' attribute.
                    Case "DBTYPE_BOOL"

                        '*** Bit Fields ***

                        If bReadOnly Then
                            sFieldValue = "<input readonly" & sDisabled & " type=""checkbox"" class=""ElrenexDbCheckBox""" & sNameAndId_RO
                        Else
                            sFieldValue = "<input type=""checkbox"" class=""ElrenexDbCheckBox""" & sNameAndId
                        End If
                        If mbShowPostedFieldValues Then
                            If Trim(mSC.Request(sFieldName)) = "on" Then
                                sFieldValue = sFieldValue & " checked"
                            End If
                            sFieldValue = sFieldValue & ">"
                        ElseIf mbFormAdd Or (mbFormCopy And Not IsCopyField(sFld)) Then
                            objdefault = GetEditFieldDefaultValue(sFld)
                            If Not objdefault Is Nothing Then
                                If CBool(objdefault) = True Then
                                    sFieldContent = " checked"
                                Else
                                    sFieldContent = ""
                                End If
                            End If
                            sFieldValue = sFieldValue & sFieldContent & ">"
                        Else
                            objUpdateValue = GetEditFieldUpdateValue(sFld)
                            If Not objUpdateValue Is Nothing Then
                                If CBool(objUpdateValue) = True Then
                                    sFieldContent = " checked"
                                Else
                                    sFieldContent = ""
                                End If
                            Else
                                If Not reader.IsDBNull(iCol) Then
                                    If reader.GetBoolean(iCol) = True Then
                                        sFieldContent = " checked"
                                    End If
                                End If
                            End If
                            If mbFormCopy And Not IsCopyField(sFld) Then sFieldContent = ""
                            sFieldValue = sFieldValue & sFieldContent & ">"
                        End If

                    ' A default date is used only when IsDate accepts it. A database value is used
                    ' only when it is not null and IsDate accepts it, and anything else leaves the
                    ' field empty.
                    Case "DBTYPE_DATE", "DBTYPE_DBDATE", "DBTYPE_DBTIMESTAMP"

                        '*** Datetime Fields ***

                        If mbShowPostedFieldValues Then
                            sFieldContent = HttpUtility.HtmlEncode(Trim(mSC.Request(sFieldName)))
                        Else
                            If mbFormAdd Or (mbFormCopy And Not IsCopyField(sFld)) Then

                                'Get default values Set to "Now" if marked as such
                                objdefault = GetEditFieldDefaultValue(sFld)
                                sFieldContent = ""
                                If Not objdefault Is Nothing Then
                                    If IsDate(objdefault) = True Then
                                        sFieldContent = objdefault.ToString
                                    End If
                                End If
                            Else
                                objUpdateValue = GetEditFieldUpdateValue(sFld)
                                If Not objUpdateValue Is Nothing Then
                                    sFieldContent = CStr(objUpdateValue)
                                Else
                                    If reader.IsDBNull(iCol) Or Not IsDate(reader(iCol)) Then
                                        sFieldContent = ""
                                    Else
                                        ' Concatenating a DateTime converts it with the current
                                        ' culture's date and time format.
                                        sFieldContent = sFieldContent & reader.GetDateTime(iCol)
                                    End If
                                End If
                                If mbFormCopy And Not IsCopyField(sFld) Then sFieldContent = ""
                            End If

                        End If

                        Dim sLookupSelectHtml As String

                        ' A non-empty lookup result replaces the text box entirely. It receives
                        ' both names and the read-only flag so it can render either form of the
                        ' control.
                        sLookupSelectHtml = GetLookupSelectHtml(sFld, sFieldName, sFieldNameRO, sFieldContent, bReadOnly)

                        If Not (sLookupSelectHtml = String.Empty) Then
                            sFieldValue = sLookupSelectHtml

                        Else
                            ' A date text box is 25 characters wide by default. A Columns setting
                            ' on the edit field sets both the width and the maxlength.
                            sCols = "25"
                            sPopup = GetEditFieldColumns(sFld)
                            If Not sPopup = "" Then
                                sCols = sPopup
                            End If

                            If bReadOnly Then
                                sFieldValue = "<input readonly" & sDisabled & " class=""ElrenexDbInput"" size=" & sCols & " maxlength=" & sCols & " type=""text""" & sNameAndId_RO & " value=""" & sFieldContent & """>"
                            Else
                                sFieldValue = "<input class=""ElrenexDbInput"" size=" & sCols & " maxlength=" & sCols & " type=""text""" & sNameAndId & " value=""" & sFieldContent & """>"
                            End If
                        End If

                    ' Binary columns get no control. sFieldValue stays empty, so only the hidden
                    ' or previous-value inputs added below can appear for them.
                    Case "DBTYPE_BINARY", "DBTYPE_LONGVARBINARY", "DBTYPE_VARBINARY"
                        'Ignore these Columns for now
                        sFieldContent = ""

                    Case Else

                        ' sSize stays empty when the schema gives no size, which renders
                        ' maxlength="".
                        sSize = ""

                        '*** All Other Fields ***

                        If mbShowPostedFieldValues Then
                            sFieldContent = HttpUtility.HtmlEncode(Trim(mSC.Request(sFieldName)))
                        Else
                            ' Defaults are converted with ToString.
                            If mbFormAdd Or (mbFormCopy And Not IsCopyField(sFld)) Then
                                sFieldContent = ""
                                'Get default values Set to "Now" if marked as such
                                objdefault = GetEditFieldDefaultValue(sFld)
                                If Not objdefault Is Nothing Then
                                    sFieldContent = objdefault.ToString
                                End If
                            Else
                                objUpdateValue = GetEditFieldUpdateValue(sFld)
                                If Not objUpdateValue Is Nothing Then
                                    sFieldContent = CStr(objUpdateValue)
                                Else
                                    ' A value that is only whitespace is reduced to "". Other
                                    ' values are HTML-encoded once, just after the copy check
                                    ' below.
                                    If reader.IsDBNull(iCol) Then
                                        sFieldContent = ""
                                    Else
                                        sFieldContent = sFieldContent & reader.GetValue(iCol).ToString
                                        If Trim(sFieldContent) = "" Then sFieldContent = ""
                                    End If
                                End If
                                If mbFormCopy And Not IsCopyField(sFld) Then sFieldContent = ""
                                If Not sFieldContent = "" Then
                                    sFieldContent = HttpUtility.HtmlEncode(sFieldContent)
                                End If
                            End If
                        End If

                        '*** Text, Int, Float, Numeric, Date etc fields ***

                        Dim oLookupSelectHtml As String

                        oLookupSelectHtml = GetLookupSelectHtml(sFld, sFieldName, sFieldNameRO, sFieldContent, bReadOnly)

                        If Not (oLookupSelectHtml = String.Empty) Then
                            sFieldValue = oLookupSelectHtml

                        Else

                            ' Non-memo fields can also use the rich text editor. Here sCols and
                            ' sRows are still 60 and 5 for the read-only textarea.
                            oRE = GetEditFieldRichTextEditor(sFld)

                            bMultiLine = False

                            If Not oRE Is Nothing Then
                                bMultiLine = True
                            End If
                            If bMultiLine Then
                                If bReadOnly Then
                                    sFieldValue = "<textarea cols=" & sCols & " rows=" & sRows & " readonly" & sDisabled & " class=""ElrenexDbTextArea""" & sNameAndId_RO & ">" & sFieldContent & "</textarea>" + vbNewLine
                                Else
                                    sFieldValue = "<nobr>" & oRE.GetHtmlRenderString("elrenexEditor" & [Tag] & "_" & sFieldName) & "&nbsp;</nobr>" + vbNewLine + _
                                       "<textarea wrap style=""display:none"" " & sNameAndId & ">" & sFieldContent & "</textarea>"
                                End If
                            Else

                                ' Numeric fields are sized from precision plus 2, capped at 20,
                                ' and precision becomes the maxlength. Example: precision 10 gives
                                ' size 12 and maxlength 10, while precision 38 gives 40, capped to
                                ' 20, with maxlength 38.
                                If IsNumericOleDBType(reader.GetDataTypeName(iCol)) Then
                                    'Input boxes size of 30 with a maxlength of 30 will be too wide for many
                                    '   forms. We force the input size to be no more than 20
                                    iSize = GetDbSchemaNumericPrecision(dtSchema, sFld)
                                    If iSize > 0 Then
                                        iBuff = iSize + 2
                                        sSize = CStr(iSize)
                                    Else
                                        'max accepted length set to 20 if not indicated
                                        iBuff = 20
                                    End If
                                    If iBuff > 20 Then iBuff = 20
                                Else
                                    ' Text fields are sized from column size plus 2, capped at 60.
                                    ' Example: size 50 gives 52, while size 255 gives 60 with
                                    ' maxlength 255. An unknown size gives 60 and an empty
                                    ' maxlength.
                                    iSize = GetDbSchemaColumnSize(dtSchema, sFld)
                                    If iSize > 0 Then
                                        iBuff = iSize + 2
                                        sSize = CStr(iSize)
                                    Else
                                        'max accepted length set to 60 if not indicated
                                        iBuff = 60
                                    End If
                                    If iBuff > 60 Then iBuff = 60

                                End If

                                ' A Columns setting overrides the computed width. If CInt fails,
                                ' the handler resumes with the computed width kept, but sCols
                                ' already holds the setting for a textarea.
                                sPopup = GetEditFieldColumns(sFld)
                                If Not sPopup = "" Then
                                    sCols = sPopup
                                    iBuff = CInt(sCols)
                                End If

                                'Is the wrap attribute set -> render the field as a textarea
                                If GetEditFieldWrap(sFld) Then
                                    sPopup = GetEditFieldRows(sFld)
                                    If Not sPopup = "" Then
                                        sRows = sPopup
                                    End If
                                    If bReadOnly Then
                                        sFieldValue = "<textarea cols=" & sCols & " rows=" & sRows & " readonly" & sDisabled & " class=""ElrenexDbTextArea""" & sNameAndId_RO & ">" & sFieldContent & "</textarea>" + vbNewLine
                                    Else
                                        sFieldValue = "<textarea cols=" & sCols & " rows=" & sRows & " class=""ElrenexDbTextArea""" & sNameAndId & ">" & sFieldContent & "</textarea>" + vbNewLine
                                    End If
                                Else
                                    If bReadOnly Then
                                        sFieldValue = "<input readonly" & sDisabled & " class=""ElrenexDbInput"" size=" & CStr(iBuff) & " type=""text""" & sNameAndId_RO & " value=""" & sFieldContent & """ maxlength=""" & sSize & """>"
                                    Else
                                        sFieldValue = "<input class=""ElrenexDbInput"" size=" & CStr(iBuff) & " type=""text""" & sNameAndId & " value=""" & sFieldContent & """ maxlength=""" & sSize & """>"
                                    End If
                                End If

                            End If
                        End If

                End Select
            End If

            ' Same visibility test as in RenderEditForm. An invisible column discards the control
            ' built above and keeps only a hidden input under the main name.
            Dim bFieldIsVisible As Boolean
            bFieldIsVisible = FormDisplayField(sFld, i)
            If bFieldIsVisible Then bFieldIsVisible = GetEditFieldIsVisible(sFld)

            If Not bFieldIsVisible Then
                sFieldValue = "<input type=""hidden""" + sNameAndId + " value=""" & sFieldContent & """>"
            Else
                ' The read-only control posts under its _RO_ name or not at all, so this hidden
                ' input is what returns the value under the main name.
                If (bReadOnly) Then
                    sFieldValue = sFieldValue & "<input type=""hidden""" + sNameAndId + " value=""" & sFieldContent & """>"
                End If
                ' The nobr wrapper keeps the required indicator on the same line as the control.
                If Not GetDbSchemaAllowDBNull(dtSchema, sFld) Or GetEditFieldRequired(sFld) Then
                    sFieldValue = "<nobr>" & sFieldValue & mvarStrRequiredFieldIndicator & "</nobr>"
                End If
                ' Trailing HTML from the edit field is appended after the required indicator.
                sFieldValue = sFieldValue + GetEditFieldHtmlAfter(sFld)

            End If

            ' Key fields carry their previous value in a hidden _Form_Prev_ input. When posted
            ' values are redisplayed for an existing row, GetPrevValue supplies the original key
            ' rather than the edited one, so the original key is carried on each redisplay.
            ' Otherwise the value just shown is used.
            If IsPKField(sFld) Then

                If mbShowPostedFieldValues And Not (mbFormAdd Or mbFormCopy) Then
                    sFieldContent = HttpUtility.HtmlEncode(GetPrevValue(sFld))
                    sFieldValue = sFieldValue & vbNewLine + _
                              "<input type=""hidden"" name=""" & sFieldNamePrev & """ value=""" & sFieldContent & """>"
                Else
                    sFieldValue = sFieldValue & vbNewLine + _
                              "<input type=""hidden"" name=""" & sFieldNamePrev & """ value=""" & sFieldContent & """>"
                End If
            End If
            ' The trailing newline keeps consecutive hidden inputs written by RenderEditForm on
            ' separate lines.
            GetFormEditField = sFieldValue & vbNewLine

            Exit Function
' The column name is logged with the error, and Resume Next lets the function still return
' whatever HTML was built.
errH:
            mstrError.Append(Err.Description & " in GetFormEditField. oField.Name=" & sFld & "<br>")
            Resume Next
        End Function

        ''' <summary>
        ''' Has no As clause, so it returns Object, and Nothing when EditFields gives no item for
        ''' the column.
        ''' </summary>
        Private Function GetEditFieldCaption(ByVal ColumnName As String)
            Dim oEditFieldItem As EditFieldItem
            oEditFieldItem = EditFields(ColumnName)
            If Not oEditFieldItem Is Nothing Then GetEditFieldCaption = oEditFieldItem.Caption
        End Function
        ''' <summary>
        ''' Returns the stored default as an Object, or Nothing when there is no item. Each caller
        ''' tests for Nothing and converts the value to suit the column type.
        ''' </summary>
        Private Function GetEditFieldDefaultValue(ByVal ColumnName As String)
            Dim oEditFieldItem As EditFieldItem
            oEditFieldItem = EditFields(ColumnName)
            If Not oEditFieldItem Is Nothing Then GetEditFieldDefaultValue = oEditFieldItem.DefaultValue
        End Function
        'return object from the update value, not just flat string
        Private Function GetEditFieldUpdateValue(ByVal ColumnName As String)
            Dim oEditFieldItem As EditFieldItem
            oEditFieldItem = EditFields(ColumnName)
            If Not oEditFieldItem Is Nothing Then GetEditFieldUpdateValue = oEditFieldItem.UpdateValue
        End Function
        'read html after tag from edit field definiton
        Private Function GetEditFieldHtmlAfter(ByVal ColumnName As String) As String
            Dim oEditFieldItem As EditFieldItem
            oEditFieldItem = EditFields(ColumnName)
            If Not oEditFieldItem Is Nothing Then Return oEditFieldItem.HtmlAfter
            Return ""
        End Function

    End Class

End Namespace
