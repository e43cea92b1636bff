<%@ Control AutoEventWireup="false" Inherits="DocLibrary.DetailDocumentTransform" %>
<div id="div_chk_<%= nDivID %>" style="border:1px solid <%= Application["BGColor2"] %>;margin:6px 0;padding:4px">
  <b><%= PageTitle %></b>
  <img id="imgAdd" runat="server" src="images/add.gif" alt="Add a comment" title="Add a comment" style="border:1px solid gray;cursor:pointer">
  <asp:HyperLink id="hypClose" runat="server" NavigateUrl="javascript:void(0)" Text="[close]" ToolTip="Hide this view" />
  <asp:Xml id="xmlTransform" runat="server" />
  <asp:Label id="lblError" runat="server" ForeColor="Red" />
</div>
