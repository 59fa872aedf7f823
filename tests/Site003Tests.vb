''' <summary>The 003 site's pages and the grid's own jobs on them, as a browser does them.</summary>
Public Class Site003Tests
    Private Const Root As String = Site.Site003

    <Fact>
    Public Sub Sample1ShowsProductsAndTheUnlicensedLimit()
        Dim s As New Site()
        s.Get(Root & "Sample1.aspx")
        Assert.Equal(20, s.Count("<tr id=""elrenex1row_"))
        Assert.Contains("Record (1..20) of 30", s.Html)
        Assert.Contains("(unlicensed copy)", s.Html)
    End Sub

    <Fact>
    Public Sub NextPageShowsTheRestUpToThirty()
        Dim s As New Site()
        s.Get(Root & "Sample1.aspx")
        s.Post("Dorrimex1NEXT.x", "5", "Dorrimex1NEXT.y", "5")
        Assert.Equal(10, s.Count("<tr id=""elrenex1row_"))
        Assert.Contains("Record (21..30) of 30", s.Html)
    End Sub
End Class
