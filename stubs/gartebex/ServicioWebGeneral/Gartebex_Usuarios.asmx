<%@ WebService Class="Gartebex.UsuariosGeneral" %>
