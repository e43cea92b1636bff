<%@ Control AutoEventWireup="false" Inherits="DocLibrary.SummaryProjectCross" %>
<h4>Summary <asp:HyperLink id="hypNotes" runat="server" Text="[hide]" ToolTip="Hide the Cross-Document Summary Pane" /></h4>
<table width="100%" cellpadding="3">
  <asp:PlaceHolder id="plhMain" runat="server" />
</table>
