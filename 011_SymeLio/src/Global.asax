<%@ Application Inherits="SymeLio.Global" %>
