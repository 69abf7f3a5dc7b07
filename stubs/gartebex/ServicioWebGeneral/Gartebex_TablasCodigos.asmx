<%@ WebService Class="Gartebex.CodigosGeneral" %>
