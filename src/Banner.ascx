<%@ Control AutoEventWireup="false" Inherits="DocLibrary.Banner" %>
<table width="100%" cellpadding="4" style="background-color:<%= Application["BGColor"] %>;color:white;font-family:Verdana">
  <tr>
    <td width="1%"><img src="<%= sLogo %>" alt="<%= sCompanyName %>" width="120" height="60"></td>
    <td><span id="Label1" runat="server" style="font-size:18pt"><%= sCompanyName %></span><br>
      <span id="Label2" runat="server" style="font-size:12pt"><%= sApplicationName %></span></td>
  </tr>
</table>
