<%@ WebService Class="Agencias.Servicios" %>
