' Supplies the grid control's HTML attribute, display, paging and current-record properties, and
' most of them only store values in fields that other code of the class reads. A few setters have
' side effects that tie properties together: the table tag setters copy any width attribute onto
' the control's Width, the navigation bar setters switch record counting on, and CurrentPageIndex
' forces grid mode and moves CurrRecord. Per-column settings are kept as a comma-separated list of
' column numbers paired with a flat array of column/value pairs. The Set... methods fill that
' storage, and matching Exists/Get helpers read it. Runtime errors in those methods and in
' SetCurrentRecord are appended to mstrError as HTML lines and exposed through ErrorMessage
' instead of being thrown.
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security.Cryptography.SHA512
Imports System.Security.Cryptography
Imports System.Web.HttpUtility
Imports System.Web
Imports Dorrimex.Internal
Imports Dorrimex.WebControls.Design

Namespace WebControls
Partial Public Class ElrenexDataGrid
    Inherits WebControl
    Implements IPostBackEventHandler, IPostBackDataHandler

    ''' <summary>
    ''' Until the columns are parsed, the raw setter text is returned unchanged, and it may mix
    ''' names and numbers. After parsing, the value is rebuilt from each GridColumn's Visible flag
    ''' as zero-based indexes, so a column given by name comes back as its number. Setting the
    ''' property only stores the raw text and does not change columns already parsed.
    ''' </summary>
    <Category("Data Display"), _
    Description("List of column (field) numbers or column names to be hidden in the grid.")> Public Property GridFieldsHide() As String
        Get
            Dim sHide As String
            Dim iCol As Integer

            If GridColumns.Count = 0 Then
                '----------------------------------------------------
                'the datagrid columns have not been parsed yet. 
                'return the original value set by the developer
                '----------------------------------------------------
                Return mvarGridFieldsHide
            End If

            '-------------------------------------------------------------
            'the fieldshide property is read-only after GridColumns have been parsed.
            'Set the GridColumn.Visible to override this message
            '-------------------------------------------------------------
            sHide = String.Empty

            ' Example: with five columns where columns 1 and 3 are hidden, the loop builds "1,3,".
            ' With no column hidden, the empty string is returned.
            For iCol = 0 To GridColumns.Count - 1
                If Not GridColumns.Item(iCol).Visible Then
                    sHide = sHide & iCol.ToString & ","
                End If
            Next
            ' Every index is followed by a comma, so any hidden column leaves at least two
            ' characters. Only the final comma is cut, giving "1,3" in the example above.
            If sHide.Length > 1 Then
                Return Left(sHide, sHide.Length - 1)
            Else
                Return ""
            End If
        End Get

        Set(ByVal Value As String)
            mvarGridFieldsHide = Value
        End Set
    End Property
    <Description("The string used to denote data column names in GridFreeFormatCell."), _
    Category("Data Display")> Public Property GridFreeFormatCellDataFieldDelimiter() As String
        Get
            GridFreeFormatCellDataFieldDelimiter = mstrDataFieldDelimiter
        End Get

        Set(ByVal Value As String)
            mstrDataFieldDelimiter = Value
        End Set
    End Property
    <Description("The string used to denote data column names in the property GridFreeFormatCell"), _
    Category("Data Display")> Public Property GridFreeFormatCellColumnDelimiter() As String
        Get
            GridFreeFormatCellColumnDelimiter = mstrCellColumnDelimiter
        End Get

        Set(ByVal Value As String)
            mstrCellColumnDelimiter = Value
        End Set
    End Property

    <Description("Limit display of memo data fields to MemoFieldLimit characters"), _
    Category("Data Display")> Public Property MemoFieldLimit() As Integer
        Get
            MemoFieldLimit = mvarMemoFieldLimit
        End Get

        Set(ByVal Value As Integer)
            mvarMemoFieldLimit = Value
        End Set
    End Property
    <Description("Let GridFreeCell and GridFormatCellFunction formatting apply to Form view as well as Grid view"), _
    Category("Data Display")> Public Property ApplyCellFormattingToForm() As Boolean
        Get
            ApplyCellFormattingToForm = mbApplyCellFormattingToForm
        End Get
        Set(ByVal Value As Boolean)
            mbApplyCellFormattingToForm = Value
        End Set
    End Property
    <Description("Let the Column formatting apply to Form view as well as Grid view"), _
    Category("Data Display")> Public Property ApplyColFormattingToForm() As Boolean
        Get
            ApplyColFormattingToForm = mbApplyColFormattingToForm
        End Get
        Set(ByVal Value As Boolean)
            mbApplyColFormattingToForm = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns everything appended to mstrError so far. This includes messages from the Set...
    ''' methods and SetCurrentRecord below, and each entry appended in this file ends with
    ''' &lt;br&gt; for display in a page.
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property ErrorMessage() As String
        Get
            ErrorMessage = mstrError.ToString
        End Get
    End Property
    ''' <summary>
    ''' Reports "grid", "formview", "formedit" or "formadd", derived from the stored mode, the
    ''' display type, the edit options and the form flags. The setter accepts only formview,
    ''' formedit and grid after trimming and lower-casing; any other text, formadd included, is
    ''' ignored without error.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False), Description("")> Public Property CurrentMode() As String
        Get
            Dim strMode As String
            ' Any one of these four conditions selects a form mode. For example, RecordsPerPage 1
            ' with a display type containing DEFAULT shows the record as a form; every other state
            ' reports "grid".
            If Left(mstrMode, 4) = "form" Or InStr(UCase(mvarDisplayType), "FORM") <> 0 Or mbFormOneDisplay Or (mvarRecordsPerPage = 1 And InStr(UCase(mvarDisplayType), "DEFAULT") <> 0) Then
                strMode = "formview"
                ' An explicit formedit mode selects formedit. So do UPDATE edit options combined
                ' with either NOVIEW or the form edit flag.
                If mstrMode = "formedit" Or (InStr(1, mstrEditOptions, "UPDATE") > 0 And (InStr(1, mstrEditOptions, "NOVIEW") > 0 Or mbFormEdit)) Then
                    strMode = "formedit"
                End If
                ' The add check runs after the edit check, so when both hold formadd wins. For
                ' example, UPDATE options with both mbFormEdit and mbFormAdd set report formadd.
                If mstrMode = "formadd" Or (InStr(1, mstrEditOptions, "UPDATE") > 0 And (mbFormAdd Or mbFormCopy)) Then
                    strMode = "formadd"
                End If
            Else
                Return "grid"
            End If
            Return strMode
        End Get
        Set(ByVal Value As String)
            Dim strMode As String
            strMode = LCase(Trim(Value))
            If strMode = "formview" Or strMode = "formedit" Or strMode = "grid" Then
                ' The trimmed lower-case copy is stored, as the getter's checks expect.
                mstrMode = strMode

                If Left(strMode, 4) = "form" Then
                    mVarFormDisplay = "FORMONEREC"
                Else
                    ' Grid mode leaves the single-record form that the request may have asked for.
                    mVarFormDisplay = ""
                    ' Without this, the getter's mbFormOneDisplay check would keep reporting a
                    ' form mode after CurrentMode is set to "grid".
                    mbFormOneDisplay = False
                End If
            End If
        End Set
    End Property
    <Description("HTML attributes for the Grid data rows (TR tag)"), category("Html")> Public Property GridTRTag() As String
        Get
            Return mvarGridTRTag
        End Get
        Set(ByVal Value As String)
            mvarGridTRTag = Value
        End Set
    End Property

    <Description("HTML attributes for the even numbered Grid data rows (TR tag)"), category("Html")> Public Property GridTREvenTag() As String
        Get
            Return mvarGridTREvenTag
        End Get
        Set(ByVal Value As String)
            mvarGridTREvenTag = Value
        End Set
    End Property

    <Description("HTML attributes for the odd numbered Grid data rows (TR tag)"), category("Html")> Public Property GridTROddTag() As String
        Get
            Return mvarGridTROddTag
        End Get
        Set(ByVal Value As String)
            mvarGridTROddTag = Value
        End Set
    End Property

    <Description("HTML attributes for the data cells (TD cells) of Grid rows"), category("Html")> Public Property GridTDTag() As String
        Get
            Return mvarGridTDTag
        End Get
        Set(ByVal Value As String)
            mvarGridTDTag = Value
        End Set
    End Property

    <Description("Additional HTML attributes for the data cells (TD cells) of odd numbered Grid rows"), category("Html")> Public Property GridTDOddTag() As String
        Get
            GridTDOddTag = mvarGridTDOddTag
        End Get

        Set(ByVal Value As String)
            mvarGridTDOddTag = Value
        End Set
    End Property

    <Description("Additional HTML attributes for the data cells (TD cells) of even numbered Grid rows"), category("Html")> Public Property GridTDEvenTag() As String
        Get
            GridTDEvenTag = mvarGridTDEvenTag
        End Get

        Set(ByVal Value As String)
            mvarGridTDEvenTag = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike TableTag, this setter stores the text unchanged and adds no cellspacing, but it still
    ''' copies a width attribute onto the control's Width.
    ''' </summary>
    <Description("Additional HTML attributes for the grid TABLE tag"), category("Html")> Public Property GridTableTag() As String
        Get
            GridTableTag = mvarGridTableTag
        End Get

        Set(ByVal Value As String)
            mvarGridTableTag = Value
            ' A width found in the tag replaces any Width set earlier. Width text that Unit.Parse
            ' cannot read throws out of this setter after the tag has already been stored.
            TransferTableTagToWidth(Value)
        End Set
    End Property

    <Description("Additional HTML attributes for the form TD tag"), category("Html")> Public Property FormTDTag() As String
        Get
            Return mvarFormTDTag
        End Get
        Set(ByVal Value As String)
            mvarFormTDTag = Value
        End Set
    End Property

    <Description("Additional HTML attributes for the form TABLE tag"), category("Html")> Public Property FormTableTag() As String
        Get
            Return mvarFormTableTag
        End Get
        Set(ByVal Value As String)
            mvarFormTableTag = Value
        End Set
    End Property

    ''' <summary>
    ''' Indexed by column number. An unset column reads as the empty string, and setting delegates
    ''' to SetGridColAttributes, which adds the column's entry or replaces it.
    ''' </summary>
    Public Property GridColAttributes(ByVal Column As Integer) As String
        Get
            If GridColAttributesExists(Column) Then
                Return GetGridColAttributes(Column)
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            SetGridColAttributes(Column, Value)
        End Set
    End Property

    ''' <summary>
    ''' Same behaviour as GridColAttributes, but over the column heading attribute storage and
    ''' SetGridColHeadAttributes.
    ''' </summary>
    Public Property GridColHeadAttributes(ByVal Column As Integer) As String
        Get
            If GridColHeadAttributesExists(Column) Then
                Return GetGridColHeadAttributes(Column)
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            SetGridColHeadAttributes(Column, Value)
        End Set
    End Property

    <Description("Additional HTML attributes for TD cells of even numbered rows"), _
    Category("Html")> Public Property TDEvenTag() As String
        Get
            TDEvenTag = mvarTDEvenTags
        End Get
        Set(ByVal Value As String)
            mvarTDEvenTags = Value
        End Set
    End Property

    <Description("Additional HTML attributes for TD cells of odd numbered rows"), _
    Category("Html")> Public Property TDOddTag() As String
        Get
            TDOddTag = mvarTDOddTags
        End Get
        Set(ByVal Value As String)
            mvarTDOddTags = Value
        End Set
    End Property

    <Description("Additional HTML attributes for the Data Cell (TD tag)"), _
    Category("Html")> Public Property TDTag() As String
        Get
            TDTag = mvarTDTags
        End Get
        Set(ByVal Value As String)
            mvarTDTags = Value
        End Set
    End Property

    <Description("Additional HTML attributes for the Column Header (TH tag)"), _
    Category("Html")> Public Property THTag() As String
        Get
            THTag = mvarTHTags
        End Get
        Set(ByVal Value As String)
            mvarTHTags = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored for both the form and the grid table.
    ''' </summary>
    <Description("Additional HTML attributes for the form and grid TABLE tag"), Category("Html")> Public Property TableTag() As String
        Get
            Return mvarTableTags
        End Get

        Set(ByVal Value As String)
            ' A zero cellspacing is prefixed only when the text has no cellspacing in any letter
            ' case. For example, border=1 is stored as cellspacing="0" border=1.
            If InStr(UCase(Value), "CELLSPACING") > 0 Then
                mvarTableTags = Value
            Else
                mvarTableTags = "cellspacing=""0"" " & Value
            End If
            ' The width is read from the text as given rather than from the prefixed copy; the
            ' prefix contains no width, so the result is the same.
            TransferTableTagToWidth(Value)
        End Set
    End Property

    ''' <summary>
    ''' Finds the first WIDTH in any letter case and takes the text after its equals sign up to the
    ''' next space. It strips the quotes and parses the rest into the control's Width. Example:
    ''' border="1" width="80%" yields the token "80%", then 80%, so Width becomes 80 percent. Text
    ''' without WIDTH, or with nothing after the equals sign, leaves Width unchanged.
    ''' </summary>
    Private Sub TransferTableTagToWidth(ByVal vdata As String)
        Dim sWidth As String
        Dim i As Integer
        Dim bContinue As Boolean

        sWidth = ""
        If InStr(UCase(vdata), "WIDTH") > 0 And sWidth = "" Then
            '-------------------------------------------------
            'set the control width to the same value as the 
            'width specified in the table tag
            '-------------------------------------------------
            i = InStr(UCase(vdata), "WIDTH") + 5
            ' The scan starts just past the five letters of WIDTH and walks to the equals sign.
            ' The Len bound stops it at the end of the text when no equals sign follows.
            Do Until Mid(vdata, i, 1) = "=" Or i >= Len(vdata)
                i = i + 1
            Loop
            If i + 1 <= Len(vdata) Then
                If Mid(vdata, i, 1) = "=" Then
                    i = i + 1
                    Dim sTable As String 'remove leading spaces
                    ' Trim drops spaces after the equals sign, so width= 100px still yields 100px.
                    sTable = Trim(Mid(vdata, i, Len(vdata) - i + 1))
                    i = 1
                    bContinue = True
                    ' Characters are collected up to a space or the end of the text, so the first
                    ' character is always taken and the value must not contain a space.
                    Do While bContinue
                        sWidth = sWidth & Mid(sTable, i, 1)
                        i = i + 1
                        If i > Len(sTable) Then
                            bContinue = False
                        ElseIf Mid(sTable, i, 1) = " " Then
                            bContinue = False
                        End If
                    Loop
                End If
            End If
            If Not sWidth = "" Then
                '----------------------------
                'remove any quotation marks
                '----------------------------
                sWidth = Replace(sWidth, """", "")
                sWidth = Replace(sWidth, "'", "")
                Width = System.Web.UI.WebControls.Unit.Parse(sWidth)
            End If
        End If

    End Sub

    ''///////////////////////////////////////////////////////////////////
    '' Page navigation bar display
    ''///////////////////////////////////////////////////////////////////
    <Description("The placement of the page navigation bar"), _
    Category("Paging"), Editor(GetType(Dorrimex.ElrenexUITypeEditor.DisplayNavbarControlTypeEditor), GetType(Drawing.Design.UITypeEditor))> Public Property DisplayNavBar() As String
        Get
            DisplayNavBar = mvarDisplayNavBar
        End Get

        Set(ByVal Value As String)
            mvarDisplayNavBar = Value
            ' BOTH, or TOP while the first/last buttons are on, sets mvarCountRecords. Nothing
            ' here clears that flag, so later changing the placement keeps record counting on.
            If Trim(UCase(mvarDisplayNavBar)) = "BOTH" Or (Trim(UCase(mvarDisplayNavBar)) = "TOP" And mvarDisplayNavBarFirstLastBtn) Then
                mvarCountRecords = True
            End If
        End Set
    End Property
    <Description("Navigation bar display options. Set the property DisplayNavBarTextOptions to control if the ""Record i..j of n"" and ""Page i of n"" should be displayed in the navigation bar."), category("Paging"), Editor(GetType(Dorrimex.ElrenexUITypeEditor.DisplayNavBarTextControlTypeEditor), GetType(Drawing.Design.UITypeEditor))> Public Property DisplayNavBarTextOptions() As String
        Get
            DisplayNavBarTextOptions = mvarDisplayNavBarTextOptions
        End Get

        Set(ByVal Value As String)
            mvarDisplayNavBarTextOptions = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposed as a string but stored as a Boolean. CBool accepts "True", "False" or numeric text,
    ''' and any other text throws InvalidCastException. Turning the buttons on also turns record
    ''' counting on, and that flag is never reset here.
    ''' </summary>
    <Description("Set to False to hide the Grid First and Last page buttons."), _
    Category("Paging")> Public Property DisplayNavBarFirstLastBtn() As String
        Get
            DisplayNavBarFirstLastBtn = CStr(mvarDisplayNavBarFirstLastBtn)
        End Get

        Set(ByVal Value As String)
            mvarDisplayNavBarFirstLastBtn = CBool(Value)
            If mvarDisplayNavBarFirstLastBtn Then
                mvarCountRecords = True
            End If
        End Set
    End Property
    <Description("Disable the ""last page button"""), category("Paging")> Public Property DisableNavBarLastPageBtn() As Boolean
        Get
            Return mvarDisableNavBarLastPageBtn
        End Get
        Set(ByVal Value As Boolean)
            mvarDisableNavBarLastPageBtn = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False)> Public Property FromRow() As Integer
        Get
            Return mvarFromRow
        End Get
        Set(ByVal Value As Integer)
            mvarFromRow = Value
        End Set
    End Property
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property ToRow() As Integer
        Get
            Return mvarToRow
        End Get
    End Property
    ''' <summary>
    ''' A value not below mvarRecordsMaxLimit is dropped without error and the previous page size is
    ''' kept. For example, with a limit of 500, setting 500 leaves the old value in place.
    ''' </summary>
    <Description("PageSize. Number of data rows to display on each page"), _
    Category("Paging")> Public Property RecordsPerPage() As Integer
        Get
            Return mvarRecordsPerPage
        End Get

        Set(ByVal Value As Integer)
            If Value < mvarRecordsMaxLimit Then
                mvarRecordsPerPage = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read-only alias that returns the same field as RecordsPerPage.
    ''' </summary>
    <Description("PageSize. Number of data rows on each page (RecordsPerPage)"), _
    Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Category("Paging")> Public ReadOnly Property PageSize() As Integer
        Get
            Return mvarRecordsPerPage
        End Get
    End Property
    ''' <summary>
    ''' The getter maps the 1-based CurrRecord to a page by integer division: with 10 rows per page,
    ''' record 25 gives (25-1)\10 = 2. A page size of zero makes the division throw.
    ''' </summary>
    <Description("Zero-based index of the page shown. Page p shows the records from p*RecordsPerPage+1 on"), _
    Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Category("Paging")> Public Property CurrentPageIndex() As Integer
        Get
            Return (CurrRecord - 1) \ mvarRecordsPerPage
        End Get
        Set(ByVal Value As Integer)
            ' A page is a page of the grid, so a single-record form is left.
            CurrentMode = "grid"
            ' This is the reverse of the getter, so page 2 with 10 rows per page moves CurrRecord
            ' to 21, the first record of that page.
            CurrRecord = Value * mvarRecordsPerPage + 1
        End Set
    End Property
    <Description("Display Drop-down for selecting records per page."), _
    Category("Paging")> Public Property DisplayRecordsPerPageSelect() As Boolean
        Get
            Return mbDisplayRecordsPerPageSelect
        End Get

        Set(ByVal Value As Boolean)
            mbDisplayRecordsPerPageSelect = Value
        End Set
    End Property
    <Description("Comma separated list containg the content of the records per pages selection. Default is 5,10,20,30,40,50,100,200"), _
    Category("Paging")> Public Property RecordsPerPageOptions() As String
        Get
            Return mstrRecordsPerPageOptions
        End Get
        Set(ByVal Value As String)
            mstrRecordsPerPageOptions = Value
        End Set
    End Property
    <Description("Place the record per page selection on top or bottom (above or below the data grid)"), _
    Category("Paging"), Editor(GetType(Dorrimex.ElrenexUITypeEditor.RecPerPagePlacementControlTypeEditor), GetType(Drawing.Design.UITypeEditor))> Public Property RecordsPerPageSelectPlacement() As String
        Get
            Return mstrRecordsPerPageSelectPlacement
        End Get
        Set(ByVal Value As String)
            mstrRecordsPerPageSelectPlacement = Value
        End Set
    End Property

#Region " Cell formatting properties "


    ''' <summary>
    ''' mvarGridFreeFormatCellIdx keeps the registered column numbers in order. marrGridFreeCell
    ''' holds one pair per column: the column number in an even slot and its text in the next odd
    ''' slot. A column already listed has its text replaced in place, while a new column appends its
    ''' number to the list and grows the array by two. sTrace records each step so that an error
    ''' message shows how far the method got.
    ''' </summary>
    Public Sub SetGridFreeFormatCellByCol(ByVal Column As Integer, ByVal Value As String)
        On Error GoTo L0
        Dim currUBound As Integer, i As Integer
        Dim sTrace As String

        sTrace = ""

        If GridFreeCellExists(Column) Then
            ' Position p of the column in the list, counted from 1, maps to value slot 2p-1. For
            ' example, the third column registered occupies slots 4 and 5, and its text is in slot
            ' 5.
            i = (axUtil.ItemInStringList(mvarGridFreeFormatCellIdx, CStr(Column)) * 2) - 1
            marrGridFreeCell(i) = Value
            Exit Sub
        End If
        ' An empty or blank list means no entry exists yet. The array is created with slots 0 and
        ' 1, and currUBound of -1 makes the two writes below land in those slots.
        If Trim(mvarGridFreeFormatCellIdx) = "" Then
            'first time
            mvarGridFreeFormatCellIdx = Column
            currUBound = -1
            ReDim marrGridFreeCell(1)
            sTrace = sTrace & "Setting initial array. mvarGridFreeFormatCellIdx=" & mvarGridFreeFormatCellIdx & "<br>"
        Else
            mvarGridFreeFormatCellIdx = mvarGridFreeFormatCellIdx & "," & Column
            currUBound = UBound(marrGridFreeCell)
            sTrace = sTrace & "Expanding array. currUBound=" & currUBound & ", mvarGridFreeFormatCellIdx=" & mvarGridFreeFormatCellIdx & "<br>"
            ' Preserve keeps the earlier pairs. For example, after one entry UBound is 1, so the
            ' array grows to slots 0..3 and the new pair goes into slots 2 and 3.
            ReDim Preserve marrGridFreeCell(currUBound + 2)
        End If
        marrGridFreeCell(currUBound + 1) = Column
        sTrace = sTrace & "Setting marrGridFreeCell(" & currUBound + 1 & ")=" & Column & "<br>"
        marrGridFreeCell(currUBound + 2) = Value
        sTrace = sTrace & "Setting marrGridFreeCell(" & currUBound + 2 & ")=" & Value & "<br>"
        Exit Sub
L0:
        mstrError.Append(Err.Description & " in SetGridFreeFormatCellByCol. trace=" & sTrace & "<br>")
    End Sub
    ''' <summary>
    ''' Uses the same list-plus-pair-array layout as SetGridFreeFormatCellByCol, applied to
    ''' mvarGridFormatCellIdx and marrGridFormatCell, with the same trace on error.
    ''' </summary>
    Public Sub SetGridFormatCellFunction(ByVal Column As Integer, ByVal Value As String)
        On Error GoTo L0
        Dim currUBound As Integer
        Dim sTrace As String, i As Integer

        sTrace = ""

        If GridFormatCellExists(Column) Then
            i = (axUtil.ItemInStringList(mvarGridFormatCellIdx, CStr(Column)) * 2) - 1
            marrGridFormatCell(i) = Value
            Exit Sub
        End If
        If Trim(mvarGridFormatCellIdx) = "" Then
            'first time
            mvarGridFormatCellIdx = Column
            currUBound = -1
            ReDim marrGridFormatCell(1)
            sTrace = sTrace & "Setting initial array. mvarGridFormatCellIdx=" & mvarGridFormatCellIdx & "<br>"
        Else
            mvarGridFormatCellIdx = mvarGridFormatCellIdx & "," & Column
            currUBound = UBound(marrGridFormatCell)
            sTrace = sTrace & "Expanding array. currUBound=" & currUBound & ", mvarGridFormatCellIdx=" & mvarGridFormatCellIdx & "<br>"
            ReDim Preserve marrGridFormatCell(currUBound + 2)
        End If
        marrGridFormatCell(currUBound + 1) = Column
        sTrace = sTrace & "Setting marrGridFormatCell(" & currUBound + 1 & ")=" & Column & "<br>"
        marrGridFormatCell(currUBound + 2) = Trim(Value)
        sTrace = sTrace & "Setting marrGridFormatCell(" & currUBound + 2 & ")=" & Value & "<br>"
        Exit Sub
L0:
        mstrError.Append(Err.Description & " in SetGridFormatCellFunction. trace=" & sTrace & "<br>")
    End Sub
    ''' <summary>
    ''' Uses the same list-plus-pair-array layout, applied to mvarGridColAttributesIdx and
    ''' marrGridColAttributes. The GridColAttributes property setter calls this method, and its
    ''' errors are logged without a trace.
    ''' </summary>
    Public Sub SetGridColAttributes(ByVal Column As Integer, ByVal Value As String)
        On Error GoTo L0
        Dim currUBound As Integer

        If GridColAttributesExists(Column) Then
            Dim i As Integer
            i = (axUtil.ItemInStringList(mvarGridColAttributesIdx, CStr(Column)) * 2) - 1
            marrGridColAttributes(i) = Value
            Exit Sub
        End If
        If Trim(mvarGridColAttributesIdx) = "" Then
            'first time
            mvarGridColAttributesIdx = Column
            currUBound = -1
            ReDim marrGridColAttributes(1)
        Else
            mvarGridColAttributesIdx = mvarGridColAttributesIdx & "," & Column
            currUBound = UBound(marrGridColAttributes)
            ReDim Preserve marrGridColAttributes(currUBound + 2)
        End If
        marrGridColAttributes(currUBound + 1) = Column
        marrGridColAttributes(currUBound + 2) = Value
        Exit Sub
L0:
        mstrError.Append(Err.Description & " in SetGridColAttributes. <br>")
    End Sub

    ''' <summary>
    ''' Uses the same layout again, applied to mvarGridColHeadAttributesIdx and
    ''' marrGridColHeadAttributes. The GridColHeadAttributes property setter calls this method.
    ''' </summary>
    Public Sub SetGridColHeadAttributes(ByVal Column As Integer, ByVal Value As String)
        On Error GoTo L0
        Dim currUBound As Integer

        If GridColHeadAttributesExists(Column) Then
            Dim i As Integer
            i = (axUtil.ItemInStringList(mvarGridColHeadAttributesIdx, CStr(Column)) * 2) - 1
            marrGridColHeadAttributes(i) = Value
            Exit Sub
        End If
        If Trim(mvarGridColHeadAttributesIdx) = "" Then
            'first time
            mvarGridColHeadAttributesIdx = Column
            currUBound = -1
            ReDim marrGridColHeadAttributes(1)
        Else
            mvarGridColHeadAttributesIdx = mvarGridColHeadAttributesIdx & "," & Column
            currUBound = UBound(marrGridColHeadAttributes)
            ReDim Preserve marrGridColHeadAttributes(currUBound + 2)
        End If
        marrGridColHeadAttributes(currUBound + 1) = Column
        marrGridColHeadAttributes(currUBound + 2) = Value
        Exit Sub
L0:
        mstrError.Append(Err.Description & " in GridColHeadAttributes. <br>")
    End Sub
#End Region


    Public Sub AbortCommandExecution()
        'This will stop mForm from executing the command (e.g. Add, Delete, Edit, Cancel) for this record.
        'The user control will still be redisplayed. 
        'This function is used in the CollectData event to prevent the control from processing the Add or Edit
        'information for the current data record.

        mbAbortCommandExecution = True
    End Sub
    ''' <summary>
    ''' Returns the field at a zero-based column ordinal of the current record. A record table
    ''' filled by SetCurrentRecord takes priority, and only its first row is read. An empty table
    ''' returns Nothing without falling back to the view. An ordinal outside the columns throws.
    ''' </summary>
    Public Function CurrentRecord(ByVal Column As Integer) As Object
        If mCurrentRecord IsNot Nothing Then
            If mCurrentRecord.Rows.Count > 0 Then
                Return mCurrentRecord.Rows(0).Item(Column)
            Else
                Return Nothing
            End If
        End If
        If mCurrentDataView IsNot Nothing Then
            Dim j As Integer
            If mCurrentDataView.Count = 0 Then Return Nothing
            ' With an external data source, the row is chosen by CurrRecord - 1, so record 7 is
            ' view row 6. Otherwise the view's first row is used.
            If mDataSourceExternal Then
                j = CurrRecord - 1
            Else
                j = 0
            End If
            Return mCurrentDataView.Item(j).Item(Column)
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Follows the same lookup order as CurrentRecord but returns the whole DataRow. It returns
    ''' Nothing when neither a record table nor a view is set, or when the one consulted is empty.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Category("Data")> Public ReadOnly Property CurrentDataRow() As DataRow
        Get
            If mCurrentRecord IsNot Nothing Then
                If mCurrentRecord.Rows.Count > 0 Then
                    Return mCurrentRecord.Rows(0)
                Else
                    Return Nothing
                End If
            End If
            If mCurrentDataView IsNot Nothing Then
                Dim j As Integer
                If mCurrentDataView.Count = 0 Then Return Nothing
                If mDataSourceExternal Then
                    j = CurrRecord - 1
                Else
                    j = 0
                End If
                Return mCurrentDataView.Item(j).Row
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the field as it stands, so the result is Nothing until a view has been assigned.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Category("Data")> Public ReadOnly Property CurrentDataView() As DataView
        'this function can be called during ByRef ValidateData, CollectData, NewFormEvent
        'NewRowEvent, LoadFormDataFromRowAsObject and LoadFormDataFromRow events.
        'Do not call this function during StartTransEvent or EndTransEvent since those functions
        'are run before or after the grid event. 
        'mform.CurrentRecord() works if the command is called from GridEachRowEvent,
        'Also works for Initialize, PageLoad, CommandEvent, GridRowEvent, GridHeaderEvent,
        'GridFooterEvent, GridCaptionEvent, GridFormHeaderEvent, GridFormFooterEvent, GridFormCaptionEvent
        'events
        Get
            Return mCurrentDataView
        End Get
    End Property

    ''' <summary>
    ''' The first call creates mCurrentRecord with one column per reader field, named and typed from
    ''' the reader. Later calls only add rows, while CurrentRecord and CurrentDataRow read row 0
    ''' only, so the first row added stays the one they return. The reader must already be
    ''' positioned on a row for GetValues to return its data.
    ''' </summary>
    Private Sub SetCurrentRecord(ByVal reader As IDataReader)
        Dim i As Integer
        Dim arrvalues() As Object
        If mCurrentRecord Is Nothing Then
            mCurrentRecord = New DataTable
            ' A first call with no reader leaves a table with no columns, and later rows added
            ' with values will then fail.
            If reader IsNot Nothing Then
                For i = 0 To reader.FieldCount - 1
                    mCurrentRecord.Columns.Add(reader.GetName(i), reader.GetFieldType(i))
                Next
            End If
        End If
        If reader IsNot Nothing Then
            ReDim arrvalues(reader.FieldCount - 1)
            Try
                ' A failed GetValues is ignored, and the row is still added from the array as it
                ' stands.
                reader.GetValues(arrvalues)
            Catch
            End Try
            Try

                ' Adding fails when the array holds more values than the table has columns, for
                ' example a later reader with more fields than the first one. In that case the
                ' message goes to mstrError and no row is added.
                mCurrentRecord.Rows.Add(arrvalues)
            Catch ex As Exception
                mstrError.Append(Err.Description & " error in SetCurrentRecord.<br>")
            End Try
        End If
    End Sub


End Class
End Namespace
