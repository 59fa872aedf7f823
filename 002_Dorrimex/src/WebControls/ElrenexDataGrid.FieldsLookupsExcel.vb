Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Text
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports System.Security.Principal
Imports Dorrimex.WebControls.Design
Imports Dorrimex.Internal

Namespace WebControls
	Partial Public Class ElrenexDataGrid
		Inherits System.Web.UI.WebControls.WebControl
		Implements System.Web.UI.IPostBackDataHandler
		Implements System.Web.UI.IPostBackEventHandler

		''' <summary>
		''' Gives the configured column count of the edit field as text. It returns an empty string
		''' both when no EditFieldItem is registered for ColumnName and when its Columns value is
		''' -1, which is treated as unset.
		''' </summary>
		Private Function GetEditFieldColumns(ByVal ColumnName As String) As String
			Dim ref As EditFieldItem

			ref = EditFields.Item(ColumnName)
			If Not ref Is Nothing Then
				If ref.Columns <> -1 Then
					Return ref.Columns.ToString
				Else
					Return ""
				End If
			Else
				Return ""
			End If
		End Function

		''' <summary>
		''' Works like GetEditFieldColumns but for Rows. A value of -1 or a missing EditFieldItem
		''' yields an empty string instead of a number.
		''' </summary>
		Private Function GetEditFieldRows(ByVal ColumnName As String) As String
			Dim ref As EditFieldItem

			ref = EditFields.Item(ColumnName)
			If Not ref Is Nothing Then
				If ref.Rows <> -1 Then
					Return ref.Rows.ToString
				Else
					Return ""
				End If
			Else
				Return ""
			End If
		End Function

		''' <summary>
		''' Columns without an EditFieldItem do not wrap.
		''' </summary>
		Private Function GetEditFieldWrap(ByVal ColumnName As String) As Boolean
			Dim ref As EditFieldItem

			ref = EditFields.Item(ColumnName)
			If Not ref Is Nothing Then
				Return ref.Wrap
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Columns without an EditFieldItem are not read-only here, so this flag alone never locks
		''' an unconfigured column.
		''' </summary>
		Private Function GetEditFieldIsReadOnly(ByVal ColumnName As String) As Boolean
			Dim ref As EditFieldItem

			ref = EditFields.Item(ColumnName)
			If Not ref Is Nothing Then
				Return ref.IsReadOnly
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Uses TriState so the caller can tell an explicit setting from no setting. TriState.True
		''' or TriState.False comes from the item's Disabled flag. UseDefault means the column has
		''' no EditFieldItem at all.
		''' </summary>
		Private Function GetEditFieldDisabled(ByVal ColumnName As String) As TriState
			Dim ref As EditFieldItem

			ref = EditFields.Item(ColumnName)
			If Not ref Is Nothing Then
				If ref.Disabled Then
					Return TriState.True
				Else
					Return TriState.False
				End If
			Else
				Return TriState.UseDefault
			End If
		End Function

		''' <summary>
		''' Like GetEditFieldIsVisible, this defaults to True when the column has no EditFieldItem.
		''' Unconfigured columns are therefore treated as updateable, unlike the flags above that
		''' default to False.
		''' </summary>
		Private Function GetEditFieldIsUpdateable(ByVal ColumnName As String) As Boolean
			Dim ref As EditFieldItem

			ref = EditFields.Item(ColumnName)
			If Not ref Is Nothing Then
				Return ref.IsUpdateable
			Else
				Return True
			End If
		End Function

		Private Function GetEditFieldIsHardCoded(ByVal ColumnName As String) As Boolean
			Dim ref As EditFieldItem

			ref = EditFields.Item(ColumnName)
			If Not ref Is Nothing Then
				Return ref.IsHardCoded
			Else
				Return False
			End If
		End Function

		Private Function GetEditFieldRequired(ByVal ColumnName As String) As Boolean
			Dim ref As EditFieldItem

			ref = EditFields.Item(ColumnName)
			If Not ref Is Nothing Then
				Return ref.Required
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Unconfigured columns are visible by default.
		''' </summary>
		Private Function GetEditFieldIsVisible(ByVal ColumnName As String) As Boolean
			Dim ref As EditFieldItem

			ref = EditFields.Item(ColumnName)
			If Not ref Is Nothing Then
				Return ref.Visible
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Returns Nothing for columns without an EditFieldItem, so callers must check for Nothing
		''' before using the editor.
		''' </summary>
		Private Function GetEditFieldRichTextEditor(ByVal ColumnName As String) As HtmlEditor
			Dim ref As EditFieldItem

			ref = EditFields.Item(ColumnName)
			If Not ref Is Nothing Then
				Return ref.RichTextEditor
			Else
				Return Nothing
			End If
		End Function

		'-----------------------------------------------------------------------------------------------
		Public Sub SetEditField(ByVal EditField As EditFieldItem)
			' Registers the item in EditFields, the collection that every GetEditField* lookup
			' above searches by column name.
			EditFields.Add(EditField)
		End Sub

		'-----------------------------------------------------------------------------------------------
		'used in Edit Mode - to draw the <select> box for lookups
		' assume the LookupDataSet is already filled
		Private Function GetLookupSelectHtml(ByVal ColumnName As String, ByVal sFormFieldName As String, ByVal sROFormFieldName As String, ByVal sFieldValue As String, ByVal isReadonly As Boolean) As String
			' Returns nothing when InitLookupDataSet built no table for this column.
			' InitLookupDataSet names tables with the upper-cased column name, and this lookup by
			' ColumnName finds them because DataSet table lookup ignores case when only one table
			' matches.
			If IsNothing(Me.LookupDataSet.Tables(ColumnName)) Then Return String.Empty

			' From here on, any runtime error jumps to errH. There it is logged to mstrError and
			' an empty string is returned, so the cell simply renders no select.
			On Error GoTo errH

			Dim sbHTML As New StringBuilder(String.Empty, 1000)
			Dim ds As DataTable
			Dim dr As DataRow
			Dim code As String
			Dim desc As String
			Dim selected As String

			' A read-only field is rendered as a disabled select under sROFormFieldName. Browsers
			' do not post disabled controls, so its value is not submitted.
			If isReadonly Then
				sbHTML.Append("<select disabled id=""" & sROFormFieldName & """ name=""" & sROFormFieldName & """>" & vbCrLf)
			Else
				sbHTML.Append("<select id=""" & sFormFieldName & """ name=""" & sFormFieldName & """>" & vbCrLf)
			End If
			ds = Me.LookupDataSet.Tables(ColumnName)
			' Column 0 of each lookup row is the option value and column 1 its display text. This
			' matches the "SELECT code,description" order built in InitLookupDataSet.
			For Each dr In ds.Rows
				' DBNull becomes an empty string. The blank row that InitLookupDataSet may insert
				' at position 0 has only nulls, so it renders as an empty first option.
				If IsDBNull(dr.Item(0)) Then
					code = ""
				Else
					code = HttpUtility.HtmlEncode(CType(dr.Item(0), String))
				End If
				If IsDBNull(dr.Item(1)) Then
					desc = ""
				Else
					desc = HttpUtility.HtmlEncode(CType(dr.Item(1), String))
				End If

				' sFieldValue is compared with the HTML-encoded code, so both must be in the same
				' form to mark the option selected. For example, a code of A&B becomes A&amp;B
				' before the comparison.
				If code = sFieldValue Then
					selected = " selected"
				Else
					selected = ""
				End If

				' Option elements are left without closing tags, which HTML allows.
				sbHTML.Append("<option" & selected & " value=""" & code & """>" & desc & vbCrLf)
			Next
			sbHTML.Append("</select>" & vbCrLf)
			Return sbHTML.ToString()

' With debug display on, the message also names the form field. Either way the caller gets an
' empty string and the error text accumulates in mstrError.
errH:
			If Me.mbDisplayDebug Then
				mstrError.Append(Err.Description & ". lookup tablename=" & sFormFieldName & " (in GetLookupSelectHtml)<br>")
			Else
				mstrError.Append(Err.Description & "  (in GetLookupSelectHtml)<br>")
			End If
			Return ""

		End Function

		''' <summary>
		''' Builds the grid as a bare HTML table for Excel output. It follows one of three data
		''' paths: an externally supplied DataSource, a stored procedure command, or mvarSQL with an
		''' optional ORDER BY. Each path ends in MakeExcelOutput.
		''' </summary>
		Private Sub WriteExcelTable()
			On Error GoTo errH

			Dim dr As OleDbDataReader
			Dim cmd As OleDbCommand
			Dim SqlStatement As String
			Dim blnIsEOF As Boolean

			'multi-select processing added:
			GetSelfRequests()
			RenderOutput("<table>" & vbCrLf)
			' External data is not queried again. The existing DataSource is sorted through the
			' current view and written out.
			If Not Me.DataSource Is Nothing And mDataSourceExternal Then
				SortCurrentDataView()
				Me.MakeExcelOutput()
			Else
				' The stored procedure reader is converted into a DataTable capped at
				' mvarRecordsMaxLimit rows. That table becomes the DataSource before sorting and
				' output.
				If Me.mbIsStoredProcedure Then
					Me.DataSource = DbUtil.ConvertReaderToDataTable(mvarStoredProcCommand.ExecuteReader, mvarRecordsMaxLimit, blnIsEOF)
					SortCurrentDataView()
					Me.MakeExcelOutput()
				Else
					cmd = New OleDbCommand
					cmd.CommandType = CommandType.Text
					cmd.Connection = mvarAxConnection.Connection

					' When mvarOrderByDesc is set, the statement is rebuilt with DESC after the
					' whole field list. In SQL this applies only to the last field. For example,
					' "Name, Created" becomes ORDER BY Name, Created DESC.
					If mvarOrderByFields <> "" Then
						SqlStatement = mvarSQL & " ORDER BY " & mvarOrderByFields
						If mvarOrderByDesc Then
							SqlStatement = mvarSQL & " ORDER BY " & mvarOrderByFields & " DESC "
						End If
					Else
						SqlStatement = mvarSQL
					End If
					cmd.CommandText = SqlStatement

					' Any reader still open in mReader is closed first so the new reader can be
					' opened on the shared connection.
					If Not (mReader Is Nothing) AndAlso (Not mReader.IsClosed) Then
						mReader.Close()
					End If
					' SingleResult reads only the first result set of the statement.
					dr = cmd.ExecuteReader(CommandBehavior.SingleResult)
					Me.DataSource = DbUtil.ConvertReaderToDataTable(dr, mvarRecordsMaxLimit, blnIsEOF)
					' Unlike the other two paths, this one does not call SortCurrentDataView. Row
					' order comes from the SQL ORDER BY.
					Me.MakeExcelOutput()
					cmd.Dispose()
				End If
			End If

			RenderOutput("</table>")

			Exit Sub
' An error anywhere above skips the rest of the method, including the closing table tag. The
' message is appended to mstrError.
errH:
			mstrError.Append(Err.Description & " in WriteExcelTable<br>")
		End Sub

		''' <summary>
		''' Writes an optional header row, then one row per record in mCurrentDataView. GridColumns
		''' is used from index 1, and each grid column maps to view column index minus one. For
		''' example, grid column 3 reads view item 2.
		''' </summary>
		Private Sub MakeExcelOutput()
			Dim strClass As String
			Dim intRow As Integer
			Dim strColName As String
			Dim strCellTextValue As String

			' An inline style gives every cell a thin silver border in the exported sheet.
			RenderOutput("<style type=""text/css"">td,th {border:thin silver solid}</style>" & vbCrLf)
			If mvarDisplayHeader Then
				RenderOutput("<tr>" & vbCrLf)
				For intOuterCol As Integer = 1 To Me.GridColumns.Count - 1
					strColName = GridDisplayFieldName(intOuterCol)
					' Header text has &nbsp; entities stripped so they do not appear in the
					' exported cell.
					strColName = strColName.Replace("&nbsp;", "")
					If Me.GridColumns.Item(intOuterCol).Visible Then
						RenderOutput("<th " & GetGridColHeadAttributes(intOuterCol) & mvarTHTags & ">" & strColName & "</th>" & vbCrLf)
					End If
				Next
				RenderOutput("</tr>" & vbCrLf)
			End If

			intRow = 0
			' Output stops at whichever comes first, the end of the view or mvarRecordsMaxLimit.
			' With 500 rows and a limit of 200, rows 0 to 199 are written.
			Do While intRow < mCurrentDataView.Count And intRow < mvarRecordsMaxLimit
				' Rows are counted from 1 for striping. intRow 0 is row 1 and gets the odd tags,
				' intRow 1 gets the even tags, and so on.
				If (intRow + 1) Mod 2 = 1 Then
					strClass = mvarTDTags & " " & mvarTDOddTags
				Else
					strClass = mvarTDTags & " " & mvarTDEvenTags
				End If
				RenderOutput("<tr>" & vbCrLf)

				For intOuterCol As Integer = 1 To Me.GridColumns.Count - 1
					strColName = Me.GridColumns.Item(intOuterCol).ColumnName
					If Me.GridColumns.Item(intOuterCol).Visible Then
						' Right alignment is decided from the column's .NET type by
						' IsNumericDataType, so Boolean and other non-text types are right-aligned
						' too.
						If (IsNumericDataType(Me.GridColumns.Item(intOuterCol).DataType)) Then
							RenderOutput("<td " & strClass & " " & GetGridColAttributes(intOuterCol) & " align=""right"">")
						Else
							RenderOutput("<td " & strClass & " " & GetGridColAttributes(intOuterCol) & ">")
						End If

						' Free-cell formatting is applied only when the flag is set and the column
						' has a free cell. Otherwise the raw value's ToString is written, and
						' DBNull becomes an empty string.
						If mbApplyCellFormattingToExcel Then
							If Me.GridFreeCellExists(intOuterCol) Then
								strCellTextValue = GetFreeCellString(mCurrentDataView.Item(intRow).Row, intOuterCol)
							Else
								strCellTextValue = mCurrentDataView.Item(intRow).Item(intOuterCol - 1).ToString
							End If
						Else
							strCellTextValue = mCurrentDataView.Item(intRow).Item(intOuterCol - 1).ToString
						End If
						RenderOutput(strCellTextValue)
						RenderOutput("</td>" & vbCrLf)
					End If
				Next
				RenderOutput("</tr>" & vbCrLf)
				intRow += 1
			Loop

		End Sub

		''' <summary>
		''' Renders the rows of a GetSchemaTable result as a plain HTML table for inspection. Each
		''' schema value is converted to a string implicitly before it is written.
		''' </summary>
		Private Sub RenderDBSchema(ByVal dt As DataTable, ByVal reader As System.Data.IDataReader)
			Dim dr As DataRow
			Dim s As String
			RenderOutputLine("<table border=0 bgcolor=gray cellspacing=1 width=""100%"">")
			RenderOutputLine("<tr>")
			RenderOutputLine("<td bgcolor=#c0c0c0>ColumnOrdinal</td>")
			RenderOutputLine("<td bgcolor=#c0c0c0>ColumnName</td>")
			RenderOutputLine("<td bgcolor=#c0c0c0>ColumnSize</td>")
			RenderOutputLine("<td bgcolor=#c0c0c0>NumericPrecision</td>")
			RenderOutputLine("<td bgcolor=#c0c0c0>ProviderType</td>")
			RenderOutputLine("<td bgcolor=#c0c0c0>ProviderDataTypeName</td>")
			RenderOutputLine("<td bgcolor=#c0c0c0>IsLong</td>")
			RenderOutputLine("<td bgcolor=#c0c0c0>AllowDBNull</td>")
			RenderOutputLine("<td bgcolor=#c0c0c0>IsReadOnly</td>")
			RenderOutputLine("</tr>")
			For Each dr In dt.Rows
				RenderOutputLine("<tr>")
				s = dr("ColumnOrdinal")
				RenderOutputLine("<td bgcolor=white>" & s & "</td>")
				s = dr("ColumnName")
				RenderOutputLine("<td bgcolor=white>" & s & "</td>")
				s = dr("ColumnSize")
				RenderOutputLine("<td bgcolor=white>" & s & "</td>")
				s = dr("NumericPrecision")
				RenderOutputLine("<td bgcolor=white>" & s & "</td>")
				s = dr("ProviderType")
				RenderOutputLine("<td bgcolor=white>" & s & "</td>")
				' The provider type name comes from the reader by ordinal, not from the schema
				' table, so the reader must still be usable here.
				s = reader.GetDataTypeName(dr("ColumnOrdinal"))
				RenderOutputLine("<td bgcolor=white>" & s & "</td>")
				s = dr("IsLong")
				RenderOutputLine("<td bgcolor=white>" & s & "</td>")
				' For ACCESS, nullability is read from the DataColumn in DBSchemaTable rather than
				' from the schema row.
				If Me.AxConnection.DatabaseEngine = "ACCESS" Then
					If Me.DBSchemaTable.Columns.Item(dr("ColumnName")).AllowDBNull Then
						s = "True"
					Else
						s = "False"
					End If
				Else
					s = dr("AllowDBNull")
				End If
				RenderOutputLine("<td bgcolor=white>" & s & "</td>")
				' For ACCESS, read-only also comes from DBSchemaTable. For ORACLE, the column
				' shows whether the field is part of the primary key.
				If Me.AxConnection.DatabaseEngine = "ACCESS" Then
					If Me.DBSchemaTable.Columns.Item(dr("ColumnName")).ReadOnly Then
						s = "True"
					Else
						s = "False"
					End If
				ElseIf Me.AxConnection.DatabaseEngine = "ORACLE" Then
					s = IsPKField(dr("ColumnName"))
				Else
					s = dr("IsReadOnly")
				End If
				RenderOutputLine("<td bgcolor=white>" & s & "</td>")
				RenderOutputLine("</tr>")
			Next
			RenderOutputLine("</table>")
		End Sub

		''' <summary>
		''' Only String, Char and DateTime count as non-numeric, and every other type returns True.
		''' For example, Boolean returns True. Passing Nothing fails on t.Name.
		''' </summary>
		Private Function IsNumericDataType(ByVal t As Type) As Boolean
			If t.Name = "String" Then
				' include alphanumeric
				Return False
			ElseIf t.Name = "Char" Then
				' fixed-length alpanumeric
				Return False
			ElseIf t.Name = "DateTime" Then
				Return False
			Else
				Return True
			End If
		End Function

		'   |System.Byte || 0 || 255 || Uint8 || DBTYPE_UI1
		Private Function IsNumericOleDBType(ByVal datatype As String) As Boolean
			' Splitting on ", " yields exact type names, and Array.IndexOf is an exact,
			' case-sensitive match. So "DBTYPE_I4" returns True but "dbtype_i4" returns False.
			If Array.IndexOf(Split("DBTYPE_I2, DBTYPE_I4, DBTYPE_I8, DBTYPE_R4, DBTYPE_R8, DBTYPE_CY, DBTYPE_BOOL, VARIANT_BOOL, DBTYPE_DECIMAL, DBTYPE_UI1, DBTYPE_I1, DBTYPE_UI2, DBTYPE_UI4, DBTYPE_UI8, DBTYPE_NUMERIC, DBTYPE_VARNUMERIC", ", "), datatype) >= 0 Then
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Enum overload of the same check; Boolean counts as numeric here as in the string form.
		''' </summary>
		Private Function IsNumericOleDBType(ByVal datatype As OleDbType) As Boolean
			Select Case datatype
				Case OleDbType.BigInt
					Return True '64 bit signed integer
				Case OleDbType.Boolean
					Return True 'boolean
				Case OleDbType.Currency
					Return True 'decimal 64-bit signed number
				Case OleDbType.Decimal
					Return True 'decimal 128-bit signed number
				Case OleDbType.Double
					Return True 'double precision signed floating point
				Case OleDbType.Integer
					Return True 'signed 32-bit integer
				Case OleDbType.Numeric
					Return True 'decimal
				Case OleDbType.Single
					Return True 'single precision signed floating point
				Case OleDbType.SmallInt
					Return True '16 bit signed integer
				Case OleDbType.TinyInt
					Return True '8 bit signed integer
				Case OleDbType.UnsignedBigInt
					Return True '64 bit unsigned integer
				Case OleDbType.UnsignedInt
					Return True '32 bit unsigned integer
				Case OleDbType.UnsignedSmallInt
					Return True '16 bit unsigned integer
				Case OleDbType.UnsignedTinyInt
					Return True '8 bit unsigned integer
				Case OleDbType.VarNumeric
					Return True 'numeric precision for ODBC Value Types
				Case Else
					Return False
			End Select
		End Function

		'   |System.String || || 2^31 || Wstring || DBTYPE_WSTR , DBTYPE_WLONGVARCHAR
		Private Function IsMemoFieldOleDBType(ByVal datatype As String) As Boolean
			' InStr finds datatype anywhere in the list text, so a fragment such as "LONGVARCHAR"
			' also matches. DBTYPE_WSTR is not in the list and returns False.
			If InStr("DBTYPE_WLONGVARCHAR, DBTYPE_LONGVARCHAR", datatype) > 0 Then
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Only the two long-text types count as memo fields.
		''' </summary>
		Private Function IsMemoFieldOleDBType(ByVal datatype As OleDbType) As Boolean
			Select Case datatype
				Case OleDbType.LongVarChar
					Return True
				Case OleDbType.LongVarWChar
					Return True
				Case Else
					Return False
			End Select
		End Function

		Private Function IsBlobFieldOleDBType(ByVal datatype As String) As Boolean
			' Uses substring matching like IsMemoFieldOleDBType. Long text types count as blobs
			' here as well as binary ones, and the string form lists VARBINARY.
			If InStr("DBTYPE_LONGVARBINARY, DBTYPE_VARBINARY, DBTYPE_WLONGVARCHAR, DBTYPE_LONGVARCHAR", datatype) > 0 Then
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' The enum form treats Binary, not VarBinary, as a blob, alongside the long binary and
		''' long text types.
		''' </summary>
		Private Function IsBlobFieldOleDBType(ByVal datatype As OleDbType) As Boolean
			Select Case datatype
				Case OleDbType.LongVarBinary
					Return True
				Case OleDbType.Binary
					Return True
				Case OleDbType.LongVarChar
					Return True
				Case OleDbType.LongVarWChar
					Return True
				Case Else
					Return False
			End Select
		End Function

		Private Function IsBinaryFieldOleDBType(ByVal datatype As String) As Boolean
			' The string form includes DBTYPE_VARBINARY, while the enum overload below covers only
			' LongVarBinary and Binary.
			If InStr("DBTYPE_BINARY, DBTYPE_LONGVARBINARY, DBTYPE_VARBINARY", datatype) > 0 Then
				Return True
			Else
				Return False
			End If
		End Function

		Private Function IsBinaryFieldOleDBType(ByVal datatype As OleDbType) As Boolean
			Select Case datatype
				Case OleDbType.LongVarBinary
					Return True
				Case OleDbType.Binary
					Return True
				Case Else
					Return False
			End Select
		End Function

		Private Function IsDateOleDBType(ByVal datatype As String) As Boolean
			' Substring match over the three OLE DB date and time type names.
			If InStr("DBTYPE_DATE, DBTYPE_DBDATE, DBTYPE_DBTIMESTAMP", datatype) > 0 Then
				Return True
			Else
				Return False
			End If
		End Function

		Private Function IsDateOleDBType(ByVal datatype As OleDbType) As Boolean
			Select Case datatype
				'   |System.DateTime || || || Date || DBTYPE_DBDATE
				'   |System.DateTime || || || Timestamp || DBTYPE_DATE
				'   |System.DateTime || || || TimestampStruct || DBTYPE_DBTIMESTAMP 
				Case OleDbType.DBDate, OleDbType.Date, OleDbType.DBTimeStamp
					Return True
				Case Else
					Return False
			End Select
		End Function


		''' <summary>
		''' Matches ColumnName without regard to case, and the first matching schema row wins. If no
		''' row matches, the loop ends without a Return and the function yields Nothing.
		''' </summary>
		Private Function GetDbSchemaRow(ByVal dtSchema As DataTable, ByVal ColumnName As String) As DataRow
			Dim myDataRow As DataRow
			For Each myDataRow In dtSchema.Rows
				If UCase(myDataRow("ColumnName")) = UCase(ColumnName) Then
					Return myDataRow
				End If
			Next
		End Function

		Private Function GetDbSchemaProviderType(ByVal dtSchema As DataTable, ByVal ColumnName As String) As System.Data.OleDb.OleDbType
			Dim myDataRow As DataRow
			myDataRow = GetDbSchemaRow(dtSchema, ColumnName)
			' The provider type stored in the schema row is converted to the OleDbType enum on
			' return.
			Return myDataRow("ProviderType")
		End Function

		Private Function GetDbSchemaColumnSize(ByVal dtSchema As DataTable, ByVal ColumnName As String) As Integer
			Dim myDataRow As DataRow
			myDataRow = GetDbSchemaRow(dtSchema, ColumnName)
			' Guid columns always report a size of 37 instead of the schema ColumnSize.
			If GetDbSchemaProviderType(dtSchema, ColumnName) = OleDbType.Guid Then
				Return 37
			Else
				Return myDataRow("ColumnSize")
			End If
		End Function

		Private Function GetDbSchemaNumericPrecision(ByVal dtSchema As DataTable, ByVal ColumnName As String) As Integer
			Dim myDataRow As DataRow
			myDataRow = GetDbSchemaRow(dtSchema, ColumnName)
			Return myDataRow("NumericPrecision")
		End Function

		Private Function GetDbSchemaAllowDBNull(ByVal dtSchema As DataTable, ByVal ColumnName As String) As Boolean
			Dim myDataRow As DataRow
			' For ACCESS, dtSchema is ignored and nullability comes from DBSchemaTable.
			If Me.AxConnection.DatabaseEngine = "ACCESS" Then
				Return Me.DBSchemaTable.Columns.Item(ColumnName).AllowDBNull
			Else
				myDataRow = GetDbSchemaRow(dtSchema, ColumnName)
				Return myDataRow("AllowDBNull")
			End If
		End Function

		Private Function GetDbSchemaIsReadOnly(ByVal dtSchema As DataTable, ByVal ColumnName As String) As Boolean
			Dim myDataRow As DataRow
			' For ACCESS, read-only comes from DBSchemaTable. For ORACLE, a column is read-only
			' only when it is a primary key field and EditNewPKStatement is not blank. For
			' example, a key column with a blank statement stays editable.
			If Me.AxConnection.DatabaseEngine = "ACCESS" Then
				Return Me.DBSchemaTable.Columns.Item(ColumnName).ReadOnly
			ElseIf Me.AxConnection.DatabaseEngine = "ORACLE" Then
				'for Oracle - the state of the ReadOnly depends on the value of the PK of the record we're editing:
				Return (IsPKField(ColumnName) AndAlso Trim(Me.EditNewPKStatement).Length > 0)
			Else
				myDataRow = GetDbSchemaRow(dtSchema, ColumnName)
				Return myDataRow("IsReadOnly")
			End If
		End Function

		''' <summary>
		''' Reads only the schema of strSql. For each result column with a lookup definition, it
		''' loads a code/description table into LookupDataSet under the upper-cased column name.
		''' GetLookupSelectHtml later reads these tables. The method needs marrEditLookup to have an
		''' upper bound above zero.
		''' </summary>
		Private Sub InitLookupDataSet(ByVal strSql As String)
			If IsNothing(marrEditLookup) Then Exit Sub

			If UBound(marrEditLookup) > 0 Then
				Dim oItemsCmd As New OleDbCommand
				oItemsCmd.CommandType = CommandType.Text
				oItemsCmd.Connection = mvarAxConnection.Connection
				oItemsCmd.CommandText = strSql
				' SchemaOnly returns column metadata without rows. The reader is closed right away
				' so the connection is free for the lookup fills below.
				Dim dr As OleDbDataReader = oItemsCmd.ExecuteReader(CommandBehavior.SchemaOnly)
				Dim dtSchema As DataTable = dr.GetSchemaTable
				dr.Close()
				dr = Nothing
				oItemsCmd.Dispose()

				'using DB schema for each result column, check if it is a lookup column: 
				Dim ColumnName As String
				Dim LookupInfo As String
				Dim arrLookupInfo() As String
				For Each myDataRow As DataRow In dtSchema.Rows
					ColumnName = myDataRow("ColumnName")
					LookupInfo = Me.EditLookupAsString(ColumnName)
					If LookupInfo <> "" Then
						Dim da As New OleDbDataAdapter
						Dim cmd As New OleDbCommand
						' The definition is split on commas. Element 1 is the table, 2 the code
						' column, 3 the description column, 4 an optional ORDER BY, and 5 is "1"
						' to add a blank first row. So "x,Countries,Code,Name,Name,1" gives SELECT
						' Code,Name FROM Countries ORDER BY Name.
						arrLookupInfo = Split(LookupInfo, ",")

						Dim qry As String = "SELECT " & arrLookupInfo(2) & "," & arrLookupInfo(3) & " FROM " & arrLookupInfo(1)
						If arrLookupInfo(4) <> "" Then
							qry = qry & " ORDER BY " & arrLookupInfo(4)
						End If
						cmd.CommandType = CommandType.Text
						cmd.Connection = mvarAxConnection.Connection
						cmd.CommandText = qry

						da.SelectCommand = cmd
						' The table is named with UCase(ColumnName). Later lookups by the plain
						' column name still find it because table names are matched without regard
						' to case.
						da.Fill(Me.LookupDataSet, UCase(ColumnName))
						da.Dispose()
						cmd.Dispose()

						' The new row's fields are all DBNull, so it renders as an empty option
						' ahead of the fetched rows.
						If arrLookupInfo(5) = "1" Then 'add empty row option
							Dim newR As DataRow = Me.LookupDataSet.Tables(ColumnName).NewRow
							Me.LookupDataSet.Tables(ColumnName).Rows.InsertAt(newR, 0)
						End If
					End If
				Next
			End If

		End Sub

		'-----------------------------------------------------------------------------------------------
		Private Sub DrawRecordsPerPageSelect()
			' Renders the records-per-page drop-down. Choosing a value posts the form through
			' __axpsubmit.
			Dim strOpt() As String
			Dim i As Integer

			RenderOutput(mvarLangStrings(L_RECPERPAGE) & "&nbsp;:&nbsp;")

			' The select name embeds mvarTag, so several grids on one page post separate values.
			RenderOutput("<select onchange=""__axpsubmit(this)"" class=""AXDBTableRecPerPage"" name=""Dorrimex" & mvarTag & "maxrecords"">" & vbCrLf)

			' A blank option list is replaced by the default list, and the default is stored back
			' into the field.
			If Trim(mstrRecordsPerPageOptions) = "" Then mstrRecordsPerPageOptions = "5,10,20,30,40,50,100,200"
			strOpt = Split(mstrRecordsPerPageOptions, ",")

			For i = 0 To UBound(strOpt)
				' Each option is parsed with CInt, so a non-numeric entry throws. If
				' mvarRecordsPerPage is not in the list, no option is marked selected and the
				' browser shows the first one; for example, 25 with the default list shows 5.
				If mvarRecordsPerPage = CInt(strOpt(i)) Then
					RenderOutput("<option selected value=""" & strOpt(i) & """>" & strOpt(i))
				Else
					RenderOutput("<option value=""" & strOpt(i) & """>" & strOpt(i))
				End If
			Next
			RenderOutput("</select>" & vbCrLf)
		End Sub
	End Class
End Namespace
