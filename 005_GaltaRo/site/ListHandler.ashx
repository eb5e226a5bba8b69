<%@ WebHandler Class="WebSuite.ListHandler" %>
