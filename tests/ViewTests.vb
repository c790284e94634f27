Imports ValneLix.Modules.CLinks
Imports Xunit

Public Class ViewTests
    ' News A with a relative image, Tools B with an absolute one, Home C with no category, no image
    ' and its clicks tracked, then News D.
    Private Shared ReadOnly ModuleId As Integer = StoreLinks()

    ''' <summary>
    ''' This runs once, through the shared field's initializer, so every theory case renders the
    ''' same module with its four links.
    ''' </summary>
    Private Shared Function StoreLinks() As Integer
        Dim id As Integer = NewModule()
        Dim provider As DataProvider = DataProvider.Instance()
        ' The description is stored with entities, and the first case expects "about <b>A</b>", so
        ' the list shows it decoded.
        provider.AddCLink(id, 1001, "1", "News A", "http://a.test/", "a.png", 1, "about &lt;b&gt;A&lt;/b&gt;")
        provider.AddCLink(id, 1002, "1", "Tools B", "http://b.test/", "http://img.test/b.png", 2, "")
        ' Site.TrackClicks sets the flag directly in the table; the linkview=H case then expects
        ' Home C's href to be LinkClick.aspx?link=%2fhome, with /home URL-encoded.
        TrackClicks(provider.AddCLink(id, 0, "1", "Home C", "/home", "", 3, ""))
        provider.AddCLink(id, 1001, "1", "News D", "http://d.test/", "", 4, "")
        Return id
    End Function

    ' Each fragment follows the one before it in the page; absent is not in it.
    <Theory>
    <InlineData("", "pnlList", "pnlCList", "<h3>News</h3>", ">News A</a> about <b>A</b>", ">News D</a>", "<h3>Tools</h3>", ">Tools B</a>", "<h3>No Category</h3>", ">Home C</a>")>
    <InlineData("clinkcontrol=L&iscategory=Y&max=1", "News D", "pnlCList", ">News A</a>", ">Tools B</a>", ">Home C</a>", "ctl=More")>
    <InlineData("clinkcontrol=L&linkview=H&repeatcolumns=2", "<h3>", "pnlList", ">News A</a>", "</td><td>", ">Tools B</a>", "</tr><tr>", "href='LinkClick.aspx?link=%2fhome&tabid=7&mid=", ">News D</a>")>
    <InlineData("clinkcontrol=L&max=2", "Home C", "pnlList", ">News A</a>", ">Tools B</a>", "ctl=More")>
    <InlineData("clinkcontrol=L&max=many", "ctl=More", "pnlList", ">News A</a>", ">Tools B</a>", ">Home C</a>", ">News D</a>")>
    <InlineData("clinkcontrol=D&iscategory=Y", "Select One", "pnlCDropdown", "<option value="""">News</option>", ">News A</option>", ">News D</option>", "<option value="""">Tools</option>", "<option value="""">No Category</option>", ">Home C</option>")>
    <InlineData("clinkcontrol=D", "No Category", "pnlDropdown", "<option value="""">Select One</option>", "<option value=""http://a.test/"">News A</option>", ">Tools B</option>", ">Home C</option>", ">News D</option>")>
    <InlineData("clinkcontrol=I", "Home C", "pnlImage", "src='/Portals/0/a.png' alt='News A'", "src='http://img.test/b.png' alt='Tools B'")>
    <InlineData("clinkcontrol=I&iscategory=Y", "No Category", "pnlCImage", "<h3>News</h3>", "src='/Portals/0/a.png'", "<h3>Tools</h3>", "src='http://img.test/b.png'")>
    Public Sub EachDisplayShowsTheModulesLinks(settings As String, absent As String, ParamArray fragments() As String)
        ' The tabid=7 here is the tabid that the expected LinkClick href in the linkview=H case
        ' carries.
        Dim html As String = Render("tabid=7&mid=" & ModuleId & "&" & settings)
        Dim position As Integer = 0
        For Each fragment As String In fragments
            ' The search starts at the previous match's start, not its end, so the fragments must
            ' come in order but may overlap.
            position = html.IndexOf(fragment, position, StringComparison.Ordinal)
            Assert.True(position >= 0, fragment & " is missing or out of order in:" & vbLf & html)
        Next
        ' The absent text is checked over the whole page. With no settings the grouped pnlCList
        ' appears and never pnlList. With max=2 the third link, Home C, is left out. With
        ' iscategory=Y and max=1, News D is cut from News, so max counts per category. A
        ' non-numeric max shows every link and no More link.
        Assert.DoesNotContain(absent, html)
    End Sub
End Class
