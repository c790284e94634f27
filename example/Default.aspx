<%@ Page Language="vb" %>
<%@ Import Namespace="Microsoft.VisualBasic" %>
<script runat="server">
    ' Does the host's part: the module's configuration from the query string (tabid, mid and the
    ' five settings), then its view and its actions; import=FILE first imports that XML file into
    ' the module, export=1 answers with the module's links as XML, search=1 lists its search items.
    Sub Page_Load()
        Dim config As New DotNetNuke.Entities.Modules.ModuleInfo With {.ModuleID = Val(Request("mid")), .TabID = Val(Request("tabid"))}
        Dim links As Object = LoadControl("DesktopModules/CLinks/CLinks.ascx")
        links.ModuleConfiguration = config
        For Each key As String In New String() {"clinkcontrol", "iscategory", "max", "repeatcolumns", "linkview"}
            If Request(key) IsNot Nothing Then links.Settings(key) = Request(key)
        Next
        If Request("export") <> "" Then
            Response.ContentType = "text/xml"
            Response.Write(links.ExportModule(config.ModuleID))
            Response.End()
        End If
        If Request("import") <> "" Then links.ImportModule(config.ModuleID, IO.File.ReadAllText(Request("import")), "", Val(Request("userid")))
        ModulePane.Controls.Add(links)
        For Each action As Object In links.ModuleActions
            Output.Text &= "<p>Action: " & action.Title & " " & action.Url & " (" & action.Secure.ToString() & ")</p>"
        Next
        If Request("search") <> "" Then
            For Each item As Object In links.GetSearchItems(config)
                Output.Text &= "<p>Search: " & item.SearchKey & " " & item.Title & " " & item.Description & "</p>"
            Next
        End If
    End Sub
</script>
<html><body><form runat="server"><asp:PlaceHolder ID="ModulePane" runat="server" /><asp:Literal ID="Output" runat="server" /></form></body></html>
