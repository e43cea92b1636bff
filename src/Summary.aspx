<%@ Page AutoEventWireup="false" Inherits="DocLibrary.Summary" %>
<html>
<head><title><%= sPageTitle %></title></head>
<body style="font-family:Verdana;font-size:9pt">
<form id="Form1" method="post" runat="server">
  <asp:Panel id="pnlDelete" runat="server" Visible="false">
    <div id="Div2" runat="server">Delete the project <b><%= sFolder %></b> with all its documents, notes and tasks?</div>
    <asp:Button id="cmdDelete" runat="server" Text="Yes" />
    <asp:Button id="cmdCancel" runat="server" Text="No" />
  </asp:Panel>
  <asp:PlaceHolder id="plhMain" runat="server" />
</form>
</body>
</html>
