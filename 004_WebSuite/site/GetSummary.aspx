<%@ Page Inherits="WebSuite.GetSummary" AutoEventWireup="false" %>
