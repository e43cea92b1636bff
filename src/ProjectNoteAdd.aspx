<%@ Page AutoEventWireup="false" Inherits="DocLibrary.ProjectNoteAdd" %>
<html>
<head><title>Add a note</title></head>
<body style="font-family:Verdana;font-size:9pt">
<form id="Form1" method="post" runat="server">
  <asp:TextBox id="txtAdd" runat="server" TextMode="MultiLine" Rows="4" Columns="50" />
  <asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtAdd" ErrorMessage="Enter the note's text." />
  <br>
  <asp:ImageButton id="imgEnter" runat="server" ImageUrl="images/enter.gif" AlternateText="Enter" ToolTip="Enter" OnClientClick="return Page_ClientValidate('');" style="border:1px solid gray" />
  <asp:ImageButton id="imgClose" runat="server" ImageUrl="images/close.gif" AlternateText="Close" ToolTip="Close" CausesValidation="false" style="border:1px solid gray" />
</form>
</body>
</html>
