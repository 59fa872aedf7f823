''' <summary>
''' A browser's part of the sample sites: GET a page, then post the fields that its form renders,
''' as the grid's client script would.
''' </summary>
Public Class Site
    Public Const Site001 As String = "http://127.0.0.1:8081/"
    Public Const Site003 As String = "http://127.0.0.1:8082/"
    Public Const Site004 As String = "http://127.0.0.1:8083/"

    Private ReadOnly client As HttpClient
    Public Url As String
    Public Html As String
    Public ContentType As String

    Public Sub New()
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    End Sub

    Public Function [Get](url As String) As String
        Me.Url = url
        Return Read(client.GetAsync(url).Result)
    End Function

    ''' <summary>Posts the page's form: its fields as rendered, changed by the given ones.</summary>
    Public Function Post(ParamArray changes As String()) As String
        Dim fields = FormFields(Html)
        For i = 0 To changes.Length - 1 Step 2
            fields(changes(i)) = changes(i + 1)
        Next
        Dim content = New FormUrlEncodedContent(fields)
        Return Read(client.PostAsync(Url, content).Result)
    End Function

    Private Function Read(response As HttpResponseMessage) As String
        Html = response.Content.ReadAsStringAsync().Result
        ContentType = If(response.Content.Headers.ContentType?.ToString(), "")
        Assert.True(response.IsSuccessStatusCode, Html)
        Return Html
    End Function

    ''' <summary>What a browser posts from the form: named inputs (not buttons, checkboxes only when checked), selects, textareas.</summary>
    Public Shared Function FormFields(html As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim name = Attr(m.Value, "name"), type = Attr(m.Value, "type").ToLowerInvariant()
            If name = "" OrElse type = "submit" OrElse type = "image" OrElse type = "button" Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not Regex.IsMatch(m.Value, "\bchecked\b", RegexOptions.IgnoreCase) Then Continue For
            fields(name) = WebUtility.HtmlDecode(Attr(m.Value, "value"))
        Next
        For Each m As Match In Regex.Matches(html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr(m.Groups(1).Value, "name")
            Dim opt = Regex.Match(m.Groups(2).Value, "<option\b[^>]*\bselected\b[^>]*>", RegexOptions.IgnoreCase)
            If Not opt.Success Then opt = Regex.Match(m.Groups(2).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase)
            If name <> "" AndAlso opt.Success Then fields(name) = WebUtility.HtmlDecode(Attr(opt.Value, "value"))
        Next
        For Each m As Match In Regex.Matches(html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name = Attr(m.Groups(1).Value, "name")
            If name <> "" Then fields(name) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        Return fields
    End Function

    Public Shared Function Attr(tag As String, name As String) As String
        Dim m = Regex.Match(tag, "\b" & name & "\s*=\s*(""([^""]*)""|'([^']*)'|([^\s>]+))", RegexOptions.IgnoreCase)
        If Not m.Success Then Return ""
        Return m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value
    End Function

    ''' <summary>The first value of a query on the sample database.</summary>
    Public Shared Function Scalar(sql As String, ParamArray args As Object()) As Object
        Using conn As New MySqlConnection("Server=localhost;Database=Northwind;User ID=northwind;Password=northwind")
            conn.Open()
            Using cmd As New MySqlCommand(sql, conn)
                For i = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, args(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>The text of the grid's data cells, row by row.</summary>
    Public Function Count(pattern As String) As Integer
        Return Regex.Matches(Html, pattern, RegexOptions.IgnoreCase).Count
    End Function
End Class
