<%@ WebService Class="Gartebex.Navegador" %>
