' Turns data cell values into display text for the grid's HTML output. GetFormatCellString applies
' one named function from a delimited format definition to a cell's text: formatting, date
' arithmetic, substrings, case, rounding or regex replacement. Most of its functions put an
' error's message into the cell instead of failing. The GetStdDbFieldString overloads read one
' field from either a DataRow with its column or an IDataReader, HTML-encode it, limit long text
' by mvarMemoFieldLimit, and turn nulls, binary data and blanks into "&nbsp;".
' GetStdDbFieldStringRaw follows the DataRow branching but returns unencoded text, with "" for
' those cases. All four functions append errors to the shared mstrError buffer as HTML lines
' ending in "<br>".
Option Strict Off
Option Explicit On 

Imports System
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.Text
Imports Dorrimex.Internal
Namespace WebControls
    Partial Public Class ElrenexDataGrid
        Inherits System.Web.UI.WebControls.WebControl
        Implements IPostBackDataHandler, IPostBackEventHandler

#Region " Form Cell Formatting"
        ' Formats value to specified format and returns cell value 
        Private Function GetFormatCellString(ByVal fieldValue As String, ByVal formatDefinition As String) As String
            Dim strParameters() As String
            Dim strExpressionToInvoke As String
            Dim newValue As String
            Dim intClosingSlash As Integer
            Dim x As Integer
            Dim intArgCount As Integer
            Dim value As Object

            ' A missing definition returns the field value exactly as given, not "&nbsp;" and
            ' without encoding.
            If formatDefinition Is Nothing Then Return fieldValue

            ' From here until a case switches to On Error Resume Next, a runtime error jumps to
            ' errHandler. That covers the splitting below and the UCASE, LCASE and INITCAPS cases,
            ' which never switch modes.
            On Error GoTo errHandler
            newValue = ""
            ' A blank or whitespace-only field skips every function and ends up as "&nbsp;".
            If Trim(fieldValue) <> "" Then
                ' Element 0 is the function name and the rest are its arguments. intArgCount is
                ' the UBound, so it counts arguments only: a definition of three delimited parts
                ' gives intArgCount 2.
                strParameters = Split(formatDefinition, mstrCellColumnDelimiter)
                intArgCount = UBound(strParameters)
                strExpressionToInvoke = UCase(Trim(strParameters(0)))
                ' REGEXPREPLACE parses formatDefinition itself below, so its split parts are left
                ' alone. Every other function gets its name and arguments trimmed, which means
                ' REPLACE cannot search for or insert leading or trailing spaces.
                Select Case strExpressionToInvoke
                    Case "REGEXPREPLACE"
                    Case Else
                        For x = 0 To intArgCount
                            strParameters(x) = Trim(strParameters(x))
                        Next x
                End Select

                ' Names match case-insensitively because of the UCase above. Several cases check
                ' intArgCount and write an "Invalid number of arguments" message into the cell
                ' rather than raising.
                Select Case strExpressionToInvoke
                    Case "FORMAT"
                        ' A value accepted by IsDate becomes a Date and anything else a Double, so
                        ' Format gets a date for date-like text and a number otherwise. A failed
                        ' conversion is only cleared here.
                        On Error Resume Next
                        If IsDate(fieldValue) Then
                            value = CDate(fieldValue)
                            If Err.Number Then
                                Err.Clear()
                                value = CDbl(fieldValue)
                                If Err.Number Then
                                    Err.Clear()
                                End If
                            End If
                        Else
                            value = CDbl(fieldValue)
                            If Err.Number Then
                                Err.Clear()
                                If Err.Number Then
                                    value = CDate(fieldValue)
                                    Err.Clear()
                                End If
                            End If
                        End If
                        On Error GoTo 0
                        ' Only exactly one argument is used as the Format pattern. No arguments,
                        ' or more than one, fall back to an empty pattern.
                        Select Case intArgCount
                            Case 1
                                newValue = CStr(Format(value, strParameters(1)))
                            Case Else
                                newValue = CStr(Format(value, ""))
                        End Select
                        If Err.Number Then
                            newValue = Err.Description
                        End If

                    Case "FORMATCURRENCY"
                        On Error Resume Next
                        ' Arguments map in order to NumDigitsAfterDecimal, IncludeLeadingDigit,
                        ' UseParensForNegativeNumbers and GroupDigits. The last three are TriState
                        ' numbers: -1 true, 0 false, -2 default. For example, "0.5" with arguments
                        ' 2 and 0 shows two decimals and no leading zero. With no arguments, or
                        ' more than four, every setting is the default. A non-numeric argument
                        ' fails CInt, and the cell shows that error's message.
                        Select Case intArgCount
                            Case 1
                                newValue = CStr(FormatCurrency(fieldValue, CInt(strParameters(1)), _
                                   TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                            Case 2
                                newValue = CStr(FormatCurrency(fieldValue, CInt(strParameters(1)), _
                                   CInt(strParameters(2)), TriState.UseDefault, TriState.UseDefault))
                            Case 3
                                newValue = CStr(FormatCurrency(fieldValue, CInt(strParameters(1)), _
                                   CInt(strParameters(2)), CInt(strParameters(3)), TriState.UseDefault))
                            Case 4
                                newValue = CStr(FormatCurrency(fieldValue, CInt(strParameters(1)), _
                                   CInt(strParameters(2)), CInt(strParameters(3)), CInt(strParameters(4))))
                            Case Else
                                newValue = CStr(FormatCurrency(fieldValue, , _
                                   TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                        End Select
                        If Err.Number Then
                            newValue = Err.Description
                        End If
                        On Error GoTo 0

                    Case "FORMATNUMBER"
                        On Error Resume Next
                        ' Uses the same argument positions and defaults as FORMATCURRENCY, without
                        ' a currency symbol. For example, 1234.567 with argument 2 becomes
                        ' 1,234.57 under a culture that groups digits with commas.
                        Select Case intArgCount
                            Case 1
                                newValue = CStr(FormatNumber(fieldValue, CInt(strParameters(1)), _
                                   TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                            Case 2
                                newValue = CStr(FormatNumber(fieldValue, CInt(strParameters(1)), _
                                   CInt(strParameters(2)), TriState.UseDefault, TriState.UseDefault))
                            Case 3
                                newValue = CStr(FormatNumber(fieldValue, CInt(strParameters(1)), _
                                   CInt(strParameters(2)), CInt(strParameters(3)), TriState.UseDefault))
                            Case 4
                                newValue = CStr(FormatNumber(fieldValue, CInt(strParameters(1)), _
                                   CInt(strParameters(2)), CInt(strParameters(3)), CInt(strParameters(4))))
                            Case Else
                                newValue = CStr(FormatNumber(fieldValue, , _
                                   TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                        End Select
                        If Err.Number Then
                            newValue = Err.Description
                        End If
                        On Error GoTo 0

                    Case "FORMATPERCENT"
                        On Error Resume Next
                        ' FormatPercent multiplies by 100 before formatting, so "0.256" with
                        ' argument 1 gives 25.6%.
                        Select Case intArgCount
                            Case 1
                                newValue = CStr(FormatPercent(fieldValue, CInt(strParameters(1)), _
                                   TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                            Case 2
                                newValue = CStr(FormatPercent(fieldValue, CInt(strParameters(1)), _
                                   CInt(strParameters(2)), TriState.UseDefault, TriState.UseDefault))
                            Case 3
                                newValue = CStr(FormatPercent(fieldValue, CInt(strParameters(1)), _
                                   CInt(strParameters(2)), CInt(strParameters(3)), TriState.UseDefault))
                            Case 4
                                newValue = CStr(FormatPercent(fieldValue, CInt(strParameters(1)), _
                                   CInt(strParameters(2)), CInt(strParameters(3)), CInt(strParameters(4))))
                            Case Else
                                newValue = CStr(FormatPercent(fieldValue, , _
                                   TriState.UseDefault, TriState.UseDefault, TriState.UseDefault))
                        End Select
                        If Err.Number Then
                            newValue = Err.Description
                        End If
                        On Error GoTo 0

                    Case "FORMATDATETIME"
                        On Error Resume Next
                        ' The field must convert with CDate. A single argument is cast to a
                        ' DateFormat value: 0 general, 1 long date, 2 short date, 3 long time, 4
                        ' short time. Any other argument count uses GeneralDate.
                        Select Case intArgCount
                            Case 1
                                newValue = CStr(FormatDateTime(CDate(fieldValue), CInt(strParameters(1))))
                            Case Else
                                newValue = CStr(FormatDateTime(CDate(fieldValue), DateFormat.GeneralDate))
                        End Select
                        If Err.Number Then
                            newValue = Err.Description
                        End If
                        On Error GoTo 0

                    Case "DATEADD"
                        On Error Resume Next
                        ' Takes exactly two arguments: an interval string such as d, m or yyyy,
                        ' and an amount parsed as Double. Interval d with amount 7 moves the date
                        ' seven days later. An unknown interval or a non-date field puts the
                        ' raised error's text in the cell.
                        Select Case intArgCount
                            Case 2
                                newValue = CStr(DateAdd(strParameters(1), CDbl(strParameters(2)), _
                                   CDate(fieldValue)))
                            Case Else
                                newValue = "Invalid number of arguments to DateAdd"
                        End Select
                        If Err.Number Then
                            newValue = Err.Description
                        End If
                        On Error GoTo 0

                    Case "DATEPART"
                        On Error Resume Next
                        ' The single argument names the date part to return. Interval q, for
                        ' example, gives the quarter as 1 to 4.
                        Select Case intArgCount
                            Case 1
                                newValue = CStr(DatePart(strParameters(1), CDate(fieldValue)))
                            Case Else
                                newValue = "Invalid number of arguments to DatePart"
                        End Select
                        If Err.Number Then
                            newValue = Err.Description
                        End If
                        On Error GoTo 0

                    Case "REPLACE"
                        On Error Resume Next
                        ' With a third argument, VB Replace starts at that position and returns
                        ' only the text from there on. For example, start 3 on abcabc, replacing a
                        ' with x, gives cxbc.
                        Select Case intArgCount
                            Case 2
                                newValue = Replace(fieldValue, strParameters(1), strParameters(2))
                            Case 3
                                newValue = Replace(fieldValue, strParameters(1), strParameters(2), CInt(strParameters(3)))
                            Case Else
                                newValue = "Invalid number of arguments to Replace"
                        End Select

                        If Err.Number Then newValue = Err.Description
                        On Error GoTo 0

                    Case "LEFT"
                        On Error Resume Next
                        ' A length longer than the text returns the whole text. A negative length
                        ' raises, and its message becomes the cell text.
                        Select Case intArgCount
                            Case 1
                                newValue = Left(fieldValue, CInt(strParameters(1)))
                            Case Else
                                newValue = "Invalid number of arguments to Left"
                        End Select

                        If Err.Number Then
                            newValue = Err.Description
                        End If
                        On Error GoTo 0

                    Case "RIGHT"
                        On Error Resume Next
                        ' Counts characters from the end of the text, with the same length rules
                        ' as LEFT.
                        Select Case intArgCount
                            Case 1
                                newValue = Right(fieldValue, CInt(strParameters(1)))
                            Case Else
                                newValue = "Invalid number of arguments to Right"
                        End Select

                        If Err.Number Then
                            newValue = Err.Description
                        End If
                        On Error GoTo 0

                    Case "MID"
                        On Error Resume Next
                        ' Start is 1-based: with one argument it returns everything from that
                        ' position, so start 3 on abcdef gives cdef. A start below 1 raises and
                        ' the message is shown. A start past the end gives an empty string, which
                        ' becomes &nbsp; below.
                        Select Case intArgCount
                            Case 1
                                newValue = Mid(fieldValue, CInt(strParameters(1)))
                            Case 2
                                newValue = Mid(fieldValue, CInt(strParameters(1)), CInt(strParameters(2)))
                            Case Else
                                newValue = "Invalid number of arguments to Mid"
                        End Select

                        If Err.Number Then
                            newValue = Err.Description
                        End If
                        On Error GoTo 0

                    ' UCASE, LCASE and both INITCAPS cases keep the handler set at the top, so an
                    ' error in them goes to errHandler.
                    Case "UCASE"
                        newValue = UCase(fieldValue)

                    Case "LCASE"
                        newValue = LCase(fieldValue)

                    Case "INITCAPS"
                        ' FixCase always receives upper-cased text, so its result does not depend
                        ' on the field's original casing. This case passes mode 0; INITCAPSALL
                        ' passes 1.
                        newValue = axUtil.FixCase(UCase(fieldValue), 0)

                    Case "INITCAPSALL"
                        newValue = axUtil.FixCase(UCase(fieldValue), 1)

                    Case "LEN"
                        On Error Resume Next
                        ' The length is counted on the untrimmed field text, so surrounding spaces
                        ' count.
                        newValue = CStr(Len(fieldValue))
                        If Err.Number Then
                            newValue = Err.Description
                        End If
                        On Error GoTo 0

                    Case "ROUND"
                        On Error Resume Next
                        ' System.Math.Round uses banker's rounding by default, so 2.5 with no
                        ' argument gives 2 and 3.5 gives 4. The argument is the number of decimals
                        ' and must be 0 to 15; otherwise the out-of-range message is shown.
                        Select Case intArgCount
                            Case 1
                                newValue = CStr(System.Math.Round(CDbl(fieldValue), CInt(strParameters(1))))
                            Case Else
                                newValue = CStr(System.Math.Round(CDbl(fieldValue)))
                        End Select

                        If Err.Number Then
                            newValue = Err.Description
                        End If
                        On Error GoTo 0

                    Case "ABS"
                        On Error Resume Next
                        ' Non-numeric text fails CDbl, and the cast error's message becomes the
                        ' cell text.
                        newValue = CStr(System.Math.Abs(CDbl(fieldValue)))

                        If Err.Number Then
                            newValue = Err.Description
                        End If
                        On Error GoTo 0

                    Case "REGEXPREPLACE"
                        ' Expects the form /pattern/options,replacement. For example,
                        ' RegExpReplace /\d+/g,# turns a12b3 into a#b#. newValue keeps "Invalid
                        ' RegExp" unless both slashes and a comma after the closing slash are
                        ' found.
                        On Error Resume Next
                        Dim rgxexpr As String
                        Dim replstr As String
                        Dim regexopt As String
                        Dim objRegex As System.Text.RegularExpressions.Regex
                        Dim intFirstComma As Integer
                        Dim bFound As Boolean

                        ' Searches the whole unsplit definition, so the opening slash is the first
                        ' / anywhere in it.
                        x = InStr(1, formatDefinition, "/")
                        newValue = "Invalid RegExp"
                        regexopt = ""
                        If x Then
                            bFound = False
                            intClosingSlash = x
                            ' A slash preceded by a backslash counts as part of the pattern, so \/
                            ' can appear inside it. The loop ends when an unescaped slash is found
                            ' or InStr returns 0.
                            While Not bFound And intClosingSlash > 0
                                intClosingSlash = InStr(intClosingSlash + 1, formatDefinition, "/")
                                If intClosingSlash > 0 Then
                                    ' intClosingSlash is always greater than x, which is at least 1,
                                    ' so reading the character before it stays inside the string.
                                    If Mid(formatDefinition, intClosingSlash - 1, 1) <> "\" Then
                                        bFound = True
                                    End If
                                End If
                            End While
                            If bFound Then
                                ' Options sit between the closing slash and the first comma after
                                ' it. The replacement is everything after that comma, untrimmed,
                                ' so commas and spaces inside the replacement survive.
                                intFirstComma = InStr(intClosingSlash + 1, formatDefinition, ",")
                                If intFirstComma Then
                                    rgxexpr = Trim(Mid(formatDefinition, x + 1, intClosingSlash - x - 1))
                                    replstr = Mid(formatDefinition, intFirstComma + 1)
                                    regexopt = Trim(Mid(formatDefinition, intClosingSlash + 1, intFirstComma - intClosingSlash - 1))
                                    ' Matching always ignores case and is multiline, whatever the
                                    ' options text says; only a g in the options is read. The
                                    ' replacement may use .NET substitutions such as $1. A bad
                                    ' pattern raises in the constructor, and its message becomes
                                    ' the cell text.
                                    objRegex = New System.Text.RegularExpressions.Regex(rgxexpr, RegexOptions.IgnoreCase Or RegexOptions.Multiline)
                                    If InStr(1, regexopt, "g") > 0 Then
                                        newValue = objRegex.Replace(fieldValue, replstr)      ' Replace all
                                    Else
                                        newValue = objRegex.Replace(fieldValue, replstr, 1)   ' Replace first
                                    End If
                                End If
                            End If
                        End If
                        If Err.Number Then newValue = Err.Description
                        On Error GoTo 0

                    Case Else
                        ' Shows the trimmed name in its original casing, followed by a space.
                        newValue = "[Unknown function : " & strParameters(0) & "] "

                End Select
            End If
            ' An empty result becomes "&nbsp;", so the cell never receives an empty string.
            If newValue = "" Then
                newValue = "&nbsp;"
            End If
            GetFormatCellString = newValue
            Exit Function

errHandler:
            ' Records the message and leaves without assigning a result, so the caller receives
            ' Nothing rather than &nbsp;.
            mstrError.Append(Err.Description & " Invalid Formatting arguments<br>")
        End Function
#End Region

#Region " RecordSet "
        ''' <summary>
        ''' Builds HTML-encoded text for one DataRow field. index reads the row while column
        ''' supplies the type checks, so both must describe the same field. Long-text values go
        ''' through the memo limit, date and time columns keep only valid values, binary columns are
        ''' never shown, and other values are encoded with ToString.
        ''' </summary>
        Private Function GetStdDbFieldString(ByVal row As DataRow, ByVal index As Integer, ByVal column As DataColumn) As String
            On Error GoTo errHandler
            Dim vals As String

            vals = ""
            If column.IsLongText Then
                If IsDBNull(row(index)) Then
                    vals = "&nbsp;"
                Else
                    vals = CStr(row(index))
                    If vals = "" Then
                        vals = "&nbsp;"
                    ElseIf mvarMemoFieldLimit > -1 Then
                        If mvarMemoFieldLimit = 0 Then
                            vals = "&nbsp;"
                        ElseIf mDisplayAsForm Then
                            vals = HttpUtility.HtmlEncode(vals) & "&nbsp;"
                        Else
                            ' Text is cut before encoding, so an entity such as &amp; is never
                            ' split by the limit.
                            If Len(vals) > mvarMemoFieldLimit Then
                                vals = HttpUtility.HtmlEncode(Left(vals, mvarMemoFieldLimit)) & "..."
                            Else
                                vals = HttpUtility.HtmlEncode(Left(vals, mvarMemoFieldLimit)) & "&nbsp;"
                            End If
                        End If
                    Else
                        vals = HttpUtility.HtmlEncode(vals)
                    End If
                End If
            Else
                If column.DataType.ToString() = "System.DateTime" Or column.DataType.ToString() = "System.TimeSpan" Then
                    ' Type names are compared as strings. Nulls, and values that are neither
                    ' accepted by IsDate nor a TimeSpan, show as &nbsp; instead of raising.
                    If IsDBNull(row(index)) Or Not (IsDate(row(index)) Or TypeOf row(index) Is TimeSpan) Then
                        vals = "&nbsp;"
                    ElseIf TypeOf row(index) Is TimeSpan Then
                        ' A TimeSpan is formatted with ToString, for example 1.02:03:04, because
                        ' CStr has no conversion from TimeSpan.
                        vals &= HttpUtility.HtmlEncode(row(index).ToString())
                    Else
                        ' CStr formats dates with the current culture and omits the time part when
                        ' it is midnight.
                        vals &= HttpUtility.HtmlEncode(CStr(row(index)))
                    End If

                ElseIf column.DataType.ToString = ("System.Byte[]") Or column.IsBlob Then
                    ' Byte arrays and blob columns always render as &nbsp;, whatever their
                    ' content.
                    vals = "&nbsp;"
                Else
                    If IsDBNull(row(index)) Then
                        vals = "&nbsp;"
                    Else
                        vals &= HttpUtility.HtmlEncode(row(index).ToString())
                        If Trim(vals) = "" Then vals = "&nbsp;"
                    End If
                End If
            End If

            ' Whitespace-only results become "&nbsp;", so callers always get non-empty cell text.
            If IsDBNull(vals) Or (Trim(vals) = "") Then
                GetStdDbFieldString = "&nbsp;"
            Else
                GetStdDbFieldString = vals
            End If
            Exit Function

errHandler:
            ' Logs the column's name and type, then Resume Next continues after the failing
            ' statement. The cell still gets whatever vals holds at that point, which turns into
            ' &nbsp; if it is still empty.
            mstrError.Append(Err.Description & " in GetStdDbFieldString. Name=" & _
            column.ColumnName & ", Type=" & column.DataType.ToString() & "<br>")
            Resume Next
        End Function

        ''' <summary>
        ''' Follows the DataRow overload's rules, but chooses the branch by the provider's type name
        ''' from GetDataTypeName. Only the OLE DB date and binary names listed below get special
        ''' handling. Every other type is converted with CStr, and the reader must already be on a
        ''' row.
        ''' </summary>
        Private Function GetStdDbFieldString(ByVal reader As IDataReader, ByVal index As Integer) As String
            On Error GoTo errHandler
            Dim vals As String

            vals = ""
            ' Memo detection is left to IsMemoFieldOleDBType on the type name; the limit logic
            ' that follows matches the DataRow overload.
            If IsMemoFieldOleDBType(reader.GetDataTypeName(index)) Then
                If reader.IsDBNull(index) Then
                    vals = "&nbsp;"
                Else
                    vals = CStr(reader.GetValue(index))
                    If vals = "" Then
                        vals = "&nbsp;"
                    ElseIf mvarMemoFieldLimit > -1 Then
                        If mvarMemoFieldLimit = 0 Then
                            vals = "&nbsp;"
                        ElseIf mDisplayAsForm Then
                            vals = HttpUtility.HtmlEncode(vals) & "&nbsp;"
                        Else
                            If Len(vals) > mvarMemoFieldLimit Then
                                vals = HttpUtility.HtmlEncode(Left(vals, mvarMemoFieldLimit)) & "..."
                            Else
                                vals = HttpUtility.HtmlEncode(Left(vals, mvarMemoFieldLimit)) & "&nbsp;"
                            End If
                        End If
                    Else
                        vals = HttpUtility.HtmlEncode(vals)
                    End If
                End If
            Else
                Select Case reader.GetDataTypeName(index)
                    Case "DBTYPE_DATE", "DBTYPE_DBDATE", "DBTYPE_DBTIMESTAMP"
                        If reader.IsDBNull(index) Or Not IsDate(reader.Item(index)) Then
                            vals = "&nbsp;"
                        Else
                            ' Reads the value through GetDateTime and converts it with CStr, so
                            ' the text follows the same date rules as the DataRow overload.
                            vals &= HttpUtility.HtmlEncode(CStr(reader.GetDateTime(index)))
                        End If
                    Case "DBTYPE_BINARY", "DBTYPE_LONGVARBINARY", "DBTYPE_VARBINARY"
                        vals = "&nbsp;"
                    Case Else
                        If reader.IsDBNull(index) Then
                            vals = "&nbsp;"
                        Else
                            ' Values with no CStr conversion raise here. Resume Next then lands on
                            ' the blank check with vals still empty, so the cell shows &nbsp;.
                            vals &= HttpUtility.HtmlEncode(CStr(reader.GetValue(index)))
                            If Trim(vals) = "" Then vals = "&nbsp;"
                        End If
                End Select
            End If

            If IsDBNull(vals) Or (Trim(vals) = "") Then
                GetStdDbFieldString = "&nbsp;"
            Else
                GetStdDbFieldString = vals
            End If
            Exit Function

errHandler:
            ' Logs the column name and provider type name, then resumes at the next statement, as
            ' the DataRow overload does.
            mstrError.Append(Err.Description & " in GetStdDbFieldString. Name=" & _
            reader.GetName(index) & ", Type=" & reader.GetDataTypeName(index) & "<br>")
            Resume Next
        End Function

        ''' <summary>
        ''' Uses the same type branching as the DataRow GetStdDbFieldString, but returns the value
        ''' unencoded and untruncated. It returns an empty string instead of &amp;nbsp; for nulls,
        ''' invalid dates, byte arrays, blobs and blank text.
        ''' </summary>
        Private Function GetStdDbFieldStringRaw(ByVal row As DataRow, ByVal index As Integer, ByVal column As DataColumn) As String
            On Error GoTo errHandler
            Dim vals As String
            vals = ""
            If column.IsLongText Then
                If IsDBNull(row(index)) Then
                    vals = ""
                Else
                    vals = row(index).ToString()
                    If vals = "" Then
                        vals = ""
                    End If
                End If

            Else
                If column.DataType.ToString() = "System.DateTime" Or column.DataType.ToString() = "System.TimeSpan" Then
                    If IsDBNull(row(index)) Or Not (IsDate(row(index)) Or TypeOf row(index) Is TimeSpan) Then
                        vals = ""
                    ElseIf TypeOf row(index) Is TimeSpan Then
                        vals &= row(index).ToString()
                    Else
                        ' Non-TimeSpan dates use CStr, so this text matches the encoded overload's
                        ' text before encoding.
                        vals &= CStr(row(index))
                    End If
                ElseIf column.DataType.ToString = ("System.Byte[]") Or column.IsBlob Then
                    vals = ""
                Else
                    If IsDBNull(row(index)) Then
                        vals = ""
                    Else
                        ' Uses CStr where the encoded overload uses ToString. A value without a
                        ' CStr conversion raises here, is logged, and comes back as an empty
                        ' string.
                        vals &= CStr(row(index))
                        If Trim(vals) = "" Then vals = ""
                    End If
                End If
            End If
            GetStdDbFieldStringRaw = vals
            Exit Function

errHandler:
            ' Logs only the column name, then resumes, so the caller still receives vals, which
            ' stays empty if reading the value failed.
            mstrError.Append(Err.Description & " in GetStdDbFieldStringRaw. Name=" & _
            column.ColumnName & "<br>")
            Resume Next
        End Function

#End Region

    End Class
End Namespace
