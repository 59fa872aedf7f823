''' <summary>The 001 site's pages, posted as the grid's client script posts them.</summary>
Public Class Site001Tests
    Private Const Root As String = Site.Site001

    ''' <summary>The events of one postback that raised the given grid events.</summary>
    Private Shared Function Postback(click As String, render As String) As String()
        ' Builds the six names a grid button postback is expected to log, in order: page load,
        ' grid load, the click handler, page pre-render, grid pre-render, then the render event.
        ' For example, Postback("NextClick", "BeforeGridRender") ends with
        ' "ElrenexDataGrid1.NextClick", "Page_PreRender", "ElrenexDataGrid1.PreRender",
        ' "ElrenexDataGrid1.BeforeGridRender".
        Return {"Page_Load", "ElrenexDataGrid1.Load", "ElrenexDataGrid1." & click, "Page_PreRender", "ElrenexDataGrid1.PreRender", "ElrenexDataGrid1." & render}
    End Function

    <Fact>
    Public Sub Sample1ShowsTheProducts()
        Dim s As New Site()
        s.Get(Root & "Sample1.aspx")
        ' The first page is expected to show 20 row markers out of 30 products, so the grid is
        ' paging rather than listing every row.
        Assert.Equal(20, s.Count("<tr id=""elrenex1row_"))
        Assert.Contains("Record (1..20) of 30", s.Html)
        Assert.Contains(Site.ProductName(1), s.Html)
    End Sub

    <Fact>
    Public Sub Sample10LinksEachCustomerToItsEditPage()
        Dim s As New Site()
        s.Get(Root & "Sample10.aspx")
        ' The link must carry the customer key in the query string and use the AXDBTable class.
        ' Sample10_EditCustomer.aspx reads that key.
        Assert.Contains("<a class=""AXDBTable"" href=""Sample10_EditCustomer.aspx?CustomerId=ERNSH""><nobr>ERNSH</nobr></a>", s.Html)
    End Sub

    <Fact>
    Public Sub Sample10EditCustomerSavesTheCustomer()
        ' Builds a five-character customer key of "Z" plus four upper-cased characters, so each
        ' run gets its own row. Substring(0, 4) needs Site.Unique() to return at least four
        ' characters.
        Dim id = "Z" & Site.Unique().Substring(0, 4).ToUpperInvariant()
        Site.Scalar("INSERT INTO Customers (CustomerID, CompanyName) VALUES (@p0, @p1)", id, Site.Unique("Co "))
        Dim s As New Site()
        s.Get(Root & "Sample10_EditCustomer.aspx?CustomerId=" & id)
        Dim name = Site.Unique("Renamed ")
        ' Only CompanyName is sent. The saved value is then read back from the table rather than
        ' trusted from the page.
        s.Save("Dorrimex1_Form_CompanyName", name)
        Assert.Contains("[Record saved ok]", s.Html)
        Assert.Equal(name, CStr(Site.Scalar("SELECT CompanyName FROM Customers WHERE CustomerID = @p0", id)))
        Site.Scalar("DELETE FROM Customers WHERE CustomerID = @p0", id)
    End Sub

    <Fact>
    Public Sub Sample11AddsAnEmployeeWithTheDefaults()
        Dim s As New Site()
        s.OpenAddForm(Root & "Sample11.aspx")
        ' Reads the employee's name from the database so the expected option text follows the data
        ' instead of being fixed in the test.
        Dim boss = CStr(Site.Scalar("SELECT CONCAT(FirstName, ' ', LastName) FROM Employees WHERE EmployeeID = 1"))
        Assert.Contains("<option selected value=""1"">" & boss, s.Html)
        Assert.Contains("Reports to", s.Html)
        Assert.Contains("name=""Dorrimex1_Form_City"" value=""London""", s.Html)
        Assert.Contains("rows=10", s.Html)
        Dim last = Site.Unique("Last ")
        ' City, ReportsTo and HireDate are not passed here. The values checked below therefore
        ' come from what the add form supplied.
        s.Save("Dorrimex1_Form_LastName", last, "Dorrimex1_Form_FirstName", "Ann", "Dorrimex1_Form_Country", "UK")
        Assert.Contains("[New record saved ok]", s.Html)
        Assert.Equal("London", CStr(Site.Scalar("SELECT City FROM Employees WHERE LastName = @p0", last)))
        Assert.Equal(1, CInt(Site.Scalar("SELECT ReportsTo FROM Employees WHERE LastName = @p0", last)))
        ' Only the date part is compared, so the time stored with HireDate does not matter.
        Assert.Equal(Date.Today, CDate(Site.Scalar("SELECT HireDate FROM Employees WHERE LastName = @p0", last)).Date)
        Site.Scalar("DELETE FROM Employees WHERE LastName = @p0", last)
    End Sub

    <Fact>
    Public Sub Sample11RequiresBothNames()
        Dim s As New Site()
        s.OpenAddForm(Root & "Sample11.aspx")
        Assert.Contains("ElrenexDBRequiredFieldLabel"">LastName", s.Html)
        Assert.Contains("ElrenexDBRequiredFieldLabel"">FirstName", s.Html)
        Dim name = Site.Unique("Name ")
        ' Each pass blanks both names and then fills one: the first pass posts only LastName, the
        ' second only FirstName. Each pass must be refused.
        For Each field In {"LastName", "FirstName"}
            s.Save("Dorrimex1_Form_LastName", "", "Dorrimex1_Form_FirstName", "", "Dorrimex1_Form_" & field, name)
            Assert.Contains("Fill out all required fields", s.Html)
        Next
        ' Run after both attempts, the count proves that neither half-filled form wrote a row
        ' under either name.
        Assert.Equal(0L, CLng(Site.Scalar("SELECT COUNT(*) FROM Employees WHERE LastName = @p0 OR FirstName = @p0", name)))
    End Sub

    <Fact>
    Public Sub Sample12ListsThePageAndGridEventsInFiringOrder()
        Dim s As New Site()
        s.Get(Root & "Sample12.aspx")
        ' On the first GET the grid's Init is expected before Page_Init. No click event appears,
        ' and the sequence ends with BeforeGridRender.
        Assert.Equal({"ElrenexDataGrid1.Init", "Page_Init", "Page_Load", "ElrenexDataGrid1.Load", "Page_PreRender", "ElrenexDataGrid1.PreRender", "ElrenexDataGrid1.BeforeGridRender"}, s.Events(7))
    End Sub

    <Fact>
    Public Sub Sample12TracesTheNavigationBarButtons()
        Dim s As New Site()
        s.Get(Root & "Sample12.aspx")
        For Each button In {"NEXT:NextClick", "PREV:PreviousClick", "LAST:LastClick", "FIRST:FirstClick"}
            Dim parts = button.Split(":"c)
            ' An image input submits its name with ".x" and ".y" coordinates, so posting both
            ' fields imitates a click on that navigation image.
            s.Post("Dorrimex1" & parts(0) & ".x", "1", "Dorrimex1" & parts(0) & ".y", "1")
            Assert.Equal(Postback(parts(1), "BeforeGridRender"), s.Events(6))
        Next
    End Sub

    <Fact>
    Public Sub Sample12TracesTheFormViewsCloseAndList()
        Dim s As New Site()
        s.Get(Root & "Sample12.aspx")
        ' Opens record 3 in the single-record form view the way the index link does. Bookmark and
        ' CurrRecord both point at 3 while PK stays empty.
        s.Post("Dorrimex1FormDisplay", "FORMONEREC", "Dorrimex1PK", "", "Dorrimex1Bookmark", "3", "Dorrimex1CurrRecord", "3")
        ' Opening the form view raises no click handler between load and pre-render, so only five
        ' names are expected. The render event is BeforeFormViewRender rather than
        ' BeforeGridRender.
        Assert.Equal({"Page_Load", "ElrenexDataGrid1.Load", "Page_PreRender", "ElrenexDataGrid1.PreRender", "ElrenexDataGrid1.BeforeFormViewRender"}, s.Events(5))
        s.Post("Dorrimex1FormEdit", "Edit", "Dorrimex1PK", "3")
        Assert.Equal(Postback("EditClick", "BeforeFormEditRender"), s.Events(6))
        ' Insert and Edit are posted empty with Close, so the grid sees neither pending action.
        s.Post("Dorrimex1FormView", "Close", "Dorrimex1FormInsert", "", "Dorrimex1FormEdit", "")
        Assert.Equal(Postback("CloseClick", "BeforeFormViewRender"), s.Events(6))
        ' List clears the form state and resets CurrRecord to 1. The grid is then expected back on
        ' its first page of 20.
        s.Post("Dorrimex1LIST", "1", "Dorrimex1FormDisplay", "", "Dorrimex1CurrRecord", "1", "Dorrimex1Bookmark", "", "Dorrimex1PK", "")
        Assert.Equal(Postback("ListClick", "BeforeGridRender"), s.Events(6))
        Assert.Contains("Record (1..20) of 30", s.Html)
    End Sub

    <Fact>
    Public Sub Sample2bAddsAProductPickedThroughTheLookups()
        Dim s As New Site()
        s.OpenAddForm(Root & "Sample2b.aspx")
        Dim supplier = CStr(Site.Scalar("SELECT CompanyName FROM Suppliers WHERE SupplierID = 1"))
        Dim category = CStr(Site.Scalar("SELECT CategoryName FROM Categories WHERE CategoryID = 2"))
        ' The supplier list must start with an empty option that is selected, so a new product has
        ' no supplier until one is picked.
        Assert.Matches("<select id=""Dorrimex1_Form_SupplierID"" name=""Dorrimex1_Form_SupplierID"">\s*<option selected value="""">", s.Html)
        Assert.Contains("<option value=""1"">" & supplier, s.Html)
        ' The category list is expected to start straight with a numbered option, with no empty
        ' choice before it.
        Assert.Matches("<select id=""Dorrimex1_Form_CategoryID"" name=""Dorrimex1_Form_CategoryID"">\s*<option value=""\d+"">", s.Html)
        Assert.Contains("<option value=""2"">" & category, s.Html)
        Dim name = Site.Unique("Looked up ")
        s.Save("Dorrimex1_Form_ProductName", name, "Dorrimex1_Form_SupplierID", "1", "Dorrimex1_Form_CategoryID", "2")
        Assert.Contains("[New record saved ok]", s.Html)
        ' CONCAT returns both keys in one value, so "1/2" confirms supplier 1 and category 2 with
        ' a single query.
        Assert.Equal("1/2", CStr(Site.Scalar("SELECT CONCAT(SupplierID, '/', CategoryID) FROM Products WHERE ProductName = @p0", name)))
        Site.Scalar("DELETE FROM Products WHERE ProductName = @p0", name)
    End Sub

    <Fact>
    Public Sub Sample2bRequiresTheProductName()
        Dim s As New Site()
        s.OpenAddForm(Root & "Sample2b.aspx")
        Assert.Contains("ElrenexDBRequiredFieldLabel"">ProductName", s.Html)
        ' Existing products with an empty name are counted first, so rows already in the table do
        ' not affect the check after the refused save.
        Dim before = CLng(Site.Scalar("SELECT COUNT(*) FROM Products WHERE ProductName = ''"))
        s.Save("Dorrimex1_Form_ProductName", "", "Dorrimex1_Form_SupplierID", "1")
        Assert.Contains("Fill out all required fields", s.Html)
        Assert.Equal(before, CLng(Site.Scalar("SELECT COUNT(*) FROM Products WHERE ProductName = ''")))
    End Sub
End Class
