''' <summary>The 004 site's pages Sample15 to Sample31 and the PagerLinkSelector, posted as a browser posts them.</summary>
Public Class Site004Part2Tests
    ''' <summary>
    ''' Every page and static-file URL in these tests is built by appending a relative path to this
    ''' root.
    ''' </summary>
    Private Const Root As String = Site.Site004

    Private Shared Function Label(s As Site, id As String) As String
        ' Returns the inner text of the first span whose id attribute starts exactly with the
        ' given id. The id goes into the pattern unescaped, and '.' does not cross line breaks.
        ' When nothing matches, Groups(1).Value is an empty string rather than an exception.
        Return Regex.Match(s.Html, "<span id=""" & id & """[^>]*>(.*?)</span>").Groups(1).Value
    End Function

    Private Shared Function NewEmployee(lastName As String) As Integer
        ' The fixed Country 'UK' and Notes 'Plain notes' are the starting values that the Sample19
        ' and Sample20 tests assert against before and after saving.
        Site.Scalar("INSERT INTO Employees (LastName, FirstName, Title, Country, Notes) VALUES (@p0, 'Test', 'Clerk', 'UK', 'Plain notes')", lastName)
        ' The new row is found again by its last name, so callers pass a Site.Unique value to make
        ' the lookup pick the row just inserted.
        Return CInt(Site.Scalar("SELECT EmployeeID FROM Employees WHERE LastName = @p0", lastName))
    End Function

    Private Shared Function Employee(id As Integer, column As String) As String
        ' Only the id is a parameter. The column name is concatenated into the SQL, so callers
        ' pass fixed column names.
        Return CStr(Site.Scalar("SELECT " & column & " FROM Employees WHERE EmployeeID = @p0", id))
    End Function

    ''' <summary>
    ''' Both pages carry the same filter form, so one body checks both.
    ''' </summary>
    <Theory>
    <InlineData("Sample15.aspx")>
    <InlineData("Sample16.aspx")>
    Public Sub FilterFormNarrowsTheProducts(page As String)
        Dim prefix = Site.Unique("0F")
        ' The second argument is the supplier: the SupplierID filter below keeps b with 2 and
        ' drops a with 1.
        Dim a = Site.NewProduct(prefix & " a", 1), b = Site.NewProduct(prefix & " b", 2)
        Dim s As New Site()
        s.Get(Root & page)
        ' Unfiltered, the grid reports 30 records and shows the first 20.
        Assert.Contains("Record (1..20) of 30", s.Html)
        s.Post("ProductName", prefix, "Search", "Search")
        ' The shared prefix matches only the two products made above.
        Assert.Equal("Record (1..2) of 2", s.Range())
        ' The grid's row order is not part of the check, so the names are sorted before comparing.
        Assert.Equal({prefix & " a", prefix & " b"}, s.Column(2).OrderBy(Function(n) n))
        ' Posting both fields combines the filters, which narrows the two prefix matches to the
        ' one with supplier 2.
        s.Post("ProductName", prefix, "SupplierID", "2", "Search", "Search")
        Assert.Equal({prefix & " b"}, s.Column(2))
        ' Cleanup runs only when every assertion passed, because it is not in a Finally block.
        Site.Scalar("DELETE FROM Products WHERE ProductID IN (@p0, @p1)", a, b)
    End Sub

    <Fact>
    Public Sub Sample17ShowsAndAddsTheProductsOfTheCurrentCategory()
        Dim s As New Site()
        s.Get(Root & "Sample17.aspx")
        ' An image button posts its name with .x and .y click coordinates; posting these moves the
        ' master to record 2.
        s.Post("Dorrimex1NEXT.x", "1", "Dorrimex1NEXT.y", "1")
        Assert.Contains("Record 2 of ", s.Html)
        ' The first all-digit data cell in the form view is taken as the current record's
        ' CategoryID.
        Dim category = Regex.Match(s.Html, "<td class=""AXDBTableFormDataView"">(\d+)</td>").Groups(1).Value
        ' Assert.All passes on an empty sequence, so the detail column is first checked to have
        ' rows.
        Assert.NotEmpty(s.Column(4, 2))
        Assert.All(s.Column(4, 2), Sub(c) Assert.Equal(category, c))
        ' Opens the detail's add form in single-record display.
        s.Post("Dorrimex2FormAddG", "1", "Dorrimex2FormDisplay", "FORMONEREC", "Dorrimex2CurrRecord", "1")
        ' The add form arrives with CategoryID already filled in from the master record.
        Assert.Contains("name=""Dorrimex2_Form_CategoryID"" value=""" & category & """", s.Html)
        Dim name = Site.Unique("0 S17 ")
        ' CategoryID is not posted, so the saved category can only come from the prefilled value.
        s.Post("Dorrimex2FormEdit", "", "Dorrimex2FormUpdate", "Save", "Dorrimex2_Form_ProductName", name, "Dorrimex2_Form_SupplierID", "1")
        Assert.Contains("[New record saved ok]", s.Html)
        Assert.Equal(CInt(category), CInt(Site.Scalar("SELECT CategoryID FROM Products WHERE ProductName = @p0", name)))
        Site.Scalar("DELETE FROM Products WHERE ProductName = @p0", name)
    End Sub

    <Fact>
    Public Sub Sample18StylesTheGridAndTheFormColumns()
        Dim s As New Site()
        s.Get(Root & "Sample18.aspx")
        ' SupplierID is absent from the grid headers.
        Assert.DoesNotContain("<nobr>SupplierID</nobr>", s.Html)
        ' Cell 1_2 is wrapped in green bold and cell 1_5 is nowrap and starts with a dollar sign.
        Assert.Matches("cell_1_2""[^>]*><b style='color:green'>", s.Html)
        Assert.Contains("<b style='background-color:yellow'>boxes</b>", s.Html)
        Assert.Matches("cell_1_5""[^>]*nowrap[^>]*>\$", s.Html)
        ' An empty PK with bookmark 1 opens the first record in the form view.
        s.Post("Dorrimex1FormDisplay", "FORMONEREC", "Dorrimex1PK", "", "Dorrimex1Bookmark", "1", "Dorrimex1CurrRecord", "1")
        Assert.Contains("style='border:1px solid yellow'>Product Name</th>", s.Html)
        Assert.Contains("<td style='background-color:yellow' class=""AXDBTableFormDataView"">$", s.Html)
    End Sub

    <Fact>
    Public Sub Sample19RefusesACountryOtherThanUsaOrUk()
        Dim id = NewEmployee(Site.Unique("T"))
        ' EditRecord returns a session already in edit mode on this employee, ready for Save.
        Dim s = Site.EditRecord(Root & "Sample19.aspx", id)
        s.Save("Dorrimex1_Form_Country", "France")
        Assert.Contains("Only USA and UK allowed in Country Field!", Label(s, "ErrorMessageLabel"))
        ' The rejected value stays in the input, followed by a red inline message.
        Assert.Matches("name=""Dorrimex1_Form_Country"" value=""France""[^>]*><font color='red'><strong>&nbsp;Only USA and UK", s.Html)
        ' The refusal leaves the database at the 'UK' set by NewEmployee.
        Assert.Equal("UK", Employee(id, "Country"))
        s.Save("Dorrimex1_Form_Country", "USA")
        Assert.Contains("[Record saved ok]", s.Html)
        Assert.Equal("USA", Employee(id, "Country"))
        Site.Scalar("DELETE FROM Employees WHERE EmployeeID = @p0", id)
    End Sub

    <Fact>
    Public Sub Sample20EditsTheNotesInTheRichTextEditor()
        Dim id = NewEmployee(Site.Unique("T"))
        Dim s = Site.EditRecord(Root & "Sample20.aspx", id)
        ' The rich editor is an object loading htmledit/editor.html, while a hidden textarea
        ' carries the field's value.
        Assert.Contains("<object data=""../htmledit/editor.html"" height=""300"" width=""600"" id=""elrenexEditor1_Dorrimex1_Form_Notes""", s.Html)
        Assert.Contains("<textarea wrap style=""display:none""  id=""Dorrimex1_Form_Notes"" name=""Dorrimex1_Form_Notes"">Plain notes</textarea>", s.Html)
        s.Save("Dorrimex1_Form_Notes", "Speaks <b>Welsh</b>")
        Assert.Contains("[Record saved ok]", s.Html)
        ' The saved markup comes back HTML-encoded inside the textarea but is stored in raw form,
        ' as the next assertion checks.
        Assert.Contains("name=""Dorrimex1_Form_Notes"">Speaks &lt;b&gt;Welsh&lt;/b&gt;</textarea>", s.Html)
        Assert.Equal("Speaks <b>Welsh</b>", Employee(id, "Notes"))
        Site.Scalar("DELETE FROM Employees WHERE EmployeeID = @p0", id)
        ' The editor page itself is fetched and checked for its editable element.
        s.Get(Root & "htmledit/editor.html")
        Assert.Contains("id=""axpEditor"" contenteditable=""true""", s.Html)
    End Sub

    <Fact>
    Public Sub Sample21EditsTheBoundEmployeesThroughEditSql()
        Dim id = NewEmployee(Site.Unique("T"))
        Dim s As New Site()
        s.Get(Root & "Sample21.aspx")
        ' The grid's column list includes TitleOfCourtesy but leaves out Notes.
        Assert.Contains("<nobr>TitleOfCourtesy</nobr>", s.Html)
        Assert.DoesNotContain("<nobr>Notes</nobr>", s.Html)
        ' Replaces the browsing session with one in edit mode on the new employee.
        s = Site.EditRecord(Root & "Sample21.aspx", id)
        s.Save("Dorrimex1_Form_Title", "Head clerk")
        Assert.Contains("[Record saved ok]", s.Html)
        Assert.Equal("Head clerk", Employee(id, "Title"))
        Site.Scalar("DELETE FROM Employees WHERE EmployeeID = @p0", id)
    End Sub

    <Fact>
    Public Sub Sample21bInsertsUpdatesAndDeletesTitlesItself()
        Dim title = Site.Unique("T ")
        Dim s As New Site()
        s.OpenAddForm(Root & "Sample21b.aspx")
        ' pub_id and anumber are posted alongside the title; anumber 4 is accepted here.
        s.Save("Dorrimex1_Form_title", title, "Dorrimex1_Form_pub_id", "0736", "Dorrimex1_Form_anumber", "4")
        Assert.Contains("Data was saved to database", s.Html)
        ' The key is read back by the Site.Unique title, because the page assigns it.
        Dim id = CInt(Site.Scalar("SELECT title_id FROM titles WHERE title = @p0", title))
        ' After the insert, the form stays open showing the saved title.
        Assert.Contains("name=""Dorrimex1_Form_title"" value=""" & title & """", s.Html)

        ' pos is the row's 1-based place by title_id, counting the row itself. For example, with
        ' ids 1, 2 and 5 and id 5, pos is 3. The grid's open link uses it as the bookmark.
        Dim pos = CStr(Site.Scalar("SELECT COUNT(*) FROM titles WHERE title_id <= @p0", id))
        s.Get(Root & "Sample21b.aspx")
        Assert.Contains("__axpformopen(this, '1','','" & id & "','" & pos & "',false)", s.Html)
        ' Reopens the record the way its grid link does, with the key and the bookmark.
        s.Post("Dorrimex1FormDisplay", "FORMONEREC", "Dorrimex1PK", CStr(id), "Dorrimex1Bookmark", pos, "Dorrimex1CurrRecord", pos)
        s.Save("Dorrimex1_Form_title", title & " 2", "Dorrimex1_Form_anumber", "5")
        Assert.Contains("Data was saved to database", s.Html)
        Assert.Equal(5, CInt(Site.Scalar("SELECT anumber FROM titles WHERE title = @p0", title & " 2")))

        s.Post("Dorrimex1FormEdit", "", "Dorrimex1FormDelete", "Delete")
        ' The delete removed the row, and the page raised no exception text.
        Assert.Equal(0L, CLng(Site.Scalar("SELECT COUNT(*) FROM titles WHERE title_id = @p0", id)))
        Assert.DoesNotContain("Exception", s.Html)
    End Sub

    <Fact>
    Public Sub Sample21bRefusesANumberThatIsNotOne()
        Dim title = Site.Unique("T ")
        Dim s As New Site()
        s.OpenAddForm(Root & "Sample21b.aspx")
        ' A non-numeric anumber must be refused before anything is written.
        s.Save("Dorrimex1_Form_title", title, "Dorrimex1_Form_pub_id", "0736", "Dorrimex1_Form_anumber", "abc")
        Assert.Contains("Invalid Data", s.Html)
        ' The bad value is echoed back in the form, and no title row exists afterwards.
        Assert.Contains("value=""abc""", s.Html)
        Assert.Equal(0L, CLng(Site.Scalar("SELECT COUNT(*) FROM titles WHERE title = @p0", title)))
    End Sub

    <Fact>
    Public Sub Sample22ShowsImagesAndSortsAvailByDiscontinued()
        Dim s As New Site()
        s.Get(Root & "Sample22.aspx")
        Assert.Matches("cell_1_1""[^>]*><img alt=""Edit"" border=""0"" src=""../gfx/pencil.gif""></td>", s.Html)
        ' The Discontinued header is hidden. The Avail header sorts by Discontinued instead.
        Assert.DoesNotContain("<nobr>Discontinued</nobr>", s.Html)
        Assert.Contains("__axporderby(this, '1','Discontinued',false)""><nobr>Avail</nobr>", s.Html)
        ' Posts the sort field and a descending direction, as the header's script would.
        s.Post("Dorrimex1OrderByFields", "Discontinued", "Dorrimex1OrderByDesc", "true", "Dorrimex1CurrRecord", "1")
        ' After the descending sort, the first row's cell 1_5 shows the red bullet image.
        Assert.Matches("cell_1_5""[^>]*><img alt=""Discontinued"" border=""0"" src=""../gfx/bullet_red.gif""></td>", s.Html)
        ' Each image the grid references is requested from the site's gfx folder.
        For Each file In {"pencil.gif", "bullet_red.gif", "checkmark_green.gif"}
            s.Get(Root & "gfx/" & file)
        Next
    End Sub

    <Fact>
    Public Sub Sample23PutsACalendarButtonAfterTheDates()
        Dim s As New Site()
        s.Get(Root & "Sample23.aspx")
        Assert.Contains("function OpenCalendar(fieldId)", s.Html)
        Assert.Contains("function SetDate(formname, id, value)", s.Html)
        ' The record is opened in single-record display first, then switched to edit, where the
        ' date inputs appear.
        s.Post("Dorrimex1FormDisplay", "FORMONEREC", "Dorrimex1PK", "", "Dorrimex1Bookmark", "1", "Dorrimex1CurrRecord", "1")
        s.Post("Dorrimex1FormEdit", "Edit")
        For Each field In {"BirthDate", "HireDate"}
            ' Each date input is followed by a link that calls OpenCalendar with that input's
            ' name.
            Assert.Matches("name=""Dorrimex1_Form_" & field & """[^>]*>&nbsp;<a onclick=""OpenCalendar\('Dorrimex1_Form_" & field & "'\);return false;"" href=""#""><img src=""../gfx/iconcalendar.gif""", s.Html)
        Next
        s.Get(Root & "gfx/iconcalendar.gif")
    End Sub

    <Theory>
    <InlineData("Sample24.aspx")>
    <InlineData("Sample24b.aspx")>
    Public Sub SkinPageFollowsTheChosenImagesAndStyleSheet(page As String)
        Dim s As New Site()
        s.Get(Root & page)
        Assert.Contains("href=""XPGrid1.css""", s.Html)
        ' __EVENTTARGET names the dropdown, as an auto-postback list posts it; this switches the
        ' image folder to classic.
        s.Post("__EVENTTARGET", "SkinChooser1$ddlImgDir", "SkinChooser1$ddlImgDir", "classic")
        Assert.Contains("src=""../gfx/classic/nextpg.gif""", s.Html)
        s.Post("__EVENTTARGET", "SkinChooser1$ddlElrenexStyle", "SkinChooser1$ddlElrenexStyle", "Classic")
        Assert.Contains("href=""Classic.css""", s.Html)
        ' The image folder chosen on the earlier postback still holds after the style sheet
        ' changes.
        Assert.Contains("src=""../gfx/classic/nextpg.gif""", s.Html)
    End Sub

    <Fact>
    Public Sub Sample25RefusesATextQuantityAndFixesSupplierAndCategory()
        ' The product starts with supplier 5 and category 3, so the later check shows the page
        ' overwrote both.
        Dim id = Site.NewProduct(Site.Unique("0 S25 "), 5, 3)
        Dim s = Site.EditRecord(Root & "Sample25.aspx", id)
        s.Save("Dorrimex1_Form_QuantityPerUnit", "a dozen")
        Assert.Matches("name=""Dorrimex1_Form_QuantityPerUnit"" value=""a dozen""[^>]*>&nbsp;<span style=""font-weight:bold; color:red;"">Must be a number</span>", s.Html)
        Assert.DoesNotContain("[Record saved ok]", s.Html)
        ' The rejected text left the stored quantity at the value NewProduct gave it, which the
        ' test expects to be "6".
        Assert.Equal("6", CStr(Site.Scalar("SELECT QuantityPerUnit FROM Products WHERE ProductID = @p0", id)))
        s.Save("Dorrimex1_Form_QuantityPerUnit", "12")
        Assert.Contains("[Record saved ok]", s.Html)
        ' CONCAT_WS joins the three columns with '|'. Supplier and category become 1 and 2 on
        ' save, whatever they were before.
        Assert.Equal("12|1|2", CStr(Site.Scalar("SELECT CONCAT_WS('|', QuantityPerUnit, SupplierID, CategoryID) FROM Products WHERE ProductID = @p0", id)))
        Site.DeleteProduct(id)
    End Sub

    <Fact>
    Public Sub Sample26KeepsTheSelectionAcrossPages()
        Dim s As New Site()
        s.Get(Root & "Sample26.aspx")
        ' Takes the key from the first checkbox on the page.
        Dim first = Regex.Match(s.Html, "name='ElrenexDataGrid1Chk_(\d+)'").Groups(1).Value
        s.Post("ElrenexDataGrid1Chk_" & first, "on", "ButtonStore", "Store")
        ' Label1 lists each stored key followed by a line break.
        Assert.Equal(first & "<br>", Label(s, "Label1"))
        s.Post("Dorrimex1NEXT.x", "1", "Dorrimex1NEXT.y", "1")
        ' With 30 records at 20 per page, the next page holds rows 21 to 30.
        Assert.Equal("Record (21..30) of 30", s.Range())
        Dim second = Regex.Match(s.Html, "name='ElrenexDataGrid1Chk_(\d+)'").Groups(1).Value
        s.Post("ElrenexDataGrid1Chk_" & second, "on", "ButtonStore", "Store")
        ' The selection built up across pages keeps the first page's key ahead of the new one.
        Assert.Equal(first & "<br>" & second & "<br>", Label(s, "Label1"))
        s.Post("Dorrimex1PREV.x", "1", "Dorrimex1PREV.y", "1")
        ' Going back re-renders the first key's checkbox as checked.
        Assert.Contains("<input type='checkbox' checked name='ElrenexDataGrid1Chk_" & first & "'>", s.Html)
        s.Post("ButtonClear", "Clear")
        Assert.Equal("", Label(s, "Label1"))
        ' Clear empties the label and unchecks every box.
        Assert.DoesNotContain("checked name='ElrenexDataGrid1Chk_", s.Html)
    End Sub

    ''' <summary>Runs the checks while the product's name ends in " & Co", then gives it back its name.</summary>
    Private Shared Sub WithAmpersandInName(id As String, checks As Action(Of String))
        ' Reads the current name, so it can be restored afterwards.
        Dim name = Site.ProductName(CInt(id))
        Site.Scalar("UPDATE Products SET ProductName = @p0 WHERE ProductID = @p1", name & " & Co", CInt(id))
        Try
            checks(name & " & Co")
        Finally
            Site.Scalar("UPDATE Products SET ProductName = @p0 WHERE ProductID = @p1", name, CInt(id))
        End Try
    End Sub

    <Fact>
    Public Sub Sample27ShowsThePostedRow()
        Dim s As New Site()
        s.Get(Root & "Sample27.aspx")
        ' The key comes from the selectRow call in row 4's onclick. The check that follows makes
        ' sure the pattern matched.
        Dim id = Regex.Match(s.Html, "<tr id=""elrenex1row_4""[^>]*onclick=""selectRow\(this, (\d+)\)""").Groups(1).Value
        Assert.NotEqual("", id)
        WithAmpersandInName(id, Sub(name)
                                    ' Posts the hidden row id and value fields that selectRow
                                    ' fills in the browser.
                                    s.Post("ElrenexDataGrid1RowId", "row_" & id, "ElrenexDataGrid1DataVal", id)
                                    Assert.Equal(id, Label(s, "Label1"))
                                    Assert.Equal(id, Label(s, "Label2"))
                                    Assert.Equal(name, WebUtility.HtmlDecode(Label(s, "Label3")))
                                    ' The label holds the name HTML-encoded: decoded, it equals
                                    ' the name, and in raw form it ends with the entity.
                                    Assert.EndsWith(" &amp; Co", Label(s, "Label3"))
                                End Sub)
    End Sub

    <Fact>
    Public Sub Sample27bShowsTheClickedRow()
        Dim s As New Site()
        s.Get(Root & "Sample27b.aspx")
        ' The row click here goes through __axprowclick, which passes the key as its third
        ' argument.
        Dim id = Regex.Match(s.Html, "<tr id=""elrenex1row_4""[^>]*onclick=""return __axprowclick\(this, '1','(\d+)'\)""").Groups(1).Value
        Assert.NotEqual("", id)
        WithAmpersandInName(id, Sub(name)
                                    s.Post("Dorrimex1RowClick", id)
                                    Assert.Equal(id, Label(s, "Label1"))
                                    Assert.Equal(name, WebUtility.HtmlDecode(Label(s, "Label2")))
                                    Assert.EndsWith(" &amp; Co", Label(s, "Label2"))
                                End Sub)
    End Sub

    <Fact>
    Public Sub Sample29FiltersByLetterAndCategory()
        ' Starting the name with X makes the product fall under the X letter link.
        Dim name = Site.Unique("Xq")
        Dim id = Site.NewProduct(name, 1, 2)
        Dim s As New Site()
        s.Get(Root & "Sample29.aspx")
        ' The category links are __doPostBack calls with HTML-encoded quotes.
        Assert.Contains("__doPostBack(&#39;LinkSelector2&#39;,&#39;2&#39;)", s.Html)
        s.Post("__EVENTTARGET", "LinkSelector1", "__EVENTARGUMENT", "X")
        Assert.Contains(name, s.Column(3))
        ' Every name shown starts with X, ignoring case.
        Assert.All(s.Column(3), Sub(n) Assert.StartsWith("X", n, StringComparison.OrdinalIgnoreCase))
        s.Post("__EVENTTARGET", "LinkSelector2", "__EVENTARGUMENT", "2")
        Assert.Contains(name, s.Column(3))
        Dim category = CStr(Site.Scalar("SELECT CategoryName FROM Categories WHERE CategoryID = 2"))
        ' Column 2 shows the category name, so each row's name is compared with category 2's name.
        Assert.All(s.Column(2), Sub(c) Assert.Equal(category, c))
        s.Post("__EVENTTARGET", "LinkSelector2", "__EVENTARGUMENT", "3")
        ' Category 3 leaves out the product made in category 2.
        Assert.DoesNotContain(name, s.Html)
        Site.DeleteProduct(id)
    End Sub

    <Fact>
    Public Sub Sample29bFiltersByLetter()
        Dim name = Site.Unique("Xq")
        Dim id = Site.NewProduct(name)
        Dim s As New Site()
        s.Get(Root & "Sample29b.aspx")
        s.Post("__EVENTTARGET", "LinkSelector1", "__EVENTARGUMENT", "X")
        ' On this page the name is in column 2, not column 3.
        Assert.Contains(name, s.Column(2))
        Assert.All(s.Column(2), Sub(n) Assert.StartsWith("X", n, StringComparison.OrdinalIgnoreCase))
        ' "All" removes the letter filter, giving back 30 records.
        s.Post("__EVENTTARGET", "LinkSelector1", "__EVENTARGUMENT", "All")
        Assert.Equal("Record (1..20) of 30", s.Range())
        Site.DeleteProduct(id)
    End Sub

    <Fact>
    Public Sub Sample30ShowsTheGridStringsInTheChosenLanguage()
        Dim s As New Site()
        s.Get(Root & "Sample30.aspx")
        Assert.Contains("Records per Page&nbsp;", s.Html)
        s.Post("RadioButtonList1", "es-ES", "ok", "OK")
        ' Choosing es-ES translates the pager strings.
        Assert.Contains("Registros por página&nbsp;", s.Html)
        Assert.Contains("Registro (1..20) de 30", s.Html)
        s.Post("showCatalan", "on")
        Assert.Contains("Registres per pàgina&nbsp;", s.Html)
        Assert.Contains("Registre (1..20) de 30", s.Html)
        ' Once Catalan is on, the language radio list is rendered disabled.
        Assert.Matches("<input id=""RadioButtonList1_0"" type=""radio"" name=""RadioButtonList1"" disabled=""disabled""", s.Html)
        ' Custom text replaces the records-per-page caption.
        s.Post("customText", "Files per full", "ok", "OK")
        Assert.Contains("Files per full&nbsp;", s.Html)
    End Sub

    ''' <summary>Row clicks (8b, 9b), a filter (29) and a pager (31) after a record's form was opened.</summary>
    <Fact>
    Public Sub RowClicksFiltersAndPagersLeaveTheOpenForm()
        Dim a = Site.NewProduct(Site.Unique("0 S8b A ")), b = Site.NewProduct(Site.Unique("0 S8b B "))
        Dim s As New Site()
        s.Get(Root & "Sample8b.aspx")
        ' Clicking a row in grid 1 loads that product into the Dorrimex2 form.
        s.Post("Dorrimex1RowClick", CStr(a))
        Dim nameA = Site.Unique("0 S8b A saved ")
        s.Post("Dorrimex2FormEdit", "", "Dorrimex2FormUpdate", "Save", "Dorrimex2_Form_ProductName", nameA)
        s.Post("Dorrimex1RowClick", CStr(b))
        ' After a click on b, the form shows b's current name.
        Assert.Contains("name=""Dorrimex2_Form_ProductName"" value=""" & Site.ProductName(b) & """", s.Html)
        Dim nameB = Site.Unique("0 S8b B saved ")
        s.Post("Dorrimex2FormEdit", "", "Dorrimex2FormUpdate", "Save", "Dorrimex2_Form_ProductName", nameB)
        ' Each save went to the row that was clicked last, not to the first one.
        Assert.Equal(nameA, Site.ProductName(a))
        Assert.Equal(nameB, Site.ProductName(b))
        Site.DeleteProduct(a)
        Site.DeleteProduct(b)

        ' The customers and their orders come from the helper in Site004Part1Tests.
        Dim one = Site004Part1Tests.NewCustomerWithOrders(), two = Site004Part1Tests.NewCustomerWithOrders()
        s.Get(Root & "Sample9b.aspx")
        s.Post("Dorrimex1RowClick", one)
        ' Takes the order key from the detail grid's open link for bookmark 1.
        Dim order = Regex.Match(s.Html, "__axpformopen\(this, '2','','(\d+)','1',false\)").Groups(1).Value
        s.Post("Dorrimex2FormDisplay", "FORMONEREC", "Dorrimex2PK", order, "Dorrimex2Bookmark", "1", "Dorrimex2CurrRecord", "1")
        Assert.Contains("name=""Dorrimex2_Form_OrderID"" value=""" & order & """", s.Html)
        s.Post("Dorrimex1RowClick", two)
        ' Clicking another customer closes the open order form and shows that customer's two order
        ' rows.
        Assert.Equal(0, s.Count("name=""Dorrimex2_Form_"))
        Assert.Equal(2, s.Count("elrenex2cell_\d+_2""[^>]*>" & two & "<"))
        Site004Part1Tests.DeleteCustomer(one)
        Site004Part1Tests.DeleteCustomer(two)

        s.Get(Root & "Sample29.aspx")
        s.Post("__EVENTTARGET", "LinkSelector1", "__EVENTARGUMENT", "B")
        ' Opens record 2 under the B filter.
        s.Post("Dorrimex1FormDisplay", "FORMONEREC", "Dorrimex1PK", "", "Dorrimex1Bookmark", "2", "Dorrimex1CurrRecord", "2")
        Assert.Matches("Record 2 of \d+", s.Html)
        s.Post("__EVENTTARGET", "LinkSelector1", "__EVENTARGUMENT", "G")
        Dim g = CLng(Site.Scalar("SELECT COUNT(*) FROM Products WHERE ProductName LIKE 'G%'"))
        ' A new letter drops the open form back to the grid. For example, with 3 G products the
        ' range is "Record (1..3) of 3", which assumes they fit on one page.
        Assert.Equal($"Record (1..{g}) of {g}", s.Range())
        ' This check is case-sensitive, unlike the one on Sample29's X filter.
        Assert.All(s.Column(3), Sub(n) Assert.StartsWith("G", n))

        s.Get(Root & "Sample31.aspx")
        s.Post("__EVENTTARGET", "Pager1$LinkSelector1", "__EVENTARGUMENT", "2")
        ' With 5 rows a page, page 2 holds records 6 to 10. Bookmark 7 opens one of them.
        s.Post("Dorrimex1FormDisplay", "FORMONEREC", "Dorrimex1PK", "", "Dorrimex1Bookmark", "7", "Dorrimex1CurrRecord", "7")
        Assert.Contains("Record 7 of 30", s.Html)
        s.Post("__EVENTTARGET", "Pager1$LinkSelector1", "__EVENTARGUMENT", "4")
        ' Paging from the open form returns to the grid: page 4 is (4-1)*5+1 = 16 through 20.
        Assert.Equal("Record (16..20) of 30", s.Range())
        Assert.Equal({"16", "17", "18", "19", "20"}, s.Column(1))
    End Sub

    <Fact>
    Public Sub Sample31PagersMoveTheGrid()
        Dim s As New Site()
        s.Get(Root & "Sample31.aspx")
        ' This page shows 5 rows at a time.
        Assert.Equal("Record (1..5) of 30", s.Range())
        Assert.Contains("__doPostBack(&#39;Pager2$LinkSelector1&#39;,&#39;3&#39;)", s.Html)
        s.Post("__EVENTTARGET", "Pager1$LinkSelector1", "__EVENTARGUMENT", "3")
        Assert.Equal("Record (11..15) of 30", s.Range())
        ' Both pagers mark page 3 in bold.
        Assert.Equal(2, s.Count("<span style=""font-weight:bold;"">3</span>"))
        ' The » link on the second pager moves one page forward, from 11..15 to 16..20.
        s.Post("__EVENTTARGET", "Pager2$LinkSelector1", "__EVENTARGUMENT", ChrW(187))
        Assert.Equal("Record (16..20) of 30", s.Range())
        s.Post("__EVENTTARGET", "Pager1$LinkSelector1", "__EVENTARGUMENT", "Last")
        Assert.Equal("Record (26..30) of 30", s.Range())
        s.Post("__EVENTTARGET", "Pager2$LinkSelector1", "__EVENTARGUMENT", "First")
        Assert.Equal("Record (1..5) of 30", s.Range())
        ' At 7 per page, the 30 records fall into pages 1-7, 8-14, 15-21, 22-28 and 29-30, so Last
        ' shows 29 to 30.
        s.Post("Dorrimex1maxrecords", "7")
        s.Post("__EVENTTARGET", "Pager1$LinkSelector1", "__EVENTARGUMENT", "Last")
        Assert.Equal("Record (29..30) of 30", s.Range())
    End Sub
End Class
