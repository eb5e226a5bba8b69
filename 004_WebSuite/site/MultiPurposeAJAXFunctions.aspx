<%@ Page Inherits="WebSuite.MultiPurposeAJAXFunctions" AutoEventWireup="false" %>
