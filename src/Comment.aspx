<%@ Page AutoEventWireup="false" Inherits="DocLibrary.Comment" %>
<html>
<head><title>Comment</title></head>
<body style="font-family:Verdana;font-size:9pt">
<form id="Form1" method="post" runat="server">
  <asp:Panel id="pnlMain" runat="server" Visible="false">
    <asp:TextBox id="txtAdd" runat="server" TextMode="MultiLine" Rows="5" Columns="50" />
    <asp:RequiredFieldValidator id="Requiredfieldvalidator2" runat="server" ControlToValidate="txtAdd" ErrorMessage="Enter the comment's text." />
    <br>
    <asp:ImageButton id="imgEnter" runat="server" ImageUrl="images/enter.gif" AlternateText="Enter" ToolTip="Enter" OnClientClick="return Page_ClientValidate('');" style="border:1px solid gray" />
    <asp:ImageButton id="imgClose" runat="server" ImageUrl="images/close.gif" AlternateText="Close" ToolTip="Close" CausesValidation="false" style="border:1px solid gray" />
  </asp:Panel>
  <asp:Panel id="pnlDelete" runat="server" Visible="false">
    Delete this comment?
    <asp:Button id="cmdDelete" runat="server" Text="Yes" CausesValidation="false" />
    <asp:Button id="cmdCancel" runat="server" Text="No" CausesValidation="false" />
  </asp:Panel>
</form>
<script type="text/javascript">
// The server writes the comment's text after a line break and an indent; drop them.
var txtAdd = document.getElementById("txtAdd");
if (txtAdd) txtAdd.value = txtAdd.value.replace(/^\s+/, "");
</script>
</body>
</html>
