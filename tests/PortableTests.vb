Imports System.Text.RegularExpressions
Imports ValneLix.Modules.CLinks
Imports Xunit

Public Class PortableTests
    <Fact>
    Public Sub ExportedLinksImportIntoAnotherModule()
        Dim source As Integer = NewModule(), target As Integer = NewModule()
        ' The Url and the Description hold & and <, so the export has to escape them for the
        ' import to read them back unchanged.
        DataProvider.Instance().AddCLink(source, 1001, "1", "News A", "http://a.test/?x=1&y=2", "a.png", 1, "R&D <notes>")
        ' Category 0 and the empty image and description check that a link with no category or
        ' image survives the round trip.
        DataProvider.Instance().AddCLink(source, 0, "1", "Home C", "/home", "", 2, "")
        Dim file As String = IO.Path.GetTempFileName()
        ' The export is the rendered page itself, saved to a temporary file whose path the import
        ' query passes on.
        IO.File.WriteAllText(file, Render("mid=" & source & "&export=1"))

        ' Importing into target renders its list, so the imported titles show in the page;
        ' userid=9 is the user the import records as creator.
        Assert.Contains(">Home C</a>", Render("clinkcontrol=L&mid=" & target & "&userid=9&import=" & file))
        Dim exported As ArrayList = New CLinkController().GetCLinks(source), imported As ArrayList = New CLinkController().GetCLinks(target)
        Assert.Equal(2, imported.Count)
        For i As Integer = 0 To 1
            ' The links are paired by index, so both modules must list their links in the same
            ' order.
            Dim e As CLinkInfo = exported(i), a As CLinkInfo = imported(i)
            Assert.Equal({e.Title, e.Url, e.ImageUrl, e.CategoryName, e.Description}, {a.Title, a.Url, a.ImageUrl, a.CategoryName, a.Description})
            Assert.Equal({e.CategoryId, e.ViewOrder}, {a.CategoryId, a.ViewOrder})
            Using reader As IDataReader = DataProvider.Instance().GetCLink(a.ItemID, target)
                reader.Read()
                ' CreatedByUser is the importing user 9, not the 1 that the source links were
                ' created with.
                Assert.Equal("9", reader("CreatedByUser"))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub SearchGivesOneItemPerLink()
        Dim id As Integer = NewModule()
        Dim first As Integer = DataProvider.Instance().AddCLink(id, 1001, "1", "News A", "http://a.test/", "", 1, "about A")
        Dim second As Integer = DataProvider.Instance().AddCLink(id, 0, "1", "Home C", "/home", "", 2, "home page")
        ' Each link should give one paragraph with its ItemID as key, then its title and
        ' description, in list order.
        Dim items As MatchCollection = Regex.Matches(Render("search=1&mid=" & id), "<p>Search: [^<]*</p>")
        Assert.Equal({"<p>Search: " & first & " News A about A</p>", "<p>Search: " & second & " Home C home page</p>"}, items.Cast(Of Match).Select(Function(m) m.Value))
    End Sub

    <Fact>
    Public Sub TheOneActionAddsContentForEditors()
        ' The one action's Url is EditUrl's output for tabid 7 and mid 42, and "(Edit)" is its
        ' Secure level.
        Dim actions As MatchCollection = Regex.Matches(Render("tabid=7&mid=42"), "<p>Action: .*?</p>")
        Assert.Equal({"<p>Action: Add Content /Default.aspx?tabid=7&mid=42&ctl=Edit (Edit)</p>"}, actions.Cast(Of Match).Select(Function(m) m.Value))
    End Sub
End Class
