#Region "Imports"
Imports System
Imports System.Collections.Specialized
Imports System.ComponentModel.Design
Imports System.Configuration
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.ComponentModel
Imports Dorrimex.Internal.AxUtil
Imports System.Text
Imports Dorrimex.WebControls.Design

#End Region

Namespace WebControls

    ''' <summary>
    ''' ElrenexDataGrid
    ''' A web data grid, updatable, and with extensive links and presentation functionalities
    ''' </summary>
    <DefaultProperty("ConnectionString"), _
    LicenseProvider(GetType(Dorrimex.Internal.MyLicenseProvider)), _
    Designer(GetType(ElrenexDataGridDesigner), GetType(IDesigner)), _
    ToolboxData("<{0}:ElrenexDataGrid runat=server></{0}:ElrenexDataGrid>")> _
    Partial Public Class ElrenexDataGrid
        Inherits WebControl
        Implements IPostBackEventHandler, IPostBackDataHandler

#Region "Custom form controls event handling"

        ' Here all events raised during server side validation / record update will be raised for 
        ' reacting to custom validations and performing any additional record processing

        <DescriptionAttribute("Raised when the Delete button is clicked")> _
        Public Event DeleteClick As EventHandler
        <DescriptionAttribute("Raised when the Edit button is clicked or just when the grid is displaying a form for updating a data record, e.g. as a result of moving to next record using the navigation buttons when already in edit mode.")> _
        Public Event EditClick As EventHandler

        ''' <summary>
        ''' (optional to use - use only if you implement custom record validation)
        ''' Raised before validating and updating an EXISTING record during UPDATE operation.
        ''' - Use to cancell further validation and processing instruct not to update the record
        ''' </summary>
        Public Event BeforeUpdateRecord As BeforeUpdateRecordEventHandler

        ''' <summary>
        ''' (optional to use - use only if you implement custom record validation)
        ''' Raised after validating and updating an EXISTING record during UPDATE operation
        ''' - Use to cancell current record update operation and to display any warning or error message
        ''' - Use for example to change the value of properties like UpdateGridAfterUpdate, 
        '''   UpdateFormAfterUpdate (unless CurrentMode attribute is set to "formupdate"), 
        '''   UpdatePKAfterInsert or GridFieldsHide (more options available)
        ''' </summary>
        Public Event AfterUpdateRecord As AfterUpdateRecordEventHandler

        ''' <summary>
        ''' (optional to use - use only if you implement custom record validation)
        ''' Raised before validating and inserting a NEW record during INSERT operation.
        ''' - Use to cancell further validation and processing instruct not to insert the record
        ''' </summary>
        Public Event BeforeInsertRecord As BeforeInsertRecordEventHandler

        ''' <summary>
        ''' (optional to use - use only if you implement custom record validation)
        ''' Raised after validating and inserting a NEW record during INSERT operation
        ''' - Use to cancell current record insert operation and to display any warning or error message
        ''' - Use for example to change the value of properties like UpdateGridAfterInsert, 
        '''   UpdateFormAfterInsert (unless CurrentMode attribute is set to "formadd" or "", which is the default), 
        '''   UpdatePKAfterInsert or GridFieldsHide (more options available)
        ''' </summary>
        Public Event AfterInsertRecord As AfterInsertRecordEventHandler

        ''' <summary>
        ''' (optional to use - use only if you implement custom record validation)
        ''' Raised before validating and deleting a data record during DELETE operation 
        ''' - Use to cancell further validation and processing instruct not to delete the record
        ''' </summary>
        Public Event BeforeDeleteRecord As BeforeDeleteRecordEventHandler

        ''' <summary>
        ''' (optional to use - use only if you implement custom record validation)
        ''' Raised after validating and deleting a data record during DELETE operation 
        ''' - Use to cancell current record deletion and to display any warning or error message
        ''' - Use for example to hide grid fields by using GridFieldsHide or GridFieldsShow
        '''   If you want to also redirect the user to another page, you can call the 
        '''   RedirectDeleteAfterDeleteToGridOnly() method.
        ''' </summary>
        Public Event AfterDeleteRecord As AfterDeleteRecordEventHandler

        ''' <summary>
        ''' (optional to use)
        ''' Raised when the Add button is clicked - no argument is passed.
        ''' (This happens only when CurrentMode attribute is set to "formadd" to show a new empty form
        ''' when clicking the Add button on an empty grid after all records are deleted, for example.
        ''' In all other cases, the form is displayed directly on the Add button click without rising this event). 
        ''' </summary>
        <DescriptionAttribute("Raised when the Add button is clicked (a new empty data form is displayed)")> _
        Public Event AddClick As EventHandler

        ''' <summary>
        ''' (optional to use)
        ''' Raised when the Insert (Save) button is clicked for a new data record
        ''' (modes: "formadd", "formcopy", "gridadd", "gridcopy").
        ''' Use in Grid modes (gridadd, gridcopy) to set default properties for the newly inserted record.
        ''' </summary>
        <DescriptionAttribute("Raised when the Save button is clicked for a new data record")> _
        Public Event InsertClick As EventHandler

        ''' <summary>
        ''' (optional to use)
        ''' Raised when the Update (Save) button is clicked for an existing data record
        ''' (modes: "formedit" or just "edit").
        ''' Use to set default properties during the updating of existing record.
        ''' </summary>
        <DescriptionAttribute("Raised when the Save button is clicked for an existing data record")> _
        Public Event UpdateClick As EventHandler

        ''' <summary>
        ''' (optional to use)
        ''' Raised when the Copy button is clicked for pre-populating an INSERT form with the 
        ''' (mode: "formcopy" - when the grid is in mode "formedit" or "gridcopy" - when the grid is in mode "gridedit").
        ''' Use to set default properties during this post-populating fields with new 
        ''' </summary>
        <DescriptionAttribute("Raised when the Copy button is clicked (a data form containing data from current record is displayed)")> _
        Public Event CopyClick As EventHandler

        <DescriptionAttribute("Raised when the First button of the navigation bar is clicked")> _
        Public Event FirstClick As EventHandler
        <DescriptionAttribute("Raised when the Last button of the navigation bar is clicked")> _
        Public Event LastClick As EventHandler
        <DescriptionAttribute("Raised when the Next button of the navigation bar is clicked")> _
        Public Event NextClick As EventHandler
        <DescriptionAttribute("Raised when the Previous button of the navigation bar is clicked")> _
        Public Event PreviousClick As EventHandler
        <DescriptionAttribute("Raised when the List button of the navigation bar is clicked (the form goes back to the grid)")> _
        Public Event ListClick As EventHandler
        <DescriptionAttribute("Raised when the Close button of the edit form is clicked")> _
        Public Event CloseClick As EventHandler

        ''' <summary>
        ''' (optional to use)
        ''' Raised when a data row of the grid is clicked. e is a RowClickEventArgs whose
        ''' PrimaryKeyValues holds the row's EditPrimaryKeys values, joined by commas (without
        ''' EditPrimaryKeys, the value of the first data column).
        ''' Grid rows post back on a click only when this event has a handler.
        ''' </summary>
        <DescriptionAttribute("Raised when a grid row is clicked (e is a RowClickEventArgs with the row's primary key values)")> _
        Public Event SelectRowClick As EventHandler

        <DescriptionAttribute("Raised just before the grid is rendered")> _
        Public Event BeforeGridRender As BeforeGridRenderEventHandler
        <DescriptionAttribute("Raised just before the data form (view mode) is rendered")> _
        Public Event BeforeFormViewRender As BeforeFormViewRenderEventHandler
        <DescriptionAttribute("Raised just before the edit form is rendered")> _
        Public Event BeforeFormEditRender As BeforeFormEditRenderEventHandler

#End Region

        Public EditFields As New EditFieldsCollection
        Public UpdateFields As New DbUpdateFieldsCollection

        Private mbSelfRequestsSet As Boolean = False

        Private axUtil As New Dorrimex.Internal.AxUtil

        Private myLicense As System.ComponentModel.License = Nothing

        Private mfMyConnection As Boolean
        Private mSC As HttpContext
        Private DBSchemaTable As DataTable

        Private mDataSource As Object
        Private mDataMember As String = String.Empty
        Private mDataSourceExternal As Boolean
        Private mUseDataBinding As Boolean = False

        ' Collections of the columns and the url links data of this grid
        Private mColumns As DataColumnCollection
        Private mFormViewColumns As DataColumnCollection

        ' Buffer for the current data view
        Private mCurrentDataView As DataView

        'Buffer variable holding the grid HTML
        Private mRenderBuffer As StringBuilder

        'Buffer variable holding possible errors encountered during grid processing

        'Array to keep track of current data grid column values (used in resolving recurring grid cell values)
        Private marrPrevSupValue() As String

        'Array used to store different free format string for each grid cell
        Private marrGridFreeCell() As String
        Private mvarGridFreeFormatCellIdx As String

        'Array used to store different format for each grid cell based on cell value
        Private marrGridFormatCell() As String
        Private mvarGridFormatCellIdx As String

        'Array used to store different html tag attributes for each grid cell based on cell value
        Private marrGridColAttributes() As String
        Private mvarGridColAttributesIdx As String

        'Array used to store different html tag attributes for each grid column heading
        Private marrGridColHeadAttributes() As String
        Private mvarGridColHeadAttributesIdx As String

        'Variables for storing Microsoft Excel export settings
        Private mstrExcelFileName As String
        Private mbApplyCellFormattingToExcel As Boolean
        Private mDataExportEncoding As String

        'Variables for storing database specific information
        Private mvarAxConnection As DBConnection
        Private mvarSQL As String
        Private mvarCountSQL As String
        Private mstrOracleDatePattern As String = String.Empty

        'Variables for storing data edit information
        Private mstrEditOptions As String
        Private mstrEditPrimaryKeys As String
        Private mbIsPrimaryKeysUpdateable As Boolean = False
        Private mstrEditPKValDelimiter As String = "#axpc#"
        ''' <summary>
        ''' This length is worked out once, when the object is built, from the starting delimiter
        ''' ("#axpc#" gives 6). Any code that gives mstrEditPKValDelimiter another value must set
        ''' this length again too.
        ''' </summary>
        Private mstrEditPKValDelimiterLen As Integer = Len(mstrEditPKValDelimiter)
        Private mstrCopyFields As String = ""
        Private mstrEditNewPKStatement As String
        Private mvarEditFieldsReadOnly As String
        Private mstrEditConfirmDeleteString As String
        Private mbEditPerformUpdates As Boolean
        Private mvarEditSQL As String
        Private mvarDeleteSQL As String
        Private marrEditLookup() As String
        Private mvarStrRequiredFieldIndicator As String
        Private mstrUpdateMessage As String
        Private mstrUpdateErrorMessage As String = ""
        Private mstrHeaderText As String = ""
        Private mbShowPostedFieldValues As Boolean

        'Variables used for storing row currently displayed in grid
        Private CurrRecord As Integer = 1
        Private mvarBookmark As Integer = 1
        Private mvarCurrPKValuesRequest As String

        'Variable use to show only one record in Form style display
        Private mVarFormDisplay As String

        'Variables for internal display of grid as form
        Private mbIsStoredProcedure As Boolean

        'Variables used to store information to execute stored procedure
        Private mvarStoredProcCommand As System.Data.OleDb.OleDbCommand

        'Variables for storing information related to form column lookup processing
        Private mLookupDataSet As DataSet

        'Variables needed for storing language parameters
        Private L_NEXT As Integer = 0
        Private L_NEXT_PLURAL As Integer = 1
        Private L_PREV As Integer = 2
        Private L_PREV_PLURAL As Integer = 3
        Private L_RECORD As Integer = 4
        Private L_RECORDS As Integer = 5
        Private L_LIST As Integer = 6
        Private L_OF As Integer = 7
        Private L_FIRST As Integer = 8
        Private L_LAST As Integer = 9
        Private L_RECPERPAGE As Integer = 10
        Private L_PAGE As Integer = 11

        Private LB_EDIT As Integer = 0
        Private LB_SAVE As Integer = 1
        Private LB_CLOSE As Integer = 2
        Private LB_ADD As Integer = 3
        Private LB_DELETE As Integer = 4
        Private LB_COPY As Integer = 5

        Private LU_ADD As Integer = 0
        Private LU_UPD As Integer = 1
        Private LU_DEL As Integer = 2
        Private LU_MISSINGREQUIREDFIELD As Integer = 3

        Private mvarLanguage As String
        Private mvarLangBtnStrings() As String
        Private mvarLangUpdStrings() As String

        'Variables used to take the language strings from .resx files and custom strings
        Private mstrUICulture As String = ""
        Private mstrUIResxUrl As String = "~/resources/"
        Private mUICustomStrings As New StringDictionary

        'Variables used to store formatting settings
        Private mvarCountRecords As Boolean

        Private mvarDisplayNavBar As String

        Private mvarScroll As ScrollType = ScrollType.None
        Private mvarScrollHeight As String = "250px"
        Private mvarScrollBarWidth As String = ""

        Private mvarRowRollOverEffect As Boolean
        Private mvarRowClickAction As String

        Private mvarDisplayHeader As Boolean
        Private mvarConnectionString As String

        Private mvarRecordsMaxLimit As Integer

        Private mvarOrgOrderByFields As String
        Private mvarOrgOrderByDesc As String

        Private mvarGridFieldsHide As String
        Private mvarGridFieldsShow As String
        Private mvarGridFieldsSupressDup As String
        Private mvarGridCellWidths As String
        Private mvarTableTags As String
        Private mvarTHTags As String
        Private mvarTDTags As String
        Private mvarTDOddTags As String
        Private mvarTDEvenTags As String

        Private mvarGridTableTag As String
        Private mvarGridTRTag As String
        Private mvarGridTREvenTag As String
        Private mvarGridTROddTag As String
        Private mvarGridTDTag As String
        Private mvarGridTDEvenTag As String
        Private mvarGridTDOddTag As String

        Private mvarGridLinkIndex As Integer
        Private mvarGridLinkIndexWidth As String = "16px"
        Private mvarGridDisplayIndex As Boolean

        Private mvarGridCellsNoBr As String
        Private mvarGridColsNoSort As String
        Private mvarGridDisplayFieldNames As String
        Private mvarFormDisplayFieldNames As String
        Private mvarFormCellWidths As String
        Private mvarFormFieldsHide As String
        Private mvarFormFieldsShow As String

        Private mvarFormTableTag As String
        Private mvarFormTDTag As String

        Private mvarFormSQL As String
        Private mvarFooterText As String
        Private mstrDataFieldDelimiter As String
        Private mstrCellColumnDelimiter As String

        Private mbDisplayRecordsPerPageSelect As Boolean
        Private mstrRecordsPerPageOptions As String
        Private mstrRecordsPerPageSelectPlacement As String

        Private mvarMemoFieldLimit As Integer
        Private mbApplyCellFormattingToForm As Boolean
        Private mbApplyColFormattingToForm As Boolean
        Private mbDisplayDebug As Boolean
        Private mbDisplayErrorMessage As Boolean = True

        ' Form Mode Variables
        Private mCurrentRecord As DataTable
        Private arrFormFieldName() As String
        Private arrFormFieldType() As String

        Private mbClearState As Boolean
        Private mstrMode As String
        Private mbFormEdit As Boolean

        ' True if Insert Select statement is performing database Insert
        Private mbInsert As Boolean

        ' True if Delete command is performing database Delete
        Private mbDelete As Boolean

        ' True if Update command is performing database Update
        Private mbUpdate As Boolean

        Private mbAbortCommandExecution As Boolean = False

        Private Const invalidNewAutonumberPK As String = "-99999999"
        ''' <summary>
        ''' The record starts with the invalidNewAutonumberPK value, meaning no new autonumber key
        ''' has been read yet. Test against the constant, not the literal, so that both stay the
        ''' same.
        ''' </summary>
        Private mNewAutonumberPK As String = invalidNewAutonumberPK

        ' Data related to retrieval
        Private mIsEOF As Boolean
        Private mRecordSetSQL As String = String.Empty

        ' Data reader variables
        Private mReader As OleDbDataReader
        Private mbRead As Boolean

#Region "Private Methods"

        ''' <summary>
        ''' The On... methods are overridable. A subclass that overrides one without calling the
        ''' base method stops that event from reaching the page's handlers.
        ''' </summary>
        Protected Overridable Sub OnBeforeDeleteRecord(ByVal e As UpdateRecordEventArgs)

            RaiseEvent BeforeDeleteRecord(Me, e)

        End Sub

        Protected Overridable Sub OnAfterDeleteRecord(ByVal e As UpdateRecordEventArgs)

            RaiseEvent AfterDeleteRecord(Me, e)

        End Sub

        Protected Overridable Sub OnBeforeInsertRecord(ByVal e As UpdateRecordEventArgs)

            RaiseEvent BeforeInsertRecord(Me, e)

        End Sub

        Protected Overridable Sub OnAfterInsertRecord(ByVal e As UpdateRecordEventArgs)

            RaiseEvent AfterInsertRecord(Me, e)

        End Sub

        Protected Overridable Sub OnBeforeUpdateRecord(ByVal e As UpdateRecordEventArgs)

            RaiseEvent BeforeUpdateRecord(Me, e)

        End Sub

        Protected Overridable Sub OnAfterUpdateRecord(ByVal e As UpdateRecordEventArgs)

            RaiseEvent AfterUpdateRecord(Me, e)

        End Sub

        Protected Overridable Sub OnUpdateClick(ByVal e As EventArgs)

            RaiseEvent UpdateClick(Me, e)

        End Sub

        Protected Overridable Sub OnInsertClick(ByVal e As EventArgs)

            RaiseEvent InsertClick(Me, e)

        End Sub

        Protected Overridable Sub OnAddClick(ByVal e As EventArgs)

            RaiseEvent AddClick(Me, e)

        End Sub

        Protected Overridable Sub OnCopyClick(ByVal e As EventArgs)

            RaiseEvent CopyClick(Me, e)

        End Sub

        Protected Overridable Sub OnDeleteClick(ByVal e As EventArgs)

            RaiseEvent DeleteClick(Me, e)

        End Sub

        Protected Overridable Sub OnEditClick(ByVal e As EventArgs)

            RaiseEvent EditClick(Me, e)

        End Sub

        Protected Overridable Sub OnFirstClick(ByVal e As EventArgs)

            RaiseEvent FirstClick(Me, e)

        End Sub

        Protected Overridable Sub OnLastClick(ByVal e As EventArgs)

            RaiseEvent LastClick(Me, e)

        End Sub

        Protected Overridable Sub OnNextClick(ByVal e As EventArgs)

            RaiseEvent NextClick(Me, e)

        End Sub

        Protected Overridable Sub OnPreviousClick(ByVal e As EventArgs)

            RaiseEvent PreviousClick(Me, e)

        End Sub

        Protected Overridable Sub OnListClick(ByVal e As EventArgs)

            RaiseEvent ListClick(Me, e)

        End Sub

        Protected Overridable Sub OnCloseClick(ByVal e As EventArgs)

            RaiseEvent CloseClick(Me, e)

        End Sub

        Protected Overridable Sub OnSelectRowClick(ByVal e As RowClickEventArgs)

            RaiseEvent SelectRowClick(Me, e)

        End Sub

        Protected Overridable Sub OnBeforeGridRender(ByVal e As EventArgs)

            RaiseEvent BeforeGridRender(Me, e)

        End Sub

        Protected Overridable Sub OnBeforeFormViewRender(ByVal e As EventArgs)

            RaiseEvent BeforeFormViewRender(Me, e)

        End Sub

        Protected Overridable Sub OnBeforeFormEditRender(ByVal e As EventArgs)

            RaiseEvent BeforeFormEditRender(Me, e)

        End Sub

#End Region

#Region "Rendering"

        ''' <summary>
        ''' CreateOutput must fill mRenderBuffer before either branch, because both branches only
        ''' write what is in the buffer.
        ''' </summary>
        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)

            'Generate and render database fields and data in grid cells
            CreateOutput()

            'If Excel export parameter wasn't passed to control, render contents to page
            If Not IsExcelExport Then
                writer.Write(mRenderBuffer.ToString)
                If mstrError.Length > 0 And mbDisplayErrorMessage Then
                    ' Each ". " becomes a comma and a line break, so "Bad key. No rows" shows as
                    ' "Bad key,<br>No rows".
                    writer.WriteLine("<br><div class=""AXDBErrorMessage"">" + mstrError.ToString.Replace(". ", ",<br>") + "</div>")
                End If
            Else
                'If Excel export was requested, convert results HTML to an Excel sheet
                If mstrError.Length > 0 And mbDisplayErrorMessage Then
                    writer.WriteLine("<br><div class=""AXDBErrorMessage"">" + mstrError.ToString.Replace(". ", ",<br>") + "</div>")
                Else
                    ' Clearing content and headers removes any page HTML and headers already
                    ' buffered, so the download holds only the grid.
                    mSC.Response.ClearContent()
                    mSC.Response.ClearHeaders()
                    If DataExportEncoding <> String.Empty Then
                        ' GetEncoding throws on an encoding name it does not know. An empty
                        ' setting falls back to the server's default ANSI code page.
                        mSC.Response.ContentEncoding = System.Text.Encoding.GetEncoding(DataExportEncoding)
                    Else
                        mSC.Response.ContentEncoding = System.Text.Encoding.Default
                    End If
                    mSC.Response.ContentType = "application/vnd.ms-excel"
                    mSC.Response.AddHeader("content-disposition", "attachment; filename=" + ExcelFileName + ".xls")

                    writer.Write(mRenderBuffer.ToString)
                    mSC.Response.Flush()
                    ' Response.End stops the request, so no other part of the page gets into the
                    ' spreadsheet file.
                    mSC.Response.End()
                    mSC.Response.Close()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Each line ends with CRLF, both in the page and in the exported sheet.
        ''' </summary>
        Private Sub RenderOutputLine(ByVal Value As String)
            RenderOutput(Value & vbCrLf)
        End Sub

        ''' <summary>
        ''' All output is collected here and only written out in RenderContents. Calls made after
        ''' rendering has started have no effect.
        ''' </summary>
        Private Sub RenderOutput(ByVal Value As String)
            mRenderBuffer.Append(Value)
        End Sub

#End Region

#Region "Initialization"

        'Creates a DataGrid instance
        Public Sub New()
            MyBase.New()

            mColumns = New DataColumnCollection
            mFormViewColumns = New DataColumnCollection
            mstrEditOptions = ""
            mstrEditPrimaryKeys = ""
            mstrEditNewPKStatement = ""
            mstrEditConfirmDeleteString = ""
            mvarEditFieldsReadOnly = ""
            mstrUpdateMessage = ""
            mvarStrRequiredFieldIndicator = ""
            mvarDisplayType = ""
            mvarTableTags = ""
            mvarFormTableTag = ""
            mvarGridTableTag = ""
            mvarFormTDTag = ""
            mvarDisplayNavBar = ""
            mvarDisplayNavBarTextOptions = ""
            mvarGridFieldsShow = ""
            mvarGridFieldsHide = ""
            mvarFormFieldsHide = ""
            mvarFormFieldsShow = ""
            mvarGridFieldsSupressDup = ""
            mvarTDTags = ""
            mvarTDOddTags = ""
            mvarTDEvenTags = ""
            mvarTHTags = ""
            mvarGridTRTag = ""
            mvarGridTREvenTag = ""
            mvarGridTROddTag = ""
            mvarGridTDTag = ""
            mvarGridTDOddTag = ""
            mvarGridTDEvenTag = ""
            mvarFormCellWidths = ""
            mvarGridCellWidths = ""
            mvarOrderByFields = ""
            mvarOrgOrderByFields = ""
            mvarOrgOrderByDesc = False
            mvarEditSQL = ""
            mvarDeleteSQL = ""
            mvarFormSQL = ""
            mvarSQL = ""
            mvarCountSQL = ""
            mvarGridCellsNoBr = ""
            mvarGridColsNoSort = ""
            mvarGridDisplayFieldNames = ""
            mvarFormDisplayFieldNames = ""
            mvarRowRollOverEffect = False
            mvarRowClickAction = ""
            mvarFromRow = 1
            mvarGridFreeFormatCellIdx = ""
            mvarGridFormatCellIdx = ""
            mvarGridColAttributesIdx = ""
            mvarGridColHeadAttributesIdx = ""
            mstrDataFieldDelimiter = "#"
            mstrCellColumnDelimiter = ","
            mvarDisplayNavBarTextOptions = "both"
            mstrRecordsPerPageOptions = ""
            mstrRecordsPerPageSelectPlacement = "top"
            Language = "ENG"
            ' The context is taken when the control is created. All request and response access
            ' goes through it, and it is Nothing when no request is running.
            mSC = HttpContext.Current
            ' These are starting capacities only; the builders grow as needed.
            mstrError = New StringBuilder(String.Empty, 1000)
            mRenderBuffer = New StringBuilder(String.Empty, 100000)
            mvarLanguage = "ENG"
            mbEditPerformUpdates = True
            mvarCountRecords = True
            mvarGridDisplayIndex = True
            mfMyConnection = False
            mbApplyCellFormattingToForm = True
            mbApplyColFormattingToForm = True
            mbDisplayDebug = False
            mvarGridLinkIndex = 0
            mvarRecordsPerPage = 20
            mvarMemoFieldLimit = -1
            mvarRecordsMaxLimit = 1000000
            mbDisplayExcelIcon = True
            mbApplyCellFormattingToExcel = False
            mstrExcelFileName = String.Empty
            mDataExportEncoding = String.Empty
            mvarRecordCount = -1
            mvarDisplayNavBarFirstLastBtn = True
            mvarDisableNavBarLastPageBtn = False
            mvarDisplayHeader = True
            mvarOrderByDesc = False
            mvarTag = "1"
            mvarImageDir = "../gfx/"
            mbDisplayRecordsPerPageSelect = True
            mbClearState = False
            mLookupDataSet = New DataSet

            Try
                ' If validation throws, the record limit drops from 1000000 to 30 and a footer
                ' text is set. The catch takes any exception, not just a licence failure.
                myLicense = System.ComponentModel.LicenseManager.Validate(GetType(ElrenexDataGrid), Me)
            Catch
                mvarRecordsMaxLimit = 30
                mvarFooterText = "<center><nobr><small>Powered by <a target=""_blank"" style=""font-family:Arial;font-size:8pt;"" href=""http://www.gridvendor.example/products/datagrid"">ElrenexDataGrid</a>&nbsp;(unlicensed copy) <a title=""Get a license and get rid of this nag message and the 30 records limit"" " & _
                "target=""_blank"" style=""font-family:Arial;font-size:8pt;"" href=""https://www.regnow.com/softsell/nph-softsell.cgi?item=YOUR_ITEM_ID"">Click for license</a></small></nobr></center>"
            End Try

        End Sub

        Private Sub ElrenexDataGrid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' The language strings of UICulture (.resx in UIResxUrl) and UICustomStrings.
            ApplyUIStrings()

            ' The tag is set up before the grid, because RenderInitialize builds its request field
            ' names from mvarTag.
            InitializeTag()
            InitializeGrid()

            ' Data is only prepared here when data binding is not in use.
            If Not mUseDataBinding Then
                GridPrepareData()
            End If

            ' A clicked grid row posts its primary key values in "RowClick" (__axprowclick). It is
            ' raised here, after this grid's data is prepared (a data-bound grid prepares it later,
            ' in DataBind), so that a handler's ClearState or mode reaches the grids that load
            ' after this one before they read the request.
            If mSC.Request("Dorrimex" & mvarTag & "RowClick") <> "" Then
                Dim eRow As New RowClickEventArgs
                eRow.PrimaryKeyValues = mSC.Request("Dorrimex" & mvarTag & "RowClick")
                OnSelectRowClick(eRow)
            End If

        End Sub

        'Verifies that requirements are met before rendering the grid
        Private Sub InitializeGrid()
            ' Init grid only if proper conditions here
            If Visible _
                    And Me.Enabled _
                    And Not InDesignMode() _
                    And (Me.ConnectionString <> "" Or Not Me.DataSource Is Nothing) Then

                ' Register startup script once per page
                If Not Me.Page.IsClientScriptBlockRegistered("ElrenexDataGridScript") Then
                    Me.Page.RegisterClientScriptBlock("ElrenexDataGridScript", GetClientJavaScript())
                End If

                RenderInitialize()

                'Check if an event has been raised internally
                GetSelfRequests()

                'CurrentMode="Form" or only one record per page means form style display
                If (InStr(UCase(mvarDisplayType), "FORM") <> 0) Or _
                                    (mbFormOneDisplay) Or _
                                    (mvarRecordsPerPage = 1 And InStr(UCase(mvarDisplayType), "DEFAULT") <> 0) Then
                    mDisplayAsForm = True
                Else
                    mDisplayAsForm = False
                End If

            End If

        End Sub

        'Reads Grid configuration parameters and initializes default values
        Private Sub RenderInitialize()

            ' These defaults fill only empty settings, so values set by the page before Load are
            ' kept.
            If mvarStrRequiredFieldIndicator = "" Then mvarStrRequiredFieldIndicator = "&nbsp;*&nbsp;"
            If mvarDisplayType = "" Then mvarDisplayType = "default"
            If mvarTableTags = "" Then mvarTableTags = "border=""0"" cellspacing=""0"""
            If mvarFormTableTag = "" Then mvarFormTableTag = ""

            'Default setting for navigation bar: bottom
            If mvarDisplayNavBar = "" Then mvarDisplayNavBar = "bottom"

            'Default setting for Data field value delimeter is #
            If mstrDataFieldDelimiter = "" Then mstrDataFieldDelimiter = "#"
            If mstrCellColumnDelimiter = "" Then mstrCellColumnDelimiter = ","

            If mstrRecordsPerPageOptions = "" Then
                mstrRecordsPerPageOptions = "5,10,20,30,40,50,100,200"
            End If

            If mstrRecordsPerPageSelectPlacement = "" Then
                mstrRecordsPerPageSelectPlacement = "top"
            End If

            ' When mbClearState is set, the request is not read, and the mode flags keep the
            ' values they already had.
            If Not mbClearState Then
                ' The request field names join "Dorrimex", mvarTag and a suffix. With the default
                ' tag "1" the key field is "Dorrimex1PK" and the edit flag is "Dorrimex1FormEdit".
                ' Two grids on one page need different tags, or each will read the other's fields.
                mvarCurrPKValuesRequest = HttpUtility.UrlDecode(Trim(mSC.Request("Dorrimex" & mvarTag & "PK")))

                'Set Config vars if any edit action is detected
                If Len(Trim(mSC.Request("Dorrimex" & mvarTag & "FormEdit"))) > 0 Or CurrentMode = "formedit" Then mbFormEdit = True Else mbFormEdit = False
                ' Either of the two add fields starts an add.
                If Len(Trim(mSC.Request("Dorrimex" & mvarTag & "FormAdd"))) > 0 Or Len(Trim(mSC.Request("Dorrimex" & mvarTag & "FormAddG"))) > 0 Then mbFormAdd = True Else mbFormAdd = False
                If Len(Trim(mSC.Request("Dorrimex" & mvarTag & "FormCopy"))) > 0 Then mbFormCopy = True Else mbFormCopy = False
                If Len(Trim(mSC.Request("Dorrimex" & mvarTag & "FormDelete"))) > 0 Then mbDelete = True Else mbDelete = False
                If Len(Trim(mSC.Request("Dorrimex" & mvarTag & "FormInsert"))) > 0 Then mbInsert = True Else mbInsert = False
                If Len(Trim(mSC.Request("Dorrimex" & mvarTag & "FormUpdate"))) > 0 Then mbUpdate = True Else mbUpdate = False
                ' Saving or deleting keeps the control in edit mode, so the edit form is still
                ' used while the change is made.
                If (mbUpdate) Or (mbInsert) Or (mbDelete) Then mbFormEdit = True
            End If

        End Sub

#End Region

#Region "IPostBackDataHandler"

        ''' <summary>
        ''' Always returning True makes ASP.NET call RaisePostDataChangedEvent every time it calls
        ''' this method. The button events depend on that.
        ''' </summary>
        Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Return True
        End Function

        Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseButtonClickedEvents()
        End Sub

        Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent

        End Sub

#Region "Button and internally drived posting events"

        'Raises specific form action based on currently driven API request
        Private Sub RaiseButtonClickedEvents()

            'Check if update request
            If mbUpdate Then

                If mbInsert Then
                    'Database Insert button has been pressed Call the InsertClick procedure
                    OnInsertClick(System.EventArgs.Empty)

                Else
                    'Database Update button has been pressed Call the UpdateClick procedure
                    OnUpdateClick(System.EventArgs.Empty)

                End If

            Else

                If mbDelete Then
                    'Database Delete button has been pressed Call the DeleteClick procedure
                    OnDeleteClick(System.EventArgs.Empty)

                Else

                    If mbFormAdd Then
                        'Database Add button has been pressed Call the AddClick procedure
                        OnAddClick(System.EventArgs.Empty)

                    Else

                        If mbFormCopy Then
                            'Database Copy button has been pressed Call the CopyClick procedure
                            OnCopyClick(System.EventArgs.Empty)

                        Else

                            ' mbFormEdit is also true whenever CurrentMode is "formedit". So in
                            ' that mode EditClick is raised on every postback that carries no
                            ' other action.
                            If mbFormEdit Then
                                'Database Edit button has been pressed Call the EditClick procedure
                                OnEditClick(System.EventArgs.Empty)
                            End If

                        End If
                    End If
                End If
            End If

            ' Navigation bar buttons: the image buttons post their name with .x appended; the List
            ' link posts "LIST" and the edit form's Close button posts "FormView".
            If mSC.Request("Dorrimex" & mvarTag & "NEXT.x") <> "" Then
                OnNextClick(System.EventArgs.Empty)
            ElseIf mSC.Request("Dorrimex" & mvarTag & "PREV.x") <> "" Then
                OnPreviousClick(System.EventArgs.Empty)
            ElseIf mSC.Request("Dorrimex" & mvarTag & "FIRST.x") <> "" Then
                OnFirstClick(System.EventArgs.Empty)
            ElseIf mSC.Request("Dorrimex" & mvarTag & "LAST.x") <> "" Then
                OnLastClick(System.EventArgs.Empty)
            ElseIf mSC.Request("Dorrimex" & mvarTag & "LIST") <> "" Then
                OnListClick(System.EventArgs.Empty)
            ElseIf mSC.Request("Dorrimex" & mvarTag & "FormView") <> "" Then
                OnCloseClick(System.EventArgs.Empty)
            End If

        End Sub

#End Region

#End Region

    End Class

End Namespace
