<%@ Page Inherits="WebSuite.ServerEngines_ActEngine" AutoEventWireup="false" %>
