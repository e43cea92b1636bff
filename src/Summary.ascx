<%@ Control AutoEventWireup="false" Inherits="DocLibrary.Summary1" %>
<h3>Summary of all <%= sPageTitle %></h3>
<table cellpadding="3">
  <tr><td><%= sPageTitle %></td><td><%= nCountProjects %></td></tr>
  <tr><td>Documents</td><td><%= nCountDocuments %></td></tr>
  <tr><td>Size</td><td><%= sSize %></td></tr>
  <tr><td>Latest</td><td><asp:HyperLink id="hlk" runat="server" /></td></tr>
  <tr><td>Created by</td><td><%= sCreator %></td></tr>
  <tr><td>Created on</td><td><%= sDate %></td></tr>
</table>
