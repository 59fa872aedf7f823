Namespace System.Data.OleDb

    ''' <summary>One statement of a command, ready for MySqlConnector.</summary>
    Friend NotInheritable Class SqlStatement
        Public Text As String
        ' How many ? placeholders it holds: the positional parameters are dealt out in order.
        Public ParameterCount As Integer
    End Class

    ''' <summary>
    ''' Turns the T-SQL forms that the project sends into MariaDB's (the session runs in
    ''' sql_mode MSSQL, so [brackets] quote names and || joins strings):
    ''' <list type="bullet">
    ''' <item>a batch whose statements are separated by a line break (or ;) becomes separate
    ''' statements, run in order on one connection;</item>
    ''' <item><c>SELECT [DISTINCT] TOP n ...</c> becomes <c>SELECT [DISTINCT] ... LIMIT n</c>, the
    ''' LIMIT going to the end of that SELECT (after its ORDER BY, before the parenthesis that closes
    ''' a derived table);</item>
    ''' <item><c>SCOPE_IDENTITY()</c> becomes <c>LAST_INSERT_ID()</c>;</item>
    ''' <item>a <c>+</c> next to a string literal (<c>FirstName + ' ' + LastName</c>) becomes
    ''' <c>||</c>.</item>
    ''' </list>
    ''' Everything else (@@IDENTITY, ? parameters, derived tables) MariaDB does itself.
    ''' </summary>
    Friend NotInheritable Class SqlRewriter

        Private Sub New()
        End Sub

        Private Enum TokenKind
            Space
            Comment
            Word
            Number
            Str
            QuotedName
            Param
            Symbol
        End Enum

        Private NotInheritable Class Token
            Public Kind As TokenKind
            Public Text As String
            Public Sub New(ByVal k As TokenKind, ByVal t As String)
                Kind = k
                Text = t
            End Sub
            Public ReadOnly Property Significant() As Boolean
                Get
                    Return Kind <> TokenKind.Space AndAlso Kind <> TokenKind.Comment
                End Get
            End Property
            Public Function IsWord(ByVal ParamArray words() As String) As Boolean
                If Kind <> TokenKind.Word Then Return False
                For Each w As String In words
                    If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
                Next
                Return False
            End Function
            Public Function IsSymbol(ByVal s As String) As Boolean
                Return Kind = TokenKind.Symbol AndAlso Text = s
            End Function
        End Class

        ''' <summary>
        ''' The real OleDbCommand hands its text to the provider as written, whereas this stub
        ''' rewrites T-SQL forms for MariaDB and splits the batch into separate statements.
        ''' </summary>
        Public Shared Function Rewrite(ByVal sql As String) As List(Of SqlStatement)
            Dim result As New List(Of SqlStatement)
            For Each stmt As List(Of Token) In SplitBatch(Tokenize(sql))
                RewriteTop(stmt)
                Dim params As Integer = 0
                For i As Integer = 0 To stmt.Count - 1
                    Dim t As Token = stmt(i)
                    If t.Kind = TokenKind.Param Then
                        params += 1
                    ElseIf t.IsWord("SCOPE_IDENTITY") Then
                        t.Text = "LAST_INSERT_ID"
                    ElseIf t.IsSymbol("+") Then
                        Dim p As Token = Neighbour(stmt, i, -1)
                        Dim n As Token = Neighbour(stmt, i, 1)
                        If (p IsNot Nothing AndAlso p.Kind = TokenKind.Str) OrElse (n IsNot Nothing AndAlso n.Kind = TokenKind.Str) Then
                            t.Text = "||"
                        End If
                    End If
                Next
                Dim sb As New StringBuilder()
                For Each t As Token In stmt
                    sb.Append(t.Text)
                Next
                Dim s As New SqlStatement()
                s.Text = sb.ToString().Trim()
                s.ParameterCount = params
                If s.Text.Length > 0 Then result.Add(s)
            Next
            Return result
        End Function

        Private Shared Function Tokenize(ByVal s As String) As List(Of Token)
            Dim tokens As New List(Of Token)
            Dim i As Integer = 0
            Dim n As Integer = s.Length
            While i < n
                Dim c As Char = s(i)
                Dim start As Integer = i
                Dim k As TokenKind
                If Char.IsWhiteSpace(c) Then
                    While i < n AndAlso Char.IsWhiteSpace(s(i))
                        i += 1
                    End While
                    k = TokenKind.Space
                ElseIf c = "-"c AndAlso i + 1 < n AndAlso s(i + 1) = "-"c Then
                    While i < n AndAlso s(i) <> ControlChars.Lf AndAlso s(i) <> ControlChars.Cr
                        i += 1
                    End While
                    k = TokenKind.Comment
                ElseIf c = "/"c AndAlso i + 1 < n AndAlso s(i + 1) = "*"c Then
                    Dim e As Integer = s.IndexOf("*/", i + 2, StringComparison.Ordinal)
                    i = If(e < 0, n, e + 2)
                    k = TokenKind.Comment
                ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso s(i + 1) = "'"c) Then
                    If c <> "'"c Then i += 1
                    i = SkipQuoted(s, i, "'"c)
                    k = TokenKind.Str
                ElseIf c = """"c OrElse c = "`"c Then
                    i = SkipQuoted(s, i, c)
                    k = TokenKind.QuotedName
                ElseIf c = "["c Then
                    i = SkipQuoted(s, i, "]"c)
                    k = TokenKind.QuotedName
                ElseIf c = "?"c Then
                    i += 1
                    k = TokenKind.Param
                ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c OrElse c = "$"c Then
                    While i < n AndAlso (Char.IsLetterOrDigit(s(i)) OrElse s(i) = "_"c OrElse s(i) = "@"c OrElse s(i) = "#"c OrElse s(i) = "$"c)
                        i += 1
                    End While
                    k = TokenKind.Word
                ElseIf Char.IsDigit(c) Then
                    While i < n AndAlso (Char.IsLetterOrDigit(s(i)) OrElse s(i) = "."c)
                        i += 1
                    End While
                    k = TokenKind.Number
                Else
                    i += 1
                    k = TokenKind.Symbol
                End If
                tokens.Add(New Token(k, s.Substring(start, i - start)))
            End While
            Return tokens
        End Function

        ''' <summary>Skips a quoted item that starts at i; a doubled closing quote stays inside.</summary>
        Private Shared Function SkipQuoted(ByVal s As String, ByVal i As Integer, ByVal closing As Char) As Integer
            i += 1
            While i < s.Length
                If s(i) = closing Then
                    If i + 1 < s.Length AndAlso s(i + 1) = closing Then
                        i += 2
                    Else
                        Return i + 1
                    End If
                Else
                    i += 1
                End If
            End While
            Return i
        End Function

        Private Shared Function Neighbour(ByVal list As List(Of Token), ByVal i As Integer, ByVal direction As Integer) As Token
            i += direction
            While i >= 0 AndAlso i < list.Count
                If list(i).Significant Then Return list(i)
                i += direction
            End While
            Return Nothing
        End Function

        ''' <summary>
        ''' Splits at ; and at a line break that ends one statement and starts the next (the next line
        ''' begins with SELECT, INSERT, UPDATE or DELETE, outside parentheses, and the text before it
        ''' is a whole statement: not a UNION half, not INSERT ... SELECT).
        ''' </summary>
        Private Shared Function SplitBatch(ByVal tokens As List(Of Token)) As List(Of List(Of Token))
            Dim batches As New List(Of List(Of Token))
            Dim current As New List(Of Token)
            Dim depth As Integer = 0
            For i As Integer = 0 To tokens.Count - 1
                Dim t As Token = tokens(i)
                If t.IsSymbol("(") Then
                    depth += 1
                ElseIf t.IsSymbol(")") Then
                    depth -= 1
                ElseIf depth <= 0 AndAlso t.IsSymbol(";") Then
                    batches.Add(current)
                    current = New List(Of Token)
                    depth = 0
                    Continue For
                ElseIf depth <= 0 AndAlso t.Kind = TokenKind.Space AndAlso (t.Text.IndexOf(ControlChars.Lf) >= 0 OrElse t.Text.IndexOf(ControlChars.Cr) >= 0) Then
                    Dim nextToken As Token = Neighbour(tokens, i, 1)
                    If nextToken IsNot Nothing AndAlso nextToken.IsWord("SELECT", "INSERT", "UPDATE", "DELETE") AndAlso EndsStatement(current, nextToken) Then
                        batches.Add(current)
                        current = New List(Of Token)
                        depth = 0
                        Continue For
                    End If
                End If
                current.Add(t)
            Next
            batches.Add(current)
            Return batches
        End Function

        Private Shared Function EndsStatement(ByVal current As List(Of Token), ByVal nextToken As Token) As Boolean
            Dim first As Token = Nothing
            Dim last As Token = Nothing
            Dim hasValues As Boolean = False
            Dim hasQuery As Boolean = False
            Dim depth As Integer = 0
            For Each t As Token In current
                If Not t.Significant Then Continue For
                If first Is Nothing Then first = t
                last = t
                If t.IsSymbol("(") Then depth += 1
                If t.IsSymbol(")") Then depth -= 1
                If depth = 0 AndAlso t.IsWord("VALUES", "VALUE") Then hasValues = True
                If depth = 0 AndAlso t.IsWord("SELECT", "INSERT", "UPDATE", "DELETE") Then hasQuery = True
            Next
            If first Is Nothing Then Return False
            If last.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT", "AS", "AND", "OR", "NOT", "IN", "EXISTS", "ON", "WHERE", "FROM", "JOIN", "SELECT", "DISTINCT", "THEN", "ELSE", "WHEN", "SET") Then Return False
            If last.Kind = TokenKind.Symbol AndAlso Not last.IsSymbol(")") Then Return False
            If first.IsWord("INSERT") AndAlso Not hasValues AndAlso nextToken.IsWord("SELECT") Then Return False
            If first.IsWord("WITH") AndAlso Not hasQuery Then Return False
            If first.IsWord("CREATE", "ALTER", "DECLARE", "BEGIN", "IF") Then Return False
            Return True
        End Function

        ''' <summary>
        ''' SELECT [DISTINCT|ALL] TOP n (or TOP (n)) loses its TOP, and LIMIT n goes to the end of that
        ''' SELECT. A SELECT that a UNION follows is put in parentheses, since TOP belongs to it alone.
        ''' TOP ... PERCENT is left alone.
        ''' </summary>
        Private Shared Sub RewriteTop(ByVal stmt As List(Of Token))
            Dim guard As Integer = 0
            Do
                guard += 1
                If guard > 100 Then Exit Do
                Dim found As Boolean = False
                For k As Integer = 0 To stmt.Count - 1
                    If Not stmt(k).IsWord("SELECT") Then Continue For
                    Dim j As Integer = NextSignificant(stmt, k)
                    If j >= 0 AndAlso stmt(j).IsWord("DISTINCT", "ALL") Then j = NextSignificant(stmt, j)
                    If j < 0 OrElse Not stmt(j).IsWord("TOP") Then Continue For
                    Dim topIndex As Integer = j
                    Dim countText As String
                    Dim lastOfTop As Integer
                    j = NextSignificant(stmt, topIndex)
                    If j < 0 Then Continue For
                    If stmt(j).Kind = TokenKind.Number Then
                        countText = stmt(j).Text
                        lastOfTop = j
                    ElseIf stmt(j).IsSymbol("(") Then
                        Dim numIndex As Integer = NextSignificant(stmt, j)
                        Dim closeIndex As Integer = If(numIndex < 0, -1, NextSignificant(stmt, numIndex))
                        If numIndex < 0 OrElse closeIndex < 0 OrElse stmt(numIndex).Kind <> TokenKind.Number OrElse Not stmt(closeIndex).IsSymbol(")") Then Continue For
                        countText = stmt(numIndex).Text
                        lastOfTop = closeIndex
                    Else
                        Continue For
                    End If
                    Dim after As Integer = NextSignificant(stmt, lastOfTop)
                    If after >= 0 AndAlso stmt(after).IsWord("PERCENT") Then Continue For

                    ' Remove "TOP n" and the space after it.
                    Dim removeEnd As Integer = lastOfTop
                    If removeEnd + 1 < stmt.Count AndAlso stmt(removeEnd + 1).Kind = TokenKind.Space Then removeEnd += 1
                    stmt.RemoveRange(topIndex, removeEnd - topIndex + 1)

                    ' Find where this SELECT ends.
                    Dim depth As Integer = 0
                    Dim endIndex As Integer = stmt.Count
                    Dim beforeUnion As Boolean = False
                    For m As Integer = k + 1 To stmt.Count - 1
                        Dim t As Token = stmt(m)
                        If t.IsSymbol("(") Then
                            depth += 1
                        ElseIf t.IsSymbol(")") Then
                            If depth = 0 Then
                                endIndex = m
                                Exit For
                            End If
                            depth -= 1
                        ElseIf depth = 0 AndAlso t.IsWord("UNION", "EXCEPT", "INTERSECT") Then
                            endIndex = m
                            beforeUnion = True
                            Exit For
                        End If
                    Next
                    ' Insert after the last significant token before endIndex.
                    Dim insertAt As Integer = endIndex
                    While insertAt - 1 > k AndAlso Not stmt(insertAt - 1).Significant
                        insertAt -= 1
                    End While
                    Dim limit As New List(Of Token)
                    limit.Add(New Token(TokenKind.Space, " "))
                    limit.Add(New Token(TokenKind.Word, "LIMIT"))
                    limit.Add(New Token(TokenKind.Space, " "))
                    limit.Add(New Token(TokenKind.Number, countText))
                    If beforeUnion Then limit.Add(New Token(TokenKind.Symbol, ")"))
                    stmt.InsertRange(insertAt, limit)
                    If beforeUnion Then stmt.Insert(k, New Token(TokenKind.Symbol, "("))
                    found = True
                    Exit For
                Next
                If Not found Then Exit Do
            Loop
        End Sub

        Private Shared Function NextSignificant(ByVal list As List(Of Token), ByVal i As Integer) As Integer
            i += 1
            While i < list.Count
                If list(i).Significant Then Return i
                i += 1
            End While
            Return -1
        End Function

    End Class

End Namespace
