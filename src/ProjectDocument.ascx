<%@ Control AutoEventWireup="false" Inherits="DocLibrary.ProjectDocument" %>
<div style="margin-left:12px"><a href="<%= Link %>" target="main"><%= Document %></a></div>
