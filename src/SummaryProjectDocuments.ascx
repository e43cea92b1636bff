<%@ Control AutoEventWireup="false" Inherits="DocLibrary.SummaryProjectDocuments" %>
<h4>Documents <asp:HyperLink id="hypNotes" runat="server" Text="[hide]" ToolTip="Hide the Documents Pane" /></h4>
<asp:DataGrid id="DataGrid1" runat="server" DataSource="<%# dsProject %>" DataMember="Document" AutoGenerateColumns="false" CellPadding="3" Width="100%">
  <Columns>
    <asp:TemplateColumn HeaderText="Document">
      <ItemTemplate><a href="<%# sDocPathRelative + DataBinder.Eval(Container.DataItem, "file") %>" target="_blank"><%# DataBinder.Eval(Container.DataItem, "name") %></a></ItemTemplate>
    </asp:TemplateColumn>
    <asp:BoundColumn DataField="type" HeaderText="Type" />
  </Columns>
</asp:DataGrid>
