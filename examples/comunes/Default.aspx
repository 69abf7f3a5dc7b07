<%@ Page Inherits="EjemploComunes.Inicio" %>
<%@ Register TagPrefix="com" TagName="Navegador" Src="Com_Navegador.ascx" %>
<%@ Register TagPrefix="com" TagName="MsgError" Src="Com_MsgError.ascx" %>
<html><body><form runat="server">
<com:MsgError id="msgError" runat="server" />
<com:Navegador id="navegador" runat="server" />
<asp:DropDownList id="ddlMedios" runat="server" />
<asp:Button id="btnIr" runat="server" Text="Ir" />
<asp:Button id="btnLimpiar" runat="server" Text="Limpiar" />
<asp:Button id="btnIrLimpiando" runat="server" Text="Ir limpiando" />
</form></body></html>
