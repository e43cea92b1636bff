<%@ Page AutoEventWireup="false" Inherits="DocLibrary.Create" %>
<html>
<head>
<title>New <%= sScenarioString %></title>
<script type="text/javascript">
function CloseMe() {
  window.close();
}
// Reloads the window that opened this one, so that its list follows the new project.
function RefreshCaller() {
  if (window.opener && !window.opener.closed) window.opener.location = window.opener.location;
}
</script>
</head>
<body style="font-family:Verdana;font-size:10pt">
<form id="Form1" method="post" runat="server">
  <h3 id="lblPageTitle" runat="server">New project</h3>
  <p id="lblBanner" runat="server">Choose the customer, the documents and their data with Add, then name the project and press Enter.</p>
  <p id="lblBanner2" runat="server">The project and its documents have been created.</p>
  <span id="lblName" runat="server">Name</span>
  <input id="txtName" type="text" size="40" runat="server">
  <asp:Button id="cmdAdd" runat="server" Text="Add" />
  <asp:Button id="cmdEnter" runat="server" Text="Enter" />
  <asp:Button id="cmdClose" runat="server" Text="Close" Visible="false" />
  <asp:DataGrid id="dgdDocuments" runat="server" Visible="false" DataSource="<%# dsProject %>" DataMember="Document" CellPadding="4" />
</form>
</body>
</html>
