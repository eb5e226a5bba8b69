<%@ Page AutoEventWireup="false" Inherits="GaltaRo.ServerEnginesRpt_getProjects" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title></head>
<body>
  <form id="form1" runat="server">
  </form>
</body>
</html>
