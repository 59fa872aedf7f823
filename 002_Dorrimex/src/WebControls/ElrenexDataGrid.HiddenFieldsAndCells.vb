Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Web.UI
Imports System.Drawing
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Reflection
Imports System.Data
Imports System.Security.Permissions
Imports System.Xml
Imports Dorrimex.Internal

Namespace WebControls
Partial Public Class ElrenexDataGrid
  Inherits System.Web.UI.WebControls.WebControl


#Region " Private Methods "
  'If this is a form, some nav button was presed or we have an insert or copy insert form
  'then save the current record number for webpage Row property.
  'Also save the pagenumber for FORMS.
  Private Function GetStdHiddenFields() As String
    Dim strHidden As String

    'Remember current record position
    strHidden = "<input type=""hidden"" name=""Dorrimex" & mvarTag & "CurrRecord"" value=""" & CurrRecord & """>" & vbCrLf

    'Display the number of records
    If mvarCountRecords Then
      strHidden = strHidden & "<input type=""hidden"" name=""Dorrimex" & mvarTag & "CountRecords"" value=""on"">" & vbCrLf
    End If

    'Display maximun number of records per page
    If mDisplayAsForm Then
      If Not InStr(UCase(mvarDisplayType), "FORM") = 0 And mvarRecordsPerPage > 1 Then
        'If grid>1 mvarRecordsPerPage, or the grid becomes awkward.
        if not mbDisplayRecordsPerPageSelect then strHidden = strHidden & "<input type=""hidden"" name=""Dorrimex" & mvarTag & "maxrecords"" value=""" & mvarRecordsPerPage & """>" & vbCrLf
      Else
        strHidden = strHidden & "<input type=""hidden"" name=""Dorrimex" & mvarTag & "maxrecords"" value=""" & mvarRecordsPerPage & """>" & vbCrLf
      End If
    Else
      If not mbDisplayRecordsPerPageSelect then strHidden = strHidden & "<input type=""hidden"" name=""Dorrimex" & mvarTag & "maxrecords"" value=""" & mvarRecordsPerPage & """>" & vbCrLf
    End If

    strHidden = strHidden & "<input type=""hidden"" name=""Dorrimex" & mvarTag & "FormDisplay"" value=""" & HttpUtility.HtmlEncode(mVarFormDisplay) & """>" & vbCrLf

    'Send OrderByFields value
    strHidden = strHidden & "<input type=""hidden"" name=""Dorrimex" & mvarTag & "OrderByFields"" value=""" & HttpUtility.HtmlEncode(mvarOrderByFields) & """>" & vbCrLf

    'Send OrderByDesc value
    strHidden = strHidden & "<input type=""hidden"" name=""Dorrimex" & mvarTag & "OrderByDesc"" value=""" & mvarOrderByDesc & """>" & vbCrLf

    'Reset Bookmark
    strHidden = strHidden & "<input type=""hidden"" name=""Dorrimex" & mvarTag & "Bookmark"" value="""">" & vbCrLf

    'Reset the PK variable
    strHidden = strHidden & "<input type=""hidden"" name=""Dorrimex" & mvarTag & "PK"" value=""" & HttpUtility.HtmlEncode(CurrPKValues) & """>" & vbCrLf

    'Reset the FormAddG variable
    strHidden = strHidden & "<input type=""hidden"" name=""Dorrimex" & mvarTag & "FormAddG"" value="""">" & vbCrLf

    Return strHidden
  End Function

  ''' See if user is stayin on the current record or if this is a new record (add, copy) then don't use the primary keys in callback
  ''' because we will be getting a new row.
  ''' Requires variables mbFormAdd, mbFormCopy, mbDelete to be initialized to final values.
  Private Function StayOnCurrentRecord() As Boolean
    Return (Not ((Not mSC.Request("Dorrimex" & mvarTag & "NEXT.x") = "") Or _
            (Not mSC.Request("Dorrimex" & mvarTag & "PREV.x") = "") Or _
            (Not mSC.Request("Dorrimex" & mvarTag & "FIRST.x") = "") Or _
            (Not mSC.Request("Dorrimex" & mvarTag & "LAST.x") = "")) And _
            Not (mbFormAdd Or mbDelete Or mbFormCopy))
  End Function

#Region " Form Pk values "
  ''' <summary>
  ''' Form variable of the primary keys that uniquely define a record.
  ''' </summary>
  ''' <remarks><para><b>CurrPKValues</b> is only set internally to mvarCurrPKValuesRequest variable which read the PK variable from the FORM element.</para>
  ''' </remarks>
  Private Property CurrPKValues() As String
    Get
      If StayOnCurrentRecord() Then
        'Only used with Web Forms Client option
        If Not mNewAutonumberPK = invalidNewAutonumberPK Then
          Return mNewAutonumberPK.ToString() 'return the new autonumber PK
        Else
          Return mvarCurrPKValuesRequest
        End If
      Else
        Return ""
      End If
    End Get
    Set(ByVal Value As String)
      mvarCurrPKValuesRequest = Value
    End Set
  End Property
#End Region

#Region " GetPKUrlString "
  ''' <summary>
  ''' Generates the GET paramters to be placed in the url,
  ''' which are used to pinpoint a single record for Edit/View.
  ''' </summary>
  ''' <param name="Row"></param>
  ''' <returns>String</returns>
  ''' <remarks>Variable <c>mstrEditPrimaryKeys</c> will be empty
  ''' when there is no EditPK setting, or if the column has an
  ''' EditPK specified so that no other columns will have a PK link.
  ''' <seealso cref="mstrEditPrimaryKeys"></seealso>
  ''' </remarks>
  Private Function GetPKUrlString(ByVal Row As DataRow) As String
    On Error GoTo ErrorTrap
    Dim arrPK()As String
    Dim i As Integer
    Dim strPK As String = ""
    Dim strDefault As String = strPK

    If Not mstrEditPrimaryKeys = "" Then
      'Display specified primary keys.
      arrPK = Split(mstrEditPrimaryKeys, ",")
      For i = 0 To UBound(arrPK)
        arrPK(i) = Trim(arrPK(i))
        strPK &= mSC.Server.UrlEncode(Row.Item(arrPK(i)).ToString).Replace("'", "\'") & mstrEditPKValDelimiter
      Next
      'Remove last pk var delimiter.
      Return Left(strPK, Len(strPK) - mstrEditPKValDelimiterLen)
    Else
      Return strDefault
    End If
ErrorTrap:
    mstrError.Append("GetPKUrlString:" & Err.Description & "Possibly missing column in the primary dataset, when trying to construct a Primary Key URL link<br>")
    Return strDefault
  End Function
#End Region

#Region " GetFreeCell "
  ''' <summary>
  ''' Determines if given column should display FreeCell text.
  ''' </summary>
  ''' <param name="Column">Zero-based column to check.</param>
  ''' <returns>Boolean</returns>
  ''' <remarks>This property should only be used for checking Free-form cells 
  '''  and not if the column exists.
  ''' <para>Checks the variable <c>mvarGridFreeFormatCellIdx</c> for
  ''' a value which matches the free cell columns to use.
  ''' </para></remarks>
  Private Function GridFreeCellExists(ByVal Column As Integer) As Boolean
    On Error Resume Next

    If GridColumns.Count = 0 Then
      Dim bResult As Boolean = False
      If Not Trim(mvarGridFreeFormatCellIdx) = "" Then
        If axUtil.ItemInStringList(mvarGridFreeFormatCellIdx, CStr(Column)) > 0 Then
          bResult = True
        End If
      End If
      Return bResult
    Else
      Return GridColumns(Column).FreeFormatCell <> String.Empty
    End If
  End Function
  ''' <summary>
  ''' Builds up a cell's output string data from the FreeFormatCell setting
  ''' which has free-form text specifying which field values to merge
  ''' into the original cell string.
  ''' </summary>
  ''' <param name="row">The Datarow containing the current record.</param>
  ''' <param name="Column">The Zero-based column from which to get the FreeFormatCell setting value.</param>
  ''' <returns>Returns a string of replaced free-form text and where field placeholders are substituted with actual values.</returns>
  ''' <remarks>This is typically used for url links.
  ''' </remarks>
  Private Function GetFreeCellString(ByVal row As DataRow, ByVal Column As Integer) As String
    Dim arrFreeCell() As String
    Dim strOutput As String = ""
    Dim nIdx As Integer 'Index search of array.
    Dim nArrIdx As Integer

    If GridColumns.Count = 0 Then
      nArrIdx = axUtil.ItemInStringList(mvarGridFreeFormatCellIdx, CStr(Column)) * 2 - 1
      arrFreeCell = Split(marrGridFreeCell(nArrIdx), mstrDataFieldDelimiter)
    Else
      arrFreeCell = Split(GridColumns.Item(Column).FreeFormatCell, mstrDataFieldDelimiter)
    End If

    Try
      For nIdx = 0 To UBound(arrFreeCell)
        If nIdx Mod 2 Then
          strOutput &= row(arrFreeCell(nIdx))
        Else
          strOutput &= arrFreeCell(nIdx)
        End If
      Next
    Catch ex As Exception
      mstrError.Append(ex.Message & " in GetFreeCellString. column=" & Column & "<br>")
    End Try
    Return strOutput
  End Function
  Private Function GetFormViewFreeCellString(ByVal row As DataRow, _
                                             ByVal Column As Integer) As String
    Dim nIdx As Integer 'Index search of array.
    Dim strOutput As String = ""

    'A little different from above(GetFreeCellString()), but no need for second freefootcell...
    If FormViewColumns(Column).FreeFormatCell <> String.Empty Then
      Dim arrFormViewFreeCell() As String = Split(FormViewColumns.Item(Column).FreeFormatCell, mstrDataFieldDelimiter)
      Try
        For nIdx = 0 To UBound(arrFormViewFreeCell)
          If nIdx Mod 2 Then
            strOutput &= row(arrFormViewFreeCell(nIdx))
          Else
            strOutput &= arrFormViewFreeCell(nIdx)
          End If
        Next
      Catch ex As Exception
        mstrError.Append(ex.Message & " in GetFormViewFreeCellString. column=" & Column & "<br>")
      End Try
    End If

    Return strOutput
  End Function
  ''' <summary>
  ''' Builds up a cell's output string data from the FreeFormatCell setting
  ''' which has free-form text specifying which field values to merge
  ''' into the original cell string.
  ''' </summary>
  ''' <returns>Returns a string of replaced free-form text and where field placeholders are substituted with actual values.</returns>
  Private Function GetFreeCellStringRaw(ByVal Column As Integer) As String
    Dim nArrIdx As Integer
    If GridColumns.Count = 0 Then
      Try
        nArrIdx = axUtil.ItemInStringList(mvarGridFreeFormatCellIdx, CStr(Column)) * 2 - 1
        Return marrGridFreeCell(nArrIdx)
      Catch ex As Exception
        mstrError.Append(ex.Message & " in GetFreeCellStringRaw. column=" & Column & ", nArrIdx=" & nArrIdx & "<br>")
      End Try
    Else
      Return GridColumns.Item(Column).FreeFormatCell
    End If
  End Function
#End Region

#Region " GridColAttributesExists, GetGridColAttributes "
  ''' <summary>
  ''' Determines if given column has a cell attribute setting.
  ''' </summary>
  ''' <param name="Column">The Zero-based column for which the setting value will be retrieved.</param>
  ''' <returns>Returns true if a value exists.</returns>
  ''' <remarks>Checks the global variable <c>mvarGridColAttributesIdx</c> tied to the GridColAttributes setting and 
  ''' the variable <c>marrGridColAttributes()</c> tied to the GridColAttributes setting. 
  ''' The array <c>marrGridColAttributes</c> stores arbitrary free-form text meant to be placed
  ''' in the tag of each &lt;td&gt; cell.</remarks>
  Private Function GridColAttributesExists(ByVal Column As Integer) As Boolean
    If GridColumns.Count = 0 Then
      Dim bResult As Boolean = False
      If Not Trim(mvarGridColAttributesIdx) = "" Then
        If axUtil.ItemInStringList(mvarGridColAttributesIdx, CStr(Column)) > 0 Then
          bResult = True
        End If
      End If
      Return bResult
    Else
      Return GridColumns(Column).CellHtmlAttributes <> String.Empty
    End If
  End Function
  ''' <summary>
  ''' Retrieves the setting for a column's cell attribute.
  ''' </summary>
  ''' <param name="Column">The Zero-based column for which the setting value will be retrieved.</param>
  ''' <returns>Returns an empty string if no setting was found.</returns>
  Private Function GetGridColAttributes(ByVal Column As Integer) As String
    If GridColumns.Count = 0 Then
      If GridColAttributesExists(Column) Then
        Dim nArrIdx As Integer = axUtil.ItemInStringList(mvarGridColAttributesIdx, CStr(Column)) * 2 - 1
        Return marrGridColAttributes(nArrIdx)
      Else
        Return ""
      End If
    Else
      Return GridColumns(Column).CellHtmlAttributes
    End If
  End Function
#End Region

#Region " GridColHeadAttributesExists, GetGridColHeadAttributes "
  ''' <summary>
  ''' Determines if given column has a cell header attribute setting.
  ''' </summary>
  ''' <param name="Column"></param>
  ''' <returns>Returns true if a value exists.</returns>
  ''' <remarks>Checks the global variable <c>mvarGridColHeadAttributesIdx</c> tied to the GridColHeadAttributes setting and 
  ''' the variable <c>GridColHeadAttributes()</c> tied to the GridColHeadAttributes setting.</remarks>
  Private Function GridColHeadAttributesExists(ByVal Column As Integer) As Boolean
    If GridColumns.Count = 0 Then
      Dim bResult As Boolean = False
      If Not Trim(mvarGridColHeadAttributesIdx) = "" Then
        If axUtil.ItemInStringList(mvarGridColHeadAttributesIdx, CStr(Column)) > 0 Then
          bResult = True
        End If
      End If
      Return bResult
    Else
      Return GridColumns(Column).GridHeadHtmlAttributes <> String.Empty
    End If
  End Function
  ''' <summary>
  ''' Retrieves the setting for a column's cell header attribute.
  ''' </summary>
  ''' <param name="Column">The Zero-based column for which the setting value will be retrieved.</param>
  ''' <returns>Returns an empty string if no setting was found or if column is zero.</returns>
  ''' <remarks>Does not throw errors and returns an empty String if no setting value was found.</remarks>
  Private Function GetGridColHeadAttributes(ByVal Column As Integer) As String
    If GridColumns.Count = 0 Then
      If GridColHeadAttributesExists(Column) Then
        Dim nArrIdx As Integer = axUtil.ItemInStringList(mvarGridColHeadAttributesIdx, CStr(Column)) * 2 - 1
        Return marrGridColHeadAttributes(nArrIdx)
      Else
        Return ""
      End If
    Else
      If Column = 0 Then Return String.Empty
      Return GridColumns(Column).GridHeadHtmlAttributes
    End If
  End Function
#End Region

#Region " GridFormatCellExists "
  ''' <summary>
  ''' Determines if given column has a format cell setting.
  ''' </summary>
  ''' <param name="Column">Zero-based column to check.</param>
  ''' <returns>Boolean</returns>
  ''' <remarks>This property should only be used for checking Standard Database
  ''' cells and not the User-tag cells or if the column exists.
  ''' <para>Checks the global variable <c>mvarGridFormatCellIdx</c> for
  ''' a value which matches the format cell columns to use.</para>
  ''' </remarks>
  Private Function GridFormatCellExists(ByVal Column As Integer) As Boolean
    If GridColumns.Count = 0 Then
      Dim bResult As Boolean = False
      If Not Trim(mvarGridFormatCellIdx) = "" Then
        If axUtil.ItemInStringList(mvarGridFormatCellIdx, CStr(Column)) > 0 Then
          bResult = True
        End If
      End If
      Return bResult
    Else
      Return GridColumns(Column).FormatCellFunction <> String.Empty
    End If
  End Function
#End Region

  Private Sub DisplayPagedNavButtons()
  End Sub

  ''' <summary>
  ''' Takes the free-form HTML text with &lt;##fieldname##&gt;
  ''' place holders and substitutes the &lt;##fieldname##&gt; with
  ''' actual field names.
  ''' </summary>
  ''' <param name="InputString">HTML text to parse. Null input will return a null string.</param>
  ''' <returns>Returns a string of replaced free-form text and where field placeholders are substituted with actual values.</returns>
  ''' <remarks>
  ''' <para>If the database field to replace does not actually exist, 
  ''' an error will be generated with bad input.</para></remarks>
  Private Function ReplaceFieldValuesFromTag(ByVal InputString As String, _
                                   ByVal row As DataRow) As String
    Dim arrFreeCell() As String = Split(InputString, "##")
    Dim nIdx As Integer
    Dim strOutput As String = ""
    For nIdx = 0 To UBound(arrFreeCell)
      If nIdx Mod 2 Then
        Try
          strOutput &= row(Trim(arrFreeCell(nIdx)))
        Catch ex As Exception
          mstrError.Append(ex.Message & " in ReplaceFieldValuesFromTag" & "<br>")
        End Try
      Else
        strOutput &= arrFreeCell(nIdx)
      End If
    Next
    Return strOutput
  End Function
#End Region

#Region " GetFormatCellString "
  ''' <summary>
  ''' Executes one of two types of textual replacement functions on a cell.
  ''' <version>1.</version>
  ''' <remarks>Second parameter in V1. function invokes either
  ''' <term>Substr($1,l), Format($1,<c>fmt</c>)</term>
  ''' The first function when specifying Length(l) will truncate the
  ''' data value to that length and show a tooltip of the whole string value
  ''' when the mouse hovers over it.
  ''' The Format(fmt) function will native CLR/CTS string formatting function
  ''' to the value retrieved in the cell.
  ''' </remarks>
  ''' </summary>
  ''' <param name="reader">Reader at current row.</param>
  ''' <param name="Index">Zero-based index of current cell.</param>
  ''' <returns>String of formatted cell value.</returns>
  Private Function GetFormatCellString(ByVal reader As IDataReader, _
                              ByRef Index As Integer) As String
    'remember to efficiently compute string only once at a time.
    Dim strOutput As String = GetStdDbFieldStringRaw(reader, Index)
    Dim strFormatter As String = GridColumns(Index).FormatCellFunction
    Return GetFormatCellString(strOutput, strFormatter)
  End Function
#End Region


End Class
End Namespace
