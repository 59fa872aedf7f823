Option Strict Off
Option Explicit On 

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System
Imports System.Web.Util
Imports System.ComponentModel

Namespace WebControls

    Partial Public Class ElrenexDataGrid
        Inherits System.Web.UI.WebControls.WebControl

        ''' <summary>
        ''' Checks one submitted form value against its column's provider type from the schema
        ''' table. If the value passes, a new typed OleDb parameter named after the field is
        ''' appended to the command. OleDb binds parameters by position, not by name, so the order
        ''' of calls decides which placeholder each value fills. On failure it returns False, stores
        ''' an HTML error in mstrUpdateMessage and rebuilds mvarCurrPKValuesRequest.
        ''' debugParamValues gains one "&lt;br&gt;name=value" entry per accepted field.
        ''' </summary>
        Private Function AddCmdParameter(ByVal objUpdateCommand As System.Data.OleDb.OleDbCommand, ByVal strFieldName As String, ByVal strFieldValue As String, ByVal dtSchema As System.Data.DataTable, ByRef debugParamValues As String) As Boolean
            ' The result starts as True and only the failure branches change it, so a type case
            ' that does nothing still reports success.
            AddCmdParameter = True
            Dim iFieldType As OleDb.OleDbType
            ' The type comes from the schema row for strFieldName. The new parameter gets the same
            ' type, so the provider converts the assigned value to it when the command runs.
            iFieldType = GetDbSchemaProviderType(dtSchema, strFieldName)
            Dim dbParam As New System.Data.OleDb.OleDbParameter(strFieldName, iFieldType)
            ' Each branch below applies the same order: blank check, then format check, then the
            ' parameter is added only if neither exited.
            Select Case iFieldType
                Case OleDb.OleDbType.Boolean 'Boolean
                    ' Any non-empty string counts as True, so "on", "False" and "0" all give True;
                    ' only an empty value gives False. This branch has no DBNull case.
                    If Len(strFieldValue) > 0 Then
                        debugParamValues = debugParamValues & "<br>" & strFieldName & "=True"
                        dbParam.Value = True
                    Else
                        debugParamValues = debugParamValues & "<br>" & strFieldName & "=False"
                        dbParam.Value = False
                    End If
                    objUpdateCommand.Parameters.Add(dbParam)
                ' Binary columns are skipped entirely: no parameter is added and the result stays
                ' True.
                Case OleDb.OleDbType.Binary, OleDb.OleDbType.LongVarBinary 'Binary
                Case OleDb.OleDbType.Date, OleDb.OleDbType.DBDate, OleDb.OleDbType.DBTimeStamp ' Date
                    ' "0" is treated like an empty date, so both lead to DBNull when nulls are
                    ' allowed.
                    If strFieldValue = "" Or strFieldValue = "0" Then
                        ' A blank value becomes DBNull only when the schema allows nulls and the
                        ' edit field is not marked required; otherwise it is reported as a missing
                        ' required field. And does not short-circuit, so both checks always run.
                        ' The same rule repeats in every typed branch below.
                        If GetDbSchemaAllowDBNull(dtSchema, strFieldName) _
                        And GetEditFieldRequired(strFieldName) = False Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=DBNull"
                            dbParam.Value = DBNull.Value
                        Else
                            ' This failure path is shared by all branches. The message comes from
                            ' the localized string table and the result becomes False. The current
                            ' key values are rebuilt from GetPrevValue, and the function exits
                            ' before any parameter is added.
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & mvarLangUpdStrings(LU_MISSINGREQUIREDFIELD) & "</span>&nbsp;"
                            AddCmdParameter = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    Else
                        ' The date is stored as the validated string, not as a DateTime.
                        ' Conversion is left to the provider, which uses the parameter's date
                        ' type.
                        If IsDate(strFieldValue) Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=" & strFieldValue
                            dbParam.Value = strFieldValue
                        Else
                            ' The rejected input is HTML-encoded because the message is written
                            ' into the page as markup.
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & System.Web.HttpUtility.HtmlEncode(strFieldValue) & " is not a valid date</span>&nbsp;"
                            AddCmdParameter = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    End If
                    ' Reached only when the value was accepted or set to DBNull, so a rejected
                    ' field never leaves a parameter behind.
                    objUpdateCommand.Parameters.Add(dbParam)

                Case OleDb.OleDbType.Currency ' Currency
                    If strFieldValue = "" Then
                        If GetDbSchemaAllowDBNull(dtSchema, strFieldName) _
                        And GetEditFieldRequired(strFieldName) = False Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=DBNull"
                            dbParam.Value = DBNull.Value
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & mvarLangUpdStrings(LU_MISSINGREQUIREDFIELD) & "</span>&nbsp;"
                            AddCmdParameter = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    Else
                        If IsNumeric(strFieldValue) Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=" & strFieldValue
                            ' Currency is the only branch that converts the text itself, using
                            ' CDbl under the current culture. For example, "1,250.50" becomes
                            ' 1250.5 in an English culture; IsNumeric accepts the same form.
                            dbParam.Value = CDbl(strFieldValue)
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & System.Web.HttpUtility.HtmlEncode(strFieldValue) & " is not a number</span>&nbsp;"
                            AddCmdParameter = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    End If
                    objUpdateCommand.Parameters.Add(dbParam)

                Case OleDb.OleDbType.Decimal, OleDb.OleDbType.Double, OleDb.OleDbType.Numeric, OleDb.OleDbType.Single, OleDb.OleDbType.VarNumeric ' Decimal, Double, Numeric, Single, VarNumeric
                    If strFieldValue = "" Then
                        If GetDbSchemaAllowDBNull(dtSchema, strFieldName) _
                        And GetEditFieldRequired(strFieldName) = False Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=DBNull"
                            dbParam.Value = DBNull.Value
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & mvarLangUpdStrings(LU_MISSINGREQUIREDFIELD) & "</span>&nbsp;"
                            AddCmdParameter = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    Else
                        If IsNumeric(strFieldValue) Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=" & strFieldValue
                            ' Unlike Currency, the raw string is stored after the IsNumeric check,
                            ' and the provider converts it to the decimal or floating type.
                            dbParam.Value = strFieldValue
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & System.Web.HttpUtility.HtmlEncode(strFieldValue) & " is not a number</span>&nbsp;"
                            AddCmdParameter = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    End If
                    objUpdateCommand.Parameters.Add(dbParam)

                Case OleDb.OleDbType.BigInt, OleDb.OleDbType.Integer, OleDb.OleDbType.SmallInt, OleDb.OleDbType.TinyInt, OleDb.OleDbType.UnsignedBigInt, OleDb.OleDbType.UnsignedSmallInt, OleDb.OleDbType.UnsignedTinyInt 'Integer, SmallInt, TinyInt
                    If strFieldValue = "" Then
                        If GetDbSchemaAllowDBNull(dtSchema, strFieldName) _
                        And GetEditFieldRequired(strFieldName) = False Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=DBNull"
                            dbParam.Value = DBNull.Value
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & mvarLangUpdStrings(LU_MISSINGREQUIREDFIELD) & "</span>&nbsp;"
                            AddCmdParameter = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    Else
                        ' Whole-number validation is delegated to IsIntegerType. An accepted value
                        ' is stored as the original string.
                        If IsIntegerType(strFieldValue) Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=" & strFieldValue
                            dbParam.Value = strFieldValue
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & System.Web.HttpUtility.HtmlEncode(strFieldValue) & " is not a valid whole number</span>&nbsp;"
                            AddCmdParameter = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    End If
                    objUpdateCommand.Parameters.Add(dbParam)

                Case OleDb.OleDbType.Guid 'GUID or ReplicationID
                    If strFieldValue = "" Then
                        If GetDbSchemaAllowDBNull(dtSchema, strFieldName) _
                        And GetEditFieldRequired(strFieldName) = False Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=DBNull"
                            dbParam.Value = DBNull.Value
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & mvarLangUpdStrings(LU_MISSINGREQUIREDFIELD) & "</span>&nbsp;"
                            AddCmdParameter = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    Else
                        Dim guidTempValue As System.Guid
                        ' No format check comes before this. A string the Guid constructor cannot
                        ' parse raises an exception out of this function without setting
                        ' mstrUpdateMessage or resetting the key values.
                        guidTempValue = New System.Guid(strFieldValue)
                        debugParamValues = debugParamValues & "<br>" & strFieldName & "=" & strFieldValue
                        dbParam.Value = guidTempValue
                    End If
                    objUpdateCommand.Parameters.Add(dbParam)

                ' Any other type, such as text, gets only the blank and required check. The raw
                ' string is stored as-is.
                Case Else ' Other datatypes are not supported by this method
                    If strFieldValue = "" Then
                        If GetDbSchemaAllowDBNull(dtSchema, strFieldName) _
                        And GetEditFieldRequired(strFieldName) = False Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=DBNull"
                            dbParam.Value = DBNull.Value
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & mvarLangUpdStrings(LU_MISSINGREQUIREDFIELD) & "</span>&nbsp;"
                            AddCmdParameter = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    Else
                        debugParamValues = debugParamValues & "<br>" & strFieldName & "=" & strFieldValue
                        dbParam.Value = strFieldValue
                    End If
                    objUpdateCommand.Parameters.Add(dbParam)
            End Select
        End Function
        ''' <summary>
        ''' Applies the same validation and messages as AddCmdParameter but never adds a parameter.
        ''' It looks up an existing parameter by name and overwrites its value, so a command whose
        ''' parameters already exist can be filled again without changing their count or order.
        ''' </summary>
        Private Function SetCmdParameterValue(ByVal objUpdateCommand As System.Data.OleDb.OleDbCommand, ByVal strFieldName As String, ByVal strFieldValue As String, ByVal dtSchema As System.Data.DataTable, ByRef debugParamValues As String) As Boolean
            SetCmdParameterValue = True
            ' This early exit returns False but leaves mstrUpdateMessage and the key values
            ' untouched, unlike the validation failures below.
            If objUpdateCommand.Parameters.Contains(strFieldName) = False Then
                SetCmdParameterValue = False
                Exit Function
            End If
            Dim iFieldType As OleDb.OleDbType
            iFieldType = GetDbSchemaProviderType(dtSchema, strFieldName)
            Dim dbParam As System.Data.OleDb.OleDbParameter
            ' The parameter keeps its original OleDbType; only its Value changes, so the schema
            ' type here should match the type it was created with.
            dbParam = objUpdateCommand.Parameters(strFieldName)
            Select Case iFieldType
                Case OleDb.OleDbType.Boolean 'Boolean
                    If Len(strFieldValue) > 0 Then
                        debugParamValues = debugParamValues & "<br>" & strFieldName & "=True"
                        dbParam.Value = True
                    Else
                        debugParamValues = debugParamValues & "<br>" & strFieldName & "=False"
                        dbParam.Value = False
                    End If
                ' As in AddCmdParameter, binary parameters are not touched and keep whatever value
                ' they already held.
                Case OleDb.OleDbType.Binary, OleDb.OleDbType.LongVarBinary 'Binary
                Case OleDb.OleDbType.Date, OleDb.OleDbType.DBDate, OleDb.OleDbType.DBTimeStamp ' Date
                    If strFieldValue = "" Or strFieldValue = "0" Then
                        If GetDbSchemaAllowDBNull(dtSchema, strFieldName) _
                        And GetEditFieldRequired(strFieldName) = False Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=DBNull"
                            dbParam.Value = DBNull.Value
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & mvarLangUpdStrings(LU_MISSINGREQUIREDFIELD) & "</span>&nbsp;"
                            SetCmdParameterValue = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    Else
                        If IsDate(strFieldValue) Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=" & strFieldValue
                            dbParam.Value = strFieldValue
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & System.Web.HttpUtility.HtmlEncode(strFieldValue) & " is not a valid date</span>&nbsp;"
                            SetCmdParameterValue = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    End If
                Case OleDb.OleDbType.Currency ' Currency
                    If strFieldValue = "" Then
                        If GetDbSchemaAllowDBNull(dtSchema, strFieldName) _
                        And GetEditFieldRequired(strFieldName) = False Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=DBNull"
                            dbParam.Value = DBNull.Value
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & mvarLangUpdStrings(LU_MISSINGREQUIREDFIELD) & "</span>&nbsp;"
                            SetCmdParameterValue = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    Else
                        If IsNumeric(strFieldValue) Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=" & strFieldValue
                            ' Same culture-dependent CDbl conversion as in AddCmdParameter, so
                            ' both methods store the same value for the same input.
                            dbParam.Value = CDbl(strFieldValue)
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & System.Web.HttpUtility.HtmlEncode(strFieldValue) & " is not a number</span>&nbsp;"
                            SetCmdParameterValue = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    End If
                Case OleDb.OleDbType.Decimal, OleDb.OleDbType.Double, OleDb.OleDbType.Numeric, OleDb.OleDbType.Single, OleDb.OleDbType.VarNumeric ' Decimal, Double, Numeric, Single, VarNumeric
                    If strFieldValue = "" Then
                        If GetDbSchemaAllowDBNull(dtSchema, strFieldName) _
                        And GetEditFieldRequired(strFieldName) = False Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=DBNull"
                            dbParam.Value = DBNull.Value
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & mvarLangUpdStrings(LU_MISSINGREQUIREDFIELD) & "</span>&nbsp;"
                            SetCmdParameterValue = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    Else
                        If IsNumeric(strFieldValue) Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=" & strFieldValue
                            dbParam.Value = strFieldValue
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & System.Web.HttpUtility.HtmlEncode(strFieldValue) & " is not a number</span>&nbsp;"
                            SetCmdParameterValue = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    End If
                Case OleDb.OleDbType.BigInt, OleDb.OleDbType.Integer, OleDb.OleDbType.SmallInt, OleDb.OleDbType.TinyInt, OleDb.OleDbType.UnsignedBigInt, OleDb.OleDbType.UnsignedSmallInt, OleDb.OleDbType.UnsignedTinyInt 'Integer, SmallInt, TinyInt
                    If strFieldValue = "" Then
                        If GetDbSchemaAllowDBNull(dtSchema, strFieldName) _
                        And GetEditFieldRequired(strFieldName) = False Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=DBNull"
                            dbParam.Value = DBNull.Value
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & mvarLangUpdStrings(LU_MISSINGREQUIREDFIELD) & "</span>&nbsp;"
                            SetCmdParameterValue = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    Else
                        If IsIntegerType(strFieldValue) Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=" & strFieldValue
                            dbParam.Value = strFieldValue
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & System.Web.HttpUtility.HtmlEncode(strFieldValue) & " is not a valid whole number</span>&nbsp;"
                            SetCmdParameterValue = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    End If
                Case OleDb.OleDbType.Guid 'GUID or ReplicationID
                    If strFieldValue = "" Then
                        If GetDbSchemaAllowDBNull(dtSchema, strFieldName) _
                        And GetEditFieldRequired(strFieldName) = False Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=DBNull"
                            dbParam.Value = DBNull.Value
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & mvarLangUpdStrings(LU_MISSINGREQUIREDFIELD) & "</span>&nbsp;"
                            SetCmdParameterValue = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    Else
                        Dim guidTempValue As System.Guid
                        ' As in AddCmdParameter, an unparsable string raises an exception here
                        ' instead of returning False.
                        guidTempValue = New System.Guid(strFieldValue)
                        debugParamValues = debugParamValues & "<br>" & strFieldName & "=" & strFieldValue
                        dbParam.Value = guidTempValue
                    End If
                Case Else ' Other datatypes are not supported by this method
                    If strFieldValue = "" Then
                        If GetDbSchemaAllowDBNull(dtSchema, strFieldName) _
                        And GetEditFieldRequired(strFieldName) = False Then
                            debugParamValues = debugParamValues & "<br>" & strFieldName & "=DBNull"
                            dbParam.Value = DBNull.Value
                        Else
                            mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & mvarLangUpdStrings(LU_MISSINGREQUIREDFIELD) & "</span>&nbsp;"
                            SetCmdParameterValue = False
                            ResetCurrPKValuesRequest()
                            Exit Function
                        End If
                    Else
                        debugParamValues = debugParamValues & "<br>" & strFieldName & "=" & strFieldValue
                        dbParam.Value = strFieldValue
                    End If
            End Select
        End Function
        ''' <summary>
        ''' After a failed validation, rebuilds mvarCurrPKValuesRequest from GetPrevValue of each
        ''' key named in mstrEditPrimaryKeys, joined with mstrEditPKValDelimiter. For keys "ID,
        ''' Code" with previous values 5 and X and a delimiter of "|", the loop builds "5|X|" and
        ''' the final trim leaves "5|X".
        ''' </summary>
        Private Sub ResetCurrPKValuesRequest()
            ' Inserts have no existing key to restore, so the request value is left as it is.
            If mbInsert Then Exit Sub
            Dim vPKs() As String
            vPKs = Split(mstrEditPrimaryKeys, ",")
            Dim i As Integer
            For i = 0 To UBound(vPKs)
                ' Names are trimmed, so "ID, Code" yields "Code" rather than " Code" for
                ' GetPrevValue.
                vPKs(i) = Trim(vPKs(i))
            Next i
            Dim strPK, strPK_Val As String
            ' Cleared first, because the loop only appends.
            mvarCurrPKValuesRequest = ""
            For i = 0 To UBound(vPKs)
                strPK = vPKs(i)
                strPK_Val = GetPrevValue(strPK)
                mvarCurrPKValuesRequest = mvarCurrPKValuesRequest & strPK_Val & mstrEditPKValDelimiter
            Next i
            ' Each pass appends one delimiter, so exactly mstrEditPKValDelimiterLen characters are
            ' removed from the end. That field must equal the delimiter's length.
            If mvarCurrPKValuesRequest <> "" Then mvarCurrPKValuesRequest = Left(mvarCurrPKValuesRequest, mvarCurrPKValuesRequest.Length - mstrEditPKValDelimiterLen)
        End Sub

        ''' <summary>
        ''' Runs the form's SQL once on the shared connection and records each result column's name
        ''' and provider type name in arrFormFieldName and arrFormFieldType. GetSqlPK later uses
        ''' these arrays to look up key types. When the query returns no rows, the result is False
        ''' and both arrays are left as they were.
        ''' </summary>
        Private Function GetFormSqlSchema(ByVal strSql As String) As Boolean
            'no passing of values via pk values is taken care of here.  form SQL is assumed to be well written
            Dim objSchemaCommand As New OleDb.OleDbCommand
            objSchemaCommand.CommandType = CommandType.Text
            ' ExecuteReader needs this connection to be open already; nothing here opens or closes
            ' it.
            objSchemaCommand.Connection = mvarAxConnection.Connection
            objSchemaCommand.CommandText = strSql
            Dim FormReader As OleDb.OleDbDataReader
            Dim i, FieldCount As Integer
            ' SingleResult limits the reader to the first result set.
            FormReader = objSchemaCommand.ExecuteReader(CommandBehavior.SingleResult)
            ' At least one row is required even though only column metadata is read.
            If FormReader.Read = False Then
                FormReader.Close()
                objSchemaCommand.Dispose()
                Return False
            End If
            FieldCount = FormReader.FieldCount
            ' ReDim takes an upper bound, so each array gets FieldCount + 1 slots. The last slot
            ' stays Nothing, and the scan in GetSqlPK visits it too.
            ReDim arrFormFieldName(FieldCount)
            ReDim arrFormFieldType(FieldCount)
            For i = 0 To FormReader.FieldCount - 1
                arrFormFieldName(i) = FormReader.GetName(i)
                ' GetDataTypeName returns the provider's type name as a string, which
                ' IsNumericOleDBType and IsDateOleDBType later classify.
                arrFormFieldType(i) = FormReader.GetDataTypeName(i)
            Next i
            FormReader.Close()
            FormReader = Nothing
            objSchemaCommand.Dispose()
            Return True
        End Function

        ''' <summary>
        ''' Turns strSQL into a query for one record by adding a condition on every field listed in
        ''' EditPrimaryKeys. Key values come, in order of precedence, from the open Reader, from the
        ''' current row of mCurrentDataView, from mNewAutonumberPK, or from CurrPKValues. Column
        ''' types come from the arrays filled by GetFormSqlSchema, which must therefore run first.
        ''' On a missing key list or any runtime error it returns an empty string and appends the
        ''' reason to mstrError.
        ''' </summary>
        Private Function GetSqlPK(ByVal strSQL As String, ByVal UseDataValuesFromReader As Boolean, ByVal Reader As OleDb.OleDbDataReader, ByVal UseDataValuesFromDataView As Boolean) As String
            GetSqlPK = ""
            ' Any error jumps to the handler at the end. The result is only assigned on the last
            ' successful step, so the handler leaves it empty.
            On Error GoTo GetSQLPK_Error
            Dim arrPrimaryKeys() As String
            If mstrEditPrimaryKeys = "" Then
                mstrError.Append("ElrenexDataGrid property EditPrimaryKeys must be set!<br>")
                Exit Function
            End If
            arrPrimaryKeys = Split(mstrEditPrimaryKeys, ",")
            Dim i, FieldCount As Integer
            Dim IsNumericType As Boolean
            Dim IsDateType As Boolean
            ' FieldCount is the number of key names. With one key CurrPKValues is used whole; with
            ' more it is split by the delimiter.
            FieldCount = UBound(arrPrimaryKeys) + 1
            For i = 0 To UBound(arrPrimaryKeys)
                arrPrimaryKeys(i) = Trim(arrPrimaryKeys(i))
            Next i
            Dim strFieldName, strFieldValue As String
            Dim strSQLPK, strPKValues, strPKArr() As String
            Dim CurrSchemaFieldNumber As Integer
            strSQLPK = ""
            For i = 0 To UBound(arrPrimaryKeys)
                strFieldName = arrPrimaryKeys(i)
                'Get current value for primary key field
                IsNumericType = True
                ' A key not found among the schema columns keeps IsNumericType True and is
                ' compared as a bare number. Names are matched without regard to case.
                For CurrSchemaFieldNumber = 0 To UBound(arrFormFieldName)
                    If UCase(strFieldName) = UCase(arrFormFieldName(CurrSchemaFieldNumber)) Then
                        IsNumericType = IsNumericOleDBType(arrFormFieldType(CurrSchemaFieldNumber))
                        IsDateType = IsDateOleDBType(arrFormFieldType(CurrSchemaFieldNumber))
                    End If
                Next
                ' The Reader must already be positioned on a row and contain every key column by
                ' name.
                If UseDataValuesFromReader Then
                    strFieldValue = Reader.Item(strFieldName).ToString
                ElseIf UseDataValuesFromDataView Then
                    ' CurrRecord is one-based while the DataView index is zero-based, hence the
                    ' minus one.
                    Dim rowv As System.Data.DataRowView = mCurrentDataView.Item(CurrRecord - 1)
                    strFieldValue = rowv.Item(strFieldName).ToString
                ElseIf mNewAutonumberPK <> invalidNewAutonumberPK Then
                    strFieldValue = mNewAutonumberPK
                Else
                    strPKValues = CurrPKValues
                    If FieldCount > 1 Then
                        'Get value for current primary key field form CurrPKValues
                        strPKArr = Split(strPKValues, mstrEditPKValDelimiter)
                        ' Element i is paired with key i, so CurrPKValues must list values in the
                        ' same order as EditPrimaryKeys.
                        strFieldValue = Trim(strPKArr(i))
                    Else
                        strFieldValue = Trim(strPKValues)
                    End If
                End If
                ' A numeric key whose value fails IsIntegerType adds "(1=0)", which matches no
                ' rows, so the query returns nothing instead of failing. For example, keys
                ' "OrderID, LineNo" with values 7 and 3 give "([OrderID]=7) AND ([LineNo]=3)".
                If IsNumericType Then
                    If IsIntegerType(strFieldValue) = False Then
                        If strSQLPK = "" Then
                            strSQLPK = "(1=0)"
                        Else
                            strSQLPK = strSQLPK & " AND (1=0)"
                        End If
                    Else
                        If strSQLPK = "" Then
                            strSQLPK = "([" & strFieldName & "]=" & strFieldValue & ")"
                        Else
                            strSQLPK = strSQLPK & " AND ([" & strFieldName & "]=" & strFieldValue & ")"
                        End If
                    End If
                ElseIf IsDateType And mvarAxConnection.DatabaseEngine = "ORACLE" Then
                    ' Oracle date keys are compared through TO_DATE with OracleDatePattern, and
                    ' these conditions carry no brackets around the field name. Values that fail
                    ' IsDate add "(1=0)".
                    Dim strDateFormat As String
                    strDateFormat = OracleDatePattern
                    If IsDate(strFieldValue) Then
                        ' Single quotes are doubled in both the value and the pattern so each
                        ' stays inside its literal.
                        strFieldValue = Replace(strFieldValue, "'", "''")
                        strDateFormat = Replace(strDateFormat, "'", "''")
                        If strSQLPK = "" Then
                            strSQLPK = "(" & strFieldName & "=TO_DATE('" & strFieldValue & "','" & strDateFormat & "'))"
                        Else
                            strSQLPK = strSQLPK & " AND (" & strFieldName & "=TO_DATE('" & strFieldValue & "','" & strDateFormat & "'))"
                        End If
                    Else
                        If strSQLPK = "" Then
                            strSQLPK = "(1=0)"
                        Else
                            strSQLPK = strSQLPK & " AND (1=0)"
                        End If
                    End If
                Else
                    ' All remaining keys are compared as quoted text with embedded single quotes
                    ' doubled, so it's becomes 'it''s'.
                    strFieldValue = Replace(strFieldValue, "'", "''")
                    If strSQLPK = "" Then
                        strSQLPK = "([" & strFieldName & "]='" & strFieldValue & "')"
                    Else
                        strSQLPK = strSQLPK & " AND ([" & strFieldName & "]='" & strFieldValue & "')"
                    End If
                End If
            Next i
            ' Square-bracket identifiers are kept only for MSSQL and ACCESS. For other engines
            ' every "[" and "]" in the built condition is removed.
            If mvarAxConnection.DatabaseEngine = "MSSQL" Or mvarAxConnection.DatabaseEngine = "ACCESS" Then
                'leave the field name wrappers in strSQLPK
            Else
                strSQLPK = Replace(strSQLPK, "[", "")
                strSQLPK = Replace(strSQLPK, "]", "")
            End If
            ' A statement that already has a WHERE, ORDER BY or GROUP BY clause is wrapped as the
            ' derived table AXTEMPTABLE, so the new WHERE does not clash with it. For example,
            ' "SELECT * FROM Orders ORDER BY OrderID" becomes "SELECT * FROM (SELECT * FROM Orders
            ' ORDER BY OrderID) AXTEMPTABLE WHERE ([OrderID]=7)".
            If InStr(UCase(strSQL), " WHERE ") > 0 Or InStr(UCase(strSQL), " ORDER BY ") > 0 Or InStr(UCase(strSQL), " GROUP BY ") > 0 Then
                GetSqlPK = "SELECT * FROM (" & strSQL & ") AXTEMPTABLE WHERE " & strSQLPK
            Else
                ' With no such clause the condition is appended directly, so "SELECT * FROM
                ' Orders" becomes "SELECT * FROM Orders WHERE ([OrderID]=7)".
                GetSqlPK = strSQL & " WHERE " & strSQLPK
            End If
            Exit Function
' Only reached through On Error. The message names this function so it can be told apart from
' other entries in mstrError.
GetSQLPK_Error:
            mstrError.Append(Err.Description & " in GetSqlPK.<br>")
            Exit Function
        End Function
        ''' <summary>
        ''' True when DisplayNavBar, compared without regard to case, contains TOP or BOTH and
        ''' contains NONE nowhere. For example, "Top" and "both" give True, while "None,Top" gives
        ''' False.
        ''' </summary>
        Private Function IsTopNavigationVisible() As Boolean
            Return InStr(UCase(mvarDisplayNavBar), "NONE") = 0 And (InStr(UCase(mvarDisplayNavBar), "TOP") <> 0 Or InStr(UCase(mvarDisplayNavBar), "BOTH") <> 0)
        End Function
        ''' <summary>
        ''' The bottom counterpart: "Bottom" or "BOTH" gives True, and any value containing NONE
        ''' gives False. Both functions can be True at once, as for "Top,Bottom".
        ''' </summary>
        Private Function IsBottomNavigationVisible() As Boolean
            Return InStr(UCase(mvarDisplayNavBar), "NONE") = 0 And (InStr(UCase(mvarDisplayNavBar), "BOTTOM") <> 0 Or InStr(UCase(mvarDisplayNavBar), "BOTH") <> 0)
        End Function
    End Class

End Namespace
