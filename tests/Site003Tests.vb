''' <summary>The 003 site's pages and the grid's own jobs on them, posted as the grid's client script posts them.</summary>
Public Class Site003Tests
    ''' <summary>
    ''' Every page path below is built by appending a file name to this root.
    ''' </summary>
    Private Const Root As String = Site.Site003

    ''' <summary>A product of our own, added through Sample12's form.</summary>
    Private Shared Function AddProduct(name As String) As Integer
        Dim s As New Site()
        s.OpenAddForm(Root & "Sample12.aspx")
        s.Save("Dorrimex1_Form_ProductName", name, "Dorrimex1_Form_SupplierID", "1", "Dorrimex1_Form_CategoryID", "2")
        ' The key comes from a name lookup after the save, not from the page, so it stays valid
        ' even if the page's markup changes.
        Return Site.ProductId(name)
    End Function

    <Fact>
    Public Sub Sample1ShowsProductsUpToTheUnlicensedLimit()
        Dim s As New Site()
        s.Get(Root & "Sample1.aspx")
        Assert.Equal(20, s.Count("<tr id=""elrenex1row_"))
        ' The range text reads 1..20 of 30, which matches the unlicensed limit of 20 rows on the
        ' first page.
        Assert.Equal("Record (1..20) of 30", s.Range())
        Assert.Contains("(unlicensed copy)", s.Html)
        ' Posting 50 as the maximum record count raises the page size above the 30 products, so
        ' all 30 rows are expected.
        s.Post("Dorrimex1maxrecords", "50")
        Assert.Equal(30, s.Count("<tr id=""elrenex1row_"))
    End Sub

    <Fact>
    Public Sub NavigationBarPages()
        Dim s As New Site()
        s.Get(Root & "Sample1.aspx")
        ' With a page size of 5 the range walks as follows: NEXT shows 6..10, LAST jumps to
        ' 26..30, PREV steps back to 21..25, and FIRST returns to 1..5.
        s.Post("Dorrimex1maxrecords", "5")
        Assert.Equal("Record (1..5) of 30", s.Range())
        s.Post("Dorrimex1NEXT.x", "1", "Dorrimex1NEXT.y", "1")
        Assert.Equal("Record (6..10) of 30", s.Range())
        s.Post("Dorrimex1LAST.x", "1", "Dorrimex1LAST.y", "1")
        Assert.Equal("Record (26..30) of 30", s.Range())
        s.Post("Dorrimex1PREV.x", "1", "Dorrimex1PREV.y", "1")
        Assert.Equal("Record (21..25) of 30", s.Range())
        s.Post("Dorrimex1FIRST.x", "1", "Dorrimex1FIRST.y", "1")
        Assert.Equal("Record (1..5) of 30", s.Range())
    End Sub

    <Fact>
    Public Sub HeaderClickSortsAscendingThenDescending()
        Dim s As New Site()
        s.Get(Root & "Sample1.aspx")
        ' Sorts on field 1 ascending. Column 1 is parsed as decimals so the order is checked
        ' numerically rather than as text.
        s.Post("Dorrimex1OrderByFields", "1", "Dorrimex1OrderByDesc", "false", "Dorrimex1CurrRecord", "1")
        Dim asc = s.Column(1).Select(Function(v) CDec(v)).ToList()
        Assert.Equal(asc.OrderBy(Function(v) v), asc)
        Assert.Contains("orderasc.gif", s.Html)
        ' After an ascending sort, the header script for that field is expected to pass true, so
        ' the next click asks for descending order.
        Assert.Contains("__axporderby(this, '1','1',true)", s.Html)
        s.Post("Dorrimex1OrderByFields", "1", "Dorrimex1OrderByDesc", "true", "Dorrimex1CurrRecord", "1")
        Dim desc = s.Column(1).Select(Function(v) CDec(v)).ToList()
        Assert.Equal(desc.OrderByDescending(Function(v) v), desc)
        ' Besides each list being ordered, the first value must rise. This shows the second post
        ' actually reversed the sort rather than leaving the ascending rows in place.
        Assert.True(desc(0) > asc(0))
    End Sub

    <Fact>
    Public Sub IndexLinkOpensTheRecordInTheFormView()
        Dim s As New Site()
        s.Get(Root & "Sample1.aspx")
        ' Index 2 of the zero-based column list is the third row, which is the record the '3' in
        ' the form-open script refers to.
        Dim name = s.Column(2)(2)
        Assert.Contains("__axpformopen(this, '1','','','3',false)", s.Html)
        ' Posts the same fields that __axpformopen would post for record 3.
        s.Post("Dorrimex1FormDisplay", "FORMONEREC", "Dorrimex1PK", "", "Dorrimex1Bookmark", "3", "Dorrimex1CurrRecord", "3")
        Assert.Contains("Record 3 of 30", s.Html)
        ' The form view must show the same name that the grid listed in that row.
        Assert.Contains("<td class=""AXDBTableFormDataView"">" & name & "</td>", s.Html)
    End Sub

    <Fact>
    Public Sub EditAndSaveUpdatesTheRow()
        Dim id = AddProduct(Site.Unique("Edit me "))
        ' Works on a product this test added, so editing it leaves the shared data untouched.
        Dim s = Site.EditRecord(Root & "Sample12.aspx", id)
        Dim name = Site.Unique("Edited ")
        s.Save("Dorrimex1_Form_ProductName", name)
        Assert.Contains("[Record saved ok]", s.Html)
        ' After the save, the form is expected to be shown again holding the new name.
        Assert.Contains("value=""" & name & """", s.Html)
        Assert.Equal(name, Site.ProductName(id))
        Site.DeleteProduct(id)
    End Sub

    <Fact>
    Public Sub AddAndSaveShowsTheNewRecord()
        Dim s As New Site()
        s.Get(Root & "Sample12.aspx")
        ' The add script is expected to carry these arguments. The post below sends the fields
        ' that script would send.
        Assert.Contains("__axpformadd(this, '1','','1','0',false)", s.Html)
        s.Post("Dorrimex1FormAddG", "1", "Dorrimex1FormDisplay", "FORMONEREC", "Dorrimex1CurrRecord", "1")
        Assert.Contains("name=""Dorrimex1_Form_ProductName"" value=""""", s.Html)
        Dim name = Site.Unique("Added ")
        s.Save("Dorrimex1_Form_ProductName", name, "Dorrimex1_Form_UnitPrice", "2.5")
        Assert.Contains("[New record saved ok]", s.Html)
        Dim id = Site.ProductId(name)
        ' After the insert, the form must show the key the database gave the new row.
        Assert.Contains("name=""Dorrimex1_Form_ProductID"" value=""" & CStr(id) & """", s.Html)
        Assert.Contains("value=""" & name & """", s.Html)
        Site.DeleteProduct(id)
    End Sub

    <Fact>
    Public Sub CopyInsertsACopyOfTheCurrentRecord()
        Dim s As New Site()
        s.Get(Root & "Sample12.aspx")
        ' Opens product 2 in the form view so Copy has a current record to start from.
        s.Post("Dorrimex1FormDisplay", "FORMONEREC", "Dorrimex1PK", "2", "Dorrimex1Bookmark", "2", "Dorrimex1CurrRecord", "2")
        s.Post("Dorrimex1FormCopy", "Copy")
        ' The copy's key field is empty, so saving it inserts a new row rather than updating
        ' product 2.
        Assert.Contains("name=""Dorrimex1_Form_ProductID"" value=""""", s.Html)
        ' Captures the supplier carried over from product 2 so it can be compared with the saved
        ' copy.
        Dim supplier = Regex.Match(s.Html, "name=""Dorrimex1_Form_SupplierID"" value=""(\d+)""").Groups(1).Value
        Assert.NotEqual("", supplier)
        Dim name = Site.Unique("Copied ")
        s.Save("Dorrimex1_Form_ProductName", name)
        Assert.Contains("[New record saved ok]", s.Html)
        Assert.Equal(CInt(supplier), CInt(Site.Scalar("SELECT SupplierID FROM Products WHERE ProductName = @p0", name)))
        Site.Scalar("DELETE FROM Products WHERE ProductName = @p0", name)
    End Sub

    <Fact>
    Public Sub DeleteAsksAndRemovesTheRow()
        Dim id = AddProduct(Site.Unique("Delete me "))
        Dim s = Site.EditRecord(Root & "Sample12.aspx", id)
        ' The delete button is expected to ask this question through the browser's confirm dialog
        ' before posting.
        Assert.Contains("confirm('Delete this product?')", s.Html)
        ' Posts Delete with Edit cleared, the way the button posts once the confirm is accepted.
        s.Post("Dorrimex1FormEdit", "", "Dorrimex1FormDelete", "Delete")
        Assert.Contains("[Record deleted]", s.Html)
        Assert.Equal(0L, CLng(Site.Scalar("SELECT COUNT(*) FROM Products WHERE ProductID = @p0", id)))
    End Sub

    <Fact>
    Public Sub EmptyRequiredFieldIsRefused()
        Dim id = AddProduct(Site.Unique("Required "))
        Dim s = Site.EditRecord(Root & "Sample12.aspx", id)
        ' Blanking the required name must block the save.
        s.Save("Dorrimex1_Form_ProductName", "")
        Assert.DoesNotContain("[Record saved ok]", s.Html)
        Assert.Contains("required fields", s.Html)
        ' The stored name must still start with the prefix given to AddProduct, which shows the
        ' row was not changed.
        Assert.StartsWith("Required ", Site.ProductName(id))
        Site.DeleteProduct(id)
    End Sub

    <Fact>
    Public Sub Sample11LooksUpReportsToAndFillsDefaults()
        Dim s As New Site()
        s.OpenAddForm(Root & "Sample11.aspx")
        Dim boss = CStr(Site.Scalar("SELECT CONCAT(FirstName, ' ', LastName) FROM Employees WHERE EmployeeID = 1"))
        Assert.Matches("<select id=""Dorrimex1_Form_ReportsTo"" name=""Dorrimex1_Form_ReportsTo"">", s.Html)
        Assert.Contains("<option selected value=""1"">" & boss, s.Html)
        Assert.Contains("Reports to", s.Html)
        Assert.Contains("name=""Dorrimex1_Form_City"" value=""London""", s.Html)
        Assert.Contains("rows=10", s.Html)
        Assert.Contains("ElrenexDBRequiredFieldLabel"">LastName", s.Html)
    End Sub

    <Fact>
    Public Sub Sample11ShowsTheSavedEmployeeAndSavesItAgain()
        Dim s As New Site()
        s.OpenAddForm(Root & "Sample11.aspx")
        ' " & Co" puts an ampersand in the name so the checks below see it HTML-encoded as &amp;
        ' in the page and stored raw in the table.
        Dim last = Site.Unique("Last ") & " & Co"
        s.Save("Dorrimex1_Form_LastName", last, "Dorrimex1_Form_FirstName", "Ann")
        Assert.Contains("[New record saved ok]", s.Html)
        Assert.Contains("name=""Dorrimex1_Form_LastName"" value=""" & WebUtility.HtmlEncode(last) & """", s.Html)
        Assert.Contains(">Ann " & WebUtility.HtmlEncode(last) & vbCrLf, s.Html)
        Dim id = CStr(Site.Scalar("SELECT EmployeeID FROM Employees WHERE LastName = @p0", last))
        ' The saved form carries the new row's key and an empty insert flag. The next save is
        ' therefore expected to update this row.
        Assert.Equal(id, Site.FormFields(s.Html)("Dorrimex1_Form_EmployeeID"))
        Assert.Equal("", Site.FormFields(s.Html)("Dorrimex1FormInsert"))
        s.Save("Dorrimex1_Form_City", "Oslo")
        Assert.Contains("[Record saved ok]", s.Html)
        ' A count of 1 shows the second save updated the existing row instead of adding another
        ' one.
        Assert.Equal(1L, CLng(Site.Scalar("SELECT COUNT(*) FROM Employees WHERE LastName = @p0", last)))
        Assert.Equal("Oslo", CStr(Site.Scalar("SELECT City FROM Employees WHERE EmployeeID = @p0", id)))
        ' A text that is not a date must be reported back, with its ampersand encoded in the
        ' message.
        s.Save("Dorrimex1_Form_BirthDate", "soon & later")
        Assert.Contains(">soon &amp; later is not a valid date<", s.Html)
        Site.Scalar("DELETE FROM Employees WHERE LastName = @p0", last)
    End Sub

    <Fact>
    Public Sub ExcelIconDownloadsTheGrid()
        Dim s As New Site()
        s.Get(Root & "Sample1.aspx")
        s.Post("Dorrimex1ToExcel.x", "1", "Dorrimex1ToExcel.y", "1")
        Assert.Equal("application/vnd.ms-excel", s.ContentType)
        ' 31 row tags are expected: one header row plus the 30 products, which is more than the 20
        ' rows the page shows on screen.
        Assert.Equal(31, s.Count("<tr>"))
        Assert.Contains("<th >ProductName</th>", s.Html)
    End Sub

    <Fact>
    Public Sub Sample13ShowsTheStoredProcedureResult()
        Dim s As New Site()
        s.Get(Root & "Sample13.aspx")
        ' Counts the distinct products on all ERNSH orders. The page's range text is expected to
        ' end with that total.
        Dim total = CLng(Site.Scalar("SELECT COUNT(DISTINCT ProductID) FROM `Order Details` d JOIN Orders o ON o.OrderID = d.OrderID WHERE o.CustomerID = 'ERNSH'"))
        Assert.Contains("of " & total, s.Html)
        Assert.Contains(">Total<", s.Html)
    End Sub

    <Fact>
    Public Sub Sample14ShowsTheDataTable()
        Dim s As New Site()
        s.Get(Root & "Sample14.aspx")
        Assert.Equal("Record (1..20) of 30", s.Range())
        Assert.Contains(Site.ProductName(1), s.Html)
    End Sub

    <Fact>
    Public Sub Sample12ListsTheEventsInFiringOrder()
        Dim s As New Site()
        s.Get(Root & "Sample12.aspx")
        ' The first GET is expected to raise six events, with grid Init coming before Page_Init.
        Assert.Equal({"ElrenexDataGrid1.Init", "Page_Init", "Page_Load", "ElrenexDataGrid1.Load", "Page_PreRender", "ElrenexDataGrid1.PreRender"}, s.Events(6))
        s.Post("Dorrimex1FormAddG", "1", "Dorrimex1FormDisplay", "FORMONEREC", "Dorrimex1CurrRecord", "1")
        ' A posted add raises AddClick between grid load and page pre-render.
        Assert.Equal({"Page_Load", "ElrenexDataGrid1.Load", "ElrenexDataGrid1.AddClick", "Page_PreRender", "ElrenexDataGrid1.PreRender"}, s.Events(5))
    End Sub

    <Fact>
    Public Sub Sample10LinksEachCustomerToItsEditPage()
        Dim s As New Site()
        s.Get(Root & "Sample10.aspx")
        Assert.Contains("href=""Sample10_EditCustomer.aspx?CustomerId=ERNSH""", s.Html)
        s.Get(Root & "Sample10_EditCustomer.aspx?CustomerId=ERNSH")
        Dim name = CStr(Site.Scalar("SELECT CompanyName FROM Customers WHERE CustomerID = 'ERNSH'"))
        ' The edit page must load the customer's stored name into the CompanyName field.
        Assert.Contains("name=""Dorrimex1_Form_CompanyName"" value=""" & name & """", s.Html)
    End Sub

    <Fact>
    Public Sub CalendarPicksADate()
        Dim s As New Site()
        s.Get(Root & "Calendar.aspx?selected=2024-03-05&id=BirthDate&formname=Form1")
        Assert.Contains("window.opener.SetDate(", s.Html)
        ' The calendar's postback argument is the day count since 1 Jan 2000. For 15 Mar 2024 that
        ' is 8766 days to 1 Jan 2024, plus 31 + 29 + 14, giving 8840.
        s.Post("__EVENTTARGET", "Cal", "__EVENTARGUMENT", CStr((New Date(2024, 3, 15) - New Date(2000, 1, 1)).Days))
        Assert.Matches("name=""datechosen""[^>]*value=""03/15/2024""", s.Html)
        s.Get(Root & "Calendar.aspx?id=BirthDate&formname=Form1")
        ' Without a selected date the calendar starts on today. The escaped slashes keep "/"
        ' literal whatever the current culture's date separator is.
        Assert.Matches("name=""datechosen""[^>]*value=""" & Date.Today.ToString("MM\/dd\/yyyy") & """", s.Html)
    End Sub
End Class
