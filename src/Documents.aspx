<%@ Page AutoEventWireup="false" ValidateRequest="false" Inherits="DocLibrary.Documents" %>
<html>
<head>
<title>New project: documents</title>
<style>.CheckBox { color: black } .CheckBoxHover { color: #2254b1; text-decoration: underline }</style>
<script type="text/javascript">
// Shows the document's description in the status line while the pointer is over its name.
function RollOver(span, nOut, sDescription, sClass) {
  span.className = sClass;
  window.status = nOut == 0 ? sDescription : "";
  span.title = sDescription;
}
</script>
</head>
<body style="font-family:Verdana;font-size:10pt">
<form id="Form1" method="post" runat="server">
  <h3>Documents</h3>
  <asp:CheckBoxList id="chkList" runat="server" />
  <asp:Button id="cmdEnter" runat="server" Text="Enter" />
</form>
</body>
</html>
