''' <summary>The 004 site's pages Calendar, Sample1 to Sample14 and the SkinChooser, posted as a browser posts them.</summary>
Public Class Site004Part1Tests
    ''' <summary>
    ''' Every page and static file path in this class is built by appending to this root.
    ''' </summary>
    Private Const Root As String = Site.Site004

    ''' <summary>A customer of our own with two orders.</summary>
    Friend Shared Function NewCustomerWithOrders() As String
        ' The customer key is "Z" plus four upper-cased characters of Site.Unique(), so it is five
        ' characters long.
        Dim id = "Z" & Site.Unique().Substring(0, 4).ToUpperInvariant()
        ' The "0 Test " name prefix and the key make the company name unique and easy to match in
        ' the list pages.
        Site.Scalar("INSERT INTO Customers (CustomerID, CompanyName) VALUES (@p0, @p1)", id, "0 Test " & id)
        ' Adds two orders dated on consecutive days, which gives the order grids on Sample9 and
        ' Sample9b exactly two rows.
        Site.Scalar("INSERT INTO Orders (CustomerID, EmployeeID, OrderDate) VALUES (@p0, 1, '2024-01-02'), (@p0, 1, '2024-01-03')", id)
        Return id
    End Function

    ''' <summary>
    ''' Removes the orders before the customer they reference, undoing NewCustomerWithOrders in
    ''' reverse order.
    ''' </summary>
    Friend Shared Sub DeleteCustomer(id As String)
        Site.Scalar("DELETE FROM Orders WHERE CustomerID = @p0", id)
        Site.Scalar("DELETE FROM Customers WHERE CustomerID = @p0", id)
    End Sub

    <Fact>
    Public Sub CalendarPicksADate()
        Dim s As New Site()
        s.Get(Root & "Calendar.aspx?selected=2024-03-05&id=BirthDate&formname=Form1")
        ' On this site the quotes inside the SetDate call are rendered as &#39;, so the test
        ' expects the encoded form.
        Assert.Contains("window.opener.SetDate(&#39;Form1&#39;,&#39;BirthDate&#39;", s.Html)
        s.Post("__EVENTTARGET", "Cal", "__EVENTARGUMENT", CStr((New Date(2024, 3, 15) - New Date(2000, 1, 1)).Days))
        ' This site writes the chosen date without leading zeros, as M/d/yyyy.
        Assert.Matches("name=""datechosen""[^>]*value=""3/15/2024""", s.Html)
        s.Post("__EVENTTARGET", "YearSelect", "YearSelect", "2020")
        ' Picking the year 2020 keeps March but moves the day to the 1st.
        Assert.Matches("name=""datechosen""[^>]*value=""3/1/2020""", s.Html)
        s.Get(Root & "Calendar.aspx?id=BirthDate&formname=Form1")
        ' The escaped slashes keep the separator literal in the expected default date.
        Assert.Matches("name=""datechosen""[^>]*value=""" & Date.Today.ToString("M\/d\/yyyy") & """", s.Html)
    End Sub

    <Fact>
    Public Sub Sample1ShowsProductsUpToTheUnlicensedLimit()
        Dim s As New Site()
        s.Get(Root & "Sample1.aspx")
        Assert.Contains("Record (1..20) of 30", s.Html)
        Assert.Contains("(unlicensed copy)", s.Html)
    End Sub

    <Fact>
    Public Sub PagesNameUtf8()
        Dim s As New Site()
        s.Get(Root & "Sample28.aspx")
        ' The response's content type must declare UTF-8, compared without regard to case.
        Assert.Contains("charset=utf-8", s.ContentType, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Theory>
    <InlineData("Sample2.aspx")>
    <InlineData("Sample28.aspx")>
    Public Sub Sample2And28EditAProduct(page As String)
        ' Each run of the theory edits a product of its own whose name includes the page file
        ' name.
        Dim id = Site.NewProduct(Site.Unique("0 " & page & " "))
        Dim s = Site.EditRecord(Root & page, id)
        Dim name = Site.Unique("0 " & page & " edited ")
        s.Save("Dorrimex1_Form_ProductName", name)
        Assert.Contains("[Record saved ok]", s.Html)
        Assert.Equal(name, Site.ProductName(id))
        Site.DeleteProduct(id)
    End Sub

    <Fact>
    Public Sub Sample3AddsAProduct()
        Dim s As New Site()
        s.OpenAddForm(Root & "Sample3.aspx")
        Dim name = Site.Unique("0 S3 ")
        s.Save("Dorrimex1_Form_ProductName", name, "Dorrimex1_Form_SupplierID", "1", "Dorrimex1_Form_CategoryID", "2")
        Assert.Contains("[New record saved ok]", s.Html)
        Dim id = Site.ProductId(name)
        ' The saved form must show the key the database gave the new product.
        Assert.Contains("name=""Dorrimex1_Form_ProductID"" value=""" & id & """", s.Html)
        Site.DeleteProduct(id)
    End Sub

    <Fact>
    Public Sub Sample3bOffersSupplierAndCategoryByName()
        Dim id = Site.NewProduct(Site.Unique("0 S3b "))
        Dim s = Site.EditRecord(Root & "Sample3b.aspx", id)
        Dim supplier = CStr(Site.Scalar("SELECT CompanyName FROM Suppliers WHERE SupplierID = 1"))
        Dim category = CStr(Site.Scalar("SELECT CategoryName FROM Categories WHERE CategoryID = 2"))
        ' The pattern skips any options before the selected one, so the test only requires that
        ' supplier 1 is selected with its company name. Regex.Escape keeps special characters in
        ' the name literal.
        Assert.Matches("<select id=""Dorrimex1_Form_SupplierID""[^>]*>[^<]*(<option[^>]*>[^<]*)*<option selected value=""1"">" & Regex.Escape(supplier), s.Html)
        Assert.Matches("<select id=""Dorrimex1_Form_CategoryID""[^>]*>[^<]*(<option[^>]*>[^<]*)*<option selected value=""2"">" & Regex.Escape(category), s.Html)
        Site.DeleteProduct(id)
    End Sub

    <Fact>
    Public Sub Sample4RefusesAnEmptyProductName()
        Dim id = Site.NewProduct(Site.Unique("0 S4 "))
        Dim s = Site.EditRecord(Root & "Sample4.aspx", id)
        s.Save("Dorrimex1_Form_ProductName", "")
        Assert.Contains("required fields", s.Html)
        ' The stored name must still carry its "0 S4 " prefix after the refused save.
        Assert.StartsWith("0 S4 ", Site.ProductName(id))
        Site.DeleteProduct(id)
    End Sub

    <Fact>
    Public Sub Sample5SkinChooserSetsTheStyleSheetAndImageFolder()
        Dim s As New Site()
        s.Get(Root & "Sample5.aspx")
        Assert.Contains("href=""XPGrid1.css""", s.Html)
        Assert.Contains("src=""../gfx/xp/nextpg.gif""", s.Html)
        ' Posting a new value with __EVENTTARGET set to that list imitates the automatic postback
        ' from the image folder list.
        s.Post("__EVENTTARGET", "SkinChooser1$ddlImgDir", "SkinChooser1$ddlImgDir", "classic")
        Assert.Contains("src=""../gfx/classic/nextpg.gif""", s.Html)
        ' No image may still point at the xp folder after switching to classic.
        Assert.DoesNotContain("../gfx/xp/", s.Html)
        ' Changing the style sheet must leave the image folder choice as classic.
        s.Post("__EVENTTARGET", "SkinChooser1$ddlElrenexStyle", "SkinChooser1$ddlElrenexStyle", "Classic")
        Assert.Contains("href=""Classic.css""", s.Html)
        Assert.Contains("src=""../gfx/classic/nextpg.gif""", s.Html)
        ' Fetches each style sheet and image the pages refer to.
        For Each file In {"XPGrid1.css", "Classic.css", "gfx/xp/nextpg.gif", "gfx/classic/nextpg.gif"}
            s.Get(Root & file)
        Next
    End Sub

    <Fact>
    Public Sub Sample6HighlightsLanguageNamesInTheNotes()
        Dim marker = Site.Unique()
        ' The marker is used as FirstName and inside Notes, so this employee's note can be found
        ' on the page and removed afterwards.
        Site.Scalar("INSERT INTO Employees (LastName, FirstName, Country, Notes) VALUES ('Test', @p0, 'UK', @p1)", marker, "Note " & marker & ": speaks English, french and Klingon.")
        Dim s As New Site()
        s.Get(Root & "Sample6.aspx")
        Const Mark = "<nobr><span style=""background-color:yellow"">{0}</span></nobr>"
        ' English and french are wrapped in the highlight together with the space in front of
        ' them, while Klingon is left plain.
        Assert.Contains("Note " & marker & ": speaks" & String.Format(Mark, " English") & "," & String.Format(Mark, " french") & " and Klingon.", s.Html)
        Site.Scalar("DELETE FROM Employees WHERE FirstName = @p0", marker)
    End Sub

    <Fact>
    Public Sub Sample7FormatsPriceAsCurrencyAndStockAsABar()
        ' The price 1234.6 is expected to appear as "$1,235", rounded to whole dollars. The stock
        ' of 42 becomes a bar image 42 pixels wide.
        Dim id = Site.NewProduct(Site.Unique("0 S7 "), price:=1234.6D, stock:=42)
        Dim s As New Site()
        s.Get(Root & "Sample7.aspx")
        s.Post("Dorrimex1OrderByFields", "2", "Dorrimex1OrderByDesc", "false", "Dorrimex1CurrRecord", "1")
        ' Takes the single grid row whose cell in column 1 holds the new product's key, so the
        ' checks below look at that row only.
        Dim row = Regex.Matches(s.Html, "<tr id=""elrenex1row_.*?</tr>", RegexOptions.Singleline).Select(Function(m) m.Value).Single(Function(r) Regex.IsMatch(r, "cell_\d+_1""[^>]*>" & id & "<"))
        Assert.Matches(">\$1,235</td>", row)
        Assert.Matches("align=left[^>]*><img height=10 width=42 src='../gfx/chartel.gif'></td>", row)
        s.Get(Root & "gfx/chartel.gif")
        Site.DeleteProduct(id)
    End Sub

    <Fact>
    Public Sub Sample8ShowsThePickedProductAndRefreshesTheListAfterASave()
        Dim id = Site.NewProduct(Site.Unique("0 S8 "))
        Dim s As New Site()
        s.Get(Root & "Sample8.aspx")
        ' The list link calls setLinkField with the product key, which is the value posted as
        ' ProductId below.
        Assert.Contains("onclick=""return(setLinkField('" & id & "'))"">" & Site.ProductName(id) & "</a>", s.Html)
        s.Post("ProductId", CStr(id))
        Assert.Contains("name=""Dorrimex2_Form_ProductName"" value=""" & Site.ProductName(id) & """", s.Html)
        Dim name = Site.Unique("0 S8 saved ")
        ' Posts the save straight to the second grid's fields, the way its Save button posts them.
        s.Post("Dorrimex2FormEdit", "", "Dorrimex2FormUpdate", "Save", "Dorrimex2_Form_ProductName", name)
        Assert.Contains("[Record saved ok]", s.Html)
        Assert.Equal(name, Site.ProductName(id))
        ' After the save, the list must show the product under its new name.
        Assert.Contains("onclick=""return(setLinkField('" & id & "'))"">" & name & "</a>", s.Html)
        Site.DeleteProduct(id)
    End Sub

    <Fact>
    Public Sub Sample8bRowClickShowsTheProductAndSavingRefreshesTheList()
        Dim id = Site.NewProduct(Site.Unique("0 S8b "))
        Dim s As New Site()
        s.Get(Root & "Sample8b.aspx")
        ' Each row's click script passes the grid number and the product key, which is what the
        ' RowClick post below sends.
        Assert.Contains("onclick=""return __axprowclick(this, '1','" & id & "')""", s.Html)
        s.Post("Dorrimex1RowClick", CStr(id))
        Assert.Contains("name=""Dorrimex2_Form_ProductName"" value=""" & Site.ProductName(id) & """", s.Html)
        Dim name = Site.Unique("0 S8b saved ")
        s.Post("Dorrimex2FormEdit", "", "Dorrimex2FormUpdate", "Save", "Dorrimex2_Form_ProductName", name)
        Assert.Contains("[Record saved ok]", s.Html)
        Assert.Equal(name, Site.ProductName(id))
        ' The first grid's name column must show the saved name without a separate page load.
        Assert.Matches("elrenex1cell_\d+_2""[^>]*>" & name & "</td>", s.Html)
        Site.DeleteProduct(id)
    End Sub

    <Fact>
    Public Sub Sample9ShowsThePickedCustomersOrders()
        Dim id = NewCustomerWithOrders()
        Dim s As New Site()
        s.Get(Root & "Sample9.aspx")
        ' The customer list links by key, and the link shows the "0 Test " company name.
        Assert.Contains("onclick=""return(setLinkField('" & id & "'))"">0 Test " & id & "</a>", s.Html)
        s.Post("CustomerId", id)
        ' Only the two orders made by NewCustomerWithOrders are expected for this customer.
        Assert.Contains("Record (1..2) of 2", s.Html)
        ' Both order rows must show the customer key in the second grid's column 2.
        Assert.Equal(2, s.Count("elrenex2cell_\d+_2""[^>]*>" & id & "<"))
        DeleteCustomer(id)
    End Sub

    <Fact>
    Public Sub Sample9bRowClickShowsTheCustomersOrders()
        Dim id = NewCustomerWithOrders()
        Dim s As New Site()
        s.Get(Root & "Sample9b.aspx")
        Assert.Contains("onclick=""return __axprowclick(this, '1','" & id & "')""", s.Html)
        s.Post("Dorrimex1RowClick", id)
        Assert.Contains("Record (1..2) of 2", s.Html)
        Assert.Equal(2, s.Count("elrenex2cell_\d+_2""[^>]*>" & id & "<"))
        DeleteCustomer(id)
    End Sub

    <Fact>
    Public Sub Sample10LinksACustomerToItsEditPageWhichSaves()
        Dim id = NewCustomerWithOrders()
        Dim s As New Site()
        s.Get(Root & "Sample10.aspx")
        Assert.Contains("href=""Sample10_EditCustomer.aspx?CustomerId=" & id & """", s.Html)
        s.Get(Root & "Sample10_EditCustomer.aspx?CustomerId=" & id)
        Assert.Contains("name=""Dorrimex1_Form_CompanyName"" value=""0 Test " & id & """", s.Html)
        ' Saves a new company name that keeps the key, so the database check can find it.
        s.Save("Dorrimex1_Form_CompanyName", "0 Saved " & id)
        Assert.Equal("0 Saved " & id, CStr(Site.Scalar("SELECT CompanyName FROM Customers WHERE CustomerID = @p0", id)))
        DeleteCustomer(id)
    End Sub

    <Fact>
    Public Sub Sample11AddsAnEmployeeWithTheDefaults()
        Dim s As New Site()
        s.OpenAddForm(Root & "Sample11.aspx")
        Assert.Contains("<option selected value=""1"">", s.Html)
        Dim first = Site.Unique()
        s.Save("Dorrimex1_Form_FirstName", first, "Dorrimex1_Form_LastName", "Test")
        Assert.Contains("[New record saved ok]", s.Html)
        ' One query joins City, ReportsTo and the date part of HireDate, so a single compare
        ' checks all three defaults.
        Assert.Equal("London|1|" & Date.Today.ToString("yyyy-MM-dd"), CStr(Site.Scalar("SELECT CONCAT(City, '|', ReportsTo, '|', DATE(HireDate)) FROM Employees WHERE FirstName = @p0", first)))
        Site.Scalar("DELETE FROM Employees WHERE FirstName = @p0", first)
    End Sub

    <Fact>
    Public Sub Sample12ListsTheEventsIncludingNavigationAndRender()
        Dim s As New Site()
        s.Get(Root & "Sample12.aspx")
        ' On this site the event names use underscores and begin with "Page OnInit", and no grid
        ' Init is listed.
        Assert.Equal({"Page OnInit", "Page_Load", "ElrenexDataGrid1_Load", "Page_PreRender", "ElrenexDataGrid1_PreRender", "ElrenexDataGrid1_BeforeGridRender"}, s.Events())
        s.Post("Dorrimex1NEXT.x", "1", "Dorrimex1NEXT.y", "1")
        ' The NEXT click appears between grid load and page pre-render, followed by the render
        ' event.
        Assert.Equal({"Page_Load", "ElrenexDataGrid1_Load", "ElrenexDataGrid1_NextClick", "Page_PreRender", "ElrenexDataGrid1_PreRender", "ElrenexDataGrid1_BeforeGridRender"}, s.Events().Skip(5))
    End Sub

    <Fact>
    Public Sub Sample13ShowsTheStoredProcedureResult()
        Dim s As New Site()
        s.Get(Root & "Sample13.aspx")
        Dim total = CLng(Site.Scalar("SELECT COUNT(DISTINCT ProductID) FROM `Order Details` d JOIN Orders o ON o.OrderID = d.OrderID WHERE o.CustomerID = 'ERNSH'"))
        ' The range text is expected to end with the number of distinct products ordered by ERNSH.
        Assert.Contains("of " & total, s.Html)
        Assert.Contains(">Total<", s.Html)
    End Sub

    <Fact>
    Public Sub Sample14ShowsTheDataTable()
        Dim s As New Site()
        s.Get(Root & "Sample14.aspx")
        ' The grid on this page is expected to show the same first page of 20 out of 30 as
        ' Sample1.
        Assert.Contains("Record (1..20) of 30", s.Html)
        Assert.Contains(Site.ProductName(1), s.Html)
    End Sub
End Class
