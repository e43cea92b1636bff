<%@ Control AutoEventWireup="false" Inherits="DocLibrary.SummaryProjectTasks" %>
<h4>Tasks <asp:ImageButton id="imgAdd" runat="server" ImageUrl="images/add.gif" AlternateText="Add a task" ToolTip="Add a task" CausesValidation="false" style="border:1px solid gray" />
  <asp:HyperLink id="hypTasks" runat="server" Text="[hide]" ToolTip="Hide the Tasks Pane" /></h4>
<asp:DataGrid id="DataGrid1" runat="server" DataSource="<%# dsProject %>" DataMember="Task" AutoGenerateColumns="false" CellPadding="3" Width="100%">
  <Columns>
    <asp:BoundColumn DataField="TaskID" HeaderText="#" />
    <asp:TemplateColumn HeaderText="Done">
      <ItemTemplate><asp:CheckBox id="chkComplete" runat="server" AutoPostBack="true" OnCheckedChanged="chkCompleteClick" Checked='<%# DataBinder.Eval(Container.DataItem, "Completed") %>' /></ItemTemplate>
    </asp:TemplateColumn>
    <asp:BoundColumn DataField="Text" HeaderText="Task" />
    <asp:BoundColumn DataField="CreatedBy" HeaderText="By" />
    <asp:BoundColumn DataField="TaskDate" HeaderText="Date" />
    <asp:BoundColumn DataField="CompletedDate" HeaderText="Completed" />
    <asp:TemplateColumn>
      <ItemTemplate><a href="Summary.aspx?Folder=<%# sFolder %>&amp;Remove=Task&amp;ID=<%# DataBinder.Eval(Container.DataItem, "TaskID") %>" title="Remove the task">x</a></ItemTemplate>
    </asp:TemplateColumn>
  </Columns>
</asp:DataGrid>
