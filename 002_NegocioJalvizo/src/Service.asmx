<%@ WebService Class="NegocioJalvizo.Service" %>
