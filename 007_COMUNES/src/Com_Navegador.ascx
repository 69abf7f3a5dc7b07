<%@ Control Inherits="COMUNES.Com_Navegador" %>
<asp:Label id="lblStack" runat="server" />
