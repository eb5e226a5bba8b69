<%@ Page AutoEventWireup="false" Inherits="GaltaRo.ServerEngines_getProjects" %>
