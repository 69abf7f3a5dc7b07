<%@ Application Inherits="AlerOpeBase.Global_asax" %>
