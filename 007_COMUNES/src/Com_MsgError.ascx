<%@ Control Inherits="COMUNES.TBIL.Com_MsgError" %>
<asp:Label id="lblMsgError" runat="server" Visible="false" />
