' Collects string helpers for building SQL text and HTML output, plus a row-count query runner.
' fix_fnutt, fix_string and fix_dbstring build on one another to turn raw text into quoted SQL
' literals. SQLCountRecords uses the private FixQuery to wrap a select in a COUNT(*) subquery. The
' list helpers treat a string as comma-separated items numbered from 1, returning 0 or a
' caller-given default when nothing matches.
Imports System.Web

Namespace Internal
Public Class AxUtil

    Public Function fix_fnutt(ByVal varTemp As String) As String
        ' Len returns 0 for Nothing as well as for an empty string, so both give an empty result.
        If Len(varTemp) > 0 Then
            ' Doubling each single quote lets the text sit inside a quoted SQL literal, e.g.
            ' O'Hara becomes O''Hara.
            fix_fnutt = Replace(varTemp, "'", "''")
        Else
            fix_fnutt = ""
        End If
    End Function

    Public Function fix_string(ByVal varTemp As String) As String
        fix_string = Trim(fix_fnutt(varTemp))
    End Function

    Public Function fix_dbstring(ByVal varTemp As String) As String
        If Len(varTemp) > 0 Then
            ' Quotes are doubled before trimming, and the result is wrapped in quotes. For
            ' example, " a'b " gives 'a''b'.
            fix_dbstring = "'" & fix_string(varTemp) & "'"
        Else
            ' An empty or Nothing input becomes the unquoted SQL keyword NULL rather than an empty
            ' literal.
            fix_dbstring = "NULL"
        End If
    End Function

    Public Function FixCase(ByVal tmpStreng As String, ByVal tmpAll As Int32) As String
        Dim varStore As String
        Dim strTemp As String

        ' Only text with no lowercase letters is recased; mixed-case input is returned as is.
        If tmpStreng = UCase(tmpStreng) Then
            If tmpAll = 1 Then
                ' With tmpAll = 1, each space-separated word is lowercased and its first letter
                ' uppercased.
                Dim arrTemp() As String = Split(LCase(tmpStreng), " ", -1, CompareMethod.Text)
                varStore = ""
                For Each strTemp In arrTemp
                    varStore = varStore & " " & Replace(strTemp, Left(strTemp, 1), UCase(Left(strTemp, 1)), 1, 1)
                Next
                FixCase = varStore
            Else
                tmpStreng = LCase(tmpStreng)
                ' Otherwise only the first letter is uppercased, e.g. "RED CAR" gives "Red car".
                varStore = Replace(tmpStreng, Left(tmpStreng, 1), UCase(Left(tmpStreng, 1)), 1, 1)
                FixCase = varStore
            End If
        Else
            FixCase = tmpStreng
        End If
    End Function


    Public Function StdOutStr(ByVal varTemp As String) As String
        If Not Trim(varTemp) = "" Then
            StdOutStr = Trim(varTemp)
        Else
            ' Blank or whitespace-only text becomes the HTML non-breaking-space entity so the
            ' output cell is not empty.
            StdOutStr = "&nbsp;"
        End If
    End Function

    Public Function proper_case(ByVal varTemp As String) As String
        proper_case = proper_first(LCase(varTemp))

    End Function

    Public Function proper_first(ByVal varTemp As String) As String
        Dim tegn As String

        If Len(varTemp) > 0 Then
            tegn = Left(varTemp, 1)
            ' Replace with start 1 and count 1 touches only the first occurrence, which is the
            ' first character, e.g. "hello" gives "Hello".
            proper_first = Replace(varTemp, tegn, UCase(tegn), 1, 1)
        Else
            proper_first = varTemp
        End If

    End Function

    Public Function CleanCommand(ByVal commandText As String) As String
        If commandText Is Nothing Then
            Return ""
        End If
        ' Tabs become spaces and the ends are trimmed. Nothing yields an empty string instead of a
        ' null.
        Return commandText.Replace(vbTab, " ").Trim
    End Function


    Private Function FixQuery(ByVal dbengine As String, ByVal sql As String) As String
        If dbengine = "MSSQL" Then
            ' InStr gives the match position, and any non-zero position counts as true.
            If InStr(UCase(sql), "ORDER BY") Then
                ' Check if there is a TOP xxx statement in the SQL statement. If no; add a TOP statement
                Dim arrSplit() As String
                arrSplit = Split(sql, " ")
                If arrSplit.Length > 4 Then
                    If UCase(arrSplit(1)) <> "TOP" Then
                        ' Mid from position 7 keeps everything after the first six characters, so
                        ' sql must start with SELECT and a space. "SELECT a FROM t ORDER BY a"
                        ' becomes "SELECT TOP 9999999 a FROM t ORDER BY a".
                        sql = "SELECT TOP 9999999 " + Mid(sql, 7, Len(sql) - 6)
                    End If
                End If
            End If
        End If

        Return sql
    End Function

    Public Function SQLCountRecords(ByVal conn As System.Data.OleDb.OleDbConnection, ByVal dbEngine As String, ByVal sql As String, ByVal countSQL As String, ByVal displayDebug As Boolean) As Int32
        Dim TmpCount As Int32 = -1
        Dim cmd As System.Data.OleDb.OleDbCommand
        Dim reader As System.Data.OleDb.OleDbDataReader
        Dim cmdText As String

        ' A caller-supplied count query is run verbatim, and sql is used only in the error text.
        If countSQL <> "" Then
            cmdText = countSQL
        Else
            cmdText = "SELECT COUNT(*) AS ANT FROM (" + FixQuery(dbEngine, sql) + ") AXPDBALIAS"
        End If

        cmd = New System.Data.OleDb.OleDbCommand(cmdText, conn)
        cmd.CommandType = CommandType.Text
        Try

            reader = cmd.ExecuteReader(CommandBehavior.SingleResult)
        Catch ex As Exception
            If displayDebug Then
                Throw New System.Exception("SQL : " + sql + ". " + vbCrLf + "Internal Count query : " + cmdText + ". " + vbCrLf + ex.ToString)
            Else
                Throw ex
            End If
        End Try

        ' If no row comes back, the count stays -1.
        If reader.Read Then
            TmpCount = CType(reader.GetValue(0), Int32)
        End If

        reader.Close()

        Return TmpCount
    End Function

    Public Function GetStringListItem(ByVal slist As String, ByVal n As Integer, ByVal defaultstring As String) As String
        Dim tmpI As Integer
        Dim tmpX As Integer
        Dim tmpExit As Boolean
        Dim tmpStart As Integer
        Dim tmpSlutt As Integer
        Dim tmpRetur As String

        tmpRetur = defaultstring
        tmpX = 0
        tmpExit = False
        tmpStart = 0

        If Not Trim(slist) = "" Then
            'Flytter pointer til n-1 ',' i teksten
            For tmpI = 1 To n - 1
                ' After the loop, tmpStart points at the comma before item n. For "a,b,c" with n =
                ' 2, it is 2.
                tmpStart = InStr(tmpStart + 1, slist, ",")
                If (tmpStart = 0) Then
                    tmpExit = True
                    Exit For
                End If
            Next

            ' Har vi ikke nådd slutten av teksten?
            If Not tmpExit Then
                'Finn start- og sluttpunktet på det som er etter n-te ','.
                'Start posisjon etter forrige ','
                tmpStart = tmpStart + 1
                'Slutt posisjon før neste ','
                tmpSlutt = InStr(tmpStart, slist, ",")
                'Hvis ikke flere ',' så er dette siste element
                If tmpSlutt = 0 Then
                    ' With no comma after the item, it runs to the end of the string.
                    tmpSlutt = Len(slist) + 1
                End If
                'Henter ut string fra tmpStart->tmpSlut
                If tmpStart > 0 And tmpSlutt - tmpStart > 0 Then
                    ' Continuing "a,b,c" with n = 2: start 3, end 4, giving "b". An empty item
                    ' such as the middle one in "a,,c" keeps the default. An n larger than the
                    ' item count exits the loop early and keeps the default.
                    tmpRetur = Mid(slist, tmpStart, tmpSlutt - tmpStart)
                End If
            End If
        End If
        GetStringListItem = tmpRetur
    End Function

    Public Function ItemInStringList(ByVal StringList As String, ByVal Item As String) As Int16
        Dim tmpStringArr() As String
        Dim i As Integer
        Dim tmpResult As Int16 = 0

        If Not (Trim(StringList) = "" Or Trim(Item) = "") Then
            tmpStringArr = Split(StringList, ",")
            For i = 0 To UBound(tmpStringArr)
                ' Items compare trimmed and case-insensitive, so "A, b ,c" with "B" gives 2. The
                ' result is 1-based, and 0 means not found.
                If Trim(UCase(tmpStringArr(i))) = Trim(UCase(Item)) Then
                    tmpResult = i + 1
                    Exit For
                End If
            Next
        End If
        ItemInStringList = tmpResult
    End Function
    Public Function ItemInStringListDelim(ByVal StringList As String, ByVal Item As String, ByVal Delimiter As String) As Int16
        Dim tmpStringArr() As String
        Dim i As Integer
        Dim tmpResult As Int16 = 0

        If Not (Trim(StringList) = "" Or Trim(Item) = "") Then
            tmpStringArr = Split(StringList, Delimiter)
            For i = 0 To UBound(tmpStringArr)
                If Trim(UCase(tmpStringArr(i))) = Trim(UCase(Item)) Then
                    tmpResult = i + 1
                    Exit For
                End If
            Next
        End If
        ItemInStringListDelim = tmpResult
    End Function

    Public Function NumItemInStringList(ByVal StringList As String, ByVal Item As String) As Int16
        Dim tmpResult As Int16 = 0

        Dim i As Int32
        Dim n As Int32

        If Not (IsDBNull(StringList) Or Trim(StringList) = "" Or IsDBNull(Item) Or Trim(Item) = "") Then
            i = 0 'Setter teller
            n = InStr(1, StringList, Item)
            If Not IsDBNull(n) Then
                ' The search resumes one character after each hit, so overlapping hits count:
                ' "aaa" with "aa" gives 2. The Len check caps the loop.
                While Not n = 0 And i < Len(StringList)
                    i = i + 1 'Setter teller
                    n = InStr(n + 1, StringList, Item)
                End While
            End If
            tmpResult = i
        End If
        NumItemInStringList = tmpResult
    End Function

End Class
End Namespace
