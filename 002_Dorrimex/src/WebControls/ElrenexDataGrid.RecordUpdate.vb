' Turns a posted grid edit into one OLE DB command against the edit table. DoUpdateRecord is the
' entry point: it reads the column schema of EditSQL, then either hands off to DoDeleteRecord or
' builds an INSERT or UPDATE whose column list and positional "?" parameters come from the same
' per-column read-only, hard-coded and key rules. Before-events can cancel through
' mbAbortCommandExecution or adjust values through UpdateFields, and after-events run only once
' the command has succeeded. Results are reported mainly through shared fields: mstrError collects
' error text, mstrUpdateMessage the user message, mvarRecordCount is adjusted, and
' mNewAutonumberPK holds a generated key.
Imports System.Text
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Globalization
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Dorrimex.Internal

Namespace WebControls
    Partial Public Class ElrenexDataGrid
        Inherits WebControl
        Implements IPostBackDataHandler, IPostBackEventHandler

        ''' <summary>
        ''' Runs strSql and returns the first column of its first row as text, or an empty string
        ''' when no row comes back. DoUpdateRecord uses it to fetch a new key from a per-key
        ''' statement in EditNewPKStatement. Errors are not raised to the caller; they are appended
        ''' to mstrError, with the SQL text only when debug display is on.
        ''' </summary>
        Private Function GetNewPKValue(ByVal strSql As String) As String
            On Error GoTo L0
            Dim oCmd As OleDbCommand
            Dim oRdr As OleDbDataReader

            '--- Get Autonumber
            oCmd = New OleDbCommand(strSql, mvarAxConnection.Connection)
            ' Set before executing, so an empty result or a failure after this point yields an
            ' empty string instead of Nothing.
            GetNewPKValue = ""
            oCmd.CommandType = CommandType.Text
            ' SingleRow tells the provider that only one row is needed, and only column 0 of that
            ' row is read.
            oRdr = oCmd.ExecuteReader(CommandBehavior.SingleRow)
            If oRdr.Read Then
                GetNewPKValue = oRdr(0).ToString
            End If
            ' The reader is closed before returning so the shared connection can run the next
            ' command.
            oRdr.Close()
            oCmd.Dispose()
            Exit Function

L0:
            If mbDisplayDebug Then
                mstrError.Append(Err.Description & " in GetNewPKValue. sql='" & strSql & "'" & "<br>")
            Else
                mstrError.Append(Err.Description & " in GetNewPKValue." & "<br>")
            End If
        End Function

        ''' <summary>
        ''' Deletes the row identified by the previous, as-loaded values of the key columns in arrPK
        ''' by appending a WHERE built from them to mvarDeleteSQL. Numeric keys are written into the
        ''' SQL as literals. Oracle date keys and all other keys become positional parameters,
        ''' collected in lstKeyParams in the same order as their placeholders. The outcome goes to
        ''' mstrUpdateMessage and mstrError, and nothing is returned.
        ''' </summary>
        Private Sub DoDeleteRecord(ByVal dtSchema As DataTable, ByVal arrPK() As String)

            Dim i As Integer

            ' Holds the comma-joined previous key values, which are handed to the delete events as
            ' PrimaryKeyValues.
            Dim strLastKeyValue As String = String.Empty

            Dim strPK, strValue, strCmdText As String
            Dim strTemp As String = ""
            Dim dblKey As Double
            Dim lstKeyParams As New List(Of String)

            strCmdText = mvarDeleteSQL

            '--- prepare WHERE
            For i = 0 To UBound(arrPK)
                strPK = arrPK(i)
                strValue = GetPrevValue(strPK)
                strLastKeyValue &= strValue & ","

                If IsNumericOleDBType(GetDbSchemaProviderType(dtSchema, strPK)) Then
                    '--- Number
                    strValue = Replace(strValue, ",", ".")
                    ' Commas become dots so that a decimal written with a comma parses in the
                    ' invariant culture: "3,5" gives "3.5" and the clause ([Price]=3.5). A value
                    ' that still does not parse, such as "1,234.5" turned into "1.234.5", is
                    ' replaced by the literal NULL.
                    If Not Double.TryParse(strValue, NumberStyles.Float, CultureInfo.InvariantCulture, dblKey) Then
                        strValue = "NULL"
                    End If
                    ' Each key after the first is joined with AND, so keys ID and Code give
                    ' ([ID]=5) AND ([Code]=?).
                    If strTemp = "" Then
                        strTemp = "([" & strPK & "]=" & strValue & ")"
                    Else
                        strTemp = strTemp & " AND ([" & strPK & "]=" & strValue & ")"
                    End If
                ElseIf mvarAxConnection.DatabaseEngine = "ORACLE" And IsDateOleDBType(GetDbSchemaProviderType(dtSchema, strPK)) Then
                    Dim strDatePattern As String
                    strDatePattern = OracleDatePattern
                    lstKeyParams.Add(strValue)
                    If strTemp = "" Then
                        strTemp = "(" & strPK & "=TO_DATE(?,'" & strDatePattern & "'))"
                    Else
                        strTemp = strTemp & " AND (" & strPK & "=TO_DATE(?,'" & strDatePattern & "'))"
                    End If
                Else
                    '--- String
                    lstKeyParams.Add(strValue)
                    If strTemp = "" Then
                        strTemp = "([" & strPK & "]=?)"
                    Else
                        strTemp = strTemp & " AND ([" & strPK & "]=?)"
                    End If
                End If
            Next

            '--- Insert PK
            If mvarAxConnection.DatabaseEngine <> "MSSQL" And mvarAxConnection.DatabaseEngine <> "ACCESS" Then
                '--- Remove [] characters
                strTemp = Replace(strTemp, "[", "")
                ' Together with the line above, this strips every bracket so engines other than
                ' MSSQL and ACCESS get unquoted names; numeric literals are unaffected because
                ' they already passed a Double parse.
                strTemp = Replace(strTemp, "]", "")
            End If

            strCmdText = strCmdText & " WHERE " & strTemp

            Dim e As UpdateRecordEventArgs

            e = New UpdateRecordEventArgs
            ' Drops the trailing comma, so "5,x," becomes "5,x". With at least one key, which the
            ' Split in DoUpdateRecord provides, the string is never empty here.
            strLastKeyValue = Mid(strLastKeyValue, 1, strLastKeyValue.Length - 1)
            e.PrimaryKeyValues = strLastKeyValue
            ' The abort flag is checked after the before-event and cleared again, so a later
            ' command on the same control is not cancelled too.
            OnBeforeDeleteRecord(e)
            If mbAbortCommandExecution Then
                mbAbortCommandExecution = False
                Exit Sub
            End If

            Dim oCmd As OleDbCommand
            Dim iAffected As Integer

            oCmd = New OleDbCommand
            oCmd.CommandType = CommandType.Text
            oCmd.Connection = mvarAxConnection.Connection
            oCmd.CommandText = strCmdText
            ' Parameters are added in lstKeyParams order, which matches the order of the ?
            ' placeholders because numeric keys add neither a placeholder nor a parameter.
            For Each strKeyParam As String In lstKeyParams
                oCmd.Parameters.AddWithValue("?", strKeyParam)
            Next

            ' From here, errors raised by the execute do not jump away; they are inspected through
            ' Err below.
            On Error Resume Next
            '--- Execute Delete
            iAffected = oCmd.ExecuteNonQuery

            ' Zero affected rows also counts as failure, for example when no row still matches the
            ' previous key values.
            If Err.Number <> 0 Or iAffected = 0 Then
                '--- Delete failed
                mstrUpdateMessage = "Delete failed" & "<br>"
                If mbDisplayDebug Then
                    mstrUpdateMessage = mstrUpdateMessage & Err.Description
                    mstrError.Append(Err.Description & "sql='" & strCmdText & "'" & "<br>")
                End If

            Else
                OnAfterDeleteRecord(e)
                mstrUpdateMessage = "&nbsp;" & mvarLangUpdStrings(LU_DEL)
                ' The record count drops by the number of rows the DELETE actually removed.
                mvarRecordCount = mvarRecordCount - iAffected
            End If

            On Error GoTo L0
            Exit Sub

L0:
            If mbDisplayDebug Then
                mstrError.Append(Err.Description & " in DeleteRecord." & "<br>sql='" & strCmdText & "'" & "<br>")
            Else
                mstrError.Append(Err.Description & " in DeleteRecord." & "<br>")
            End If
        End Sub

        ''' <summary>
        ''' Returns True only for text without '.' or ',' that CInt accepts: "42" gives True, while
        ''' "4.0", "abc" and "3000000000" (overflow) give False.
        ''' </summary>
        Private Function IsIntegerType(ByVal Expression As String) As Boolean
            Try
                If InStr(Expression, ".") > 0 Or InStr(Expression, ",") > 0 Then
                    Return False
                End If
                Dim x As Integer
                x = CInt(Expression)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns the ADO.NET schema table for the result set of sql, one row per column with
        ''' fields such as ColumnName. SchemaOnly fetches no data rows, and KeyInfo adds key and
        ''' base-table details. On failure the error is appended to mstrError and the function
        ''' returns Nothing, which DoUpdateRecord checks.
        ''' </summary>
        Private Function RetrieveDBSchemaUsingReader(ByVal sql As String) As DataTable
            Dim oCmd As OleDbCommand

            oCmd = New OleDbCommand
            oCmd.CommandType = CommandType.Text
            oCmd.Connection = mvarAxConnection.Connection
            oCmd.CommandText = sql
            Try
                Dim oRdr As OleDbDataReader
                oRdr = oCmd.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
                RetrieveDBSchemaUsingReader = oRdr.GetSchemaTable
                oRdr.Close()
                oRdr = Nothing
                oCmd.Dispose()
            Catch ex As Exception
                If mbDisplayDebug Then
                    mstrError.Append(Err.Description & "<br>" & "sql='" & sql & "'" & "<br>")
                Else
                    mstrError.Append(Err.Description & "<br>")
                End If
            End Try
        End Function

        ''' <summary>
        ''' Builds an empty DataTable shaped like the result of sql (columns, types and primary key)
        ''' through FillSchema, without reading rows. Unlike RetrieveDBSchemaUsingReader it has no
        ''' error handling, so a failure propagates to the caller.
        ''' </summary>
        Private Function GetSchemaTableFromCommandText(ByVal sql As String) As DataTable
            Dim oDS As New DataSet
            Dim oAdapter As New OleDbDataAdapter
            Dim oCmd As OleDbCommand

            oCmd = New OleDbCommand
            oCmd.CommandType = CommandType.Text
            oCmd.Connection = mvarAxConnection.Connection
            oCmd.CommandText = sql
            oAdapter.SelectCommand = oCmd
            oAdapter.FillSchema(oDS, SchemaType.Source, "dbschema")
            oCmd.Dispose()
            Return oDS.Tables(0)
        End Function

        ''' <summary>
        ''' Entry point for a posted edit; it returns True when the delete, insert or update ran
        ''' without recorded errors. mbDelete together with a DeleteSQL routes to DoDeleteRecord;
        ''' otherwise mbInsert chooses INSERT over UPDATE. The column list and the parameters are
        ''' built in two separate loops over the same schema rows, so their inclusion rules have to
        ''' stay in step or the placeholder and parameter counts will differ.
        ''' </summary>
        Private Function DoUpdateRecord() As Boolean

            '--- A New Record has been posted to update
            '--- If there is a TRIGGER defined for the table and
            '--- a value for the PK field is provided in NewAutonumberPK property,
            '--- then add it to the AND where clause, so that the correct
            '--- record will be loaded into the form.


            Dim bRetVal As Boolean = True

            Dim dbSchema As DataTable
            Dim e As UpdateRecordEventArgs

            ' The match on "UPDATE" is case-sensitive.
            If InStr(1, mstrEditOptions, "UPDATE", CompareMethod.Binary) <= 0 Or Not (mbUpdate Or mbDelete) Then
                ' Editing proceeds only if EditOptions contains UPDATE and update or delete is
                ' allowed, so an insert also needs mbUpdate or mbDelete to get past this check.
                Return False
            End If

            '--- Get Primary Keys and Trim
            If mstrEditPrimaryKeys = "" Then
                mstrError.Append("ElrenexDataGrid property EditPrimaryKeys must be set!<br>")
                Return False
            End If
            ' Key names are comma-separated and trimmed, so "ID, Code" gives ID and Code; this
            ' order drives the WHERE placeholders and the alignment with arrNewPK.
            Dim arrPK() As String = Split(mstrEditPrimaryKeys, ",")
            Dim i As Integer
            For i = 0 To UBound(arrPK)
                arrPK(i) = Trim(arrPK(i))
            Next

            '--- Get new DbSchema
            dbSchema = RetrieveDBSchemaUsingReader(EditSQL)
            ' A missing schema means the retrieval failed and has already logged its error.
            If dbSchema Is Nothing Then Return False

            ' For ACCESS, DBSchemaTable is reloaded from EditSQL when it was never set or when an
            ' internal (non-external) DataSource is present.
            If (DBSchemaTable Is Nothing Or (Not (DataSource Is Nothing) And Not mDataSourceExternal)) And AxConnection.DatabaseEngine = "ACCESS" Then
                DBSchemaTable = GetSchemaTableFromCommandText(EditSQL)
            End If

            ' Delete takes priority over insert and update; when DeleteSQL is empty, control falls
            ' through to the insert or update path.
            If mbDelete And mvarDeleteSQL <> "" Then
                DoDeleteRecord(dbSchema, arrPK)
                ' Any text in mstrError makes the result False, including text appended earlier in
                ' the request.
                If mstrError.ToString <> "" Then
                    bRetVal = False
                End If

                Return bRetVal
            End If


            '--- Prepare UPDATE command parameters
            Dim strWhere As String
            Dim iWhere As Integer
            strWhere = ""
            ' Holds the 1-based position of the space before WHERE in EditSQL, or 0 when there is
            ' none; it is used below to cut out the table name.
            iWhere = InStr(1, UCase(EditSQL), " WHERE ")

            '--- get PK Values using the request
            mvarCurrPKValuesRequest = ""
            Dim strPK, value As String
            For i = 0 To UBound(arrPK)
                strPK = arrPK(i)
                ' These are the current posted key values. They feed only mvarCurrPKValuesRequest
                ' and the events, while the WHERE parameters use previous values in pass 2.
                value = GetUpdateValue(strPK)
                ' Numeric and non-numeric keys both become ([Key]=?) placeholders, unlike the
                ' delete path, which inlines numbers.
                If IsNumericOleDBType(GetDbSchemaProviderType(dbSchema, strPK)) Then
                    '--- Number
                    If strWhere = "" Then
                        strWhere = "([" & strPK & "]=?)"
                    Else
                        strWhere = strWhere & " AND ([" & strPK & "]=?)"
                    End If
                Else
                    '--- String
                    If strWhere = "" Then
                        strWhere = "([" & strPK & "]=?)"
                    Else
                        strWhere = strWhere & " AND ([" & strPK & "]=?)"
                    End If
                End If
                mvarCurrPKValuesRequest = mvarCurrPKValuesRequest & value & mstrEditPKValDelimiter
            Next
            If mvarCurrPKValuesRequest <> "" Then
                ' Cuts mstrEditPKValDelimiterLen characters off the end to drop the trailing
                ' delimiter: with delimiter "|" and length 1, values 5 and x give "5|x|" and then
                ' "5|x".
                mvarCurrPKValuesRequest = Left(mvarCurrPKValuesRequest, mvarCurrPKValuesRequest.Length - mstrEditPKValDelimiterLen)
            End If

            If mvarAxConnection.DatabaseEngine <> "MSSQL" And mvarAxConnection.DatabaseEngine <> "ACCESS" Then
                '--- Remove [] characters
                strWhere = Replace(strWhere, "[", "")
                strWhere = Replace(strWhere, "]", "")
            End If

            Dim i1, i2, iTotal As Integer

            ' The table name is the text between " FROM " and " WHERE ", or the end of EditSQL.
            ' For "SELECT * FROM Orders WHERE ID=1", i1=9, i2=15, iWhere=21 and iTotal=6, so
            ' sTable is "Orders"; without the WHERE, iTotal=20-15+1=6 as well.
            i1 = InStr(1, UCase(EditSQL), " FROM ")
            i2 = i1 + 6

            '--- Total Number of characters After " FROM ", To Be returned : the table name
            If iWhere > 0 Then
                iTotal = iWhere - i2
            Else
                iTotal = EditSQL.Length - i2 + 1
            End If

            Dim sTable As String
            sTable = Trim(Mid(EditSQL, i2, iTotal))

            Dim arrNewPK() As String
            ' arrNewPK lines up by index with arrPK, and each entry is "autoincrement", a SQL
            ' statement returning the new key, or blank. It stays Nothing when EditNewPKStatement
            ' is blank, and every later use is guarded by that same check.
            If Trim(mstrEditNewPKStatement) <> "" Then
                arrNewPK = Split(mstrEditNewPKStatement, ",")
            End If

            '--------- Field list
            Dim strCmdText As String
            Dim do_add As Boolean
            Dim bReadOnly As Boolean
            Dim valu As String
            Dim iNumFields, iCount, iPass, iPK As Integer

            '---Get one new record
            Dim dr As DataRow
            Dim sField As String

            ' Builds the INSERT column list. A non-key column is listed when it is writable,
            ' read-only but with an edit default value, or hard-coded; binary non-key columns are
            ' never listed. In this loop do_add means read-only, despite its name.
            If mbInsert Then
                '--- Insert
                strCmdText = "INSERT INTO " & sTable & " ("
                iNumFields = 0

                iCount = 1
                For Each dr In dbSchema.Rows
                    sField = dr.Item("ColumnName")
                    If IsPKField(sField) Then
                        For i = 0 To UBound(arrPK)
                            If UCase(sField) = UCase(arrPK(i)) Then
                                ' Without a new-PK statement, a key column is listed when it is
                                ' writable or hard-coded, so user-entered keys are inserted.
                                If Trim(mstrEditNewPKStatement) = "" Then
                                    do_add =
                                        EditFieldReadOnly(sField, iCount) Or
                                        GetDbSchemaIsReadOnly(dbSchema, sField) Or
                                        GetEditFieldIsReadOnly(sField)
                                    If Not do_add Or GetEditFieldIsHardCoded(sField) Then
                                        If iNumFields > 0 Then strCmdText = strCmdText & ", "
                                        strCmdText = strCmdText & "[" & sField & "]"
                                        iNumFields += 1
                                    End If
                                Else
                                    '--- Handle New Autonumber/Autoincrement PK
                                    If LCase(Trim(arrNewPK(i))) = "autoincrement" Then
                                        ' An autoincrement key is left out so the database
                                        ' generates it. A key with a statement is listed and gets
                                        ' the statement's result in pass 1, and a key with a blank
                                        ' entry is not listed.
                                        Exit For
                                    ElseIf Trim(arrNewPK(i)) <> "" Then
                                        If iNumFields > 0 Then strCmdText = strCmdText & ", "
                                        strCmdText = strCmdText & "[" & sField & "]"
                                        iNumFields += 1
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    Else
                        If Not IsBinaryFieldOleDBType(GetDbSchemaProviderType(dbSchema, sField)) Then
                            do_add =
                                EditFieldReadOnly(sField, iCount) Or
                                GetDbSchemaIsReadOnly(dbSchema, sField) Or
                                GetEditFieldIsReadOnly(sField)
                            ' A read-only column with an edit default value is still inserted, so
                            ' the default reaches the row.
                            If do_add AndAlso GetEditFieldDefaultValue(sField) IsNot Nothing Then
                                do_add = False
                            End If
                            If Not do_add Or GetEditFieldIsHardCoded(sField) Then
                                If iNumFields > 0 Then strCmdText = strCmdText & ", "
                                strCmdText = strCmdText & "[" & sField & "]"
                                iNumFields += 1
                            End If
                        End If
                    End If
                    iCount += 1
                Next

                If mvarAxConnection.DatabaseEngine <> "MSSQL" And mvarAxConnection.DatabaseEngine <> "ACCESS" Then
                    '--- Remove [] characters
                    strCmdText = Replace(strCmdText, "[", "")
                    strCmdText = Replace(strCmdText, "]", "")
                End If

                '--- Add Values section
                strCmdText = strCmdText & ") VALUES ("
                ' Adds one ? per listed column, so three columns give VALUES (?, ?, ?).
                For iCount = 1 To iNumFields
                    If iCount > 1 Then strCmdText = strCmdText & ", "
                    strCmdText = strCmdText & "?"
                Next
                strCmdText = strCmdText & ")"

            Else
                '--- Update
                strCmdText = "UPDATE " & sTable & " SET "
                ' Builds the UPDATE SET list. A column is set when it is writable, updateable and
                ' not a protected key, or when it has an update value or is hard-coded; binary
                ' columns are never set.
                iNumFields = 0

                iCount = 1
                For Each dr In dbSchema.Rows
                    sField = dr.Item("ColumnName")
                    do_add =
                        EditFieldReadOnly(sField, iCount) Or
                        GetDbSchemaIsReadOnly(dbSchema, sField) Or
                        GetEditFieldIsReadOnly(sField) Or
                        Not GetEditFieldIsUpdateable(sField) Or
                        (IsPKField(sField) And Not IsPrimaryKeysUpdateable)
                    If do_add AndAlso GetEditFieldUpdateValue(sField) IsNot Nothing Then
                        do_add = False
                    End If
                    If (Not do_add Or GetEditFieldIsHardCoded(sField)) AndAlso
                        Not IsBinaryFieldOleDBType(GetDbSchemaProviderType(dbSchema, sField)) Then
                        If iNumFields > 0 Then strCmdText = strCmdText & ", "
                        strCmdText = strCmdText & "[" & sField & "]=?"
                        iNumFields += 1
                    End If
                    iCount += 1
                Next

                If mvarAxConnection.DatabaseEngine <> "MSSQL" And mvarAxConnection.DatabaseEngine <> "ACCESS" Then
                    '--- Remove [] characters
                    strCmdText = Replace(strCmdText, "[", "")
                    strCmdText = Replace(strCmdText, "]", "")
                End If

                '--- Add Where section
                strCmdText = strCmdText & " WHERE " & strWhere
            End If

            ' With nothing to insert or set, no command is built or run, and the result is False
            ' without an error.
            If iNumFields = 0 Then Return False

            Dim oCmd As OleDbCommand

            oCmd = New OleDbCommand
            oCmd.CommandType = CommandType.Text
            oCmd.Connection = mvarAxConnection.Connection
            oCmd.CommandText = strCmdText

            '--- Handle Autonumber/Autoincrement PKs
            Dim bGuidPK As Boolean = False

            '--- Debug:
            Dim dbg As String

            ' Collects the parameter text written by AddCmdParameter and SetCmdParameterValue; it
            ' is shown only if the command fails while debug display is on.
            dbg = "<br><br>Posted values:<br>"

            Dim startCount As Integer

            If mbInsert Then
                startCount = 1
            Else
                startCount = 2
            End If

            UpdateFields.Clear()
            ' Update runs two passes and insert runs one. OLE DB binds "?" placeholders by
            ' position, so pass 1 binds the SET (or VALUES) columns and pass 2 binds the WHERE
            ' keys after them, one per PK column in EditPrimaryKeys order.
            For iPass = 1 To startCount
                ' iCount restarts each pass so EditFieldReadOnly gets the same 1-based column
                ' position as in the list-building loops.
                iCount = 1
                For Each dr In dbSchema.Rows
                    sField = dr.Item("ColumnName")
                    If iPass = 1 Then
                        valu = GetUpdateValue(sField)
                    Else
                        If IsPKField(sField) Then
                            ' The WHERE uses the values the row was loaded with, so an edited key
                            ' still finds the original row. Keys are bound in EditPrimaryKeys
                            ' order, the order of the WHERE placeholders.
                            sField = arrPK(iPK)
                            iPK += 1
                            valu = GetPrevValue(sField)
                        End If
                    End If
                    ' Reset for each row. In pass 2 of an update only key rows set it, so non-key
                    ' rows, which still hold an earlier valu, are never bound.
                    do_add = False
                    If mbInsert Then
                        '--- Insert
                        do_add = True

                        If IsPKField(sField) Then
                            ' Without a new-PK statement a read-only key is left out, as in the
                            ' column list.
                            If Trim(mstrEditNewPKStatement) = "" Then
                                do_add = Not (EditFieldReadOnly(sField, iCount) Or GetDbSchemaIsReadOnly(dbSchema, sField) Or GetEditFieldIsReadOnly(sField))
                            End If
                            For i = 0 To UBound(arrPK)
                                If UCase(sField) = UCase(arrPK(i)) AndAlso Trim(mstrEditNewPKStatement) <> "" Then
                                    '--- Handle New Autonumber/Autoincrement PK
                                    If LCase(Trim(arrNewPK(i))) = "autoincrement" Then
                                        '--- Autoincrement
                                        do_add = False

                                        ' A Guid autoincrement key is flagged so the MSSQL path
                                        ' below does not append select @@IDENTITY, which reports
                                        ' only identity values.
                                        If GetDbSchemaProviderType(dbSchema, sField) = OleDb.OleDbType.Guid Then
                                            bGuidPK = True
                                        End If
                                        Exit For
                                    ElseIf Trim(arrNewPK(i)) <> "" Then
                                        '--- Autonumber
                                        '-- valu = value of autonumber using following statement
                                        valu = GetNewPKValue(arrNewPK(i))
                                        Try
                                            ' The statement's result fills the key parameter in
                                            ' pass 1 and is also kept in mNewAutonumberPK.
                                            mNewAutonumberPK = valu
                                        Catch
                                        End Try
                                        Exit For

                                    End If
                                End If
                            Next
                        Else

                            '--- Excluding PK Fields
                            do_add =
                                EditFieldReadOnly(sField, iCount) Or
                                GetDbSchemaIsReadOnly(dbSchema, sField) Or
                                GetEditFieldIsReadOnly(sField)
                            ' Here do_add first means read-only. A read-only column with a default
                            ' is treated as writable only when mbUpdate is also set, and the
                            ' result is then inverted to mean "bind this column".
                            If do_add And mbUpdate AndAlso GetEditFieldDefaultValue(sField) IsNot Nothing Then
                                do_add = False
                            End If
                            do_add = Not do_add
                        End If
                    Else
                        ' Pass 1 of an update uses the same read-only, updateable and update-value
                        ' tests as the SET list.
                        If iPass = 1 Then
                            '--- Update, Dont add PK's Fields
                            bReadOnly =
                                EditFieldReadOnly(sField, iCount) Or
                                GetDbSchemaIsReadOnly(dbSchema, sField) Or
                                GetEditFieldIsReadOnly(sField) Or
                                Not GetEditFieldIsUpdateable(sField) Or
                                (IsPKField(sField) And Not IsPrimaryKeysUpdateable)
                            If bReadOnly AndAlso GetEditFieldUpdateValue(sField) IsNot Nothing Then
                                bReadOnly = False
                            End If
                            If Not bReadOnly Then
                                do_add = True
                            End If
                        Else
                            '--- Update, Put PK's Fields without in UPDATE statement
                            If IsPKField(sField) Then
                                do_add = True
                            End If
                        End If
                    End If
                    If Not do_add Then
                        ' Hard-coded columns are bound in pass 1 even when read-only, matching
                        ' their forced place in the column and SET lists.
                        If iPass = 1 And GetEditFieldIsHardCoded(sField) Then
                            do_add = True
                        End If
                    End If
                    If do_add Then
                        ' A failed parameter is recorded in bRetVal, but the loop goes on, so
                        ' every column is tried before the early return below.
                        If Not AddCmdParameter(oCmd, sField, valu, dbSchema, dbg) Then
                            bRetVal = False
                        End If
                        ' Only pass-1 values are shown to the page, so the WHERE key values cannot
                        ' be changed through UpdateFields; binary columns have no parameter.
                        If iPass = 1 AndAlso Not IsBinaryFieldOleDBType(GetDbSchemaProviderType(dbSchema, sField)) Then
                            UpdateFields.Add(sField, valu)
                        End If
                    End If
                    iCount += 1
                Next
            Next

            ' Nothing has been executed yet, so returning here leaves the database unchanged.
            If Not bRetVal Then
                Return bRetVal
            End If

            ' The before-events receive the current posted key values. An abort set by then
            ' cancels the command, and the flag is cleared for later commands.
            e = New UpdateRecordEventArgs
            e.PrimaryKeyValues = mvarCurrPKValuesRequest
            If mbInsert Then
                OnBeforeInsertRecord(e)
            Else
                OnBeforeUpdateRecord(e)
            End If

            If mbAbortCommandExecution Then
                mbAbortCommandExecution = False
                Return False
            End If

            '--- Update UpdateFields values
            dbg = dbg & "<br><br>UpdateFields Values:<br>"

            Dim oUpdField As DbUpdateFieldItem
            ' UpdateFields values, as they stand after the before-event, are written back into the
            ' matching parameters by column name. A failure here makes the result False but does
            ' not stop the command from running.
            For Each oUpdField In UpdateFields
                If Not SetCmdParameterValue(oCmd, oUpdField.ColumnName, oUpdField.ColumnValue, dbSchema, dbg) Then
                    bRetVal = False
                End If
            Next


            Dim iAffected As Integer
            Dim c As OleDbCommand
            If mbInsert Then
                Try
                    ' With MSSQL and an EditNewPKStatement that is exactly "autoincrement", the
                    ' identity is read in the same batch by appending select @@IDENTITY and using
                    ' ExecuteScalar. A Guid key skips this path because it has no identity value.
                    If mvarAxConnection.DatabaseEngine = "MSSQL" And LCase(Trim(mstrEditNewPKStatement)) = "autoincrement" And Not bGuidPK Then
                        oCmd.CommandText = oCmd.CommandText & vbCrLf & "select @@IDENTITY"

                        mNewAutonumberPK = CStr(oCmd.ExecuteScalar())
                        e.PrimaryKeyValues = mNewAutonumberPK
                    Else
                        '--- Execute Insert
                        iAffected = oCmd.ExecuteNonQuery
                        ' Zero inserted rows is treated as a failure and reported through L0.
                        If iAffected = 0 Then
                            mstrError.Append("Insert failed: No records updated.<br>")
                            GoTo L0
                        End If
                        '--- Get the new autonumber
                        If mvarAxConnection.DatabaseEngine = "ACCESS" And LCase(Trim(mstrEditNewPKStatement)) = "autoincrement" Then
                            '- A separate command returns the latest autoincrement value
                            Try
                                ' ACCESS needs a second command on the same connection to read
                                ' @@IDENTITY after the insert. If that fails, the insert is still
                                ' reported as successful and mNewAutonumberPK keeps its earlier
                                ' value.
                                c = New OleDbCommand("SELECT @@IDENTITY", mvarAxConnection.Connection)
                                mNewAutonumberPK = CStr(c.ExecuteScalar)
                                e.PrimaryKeyValues = mNewAutonumberPK
                            Catch
                            End Try
                        End If
                    End If
                    mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateMessage"">" & mvarLangUpdStrings(LU_ADD) & "</span>&nbsp;"
                    ' One inserted row is added to the record count.
                    mvarRecordCount = mvarRecordCount + 1
                Catch ex As Exception
                    mstrError.Append("Insert failed: <br>" & ex.ToString)
                    GoTo L0
                End Try
            Else
                Try
                    iAffected = oCmd.ExecuteNonQuery
                    ' An UPDATE that matches no row, for example because the key values changed
                    ' since the row was loaded, is reported as a failure.
                    If iAffected = 0 Then
                        mstrError.Append("Update failed: No records updated.<br>")
                        GoTo L0
                    End If
                    mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateMessage"">" & mvarLangUpdStrings(LU_UPD) & "</span>&nbsp;"
                Catch ex As Exception
                    mstrError.Append("Update failed: <br>" & ex.ToString)
                    GoTo L0
                End Try
            End If
            ' After-events run only once the command has executed without an exception; e carries
            ' the new identity for autoincrement inserts.
            If mbInsert Then
                OnAfterInsertRecord(e)
            Else
                OnAfterUpdateRecord(e)
            End If
            ' The result can still be False when a SetCmdParameterValue call failed, even though
            ' the command ran.
            Return bRetVal

' Shared failure exit: the full command and the bound parameters are logged only in debug mode,
' and the current key request value is reset before returning False.
L0:
            If mbDisplayDebug Then
                mstrError.Append("<br>Error in UpdateRecord." & "<br>" & "Command='" & strCmdText & "'" & "<br>" & "<br>" & "Parameters:" & dbg)
            End If

            ResetCurrPKValuesRequest()
            Return False
        End Function


    End Class

End Namespace
