<%@ Control AutoEventWireup="false" Inherits="DocLibrary.SummaryProject" %>
<h3><%= sFolder %></h3>
<table cellpadding="3">
  <tr><td>Documents</td><td><%= nCountDocuments %></td><td>Notes</td><td><%= nCountNotes %></td><td>Tasks</td><td><%= nCountTasks %></td></tr>
  <tr><td>Size</td><td><%= sSize %></td><td>Created by</td><td><%= sCreator %></td><td>Created on</td><td><%= sDate %></td></tr>
</table>
<p>
  <asp:HyperLink id="Summary" runat="server" Text="Summary" /> |
  <asp:HyperLink id="Documents" runat="server" Text="Documents" /> |
  <asp:HyperLink id="Notes" runat="server" Text="Notes" /> |
  <asp:HyperLink id="Tasks" runat="server" Text="Tasks" /> |
  <asp:HyperLink id="Delete" runat="server" Text="Delete" ToolTip="Delete this project" />
</p>
