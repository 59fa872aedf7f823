' Holds the grid's private paging, display and language state, turns one data-reader column into
' display text, and builds the HTML navigation bar row from that shared state. GetStdNavBar reads
' fields such as the record count, row range, records per page, display type, language strings,
' image folder and tag, along with CurrRecord, and returns a complete table row as a string.
' GetStdDbFieldStringRaw does not raise errors; it collects them in mstrError. The inherited style
' properties are hidden from the designer but still pass straight to WebControl. The file also
' declares the delegates for the record and render events and a ScrollType enum.
Option Strict Off
Option Explicit On 

Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Resources
Imports Dorrimex.WebControls.Design

Namespace WebControls
Partial Public Class ElrenexDataGrid
    Inherits WebControl
    Implements IPostBackDataHandler
    Implements IPostBackEventHandler

#Region " ERROR DEFINITIONS "

    'This value will be raised on the "On Error Resume Next" after every usefull Sub call
    Private mstrError As System.Text.StringBuilder

#End Region

#Region " INTERNATIONALIZATION AND FORMATING SETTINGS "
    'FLAG ToExcel
    Private mbDisplayExcelIcon As Boolean
#End Region

#Region " GLOBAL VARIABLES "

    ''' <summary>
    ''' When either this flag or mbFormCopy is True, GetStdNavBar leaves out the record-range text.
    ''' </summary>
    Private mbFormAdd As Boolean
    Private mbFormCopy As Boolean

#End Region

#Region " DEVELOPMENT VARIABLES "

#End Region

#Region " INITIALIZE CLASS "

    ' class constants
    Private mbFormOneDisplay As Boolean
    ''' <summary>
    ''' GetStdNavBar repeats the test "mDisplayAsForm And Not (display type contains FORM And more
    ''' than one record per page)" to pick single-record wording over page wording.
    ''' </summary>
    Private mDisplayAsForm As Boolean

#End Region

#Region " PROPERTY VARIABLES "

    ''' <summary>
    ''' Indexed by the L_ constants to get the localized labels used in titles and range text.
    ''' </summary>
    Private mvarLangStrings() As String
    Private mvarRecordsPerPage As Integer
    Private mvarFromRow As Integer
    Private mvarToRow As Integer
    Private mvarDisplayNavBarFirstLastBtn As Boolean
    Private mvarDisableNavBarLastPageBtn As Boolean
    ''' <summary>
    ''' Compared after Trim and UCase against "PAGES", "RECORDS" and "BOTH"; any other value shows
    ''' no text.
    ''' </summary>
    Private mvarDisplayNavBarTextOptions As String
    ''' <summary>
    ''' A value of -1 means the total is unknown, so the "of N" text and the page count are left
    ''' out.
    ''' </summary>
    Private mvarRecordCount As Integer
    Private mvarDisplayType As String
    Private mvarOrderByFields As String
    Private mvarOrderByDesc As Boolean
    ''' <summary>
    ''' Embedded in every button name, as "Dorrimex" &amp; tag &amp; "FIRST", "PREV", "NEXT", "LAST"
    ''' or "ToExcel", and passed to the client-side script calls.
    ''' </summary>
    Private mvarTag As String
    Private mvarImageDir As String

#End Region

#Region " INTERNAL METHODS "

#Region " GetStdDbFieldStringRaw "

    ''' <summary>
    ''' Returns a column as a string: memo types that IsMemoFieldOleDBType accepts are read as
    ''' strings, date types are converted, binary types always give "", and every other type goes
    ''' through GetValue.
    ''' </summary>
    Private Function GetStdDbFieldStringRaw(ByVal reader As IDataReader, ByVal index As Integer) As String

        ' With Resume Next in the handler, a failing statement is skipped after its message is
        ' logged, and the function still returns whatever strTmp holds at that point.
        On Error GoTo ErrorHandler

    Dim strTmp As String
    strTmp = ""
    If IsMemoFieldOleDBType(reader.GetDataTypeName(index)) Then
        If reader.IsDBNull(index) Then strTmp = "" Else strTmp = reader.GetString(index)
            ' A memo value of exactly "@" is treated as empty.
            If strTmp.Equals("@") Then strTmp = ""
        Else
        Select Case reader.GetDataTypeName(index)
                Case "DBTYPE_DATE", "DBTYPE_DBDATE", "DBTYPE_DBTIMESTAMP"
                    ' VB's Or evaluates both sides, so IsDate runs even on a null value; either a
                    ' null or a non-date value gives "".
                    If reader.IsDBNull(index) Or Not IsDate(reader(index)) Then
                strTmp = ""
            Else
                    ' strTmp is "" here, so the concatenation converts the DateTime with VB's
                    ' default string conversion, which follows the current culture.
                    strTmp = strTmp & reader.GetDateTime(index)
            End If

            Case "DBTYPE_BINARY", "DBTYPE_LONGVARBINARY", "DBTYPE_VARBINARY"
                    strTmp = ""
                Case Else
                If reader.IsDBNull(index) Then
                    strTmp = ""
                Else
                        strTmp = strTmp & reader.GetValue(index)
                        ' A value of "   " becomes "". Non-blank values keep their surrounding
                        ' spaces, because only this test trims.
                        If Trim(strTmp).Equals("") Then strTmp = ""
            End If
        End Select
    End If
    GetStdDbFieldStringRaw = strTmp
        Exit Function

ErrorHandler:
        mstrError.Append(Err.Description & " in GetStdDbFieldStringRaw. Name=" & reader.GetName(index) & "<br>")
        Resume Next

    End Function


#End Region

#Region " GetStdNavBar "

    ''' <summary>
    ''' colspan sets how many grid columns the header cell spans. NextRecord is compared with
    ''' CurrRecord to enable Next and Last, and Pos is appended to the CSS class name
    ''' AXDBTableNavBar.
    ''' </summary>
    Private Function GetStdNavBar(ByVal colspan As Integer, ByVal NextRecord As Integer, ByVal Pos As String) As String


    Dim s As String
        Dim nFromRow As Integer
    Dim _title As String


    ' With zero records the displayed range is forced to 0..0. This also writes 0 into the shared
    ' mvarToRow field.
    If mvarRecordCount = 0 Then
        nFromRow = 0
        mvarToRow = 0
    Else
            ' A ToRow of 0 means no rows are shown, so the start of the range is displayed as 0 as
            ' well.
            If mvarToRow = 0 Then
                nFromRow = 0
        Else
                nFromRow = mvarFromRow
        End If
    End If

        Dim navBarClass As String
    s = "" ' html s

    navBarClass = " class=""AXDBTableNavBar" & Pos & """"
        s = s & "<tr><th nowrap align=""left""" & navBarClass & " colspan=" & colspan & ">" & vbCrLf _
            & "<table width=""100%"" cellpadding=""0"" cellspacing=""0""> " _
            & "<tr><td width=""1%""" & navBarClass & " nowrap align=""left""> " & vbCrLf

        If mvarDisplayNavBarFirstLastBtn Then
            ' Example: with mDisplayAsForm True and a type containing FORM, 10 records per page
            ' gives page wording, while 1 record per page gives record wording.
            If mDisplayAsForm And Not (Not InStr(UCase(mvarDisplayType), "FORM") = 0 And mvarRecordsPerPage > 1) Then
                _title = mvarLangStrings(L_FIRST) & " " & mvarLangStrings(L_RECORD)
            Else
                _title = mvarLangStrings(L_FIRST) & " " & mvarLangStrings(L_PAGE)
            End If

            ' On the first record the button is a plain image of the "d"-suffixed file, not an
            ' input, so clicking it posts nothing.
            If CurrRecord = 1 Then
                s = s & "<img src=""" & mvarImageDir & "firstpgd.gif"" border=""0"">" & vbCrLf
            Else
                s = s & "<input type=""image"" src=""" & mvarImageDir & "firstpg.gif"" name=""Dorrimex" & mvarTag & "FIRST"" border=""0"" title=""" & _title & """ > " & vbCrLf
            End If
        End If

        If CurrRecord = 1 Then
            s = s & "<img src=""" & mvarImageDir & "prevpgd.gif"" border=""0"">" & vbCrLf
        Else
            If Trim(UCase(mvarDisplayNavBarTextOptions)) = "PAGES" Then
                _title = mvarLangStrings(L_PREV) & " " & mvarLangStrings(L_PAGE)
            ElseIf mDisplayAsForm And Not (Not InStr(UCase(mvarDisplayType), "FORM") = 0 And mvarRecordsPerPage > 1) Then
                _title = mvarLangStrings(L_PREV) & " " & mvarLangStrings(L_RECORD)
            Else
                _title = mvarLangStrings(L_PREV_PLURAL) & " " & mvarRecordsPerPage & " " & mvarLangStrings(L_RECORDS)
            End If
            s = s & "<input type=""image"" src=""" & mvarImageDir & "prevpg.gif"" name=""Dorrimex" & mvarTag & "PREV"" border=""0"" title=""" & _title & """ > " & vbCrLf
        End If

        ' Example outside one-record mode: with CurrRecord 11 and 10 per page the last row shown
        ' is 20, so Next is enabled only when NextRecord is at least 21.
        If (mbFormOneDisplay And NextRecord > CurrRecord) Or _
            ((Not mbFormOneDisplay) And NextRecord > CurrRecord + mvarRecordsPerPage - 1) Then

            If Trim(UCase(mvarDisplayNavBarTextOptions)) = "PAGES" Then
                _title = mvarLangStrings(L_NEXT) & " " & mvarLangStrings(L_PAGE)
            ElseIf mDisplayAsForm And Not (Not InStr(UCase(mvarDisplayType), "FORM") = 0 And mvarRecordsPerPage > 1) Then
                _title = mvarLangStrings(L_NEXT) & " " & mvarLangStrings(L_RECORD)
            Else
                _title = mvarLangStrings(L_NEXT_PLURAL) & " " & mvarRecordsPerPage & " " & mvarLangStrings(L_RECORDS)
            End If
            s = s & "<input type=""image"" src=""" & mvarImageDir & "nextpg.gif"" name=""Dorrimex" & mvarTag & "NEXT"" border=""0"" title=""" & _title & """ > " & vbCrLf
        Else
            s = s & "<img src=""" & mvarImageDir & "nextpgd.gif"" border=""0"">" & vbCrLf
        End If

        If mvarDisplayNavBarFirstLastBtn Then
            If mDisplayAsForm And Not (Not InStr(UCase(mvarDisplayType), "FORM") = 0 And mvarRecordsPerPage > 1) Then
                _title = mvarLangStrings(L_LAST) & " " & mvarLangStrings(L_RECORD)
            Else
                _title = mvarLangStrings(L_LAST) & " " & mvarLangStrings(L_PAGE)
            End If
            ' Last is active only when there is a further record and mvarDisableNavBarLastPageBtn
            ' is False; otherwise a disabled image is drawn.
            If NextRecord > CurrRecord And Not (mvarDisableNavBarLastPageBtn) Then
                s = s & "<input type=""image"" src=""" & mvarImageDir & "lastpg.gif"" name=""Dorrimex" & mvarTag & "LAST"" border=""0"" title=""" & _title & """ > " & vbCrLf
            Else
                s = s & "<img src=""" & mvarImageDir & "lastpgd.gif"" border=""0"">" & vbCrLf
            End If
        End If

        s = s & "</td>"

        If Not (mbFormAdd Or mbFormCopy) Then
            ' PAGES also shows the range in single-record form mode, because the page count on the
            ' right is suppressed in that mode.
            If Trim(UCase(mvarDisplayNavBarTextOptions)) = "BOTH" Or _
                            Trim(UCase(mvarDisplayNavBarTextOptions)) = "RECORDS" Or _
                                (Trim(UCase(mvarDisplayNavBarTextOptions)) = "PAGES" And (mDisplayAsForm And Not (Not InStr(UCase(mvarDisplayType), "FORM") = 0 And mvarRecordsPerPage > 1))) Then
                s = s & "<td width=""1%""" & navBarClass & " nowrap align=""left""> " & vbCrLf
                ' Example: rows 11 to 20 of 57 display as "Record (11..20) of 57"; when both ends
                ' are equal, a single number is shown.
                If nFromRow = mvarToRow Then
                    s = s & "&nbsp;" & mvarLangStrings(L_RECORD) & " " & nFromRow & " "
                Else
                    s = s & "&nbsp;" & mvarLangStrings(L_RECORD) & " (" & nFromRow & ".." & mvarToRow & ") "
                End If
                If mvarRecordCount <> -1 Then s = s & mvarLangStrings(L_OF) & " " & mvarRecordCount
                s = s & "</td>" & vbCrLf
            End If
        End If

        ' The List link appears only when the display type lacks FORM and either mbFormOneDisplay
        ' is True or there is one record per page with a type containing DEFAULT.
        If InStr(UCase(mvarDisplayType), "FORM") = 0 And (mbFormOneDisplay Or (mvarRecordsPerPage = 1 And Not (InStr(UCase(mvarDisplayType), "DEFAULT") = 0))) Then
            s = s & "<td width=""1%""" & navBarClass & " nowrap align=""left""> " & vbCrLf

            s = s & "&nbsp;&nbsp;"

            Dim nFromRec As Integer
            Dim nCurrPage As Integer

            ' Example: CurrRecord 25 at 10 per page gives page (24 \ 10) + 1 = 3, whose first
            ' record is 21. No error handler is active in this method, so a zero
            ' mvarRecordsPerPage raises a division error.
            nCurrPage = (CurrRecord - 1) \ mvarRecordsPerPage + 1
            nFromRec = (nCurrPage - 1) * mvarRecordsPerPage + 1

            ' Get the Order by callstatement
            Dim orderbystring As String = "__axpgridview(this, '" & mvarTag & "','" & mvarOrderByFields & "','" & nFromRec.ToString & "',"
            If mvarOrderByDesc Then
                orderbystring = orderbystring & "true)"
            Else
                orderbystring = orderbystring & "false)"
            End If
            ' The List link also posts "LIST", so the server can raise ListClick.
            orderbystring = "__axpsetformElValue(this, '" & mvarTag & "', 'LIST', '1') && " & orderbystring
            s = s & "<a class=""AXDBTableNavBar"" title=""" & mvarLangStrings(L_LIST) & """ href=""#"" onclick=""return " & orderbystring & """>"
            s = s & "<img src=""" & mvarImageDir & "list.gif"" border=""0""></a>" & vbCrLf
            s = s & "</td>" & vbCrLf
        End If

        If mbDisplayExcelIcon Then
            s = s & "<td width=""1%""" & navBarClass & " nowrap align=""left""> " & vbCrLf
            s = s & "&nbsp;<input title=""Excel export"" type=""image"" name=""Dorrimex" & mvarTag & "ToExcel"" border=0 src=""" & mvarImageDir & "excel.gif"">"
            s = s & "</td>" & vbCrLf
        End If

        s = s & "</td>" & vbCrLf

        s = s & "<td width=""99%""" & navBarClass & " nowrap align=""right""> " & vbCrLf

        ' The page count is shown only for BOTH or PAGES, when the total is known, and outside
        ' single-record form mode.
        If Trim(UCase(mvarDisplayNavBarTextOptions)) = "BOTH" Or Trim(UCase(mvarDisplayNavBarTextOptions)) = "PAGES" Then
            If mvarRecordCount <> -1 Then
                If Not (mDisplayAsForm And Not (Not InStr(UCase(mvarDisplayType), "FORM") = 0 And mvarRecordsPerPage > 1)) Then
                    Dim nPages As Integer
                    Dim nCurrPage As Integer

                    ' This is ceiling division: 57 records at 10 per page gives 5, and the
                    ' remainder of 7 raises it to 6. Zero records gives 0, which is then forced to
                    ' 1 so the text reads "Page 1 of 1".
                    nPages = mvarRecordCount \ mvarRecordsPerPage
                    If mvarRecordCount Mod mvarRecordsPerPage <> 0 Then nPages = nPages + 1

                    If nPages = 0 Then nPages = 1

                    nCurrPage = (CurrRecord - 1) \ mvarRecordsPerPage + 1

                    s = s & "&nbsp;" & mvarLangStrings(L_PAGE) & " " & nCurrPage & " " _
                        & mvarLangStrings(L_OF) & " " & nPages
                End If
            End If
        End If

        s = s & "&nbsp;</td>" & vbCrLf

        s = s & "</tr></table>" _
            & "</th></tr>" & vbCrLf

    GetStdNavBar = s

    End Function

#End Region

#End Region

#Region " HIDDEN PROPERTIES "

    ''' <summary>
    ''' Browsable(False) hides each of these overrides from the designer's property grid. Every
    ''' getter and setter simply forwards to the WebControl base, so the values still work when set
    ''' in code.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            MyBase.BackColor = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property BorderColor() As Color
        Get
            Return MyBase.BorderColor
        End Get
        Set(ByVal Value As Color)
            MyBase.BorderColor = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property BorderStyle() As Global.System.Web.UI.WebControls.BorderStyle
        Get
            Return MyBase.BorderStyle
        End Get
        Set(ByVal Value As Global.System.Web.UI.WebControls.BorderStyle)
            MyBase.BorderStyle = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property BorderWidth() As Unit
        Get
            Return MyBase.BorderWidth
        End Get
        Set(ByVal Value As Unit)
            MyBase.BorderWidth = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property CssClass() As String
        Get
            Return MyBase.CssClass
        End Get
        Set(ByVal Value As String)
            MyBase.CssClass = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides ReadOnly Property Font() As FontInfo
        Get
            Return MyBase.Font
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal Value As Color)
            MyBase.ForeColor = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property AccessKey() As String
        Get
            Return MyBase.AccessKey
        End Get
        Set(ByVal Value As String)
            MyBase.AccessKey = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property ToolTip() As String
        Get
            Return MyBase.ToolTip
        End Get
        Set(ByVal Value As String)
            MyBase.ToolTip = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property EnableViewState() As Boolean
        Get
            Return MyBase.EnableViewState
        End Get
        Set(ByVal Value As Boolean)
            MyBase.EnableViewState = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property TabIndex() As Short
        Get
            Return MyBase.TabIndex
        End Get
        Set(ByVal Value As Short)
            MyBase.TabIndex = Value
        End Set
    End Property

#End Region

#Region " EVENT DELEGATES "

    ''' <summary>
    ''' The Before and After record delegates carry UpdateRecordEventArgs, while the three render
    ''' delegates take plain EventArgs.
    ''' </summary>
    Public Delegate Sub AfterDeleteRecordEventHandler(ByVal sender As Object, ByVal e As UpdateRecordEventArgs)
    Public Delegate Sub AfterInsertRecordEventHandler(ByVal sender As Object, ByVal e As UpdateRecordEventArgs)
    Public Delegate Sub AfterUpdateRecordEventHandler(ByVal sender As Object, ByVal e As UpdateRecordEventArgs)
    Public Delegate Sub BeforeDeleteRecordEventHandler(ByVal sender As Object, ByVal e As UpdateRecordEventArgs)
    Public Delegate Sub BeforeInsertRecordEventHandler(ByVal sender As Object, ByVal e As UpdateRecordEventArgs)
    Public Delegate Sub BeforeUpdateRecordEventHandler(ByVal sender As Object, ByVal e As UpdateRecordEventArgs)
    Public Delegate Sub BeforeGridRenderEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub BeforeFormViewRenderEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub BeforeFormEditRenderEventHandler(ByVal sender As Object, ByVal e As EventArgs)

#End Region

End Class

''' <summary>
''' Backed by Int32. None is 0, so a field of this type that has not been assigned is None.
''' </summary>
Public Enum ScrollType As Int32
    None = 0
    Vertical = 1
End Enum

End Namespace
