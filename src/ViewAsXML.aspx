<%@ Page AutoEventWireup="false" Inherits="DocLibrary.ViewAsXML" %>
