<%@ Page AutoEventWireup="false" Inherits="DocLibrary.Account" %>
<html>
<head><title>New project: customer</title></head>
<body style="font-family:Verdana;font-size:10pt">
<form id="Form1" method="post" runat="server">
  <h3>Customer</h3>
  <table>
    <tr>
      <td>Account number</td>
      <td>
        <asp:TextBox id="txtAccountNumber" runat="server" />
        <asp:DropDownList id="ddnAccountNumbers" runat="server" AutoPostBack="true" Visible="false" />
        <asp:ImageButton id="cmdLookup" runat="server" ImageUrl="images/lookup.gif" AlternateText="Look up by account number" ToolTip="Look up by account number" CausesValidation="false" style="border:1px solid gray" />
        <asp:ImageButton id="cmdFilterAccount" runat="server" ImageUrl="images/filter.gif" AlternateText="Filter" ToolTip="Filter the account numbers" CausesValidation="false" Visible="false" style="border:1px solid gray" />
        <asp:Label id="lblSearchText1" runat="server" Text="Starts with:" Visible="false" />
        <asp:TextBox id="txtFilterAccount" runat="server" AutoPostBack="true" CausesValidation="false" Visible="false" />
        <asp:ImageButton id="cmdFilterAccountOff" runat="server" ImageUrl="images/filteroff.gif" AlternateText="Off" ToolTip="Apply the filter" CausesValidation="false" Visible="false" style="border:1px solid gray" />
      </td>
    </tr>
    <tr>
      <td>Company</td>
      <td>
        <asp:TextBox id="txtCustomer" runat="server" />
        <asp:DropDownList id="ddnCustomers" runat="server" AutoPostBack="true" Visible="false" />
        <asp:ImageButton id="cmdLookupCompany" runat="server" ImageUrl="images/lookup.gif" AlternateText="Look up by company" ToolTip="Look up by company" CausesValidation="false" style="border:1px solid gray" />
        <asp:ImageButton id="cmdFilterCompany" runat="server" ImageUrl="images/filter.gif" AlternateText="Filter" ToolTip="Filter the companies" CausesValidation="false" Visible="false" style="border:1px solid gray" />
        <asp:Label id="lblSearchText2" runat="server" Text="Starts with:" Visible="false" />
        <asp:TextBox id="txtFilterCompany" runat="server" AutoPostBack="true" CausesValidation="false" Visible="false" />
        <asp:ImageButton id="cmdFilterCompanyOff" runat="server" ImageUrl="images/filteroff.gif" AlternateText="Off" ToolTip="Apply the filter" CausesValidation="false" Visible="false" style="border:1px solid gray" />
        <asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtCustomer" ErrorMessage="A customer is required." />
      </td>
    </tr>
    <tr><td>Address</td><td><asp:TextBox id="txtAddress1" runat="server" /></td></tr>
    <tr><td></td><td><asp:TextBox id="txtAddress2" runat="server" /></td></tr>
    <tr><td>City</td><td><asp:TextBox id="txtCity" runat="server" /></td></tr>
    <tr><td>State or province</td><td><asp:TextBox id="txtStateOrProvince" runat="server" /></td></tr>
    <tr><td>Postal code</td><td><asp:TextBox id="txtPostalCode" runat="server" /></td></tr>
    <tr><td>Country or region</td><td><asp:TextBox id="txtCountryRegion" runat="server" /></td></tr>
    <tr><td>Contact</td><td><asp:TextBox id="txtContactName" runat="server" /></td></tr>
    <tr><td>Contact title</td><td><asp:TextBox id="txtContactTitle" runat="server" /></td></tr>
  </table>
  <asp:Button id="cmdEnter" runat="server" Text="Enter" />
</form>
</body>
</html>
