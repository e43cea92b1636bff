<%@ WebService Class="DocLibrary.OpenDoc" %>
