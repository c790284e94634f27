' Renders a module's links in one of six layouts chosen from the module settings, and also
' supplies the module's action menu, XML export and import, and search indexing. On the first
' request, Page_Load reads the settings into protected fields and loads every link for the module
' into allclinksarr. It then calls one Bind method, which shows its own panel, hides the other
' five and binds that panel's control. Category layouts bind a table of distinct category names,
' and per-category helpers then filter allclinksarr, capped by Max, for each category. Max,
' NoCategory and allclinksarr must be set before any binding, so the Bind and filter methods
' depend on Page_Load having run first.
Imports System
Imports DotNetNuke
Imports DotNetNuke.Services.Localization
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Services
Imports System.Collections
Imports System.Web.UI.WebControls
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions

''' -----------------------------------------------------------------------------
''' <summary>
'''  The CLinks Class provides the UI for displaying the CLinks
''' </summary>
''' -----------------------------------------------------------------------------
Public MustInherit Class CLinks
    Inherits Entities.Modules.PortalModuleBase
    Implements Entities.Modules.IActionable, Entities.Modules.IPortable, Entities.Modules.ISearchable

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the Module Actions 
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property ModuleActions() As ModuleActionCollection Implements Entities.Modules.IActionable.ModuleActions
        Get
            ' The menu holds a single entry, offered to users with Edit access, that opens the
            ' module's default edit control.
            Dim Actions As New ModuleActionCollection
            Actions.Add(GetNextActionID, Localization.GetString("AddContent.Action", LocalResourceFile), "AddContent.Action", "", "", EditUrl(), False, SecurityAccessLevel.Edit, True, False)
            Return Actions
        End Get
    End Property
    'Format the Url prior to displaying to the Browser
    Function FormatURL(ByVal Link As String, ByVal TrackClicks As Boolean) As String

        ' Globals.LinkClick turns the stored link into the URL sent to the browser, using this tab
        ' and module, with TrackClicks deciding whether clicks on it are counted.
        Return Common.Globals.LinkClick(Link, TabId, ModuleId, TrackClicks)

    End Function
    Protected Function FormatImageURL(ByVal ImageUrl As String) As String

        Try
            Dim strURL As String = ImageUrl
            If InStr(1, ImageUrl, "://") = 0 Then
                strURL = PortalSettings.HomeDirectory & ImageUrl
            End If
            Return strURL
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Function
    Public Function HtmlDecode(ByVal strValue As String) As String

        ' Errors are handed to the module's load-exception handling rather than thrown to the
        ' page.
        Try
            Return Server.HtmlDecode(strValue)
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try

    End Function
    ''' <summary>
    ''' Returns the links of one category in allclinksarr order and stops once Max of them are
    ''' collected; a Max of 0 or less means no cap. For example, with Max 3 and five matching links,
    ''' the first three are returned and the loop exits at the fourth match. Matching is an exact
    ''' string comparison, so an empty name collects the links whose category name is empty.
    ''' </summary>
    Public Function GetCLinksByCategory(ByVal CategoryName As String) As ArrayList
        Dim arr As New ArrayList()
        Dim count As Integer = 0
        For Each l As CLinkInfo In allclinksarr
            If l.CategoryName = CategoryName Then
                If Max > 0 Then
                    If count >= Max Then
                        Exit For
                    Else
                        arr.Add(l)
                        count += 1
                    End If
                Else
                    arr.Add(l)
                End If
            End If
        Next
        Return arr
    End Function
    ''' <summary>
    ''' Applies the same category filter and Max cap as GetCLinksByCategory, but only over links
    ''' that have an image URL.
    ''' </summary>
    Public Function GetCImageLinksByCategory(ByVal CategoryName As String) As ArrayList
        Dim arr As New ArrayList()
        Dim count As Integer = 0
        For Each l As CLinkInfo In GetImageLinks()
            If l.CategoryName = CategoryName Then
                If Max > 0 Then
                    If count >= Max Then
                        Exit For
                    Else
                        arr.Add(l)
                        count += 1
                    End If
                Else
                    arr.Add(l)
                End If
            End If
        Next
        Return arr
    End Function
    ''' <summary>
    ''' Holds every link of the module, loaded by Page_Load on the first request. The Bind and
    ''' filter methods read it, and it is not loaded on postback.
    ''' </summary>
    Private allclinksarr As ArrayList
    Private categoriestable As DataTable


    Private Function GetCategoriesTable() As DataTable
        Return GetCategoriesTable(allclinksarr)
    End Function
    ''' <summary>
    ''' Builds a one-column table of distinct category names, ordered by where each name first
    ''' appears in arr.
    ''' </summary>
    Private Function GetCategoriesTable(ByVal arr As ArrayList) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("CategoryName", GetType(String))
        ' The primary key makes adding a name that is already present throw, and the empty catch
        ' below then skips that row; this is what removes duplicates. For example, links in
        ' categories A, B, A yield the rows A and B.
        dt.PrimaryKey = New DataColumn() {dt.Columns("CategoryName")}
        For Each l As CLinkInfo In arr
            Try
                Dim dr As DataRow = dt.NewRow
                dr("CategoryName") = l.CategoryName
                dt.Rows.Add(dr)
            Catch exc As Exception

            End Try
        Next
        Return dt
    End Function
    ''' <summary>
    ''' Keeps the links whose ImageUrl is not empty, preserving their order, so links without a
    ''' picture never reach the image layouts.
    ''' </summary>
    Private Function GetImageLinks() As ArrayList
        Dim arr As New ArrayList()
        For Each l As CLinkInfo In allclinksarr
            If l.ImageUrl <> "" Then
                arr.Add(l)
            End If
        Next
        Return arr
    End Function
    Private Sub BindClist()

        ' Each Bind method makes exactly its own panel visible and hides the other five, so only
        ' one layout renders.
        pnlCList.Visible = True
        pnlList.Visible = False
        pnlCDropdown.Visible = False
        pnlDropdown.Visible = False
        pnlImage.Visible = False
        pnlCImage.Visible = False
        ' Binds the distinct category names, so the DataList renders one item per category rather
        ' than one per link.
        lstCLinkCategory.DataSource = GetCategoriesTable()
        lstCLinkCategory.DataBind()
    End Sub
    Private Sub BindList()

        pnlCList.Visible = False
        pnlList.Visible = True
        pnlCDropdown.Visible = False
        pnlDropdown.Visible = False
        pnlImage.Visible = False
        pnlCImage.Visible = False
        ' A positive Max binds only the first Max links. For example, Max 5 with twelve links
        ' binds the first five.
        If Max > 0 Then
            Dim arrmax As New ArrayList()
            Dim count As Integer = 0
            For Each l As CLinkInfo In allclinksarr
                If count >= Max Then
                    Exit For
                Else
                    arrmax.Add(l)
                    count += 1
                End If
            Next
            lstCLinks.DataSource = arrmax
        Else
            lstCLinks.DataSource = allclinksarr
        End If

        lstCLinks.DataBind()
    End Sub
    Private Sub BindCDropdown()

        pnlCList.Visible = False
        pnlList.Visible = False
        pnlCDropdown.Visible = True
        pnlDropdown.Visible = False
        pnlImage.Visible = False
        pnlCImage.Visible = False

        lstCDLinkCategory.DataSource = GetCategoriesTable()
        lstCDLinkCategory.DataBind()
    End Sub
    Private Sub BindDropdown()

        pnlCList.Visible = False
        pnlList.Visible = False
        pnlCDropdown.Visible = False
        pnlDropdown.Visible = True
        pnlImage.Visible = False
        pnlCImage.Visible = False
        ' The first entry is a localized prompt with an empty value, followed by one entry per
        ' link whose value is its formatted click URL.
        cboLinks.Items.Add(New ListItem(Localization.GetString("SelectOne", LocalResourceFile), ""))
        For Each l As CLinkInfo In allclinksarr
            cboLinks.Items.Add(New ListItem(l.Title, FormatURL(l.Url, l.TrackClicks)))
        Next
    End Sub
    Private Sub BindImage()

        pnlCList.Visible = False
        pnlList.Visible = False
        pnlCDropdown.Visible = False
        pnlDropdown.Visible = False
        pnlImage.Visible = True
        pnlCImage.Visible = False
        ' Only links with an image are bound, and they are not capped by Max.
        lstImageLink.DataSource = GetImageLinks()
        lstImageLink.DataBind()
    End Sub
    Private Sub BindCImage()

        pnlCList.Visible = False
        pnlList.Visible = False
        pnlCDropdown.Visible = False
        pnlDropdown.Visible = False
        pnlImage.Visible = False
        pnlCImage.Visible = True
        ' Categories are taken from image links only, so a category whose links all lack an image
        ' gets no entry.
        lstImageCategory.DataSource = GetCategoriesTable(GetImageLinks())
        lstImageCategory.DataBind()
    End Sub

#Region " Event Handlers "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Page_Load runs when the control is loaded
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Settings are read and controls bound only on the first request; a postback rebinds
            ' nothing.
            If Not Page.IsPostBack Then
                NoCategory = Localization.GetString("NoCategory", LocalResourceFile)
                ' An "H" setting lays the links out horizontally. Any other value, including none,
                ' lays them out vertically.
                If Settings("linkview") = "H" Then
                    LinkView = RepeatDirection.Horizontal
                Else
                    LinkView = RepeatDirection.Vertical
                End If
                Try
                    ' The setting is converted to Integer implicitly. A missing value becomes 0,
                    ' and a value that cannot be converted throws, which the catch turns into 0.
                    RepeatColumns = Settings("repeatcolumns")
                Catch exc As Exception

                    RepeatColumns = 0
                End Try
                Try
                    Max = Settings("max")
                Catch exc As Exception
                    Max = 0
                End Try
                ' A positive Max caps how many links are shown in each list, and then the link to
                ' the control registered under the "More" key is shown.
                If Max > 0 Then
                    lnkMore.Visible = True
                    lnkMore.NavigateUrl = EditUrl("", "", "More")
                Else
                    lnkMore.Visible = False
                End If
                Dim objController As ValneLix.Modules.CLinks.CLinkController = New ValneLix.Modules.CLinks.CLinkController()
                allclinksarr = objController.GetCLinks(ModuleId)
                ' The categorized list is the default only when both layout settings are absent.
                ' If either one is set, the Select below decides, and a clinkcontrol value other
                ' than "L", "D" or "I" runs no Bind method at all.
                If IsNothing(Settings("clinkcontrol")) And IsNothing(Settings("iscategory")) Then
                    BindClist()
                Else
                    Select Case Settings("clinkcontrol")
                        Case "L"
                            ' Within each control type, an iscategory value of "Y" picks the
                            ' grouped layout, and any other value picks the flat one.
                            If Settings("iscategory") = "Y" Then
                                BindClist()
                            Else
                                BindList()
                            End If
                        Case "D"
                            If Settings("iscategory") = "Y" Then
                                BindCDropdown()
                            Else
                                BindDropdown()
                            End If
                        Case "I"
                            If Settings("iscategory") = "Y" Then
                                BindCImage()
                            Else
                                BindImage()
                            End If
                    End Select
                End If

            End If

        Catch exc As Exception

            ProcessModuleLoadException(Me, exc)
        End Try

    End Sub
    Private Sub lstCDLinkCategory_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles lstCDLinkCategory.ItemDataBound
        ' Header, footer and separator items carry no data row, so only data items get a dropdown
        ' filled.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim l As DropDownList = CType(e.Item.FindControl("cboCLinks"), DropDownList)
            Dim row As DataRowView = CType(e.Item.DataItem, DataRowView)
            Dim cat As String = System.Convert.ToString(row("CategoryName"))
            ' The dropdown's first entry names the category, or shows the localized NoCategory
            ' text when the name is empty. It has an empty value, like the prompt in BindDropdown.
            If cat = "" Then
                l.Items.Add(New ListItem(NoCategory, ""))
            Else
                l.Items.Add(New ListItem(cat, ""))
            End If
            ' The category's links follow the heading in allclinksarr order, cut off at Max.
            For Each li As CLinkInfo In GetCLinksByCategory(cat)
                l.Items.Add(New ListItem(li.Title, FormatURL(li.Url, li.TrackClicks)))
            Next

        End If
    End Sub
#End Region

#Region " Optional Interfaces "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' ExportModule implements the IPortable ExportModule Interface
    ''' </summary>
    ''' <param name="ModuleID">The Id of the module to be exported</param>
    ''' -----------------------------------------------------------------------------
    Public Function ExportModule(ByVal ModuleID As Integer) As String Implements Entities.Modules.IPortable.ExportModule
        Dim objCLinks As New CLinkController
        ' Writes every link of the given module as one clink element under a clinks root, and
        ' ImportModule reads the same element names back. ItemID and TrackClicks are not written.
        Return <clinks>
                   <%= From l As CLinkInfo In objCLinks.GetCLinks(ModuleID) Select
                       <clink>
                           <title><%= l.Title %></title>
                           <url><%= l.Url %></url>
                           <imageurl><%= l.ImageUrl %></imageurl>
                           <categoryid><%= l.CategoryId %></categoryid>
                           <vieworder><%= l.ViewOrder %></vieworder>
                           <description><%= l.Description %></description>
                       </clink> %>
               </clinks>.ToString()
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' ImportModule implements the IPortable ImportModule Interface
    ''' </summary>
    ''' <param name="ModuleID">The Id of the module be imported</param>
    ''' <param name="Content">The content to be imported</param>
    ''' <param name="Version">The version of the module to be imported</param>
    ''' <param name="UserId">The Id of the user performing the import</param>
    ''' -----------------------------------------------------------------------------
    Public Sub ImportModule(ByVal ModuleID As Integer, ByVal Content As String, ByVal Version As String, ByVal UserID As Integer) Implements Entities.Modules.IPortable.ImportModule
        ' Each clink element becomes one new link for ModuleID through the data provider, recorded
        ' under UserID. Element values are passed as strings, and Version is not consulted.
        For Each xmlCLink As XElement In XElement.Parse(Content).<clink>
            DataProvider.Instance().AddCLink(ModuleID, xmlCLink.<categoryid>.Value, UserID.ToString, xmlCLink.<title>.Value, xmlCLink.<url>.Value, xmlCLink.<imageurl>.Value, xmlCLink.<vieworder>.Value, xmlCLink.<description>.Value)
        Next
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' GetSearchItems implements the ISearchable Interface
    ''' </summary>
    ''' <param name="ModInfo">The ModuleInfo for the module to be Indexed</param>
    ''' -----------------------------------------------------------------------------
    Public Function GetSearchItems(ByVal ModInfo As Entities.Modules.ModuleInfo) As Services.Search.SearchItemInfoCollection Implements Entities.Modules.ISearchable.GetSearchItems
        Dim SearchItemCollection As New Services.Search.SearchItemInfoCollection
        Dim objCLinks As New CLinkController
        ' Creates one search item per link, keyed by its ItemID, so each link is indexed on its
        ' own with its title and description.
        For Each l As CLinkInfo In objCLinks.GetCLinks(ModInfo.ModuleID)
            SearchItemCollection.Add(New Services.Search.SearchItemInfo With {.Title = l.Title, .Description = l.Description, .ModuleId = ModInfo.ModuleID, .SearchKey = l.ItemID.ToString})
        Next
        Return SearchItemCollection
    End Function

#End Region

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub

    ''' <summary>
    ''' These control fields match the .ascx markup by id; the six panels among them are the ones
    ''' the Bind methods switch between.
    ''' </summary>
    Protected WithEvents lstCLinks As System.Web.UI.WebControls.DataList
    Protected WithEvents pnlList As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlCList As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlDropdown As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlCDropdown As System.Web.UI.WebControls.Panel
    Protected WithEvents lstCDLinkCategory As System.Web.UI.WebControls.DataList
    Protected WithEvents pnlImage As System.Web.UI.WebControls.Panel
    Protected WithEvents lstCLinkCategory As System.Web.UI.WebControls.DataList
    Protected WithEvents cboLinks As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lstImageLink As System.Web.UI.WebControls.DataList
    Protected WithEvents lstImageCategory As System.Web.UI.WebControls.DataList
    Protected WithEvents pnlCImage As System.Web.UI.WebControls.Panel

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' This link is shown only when Max is positive.
    ''' </summary>
    Protected WithEvents lnkMore As HyperLink
    ''' <summary>
    ''' These fields are set in Page_Load and are protected, so the .ascx markup, which inherits
    ''' this class, can read them. LinkView holds a RepeatDirection value, and RepeatColumns is 0
    ''' when its setting is missing or invalid.
    ''' </summary>
    Protected NoCategory As String
    Protected LinkView As Integer
    Protected RepeatColumns As Integer
    Protected Max As Integer
End Class
