<%@ Page AutoEventWireup="false" Inherits="DocLibrary.ProjectsMenu" %>
<html>
<head>
<title><%= sScenarioString %></title>
<script type="text/javascript">
function OpenCreate() {
  window.open('Create.aspx', 'create', 'height=500,width=640,status=no,toolbar=no,menubar=no,location=no,scrollbars=yes,resizable=yes');
}
</script>
</head>
<body style="font-family:Verdana;font-size:9pt">
<form id="Form1" method="post" runat="server">
  <b><%= sScenarioString %></b>
  <asp:Button id="cmdAdd" runat="server" Text="Add" />
  <asp:PlaceHolder id="plh1" runat="server" />
</form>
</body>
</html>
