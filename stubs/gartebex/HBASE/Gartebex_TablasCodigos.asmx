<%@ WebService Class="Gartebex.Codigos" %>
