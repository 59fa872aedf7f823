
Public Class DesignTimeTests
    ''' <summary>
    ''' Builds and runs examples/DesignTime as the README says (under xvfb-run: Mono's Windows Forms
    ''' needs an X display for the editors' list box) and checks what it prints.
    ''' </summary>
    <Fact>
    Public Sub DesignTimeExamplePrintsDesignerHtmlAndEditorChoices()
        Dim root = AppContext.BaseDirectory
        Do Until Directory.Exists(Path.Combine(root, "examples"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Dim example = Path.Combine(root, "examples", "DesignTime")
        Run("dotnet", $"build ""{Path.Combine(example, "DesignTime.vbproj")}""", False)
        Dim lines = Run("xvfb-run", $"-a mono ""{Path.Combine(example, "bin", "Debug", "net48", "DesignTime.exe")}""", True).Split(vbLf)

        ' Records-per-page select on top, then header, data rows, navigation images at the bottom.
        Dim before = lines(Array.IndexOf(lines, "Design-time HTML:") + 1)
        Dim after = lines(Array.IndexOf(lines, "Design-time HTML after RecordsPerPage = 3:") + 1)
        For Each html In {before, after}
            Assert.True(html.IndexOf("Records per page: <select>") < html.IndexOf("Column1"), html)
            Assert.True(html.LastIndexOf(">abc<") < html.IndexOf("<img border=0 src=../gfx/firstpgd.gif><img border=0 src=../gfx/prevpgd.gif><img border=0 src=../gfx/nextpgd.gif><img border=0 src=../gfx/lastpgd.gif>"), html)
        Next
        Assert.Equal(20 * 5, Regex.Matches(before, ">abc<").Count)
        Assert.Equal(3 * 5, Regex.Matches(after, ">abc<").Count)

        ' Each editor's new value is the second entry of the list it offered.
        Dim edited = lines.Select(Function(l) Regex.Match(l, "^(\w+): list \[(.*)\] old ""(.*)"" new ""(.*)""$")).Where(Function(m) m.Success).ToList()
        Assert.Equal({"Language", "DisplayNavBar", "DisplayNavBarTextOptions", "RecordsPerPageSelectPlacement", "RowClickAction", "DisplayType", "EditOptions"}, edited.Select(Function(m) m.Groups(1).Value))
        For Each m In edited
            Dim entries = m.Groups(2).Value.Split("|"c)
            Assert.Contains(m.Groups(4).Value, entries)
            Assert.Equal(entries(1), m.Groups(4).Value)
        Next
    End Sub

    Private Shared Function Run(file As String, arguments As String, capture As Boolean) As String
        Using p = Process.Start(New ProcessStartInfo(file, arguments) With {.RedirectStandardOutput = capture, .RedirectStandardError = capture})
            Dim errors = If(capture, p.StandardError.ReadToEndAsync(), Nothing)
            Dim output = If(capture, p.StandardOutput.ReadToEnd(), "")
            p.WaitForExit()
            Assert.True(p.ExitCode = 0, $"{file} {arguments} exited with {p.ExitCode}: {output}{errors?.Result}")
            Return output
        End Using
    End Function
End Class
