<%@ Page AutoEventWireup="false" Inherits="DocLibrary.Data" %>
<html>
<head><title>New project: data</title></head>
<body style="font-family:Verdana;font-size:10pt">
<form id="Form1" method="post" runat="server">
  <h3>Data</h3>
  <table>
  <asp:Repeater id="rptData" runat="server">
    <ItemTemplate>
      <tr><td><%# DataBinder.Eval(Container.DataItem, "ObjectID") %></td>
        <td><asp:TextBox id="txtDataValue" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "DataValue") %>' /></td></tr>
    </ItemTemplate>
  </asp:Repeater>
  </table>
  <asp:Button id="cmdEnter" runat="server" Text="Enter" />
</form>
</body>
</html>
