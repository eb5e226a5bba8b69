<%@ Page AutoEventWireup="false" Inherits="GaltaRo.Report_ViewPDF" %>
