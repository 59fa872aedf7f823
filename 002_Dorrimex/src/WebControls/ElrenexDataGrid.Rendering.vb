Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace WebControls

    Partial Public Class ElrenexDataGrid
        Inherits WebControl
        Implements System.Web.UI.IPostBackDataHandler, System.Web.UI.IPostBackEventHandler

#Region "'Rendering'"
        ' -------------------------------------------------------------------------------------
        ' ------------------------------------- Rendering -------------------------------------
        ' -------------------------------------------------------------------------------------

        Private Function IsFormEditRender() As Boolean
            ' Two ways make this true: posted field values are being shown, or the edit options
            ' hold "UPDATE" together with "NOVIEW" or one of the form edit, add or copy flags. The
            ' search is a case-sensitive binary compare, so "update" in lower case is not found.
            ' And binds tighter than Or. For example, options "ADD,UPDATE" with mbFormEdit set
            ' give True, while "ADD,UPDATE" with no flags and no "NOVIEW" give False.
            Return mbShowPostedFieldValues _
                Or (InStr(1, mstrEditOptions, "UPDATE", CompareMethod.Binary) > 0 And (InStr(1, mstrEditOptions, "NOVIEW", CompareMethod.Binary) > 0 Or mbFormEdit Or mbFormAdd Or mbFormCopy))
        End Function

        Private Function DoPositionByPK() As Boolean
            ' Key values are used to position the record only in form display. A missing or empty
            ' CurrPKValues has length 0, which gives False.
            Return Len(CurrPKValues) > 0 And mDisplayAsForm
        End Function

        ' data routines
        ' ---------------------------------------------------------------------------------------
        ' ------------------------------------- DATA ROUTINES -----------------------------------

        Private Sub DoRecordCount()
            ' Leaves mvarRecordCount alone unless counting is enabled. It also leaves it alone
            ' once the count is already positive, so a known count is never recounted.
            Dim oleReader As OleDbDataReader

            If Not mvarCountRecords Then Exit Sub
            ' RECORDCOUNT
            If mvarRecordCount <= 0 Then
                If Not (DataSource Is Nothing) And mDataSourceExternal Then
                    ' External data is counted from the inner data source and capped. For example,
                    ' 500 rows with a limit of 200 give a count of 200.
                    mvarRecordCount = Math.Min(InnerDataSource().Count, mvarRecordsMaxLimit)
                ElseIf Not mbIsStoredProcedure And (mvarSQL <> String.Empty) Then
                    ' A plain SQL statement is counted by the utility from the connection, the
                    ' database engine, the main SQL and the optional count SQL.
                    mvarRecordCount = axUtil.SQLCountRecords(mvarAxConnection.Connection, mvarAxConnection.DatabaseEngine, mvarSQL, mvarCountSQL, DisplayDebug)
                ElseIf mbIsStoredProcedure AndAlso mvarRecordCount = -1 Then
                    ' A stored procedure is counted only when the count is exactly -1, by
                    ' executing it and reading every row. This count is not capped here; the
                    ' capping happens later in GridRenderInitialize.
                    oleReader = mvarStoredProcCommand.ExecuteReader()
                    mvarRecordCount = 0
                    While oleReader.Read()
                        mvarRecordCount += 1
                    End While
                    ' The counting reader is closed before the connection is used again for the
                    ' data commands that follow.
                    oleReader.Close()
                    oleReader = Nothing
                End If
            End If
            ' RECORDCOUNT END
        End Sub

        ''' <summary>
        ''' Moves the reader relative to the 1-based CurrRecord. With IncludeCurrentRecordPosition
        ''' it stops on CurrRecord itself; without it, it stops one row before, so the next Read
        ''' returns CurrRecord. For example, CurrRecord=3 without inclusion reads row 1, then row 2,
        ''' then skips the read at done=3. With inclusion it also reads row 3. The result is the
        ''' last Read value. When CurrRecord=1 without inclusion, nothing is read and False is
        ''' returned.
        ''' </summary>
        Private Function ScrollReaderToCurrentRecord(ByVal reader As IDataReader, ByVal IncludeCurrentRecordPosition As Boolean) As Boolean
            Dim done As Integer = 1, rd As Boolean = False
            If Not IncludeCurrentRecordPosition And CurrRecord = 1 Then
                ' current record will not be rendered and first record currently seen
            Else ' fetch first record
                rd = reader.Read()
            End If
            If CurrRecord <> 1 Then
                ' When the count is known (not -1), CurrRecord itself is clamped to it, so callers
                ' see the corrected position.
                If mvarRecordCount <> -1 Then
                    If CurrRecord > mvarRecordCount Then
                        CurrRecord = mvarRecordCount
                    End If
                End If
                ' Scrolling also stops at the end of the data and at the max record limit, so the
                ' reader can end before CurrRecord.
                While rd And done < CurrRecord And done < mvarRecordsMaxLimit
                    done += 1
                    If Not IncludeCurrentRecordPosition And done = CurrRecord Then
                    Else ' only read next when not on current record OR not including current record
                        rd = reader.Read()
                    End If
                End While
            End If
            Return rd
        End Function

        ''' <summary>
        ''' Builds SQL text with the order fields appended as given. With descending order the
        ''' suffix becomes " ORDER BY &lt;fields&gt; DESC ", with DESC written once after the whole
        ''' list, e.g. "a,b" gives "ORDER BY a,b DESC ".
        ''' </summary>
        Private Function AppendOrderByFieldsToSQL(ByVal recordSetSQL As String) As String
            Dim newSQL As String = String.Empty
            newSQL = recordSetSQL + " ORDER BY " + mvarOrderByFields
            If mvarOrderByDesc Then
                newSQL = recordSetSQL + " ORDER BY " + mvarOrderByFields + " DESC "
            End If
            Return newSQL
        End Function

        Private Function GetClientJavaScript() As String
            ' The default client script depends on whether edits perform updates.
            Return Internal.ClientScript.GetDefaultJS(EditPerformUpdates)

        End Function

        Private Sub RenderDebugTop(ByVal debugString As String)
            ' Debug text appears only in debug mode and is written into the table row as-is, as a
            ' boxed header cell followed by a spacer row.
            If mbDisplayDebug Then
                RenderOutput("<tr><td style=""padding:4px;background-color:white;color:black;border:solid 1px black"" class=""AXDBTableHeader"">" & vbCrLf)
                RenderOutput(debugString)
                RenderOutput("</td></tr><tr><td>&nbsp;</td></tr>" & vbCrLf)
            End If
        End Sub

        Private Sub RenderHeaderText()
            ' Header text is written unchanged. An empty header writes nothing.
            If mstrHeaderText <> "" Then
                RenderOutput("<tr><td class=""AXDBTableHeader"">" & mstrHeaderText & "</td></tr>" & vbCrLf)
            End If
        End Sub

        Private Sub RenderGridRecordsPerPageSelectTop()
            ' The placement setting is compared in lower case, so "Top" and "TOP" both match.
            If mbDisplayRecordsPerPageSelect And LCase(mstrRecordsPerPageSelectPlacement) = "top" Then
                RenderOutput("<tr><td width=""100%"" class=""AXDBTableHeader"">" & vbCrLf)
                DrawRecordsPerPageSelect()
                RenderOutput("</td></tr>" & vbCrLf)
            End If
        End Sub

        Private Sub RenderGridRecordsPerPageSelectBottom()
            ' This is the bottom counterpart, placed in a footer cell. It renders only when the
            ' placement is "bottom".
            If mbDisplayRecordsPerPageSelect And LCase(mstrRecordsPerPageSelectPlacement) = "bottom" Then
                RenderOutput("<tr><td class=""AXDBTableFooter"">" & vbCrLf)
                DrawRecordsPerPageSelect()
                RenderOutput("</td></tr>" & vbCrLf)
            End If
        End Sub

        Private Sub RenderFormRecordsPerPageSelectTop()
            ' In form display the selector makes sense only when the display type contains "FORM"
            ' in any case and more than one record shows per page. A nonzero InStr position counts
            ' as true.
            If InStr(UCase(mvarDisplayType), "FORM") And mvarRecordsPerPage > 1 Then
                If mbDisplayRecordsPerPageSelect And LCase(mstrRecordsPerPageSelectPlacement) = "top" Then
                    RenderOutput("<tr><td width=""100%"" class=""AXDBTableHeader"">" & vbCrLf)
                    DrawRecordsPerPageSelect()
                    RenderOutput("</td></tr>" & vbCrLf)
                End If
            End If
        End Sub

        Private Sub RenderFormRecordsPerPageSelectBottom()
            ' Unlike the top variant, this one also renders whenever the control is not displayed
            ' as a form.
            If Not mDisplayAsForm Or (InStr(UCase(mvarDisplayType), "FORM") And mvarRecordsPerPage > 1) Then
                If mbDisplayRecordsPerPageSelect And LCase(mstrRecordsPerPageSelectPlacement) = "bottom" Then
                    RenderOutput("<tr><td class=""AXDBTableFooter"">" & vbCrLf)
                    DrawRecordsPerPageSelect()
                    RenderOutput("</td></tr>" & vbCrLf)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Binds data for grid display by one of three routes: SQL text, a stored procedure, or an
        ''' external data source. It leaves DataSource and mDataSourceExternal set for
        ''' RenderGridContainer.
        ''' </summary>
        Private Sub GridRenderInitialize()
            Dim i As Integer, rd As OleDbDataReader
            Dim cmd As OleDbCommand
            Dim colName As String, row As DataRow
            ' Navigation requests are read before any fetch, so CurrRecord reflects the requested
            ' page.
            GetSelfPageNavRequests()
            ' And binds tighter than Or. The SQL route is taken when there is no data source, or
            ' the data source is internal, and only when the source is not a stored procedure.
            If (DataSource Is Nothing Or Not (DataSource Is Nothing) And Not mDataSourceExternal) _
                And Not mbIsStoredProcedure Then
                ' bind from sql statement
                cmd = New OleDbCommand()
                ' mRecordSetSQL holds the executed text and is later passed as the debug string.
                mRecordSetSQL = mvarSQL
                cmd.CommandType = CommandType.Text
                cmd.Connection = mvarAxConnection.Connection
                If mvarOrderByFields <> "" Then
                    mRecordSetSQL = AppendOrderByFieldsToSQL(mRecordSetSQL)
                End If
                cmd.CommandText = mRecordSetSQL
                rd = cmd.ExecuteReader(CommandBehavior.SingleResult)
                ' Caps the count to the max limit before navigation is re-evaluated.
                If mvarRecordCount > mvarRecordsMaxLimit Then
                    mvarRecordCount = mvarRecordsMaxLimit
                End If
                If CurrRecord > mvarRecordsMaxLimit Then
                    ' The navigation requests are re-run when CurrRecord lies past the limit, now
                    ' that the count is capped.
                    GetSelfPageNavRequests()
                End If
                ' Without inclusion the reader stops just before CurrRecord, so the conversion
                ' starts its page of mvarRecordsPerPage rows at CurrRecord.
                mbRead = ScrollReaderToCurrentRecord(rd, False)
                DataSource = Internal.DbUtil.ConvertReaderToDataTable(rd, DBSchemaTable, mvarRecordsPerPage, mIsEOF)

                ' Walks the schema rows of DBSchemaTable, which is given to the conversion. String
                ' columns whose schema marks them IsLong are flagged as long text.
                For i = 0 To DBSchemaTable.Rows.Count - 1
                    row = DBSchemaTable.Rows(i)
                    colName = row("ColumnName")
                    If GridColumns(colName).DataType.Name = "String" And row("IsLong") Then
                        GridColumns(colName).IsLongText = True
                    End If
                Next
                ' Marks the data as internal, so the next initialization takes the SQL route again
                ' rather than reusing it.
                mDataSourceExternal = False
                cmd.Dispose()
            ElseIf mbIsStoredProcedure Then
                Try
                    ' bind from stored procedure
                    Dim spReader As OleDbDataReader = mvarStoredProcCommand.ExecuteReader()
                    ' A stored procedure loads up to the max limit of rows at once. Paging and
                    ' ordering then work on the in-memory view, which is why the data is marked
                    ' external.
                    DataSource = Internal.DbUtil.ConvertReaderToDataTable(spReader, mvarRecordsMaxLimit)
                    If mvarRecordCount > mvarRecordsMaxLimit Then
                        mvarRecordCount = mvarRecordsMaxLimit
                    End If
                    If CurrRecord > mvarRecordsMaxLimit Then
                        GetSelfPageNavRequests()
                    End If
                    SortCurrentDataView()
                    mDataSourceExternal = True

                Catch ex As Exception
                    ' Errors are collected rather than thrown. Debug mode adds the record set SQL
                    ' to the message.
                    If mbDisplayDebug Then
                        mstrError.Append(Microsoft.VisualBasic.Err.Description & ". Error when executing Stored Procedure.<br>sql='" & mRecordSetSQL & "'<br>")
                    Else
                        mstrError.Append(Microsoft.VisualBasic.Err.Description & " Error when executing Stored Procedure.<br>")
                    End If
                End Try
            Else
                ' bind to external datasource
                mDataSourceExternal = True
                ' External data is used as supplied, and only the view's sort order is applied.
                SortCurrentDataView()
            End If

        End Sub

        ''' <summary>
        ''' Chooses the single record or page shown in form mode. Edit rendering works from EditSQL
        ''' and view rendering from FormSQL. The record is found by key, re-read from an existing
        ''' data source, or reached by scrolling a fresh query. Any exception is appended to
        ''' mstrError, so rendering still proceeds.
        ''' </summary>
        Private Sub FormRenderInitialize()
            Dim cmd As OleDbCommand
            Dim EngineSqlString As String
            Try
                If IsFormEditRender() Then
                    ' For the ACCESS engine the schema is read from EditSQL when none is loaded
                    ' yet, or when the current data is internal.
                    If (DBSchemaTable Is Nothing Or Not (DataSource Is Nothing) And Not mDataSourceExternal) _
                        And AxConnection.DatabaseEngine = "ACCESS" Then
                        DBSchemaTable = GetSchemaTableFromCommandText(EditSQL)
                    End If
                    ' Lookup data for the edit fields comes from EditSQL.
                    InitLookupDataSet(EditSQL)
                End If
                ' And binds tighter than Or. A fetch runs when there is no data source, the data
                ' source is internal, or an edit render is due.
                If DataSource Is Nothing Or Not (DataSource Is Nothing) And Not mDataSourceExternal _
                            Or IsFormEditRender() Then
                    If IsFormEditRender() Then
                        EngineSqlString = EditSQL
                    Else
                        EngineSqlString = FormSQL
                    End If
                    ' A known key, or a freshly recorded autonumber key, lets the record be
                    ' fetched directly by key SQL instead of scrolling.
                    If DoPositionByPK() Or mNewAutonumberPK <> invalidNewAutonumberPK Then
                        GetFormSqlSchema(EngineSqlString)
                        mRecordSetSQL = GetSqlPK(EngineSqlString, False, Nothing, False)
                        If mvarRecordCount > mvarRecordsMaxLimit Then
                            mvarRecordCount = mvarRecordsMaxLimit
                        End If
                        GetSelfPageNavRequests()
                        cmd = New OleDbCommand()
                        cmd.CommandType = CommandType.Text
                        cmd.Connection = mvarAxConnection.Connection
                        cmd.CommandText = mRecordSetSQL
                        ' The command is disposed right away, while mReader stays open for the
                        ' conversion below.
                        mReader = cmd.ExecuteReader(CommandBehavior.SingleResult)
                        cmd.Dispose()
                        If Not IsFormEditRender() Then
                            ' mDataSourceExternal = False and render recordset in place
                            DataSource = Internal.DbUtil.ConvertReaderToDataTable(mReader, mvarRecordsPerPage, mIsEOF)
                            mDataSourceExternal = False
                        Else
                            ' For add or copy the first row is read but DataSource is not
                            ' replaced.
                            mbRead = mReader.Read()
                            ' mDataSourceExternal = True and postpone rendering until later
                            If Not (mbFormAdd Or mbFormCopy) Then
                                ' The current record is set from the reader before the row is
                                ' copied into a one-row table.
                                SetCurrentRecord(mReader)
                                DataSource = Internal.DbUtil.ConvertReaderCurrRowToDataTable(mReader)
                                mDataSourceExternal = False
                            End If
                        End If
                    ElseIf Not (DataSource Is Nothing) And IsFormEditRender() Then
                        ' header already set, but now we need ds and PK to getSqlpk. 
                        ' could be because maxRecords was NOT reached but posted data includes PK
                        GetSelfPageNavRequests()
                        ' An edit render on an existing data source needs the schema and sorted
                        ' view first, so the key SQL can be built from the positioned record.
                        GetFormSqlSchema(EngineSqlString)
                        SortCurrentDataView()
                        ' The page may have bound fewer rows than before (a delete of its own).
                        If mvarRecordCount > 0 And CurrRecord > mvarRecordCount Then CurrRecord = mvarRecordCount
                        ' The key SQL built here is run to reload the current record fresh from
                        ' the database.
                        mRecordSetSQL = GetSqlPK(EngineSqlString, False, Nothing, True)
                        cmd = New OleDbCommand()
                        cmd.CommandType = CommandType.Text
                        cmd.Connection = mvarAxConnection.Connection
                        cmd.CommandText = mRecordSetSQL
                        mReader = cmd.ExecuteReader(CommandBehavior.SingleResult)
                        mbRead = mReader.Read()
                        If Not (mbFormAdd Or mbFormCopy) Then
                            SetCurrentRecord(mReader)
                            DataSource = Internal.DbUtil.ConvertReaderCurrRowToDataTable(mReader)
                            mDataSourceExternal = False
                        End If
                    Else
                        ' In form viewmode DO NOT take submitted values into account
                        If Not IsFormEditRender() Then
                            ' View mode queries FormSQL, while edit mode scrolls the main SQL to
                            ' locate the record.
                            mRecordSetSQL = EngineSqlString
                        Else
                            mRecordSetSQL = mvarSQL
                        End If
                        GetSelfPageNavRequests()
                        If IsFormEditRender() Then
                            GetFormSqlSchema(EngineSqlString)
                        End If
                        cmd = New OleDbCommand()
                        cmd.CommandType = CommandType.Text
                        cmd.Connection = mvarAxConnection.Connection
                        If mbIsStoredProcedure Then
                            ' A stored procedure ignores the command text and ordering and
                            ' executes its own command.
                            mReader = mvarStoredProcCommand.ExecuteReader
                        Else
                            If mvarOrderByFields <> "" Then
                                mRecordSetSQL = AppendOrderByFieldsToSQL(mRecordSetSQL)
                            End If
                            cmd.CommandText = mRecordSetSQL
                            mReader = cmd.ExecuteReader(CommandBehavior.SingleResult)
                        End If
                        If mvarRecordCount > mvarRecordsMaxLimit Then
                            mvarRecordCount = mvarRecordsMaxLimit
                        End If
                        If CurrRecord > mvarRecordsMaxLimit Then
                            GetSelfPageNavRequests()
                        End If
                        If Not mbIsStoredProcedure Then
                            ' Edit mode includes the current position, so the reader sits on that
                            ' row for key extraction. View mode stops one row earlier, so the
                            ' conversion begins at it.
                            mbRead = ScrollReaderToCurrentRecord(mReader, IsFormEditRender())
                        End If
                        If Not IsFormEditRender() Then ' VIEW MODE
                            If mbIsStoredProcedure Then
                                DataSource = Internal.DbUtil.ConvertReaderToDataTable(mReader, mvarRecordsMaxLimit)
                                SortCurrentDataView()
                                ' When FormSQL equals the main SQL, the stored procedure rows
                                ' serve directly as external data.
                                If FormSQL = mvarSQL Then
                                    mDataSourceExternal = True
                                Else ' refetch record (will be first but...)
                                    ' Otherwise the current record is fetched again through key
                                    ' SQL built over FormSQL.
                                    GetFormSqlSchema(EngineSqlString)
                                    mRecordSetSQL = GetSqlPK(EngineSqlString, False, Nothing, True)
                                    cmd.CommandText = mRecordSetSQL
                                    mReader = cmd.ExecuteReader(CommandBehavior.SingleResult)
                                    DataSource = Internal.DbUtil.ConvertReaderToDataTable(mReader, mvarRecordsPerPage, mIsEOF)
                                    mDataSourceExternal = False
                                End If
                            Else
                                ' mDataSourceExternal = False and render recordset in place
                                DataSource = Internal.DbUtil.ConvertReaderToDataTable(mReader, mvarRecordsPerPage, mIsEOF)
                                mDataSourceExternal = False
                            End If
                        Else ' EDIT MODE
                            If mbIsStoredProcedure Then
                                DataSource = Internal.DbUtil.ConvertReaderToDataTable(mReader, mvarRecordsMaxLimit)
                                SortCurrentDataView()
                                ' dont render yet
                                mRecordSetSQL = GetSqlPK(EngineSqlString, False, Nothing, True)
                            Else ' dont render yet
                                ' A found row supplies its key to the edit SQL.
                                If mbRead Then
                                    mRecordSetSQL = GetSqlPK(EngineSqlString, True, mReader, False)
                                Else
                                    ' When no row was found, the form falls back to EditSQL and
                                    ' switches to add mode.
                                    mRecordSetSQL = EditSQL
                                    mbFormAdd = True
                                End If
                            End If
                            ' The scrolling reader is closed before the same command runs the key
                            ' SQL.
                            mReader.Close()
                            cmd.CommandText = mRecordSetSQL
                            mReader = cmd.ExecuteReader(CommandBehavior.SingleResult)
                            ' mbRead records whether the edit query returned a row.
                            mbRead = mReader.Read()
                            If Not (mbFormAdd Or mbFormCopy) Then
                                SetCurrentRecord(mReader)
                                DataSource = Internal.DbUtil.ConvertReaderCurrRowToDataTable(mReader)
                                mDataSourceExternal = False
                            End If
                        End If
                        cmd.Dispose()
                    End If
                Else

                    ' value assignment within rendering phase
                    ' to assign values to frmTitles
                    GetSelfPageNavRequests()
                    ' No fetch is needed, so the existing data is treated as external and only
                    ' sorted.
                    mDataSourceExternal = True
                    SortCurrentDataView()

                End If

            Catch ex As Exception
                ' Errors are appended and swallowed, so later rendering still runs.
                mstrError.Append(Microsoft.VisualBasic.Err.Description)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the DataView sort expression from the order fields. A numeric entry is a
        ''' GridColumns index, replaced by that column's name, and DESC is added to every field. For
        ''' example, "2,Name" in descending order gives "&lt;name of column 2&gt; DESC, Name DESC".
        ''' </summary>
        Private Sub SortCurrentDataView()
            If mvarOrderByFields <> "" Then
                Dim fieldNames As String() = Split(mvarOrderByFields, ",")
                Dim i As Integer
                Dim strOrderByFieldsList As String = String.Empty
                For i = 0 To fieldNames.Length - 1
                    If IsNumeric(fieldNames(i)) Then
                        strOrderByFieldsList += GridColumns(CInt(fieldNames(i))).ColumnName
                    Else
                        strOrderByFieldsList += fieldNames(i)
                    End If
                    If mvarOrderByDesc Then
                        strOrderByFieldsList += " DESC"
                    End If
                    If i < fieldNames.Length - 1 Then
                        strOrderByFieldsList += ", "
                    End If
                Next
                ' The sort applies only to mCurrentDataView. An empty order list leaves the
                ' existing sort untouched.
                mCurrentDataView.Sort = strOrderByFieldsList
            End If
        End Sub

        ''' <summary>
        ''' Raises the matching before-render event, then writes the form edit, form view or grid
        ''' container. It closes and disposes the connection only after that, so rendering can still
        ''' use it.
        ''' </summary>
        Private Sub ElrenexDatagridRender()

            ' Writes a marker HTML comment ahead of the control's markup.
            RenderOutput(vbCrLf & vbCrLf & "<!-- Datagrid rendering by ElrenexDataGrid. http://www.gridvendor.example/axpdatagrid -->" & vbCrLf & vbCrLf)
            If mDisplayAsForm Then
                If IsFormEditRender() Then
                    OnBeforeFormEditRender(System.EventArgs.Empty)
                    RenderFormEditContainer()
                Else
                    OnBeforeFormViewRender(System.EventArgs.Empty)
                    RenderFormViewContainer()
                End If
            Else
                OnBeforeGridRender(System.EventArgs.Empty)
                RenderGridContainer(mIsEOF, mRecordSetSQL)
            End If
            ' The connection is closed only if still open, and it is disposed in every case where
            ' one exists.
            If Not mvarAxConnection Is Nothing Then
                If mvarAxConnection.Connection.State = ConnectionState.Open Then
                    mvarAxConnection.Connection.Close()
                End If
                mvarAxConnection.Connection.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Writes the grid as one outer table: hidden postback field, optional debug and header
        ''' text, records-per-page selector, top navigation, add button, rows, hidden state fields,
        ''' bottom navigation and footer, in that order.
        ''' </summary>
        Private Sub RenderGridContainer(ByVal isEOF As Boolean, ByVal debugString As String)
            Dim s As String, toRow As Integer, js As String
            Dim strWidth As String = ""
            ' An explicit control width goes onto the outer table, and an empty width adds
            ' nothing.
            If Not Width.IsEmpty Then
                strWidth = " width=""" & Width.ToString & """"
            End If

            RenderOutput("<table class=""ElrenexDataGrid"" border=""0"" cellspacing=""0"" cellpadding=""0""" & strWidth & ">" & vbCrLf)

            ' The hidden input carries the control's UniqueID as its name, so posted data is
            ' routed back to this control.
            RenderOutput("<input type=""hidden"" name=""" & Me.UniqueID & """ id=""" & Me.ClientID & """ value="""">" & vbCrLf)

            ' GRID DEBUG MSG IF ENABLED
            RenderDebugTop(debugString)

            RenderHeaderText()


            ' DATAGRID RECORDS PER PAGE SELECTION IF ENABLED AND AT TOP
            RenderGridRecordsPerPageSelectTop()

            Dim nextRow As Integer = 0

            ' Works out the last row and the next page start. For example, CurrRecord=11 with 10
            ' per page and 35 records gives toRow 20 and nextRow 21. CurrRecord=31 gives toRow 35
            ' and nextRow 0, meaning there is no next page.
            If CurrRecord + mvarRecordsPerPage <= mvarRecordCount Then
                mvarToRow = CurrRecord + mvarRecordsPerPage - 1
                nextRow = mvarToRow + 1
            Else
                mvarToRow = mvarRecordCount
            End If

            ' The navigation bar is built once and reused for the bottom bar.
            s = GetStdNavBar(1, nextRow, "Top")
            If IsTopNavigationVisible() Then
                RenderOutput(s)
            End If

            ' The add bar appears only when the edit options contain "ADD" in upper case.
            If InStr(1, mstrEditOptions, "ADD", CompareMethod.Binary) > 0 Then
                RenderOutput("<tr><td width=""100%""><table width=""100%"" class=""ElrenexDbEditBtnBar"" cellspacing=""0"" cellpadding=""0"">" & vbCrLf)
                RenderOutput("<tr><td class=""ElrenexDbEditBtnBar"">" & vbCrLf)
                If InStr(1, mstrEditOptions, "ADD", CompareMethod.Binary) > 0 Then

                    ' The client call gets the tag, order fields, current record, previous record
                    ' and the descending flag as its last argument, with the values placed inside
                    ' single quotes as they are.
                    js = "__axpformadd(this, '" & mvarTag & "','" & mvarOrderByFields & "','" & CStr(CurrRecord) & "','" & CStr(CurrRecord - 1) & "',"
                    If mvarOrderByDesc Then
                        js &= "true)"
                    Else
                        js &= "false)"
                    End If
                    ' The button caption comes from the language string table.
                    RenderOutput("<input class=""ElrenexDbInputBtn"" Value=""" & mvarLangBtnStrings(LB_ADD) & """ type=""button"" onclick=""" & js & """>" & vbCrLf)
                End If

                RenderOutput("</td></tr>" & vbCrLf)
                RenderOutput("</table></td></tr>" & vbCrLf)
            End If

            RenderOutput("<tr><td valign=top align=left>" & vbCrLf)

            ' The local toRow is passed to the row renderer and later used to compute mvarToRow.
            RenderDataGridRows(toRow)

            RenderOutput("</td></tr>" & vbCrLf)

            ' A next row beyond the max limit is reset to 0.
            If nextRow > mvarRecordsMaxLimit Then
                nextRow = 0
            End If
            ' After the rows render, mvarToRow is recomputed from toRow relative to CurrRecord.
            mvarToRow = CurrRecord + toRow - 1

            ' Hidden fields carry paging state into the next postback.
            RenderOutput(GetStdHiddenFields())

            If IsBottomNavigationVisible() Then
                ' The bottom bar reuses the top markup with only the top class swapped for the
                ' plain bar class.
                RenderOutput(Replace(s, "class=""AXDBTableNavBarTop""", "class=""AXDBTableNavBar"""))
            End If

            RenderGridRecordsPerPageSelectBottom()

            ' Footer text is written unchanged, and only when it is set.
            If mvarFooterText <> "" Then
                RenderOutput("<tr><td class=""AXDBTableInfoFooter"">" & mvarFooterText & "</td></tr>")
            End If

            RenderOutput("</table>")
        End Sub

        ''' <summary>
        ''' Writes form view mode in the same outer layout as the grid. The next row and last row
        ''' are derived from the number of records RenderFormView reports.
        ''' </summary>
        Private Sub RenderFormViewContainer()

            RenderOutput("<table class=""ElrenexDataGrid"" border=""0"" cellspacing=""0"" cellpadding=""0"">" & vbCrLf)

            Dim nextRow As Integer = 0

            ' This hidden postback field has the same form as the one in the grid container.
            RenderOutput("<input type=""hidden"" name=""" & Me.UniqueID & """ id=""" & Me.ClientID & """ value="""">" & vbCrLf)

            ' GRID DEBUG MSG IF ENABLED
            RenderDebugTop(mRecordSetSQL)

            RenderHeaderText()

            ' 1) RECORDS PER PAGE SELECTION IF ENABLED AND AT TOP
            RenderFormRecordsPerPageSelectTop()

            ' 2) NAVBAR 
            Dim s As String = ""
            s = GetFormNavbarTop(nextRow)
            ' The top bar is shown only when records are counted.
            If IsTopNavigationVisible() And mvarCountRecords Then
                RenderOutput(s)
            End If

            ' 3) FORM BODY

            RenderOutput("<tr><td valign=top align=left>" & vbCrLf)
            RenderOutput("<table width=""100%"" cellspacing=""0"" cellpadding=""0"" class=""AXDBTableFormOuter"">" & vbCrLf)

            Dim recCount As Integer
            ' recCount receives the number of records rendered in the form body.
            RenderFormView(recCount)

            RenderOutput("</table></td></tr>" & vbCrLf)

            If Not mIsEOF Then
                ' For example, CurrRecord=5 with one record rendered gives nextRow 6. At end of
                ' data nextRow stays 0.
                nextRow = CurrRecord + recCount
            End If
            ' A next row past the max limit also means there is no next page.
            If nextRow > mvarRecordsMaxLimit Then
                nextRow = 0
            End If
            ' The last row shown is CurrRecord+recCount-1, e.g. 5 for a single record at position
            ' 5.
            mvarToRow = CurrRecord + recCount - 1
            RenderOutput(GetStdHiddenFields())

            If IsBottomNavigationVisible() Then
                RenderOutput(Replace(s, "class=""AXDBTableNavBarTop""", "class=""AXDBTableNavBar"""))
            End If

            ' 4) RECORDS PER PAGE SELECTION IF ENABLED AND AT BOTTOM
            If Not mDisplayAsForm Or (InStr(UCase(mvarDisplayType), "FORM") And mvarRecordsPerPage > 1) Then
                ' Same rule as RenderFormRecordsPerPageSelectBottom, written inline here.
                If mbDisplayRecordsPerPageSelect And LCase(mstrRecordsPerPageSelectPlacement) = "bottom" Then
                    RenderOutput("<tr><td class=""AXDBTableFooter"">" & vbCrLf)
                    DrawRecordsPerPageSelect()
                    RenderOutput("</td></tr>" & vbCrLf)
                End If
            End If

            ' 5) FOOTER
            If mvarFooterText <> "" Then
                ' The footer follows the bottom selector, matching the grid layout.
                RenderOutput("<tr><td class=""AXDBTableInfoFooter"">" & mvarFooterText & "</td></tr>")
            End If
            ' Closes the outer table opened at the start of the method.
            RenderOutput("</table>")

        End Sub

#End Region 'Rendering

    End Class

End Namespace
