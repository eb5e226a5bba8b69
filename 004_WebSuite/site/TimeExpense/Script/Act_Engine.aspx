<%@ Page AutoEventWireup="false" Inherits="WebSuite.ServerEngines_ActEngine" %>
