<%@ Page AutoEventWireup="false" Inherits="GaltaRo.ServerEnginesRpt_getProjects" %>
