<%@ Control Language="vb" AutoEventWireup="false" Inherits="ValneLix.Modules.CLinks.CLinks" %>
<asp:Panel ID="pnlCList" runat="server">
  <asp:DataList ID="lstCLinkCategory" runat="server">
    <ItemTemplate>
      <h3><%# If(Eval("CategoryName") = "", NoCategory, Eval("CategoryName")) %></h3>
      <asp:DataList runat="server" DataSource='<%# GetCLinksByCategory(Eval("CategoryName")) %>' RepeatColumns='<%# RepeatColumns %>' RepeatDirection='<%# LinkView %>'>
        <ItemTemplate><a href='<%# FormatURL(Eval("Url"), Eval("TrackClicks")) %>'><%# Eval("Title") %></a> <%# HtmlDecode(Eval("Description")) %></ItemTemplate>
      </asp:DataList>
    </ItemTemplate>
  </asp:DataList>
</asp:Panel>
<asp:Panel ID="pnlList" runat="server">
  <asp:DataList ID="lstCLinks" runat="server" RepeatColumns='<%# RepeatColumns %>' RepeatDirection='<%# LinkView %>'>
    <ItemTemplate><a href='<%# FormatURL(Eval("Url"), Eval("TrackClicks")) %>'><%# Eval("Title") %></a> <%# HtmlDecode(Eval("Description")) %></ItemTemplate>
  </asp:DataList>
</asp:Panel>
<asp:Panel ID="pnlCDropdown" runat="server">
  <asp:DataList ID="lstCDLinkCategory" runat="server">
    <ItemTemplate><asp:DropDownList ID="cboCLinks" runat="server" onchange="if (this.value) location.href = this.value" /></ItemTemplate>
  </asp:DataList>
</asp:Panel>
<asp:Panel ID="pnlDropdown" runat="server">
  <asp:DropDownList ID="cboLinks" runat="server" onchange="if (this.value) location.href = this.value" />
</asp:Panel>
<asp:Panel ID="pnlImage" runat="server">
  <asp:DataList ID="lstImageLink" runat="server" RepeatColumns='<%# RepeatColumns %>' RepeatDirection='<%# LinkView %>'>
    <ItemTemplate><a href='<%# FormatURL(Eval("Url"), Eval("TrackClicks")) %>'><img src='<%# FormatImageURL(Eval("ImageUrl")) %>' alt='<%# Eval("Title") %>' /></a></ItemTemplate>
  </asp:DataList>
</asp:Panel>
<asp:Panel ID="pnlCImage" runat="server">
  <asp:DataList ID="lstImageCategory" runat="server">
    <ItemTemplate>
      <h3><%# If(Eval("CategoryName") = "", NoCategory, Eval("CategoryName")) %></h3>
      <asp:DataList runat="server" DataSource='<%# GetCImageLinksByCategory(Eval("CategoryName")) %>' RepeatColumns='<%# RepeatColumns %>' RepeatDirection='<%# LinkView %>'>
        <ItemTemplate><a href='<%# FormatURL(Eval("Url"), Eval("TrackClicks")) %>'><img src='<%# FormatImageURL(Eval("ImageUrl")) %>' alt='<%# Eval("Title") %>' /></a></ItemTemplate>
      </asp:DataList>
    </ItemTemplate>
  </asp:DataList>
</asp:Panel>
<asp:HyperLink ID="lnkMore" runat="server" Text="More" />
