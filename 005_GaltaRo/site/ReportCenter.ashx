<%@ WebHandler Class="GaltaRo.ReportCenter" %>
