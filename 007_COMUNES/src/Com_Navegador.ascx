<%@ Control Inherits="COMUNES.Com_Navegador" %>
<asp:Label id="lblStack" runat="server" />
<asp:Label id="lblPostBack" runat="server" />
