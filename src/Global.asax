<%@ Application Inherits="DocLibrary.Global" %>
