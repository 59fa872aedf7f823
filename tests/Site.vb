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

    ''' <summary>How often the pattern matches the page.</summary>
    Public Function Count(pattern As String) As Integer
        Return Regex.Matches(Html, pattern, RegexOptions.IgnoreCase).Count
    End Function

    ''' <summary>The navigation bar's "Record (a..b) of n".</summary>
    Public Function Range() As String
        Return Regex.Match(Html, "Record \(\d+\.\.\d+\) of \d+").Value
    End Function

    ''' <summary>The texts of one grid column (grid tag 1 unless given).</summary>
    Public Function Column(col As Integer, Optional tag As Integer = 1) As List(Of String)
        Return Regex.Matches(Html, "elrenex" & tag & "cell_\d+_" & col & """[^>]*>([^<]*)<").Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToList()
    End Function

    ''' <summary>Sample12's trace: the ListBox1 entries, the last n of them if given.</summary>
    Public Function Events(Optional last As Integer = 0) As List(Of String)
        Dim list = Regex.Match(Html, "<select[^>]*name=""ListBox1"".*?</select>", RegexOptions.Singleline).Value
        Dim entries = Regex.Matches(list, "<option[^>]*value=""([^""]*)""").Select(Function(m) m.Groups(1).Value).ToList()
        Return If(last > 0, entries.TakeLast(last).ToList(), entries)
    End Function

    ''' <summary>GETs the page and presses the grid's Add.</summary>
    Public Function OpenAddForm(url As String) As String
        Me.Get(url)
        Return Post("Dorrimex1FormAddG", "1", "Dorrimex1FormDisplay", "FORMONEREC", "Dorrimex1CurrRecord", "1")
    End Function

    ''' <summary>Presses the form's Save with the given fields changed.</summary>
    Public Function Save(ParamArray fields As String()) As String
        Return Post({"Dorrimex1FormEdit", "", "Dorrimex1FormUpdate", "Save"}.Concat(fields).ToArray())
    End Function

    ''' <summary>Opens the record in the form view (the index link), then presses Edit.</summary>
    Public Shared Function EditRecord(url As String, id As Integer) As Site
        Dim s As New Site()
        s.Get(url)
        s.Post("Dorrimex1FormDisplay", "FORMONEREC", "Dorrimex1PK", CStr(id), "Dorrimex1Bookmark", "1", "Dorrimex1CurrRecord", "1")
        s.Post("Dorrimex1FormEdit", "Edit", "Dorrimex1PK", CStr(id))
        Return s
    End Function

    ''' <summary>Eight hex digits after the prefix, to tell our own rows apart.</summary>
    Public Shared Function Unique(Optional prefix As String = "") As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>A product of our own; a name starting with "0" sorts before the sample rows.</summary>
    Public Shared Function NewProduct(name As String, Optional supplier As Integer = 1, Optional category As Integer = 2, Optional price As Decimal = 1D, Optional stock As Integer = 0) As Integer
        Scalar("INSERT INTO Products (ProductName, SupplierID, CategoryID, QuantityPerUnit, UnitPrice, UnitsInStock) VALUES (@p0, @p1, @p2, '6', @p3, @p4)", name, supplier, category, price, stock)
        Return ProductId(name)
    End Function

    Public Shared Function ProductId(name As String) As Integer
        Return CInt(Scalar("SELECT ProductID FROM Products WHERE ProductName = @p0", name))
    End Function

    Public Shared Function ProductName(id As Integer) As String
        Return CStr(Scalar("SELECT ProductName FROM Products WHERE ProductID = @p0", id))
    End Function

    Public Shared Sub DeleteProduct(id As Integer)
        Scalar("DELETE FROM Products WHERE ProductID = @p0", id)
    End Sub
End Class
