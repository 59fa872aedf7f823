Option Strict Off
Option Explicit On
Imports System.ComponentModel
Imports System.Configuration
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Dorrimex.Internal

Namespace WebControls
Partial Public Class ElrenexDataGrid
    Inherits WebControl
    Implements IPostBackDataHandler, IPostBackEventHandler
    'DBNet property variables

    Private Sub GridPrepareData()
        ' Work runs only at run time on a visible, enabled grid that has a connection string or a
        ' DataSource. The steps are ordered: the grid is initialised, the connection is opened,
        ' records are counted, any pending update or delete is applied, and then the page window
        ' FromRow..ToRow is computed from CurrRecord and the record count.
        If Visible And Enabled And Not InDesignMode() And (ConnectionString <> "" Or Not DataSource Is Nothing) Then

            ' InitializeGrid runs outside the Try, so an exception there reaches the caller
            ' instead of being appended to mstrError.
            Call InitializeGrid()
            Try
                ConnectionOpen()
                ' The record count must be known before ToRow is capped at the end of this method.
                DoRecordCount()
                ' Reset on every call so a flag left by an earlier update does not carry over; it
                ' is set again below only when an update or delete is pending.
                mbShowPostedFieldValues = False
                If mbUpdate Or mbDelete Then
                    ' When updates are performed here, a failed DoUpdateRecord makes the grid
                    ' redisplay the user's posted values rather than re-reading the record; when
                    ' updates are not performed here, posted values are always shown.
                    If mbEditPerformUpdates = True Then
                        ': This will update if cindition is true and return true or false, so we can say if it not succeded, set showpostedfieldvalues=true, which means do not refresh the field values before display
                        mbShowPostedFieldValues = Not (DoUpdateRecord())
                    Else
                        mbShowPostedFieldValues = True
                    End If
                End If

                ': Check what is appropriate form of rendering action. Set render properties accordingly
                If mDisplayAsForm Then
                    ' Form and grid rendering each set their own render properties, so the one
                    ' matching mDisplayAsForm must run before the row window below is used.
                    Call FormRenderInitialize()
                Else
                    Call GridRenderInitialize()
                End If
                ': FromRow is Property. Set and return currrecord. Used with reference to recordindex to set row for rendering. Imagine custom paging
                ': The logic below is for default paging
                ': Set also Torow if displayform=false. Used in grid paging. get recordcount-(page-1)*maxrecordsperpage
                mvarFromRow = CurrRecord
                ' Form display shows one record unless the display type contains "FORM" (in any
                ' case) and more than one record per page is set; that multi-record form window is
                ' not capped by the record count.
                If mDisplayAsForm Then
                    If InStr(UCase(mvarDisplayType), "FORM") <> 0 And mvarRecordsPerPage > 1 Then
                        mvarToRow = CurrRecord + mvarRecordsPerPage - 1
                    Else
                        mvarToRow = mvarFromRow
                    End If
                Else
                    ' Grid paging caps the last row at the record count. Example: CurrRecord 21,
                    ' 20 per page, 45 records gives 41 <= 45, so ToRow is 40; CurrRecord 41 gives
                    ' 61 > 45, so ToRow is 45.
                    If CurrRecord + mvarRecordsPerPage <= mvarRecordCount Then
                        mvarToRow = CurrRecord + mvarRecordsPerPage - 1
                    Else
                        mvarToRow = mvarRecordCount
                    End If
                End If
            Catch ex As Exception
                ' Errors are collected in mstrError rather than rethrown, so the page keeps
                ' rendering and the text can be shown later.
                mstrError.Append(ex.ToString())
            End Try
        End If
    End Sub
    ''' <summary>
    ''' True when the posted form carries the x coordinate of this grid's ToExcel image button; the
    ''' tag in the key keeps several grids on one page apart.
    ''' </summary>
    Private ReadOnly Property IsExcelExport() As Boolean
        Get
            ' Each operand here is a string comparison on the request value, so a missing key and
            ' an empty value both count as no export.
            Return (mSC.Request.Item("Dorrimex" & mvarTag & "ToExcel.x") <> "")
        End Get
    End Property

    ''' <summary>
    ''' With neither a connection string nor a DataSource, only an error message is appended and
    ''' nothing is opened. Otherwise an existing connection is opened only if it is not already
    ''' open, so calling this twice is harmless.
    ''' </summary>
    Private Sub ConnectionOpen()
        If Visible And Enabled And Not InDesignMode() And (ConnectionString = "") And (mDataSource Is Nothing) Then
            mstrError.Append("ConnectionString is empty. Datasource is not set. ")
        ElseIf mvarAxConnection IsNot Nothing Then
            Try
                ' Any state other than Open, including Broken, leads to an Open call; a failure
                ' there is appended to mstrError and not rethrown.
                If mvarAxConnection.Connection.State <> ConnectionState.Open Then
                    mvarAxConnection.Connection.Open()
                End If
            Catch ex As System.Exception
                mstrError.Append(ex.ToString())
            End Try
        End If
    End Sub
    Private Sub ConnectionClose()
        ' Only closes when a connection object exists; there is no guard on its state.
        If mvarAxConnection IsNot Nothing Then
            mvarAxConnection.Connection.Close()
        End If
    End Sub

    ''' <summary>
    ''' When true, the grid's data is prepared in DataBind; when false, DataBind does nothing.
    ''' </summary>
    Public Overloads Property UseDataBinding() As Boolean
        Get
            Return mUseDataBinding
        End Get
        Set(ByVal Value As Boolean)
            mUseDataBinding = Value
        End Set
    End Property

    Public Overrides Sub DataBind()
        ' GridPrepareData is the whole data step here; the base class DataBind is not called.
        If mUseDataBinding Then
            GridPrepareData()
        End If
    End Sub


    ''' <summary>
    ''' Renders either an Excel table or the normal grid, depending on whether this grid's Excel
    ''' button was posted; exceptions are appended to mstrError.
    ''' </summary>
    Private Sub CreateOutput()
        If Visible And Enabled And Not InDesignMode() And (ConnectionString <> "" Or Not DataSource Is Nothing) Then
            Try

                If IsExcelExport Then
                    WriteExcelTable()
                Else
                    Call ElrenexDatagridRender()
                End If

            Catch ex As System.Exception
                mstrError.Append(ex.ToString())
            End Try
        End If
        ' The missing-source message is appended here as well as in ConnectionOpen, so it can
        ' reach mstrError from both paths.
        If Visible And Enabled And Not InDesignMode() And (ConnectionString = "") And (mDataSource Is Nothing) Then
            mstrError.Append("ConnectionString is empty. Datasource is not set. ")
        End If
    End Sub

    ''' <summary>
    ''' There is no HTTP context at design time, so a missing Context is treated as design mode and
    ''' the data and render steps are skipped.
    ''' </summary>
    Private Function InDesignMode()
        If Me.Context Is Nothing Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Makes grid tags unique when several grids keep the tag "1". The first grid with "1" keeps
    ''' it; each later one gets the next free number, because NextFreeTag is re-evaluated over the
    ''' whole list after each change. Example: tags "1","1","1" become "1","2","3"; tags "1","1","3"
    ''' become "1","4","3".
    ''' </summary>
    Private Sub InitializeTag()
        'Get an array of all GridDBNets on the page.
        Dim info As ControlInfo
        ' TraverseControls returns every grid of this type on the page, including this one.
        Dim arrControls As ControlInfo() = ControlUtil.TraverseControls(Me.Page, GetType(ElrenexDataGrid))

        Dim i As Integer = 0
        For Each info In arrControls
            If Not info.Control Is Nothing Then
                ' Only grids still carrying "1" are renumbered; grids with any other tag are left
                ' untouched, even if two of them share it.
                If CType(info.Control, ElrenexDataGrid).Tag = "1" Then
                    If i > 0 Then
                        Dim grid As ElrenexDataGrid
                        grid = info.Control
                        grid.Tag = NextFreeTag(arrControls).ToString
                    End If
                    i = i + 1
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns one more than the highest numeric tag found, starting from 1, so with no numeric
    ''' tags the result is 2.
    ''' </summary>
    Private Function NextFreeTag(ByVal Info() As ControlInfo) As Integer
        Dim ctlInfo As ControlInfo
        Dim highestTag As Integer = 1
        Dim gridTag As Integer
        For Each ctlInfo In Info
            If Not ctlInfo.Control Is Nothing Then
                Try
                    ' A tag that CInt cannot convert throws, and the empty Catch skips that grid,
                    ' so non-numeric tags never affect the result.
                    gridTag = CInt(DirectCast(ctlInfo.Control, ElrenexDataGrid).Tag)
                    If gridTag > highestTag Then highestTag = gridTag
                Catch
                End Try
            End If
        Next
        Return highestTag + 1
    End Function

    ''' <summary>
    ''' Reads this grid's posted state (page size, current record, SQL, form mode, sort order) from
    ''' fields named "Dorrimex" + Tag + key; the flag makes it run once per instance, so later calls
    ''' keep the first values.
    ''' </summary>
    Private Sub GetSelfRequests()
        If mbSelfRequestsSet Then Exit Sub

        ' A posted page size replaces the configured one; a value CShort cannot convert throws out
        ' of this method.
        If Trim(mSC.Request.Item("Dorrimex" & mvarTag & "maxrecords")) <> "" Then
            mvarRecordsPerPage = CShort(mSC.Request.Item("Dorrimex" & mvarTag & "maxrecords"))
        End If
        ' A page size below 1 falls back to 20. This also keeps the Mod in GetSelfPageNavRequests
        ' away from a zero divisor.
        If mvarRecordsPerPage < 1 Then mvarRecordsPerPage = 20
        ' Clearing state ignores all posted values and starts at record 1; single-record form mode
        ' is chosen only for a "FORM" display type with exactly one record per page.
        If mbClearState Then
            CurrRecord = 1
            mvarBookmark = CurrRecord
            If InStr(UCase(mvarDisplayType), "FORM") <> 0 And mvarRecordsPerPage = 1 Then
                mbFormOneDisplay = True
            End If
        Else
            If Trim(mSC.Request.Item("Dorrimex" & mvarTag & "CountRecords")) <> "" Then
                mvarCountRecords = True
            End If
            If Trim(mSC.Request.Item("Dorrimex" & mvarTag & "CurrRecord")) <> "" Then
                ' A posted current record wins; without one, the previous FromRow is used, which
                ' overrides any CurrRecord set in code.
                CurrRecord = CInt(mSC.Request.Item("Dorrimex" & mvarTag & "CurrRecord"))
            Else
                'Get Last row. If not avaliable, set to top row. Setting to toprow bypass the currrecord currently set in code
                CurrRecord = mvarFromRow
            End If
            ' Record numbers are 1-based, so zero and negative values are raised to 1.
            If CurrRecord <= 0 Then CurrRecord = 1

            If Trim(mSC.Request.Item("Dorrimex" & mvarTag & "SQL")) <> "" Then
                mvarSQL = mSC.Request.Item("Dorrimex" & mvarTag & "SQL")
            End If

            mbFormOneDisplay = False
            ' And binds tighter than Or here: "formedit" alone selects single-record display,
            ' while other modes starting with "form" need exactly one record per page.
            If CurrentMode = "formedit" Or Left(CurrentMode, 4) = "form" And mvarRecordsPerPage = 1 Then
                mbFormOneDisplay = True
            End If

            If Trim(mSC.Request.Item("Dorrimex" & mvarTag & "FormDisplay")) <> "" Then
                mVarFormDisplay = Trim(mSC.Request.Item("Dorrimex" & mvarTag & "FormDisplay"))
                ' A posted "FORMONEREC" (any case) also forces single-record display, after the
                ' mode check above.
                If UCase(mVarFormDisplay) = "FORMONEREC" Then mbFormOneDisplay = True
            End If
            If Trim(mSC.Request.Item("Dorrimex" & mvarTag & "OrderByFields")) <> "" Then
                mvarOrderByFields = Trim(mSC.Request.Item("Dorrimex" & mvarTag & "OrderByFields"))
            End If
            ' Only "true" or "false" (any case, trimmed) change the sort direction; any other
            ' value keeps the current setting.
            If LCase(Trim(mSC.Request.Item("Dorrimex" & mvarTag & "OrderByDesc"))) = "true" Then
                mvarOrderByDesc = True
            ElseIf LCase(Trim(mSC.Request.Item("Dorrimex" & mvarTag & "OrderByDesc"))) = "false" Then
                mvarOrderByDesc = False
            End If
        End If
        mbSelfRequestsSet = True
    End Sub
    ''' <summary>
    ''' Applies the posted navigation button of this grid to CurrRecord, then sets the bookmark. It
    ''' relies on mbFormOneDisplay, mvarRecordsPerPage and mvarRecordCount already being set, so
    ''' GetSelfRequests and the record count must come first.
    ''' </summary>
    Private Sub GetSelfPageNavRequests()
        If mbClearState Then
            CurrRecord = 1
            mvarBookmark = CurrRecord
        Else
            ' Image buttons post "name.x" coordinates, so a non-empty .x value means that button
            ' was clicked; only the first match in the order NEXT, PREV, FIRST, LAST is applied.
            If mSC.Request.Item("Dorrimex" & mvarTag & "NEXT.x") <> "" Then
                If mbFormOneDisplay Then
                    CurrRecord = CurrRecord + 1
                Else
                    ' In grid mode Next moves a whole page and is not capped at the record count
                    ' here; Prev moving below 1 is clamped after this block.
                    CurrRecord = CurrRecord + mvarRecordsPerPage
                End If
            ElseIf mSC.Request.Item("Dorrimex" & mvarTag & "PREV.x") <> "" Then
                If mbFormOneDisplay Then
                    CurrRecord = CurrRecord - 1
                Else
                    CurrRecord = CurrRecord - mvarRecordsPerPage
                End If
            ElseIf mSC.Request.Item("Dorrimex" & mvarTag & "FIRST.x") <> "" Then
                CurrRecord = 1
            ElseIf mSC.Request.Item("Dorrimex" & mvarTag & "LAST.x") <> "" Then
                If mbFormOneDisplay Then
                    CurrRecord = mvarRecordCount
                Else
                    Dim lastPageCount As Integer
                    ' The last page starts after the last full page. Example: 45 records, 20 per
                    ' page gives remainder 5, so CurrRecord = 45 - 5 + 1 = 41; 40 records gives
                    ' remainder 0, treated as a full page of 20, so CurrRecord = 21.
                    lastPageCount = mvarRecordCount Mod mvarRecordsPerPage
                    If lastPageCount = 0 Then lastPageCount = mvarRecordsPerPage
                    CurrRecord = mvarRecordCount - lastPageCount + 1
                End If
            End If
            ' Prev from the first page, or an empty result set on Last, would give 0 or less; the
            ' floor keeps record numbering 1-based.
            If CurrRecord <= 0 Then CurrRecord = 1
            mvarBookmark = CurrRecord
            ': If PEM is called by hyperlink to pass request for rowdisplay, then set currrecord for the row number passed
            If Len(Trim(mSC.Request.Item("Dorrimex" & mvarTag & "Bookmark"))) > 0 Then
                ' A posted bookmark replaces the one just set from CurrRecord; CInt throws on a
                ' non-numeric value.
                mvarBookmark = CInt(mSC.Request.Item("Dorrimex" & mvarTag & "Bookmark"))
                If mvarBookmark <= 0 Then mvarBookmark = 1
                ': Since event form page postback is not triggered when bookmark is requested, in case of form display, the equivalent if in page load event is executed here
                If mbFormOneDisplay Then CurrRecord = mvarBookmark
            End If
        End If
    End Sub


    ''' <summary>
    '''    Description:   Remove autoselfpostback, set single formmode and rec per page = 1</summary>
    ''' <remarks>   Cannot add samename event handler when same method been triggered for each event from eg link button</remarks>
    ''' <example>   rsaxp1.ClearState is just another method or property set method. See below.
    '''    rsaxp1.SetSelfPageNav = False</example>
    <BrowsableAttribute(False), _
    CategoryAttribute("Other"), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Property ClearState() As Boolean
        Get
            ' Read by GetSelfRequests and GetSelfPageNavRequests to skip all posted values and
            ' start at record 1.
            Return mbClearState
        End Get
        Set(ByVal Value As Boolean)
            mbClearState = True
        End Set
    End Property


    ''' <summary>
    ''' Exposes the lookup DataSet held by the grid; it has no setter, so the instance is owned by
    ''' the control.
    ''' </summary>
    <CategoryAttribute("Other"), _
    BrowsableAttribute(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property LookupDataSet() As DataSet
        Get
            Return mLookupDataSet
        End Get
    End Property

    <CategoryAttribute("Other"), _
    DescriptionAttribute("Set user interface strings in local language. English, Norwegian and German is supported. For other languages, set the appropriate string properties"), _
    EditorAttribute(GetType(Dorrimex.ElrenexUITypeEditor.LanguageControlTypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property Language() As String
        Get
            ' Returns the last code accepted by the setter.
            Return mvarLanguage
        End Get

        Set(ByVal Value As String)
            ' Only the exact, case-sensitive codes "ENG", "GER" and "NOR" are accepted; any other
            ' value leaves the language and every string array unchanged.
            Select Case Value
                Case "ENG"
                    ' Each accepted code replaces all three arrays with new ones, discarding
                    ' earlier LanguageString, LanguageBtnString or LangUpdString changes, so
                    ' Language must be set before those.
                    mvarLanguage = Value
                    ' The 12 navigation strings, 6 button strings and 4 update messages are read
                    ' by position; their order must match the key arrays further down.
                    mvarLangStrings = New String() {"Next", "Next", "Previous", "Previous", "Record", "Records", "List", "of", "First", "Last", "Records per Page", "Page"}
                    mvarLangBtnStrings = New String() {"Edit", "Save", "Close", "Add", "Delete", "Copy"}
                    mvarLangUpdStrings = New String() {"[New record saved ok]", "[Record saved ok]", "[Record deleted]", "Record WAS NOT SAVED. Fill out all required fields."}
                Case "GER"
                    mvarLanguage = Value
                    mvarLangStrings = New String() {"Nächster", "Nächste", "Vorheriger", "Vorherige", "Datensatz", "Datensätze", "Liste", "von", "Erste", "Letzter", "Datensätze pro Seite", "Seite"}
                    mvarLangBtnStrings = New String() {"Ändern", "Speichern", "Schliessen", "Hinzufügen", "Löschen", "Kopieren"}
                    mvarLangUpdStrings = New String() {"[Datensatz hinzugefügt]", "[Datensatz aktualisiert]", "[Datensatz gelöscht]", "Ein Wert ist vorgeschrieben!"}
                Case "NOR"
                    mvarLanguage = Value
                    mvarLangStrings = New String() {"Neste", "Neste", "Forrige", "Forrige", "post", "poster", "Liste", "av", "Første", "Siste", "Poster per side", "side"}
                    mvarLangBtnStrings = New String() {"Redigér", "Lagre", "Lukk", "Ny", "Slett", "Kopiér"}
                    mvarLangUpdStrings = New String() {"[Ny datapost lagret]", "[Dataposten ble lagret]", "[Dataposten ble slettet]", "Dataposten ble IKKE LAGRET. Fyll ut påkrevde verdier."}
            End Select

        End Set
    End Property

    <CategoryAttribute("Other"), _
    BrowsableAttribute(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Property LanguageString() As String
        Get
            ' Joins the array with commas and strips the final comma; an entry that itself
            ' contains a comma splits differently when the string is set back.
            Dim i As Integer
            Dim strList As String = ""
            For i = 0 To UBound(mvarLangStrings)
                strList = strList & mvarLangStrings(i) & ","
            Next i
            If strList <> "" Then strList = Left(strList, Len(strList) - 1)
            LanguageString = strList
        End Get
        Set(ByVal Value As String)
            'Turn string value into a array and assign to mvarlangstrings(12) As String
            ': Turn comma separated values into a array. Check number of values first. The string props arrays above sets the default values for the languages. Overwrite them if custom string values are set here
            Dim a As String() = Split(Value, ",")
            ' Fewer than 12 comma-separated values is rejected with a message and nothing changes;
            ' extra values past 12 are ignored.
            If UBound(a) < 11 Then
                mstrError.Append("Wrong number of strings set in the LanguageString. " & UBound(a) & " was given. The correct number of strings separated by comma is 12!<br>")
                Exit Property
            End If
            Dim x As Integer
            For x = 0 To UBound(mvarLangStrings)
                ' Values are copied by position into the existing array, so entries beyond the
                ' given values keep their current text.
                If x <= UBound(a) Then mvarLangStrings(x) = a(x)
            Next
        End Set
    End Property

    <BrowsableAttribute(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), _
    CategoryAttribute("Other")> _
    Public Property LanguageBtnString() As String
        Get
            Dim i As Integer
            Dim strList As String = ""
            ' Same comma join as LanguageString, over the button strings.
            For i = 0 To UBound(mvarLangBtnStrings)
                strList = strList & mvarLangBtnStrings(i) & ","
            Next i
            If strList <> "" Then strList = Left(strList, Len(strList) - 1)
            LanguageBtnString = strList
        End Get
        Set(ByVal Value As String)
            Dim a As String() = Split(Value, ",")
            ' Input with fewer than 5 values is rejected; otherwise values are copied by position
            ' and entries past the last given value keep their text.
            If UBound(a) < 4 Then
                mstrError.Append("Wrong number of strings set in the LanguageBtnString. " & UBound(a) & " was given. The correct number of strings separated by comma is 6!<br>")
                Exit Property
            End If
            Dim x As Integer
            For x = 0 To UBound(mvarLangBtnStrings)
                If x <= UBound(a) Then mvarLangBtnStrings(x) = a(x)
            Next
        End Set
    End Property

    <CategoryAttribute("Other"), _
    BrowsableAttribute(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Property LangUpdString() As String
        Get
            Dim i As Integer
            Dim strList As String = ""
            ' Same comma join, over the update messages.
            For i = 0 To UBound(mvarLangUpdStrings)
                strList = strList & mvarLangUpdStrings(i) & ","
            Next i
            If strList <> "" Then strList = Left(strList, Len(strList) - 1)
            LangUpdString = strList
        End Get
        Set(ByVal Value As String)
            Dim a As String() = Split(Value, ",")
            ' Input with fewer than 3 values is rejected; with exactly 3, the fourth message keeps
            ' its current text.
            If UBound(a) < 2 Then
                mstrError.Append("Wrong number of strings set in the LanguageUpdString. " & UBound(a) & " was given. The correct number of strings separated by comma is 3!<br>")
                Exit Property
            End If
            Dim x As Integer
            For x = 0 To UBound(mvarLangUpdStrings)
                If x <= UBound(a) Then mvarLangUpdStrings(x) = a(x)
            Next
        End Set
    End Property

    'Key names of the user interface strings in the .resx files and in UICustomStrings: one key for
    'each entry of the language arrays, in the order of the arrays
    Private Shared ReadOnly UILangStringKeys() As String = {"Next", "NextPlural", "Previous", "PreviousPlural", "Record", "Records", "List", "Of", "First", "Last", "RecordsPerPage", "Page"}
    ''' <summary>
    ''' Button keys in the order of mvarLangBtnStrings; SetUIStrings indexes the target array by key
    ''' position, so each key array must be no longer than its string array.
    ''' </summary>
    Private Shared ReadOnly UILangBtnStringKeys() As String = {"EditButton", "SaveButton", "CloseButton", "AddButton", "DeleteButton", "CopyButton"}
    ''' <summary>
    ''' Update keys in the order of mvarLangUpdStrings, matching the four update messages set by
    ''' Language.
    ''' </summary>
    Private Shared ReadOnly UILangUpdStringKeys() As String = {"RecordAdded", "RecordSaved", "RecordDeleted", "RequiredFieldMissing"}

    <CategoryAttribute("Other"), _
    DescriptionAttribute("Culture name (e.g. es-ES) of the user interface strings, taken from the file ElrenexDataGrid.<culture>.resx in UIResxUrl. If blank, the current UI culture of the thread is used")> _
    Public Property UICulture() As String
        Get
            ' A blank value means ApplyUIStrings falls back to the thread's current UI culture.
            Return mstrUICulture
        End Get
        Set(ByVal Value As String)
            mstrUICulture = Value
        End Set
    End Property

    <CategoryAttribute("Other"), _
    DescriptionAttribute("Folder (e.g. ~/resources/) holding the ElrenexDataGrid.<culture>.resx files with the user interface strings. Default is ~/resources/")> _
    Public Property UIResxUrl() As String
        Get
            ' Application-relative folder that ApplyUIStrings maps to a physical path; a blank
            ' value skips the .resx lookup but still applies UICustomStrings.
            Return mstrUIResxUrl
        End Get
        Set(ByVal Value As String)
            mstrUIResxUrl = Value
        End Set
    End Property

    <CategoryAttribute("Other"), _
    BrowsableAttribute(False), _
    DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property UICustomStrings() As System.Collections.Specialized.StringDictionary
        Get
            ' Read-only reference, so callers add entries to this dictionary directly; the entries
            ' are applied by ApplyUIStrings after the .resx strings.
            Return mUICustomStrings
        End Get
    End Property

    ''' <summary>
    ''' Replaces entries of the language arrays: first with the strings of the UICulture's .resx file
    ''' (ElrenexDataGrid.es-ES.resx, else ElrenexDataGrid.es.resx, in UIResxUrl), then with
    ''' UICustomStrings. Entries without a key in either keep the Language strings.
    ''' </summary>
    Private Sub ApplyUIStrings()
        ' StringDictionary stores keys in lower case, so .resx names and custom keys match the key
        ' arrays regardless of case.
        Dim strings As New System.Collections.Specialized.StringDictionary
        Dim strCulture As String = mstrUICulture
        Dim strFolder, strFile As String
        Dim node As System.Xml.XmlElement
        Dim key As String
        Try
            If strCulture = "" Then strCulture = System.Threading.Thread.CurrentThread.CurrentUICulture.Name
            If strCulture <> "" And mstrUIResxUrl <> "" Then
                ' MapPath needs the HTTP context; any failure here or while loading the XML is
                ' caught below and only appended to mstrError.
                strFolder = mSC.Server.MapPath(mstrUIResxUrl)
                strFile = System.IO.Path.Combine(strFolder, "ElrenexDataGrid." & strCulture & ".resx")
                ' Falls back from a specific culture to its neutral part. Example: "es-ES" looks
                ' for ElrenexDataGrid.es-ES.resx first, then ElrenexDataGrid.es.resx.
                If Not System.IO.File.Exists(strFile) And InStr(strCulture, "-") > 0 Then
                    strFile = System.IO.Path.Combine(strFolder, "ElrenexDataGrid." & Split(strCulture, "-")(0) & ".resx")
                End If
                If System.IO.File.Exists(strFile) Then
                    Dim doc As New System.Xml.XmlDocument
                    doc.Load(strFile)
                    ' Reads each top-level data element's name attribute and value text; a data
                    ' element without a value child is skipped.
                    For Each node In doc.DocumentElement.SelectNodes("data")
                        If Not node.SelectSingleNode("value") Is Nothing Then
                            strings(node.GetAttribute("name")) = node.SelectSingleNode("value").InnerText
                        End If
                    Next
                End If
            End If
            ' Custom strings are added after the .resx entries, so a custom string with the same
            ' key replaces the file's text.
            For Each key In mUICustomStrings.Keys
                strings(key) = mUICustomStrings(key)
            Next
            ' The field arrays are passed by reference value, so SetUIStrings writes into them
            ' directly; it should run after Language, which replaces them.
            SetUIStrings(mvarLangStrings, UILangStringKeys, strings)
            SetUIStrings(mvarLangBtnStrings, UILangBtnStringKeys, strings)
            SetUIStrings(mvarLangUpdStrings, UILangUpdStringKeys, strings)
        Catch ex As Exception
            mstrError.Append(ex.Message & " in ApplyUIStrings<br>")
        End Try
    End Sub

    ''' <summary>
    ''' For each key position i, copies the found string into arrStrings(i); keys with no entry
    ''' leave that position unchanged.
    ''' </summary>
    Private Sub SetUIStrings(ByVal arrStrings() As String, ByVal arrKeys() As String, ByVal strings As System.Collections.Specialized.StringDictionary)
        Dim i As Integer
        For i = 0 To UBound(arrKeys)
            If strings.ContainsKey(arrKeys(i)) Then arrStrings(i) = strings(arrKeys(i))
        Next
    End Sub

    <DescriptionAttribute("Will be set to a unique value automatically, but can be set manually. Must be unique, so set to " & Chr(34) & "1" & Chr(34) & "," & Chr(34) & "2" & Chr(34) & " etc for each ElrenexDataGrid instance."), _
    CategoryAttribute("Other")> _
    Public Property Tag() As String
        Get
            ' The tag is embedded in every posted field name this grid reads, so two grids on one
            ' page with the same tag read each other's values.
            Return mvarTag
        End Get
        Set(ByVal Value As String)
            ' Trimmed so that spaces around a typed value do not change the posted field names.
            mvarTag = Trim(Value)
        End Set
    End Property

    <DescriptionAttribute("Html code and text to appear below grid navigation bar. Displays a nag message on unlicensed copies."), _
    CategoryAttribute("Display options")> _
    Public Property FooterText() As String
        Get
            Return mvarFooterText
        End Get
        Set(ByVal Value As String)
            ' Without a license object, the given value is ignored: the record limit is set to 30
            ' and a fixed footer replaces the text.
            If Me.myLicense Is Nothing Then
                mvarRecordsMaxLimit = 30
                mvarFooterText = "<center><nobr><small>Powered by <a target=" & Chr(34) & "_blank" & Chr(34) & " style=" & Chr(34) & "font-family:Arial;font-size:8pt;" & Chr(34) & _
                    " href=" & Chr(34) & "http://www.gridvendor.example/datagrid" & Chr(34) & ">ElrenexDataGrid</a>&nbsp;(unlicensed copy) <a title=" & Chr(34) & "Get a license and get rid of this nag message and the 30 records limit" & Chr(34) & " target=" & Chr(34) & "_blank" & Chr(34) & " style=" & Chr(34) & "font-family:Arial;font-size:8pt;" & Chr(34) & _
                    " href=" & Chr(34) & "https://www.regnow.com/softsell/nph-softsell.cgi?item=4234-2" & Chr(34) & ">Click for license</a></small></nobr></center>"
            Else
                ' With a license, the given HTML is stored as it is.
                mvarFooterText = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Serves same purpose as the GridColumns.Width property. If both is set, GridColumns.Width takes presedence
    ''' </summary>
    <DescriptionAttribute("A comma separated list containing the width of each column"), _
    CategoryAttribute("Display options")> _
    Public Property GridCellWidths() As String
        Get
            REM If gridcolumns collection is used to assign widths, return this string from the collectio, not the deafult mvarGridCellWidths
            If Me.GridColumns.Count = 0 Then Return mvarGridCellWidths
            ' When GridColumns has entries, the stored string is ignored and the widths are joined
            ' from the columns with the final comma removed.
            Dim v As String
            Dim i As Integer
            For i = 0 To GridColumns.Count - 1
                v = v & GridColumns(i).Width & ","
            Next
            Return Left(v, v.Length - 1)
        End Get
        Set(ByVal Value As String)
            ' Stored even when GridColumns is used; it is returned again only once the collection
            ' is empty.
            mvarGridCellWidths = Value
        End Set
    End Property

    <DescriptionAttribute("Width of the default grid link index column"), _
    CategoryAttribute("Display options")> _
    Public Property GridLinkIndexWidth() As String
        Get
            Return mvarGridLinkIndexWidth
        End Get
        Set(ByVal Value As String)
            mvarGridLinkIndexWidth = Value
        End Set
    End Property

    <EditorAttribute(GetType(Dorrimex.ElrenexUITypeEditor.DisplayTypeControlTypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    DescriptionAttribute("Possible values : " & Chr(34) & "default form grid" & Chr(34) & ". Set to " & Chr(34) & "form" & Chr(34) & " if the table shall be displayed as a form only. Set to " & Chr(34) & "grid" & Chr(34) & " if the table shall be displayed as a grid only."), _
    CategoryAttribute("Display options")> _
    Public Property DisplayType() As String
        Get
            ' The GridPrepareData and GetSelfRequests methods test this value for the substring
            ' "FORM" in any case.
            Return mvarDisplayType
        End Get
        Set(ByVal Value As String)
            mvarDisplayType = Value
        End Set
    End Property

    <EditorAttribute(GetType(Dorrimex.ElrenexUITypeEditor.RowClickActionControlTypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    DescriptionAttribute("Action to take when user clicks a row. If blank string, no action is taken, if " & Chr(34) & "openform" & Chr(34) & " the form mode will be displayed when user clicks a data row in the grid"), _
    CategoryAttribute("Display options")> _
    Public Property RowClickAction() As String
        Get
            ' Stored as given; the values that are acted on are read elsewhere.
            Return mvarRowClickAction
        End Get
        Set(ByVal Value As String)
            mvarRowClickAction = Value
        End Set
    End Property

    <DescriptionAttribute("Set to true to enable mouse row roll over effect"), _
    CategoryAttribute("Display options")> _
    Public Property RowRollOverEffect() As Boolean
        Get
            Return mvarRowRollOverEffect
        End Get
        Set(ByVal Value As Boolean)
            mvarRowRollOverEffect = Value
        End Set
    End Property

    <DescriptionAttribute("Enable grid scrolling (Static Column Headers. Scrollable rows). Important: Set Column Widths, using GridCellWidths or the GridColumns collection."), _
    CategoryAttribute("Display options")> _
    Public Property Scroll() As ScrollType
        Get
            ' Returns the stored ScrollType value; ScrollHeight and ScrollBarWidth go with it.
            Return mvarScroll
        End Get
        Set(ByVal Value As ScrollType)
            mvarScroll = Value
        End Set
    End Property

    <DescriptionAttribute("Height of scrollable area. Scroll must be enabled for ScrollHeight to have any effect"), _
    CategoryAttribute("Display options")> _
    Public Property ScrollHeight() As String
        Get
            Return mvarScrollHeight
        End Get
        Set(ByVal Value As String)
            mvarScrollHeight = Value
        End Set
    End Property

    <DescriptionAttribute("Width of scrollbar column. Default is blank letting the browser trying to establish best setting"), _
    CategoryAttribute("Display options")> _
    Public Property ScrollBarWidth() As String
        Get
            Return mvarScrollBarWidth
        End Get
        Set(ByVal Value As String)
            mvarScrollBarWidth = Value
        End Set
    End Property

    <DescriptionAttribute("A list containing the width in pixels of each column. Only 2 widths can be specified here (i.e. width of field name column, width of value column)"), _
    CategoryAttribute("Display options")> _
    Public Property FormCellWidths() As String
        Get
            ' Stored as given; the description allows two widths, one for the field name column
            ' and one for the value column.
            Return mvarFormCellWidths
        End Get
        Set(ByVal Value As String)
            mvarFormCellWidths = Value
        End Set
    End Property

    <DescriptionAttribute("Set to False to hide the column (field) names header"), _
    CategoryAttribute("Display options")> _
    Public Property DisplayHeader() As Boolean
        Get
            Return mvarDisplayHeader
        End Get
        Set(ByVal Value As Boolean)
            mvarDisplayHeader = Value
        End Set
    End Property


    <DescriptionAttribute("Set to True to display the current SQL statement in a box above the grid"), _
    CategoryAttribute("Display options")> _
    Public Property DisplayDebug() As Boolean
        Get
            ' Only stored here; whether the SQL box is shown depends on the render code.
            Return mbDisplayDebug
        End Get
        Set(ByVal Value As Boolean)
            mbDisplayDebug = Value
        End Set
    End Property

    <DescriptionAttribute("Set to False to hide handled exceptions (error messages)."), _
    CategoryAttribute("Display options")> _
    Public Property DisplayErrorMessage() As Boolean
        Get
            ' Errors are still collected in mstrError; this flag only controls whether they are
            ' shown.
            Return mbDisplayErrorMessage
        End Get
        Set(ByVal Value As Boolean)
            mbDisplayErrorMessage = Value
        End Set
    End Property

    <DescriptionAttribute("Set to False to Hide the Excel icon for exporting data in Excel format"), _
    CategoryAttribute("Data Export")> _
    Public Property DisplayExcelIcon() As Boolean
        Get
            ' Only the icon's visibility is stored here; the export itself is started by the
            ' ToExcel field checked in IsExcelExport.
            Return mbDisplayExcelIcon
        End Get
        Set(ByVal Value As Boolean)
            mbDisplayExcelIcon = Value
        End Set
    End Property

End Class
End Namespace
