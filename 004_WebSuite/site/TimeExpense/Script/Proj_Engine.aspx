<%@ Page AutoEventWireup="false" Inherits="WebSuite.ServerEngines_getProjects" %>
