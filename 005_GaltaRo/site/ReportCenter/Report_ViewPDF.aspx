<%@ Page Inherits="GaltaRo.Report_ViewPDF" %>
