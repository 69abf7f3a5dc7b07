<%@ Page Inherits="RssFeedPage" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head><title>Ordenes Rechazadas</title></head>
<body>
  <form id="form1" runat="server">
  </form>
</body>
</html>
