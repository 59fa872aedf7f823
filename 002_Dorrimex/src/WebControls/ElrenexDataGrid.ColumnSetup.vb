' Builds and applies column metadata for a data-bound grid control and its edit form, and answers
' per-column display and edit questions. InnerDataSource reduces the bound source to an IList.
' DoAutoDiscover rebuilds GridColumns and FormViewColumns from that list, putting a "#" row-number
' column at index 0 so data columns start at index 1. The two Initialize routines then apply
' comma-separated setting strings and index/value pair arrays to those columns by position or by
' name. The remaining helpers read the same strings, the primary-key and copy lists, and posted
' form values keyed by Tag, to decide visibility, captions, read-only state and update values.
Option Strict Off
Option Explicit On 

Imports Dorrimex.Internal
Imports System.ComponentModel
Imports System.Reflection
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Text

Namespace WebControls
    Partial Public Class ElrenexDataGrid
        Inherits System.Web.UI.WebControls.WebControl
        Implements IPostBackDataHandler, IPostBackEventHandler

        '' Private utility class to hold internal methods (i.e utility)

#Region "   Loaders"
        ''' <summary>
        ''' Reduces mDataSource to an IList. For a DataSet it uses the table named by mDataMember,
        ''' or table 0 when mDataMember is empty, and asks that table for its list through
        ''' IListSource, which gives the table's DefaultView. Any other source must be an
        ''' IListSource or an IList itself. A Nothing source comes back as Nothing, which
        ''' DoAutoDiscover checks for.
        ''' </summary>
        Private Function InnerDataSource() As IList
            If TypeOf mDataSource Is DataSet Then
                If Len(mDataMember) > 0 Then
                    Return CType(DirectCast(mDataSource, DataSet).Tables(mDataMember), IListSource).GetList()
                End If
                Return CType(DirectCast(mDataSource, DataSet).Tables(0), IListSource).GetList()
            End If
            ' This test comes after the DataSet test, so a DataTable or any other IListSource that
            ' is not a DataSet is handled here.
            If TypeOf mDataSource Is IListSource Then
                Return DirectCast(mDataSource, IListSource).GetList()
            End If
            Return DirectCast(mDataSource, IList)
        End Function
        ''' <summary>
        ''' Applies the grid setting strings to GridColumns, which must already hold the columns
        ''' built by DoAutoDiscover. Plain lists are positional from column 1, so "50,100" sets the
        ''' width of column 1 to "50" and of column 2 to "100". Show, hide, no-wrap and no-sort
        ''' entries may be either a numeric column index or a column name.
        ''' </summary>
        Private Sub InitializeGridColumnCollections()
            Dim i As Int32
            Dim arrWrk() As String

            'Width
            arrWrk = Split(mvarGridCellWidths, ",")
            ' The list is positional and offset by one, because index 0 is the "#" row-number
            ' column. A list with more entries than there are data columns reaches past the
            ' collection.
            For i = 0 To arrWrk.Length - 1
                GridColumns.Item(i + 1).Width = Trim(arrWrk(i))
            Next i
            'Display Names
            arrWrk = Split(mvarGridDisplayFieldNames, ",")
            ' Empty entries keep the current caption, so "Name,,Total" renames columns 1 and 3 and
            ' leaves column 2 alone.
            For i = 0 To arrWrk.Length - 1
                If Len(arrWrk(i)) > 0 Then GridColumns.Item(i + 1).Caption = arrWrk(i)
            Next i
            ' With no separate form captions set, the grid caption list is copied into
            ' FormDisplayFieldNames.
            If (FormDisplayFieldNames = "") Then FormDisplayFieldNames = mvarGridDisplayFieldNames
            'Display Fields
            If Trim(mvarGridFieldsShow) = "*" Then
                ' These loops start at 1, so "*" and the show/hide lists never change the
                ' visibility of the "#" column.
                For i = 1 To GridColumns.Count - 1
                    GridColumns(i).Visible = True
                Next i
            ElseIf Trim(mvarGridFieldsShow) <> String.Empty Then
                arrWrk = Split(mvarGridFieldsShow, ",")
                ' A show list first hides every data column and then turns on only the listed
                ' ones. Numeric entries are absolute indexes, so "1" is the first data column.
                For i = 1 To GridColumns.Count - 1
                    GridColumns(i).Visible = False
                Next i
                For i = 0 To arrWrk.Length - 1
                    If Trim(arrWrk(i)) <> String.Empty Then
                        If IsNumeric(arrWrk(i)) Then
                            GridColumns.Item(CInt(arrWrk(i))).Visible = True
                        Else
                            GridColumns.Item(Trim(arrWrk(i))).Visible = True
                        End If
                    End If
                Next i
            End If
            'Hide Fields
            If Trim(mvarGridFieldsHide) = "*" Then
                For i = 1 To GridColumns.Count - 1
                    GridColumns.Item(i).Visible = False
                Next i
            ElseIf Trim(mvarGridFieldsHide) <> String.Empty Then
                arrWrk = Split(mvarGridFieldsHide, ",")
                ' The hide section runs after the show section and first makes every data column
                ' visible. When both lists are set, the hide list therefore decides the result:
                ' show "Name,Age" with hide "Age" leaves every column except Age visible.
                For i = 1 To GridColumns.Count - 1
                    GridColumns(i).Visible = True
                Next i
                For i = 0 To arrWrk.Length - 1
                    If Trim(arrWrk(i)) <> String.Empty Then
                        If IsNumeric(arrWrk(i)) Then
                            GridColumns.Item(CInt(arrWrk(i))).Visible = False
                        Else
                            GridColumns.Item(Trim(arrWrk(i))).Visible = False
                        End If
                    End If
                Next i
            End If
            'No break cells
            If Trim(mvarGridCellsNoBr) = "*" Then
                ' Unlike show/hide, "*" for no-wrap and no-sort starts at index 0, so it includes
                ' the "#" column.
                For i = 0 To GridColumns.Count - 1
                    GridColumns.Item(i).Wrap = False
                Next i
            Else
                ' A blank setting splits into a single empty entry, which the blank check skips,
                ' so nothing changes.
                arrWrk = Split(mvarGridCellsNoBr, ",")
                For i = 0 To arrWrk.Length - 1
                    If Trim(arrWrk(i)) <> String.Empty Then
                        If IsNumeric(arrWrk(i)) Then
                            GridColumns.Item(CInt(arrWrk(i))).Wrap = False
                        Else
                            GridColumns.Item(Trim(arrWrk(i))).Wrap = False
                        End If
                    End If
                Next i
            End If
            'Column not sortable
            If Trim(mvarGridColsNoSort) = "*" Then
                For i = 0 To GridColumns.Count - 1
                    GridColumns.Item(i).IsSortable = False
                Next i
            Else
                arrWrk = Split(mvarGridColsNoSort, ",")
                For i = 0 To arrWrk.Length - 1
                    If Trim(arrWrk(i)) <> String.Empty Then
                        If IsNumeric(arrWrk(i)) Then
                            GridColumns.Item(CInt(arrWrk(i))).IsSortable = False
                        Else
                            GridColumns.Item(Trim(arrWrk(i))).IsSortable = False
                        End If
                    End If
                Next i
            End If
            'Free for all cell formatting
            If Trim(mvarGridFreeFormatCellIdx) <> "" Then
                ' Each array is read as pairs. An even slot holds a column index and the next slot
                ' holds the value for that column, hence Step 2. The loop runs only when the
                ' matching index string is non-blank.
                For i = 0 To UBound(marrGridFreeCell) Step 2
                    GridColumns.Item(CInt(marrGridFreeCell(i))).FreeFormatCell = marrGridFreeCell(i + 1)
                Next i
            End If
            'CellFormatFunctions Attributes
            If Trim(mvarGridFormatCellIdx) <> "" Then
                For i = 0 To UBound(marrGridFormatCell) Step 2
                    GridColumns.Item(CInt(marrGridFormatCell(i))).FormatCellFunction = marrGridFormatCell(i + 1)
                Next i
            End If
            'Cell Attributes
            If Trim(mvarGridColAttributesIdx) <> "" Then
                For i = 0 To UBound(marrGridColAttributes) Step 2
                    GridColumns.Item(CInt(marrGridColAttributes(i))).CellHtmlAttributes = marrGridColAttributes(i + 1)
                Next i
            End If
            'Col Head Attributes
            If Trim(mvarGridColHeadAttributesIdx) <> "" Then
                For i = 0 To UBound(marrGridColHeadAttributes) Step 2
                    GridColumns.Item(CInt(marrGridColHeadAttributes(i))).GridHeadHtmlAttributes = marrGridColHeadAttributes(i + 1)
                Next i
            End If
        End Sub
        ''' <summary>
        ''' Applies the form setting strings to FormViewColumns with the same rules as the grid
        ''' version. There is no width, no-wrap or no-sort step here. Cell formatting and column
        ''' attributes are copied from the grid pair arrays only when ApplyCellFormattingToForm or
        ''' ApplyColFormattingToForm is set.
        ''' </summary>
        Private Sub InitializeFormColumnCollections()
            Dim i As Int32
            Dim arrWrk() As String

            'Display Names
            arrWrk = Split(mvarFormDisplayFieldNames, ",")
            For i = 0 To arrWrk.Length - 1
                If Len(arrWrk(i)) > 0 Then FormViewColumns.Item(i + 1).Caption = arrWrk(i)
            Next i
            'Display Fields
            If Trim(mvarFormFieldsShow) = "*" Then
                For i = 1 To FormViewColumns.Count - 1
                    FormViewColumns(i).Visible = True
                Next i
            ElseIf Trim(mvarFormFieldsShow) <> String.Empty Then
                arrWrk = Split(mvarFormFieldsShow, ",")
                For i = 1 To FormViewColumns.Count - 1
                    FormViewColumns(i).Visible = False
                Next i
                For i = 0 To arrWrk.Length - 1
                    If Trim(arrWrk(i)) <> String.Empty Then
                        If IsNumeric(arrWrk(i)) Then
                            FormViewColumns.Item(CInt(arrWrk(i))).Visible = True
                        Else
                            FormViewColumns.Item(Trim(arrWrk(i))).Visible = True
                        End If
                    End If
                Next i
            End If
            'Hide Fields
            If Trim(mvarFormFieldsHide) = "*" Then
                For i = 1 To FormViewColumns.Count - 1
                    FormViewColumns.Item(i).Visible = False
                Next i
            ElseIf Trim(mvarFormFieldsHide) <> String.Empty Then
                arrWrk = Split(mvarFormFieldsHide, ",")
                For i = 1 To FormViewColumns.Count - 1
                    FormViewColumns(i).Visible = True
                Next i
                For i = 0 To arrWrk.Length - 1
                    If Trim(arrWrk(i)) <> String.Empty Then
                        If IsNumeric(arrWrk(i)) Then
                            FormViewColumns.Item(CInt(arrWrk(i))).Visible = False
                        Else
                            FormViewColumns.Item(Trim(arrWrk(i))).Visible = False
                        End If
                    End If
                Next i
            End If
            'CellFormat Attributes
            If ApplyCellFormattingToForm Then
                'Free for all cell formatting
                If Trim(mvarGridFreeFormatCellIdx) <> "" Then
                    ' These pairs come from the grid arrays, so their column indexes refer to the
                    ' same positions in FormViewColumns.
                    For i = 0 To UBound(marrGridFreeCell) Step 2
                        FormViewColumns.Item(CInt(marrGridFreeCell(i))).FreeFormatCell = marrGridFreeCell(i + 1)
                    Next i
                End If
                'CellFormatFunctions Attributes
                If Trim(mvarGridFormatCellIdx) <> "" Then
                    For i = 0 To UBound(marrGridFormatCell) Step 2
                        FormViewColumns.Item(CInt(marrGridFormatCell(i))).FormatCellFunction = marrGridFormatCell(i + 1)
                    Next i
                End If
            End If
            ' Both the cell attributes and the header attributes follow ApplyColFormattingToForm.
            If ApplyColFormattingToForm Then
                'Cell Attributes
                If Trim(mvarGridColAttributesIdx) <> "" Then
                    For i = 0 To UBound(marrGridColAttributes) Step 2
                        FormViewColumns.Item(CInt(marrGridColAttributes(i))).CellHtmlAttributes = marrGridColAttributes(i + 1)
                    Next i
                End If
                'Col Head Attributes
                If Trim(mvarGridColHeadAttributesIdx) <> "" Then
                    For i = 0 To UBound(marrGridColHeadAttributes) Step 2
                        FormViewColumns.Item(CInt(marrGridColHeadAttributes(i))).GridHeadHtmlAttributes = marrGridColHeadAttributes(i + 1)
                    Next i
                End If
            End If
        End Sub
        ''' <summary>
        ''' Stores the discovered view in mCurrentDataView. The stored value is Nothing when
        ''' discovery returns no view.
        ''' </summary>
        Private Sub DoAutoDiscoverDataSource()
            mCurrentDataView = Me.DoAutoDiscover()
        End Sub
        ''' <summary>
        ''' Rebuilds both column collections from the data source. When InnerDataSource gives
        ''' Nothing, nothing is cleared and the function returns Nothing. Otherwise the "#" column
        ''' is added at index 0. Data columns are added only when the list is a DataView, which is
        ''' the case for DataSet and DataTable sources; any other list leaves just the "#" column
        ''' and returns Nothing.
        ''' </summary>
        Private Function DoAutoDiscover() As DataView
            Dim ds As IList = Me.InnerDataSource
            Dim col As DataColumn
            If Not ds Is Nothing Then
                'First Column is a number col to reference row number
                GridColumns.Clear()
                FormViewColumns.Clear()
                col = New DataColumn
                col.Caption = "#"
                GridColumns.Add(col)
                FormViewColumns.Add(col)

                If TypeOf ds Is DataView Then
                    Me.DoAutoDiscover(GridColumns, DirectCast(ds, DataView))
                    Me.DoAutoDiscover(FormViewColumns, DirectCast(ds, DataView))

                    ' The view is fetched again through InnerDataSource rather than reusing ds;
                    ' for a DataSet or DataTable source both give the table's DefaultView.
                    Return DirectCast(Me.InnerDataSource(), DataView)
                End If
            End If
        End Function
        ''' <summary>
        ''' Copies the Caption, ColumnName and DataType of each column of the view's underlying
        ''' table into new DataColumn objects, in table order. Column i of the table therefore lands
        ''' at index i+1, after "#".
        ''' </summary>
        Private Sub DoAutoDiscover(ByVal ColumnColl As DataColumnCollection, ByVal ds As DataView)
            Dim i As Int32
            Dim col As DataColumn
            For i = 0 To ds.Table.Columns.Count - 1
                col = New DataColumn
                col.Caption = ds.Table.Columns.Item(i).Caption
                col.ColumnName = ds.Table.Columns.Item(i).ColumnName
                col.DataType = ds.Table.Columns.Item(i).DataType
                ColumnColl.Add(col)
            Next i
        End Sub
        ''' <summary>
        ''' Infers columns from the first item of a plain list only, so an empty list adds no
        ''' columns. A primitive value gives one "Value" column and a string gives one "Text"
        ''' column. Any other object gives one column per public property, followed by one per
        ''' public field, each named after the member.
        ''' </summary>
        Private Sub DoAutoDiscover(ByVal ColumnColl As DataColumnCollection, ByVal ds As IList)
            Dim col As DataColumn
            Dim i As Int32
            If ds.Count > 0 Then
                Dim obj As Object = ds(0)
                ' The IsPrimitive test excludes other value types such as Decimal, DateTime or
                ' structures, which go to the member scan below.
                If TypeOf obj Is ValueType AndAlso obj.GetType().IsPrimitive Then
                    col = New DataColumn
                    col.Caption = "Value"
                    ColumnColl.Add(col)
                ElseIf TypeOf obj Is String Then
                    col = New DataColumn
                    col.Caption = "Text"
                    ColumnColl.Add(col)
                Else
                    ' we need to collect the column names for the headers
                    Dim t As Type = obj.GetType()
                    Dim pis As PropertyInfo() = t.GetProperties()
                    If UBound(pis) >= 0 Then
                        For i = 0 To UBound(pis)
                            ColumnColl.Add(pis(i).Name)
                        Next i
                    End If

                    ' well, maybe it's a field value object, let's try that
                    Dim fs As FieldInfo() = t.GetFields()
                    ' Fields are added after properties, so when a type has both, their columns
                    ' sit in property-then-field order.
                    If UBound(fs) >= 0 Then
                        For i = 0 To UBound(fs)
                            ColumnColl.Add(fs(i).Name)
                        Next i
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Walks up from the parent control until it finds a control whose runtime type name is
        ''' exactly "System.Web.UI.HtmlControls.HtmlForm". It returns Nothing when no ancestor
        ''' matches.
        ''' </summary>
        Private Function GetHtmlForm() As HtmlForm
            ' Search upwards through the hierarchy looking for a <form runat=server> 
            Dim encapsulatingContainer As Control = Me.Parent
            While encapsulatingContainer IsNot Nothing
                ' The comparison is on the full type name string, so a class derived from HtmlForm
                ' does not match.
                If encapsulatingContainer.[GetType]().ToString = "System.Web.UI.HtmlControls.HtmlForm" Then Exit While
                encapsulatingContainer = encapsulatingContainer.Parent()
            End While

            If encapsulatingContainer Is Nothing Then
                Return Nothing
            End If
            Return DirectCast(encapsulatingContainer, HtmlForm)
        End Function
        ''' <summary>
        ''' Returns True only when the enclosing server form has a dir attribute equal to "rtl" in
        ''' any letter case. It returns False when there is no form or no dir attribute.
        ''' </summary>
        Private Function IsFormDirRtl() As Boolean
            Dim f As HtmlForm = Me.GetHtmlForm()
            If f Is Nothing Then
                Return False
            End If
            Return LCase(f.Attributes("dir")) = "rtl"
        End Function
#End Region

#Region "   Edit Form Parameters"

        ''' <summary>
        ''' Records one lookup definition as the string
        ''' "FieldName,LookupTable,LinkField,DisplayField,OrderBy,flag", where the flag is 1 when
        ''' nulls are allowed and 0 otherwise. For example, ("CatID","Cats","ID","Name","Name",True)
        ''' is stored as "CatID,Cats,ID,Name,Name,1".
        ''' </summary>
        Public Sub AddEditLookup( _
            ByVal FieldName As String, _
            ByVal LookupTable As String, _
            ByVal LinkField As String, _
            ByVal DisplayField As String, _
            ByVal OrderBy As String, _
            ByVal AllowNulls As Boolean)
            Dim currUBound As Int32
            On Error GoTo LocalError

            ' When the array has never been allocated, UBound raises an error. Resume Next lets
            ' the Err check below start a fresh two-slot array.
            On Error Resume Next
            currUBound = UBound(marrEditLookup)
            ' The array grows by two slots on each call, but only the first new slot is filled.
            ' The first call writes slot 0, the second call writes slot 2, and so on, while the
            ' odd slots stay Nothing.
            ReDim Preserve marrEditLookup(currUBound + 2)
            If Err.Number > 0 Then
                currUBound = -1
                ReDim marrEditLookup(1)
            End If
            On Error GoTo 0

            marrEditLookup(currUBound + 1) = FieldName & "," & LookupTable & "," & LinkField & "," & DisplayField & "," & OrderBy
            If AllowNulls Then
                marrEditLookup(currUBound + 1) &= ",1"
            Else
                marrEditLookup(currUBound + 1) &= ",0"
            End If

            Exit Sub
LocalError:
            mstrError.Append(Err.Description & " in AddEditLookup. currUBound=" & currUBound & "<br>")
        End Sub

        Public Function GetUpdateValue(ByVal FieldName As String) As String
            ' Posted edit inputs are named "Dorrimex" + Tag + "_Form_" + field name, so Tag must
            ' match the value used when the form was rendered. A field that was not posted returns
            ' Nothing.
            Return mSC.Request.Form.Item("Dorrimex" & mvarTag & "_Form_" & FieldName)
        End Function

        ''' <summary>
        ''' Reads the posted previous value of a field, using the same naming as GetUpdateValue with
        ''' "_Prev_" inserted before the field name. It returns Nothing when that key was not
        ''' posted.
        ''' </summary>
        Private Function GetPrevValue(ByVal FieldName As String) As String
            Return mSC.Request.Form.Item("Dorrimex" & mvarTag & "_Form_Prev_" & FieldName)
        End Function


#End Region

#Region "   PK Fields Properties"
        ''' <summary>
        ''' Tests whether FieldName appears in the comma-separated primary-key list, trimming
        ''' entries and ignoring case. With the list "ID, Code", "code" returns True. An empty list
        ''' gives False.
        ''' </summary>
        Private Function IsPKField(ByVal FieldName As String) As Boolean
            Dim wrkstring As String()
            Dim i As Int32
            IsPKField = False
            If mstrEditPrimaryKeys <> "" Then
                wrkstring = Split(mstrEditPrimaryKeys, ",")
                For i = 0 To UBound(wrkstring)
                    wrkstring(i) = Trim(wrkstring(i))
                    If UCase(wrkstring(i)) = UCase(FieldName) Then IsPKField = True
                Next
            End If
        End Function
        ''' <summary>
        ''' Primary-key fields never count as copy fields, even under "*". Otherwise "*" matches
        ''' every field, and a list matches by trimmed, case-insensitive name.
        ''' </summary>
        Private Function IsCopyField(ByVal FieldName As String) As Boolean
            Dim wrkstring As String()
            Dim i As Int32
            If IsPKField(FieldName) Then
                Return False
            End If
            IsCopyField = False
            ' The "*" test is not trimmed, so " *" is treated as a one-entry list naming "*".
            If mstrCopyFields = "*" Then
                IsCopyField = True
            ElseIf mstrCopyFields <> "" Then
                wrkstring = Split(mstrCopyFields, ",")
                For i = 0 To UBound(wrkstring)
                    wrkstring(i) = Trim(wrkstring(i))
                    If UCase(wrkstring(i)) = UCase(FieldName) Then
                        IsCopyField = True
                        Exit For
                    End If
                Next
            End If
        End Function
        ''' <summary>
        ''' Pairs the key list and the statement list by position: the i-th key uses the i-th
        ''' statement. With keys "ID,Code" and statements ",stmt", ID gives False and Code gives
        ''' True. A key that has no matching statement position also gives False.
        ''' </summary>
        Private Function IsAPKFieldWithStatement(ByVal FieldName As String) As Boolean
            Dim wrkstring1() As String
            Dim wrkstring2() As String
            Dim i As Int32
            IsAPKFieldWithStatement = False
            If Trim(mstrEditNewPKStatement) <> "" Then
                wrkstring1 = Split(mstrEditPrimaryKeys, ",")
                wrkstring2 = Split(mstrEditNewPKStatement, ",")
                For i = 0 To UBound(wrkstring1)
                    wrkstring1(i) = Trim(wrkstring1(i))
                    If UCase(wrkstring1(i)) = UCase(FieldName) Then
                        If i >= wrkstring2.Length Then
                            Exit For
                        End If
                        IsAPKFieldWithStatement = wrkstring2(i).Trim.Length > 0
                        Exit For
                    End If
                Next
            End If
        End Function
#End Region

#Region "   Grid Display Properties"
        ''' <summary>
        ''' Decides grid visibility by name, then by column index. A positive result from
        ''' axUtil.ItemInStringList counts as a match. A non-blank hide list takes precedence, and
        ''' the show list is then ignored entirely. With neither list set, every field is shown.
        ''' </summary>
        Private Function GridDisplayField(ByVal FieldName As String, ByVal Index As Int32) As Boolean
            On Error Resume Next
            'Default
            GridDisplayField = True
            If Trim(mvarGridFieldsHide) <> "" Then
                If axUtil.ItemInStringList(mvarGridFieldsHide, FieldName) > 0 Then
                    GridDisplayField = False
                    Exit Function
                ElseIf axUtil.ItemInStringList(mvarGridFieldsHide, Index) > 0 Then
                    GridDisplayField = False
                    Exit Function
                End If
            ElseIf Trim(mvarGridFieldsShow) <> "" Then
                ' Once a show list is set, any field that is not listed by name or by index is
                ' hidden.
                GridDisplayField = False
                If axUtil.ItemInStringList(mvarGridFieldsShow, FieldName) > 0 Then
                    GridDisplayField = True
                    Exit Function
                ElseIf axUtil.ItemInStringList(mvarGridFieldsShow, Index) > 0 Then
                    GridDisplayField = True
                    Exit Function
                End If
            End If
        End Function
        ''' <summary>
        ''' Applies the same hide-before-show rules as GridDisplayField, using the form lists
        ''' instead of the grid lists.
        ''' </summary>
        Private Function FormDisplayField(ByVal FieldName As String, ByVal Index As Int32) As Boolean
            On Error Resume Next
            'Default
            FormDisplayField = True
            If Trim(mvarFormFieldsHide) <> "" Then
                If axUtil.ItemInStringList(mvarFormFieldsHide, FieldName) > 0 Then
                    FormDisplayField = False
                    Exit Function
                ElseIf axUtil.ItemInStringList(mvarFormFieldsHide, Index) > 0 Then
                    FormDisplayField = False
                    Exit Function
                End If
            ElseIf Trim(mvarFormFieldsShow) <> "" Then
                FormDisplayField = False
                If axUtil.ItemInStringList(mvarFormFieldsShow, FieldName) > 0 Then
                    FormDisplayField = True
                    Exit Function
                ElseIf axUtil.ItemInStringList(mvarFormFieldsShow, Index) > 0 Then
                    FormDisplayField = True
                    Exit Function
                End If
            End If
        End Function
        ''' <summary>
        ''' Returns the raw axUtil.ItemInStringList result instead of a Boolean. A name match is
        ''' tried first and the index only when that gives 0. Zero means the field is not in the
        ''' suppress-duplicates list.
        ''' </summary>
        Private Function GridSupressDupField(ByVal FieldName As String, ByVal Index As Int32) As Int32
            On Error Resume Next
            'Default
            GridSupressDupField = 0
            If Trim(mvarGridFieldsSupressDup) <> "" Then
                GridSupressDupField = axUtil.ItemInStringList(mvarGridFieldsSupressDup, FieldName)
                If GridSupressDupField = 0 Then
                    GridSupressDupField = axUtil.ItemInStringList(mvarGridFieldsSupressDup, Index)
                End If
            End If
        End Function
        ''' <summary>
        ''' Returns "&amp;nbsp;" for a caption made only of spaces, so the header cell is not
        ''' rendered empty. A truly empty caption falls back to ColumnName.
        ''' </summary>
        Private Function GridDisplayFieldName(ByVal Index As Int32) As String
            ' Returns the Column Name if no caption 
            If (GridColumns.Item(Index).Caption <> String.Empty) Then
                If (Trim(GridColumns.Item(Index).Caption) = String.Empty) Then
                    'To allow an empty value in the caption
                    Return "&nbsp;"
                End If
                Return GridColumns.Item(Index).Caption
            Else
                Return GridColumns.Item(Index).ColumnName
            End If
        End Function
        ''' <summary>
        ''' Reads the raw mvarFormDisplayFieldNames string rather than the captions already set on
        ''' FormViewColumns. sDefault is returned when that string is blank.
        ''' </summary>
        Private Function FormDisplayFieldName(ByVal Index As Int32, ByVal sDefault As String) As String
            On Error Resume Next
            Dim arrWrk() As String
            Dim results As String = sDefault
            If Trim(Me.mvarFormDisplayFieldNames) <> "" Then
                arrWrk = Split(Me.mvarFormDisplayFieldNames, ",")
                ' Index is the column index, so with "#" at 0 the first data column reads entry 0.
                ' An index past the list raises an error, which On Error Resume Next skips,
                ' leaving sDefault. With "Name,, ", index 2 gives sDefault and index 3 gives
                ' "&nbsp;".
                results = arrWrk(Index - 1)
                If results = "" Then
                    results = sDefault
                Else
                    If Trim(results) = "" Then
                        results = "&nbsp;"
                    End If
                End If
            End If
            Return results
        End Function
        ''' <summary>
        ''' Reads the IsSortable flag that InitializeGridColumnCollections clears for no-sort
        ''' columns.
        ''' </summary>
        Private Function GridColNoSort(ByVal Index As Int32) As Boolean
            Return Not GridColumns.Item(Index).IsSortable
        End Function
#End Region

#Region "   Edit form fields properties"
        ''' <summary>
        ''' A trimmed "*" makes every field read-only. Otherwise a field is read-only when the list
        ''' names it or holds its index.
        ''' </summary>
        Private Function EditFieldReadOnly(ByVal FieldName As String, ByVal Index As Int32) As Boolean
            On Error Resume Next
            Dim FieldReadOnly As Boolean = False
            If Trim(mvarEditFieldsReadOnly) <> "" Then
                If Trim(mvarEditFieldsReadOnly) = "*" Then
                    FieldReadOnly = True
                ElseIf axUtil.ItemInStringList(mvarEditFieldsReadOnly, FieldName) > 0 Then
                    FieldReadOnly = True
                ElseIf axUtil.ItemInStringList(mvarEditFieldsReadOnly, CStr(Index)) > 0 Then
                    FieldReadOnly = True
                End If
            End If
            Return FieldReadOnly
        End Function
#End Region

    End Class

End Namespace
