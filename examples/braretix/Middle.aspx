<%@ Page Inherits="EjemploBraretix.Middle" %>
<html><body><asp:Label id="lblUsuario" runat="server" /></body></html>
