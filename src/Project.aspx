<%@ Page AutoEventWireup="false" Inherits="DocLibrary.Projects" %>
<html>
<head><title>Document Library</title></head>
<frameset rows="90,*">
  <frame name="banner" src="Banner.aspx" scrolling="no" noresize>
  <frameset cols="240,*">
    <frame name="contents" src="ProjectsMenu.aspx">
    <frame name="main" src="Summary.aspx">
  </frameset>
</frameset>
</html>
