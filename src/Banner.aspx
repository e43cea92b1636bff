<%@ Page AutoEventWireup="false" Inherits="DocLibrary.Banner1" %>
<%@ Register TagPrefix="uc1" TagName="Banner" Src="Banner.ascx" %>
<html>
<head><title>Banner</title></head>
<body style="margin:0">
  <div id="Label1" runat="server"><uc1:Banner id="Banner" runat="server" /></div>
  <div id="Label2" runat="server"></div>
</body>
</html>
