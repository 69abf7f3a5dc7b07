<%@ Page Inherits="EjemploComunes.Destino" %>
<%@ Register TagPrefix="com" TagName="Navegador" Src="Com_Navegador.ascx" %>
<%@ Register TagPrefix="com" TagName="MsgError" Src="Com_MsgError.ascx" %>
<html><body><form runat="server">
<com:MsgError id="msgError" runat="server" />
<com:Navegador id="navegador" runat="server" />
<asp:Button id="btnVolver" runat="server" Text="Volver" />
</form></body></html>
