<%@ WebService Class="Gartebex.Reglas" %>
