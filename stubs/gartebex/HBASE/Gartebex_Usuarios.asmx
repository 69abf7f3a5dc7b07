<%@ WebService Class="Gartebex.Usuarios" %>
