<%@ Control AutoEventWireup="false" Inherits="DocLibrary.Project" %>
<p style="margin:8px 0 2px 0"><a href="Summary.aspx?Folder=<%= Link %>" target="main"><b><%= a %></b></a></p>
