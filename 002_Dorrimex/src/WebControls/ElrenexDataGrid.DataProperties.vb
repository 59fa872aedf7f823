' Declares the data-related designer properties of ElrenexDataGrid: where rows come from (SQL
' text, a stored procedure, or an external DataSource/DataMember), how editing and export behave,
' and which columns show, sort, wrap or get custom cell content. Most setters only store a field
' that rendering and query code elsewhere in the class reads. Several act at once: DataSource and
' DataMember rebuild the column collections, SQL decides whether its text is a stored procedure,
' and ConnectionString creates a DBConnection and detects the database engine. Many list
' properties have two modes: while GridColumns or FormViewColumns is empty they return the raw
' string last assigned, and once columns exist they rebuild the list from the column objects.
' ConnectionString has to be set before SQL names a stored procedure and before StoredProcCommand
' is assigned.
Imports System
Imports System.Text
Imports System.Data
Imports System.Data.OleDb
Imports System.IO
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace WebControls

Partial Public Class ElrenexDataGrid
Inherits WebControl
   Implements IPostBackDataHandler
   Implements IPostBackEventHandler

   <Description("Apply data cell formatting (set via GridFormatCellFunction) to the Excel export"), _
    Category("Data Export")> _
   Public Property ApplyCellFormattingToExcel() As Boolean
      Get
         Return mbApplyCellFormattingToExcel
      End Get
      Set(ByVal Value As Boolean)
         mbApplyCellFormattingToExcel = Value
      End Set
   End Property

   <Description("The name of the encoding to use when exporting data. Should match the data encoding in the data source. E.g. iso-8859-1"), _
    Category("Data Export")> _
   Public Property DataExportEncoding() As String
      Get
         Return mDataExportEncoding
      End Get
      Set(ByVal Value As String)
         mDataExportEncoding = Value
      End Set
   End Property

   ''' <summary>
   ''' The getter falls back to "DataExport" while nothing is stored. The setter trims the value and
   ''' removes every period, so " my.file.xls " is stored as "myfilexls", which keeps a caller from
   ''' supplying an extension.
   ''' </summary>
   <Description("Excel export file name. Do not use extension"), _
    Category("Data Export")> _
   Public Property ExcelFileName() As String
      Get
         If mstrExcelFileName = String.Empty Then
            Return "DataExport"
         End If
         Return mstrExcelFileName
      End Get
      Set(ByVal Value As String)
         mstrExcelFileName = Replace(Trim(Value), ".", "")
      End Set
   End Property

   ''' <summary>
   ''' Assigning a source marks it as external and runs auto-discovery. It then rebuilds the form
   ''' column collections only in form display mode outside an Excel export, and rebuilds the grid
   ''' collections in every other case. DataMember should therefore be set before DataSource if the
   ''' columns must come from a specific table.
   ''' </summary>
   <Bindable(False), _
    Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Description("The Data Source used for the Grid (and Form View Mode) if SQL should not be used."), _
    Category("Data")> _
   Public Property DataSource() As Object
      Get
         Return mDataSource
      End Get
      Set(ByVal Value As Object)
         mDataSource = Value
         mDataSourceExternal = True
         DoAutoDiscoverDataSource()
         If IsExcelExport Then
            InitializeGridColumnCollections()
         ElseIf mDisplayAsForm Then
            InitializeFormColumnCollections()
         Else
            InitializeGridColumnCollections()
         End If
      End Set
   End Property

   ''' <summary>
   ''' Unlike DataSource, this setter leaves the column collections alone during an Excel export.
   ''' Outside an export it rebuilds them for the current display mode.
   ''' </summary>
   <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False), _
    Category("Data"), _
    Description("The name of the Table used in the grid when a DataSet is used as a datasource."), _
    Bindable(False)> _
   Public Property DataMember() As String
      Get
         Return mDataMember
      End Get
      Set(ByVal Value As String)
         mDataMember = Value
         DoAutoDiscoverDataSource()
         If Not IsExcelExport Then
            If mDisplayAsForm Then
               InitializeFormColumnCollections()
            Else
               InitializeGridColumnCollections()
            End If
         End If
      End Set
   End Property

   ''' <summary>
   ''' Several list properties below check this collection's Count: while it is zero they return
   ''' their stored raw string, and once it is filled they derive the list from the columns.
   ''' </summary>
   <Category("Other"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
   Public ReadOnly Property GridColumns() As DataColumnCollection
      Get
         Return mColumns
      End Get
   End Property

   <Category("Other"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
   Public ReadOnly Property FormViewColumns() As DataColumnCollection
      Get
         Return mFormViewColumns
      End Get
   End Property

   ''' <summary>
   ''' The setter cleans the text with axUtil.CleanCommand and then classifies it. Any trimmed text
   ''' longer than 7 characters that does not start with "SELECT " (case-insensitive) is treated as
   ''' a stored procedure name.
   ''' </summary>
   <Description("The main SQL SELECT statement for this grid and form. For stored procedures, just type in the Stored Procedure name."), _
    Category("Data")> _
   Public Property SQL() As String
      Get
         Return mvarSQL
      End Get
      Set(ByVal Value As String)
         mvarSQL = axUtil.CleanCommand(Value)
         mbIsStoredProcedure = False
         ' "sp_GetOrders" (12 characters) becomes a stored procedure, and "SELECT * FROM t" does
         ' not. Text of 7 characters or fewer is never classified as a procedure, whatever it
         ' contains.
         If Len(Trim(mvarSQL)) > 7 AndAlso Left(UCase(Trim(mvarSQL)), 7) <> "SELECT " Then
            mbIsStoredProcedure = True
            mvarStoredProcCommand = New OleDbCommand()
            ' Without a connection the command is still created with its text and type, but it has
            ' no Connection. The problem is only reported through mstrError, and nothing is
            ' thrown.
            If mvarAxConnection Is Nothing Then
               mstrError.Append("Database connection does not exist.")
               If Len(Trim(ConnectionString)) = 0 Then
                  mstrError.Append("Connection string is not set! Set Connection string to a valid OLEDB connection string before setting SQL=Stored Procedure Name!")
               End If
            Else
               mvarStoredProcCommand.Connection = mvarAxConnection.Connection
            End If
            mvarStoredProcCommand.CommandText = mvarSQL
            mvarStoredProcCommand.CommandType = CommandType.StoredProcedure
         End If
      End Set
   End Property

   ''' <summary>
   ''' Stored exactly as given, without the CleanCommand step that SQL, FormSQL and EditSQL apply.
   ''' </summary>
   <Category("Data"), _
    Description("If the automatic internal record count query fails or if a manually entered record count query is preferred, specify a complete SELECT COUNT(*) FROM etc. here")> _
   Public Property CountSQL() As String
      Get
         Return mvarCountSQL
      End Get
      Set(ByVal Value As String)
         mvarCountSQL = Value
      End Set
   End Property

   ''' <summary>
   ''' The getter falls back to SQL when no form statement was set. Setting it clears both form
   ''' formatting flags, so any earlier True values for them are lost and must be set again
   ''' afterwards.
   ''' </summary>
   <Description("The SQL statement that should be used for the form display. Defaults to SQL"), _
    Category("Data")> _
   Public Property FormSQL() As String
      Get
         If mvarFormSQL <> "" Then
            Return mvarFormSQL
         End If
         Return SQL
      End Get
      Set(ByVal Value As String)
         mvarFormSQL = axUtil.CleanCommand(Value)
         mbApplyCellFormattingToForm = False
         mbApplyColFormattingToForm = False
      End Set
   End Property

   ''' <summary>
   ''' Resolves through a chain: the explicit EditSQL, else FormSQL, else SQL. With only SQL
   ''' assigned, all three return the same text.
   ''' </summary>
   <Description("Default is the same as FormSql (or just the normal sql) but can be set here if the other sql statements does not contain updateable queries or of they select include functions not suitable for use when editing. Note that ElrenexDataGrid removes the WHERE clause spefied in the SQL when editing and replaces it with a query containg the primary keys for the table. All updates are based on primary keys"), _
    Category("Data")> _
   Public Property EditSQL() As String
      Get
         If mvarEditSQL <> "" Then
            Return mvarEditSQL
         End If
         Return FormSQL
      End Get
      Set(ByVal Value As String)
         mvarEditSQL = axUtil.CleanCommand(Value)
      End Set
   End Property

   ''' <summary>
   ''' Stored raw, without CleanCommand.
   ''' </summary>
   <Category("Data"), _
    Description("Required if Delete records should be supported. Typically just set it to ""DELETE FROM tablename"". ElrenexDataGrid fills in the where clause automatically.")> _
   Public Property DeleteSQL() As String
      Get
         Return mvarDeleteSQL
      End Get
      Set(ByVal Value As String)
         mvarDeleteSQL = Value
      End Set
   End Property

   ''' <summary>
   ''' When myLicense is Nothing, the assigned value is ignored. The limit is forced to 30 and the
   ''' footer text is replaced with a fixed notice. Only with a license object present is the value
   ''' stored.
   ''' </summary>
   <Category("Data"), _
    Description("Set an absolute limit on how many rows the grid should handle (e.g. to restrict output to 10 pages of 10 records, set RecordsMaxLimit=100 and RecordsPerPage=10")> _
   Public Property RecordsMaxLimit() As Integer
      Get
         Return mvarRecordsMaxLimit
      End Get
      Set(ByVal Value As Integer)
         If myLicense Is Nothing Then
            mvarRecordsMaxLimit = 30
            mvarFooterText = "<center><nobr><small>Powered by <a target=""_blank"" style=""font-family:Arial;font-size:8pt;"" href=""http://www.gridvendor.example/axpdatagrid"">ElrenexDataGrid</a>&nbsp;(unlicensed copy) <a title=""Get a license and get rid of this nag message and the 30 records limit"" target=""_blank"" style=""font-family:Arial;font-size:8pt;"" href=""https://www.regnow.com/softsell/nph-softsell.cgi?item=4234-2"">Click for license</a></small></nobr></center>"
         Else
            mvarRecordsMaxLimit = Value
         End If
      End Set
   End Property

   ''' <summary>
   ''' Blank or whitespace-only values are ignored entirely, so the previous connection string and
   ''' DBConnection stay in place. Each non-blank value creates a new DBConnection.
   ''' </summary>
   <Category("Data"), _
    Description("An OleDB database connection string")> _
   Public Property ConnectionString() As String
      Get
         Return mvarConnectionString
      End Get
      Set(ByVal Value As String)
         If Trim(Value) <> String.Empty Then
            mvarConnectionString = Value
            mvarAxConnection = New DBConnection()
            mvarAxConnection.Connection.ConnectionString = mvarConnectionString
            ' The engine is detected from the provider name, case-insensitively: Jet 4.0 maps to
            ' ACCESS, SQLOLEDB to MSSQL and ORAOLEDB to ORACLE. With any other provider,
            ' DatabaseEngine is left as the new DBConnection sets it.
            If InStr(UCase(mvarConnectionString), "MICROSOFT.JET.OLEDB.4.0") > 0 Then
               mvarAxConnection.DatabaseEngine = "ACCESS"
            ElseIf InStr(UCase(mvarConnectionString), "SQLOLEDB") > 0 Then
               mvarAxConnection.DatabaseEngine = "MSSQL"
            ElseIf InStr(UCase(mvarConnectionString), "ORAOLEDB") > 0 Then
               mvarAxConnection.DatabaseEngine = "ORACLE"
            End If
            mfMyConnection = True
         End If
      End Set
   End Property

   ''' <summary>
   ''' Assigning a command marks the grid as using a stored procedure and binds the command to the
   ''' current connection. AxConnection must therefore be non-Nothing at that point. Parameters can
   ''' also be added to the command returned by the getter after SQL has been set to a procedure
   ''' name.
   ''' </summary>
   <Category("Data"), _
    Description("OleDbCommand. If a stored procedure name is set in the SQL property, the stored procedure parameters can be set here afterwards."), _
    Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
   Public Property StoredProcCommand() As OleDbCommand
      Get
         Return mvarStoredProcCommand
      End Get
      Set(ByVal Value As OleDbCommand)
         mvarStoredProcCommand = Value
         mbIsStoredProcedure = True
         mvarStoredProcCommand.Connection = mvarAxConnection.Connection
      End Set
   End Property

   <Description("Number of records in the recordset. If the number of records is known in advance (i.e. a read-only table), this property can be set manually and will be displayed. The net result is that tables will be displayed quicker as no counting has to be performed."), _
    Category("Data")> _
   Public Property RecordCount() As Integer
      Get
         Return mvarRecordCount
      End Get
      Set(ByVal Value As Integer)
         mvarRecordCount = Value
      End Set
   End Property

   <Category("Data"), _
    Description("Count and display the total number of records in the query.")> _
   Public Property CountRecords() As Boolean
      Get
         Return mvarCountRecords
      End Get
      Set(ByVal Value As Boolean)
         mvarCountRecords = Value
      End Set
   End Property

   ''' <summary>
   ''' Replacing this object does not update StoredProcCommand's connection or DatabaseEngine
   ''' detection. Those are set only by the SQL, StoredProcCommand and ConnectionString setters.
   ''' </summary>
   <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Browsable(False)> _
   Public Property AxConnection() As DBConnection
      Get
         Return mvarAxConnection
      End Get
      Set(ByVal Value As DBConnection)
         mvarAxConnection = Value
      End Set
   End Property

   ''' <summary>
   ''' With no pattern set, the getter returns the current culture's short date pattern in upper
   ''' case, e.g. "M/d/yyyy" becomes "M/D/YYYY".
   ''' </summary>
   <Description("Set this field to a valid Oracle Date Pattern if the primary field is an Oracle Date field. E.g. OracleDatePattern=""DD.MM.YYYY HH24:MI:SS"""), _
    Category("Data Edit")> _
   Public Property OracleDatePattern() As String
      Get
         If mstrOracleDatePattern = String.Empty Then
            Return UCase(System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern)
         End If
         Return mstrOracleDatePattern
      End Get
      Set(ByVal Value As String)
         mstrOracleDatePattern = Value
      End Set
   End Property

   ''' <summary>
   ''' The value is stored trimmed and upper-cased, so later checks can compare against upper-case
   ''' keywords. If "ALL" appears anywhere, " ADD UPDATE DELETE" is appended, so "all" is stored as
   ''' "ALL ADD UPDATE DELETE" and each individual option is also present.
   ''' </summary>
   <Editor(GetType(Dorrimex.ElrenexUITypeEditor.EditOptionsControlTypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    Category("Data Edit"), _
    Description("Set to : ""all"" to enable updates, add and delete. Set to one or more of ""update delete add"" to enable individual edit types. Add the option ""noview"" if clicking on a grid link should take the user directly to edit form. A data form view will then not be displayed.")> _
   Public Property EditOptions() As String
      Get
         Return mstrEditOptions
      End Get
      Set(ByVal Value As String)
         mstrEditOptions = Trim(UCase(Value))
         If InStr(1, mstrEditOptions, "ALL") > 0 Then
            mstrEditOptions &= " ADD UPDATE DELETE"
         End If
      End Set
   End Property

   <Description("A comma separated list of primary key names for the table beeing edited. Required if editing is enabled."), _
    Category("Data Edit")> _
   Public Property EditPrimaryKeys() As String
      Get
         Return mstrEditPrimaryKeys
      End Get
      Set(ByVal Value As String)
         mstrEditPrimaryKeys = Value
      End Set
   End Property

   <Category("Data Edit"), _
    Description("Set to True to allow updates of primary key fields. Default is False.")> _
   Public Property IsPrimaryKeysUpdateable() As Boolean
      Get
         Return mbIsPrimaryKeysUpdateable
      End Get
      Set(ByVal Value As Boolean)
         mbIsPrimaryKeysUpdateable = Value
      End Set
   End Property

   <Description("Comma separated list of specifications, one entry for each primary key (if table has combined key). Control if primary keys are autoincrement or require a separate sql statement (eg for Oracle Sequences) If a primary key field is an autoincrement field (Identity in MS SQL), set EditNewPKStatement=""autoincrement"". For Oracle using sequences, specify an SQL. E.g. objElrenexDataGrid.EditNewPKStatement = ""SELECT SEQ_TEST.NextVal FROM DUAL"""), _
    Category("Data Edit")> _
   Public Property EditNewPKStatement() As String
      Get
         Return mstrEditNewPKStatement
      End Get
      Set(ByVal Value As String)
         mstrEditNewPKStatement = Value
      End Set
   End Property

   <Category("Data Edit"), _
    Description("If set, the user will get a confirmation question containing this string when clicking Delete button.")> _
   Public Property EditConfirmDeleteString() As String
      Get
         Return mstrEditConfirmDeleteString
      End Get
      Set(ByVal Value As String)
         mstrEditConfirmDeleteString = Value
      End Set
   End Property

   <Category("Data Edit"), _
    Description("List of field names (or column numbers) that is read only.")> _
   Public Property EditFieldsReadOnly() As String
      Get
         Return mvarEditFieldsReadOnly
      End Get
      Set(ByVal Value As String)
         mvarEditFieldsReadOnly = Value
      End Set
   End Property

   <Category("Data Edit"), _
    Description("Set to False if you want ElrenexDataGrid to create the necessary Forms and user interface, but NOT do any database updating. You can then handle the form requests yourself for custom database updates.")> _
   Public Property EditPerformUpdates() As Boolean
      Get
         Return mbEditPerformUpdates
      End Get
      Set(ByVal Value As Boolean)
         mbEditPerformUpdates = Value
      End Set
   End Property

   <Category("Data Edit"), _
    Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Description("Set to True to show the posted values (what the user typed) in the edit form instead of the values read from the database, e.g. after a failed custom validation.")> _
   Public Property ShowPostedValues() As Boolean
      Get
         Return mbShowPostedFieldValues
      End Get
      Set(ByVal Value As Boolean)
         mbShowPostedFieldValues = Value
      End Set
   End Property

   <Category("Data Edit"), _
    Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Description("The message shown beside the form buttons after a record is saved or deleted. Html code is allowed")> _
   Public Property UpdateMessage() As String
      Get
         Return mstrUpdateMessage
      End Get
      Set(ByVal Value As String)
         mstrUpdateMessage = Value
      End Set
   End Property

   ''' <summary>
   ''' Setting this also overwrites UpdateMessage. A later assignment to UpdateMessage replaces the
   ''' error markup.
   ''' </summary>
   <Category("Data Edit"), _
    Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Description("An error message shown beside the form buttons (in the update error style), e.g. after a failed custom validation. Html code is allowed")> _
   Public Property UpdateErrorMessage() As String
      Get
         Return mstrUpdateErrorMessage
      End Get
      Set(ByVal Value As String)
         mstrUpdateErrorMessage = Value
         ' Shown where the grid shows its own update messages, in the same error style.
         mstrUpdateMessage = "&nbsp;<span class=""AXDBUpdateErrorMessage"">" & Value & "</span>&nbsp;"
      End Set
   End Property

   <Category("Data Display"), _
    Description("Text shown in a row above the grid or form. Html code is allowed")> _
   Public Property HeaderText() As String
      Get
         Return mstrHeaderText
      End Get
      Set(ByVal Value As String)
         mstrHeaderText = Value
      End Set
   End Property

   ''' <summary>
   ''' Stored trimmed, so " * " is kept as "*".
   ''' </summary>
   <Description("Set to * to enable data record copying function for all columns (except primary keys). If only some columns should be copied, supply a comma separated list of column names."), _
    Category("Data Edit")> _
   Public Property CopyFields() As String
      Get
         Return mstrCopyFields
      End Get
      Set(ByVal Value As String)
         mstrCopyFields = Trim(Value)
      End Set
   End Property

   ''' <summary>
   ''' Returns the first entry of marrEditLookup whose first comma-separated item matches FieldName,
   ''' ignoring case. Entries without a comma are skipped. For "countryid", an entry
   ''' "CountryID,SELECT ..." is returned whole, and with no match the result is "".
   ''' </summary>
   Public ReadOnly Property EditLookupAsString(ByVal FieldName As String) As String
      Get
         On Error GoTo ErrorHandler
         Dim arrItem() As String
         Dim currUBound As Integer
         Dim i As Integer
         EditLookupAsString = ""
         ' UBound raises an error when the lookup array was never allocated. That case is turned
         ' into an upper bound of -1, so the loop does not run and "" is returned.
         On Error Resume Next
         currUBound = UBound(marrEditLookup)
         If Err.Number > 0 Then
            currUBound = -1
         End If
         ' From here on, errors are no longer trapped by a handler.
         On Error GoTo 0
         For i = 0 To currUBound
            arrItem = Split(marrEditLookup(i), ",")
            If UBound(arrItem) > 0 Then
               If LCase(FieldName) = LCase(arrItem(0)) Then
                  EditLookupAsString = marrEditLookup(i)
                  Exit Property
               End If
            End If
         Next
         Exit Property
' Appends the error text and the loop state to mstrError. The property then returns whatever was
' assigned so far, normally "".
ErrorHandler:
         mstrError.Append(Err.Description & " in EditLookupAsString. currUBound=" & currUBound & "i=" & i & "<br>")
      End Get
   End Property

   <Category("Data Edit"), _
    Description("Text appearing after a required field. Html code is allowed")> _
   Public Property RequiredFieldIndicator() As String
      Get
         Return mvarStrRequiredFieldIndicator
      End Get
      Set(ByVal Value As String)
         mvarStrRequiredFieldIndicator = Value
      End Set
   End Property

   ''' <summary>
   ''' Once grid columns exist, the getter ignores the stored string and joins the column captions,
   ''' e.g. captions Name and City give "Name,City". The setter only stores the raw string.
   ''' </summary>
   <Category("Data Display"), _
    Description("List of column names to appear in the grid or form header. If not specified, the query field names will be used.")> _
   Public Property GridDisplayFieldNames() As String
      Get
         If GridColumns.Count = 0 Then
            Return mvarGridDisplayFieldNames
         End If
         Dim i As Integer
         Dim strList As String
         For i = 0 To GridColumns.Count - 1
            strList = strList & GridColumns(i).Caption & ","
         Next
         ' Count is at least 1 here, so there is always a trailing comma to cut.
         Return Left(strList, strList.Length - 1)
      End Get
      Set(ByVal Value As String)
         mvarGridDisplayFieldNames = Value
      End Set
   End Property

   ''' <summary>
   ''' Same two-mode behaviour as GridDisplayFieldNames, but based on the form view columns.
   ''' </summary>
   <Description("List of column names to appear in the form header."), _
    Category("Data Display")> _
   Public Property FormDisplayFieldNames() As String
      Get
         If FormViewColumns.Count = 0 Then
            Return mvarFormDisplayFieldNames
         End If
         Dim i As Integer
         Dim strList As String
         For i = 0 To FormViewColumns.Count - 1
            strList = strList & FormViewColumns(i).Caption & ","
         Next
         Return Left(strList, strList.Length - 1)
      End Get
      Set(ByVal Value As String)
         mvarFormDisplayFieldNames = Value
      End Set
   End Property

   ''' <summary>
   ''' When columns exist, the getter lists non-sortable columns as 1-based numbers: if columns 0
   ''' and 2 are not sortable, the result is "1,3".
   ''' </summary>
   <Description("List of column numbers or column names where the user should NOT be able to sort the table. Set to * to disable sorting for all columns"), _
    Category("Data Display")> _
   Public Property GridColsNoSort() As String
      Get
         If GridColumns.Count = 0 Then
            Return mvarGridColsNoSort
         End If
         Dim i As Integer
         Dim strList As String = String.Empty
         For i = 0 To GridColumns.Count - 1
            If Not GridColumns(i).IsSortable Then
               strList = strList & (i + 1).ToString() & ","
            End If
         Next
         ' Any non-empty list is at least two characters ("1,"), so this test separates "no
         ' entries" from "some entries".
         If strList.Length > 1 Then
            Return Left(strList, strList.Length - 1)
         End If
         Return ""
      End Get
      Set(ByVal Value As String)
         mvarGridColsNoSort = Value
      End Set
   End Property

   <Description("The relative or absolute URL to the directory where the navigation bar gif files are stored."), _
    Category("Display options")> _
   Public Property ImageDir() As String
      Get
         Return mvarImageDir
      End Get
      Set(ByVal Value As String)
         mvarImageDir = Value
      End Set
   End Property

   ''' <summary>
   ''' The value is stored in mvarGridCellsNoBr, the same field GridCellsNoBr uses. When columns
   ''' exist, the getter returns 1-based numbers of columns whose Wrap is False.
   ''' </summary>
   <Category("Data Display"), _
    Description("List of column numbers (e.g. ""1,2,5"" or ""*"" = all columns) or column names where the column should not wrap.")> _
   Public Property GridColsNoWrap() As String
      Get
         If GridColumns.Count = 0 Then
            Return mvarGridCellsNoBr
         End If
         Dim i As Integer
         Dim strList As String = String.Empty
         For i = 0 To GridColumns.Count - 1
            If Not GridColumns(i).Wrap Then
               strList = strList & (i + 1).ToString() & ","
            End If
         Next
         If strList.Length > 1 Then
            Return Left(strList, strList.Length - 1)
         End If
         Return ""
      End Get
      Set(ByVal Value As String)
         mvarGridCellsNoBr = Value
      End Set
   End Property

   ''' <summary>
   ''' Reads and writes go through GridColsNoWrap, so both names always show the same value.
   ''' </summary>
   <Description("Kept for backward compatibility. Corresponds to GridColsNoWrap"), _
    Category("Data Display")> _
   Public Property GridCellsNoBr() As String
      Get
         Return GridColsNoWrap
      End Get
      Set(ByVal Value As String)
         GridColsNoWrap = Value
      End Set
   End Property

   ''' <summary>
   ''' Each assignment also stores the value as text ("True" or "False") in mvarOrgOrderByDesc.
   ''' </summary>
   <Category("Data Display"), _
    Description("Set to True if the OrderByFields property should be sorted in descending order")> _
   Public Property OrderByDesc() As Boolean
      Get
         Return mvarOrderByDesc
      End Get
      Set(ByVal Value As Boolean)
         mvarOrderByDesc = Value
         mvarOrgOrderByDesc = CStr(Value)
      End Set
   End Property

   ''' <summary>
   ''' Each assignment writes the same string to both mvarOrderByFields and mvarOrgOrderByFields.
   ''' </summary>
   <Category("Data Display"), _
    Description("List of field names (or column numbers) used to order the table")> _
   Public Property OrderByFields() As String
      Get
         Return mvarOrderByFields
      End Get
      Set(ByVal Value As String)
         mvarOrderByFields = Value
         mvarOrgOrderByFields = Value
      End Set
   End Property

   <Category("Data Display"), _
    Description("Display a sequential number in column 1 for each record. As default this column will be used as a hyperlink to the form page.")> _
   Public Property GridDisplayIndex() As Boolean
      Get
         Return mvarGridDisplayIndex
      End Get
      Set(ByVal Value As Boolean)
         mvarGridDisplayIndex = Value
      End Set
   End Property

   ''' <summary>
   ''' 0 makes the index column the link. 1 up to the column count picks that grid column instead.
   ''' </summary>
   <Description("0 : use auto number index as hyperlink to form. 1..no of columns : use specified grid column as hyperlink to form"), _
    Category("Data Display")> _
   Public Property GridLinkIndex() As Integer
      Get
         Return mvarGridLinkIndex
      End Get
      Set(ByVal Value As Integer)
         mvarGridLinkIndex = Value
      End Set
   End Property

   ''' <summary>
   ''' A non-blank value resizes marrPrevSupValue to axUtil.NumItemInStringList(Value, ",") + 1.
   ''' ReDim without Preserve clears any values held earlier. A blank value leaves the array
   ''' untouched.
   ''' </summary>
   <Category("Data Display"), _
    Description("List of field numbers where duplicate values will be supressed (not displayed).")> _
   Public Property GridFieldsSupressDup() As String
      Get
         Return mvarGridFieldsSupressDup
      End Get
      Set(ByVal Value As String)
         mvarGridFieldsSupressDup = Value
         If Trim(Value) <> "" Then
            ReDim marrPrevSupValue(axUtil.NumItemInStringList(Value, ",") + 1)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Without columns, the getter rejoins the stored pieces with commas. With columns, it emits
   ''' "index,content" pairs using 0-based column indexes, e.g. "2,&lt;b&gt;#Name#&lt;/b&gt;".
   ''' </summary>
   <Description("Syntax : (column number),(cell content),(column number),(cell content),.... (cell content) : legal HTML code or text. Data fields should be enclosed in a set of # characters."), _
    Category("Data Display")> _
   Public Property GridFreeFormatCell() As String
      Get
         Dim i As Integer
         Dim strRet As String
         Dim j As Integer
         Dim strList As String
         If GridColumns.Count = 0 Then
            strRet = ""
            If Trim(mvarGridFreeFormatCellIdx) <> "" Then
               For i = 0 To UBound(marrGridFreeCell)
                  strRet = strRet & marrGridFreeCell(i) & ","
               Next
            End If
            If Len(strRet) > 0 Then
               strRet = Left(strRet, Len(strRet) - 1)
            End If
            Return strRet
         End If
         strList = String.Empty
         For j = 0 To GridColumns.Count - 1
            If GridColumns(j).FreeFormatCell <> String.Empty Then
               strList = strList & j.ToString() & "," & GridColumns(j).FreeFormatCell & ","
            End If
         Next
         If strList.Length > 1 Then
            Return Left(strList, strList.Length - 1)
         End If
         Return ""
      End Get
      Set(ByVal Value As String)
         ' The value is split on mstrCellColumnDelimiter into alternating column numbers and
         ' contents. The even positions are collected into mvarGridFreeFormatCellIdx: with a comma
         ' delimiter, "2,A,4,B" gives the index list "2,4".
         marrGridFreeCell = Split(Value, mstrCellColumnDelimiter)
         Dim i As Integer
         For i = 0 To UBound(marrGridFreeCell)
            If i Mod 2 = 0 Then
               If i = 0 Then
                  mvarGridFreeFormatCellIdx = marrGridFreeCell(i)
               Else
                  mvarGridFreeFormatCellIdx = mvarGridFreeFormatCellIdx & "," & marrGridFreeCell(i)
               End If
            End If
         Next
      End Set
   End Property

   ''' <summary>
   ''' Before columns exist, the lookup is delegated to GridFreeCellExists and GetFreeCellStringRaw.
   ''' Afterwards, column 0 always yields an empty string, and any other number indexes GridColumns
   ''' directly.
   ''' </summary>
   Public ReadOnly Property GridFreeFormatCellByCol(ByVal Column As Integer) As String
      Get
         If GridColumns.Count = 0 Then
            If GridFreeCellExists(Column) Then
               Return GetFreeCellStringRaw(Column)
            End If
            Return ""
         End If
         If Column = 0 Then
            Return String.Empty
         End If
         Return GridColumns(Column).FreeFormatCell
      End Get
   End Property

   ''' <summary>
   ''' This is the class's default property, so obj(3) reads the entry for column 3.
   ''' </summary>
   <Category("Data Display"), _
    Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    Description("")> _
   Default Public ReadOnly Property GridFormatCellFunction(ByVal Column As Integer) As String
      Get
         Dim idx As Integer
         If GridColumns.Count = 0 Then
            If GridFormatCellExists(Column) Then
               ' marrGridFormatCell holds alternating number and function pairs, so the function
               ' text for list position p sits at index p*2-1. For p = 2 that is index 3.
               idx = axUtil.ItemInStringList(mvarGridFormatCellIdx, CStr(Column)) * 2 - 1
               Return marrGridFormatCell(idx)
            End If
            Return ""
         End If
         Dim i As Integer
         Dim strList As String = String.Empty
         For i = 0 To GridColumns(Column).FormatCellFunction.Length - 1
            strList = strList & "(" & i & "): " & GridColumns(Column).FormatCellFunction
         Next
         Return strList
      End Get
   End Property

   ''' <summary>
   ''' Once form columns exist, the getter lists the 0-based indexes of visible columns, so a
   ''' 1-based list assigned earlier can read back shifted by one.
   ''' </summary>
   <Description("List of column (field) numbers or column names to be displayed in the form."), _
    Category("Data Display")> _
   Public Property FormFieldsShow() As String
      Get
         If FormViewColumns.Count = 0 Then
            Return mvarFormFieldsShow
         End If
         Dim i As Integer
         Dim strList As String = String.Empty
         For i = 0 To FormViewColumns.Count - 1
            If FormViewColumns(i).Visible Then
               strList = strList & i.ToString() & ","
            End If
         Next
         If strList.Length > 1 Then
            Return Left(strList, strList.Length - 1)
         End If
         Return ""
      End Get
      Set(ByVal Value As String)
         mvarFormFieldsShow = Value
      End Set
   End Property

   ''' <summary>
   ''' The counterpart of FormFieldsShow: lists 0-based indexes of form columns whose Visible is
   ''' False, and "" when all are visible.
   ''' </summary>
   <Description("List of column (field) numbers or names that should not be displayed in the form."), _
    Category("Data Display")> _
   Public Property FormFieldsHide() As String
      Get
         If FormViewColumns.Count = 0 Then
            Return mvarFormFieldsHide
         End If
         Dim i As Integer
         Dim strList As String = String.Empty
         For i = 0 To FormViewColumns.Count - 1
            If Not FormViewColumns(i).Visible Then
               strList = strList & i.ToString() & ","
            End If
         Next
         If strList.Length > 1 Then
            Return Left(strList, strList.Length - 1)
         End If
         Return ""
      End Get
      Set(ByVal Value As String)
         mvarFormFieldsHide = Value
      End Set
   End Property

   ''' <summary>
   ''' Once grid columns exist, the getter returns the 0-based indexes of visible grid columns,
   ''' while GridColsNoSort and GridColsNoWrap report 1-based numbers. Before that, the raw assigned
   ''' string is returned.
   ''' </summary>
   <Category("Data Display"), _
    Description("List of column (field) numbers or column names to be displayed in the grid.")> _
   Public Property GridFieldsShow() As String
      Get
         If GridColumns.Count = 0 Then
            Return mvarGridFieldsShow
         End If
         Dim i As Integer
         Dim strList As String = String.Empty
         For i = 0 To GridColumns.Count - 1
            If GridColumns(i).Visible Then
               strList = strList & i.ToString() & ","
            End If
         Next
         ' A single visible column 0 gives "0,", whose length of 2 passes this check, so it is
         ' returned as "0".
         If strList.Length > 1 Then
            Return Left(strList, strList.Length - 1)
         End If
         Return ""
      End Get
      Set(ByVal Value As String)
         mvarGridFieldsShow = Value
      End Set
   End Property

End Class

End Namespace
