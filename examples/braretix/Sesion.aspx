<%@ Page Inherits="EjemploBraretix.Sesion" %>
<html><body><form runat="server">
<asp:Label id="lblUsuario" runat="server" />
<asp:DropDownList id="ddlCiudades" runat="server" />
<asp:DropDownList id="ddlComunas" runat="server" />
<asp:DropDownList id="ddlServicios" runat="server" /><asp:Label id="lblServicios" runat="server" Visible="false" />
<asp:DropDownList id="ddlDocumentos" runat="server" /><asp:Label id="lblDocumentos" runat="server" Visible="false" />
<asp:DropDownList id="ddlPlantillas" runat="server" />
<asp:DropDownList id="ddlReglas" runat="server" />
<asp:DropDownList id="ddlCodigos" runat="server" /><asp:Label id="lblCodigos" runat="server" Visible="false" />
</form></body></html>
