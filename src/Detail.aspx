<%@ Page AutoEventWireup="false" Inherits="DocLibrary.Detail" %>
<%@ Register TagPrefix="uc1" TagName="DetailDocumentTransform" Src="DetailDocumentTransform.ascx" %>
<html>
<head>
<title><%= sPageTitle %></title>
<script type="text/javascript">
// A view's check box ID_<n> shows or hides its div div_chk_<n>.
function chk_Click(chk) {
  var n = chk.id.substring(chk.id.lastIndexOf("_") + 1);
  document.getElementById("div_chk_" + n).style.display = chk.checked ? "block" : "none";
}
// A view's close link hyp_<n> hides its div and unticks its check box.
function div_Click(hyp) {
  var n = hyp.id.substring(hyp.id.lastIndexOf("_") + 1);
  document.getElementById("div_chk_" + n).style.display = "none";
  document.getElementById("ID_" + n).checked = false;
}
function NewNote(sLink, sType) {
  window.open("Comment.aspx?Action=add&Document=" + encodeURIComponent(sLink) + "&Type=" + encodeURIComponent(sType), "comment", "height=300,width=525,status=no,toolbar=no,menubar=no,location=no");
}
</script>
</head>
<body style="font-family:Verdana;font-size:9pt">
<form id="Form1" method="post" runat="server">
  <h3><asp:HyperLink id="hypLink" runat="server" Target="_blank" style="border:1px solid gray" /> <%= sPageTitle %></h3>
  <table width="100%">
    <asp:PlaceHolder id="plhTable" runat="server" />
  </table>
  <asp:ImageButton id="imgSaveView" runat="server" ImageUrl="images/save.gif" AlternateText="Save the view" ToolTip="Save which views start shown" style="border:1px solid gray" />
  <asp:PlaceHolder id="plhMain" runat="server" />
</form>
</body>
</html>
