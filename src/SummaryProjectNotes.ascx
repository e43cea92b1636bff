<%@ Control AutoEventWireup="false" Inherits="DocLibrary.SummaryProjectNotes" %>
<h4>Notes <asp:ImageButton id="imgAdd" runat="server" ImageUrl="images/add.gif" AlternateText="Add a note" ToolTip="Add a note" CausesValidation="false" style="border:1px solid gray" />
  <asp:HyperLink id="hypNotes" runat="server" Text="[hide]" ToolTip="Hide the Notes Pane" /></h4>
<asp:DataGrid id="DataGrid1" runat="server" DataSource="<%# dsProject %>" DataMember="Note" AutoGenerateColumns="false" CellPadding="3" Width="100%">
  <Columns>
    <asp:TemplateColumn>
      <ItemTemplate><a href="Summary.aspx?Folder=<%# sFolder %>&amp;Remove=Note&amp;ID=<%# DataBinder.Eval(Container.DataItem, "NoteID") %>" title="Remove the note">x</a></ItemTemplate>
    </asp:TemplateColumn>
    <asp:BoundColumn DataField="Text" HeaderText="Note" />
    <asp:BoundColumn DataField="CreatedBy" HeaderText="By" />
    <asp:BoundColumn DataField="NoteDate" HeaderText="Date" />
  </Columns>
</asp:DataGrid>
